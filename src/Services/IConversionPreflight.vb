Namespace Services

    ''' <summary>
    ''' Decides whether the current configuration is safe to launch. Pure read-
    ''' only validation. Leaves UI and mutations to the orchestrator.
    ''' </summary>
    Public Interface IConversionPreflight

        ''' <summary>
        ''' Validate only reports; the caller decides what to show or undo.
        ''' </summary>
        Function Validate() As ConversionPreflightResult

    End Interface

End Namespace
