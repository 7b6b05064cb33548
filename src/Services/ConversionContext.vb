' Holds one shared diagnostics instance for the rest of the program.
Namespace Services
Public Module ConversionContext

    Private _diagnostics As IConversionDiagnostics

    ''' <summary>
    ''' Returns Nothing until Initialize has been called.
    ''' </summary>
    Public ReadOnly Property Diagnostics As IConversionDiagnostics
        Get
            Return _diagnostics
        End Get
    End Property

    Public Sub Initialize(diagnostics As IConversionDiagnostics)
        _diagnostics = diagnostics
    End Sub

End Module
End Namespace
