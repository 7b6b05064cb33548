Imports System
Imports PCDLRN

Namespace Services

    ''' <summary>
    ''' Loads the destination part program ("<pp>.prg") into the running
    ''' PC-DMIS — either for a full or a partial conversion
    ''' </summary>
    Public Interface IPartProgramDestinationLoader

        ''' <summary>
        ''' Set Progress before calling OpenFull or OpenPartial, because both open methods report
        ''' through it.
        ''' </summary>
        Property Progress As IProgress(Of ConversionProgress)

        ' Opens destination program for FULL conversion
        Function OpenFull(ppName As String, interfac As String) As Boolean

        ' Opens destination program for PARTIAL conversion
        Function OpenPartial(ppName As String, interfac As String) As Boolean

    End Interface

End Namespace
