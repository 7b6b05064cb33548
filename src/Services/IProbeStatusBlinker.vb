Namespace Services

    ''' <summary>
    ''' Identifies which probe-status indicator the UI should animate while the
    ''' conversion command is executed. The mapping of each target to a concrete
    ''' WPF label is owned by the UI layer, not the service.
    ''' </summary>
    Public Enum ProbeBlinkTarget

        ''' <summary>
        ''' Each target is toggled on its own.
        ''' </summary>
        Arm1 = 0
        Arm2 = 1
        ScanConversionType = 2

    End Enum

    ''' <summary>
    ''' Abstraction for the "status flash" on the probe-status indicators (changed from "red" to "blue").
    ''' Hides the names of the concrete XAML controls.
    '''
    ''' Implementation lives in the UI layer
    ''' </summary>
    Public Interface IProbeStatusBlinker

        ''' <summary>
        ''' Callers pair each Start with a Stop for the same target.
        ''' </summary>
        Sub Start(target As ProbeBlinkTarget)
        ''' <summary>
        ''' Stop is bracketed because it is a Visual Basic keyword.
        ''' </summary>
        Sub [Stop](target As ProbeBlinkTarget)

    End Interface

End Namespace
