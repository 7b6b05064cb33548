Namespace Services

    ''' <summary> Outcome of scanning a partprogram’s commands for probe file names. </summary>
    Public NotInheritable Class ProbeFileDetectionResult
        ''' <summary>
        ''' Empty means no probe file was found, and callers then keep their previous value.
        ''' </summary>
        Public Property MasterArmProbeFile As String = String.Empty
        Public Property SlaveArmProbeFile As String = String.Empty
    End Class

End Namespace
