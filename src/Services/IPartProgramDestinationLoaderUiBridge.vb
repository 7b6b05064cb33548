Namespace Services

    ''' <summary>
    ''' Abstraction for the GUI-only operations the <see cref="IPartProgramDestinationLoader"/>
    ''' needs to perform.
    '''
    ''' Implementation lives in the UI layer
    ''' </summary>
    Public Interface IPartProgramDestinationLoaderUiBridge

        Sub DisablePartialConversion()
        Sub ShowPartProgramAlreadyExists(fileName As String)
        Sub MarkPcdmisVisibleCheck(checked As Boolean)
        ''' <summary>
        ''' The Type1 and Type2 calls match the two conversion types and are used separately.
        ''' </summary>
        Sub AppendGlobalConversionType1Comments()
        Sub AppendGlobalConversionType2Comments()
        Sub EnableScanAutoSaveTimer()
        Sub ShowLoaderError(header As String, message As String)
        ''' <summary>
        ''' The partial-conversion label is required, so this is reported when it is missing.
        ''' </summary>
        Sub ShowPartialConversionLabelMissing()

    End Interface

End Namespace
