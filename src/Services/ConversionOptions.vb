' Holds three conversion switches as a read-only snapshot.
Namespace Services
Public NotInheritable Class ConversionOptions

    Public Sub New(convertMachineMotion As Boolean, portableConversion As Boolean, convertTools As Boolean)
        _ConvertMachineMotion = convertMachineMotion
        _PortableConversion = portableConversion
        _ConvertTools = convertTools
    End Sub

    Public ReadOnly Property ConvertMachineMotion As Boolean

    Public ReadOnly Property PortableConversion As Boolean

    Public ReadOnly Property ConvertTools As Boolean

    ''' <summary>
    ''' Copies the current Procedures flags once. Later changes to those globals do not affect an
    ''' instance that has already been built.
    ''' </summary>
    Public Shared Function FromGlobals() As ConversionOptions
        Return New ConversionOptions(Procedures.ConvertMachineMotion, Procedures.PortableConversion, Procedures.ConvertTools)
    End Function

End Class
End Namespace
