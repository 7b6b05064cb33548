Namespace Services

    ''' <summary>
    ''' Abstraction for UI mapping functions required by Open part programs
    '''
    ''' Implementation lives in the UI layer
    ''' </summary>
    Public Interface IPartProgramOpenUiBridge

        ' Tactile branch 
        Function PromptForTactilePartProgram() As String
        ''' <summary>
        ''' MarkTactileOpenStarting is undone by ResetTactileOpenAfterError when the open fails.
        ''' </summary>
        Sub MarkTactileOpenStarting()
        Sub ShowSourcePartProgram(path As String)
        Sub ShowDestinationPartProgram(path As String)
        Sub ResetTactileOpenAfterError()

        ' Laser branch
        Sub EnablePartialConversionToggle()
        ''' <summary>
        ''' MarkLaserOpenStarting is undone by ResetLaserOpenAfterError on failure.
        ''' </summary>
        Sub MarkLaserOpenStarting()
        ''' <summary>
        ''' canStartConversion decides whether starting the conversion is allowed once the open
        ''' succeeds.
        ''' </summary>
        Sub ApplyLaserOpenSuccessUiState(canStartConversion As Boolean)
        Sub ResetLaserOpenAfterError()
        Sub ShowMissingCloudLabel()

        ' --- Common error surfaces ----------------------------------------
        '     - tactile-open error buttons to user
        Sub ShowLaserOpenError(header As String, message As String)

    End Interface

End Namespace
