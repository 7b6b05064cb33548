Namespace Services

    ''' <summary>
    ''' Abstraction for the GUI-only operations the <see cref="IPartProgramSourceLoader"/>
    ''' needs to perform.
    '''
    ''' Implementation lives in the UI layer
    ''' </summary>
    Public Interface IPartProgramSourceLoaderUiBridge

        ' Block UI thread and ask the user whether to close an already open source program in PC-DMIS
        Function PromptCloseAlreadyOpenProgram() As Boolean

        ' Set GUI controls after source part program was successfully loaded
        Sub ApplyAfterSourceLoadedUiState(dualArmMode As Boolean)

        ' Enable/disable the .vue file controls
        Sub MarkPcdmisVisibleCheck(checked As Boolean)

        ' Restore probe files in combo box after ResetLaserOpenAfterError() disabled that feature
        Sub EnsureProbeFilesLoaded()

        ' Open the Laser PP if Scan PP has dual arm and Scan arm-1 is loaded
        ' Disabled if Laser PP has been opened
        Sub RefreshOpenLaserEnabledState()

    End Interface

End Namespace
