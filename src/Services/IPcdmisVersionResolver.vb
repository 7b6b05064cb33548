Namespace Services

    ''' <summary>
    ''' Discovers the available PC-DMIS versions and resolves the one
    ''' selected by the UI (or prompts the user when ambiguous) into a
    ''' <see cref="PcdmisVersionResolution"/>.
    ''' </summary>
    Public Interface IPcdmisVersionResolver

        ''' <summary>
        ''' Both inputs come from the version selector; the result carries the resolved version.
        ''' </summary>
        Function Resolve(selectedVersionName As String,
                         isVersionSelectorVisible As Boolean) As PcdmisVersionResolution

    End Interface

End Namespace
