Namespace Services
''' <summary>
''' Value object carrying the four file paths that flow through
''' part-program management: the original tactile source, the two possible
''' converted laser programs, and the textual conversion log file emitted
''' by the converter.
''' </summary>
Public NotInheritable Class PartProgramPaths
    ''' <summary>Absolute path of the original tactile source part program.</summary>
    Public Property SourcePath As String
    ''' <summary>Absolute path of the converted laser part program (Mode 1).</summary>
    Public Property LaserMode1Path As String
    ''' <summary>Absolute path of the converted laser part program (Mode 2).</summary>
    Public Property LaserMode2Path As String
    ''' <summary>Absolute path of the textual conversion log file.</summary>
    Public Property ConversionLogPath As String
End Class
End Namespace
