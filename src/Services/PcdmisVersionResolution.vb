Namespace Services

    ''' <summary> Result of resolving the numeric PC-DMIS version to a string label and a minimum-version flag. </summary>
    Public NotInheritable Class PcdmisVersionResolution
        Public Property VersionNumber As String
        Public Property VersionNumberAsDouble As Double
        ''' <summary>
        ''' Set by the resolver, since this class only holds data and checks nothing.
        ''' </summary>
        Public Property IsBelowMinimumVersion As Boolean
    End Class

End Namespace
