Imports System.Threading.Tasks
Imports LaserConverter.Services

''' <summary>
''' Test double for what Form1 passes of its own to the services: its controls, prompts and message
''' boxes. Every call is recorded as "Name argument"; no dialog is shown. Prompts answer with the
''' values set here.
''' </summary>
Friend NotInheritable Class UiRecorder
    Implements IPcdmisCreationUiBridge, IPcdmisOpenUiBridge, IPartProgramSourceLoaderUiBridge,
               IPartProgramDestinationLoaderUiBridge, IPartProgramOpenUiBridge, IConversionUiBridge,
               IPcdmisAdoptionUiBridge, IProbeStatusBlinker, IDialogService, IUiDispatcher

    ''' <summary>
    ''' Each entry is a name, or a name, a space and the argument through Convert.ToString, e.g.
    ''' "SetBusyCursor True". Adds are locked, so calls from other threads are recorded too.
    ''' </summary>
    Friend ReadOnly Calls As New List(Of String)
    ''' <summary>The text of the version selector (PCDVersionsCombobox.Text).</summary>
    Friend SelectedVersionName As String = ""
    ''' <summary>
    ''' Starts True. HideVersionSelector and ShowVersionSelector update it, so later visibility
    ''' queries see their effect.
    ''' </summary>
    Friend VersionSelectorVisible As Boolean = True
    ''' <summary>The file the open dialog returns ("" = cancelled).</summary>
    Friend TactileChoice As String = ""

    ''' <summary>
    ''' Locks on Calls itself. A reader that may race with a background conversion should take the
    ''' same lock.
    ''' </summary>
    Friend Sub Record(name As String, Optional argument As Object = Nothing)
        SyncLock Calls
            Calls.Add(If(argument Is Nothing, name, name & " " & Convert.ToString(argument)))
        End SyncLock
    End Sub

    ' --- PC-DMIS creation and open (Command1) ---
    Public Function GetSelectedVersionName() As String Implements IPcdmisCreationUiBridge.GetSelectedVersionName
        ' Answers with the value the test set and leaves no entry in Calls.
        Return SelectedVersionName
    End Function

    Public Function IsVersionSelectorVisible() As Boolean Implements IPcdmisCreationUiBridge.IsVersionSelectorVisible
        Return VersionSelectorVisible
    End Function

    Public Sub HideVersionSelector() Implements IPcdmisCreationUiBridge.HideVersionSelector
        ' The state changes before the call is recorded, so the flag and Calls agree when Record
        ' returns.
        VersionSelectorVisible = False
        Record(NameOf(HideVersionSelector))
    End Sub

    Public Sub ShowVersionSelector() Implements IPcdmisCreationUiBridge.ShowVersionSelector
        VersionSelectorVisible = True
        Record(NameOf(ShowVersionSelector))
    End Sub

    ''' <summary>
    ''' Only records the call; no message is shown.
    ''' </summary>
    Public Sub ShowBelowMinimumVersion() Implements IPcdmisCreationUiBridge.ShowBelowMinimumVersion
        Record(NameOf(ShowBelowMinimumVersion))
    End Sub

    ''' <summary>Cancel: the already-open-program prompts of the creation and the source loader.</summary>
    Public Function PromptCloseAlreadyOpenProgram() As Boolean Implements IPcdmisCreationUiBridge.PromptCloseAlreadyOpenProgram, IPartProgramSourceLoaderUiBridge.PromptCloseAlreadyOpenProgram
        ' One implementation serves both interfaces' prompts and always answers False.
        Record(NameOf(PromptCloseAlreadyOpenProgram))
        Return False
    End Function

    Public Sub SetBusyCursor(busy As Boolean) Implements IPcdmisOpenUiBridge.SetBusyCursor
        ' Recorded as "SetBusyCursor True" or "SetBusyCursor False", so the order of on and off
        ' stays visible.
        Record(NameOf(SetBusyCursor), busy)
    End Sub

    Public Sub ApplyPostOpenUiState() Implements IPcdmisOpenUiBridge.ApplyPostOpenUiState
        Record(NameOf(ApplyPostOpenUiState))
    End Sub

    Public Sub ShowPcdmisAlreadyRunning() Implements IPcdmisOpenUiBridge.ShowPcdmisAlreadyRunning
        Record(NameOf(ShowPcdmisAlreadyRunning))
    End Sub

    Public Sub ShowUnsupportedLanguageAndExit() Implements IPcdmisOpenUiBridge.ShowUnsupportedLanguageAndExit
        Record(NameOf(ShowUnsupportedLanguageAndExit))
    End Sub

    Public Sub ShowUndeterminedLanguage() Implements IPcdmisOpenUiBridge.ShowUndeterminedLanguage
        Record(NameOf(ShowUndeterminedLanguage))
    End Sub

    Public Sub ShowOpenError(header As String, message As String) Implements IPcdmisOpenUiBridge.ShowOpenError
        ' Only the message is recorded and the header is dropped. The other two-argument methods
        ' below do the same.
        Record(NameOf(ShowOpenError), message)
    End Sub

    ' --- Source program (OpenPPTactileCommand) ---
    Public Sub ApplyAfterSourceLoadedUiState(dualArmMode As Boolean) Implements IPartProgramSourceLoaderUiBridge.ApplyAfterSourceLoadedUiState
        ' The dual-arm flag is kept as "True" or "False" after the name.
        Record(NameOf(ApplyAfterSourceLoadedUiState), dualArmMode)
    End Sub

    ''' <summary>Check1 of the source and the destination loader.</summary>
    Public Sub MarkPcdmisVisibleCheck(checked As Boolean) Implements IPartProgramSourceLoaderUiBridge.MarkPcdmisVisibleCheck, IPartProgramDestinationLoaderUiBridge.MarkPcdmisVisibleCheck
        ' Both loaders' Check1 calls land here, so one entry does not show which loader made it.
        Record(NameOf(MarkPcdmisVisibleCheck), checked)
    End Sub

    Public Sub EnsureProbeFilesLoaded() Implements IPartProgramSourceLoaderUiBridge.EnsureProbeFilesLoaded
        Record(NameOf(EnsureProbeFilesLoaded))
    End Sub

    Public Sub RefreshOpenLaserEnabledState() Implements IPartProgramSourceLoaderUiBridge.RefreshOpenLaserEnabledState
        Record(NameOf(RefreshOpenLaserEnabledState))
    End Sub

    ''' <summary>
    ''' Not recorded. An empty TactileChoice stands for a cancelled dialog.
    ''' </summary>
    Public Function PromptForTactilePartProgram() As String Implements IPartProgramOpenUiBridge.PromptForTactilePartProgram
        Return TactileChoice
    End Function

    Public Sub MarkTactileOpenStarting() Implements IPartProgramOpenUiBridge.MarkTactileOpenStarting
        Record(NameOf(MarkTactileOpenStarting))
    End Sub

    Public Sub ShowSourcePartProgram(path As String) Implements IPartProgramOpenUiBridge.ShowSourcePartProgram
        ' The path is recorded, so a test can check which source file was shown.
        Record(NameOf(ShowSourcePartProgram), path)
    End Sub

    Public Sub ShowDestinationPartProgram(path As String) Implements IPartProgramOpenUiBridge.ShowDestinationPartProgram
        ' As for the source, the destination path follows the name in the entry.
        Record(NameOf(ShowDestinationPartProgram), path)
    End Sub

    Public Sub ResetTactileOpenAfterError() Implements IPartProgramOpenUiBridge.ResetTactileOpenAfterError
        Record(NameOf(ResetTactileOpenAfterError))
    End Sub

    ' --- Laser program (OpenPPLaserCommand) ---
    Public Sub EnablePartialConversionToggle() Implements IPartProgramOpenUiBridge.EnablePartialConversionToggle
        Record(NameOf(EnablePartialConversionToggle))
    End Sub

    Public Sub MarkLaserOpenStarting() Implements IPartProgramOpenUiBridge.MarkLaserOpenStarting
        Record(NameOf(MarkLaserOpenStarting))
    End Sub

    Public Sub ApplyLaserOpenSuccessUiState(canStartConversion As Boolean) Implements IPartProgramOpenUiBridge.ApplyLaserOpenSuccessUiState
        ' Whether a conversion may start is kept as True or False in the entry.
        Record(NameOf(ApplyLaserOpenSuccessUiState), canStartConversion)
    End Sub

    Public Sub ResetLaserOpenAfterError() Implements IPartProgramOpenUiBridge.ResetLaserOpenAfterError
        Record(NameOf(ResetLaserOpenAfterError))
    End Sub

    Public Sub ShowMissingCloudLabel() Implements IPartProgramOpenUiBridge.ShowMissingCloudLabel
        Record(NameOf(ShowMissingCloudLabel))
    End Sub

    Public Sub ShowLaserOpenError(header As String, message As String) Implements IPartProgramOpenUiBridge.ShowLaserOpenError
        Record(NameOf(ShowLaserOpenError), message)
    End Sub

    Public Sub DisablePartialConversion() Implements IPartProgramDestinationLoaderUiBridge.DisablePartialConversion
        Record(NameOf(DisablePartialConversion))
    End Sub

    Public Sub ShowPartProgramAlreadyExists(fileName As String) Implements IPartProgramDestinationLoaderUiBridge.ShowPartProgramAlreadyExists
        ' The file name is the argument in the recorded entry.
        Record(NameOf(ShowPartProgramAlreadyExists), fileName)
    End Sub

    Public Sub AppendGlobalConversionType1Comments() Implements IPartProgramDestinationLoaderUiBridge.AppendGlobalConversionType1Comments
        Record(NameOf(AppendGlobalConversionType1Comments))
    End Sub

    Public Sub AppendGlobalConversionType2Comments() Implements IPartProgramDestinationLoaderUiBridge.AppendGlobalConversionType2Comments
        Record(NameOf(AppendGlobalConversionType2Comments))
    End Sub

    Public Sub EnableScanAutoSaveTimer() Implements IPartProgramDestinationLoaderUiBridge.EnableScanAutoSaveTimer
        Record(NameOf(EnableScanAutoSaveTimer))
    End Sub

    Public Sub ShowLoaderError(header As String, message As String) Implements IPartProgramDestinationLoaderUiBridge.ShowLoaderError
        Record(NameOf(ShowLoaderError), message)
    End Sub

    Public Sub ShowPartialConversionLabelMissing() Implements IPartProgramDestinationLoaderUiBridge.ShowPartialConversionLabelMissing
        Record(NameOf(ShowPartialConversionLabelMissing))
    End Sub

    ' --- Conversion (StartConversionCommand) ---
    Public ReadOnly Property ApplicationTitle As String Implements IConversionUiBridge.ApplicationTitle
        Get
            ' A fixed title, so any text built from it is predictable.
            Return "LaserConverter under test"
        End Get
    End Property

    Public Sub ShowPreflightError(message As String) Implements IConversionUiBridge.ShowPreflightError
        Record(NameOf(ShowPreflightError), message)
    End Sub

    Public Sub RestoreUiAfterPreflightFailure() Implements IConversionUiBridge.RestoreUiAfterPreflightFailure
        Record(NameOf(RestoreUiAfterPreflightFailure))
    End Sub

    Public Sub ShowCompletion(message As String, icon As MsgBoxStyle) Implements IConversionUiBridge.ShowCompletion
        ' The icon comes first, e.g. "ShowCompletion Critical PLEASE VERIFY PART PROGRAM...", so a
        ' test can match the icon and the message in one string.
        Record(NameOf(ShowCompletion), icon.ToString() & " " & message)
    End Sub

    Public Sub ShowConversionError(caption As String, message As String) Implements IConversionUiBridge.ShowConversionError
        Record(NameOf(ShowConversionError), message)
    End Sub

    Public Sub SetPcdmisVisibleCheck(wantVisible As Boolean) Implements IConversionUiBridge.SetPcdmisVisibleCheck
        ' The wanted visibility is kept after the name.
        Record(NameOf(SetPcdmisVisibleCheck), wantVisible)
    End Sub

    ''' <summary>Called once a command; not recorded.</summary>
    Public Sub TickElapsedDisplay() Implements IConversionUiBridge.TickElapsedDisplay
    End Sub

    Public Sub MarkConversionStarting() Implements IConversionUiBridge.MarkConversionStarting
        Record(NameOf(MarkConversionStarting))
    End Sub

    Public Sub FinalizeConversionHost() Implements IConversionUiBridge.FinalizeConversionHost
        Record(NameOf(FinalizeConversionHost))
    End Sub

    ' --- Adoption at start-up ---
    Public Sub ShowSourcePath(path As String) Implements IPcdmisAdoptionUiBridge.ShowSourcePath
        Record(NameOf(ShowSourcePath), path)
    End Sub

    Public Sub ShowDestinationPath(path As String) Implements IPcdmisAdoptionUiBridge.ShowDestinationPath
        Record(NameOf(ShowDestinationPath), path)
    End Sub

    Public Sub MarkPcdmisVisibleChecked() Implements IPcdmisAdoptionUiBridge.MarkPcdmisVisibleChecked
        Record(NameOf(MarkPcdmisVisibleChecked))
    End Sub

    Public Sub LoadProbeFilesIntoUi(probesPath As String) Implements IPcdmisAdoptionUiBridge.LoadProbeFilesIntoUi
        ' The probes path follows the name, as passed.
        Record(NameOf(LoadProbeFilesIntoUi), probesPath)
    End Sub

    Public Sub PromptMultipleProgramsOpenAndExit() Implements IPcdmisAdoptionUiBridge.PromptMultipleProgramsOpenAndExit
        Record(NameOf(PromptMultipleProgramsOpenAndExit))
    End Sub

    ' --- Probe status blinker (Timer2-4) ---
    Public Sub Start(target As ProbeBlinkTarget) Implements IProbeStatusBlinker.Start
        ' Recorded as "Blink" and "StopBlink" with the target, not under the method names Start
        ' and Stop.
        Record("Blink", target)
    End Sub

    Public Sub [Stop](target As ProbeBlinkTarget) Implements IProbeStatusBlinker.Stop
        Record("StopBlink", target)
    End Sub

    ' --- The view model's dialogs and dispatcher ---
    Public Sub ShowInformation(message As String, Optional caption As String = "") Implements IDialogService.ShowInformation
        Record(NameOf(ShowInformation), message)
    End Sub

    Public Sub ShowWarning(message As String, Optional caption As String = "") Implements IDialogService.ShowWarning
        Record(NameOf(ShowWarning), message)
    End Sub

    Public Sub ShowError(message As String, Optional caption As String = "") Implements IDialogService.ShowError
        Record(NameOf(ShowError), message)
    End Sub

    Public Function Confirm(message As String, Optional caption As String = "") As Boolean Implements IDialogService.Confirm
        ' Records the question and always declines it.
        Record(NameOf(Confirm), message)
        Return False
    End Function

    Public Function OpenFiles(title As String, initialDirectory As String, filters As IEnumerable(Of FileFilter), Optional multiSelect As Boolean = False) As String() Implements IDialogService.OpenFiles
        ' Returns no files and records nothing, as if every open dialog were cancelled.
        Return Array.Empty(Of String)()
    End Function

    Public Function SaveFile(title As String, initialDirectory As String, filters As IEnumerable(Of FileFilter), Optional defaultFileName As String = "") As String Implements IDialogService.SaveFile
        ' Returns an empty name and records nothing.
        Return String.Empty
    End Function

    Public ReadOnly Property IsOnUiThread As Boolean Implements IUiDispatcher.IsOnUiThread
        Get
            ' Always True, so callers that check this run their work inline.
            Return True
        End Get
    End Property

    Public Sub Invoke(action As Action) Implements IUiDispatcher.Invoke
        ' Runs the action at once on the calling thread. Its effects are visible when Invoke
        ' returns, and its exceptions reach the caller.
        action()
    End Sub

    Public Sub BeginInvoke(action As Action) Implements IUiDispatcher.BeginInvoke
        ' Does not defer: the action has finished before BeginInvoke returns, unlike a real queued
        ' dispatch.
        action()
    End Sub

    Public Function InvokeAsync(action As Action) As Task Implements IUiDispatcher.InvokeAsync
        ' The action runs before the task is returned. An exception it throws surfaces here, not
        ' through the task.
        action()
        Return Task.CompletedTask
    End Function

End Class
