' Wraps another conversion UI bridge so that every call reaches it on the thread that owns the
' given Dispatcher, which lets conversion code on a worker thread call this bridge directly. Each
' member goes through the private Invoke helper, or an equivalent check in the ApplicationTitle
' getter. The call runs inline when already on the owner thread and is otherwise dispatched
' synchronously. Because dispatch is synchronous, a worker calling any member waits until the
' inner bridge has finished, so UI updates happen in the order they were issued.
Imports System.Windows.Threading
Imports LaserConverter.Models.Localization

Namespace Services
    ''' <summary>
    ''' Decorates a background-safe <see cref="IConversionUiBridge"/> with marshaling
    ''' onto an owner dispatcher. This is the only cross-thread policy needed by the
    ''' converter once conversion logic has been decoupled from WinForms controls.
    ''' </summary>
    Public NotInheritable Class DispatcherConversionUiBridge
        Implements IConversionUiBridge

        Private ReadOnly _inner As IConversionUiBridge
        Private ReadOnly _dispatcher As Dispatcher

        Public Sub New(inner As IConversionUiBridge, dispatcher As Dispatcher)
            ArgumentNullException.ThrowIfNull(inner, NameOf(inner))
            ArgumentNullException.ThrowIfNull(dispatcher, NameOf(dispatcher))
            _inner = inner
            _dispatcher = dispatcher
        End Sub

        Public ReadOnly Property ApplicationTitle As String Implements IConversionUiBridge.ApplicationTitle
            Get
                ' On the owner thread the value is read directly; from any other thread,
                ' Dispatcher.Invoke(Of String) blocks until the owner thread has read it, then
                ' returns that value.
                If _dispatcher.CheckAccess() Then
                    Return _inner.ApplicationTitle
                End If

                Return _dispatcher.Invoke(Of String)(Function() _inner.ApplicationTitle)
            End Get
        End Property

        Public Sub ShowPreflightError(message As String) Implements IConversionUiBridge.ShowPreflightError
            Invoke(Sub() _inner.ShowPreflightError(message))
        End Sub

        Public Sub RestoreUiAfterPreflightFailure() Implements IConversionUiBridge.RestoreUiAfterPreflightFailure
            Invoke(Sub() _inner.RestoreUiAfterPreflightFailure())
        End Sub

        Public Sub ShowCompletion(message As String, icon As Microsoft.VisualBasic.MsgBoxStyle) Implements IConversionUiBridge.ShowCompletion
            Invoke(Sub() _inner.ShowCompletion(message, icon))
        End Sub

        Public Sub ShowConversionError(caption As String, message As String) Implements IConversionUiBridge.ShowConversionError
            Invoke(Sub() _inner.ShowConversionError(caption, message))
        End Sub

        Public Sub SetPcdmisVisibleCheck(wantVisible As Boolean) Implements IConversionUiBridge.SetPcdmisVisibleCheck
            Invoke(Sub() _inner.SetPcdmisVisibleCheck(wantVisible))
        End Sub

        Public Sub TickElapsedDisplay() Implements IConversionUiBridge.TickElapsedDisplay
            Invoke(Sub() _inner.TickElapsedDisplay())
        End Sub

        Public Sub MarkConversionStarting() Implements IConversionUiBridge.MarkConversionStarting
            Invoke(Sub() _inner.MarkConversionStarting())
        End Sub

        Public Sub FinalizeConversionHost() Implements IConversionUiBridge.FinalizeConversionHost
            Invoke(Sub() _inner.FinalizeConversionHost())
        End Sub

        Private Sub Invoke(action As Action)
            If _dispatcher.CheckAccess() Then
                action()
            Else
                ' Invoke, unlike BeginInvoke, blocks the worker until the action completes, and an
                ' exception thrown by the action is rethrown to that caller.
                _dispatcher.Invoke(action)
            End If
        End Sub
    End Class
End Namespace
