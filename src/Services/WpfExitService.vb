Namespace Services

    ''' <summary>
    ''' WPF implementation of <see cref="IExitService"/>.
    ''' Runs the PCDMIS restore action before shutting down the WPF
    ''' application.
    ''' </summary>
    Public NotInheritable Class WpfExitService
        Implements IExitService

        Private ReadOnly _restorePcdmis As Action

        ''' <summary>
        ''' Without a restore action, Exit only shuts the application down.
        ''' </summary>
        Public Sub New(Optional restorePcdmis As Action = Nothing)
            _restorePcdmis = restorePcdmis
        End Sub

        Public Sub [Exit]() Implements IExitService.Exit
            ' An exception from the restore step is caught so the application still shuts down.
            Try
                _restorePcdmis?.Invoke()
            Catch ex As Exception
            End Try
            System.Windows.Application.Current?.Shutdown()
        End Sub

    End Class

End Namespace
