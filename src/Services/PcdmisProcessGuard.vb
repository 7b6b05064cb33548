Namespace Services
''' <summary>
''' Default <see cref="IPcdmisProcessGuard"/> implementation that
''' delegates probing through the existing <see cref="PCDMISService"/>
''' helper class and kills an orphaned instance without a main window.
''' </summary>
Public NotInheritable Class PcdmisProcessGuard
    Implements IPcdmisProcessGuard

    Private ReadOnly _pcdmisService As PCDMISService

    Public Sub New(Optional pcdmisService As PCDMISService = Nothing)
        ' When no service is injected, a default PCDMISService is created.
        _pcdmisService = If(pcdmisService, New PCDMISService())
    End Sub

    ''' <inheritdoc />
    Public Function EnsureNotRunning() As IPcdmisProcessGuard.GuardResult Implements IPcdmisProcessGuard.EnsureNotRunning
        Dim running As System.Diagnostics.Process = Nothing
        Dim isRunning As Boolean = _pcdmisService.IsRunning(running)

        ' An instance with an empty main window title is treated as an orphan and killed. If Kill
        ' throws, the result is Blocked instead of ClearedOrphan.
        If running IsNot Nothing AndAlso String.IsNullOrEmpty(running.MainWindowTitle) Then
            Try
                running.Kill()
            Catch
                Return IPcdmisProcessGuard.GuardResult.Blocked
            End Try
            Return IPcdmisProcessGuard.GuardResult.ClearedOrphan
        End If

        Return If(isRunning, IPcdmisProcessGuard.GuardResult.AlreadyRunning, IPcdmisProcessGuard.GuardResult.NotRunning)
    End Function
End Class
End Namespace
