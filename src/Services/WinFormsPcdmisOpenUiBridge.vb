' Shows the open-time validation outcomes directly with MsgBox and MessageBox. Cursor changes,
' post-open panel setup and application exit go to three host delegates. Only
' ShowUnsupportedLanguageAndExit uses both routes: it shows its message and then invokes the exit
' callback.
Namespace Services
''' <summary>
''' WinForms implementation of <see cref="IPcdmisOpenUiBridge"/>, preserving the
''' existing busy-cursor, post-open panel wiring, MsgBox validation prompts, and
''' MessageBox error-display behavior.
''' </summary>
Public NotInheritable Class WinFormsPcdmisOpenUiBridge
    Implements IPcdmisOpenUiBridge

    Private ReadOnly _setCursor As Action(Of Boolean)
    Private ReadOnly _applyPostOpenUiState As Action
    Private ReadOnly _exitApplication As Action

    Public Sub New(setCursor As Action(Of Boolean),
                   applyPostOpenUiState As Action,
                   exitApplication As Action)
        ArgumentNullException.ThrowIfNull(setCursor, NameOf(setCursor))
        ArgumentNullException.ThrowIfNull(applyPostOpenUiState, NameOf(applyPostOpenUiState))
        ArgumentNullException.ThrowIfNull(exitApplication, NameOf(exitApplication))
        _setCursor = setCursor
        _applyPostOpenUiState = applyPostOpenUiState
        _exitApplication = exitApplication
    End Sub

    Public Sub SetBusyCursor(busy As Boolean) Implements IPcdmisOpenUiBridge.SetBusyCursor
        ' busy is forwarded as given. Nothing here restores the cursor, so callers must pass False
        ' when the work ends.
        _setCursor.Invoke(busy)
    End Sub

    Public Sub ApplyPostOpenUiState() Implements IPcdmisOpenUiBridge.ApplyPostOpenUiState
        _applyPostOpenUiState.Invoke()
    End Sub

    Public Sub ShowPcdmisAlreadyRunning() Implements IPcdmisOpenUiBridge.ShowPcdmisAlreadyRunning
        ' The message is fixed text built from concatenated literals and ChrW pieces, with no
        ' caller input. It shows a critical icon and a single OK button.
        MsgBox("There is an instance of PCâ—" & ChrW(&H8F) & "DMIS running. Please EXIT PCâ—" & ChrW(&H8F) & "DMIS Before click on OPEN PCâ—" & ChrW(&H8F) & "DMIS button. ", MsgBoxStyle.Critical)
    End Sub

    Public Sub ShowUnsupportedLanguageAndExit() Implements IPcdmisOpenUiBridge.ShowUnsupportedLanguageAndExit
        MsgBox("This software would run correctly only if PCâ—" & ChrW(&H8F) & "DMIS is configured in English. Please change PCâ—" & ChrW(&H8F) & "DMIS language and run again LaserConverter. ", MsgBoxStyle.Critical)
        ' MsgBox is modal, so the exit callback runs only after the user dismisses the message.
        _exitApplication.Invoke()
    End Sub

    Public Sub ShowUndeterminedLanguage() Implements IPcdmisOpenUiBridge.ShowUndeterminedLanguage
        ' This uses an exclamation icon and requests no exit, so the method returns normally and
        ' the caller may go on.
        MsgBox("Unable to determine PCâ—" & ChrW(&H8F) & "DMIS language. Please be sure that is correctly configured in English or Spanish. Otherwise the conversion will fail. ", MsgBoxStyle.Exclamation)
    End Sub

    Public Sub ShowOpenError(header As String, message As String) Implements IPcdmisOpenUiBridge.ShowOpenError
        ' MessageBox.Show takes the text first and the caption second, so message and header
        ' appear here in reverse of this method's parameter order.
        MessageBox.Show(message, header, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

End Class
End Namespace
