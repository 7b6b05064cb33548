Option Strict On
Option Explicit On

Namespace Services
''' <summary>
''' DTO that captures which probe characteristics were active in the
''' previous imported partprogram. Used to decide
''' which C-axis handling is applied during conversion.
''' </summary>
Public NotInheritable Class TipDetectionResult
    ''' <summary>
    ''' When True a user defined additional move Command has been found, this commands are relaed to the probe movement
    ''' </summary>
    Public Property CAxisPresent As Boolean
    ''' <summary>
    ''' When True, a userdef command with to a "Paste" or"Measure" Routine action and this a conversion to portable mode has been done
    ''' </summary>
    Public Property PortableConversion As Boolean
End Class
End Namespace
