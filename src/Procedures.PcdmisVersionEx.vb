Partial Module Procedures

    '++ Common code for both PCDMIS_14 and PCDMIS_17 register.
    Public Structure PCDMIS_Version_EX
        ''' <summary>
        ''' One installed version's details; the version number is held both as text and as a
        ''' Double.
        ''' </summary>
        Dim strInstPath As String
        Dim strVersionName As String
        Dim strVersionNumber As String
        Dim dblVersionNumber As Double
    End Structure
End Module
