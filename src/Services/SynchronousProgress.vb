Imports System.Threading

Namespace Services
''' <summary>
''' An <see cref="IProgress(Of T)"/> implementation that invokes its callback
''' synchronously on the calling thread. Unlike <see cref="Progress(Of T)"/>, it does NOT
''' post to a SynchronizationContext, which would cause re-entrancy issues
''' during synchronous enumeration of IEnumerable collections on the UI thread.
''' </summary>
''' <remarks>
''' <see cref="Progress(Of T)"/> uses <c>SynchronizationContext.Post</c>, which queues
''' the callback to the UI thread. <see cref="SynchronousProgress(Of T)"/> calls the action
''' delegate synchronously on the calling thread. No Post, no re-entrancy.
''' </remarks>
Public NotInheritable Class SynchronousProgress(Of T)
    Implements IProgress(Of T)

    Private ReadOnly _callback As Action(Of T)

    Public Sub New(callback As Action(Of T))
        ArgumentNullException.ThrowIfNull(callback, NameOf(callback))
        _callback = callback
    End Sub

    Public Sub Report(value As T) Implements IProgress(Of T).Report
        ' Runs on whatever thread calls Report, with no marshalling, so a callback that touches UI
        ' must be called from the UI thread. An exception from the callback reaches the caller of
        ' Report.
        _callback(value)
    End Sub

End Class
End Namespace
