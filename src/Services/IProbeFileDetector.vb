Imports System
Imports PCDLRN

Namespace Services

    ''' <summary>
    ''' Pure policy: walks the source part program and returns the probe-file
    ''' names referenced by <c>$VALUE = …</c> assignments.
    ''' Decides, given whether a dual-arm scan is in progress (and the engine
    ''' as the second-arm carrier).
    ''' </summary>
    Public Interface IProbeFileDetector

        ''' <summary>
        ''' dualArmMode changes which assignments count, so the same commands can give different
        ''' results.
        ''' </summary>
        Function Detect(commands As PCDLRN.Commands, dualArmMode As Boolean) As ProbeFileDetectionResult

    End Interface

End Namespace
