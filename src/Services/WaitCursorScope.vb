' Shows the wait cursor for the lifetime of a Using block: the constructor saves
' Mouse.OverrideCursor and, if a window is given, its Cursor, then sets both to Wait; Dispose puts
' both back.
Imports System.Windows
Imports System.Windows.Input

Namespace Services
Friend NotInheritable Class WaitCursorScope
    Implements IDisposable

    Private ReadOnly _window As Window
    Private ReadOnly _previousWindowCursor As Cursor
    Private ReadOnly _previousOverride As Cursor
    Private _disposed As Boolean

    Public Sub New(Optional window As Window = Nothing)
        _window = window
        _previousOverride = Mouse.OverrideCursor

        If _window IsNot Nothing Then
            Try
                _previousWindowCursor = _window.Cursor
                _window.Cursor = Cursors.Wait
            Catch
            End Try
        End If

        Try
            Mouse.OverrideCursor = Cursors.Wait
        Catch
        End Try
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The flag makes repeated Dispose calls do nothing after the first restore.
        If _disposed Then Return
        _disposed = True

        Try
            Mouse.OverrideCursor = _previousOverride
        Catch
        End Try

        If _window IsNot Nothing Then
            Try
                _window.Cursor = _previousWindowCursor
            Catch
            End Try
        End If
    End Sub

End Class
End Namespace
