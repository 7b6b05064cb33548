' Marshals actions onto the thread of one WPF Dispatcher. Invoke runs the action inline when
' already on that thread and otherwise blocks until it finishes. BeginInvoke queues the action
' without waiting, and InvokeAsync returns a Task that completes after the action runs. A null
' action is ignored by all three.
Imports System.Threading.Tasks
Imports System.Windows.Threading

Namespace Services

    ''' <summary>
    ''' WPF implementation of <see cref="IUiDispatcher"/>, backed by a WPF
    ''' <see cref="Dispatcher"/> (typically <c>Application.Current.Dispatcher</c>).
    ''' </summary>
    Public Class WpfUiDispatcher
        Implements IUiDispatcher

        Private ReadOnly _dispatcher As Dispatcher

        Public Sub New(dispatcher As Dispatcher)
            ArgumentNullException.ThrowIfNull(dispatcher, NameOf(dispatcher))
            _dispatcher = dispatcher
        End Sub

        Public ReadOnly Property IsOnUiThread As Boolean Implements IUiDispatcher.IsOnUiThread
            Get
                Return _dispatcher.CheckAccess()
            End Get
        End Property

        Public Sub Invoke(action As Action) Implements IUiDispatcher.Invoke
            If action Is Nothing Then
                Return
            End If
            ' Running directly on the owning thread skips the dispatcher queue entirely.
            If _dispatcher.CheckAccess() Then
                action()
            Else
                _dispatcher.Invoke(action)
            End If
        End Sub

        Public Sub BeginInvoke(action As Action) Implements IUiDispatcher.BeginInvoke
            If action Is Nothing Then
                Return
            End If
            _dispatcher.BeginInvoke(action)
        End Sub

        Public Function InvokeAsync(action As Action) As Task Implements IUiDispatcher.InvokeAsync
            If action Is Nothing Then
                ' Returning an already completed task lets callers await the result without
                ' checking for null first.
                Return Task.CompletedTask
            End If
            Return _dispatcher.InvokeAsync(action).Task
        End Function

    End Class

End Namespace
