Namespace Services

    ''' <summary>
    ''' Abstraction for the Open instance pipeline's UI side-effects
    ''' Hides the description of the different steps and the subtle message choreography
    ''' so the orchestrator can stop referring to concrete XAML controls or
    ''' dialog details.
    ''' </summary>
    Public Interface IPcdmisOpenUiBridge

        ' Cursor / busyness
        Sub SetBusyCursor(busy As Boolean)

        ' Post-open happy-path UI state
        Sub ApplyPostOpenUiState()

        ' --- Pre-flights --------------------------------------------------
        ' Laser-PC.DMIS already running path
        Sub ShowPcdmisAlreadyRunning()

        ' Dual-language PC-DMIS (unsupported)
        Sub ShowUnsupportedLanguageAndExit()

        ' Undetermined language
        ' Below minimal PC-MIDS version
        ' Same message for user: PC-DMIS below minimum or undetermined language
        Sub ShowUndeterminedLanguage()

        ' Present a MsgBox of type error with caption and message
        Sub ShowOpenError(header As String, message As String)

    End Interface

End Namespace
