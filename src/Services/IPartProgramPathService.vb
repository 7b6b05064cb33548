Namespace Services

    ''' <summary>
    ''' Provides for nominal parts from the chosen source part-program name.
    ''' </summary>
    Public Interface IPartProgramPathService
        ''' <summary>
        ''' One source path yields the related paths as a single PartProgramPaths value.
        ''' </summary>
        Function Derive(sourcePartProgramPath As String) As PartProgramPaths
    End Interface

End Namespace
