' Ends a conversion by making the host application and its windows visible again, making PCDPP2
' the active part program and opening the log file through the Windows shell. Only after all that
' does it destroy the lifecycle service.
Namespace Services
Public NotInheritable Class ConversionFinalizer
    Implements IConversionFinalizer

    Private ReadOnly _lifecycle As IPcdmisLifecycleService

    Public Sub New(lifecycle As IPcdmisLifecycleService)
        If lifecycle Is Nothing Then
            Throw New ArgumentNullException(NameOf(lifecycle))
        End If

        _lifecycle = lifecycle
    End Sub

    Public Sub Complete(logPath As String) Implements IConversionFinalizer.Complete
        _lifecycle.SetVisible(True)

        ' These null checks let Complete run even when those objects were never set.
        If PCDApp IsNot Nothing Then
            PCDApp.ActivePartProgram = PCDPP2
        End If

        If PCD_EW2 IsNot Nothing Then
            PCD_EW2.Visible = True
        End If

        If PCD_CW2 IsNot Nothing Then
            PCD_CW2.Visible = True
        End If

        OpenLogFileInShell(logPath)
        ' Destroy runs last, after the lifecycle service has made the application visible.
        _lifecycle.Destroy()
    End Sub

    Private Shared Sub OpenLogFileInShell(logPath As String)
        ' With no log path, no shell call is made.
        If String.IsNullOrEmpty(logPath) Then Return

        Try
            Dim shellApplication As Object = CreateObject("shell.application")
            ' This is a late-bound call on the Shell.Application COM object that runs the "open"
            ' verb on the path with a normal window (1).
            shellApplication.ShellExecute(logPath, "", "", "open", 1)
        Finally
        End Try
    End Sub

End Class
End Namespace
