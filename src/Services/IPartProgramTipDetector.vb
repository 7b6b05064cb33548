Imports PCDLRN

Namespace Services

    ''' <summary>
    ''' Pure scan over a source <see cref="PCDLRN.Commands"/> collection: detects
    ''' tips definition SCAN
    ''' </summary>
    Public Interface IPartProgramTipDetector

        ''' <summary>
        ''' Only reads commands and returns its findings as a TipDetectionResult.
        ''' </summary>
        Function Detect(commands As PCDLRN.Commands) As TipDetectionResult

    End Interface

End Namespace
