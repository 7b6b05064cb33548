Namespace Services
''' <summary>
''' WinForms implementation of <see cref="IUiDispatcher"/>. Every call is
''' proxied to the <see cref="Control.Invoke"/>/<see cref="Control.BeginInvoke"/>
''' surface of the wrapped <see cref="Control"/> so that the UI-thread
''' affinity remains enforced by the underlying framework rather than the
''' MVVM plumbing.
''' </summary>
Public Class WinFormsUiDispatcher
    Implements IUiDispatcher

    Private ReadOnly _control As Control

    Public Sub New(control As Control)
        ArgumentNullException.ThrowIfNull(control, NameOf(control))
        _control = control
        ' Touching Handle ensures the control is created on the current
        ' (UI) thread so that marshaling calls from background threads
        ' route immediately through a live message pump.
        If Not _control.IsHandleCreated Then
            Dim forceCreate As IntPtr = _control.Handle
        End If
    End Sub

    Public ReadOnly Property IsOnUiThread As Boolean Implements IUiDispatcher.IsOnUiThread
        Get
            ' False means the caller is already on the thread that owns the control.
            Return Not _control.InvokeRequired
        End Get
    End Property

    Public Sub Invoke(action As Action) Implements IUiDispatcher.Invoke
        If action Is Nothing Then Return
        ' Synchronous in both branches. From the UI thread the action runs inline instead of
        ' marshalling to itself.
        If _control.InvokeRequired Then
            _control.Invoke(action)
        Else
            action.Invoke()
        End If
    End Sub

    Public Sub BeginInvoke(action As Action) Implements IUiDispatcher.BeginInvoke
        If action Is Nothing Then Return
        ' The action is dropped silently for a disposed control, and the caller gets no sign that
        ' it never ran.
        If _control.IsDisposed Then Return
        _control.BeginInvoke(action)
    End Sub

    Public Function InvokeAsync(action As Action) As Task Implements IUiDispatcher.InvokeAsync
        ' A null action returns an already completed task.
        If action Is Nothing Then Return Task.CompletedTask
        Dim completion As New TaskCompletionSource(Of Boolean)()
        Dim wrapper As Action = Sub()
                                    Try
                                        action.Invoke()
                                        completion.SetResult(True)
                                    Catch ex As Exception
                                        ' Failures travel inside the returned task instead of
                                        ' being thrown, so they surface only when the task is
                                        ' awaited or inspected.
                                        completion.SetException(ex)
                                    End Try
                                End Sub
        If _control.InvokeRequired Then
            _control.BeginInvoke(wrapper)
        Else
            ' On the UI thread the wrapper runs inline, so the returned task is already finished.
            wrapper.Invoke()
        End If
        Return completion.Task
    End Function

End Class
End Namespace
