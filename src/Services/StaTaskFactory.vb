Imports System.Threading
Imports System.Windows.Threading

Namespace Services
''' <summary>
''' Runs async tasks on a dedicated STA thread. COM components that raise
''' UI popups need a single-threaded apartment, which thread-pool threads
''' started via Task.Run() do not provide.
'''
''' This factory creates a dedicated STA thread with a WPF
''' SynchronizationContext on which the operation runs.
''' </summary>
Public NotInheritable Class StaTaskFactory

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Runs an async operation on a dedicated STA thread with a WPF Dispatcher.
    ''' The returned Task completes when the operation completes, and the
    ''' thread is automatically shut down.
    ''' </summary>
    Public Shared Function Run(operation As Func(Of Task)) As Task
        ArgumentNullException.ThrowIfNull(operation, NameOf(operation))

        ' RunContinuationsAsynchronously keeps code awaiting the returned task from running inline
        ' on the STA thread while that thread is completing the task and shutting its dispatcher
        ' down.
        Dim tcs As New TaskCompletionSource(TaskCreationOptions.RunContinuationsAsynchronously)
        Dim thread As New Thread(Sub()
                                     Try
                                         ' This creates the new thread's dispatcher. Installing
                                         ' a context that posts to it makes awaits inside the
                                         ' operation resume on this same STA thread.
                                         Dim disp = Dispatcher.CurrentDispatcher
                                         SynchronizationContext.SetSynchronizationContext(
                                             New DispatcherPostingContext(disp))

                                         ' The operation is queued rather than called directly, so
                                         ' it starts only once Dispatcher.Run is pumping and its
                                         ' continuations have a loop to run on.
                                         disp.BeginInvoke(DispatcherPriority.Normal, New Action(
                                             Sub()
                                                 Dim innerTask As Task = Nothing
                                                 Try
                                                     innerTask = operation()
                                                 Catch ex As Exception
                                                     tcs.TrySetException(ex)
                                                     disp.InvokeShutdown()
                                                     Return
                                                 End Try

                                                 ' A Nothing task counts as immediate success.
                                                 If innerTask Is Nothing Then
                                                     tcs.TrySetResult()
                                                     disp.InvokeShutdown()
                                                     Return
                                                 End If

                                                 innerTask.ContinueWith(Sub(t As Task)
                                                                            Try
                                                                                If t.IsFaulted Then
                                                                                    ' The inner exceptions are passed so that awaiting
                                                                                    ' the returned task rethrows the original exception,
                                                                                    ' not an AggregateException wrapper.
                                                                                    tcs.TrySetException(t.Exception.InnerExceptions)
                                                                                ElseIf t.IsCanceled Then
                                                                                    tcs.TrySetCanceled()
                                                                                Else
                                                                                    tcs.TrySetResult()
                                                                                End If
                                                                            Finally
                                                                                ' Shutdown runs in every outcome. It ends
                                                                                ' Dispatcher.Run and lets the thread exit.
                                                                                disp.InvokeShutdown()
                                                                            End Try
                                                                        End Sub,
                                                                        TaskScheduler.FromCurrentSynchronizationContext())
                                             End Sub))

                                         Dispatcher.Run()
                                     Catch ex As Exception
                                         ' Catches failures while setting up or running the
                                         ' dispatcher. TrySetException is a no-op if the task
                                         ' already completed.
                                         tcs.TrySetException(ex)
                                     End Try
                                 End Sub)

        ' As a background thread, a running conversion does not keep the process alive after the
        ' main window closes.
        thread.IsBackground = True
        ' Must be set before Start, because the apartment state cannot change once the thread is
        ' running.
        thread.SetApartmentState(ApartmentState.STA)
        thread.Name = "ConversionSTAWorker"
        thread.Start()

        Return tcs.Task
    End Function

    ''' <summary>
    ''' Posts to the dispatcher with the dispatcher calls Mono's WindowsBase has: there,
    ''' DispatcherSynchronizationContext's constructor and BeginInvoke(Delegate, Object()) throw
    ''' NotImplementedException.
    ''' </summary>
    Private NotInheritable Class DispatcherPostingContext
        Inherits SynchronizationContext

        Private ReadOnly _dispatcher As Dispatcher

        Public Sub New(dispatcher As Dispatcher)
            _dispatcher = dispatcher
        End Sub

        Public Overrides Sub Post(d As SendOrPostCallback, state As Object)
            _dispatcher.BeginInvoke(DispatcherPriority.Normal, New Action(Sub() d(state)))
        End Sub

        Public Overrides Sub Send(d As SendOrPostCallback, state As Object)
            If _dispatcher.CheckAccess() Then
                d(state)
            Else
                _dispatcher.Invoke(DispatcherPriority.Send, New Action(Sub() d(state)))
            End If
        End Sub

        Public Overrides Function CreateCopy() As SynchronizationContext
            Return Me
        End Function
    End Class

End Class
End Namespace
