Namespace Services

    ''' <summary>
    ''' Opens the source part program (".prg") into PC-DMIS, lang-specific by default
    ''' but made fallible and V11-sufficient by try/catch.
    ''' </summary>
    Public Interface IPartProgramSourceLoader

        ''' <summary>
        ''' Takes the same ppName and interfac pair as the destination loader.
        ''' </summary>
        Function OpenSource(ppName As String, interfac As String) As Boolean

    End Interface

End Namespace
