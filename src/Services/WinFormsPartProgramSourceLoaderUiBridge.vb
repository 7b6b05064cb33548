Namespace Services
''' <summary>
''' WinForms implementation of <see cref="IPartProgramSourceLoaderUiBridge"/>.
''' Encapsulates the host touchpoints used during a tactile or laser
''' source-program open, so the UI-agnostic orchestration in
''' <see cref="PartProgramSourceLoader"/> remains portable.
'''
''' Each delegate is supplied by the host Form at construction time. The host
''' remains the source of truth for every flag and control on its panel
''' surface, which also keeps the bridge a thin adapter rather than a
''' reimplementation in miniature.
''' </summary>
Public NotInheritable Class WinFormsPartProgramSourceLoaderUiBridge
    Implements IPartProgramSourceLoaderUiBridge

    Private ReadOnly _promptCloseAlreadyOpenProgram As Func(Of Boolean)
    Private ReadOnly _applyAfterSourceLoadedUiState As Action(Of Boolean)
    Private ReadOnly _markPcdmisVisibleCheck As Action(Of Boolean)
    Private ReadOnly _ensureProbeFilesLoaded As Action
    Private ReadOnly _refreshOpenLaserEnabledState As Action

    ''' <param name="promptCloseAlreadyOpenProgram">
    ''' Asks whether an already-open program should be closed.
    ''' </param>
    ''' <param name="applyAfterSourceLoadedUiState">
    ''' Applies the host's post-open refresh.
    ''' </param>
    ''' <param name="markPcdmisVisibleCheck">
    ''' Sets the host's PCDMIS visibility check state.
    ''' </param>
    ''' <param name="ensureProbeFilesLoaded">
    ''' Makes sure the probe files are loaded.
    ''' </param>
    ''' <param name="refreshOpenLaserEnabledState">
    ''' Refreshes whether the laser program can be opened.
    ''' </param>
    Public Sub New(promptCloseAlreadyOpenProgram As Func(Of Boolean),
                   applyAfterSourceLoadedUiState As Action(Of Boolean),
                   markPcdmisVisibleCheck As Action(Of Boolean),
                   ensureProbeFilesLoaded As Action,
                   refreshOpenLaserEnabledState As Action)
        ' Each of the five hooks is mandatory, so a missing one fails at construction instead of
        ' during a source load.
        ArgumentNullException.ThrowIfNull(promptCloseAlreadyOpenProgram, NameOf(promptCloseAlreadyOpenProgram))
        ArgumentNullException.ThrowIfNull(applyAfterSourceLoadedUiState, NameOf(applyAfterSourceLoadedUiState))
        ArgumentNullException.ThrowIfNull(markPcdmisVisibleCheck, NameOf(markPcdmisVisibleCheck))
        ArgumentNullException.ThrowIfNull(ensureProbeFilesLoaded, NameOf(ensureProbeFilesLoaded))
        ArgumentNullException.ThrowIfNull(refreshOpenLaserEnabledState, NameOf(refreshOpenLaserEnabledState))
        _promptCloseAlreadyOpenProgram = promptCloseAlreadyOpenProgram
        _applyAfterSourceLoadedUiState = applyAfterSourceLoadedUiState
        _markPcdmisVisibleCheck = markPcdmisVisibleCheck
        _ensureProbeFilesLoaded = ensureProbeFilesLoaded
        _refreshOpenLaserEnabledState = refreshOpenLaserEnabledState
    End Sub

    Public Function PromptCloseAlreadyOpenProgram() As Boolean Implements IPartProgramSourceLoaderUiBridge.PromptCloseAlreadyOpenProgram
        ' The host's answer is returned unchanged. The bridge has no default and never shows a
        ' prompt itself.
        Return _promptCloseAlreadyOpenProgram.Invoke()
    End Function

    Public Sub ApplyAfterSourceLoadedUiState(dualArmMode As Boolean) Implements IPartProgramSourceLoaderUiBridge.ApplyAfterSourceLoadedUiState
        ' The dual-arm flag is forwarded without interpretation. Any layout differences between
        ' the modes belong to the host.
        _applyAfterSourceLoadedUiState.Invoke(dualArmMode)
    End Sub

    Public Sub MarkPcdmisVisibleCheck(checked As Boolean) Implements IPartProgramSourceLoaderUiBridge.MarkPcdmisVisibleCheck
        ' Only the host's check state changes. This bridge keeps no copy of the value.
        _markPcdmisVisibleCheck.Invoke(checked)
    End Sub

    Public Sub EnsureProbeFilesLoaded() Implements IPartProgramSourceLoaderUiBridge.EnsureProbeFilesLoaded
        ' Nothing here records whether probe files are already loaded. Whether repeated calls
        ' reload them is decided by the host callback.
        _ensureProbeFilesLoaded.Invoke()
    End Sub

    Public Sub RefreshOpenLaserEnabledState() Implements IPartProgramSourceLoaderUiBridge.RefreshOpenLaserEnabledState
        ' The host re-evaluates and applies the enabled state. The bridge neither caches nor
        ' computes it.
        _refreshOpenLaserEnabledState.Invoke()
    End Sub

End Class
End Namespace
