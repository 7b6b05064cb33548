Namespace Services
''' <summary>
''' WinForms-specific implementation of <see cref="IExitService"/>. Shuts
''' down the WinForms message loop so a multi-Form (WinForms + WPF + service
''' Window) host fully terminates, rather than leaving non-WinForms Forms
''' alive after the primary Form closes.
''' </summary>
Public NotInheritable Class WinFormsExitService
    Implements IExitService

    Private ReadOnly _restorePcdmis As Action

    ''' <param name="restorePcdmis">
    ''' Optional hook invoked before <c>Application.Exit</c> so the existing
    ''' "restore PC-DMIS to its original visible state" behaviour of the
    ''' MainForm runs before the message loop tears down. Leave null if the
    ''' caller performs any cleanup separately.
    ''' </param>
    Public Sub New(Optional restorePcdmis As Action = Nothing)
        _restorePcdmis = restorePcdmis
    End Sub

    Public Sub [Exit]() Implements IExitService.Exit
        ' A failing hook is swallowed without logging or rethrowing, so Application.Exit below is
        ' always reached.
        Try
            ' When no hook was supplied, this call does nothing.
            _restorePcdmis?.Invoke()
        Catch ex As Exception
            ' If cleanup throws, we still want the application to exit.
        End Try
        System.Windows.Forms.Application.Exit()
    End Sub

End Class
End Namespace
