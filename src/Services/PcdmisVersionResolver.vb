Namespace Services
''' <summary>
''' Default <see cref="IPcdmisVersionResolver"/> implementation.
'''
''' Resolves the selected PCDMIS version name to the
''' <see cref="Procedures.PCDMIS_Version"/> entry and evaluates the convertible
''' range.
''' </summary>
Public NotInheritable Class PcdmisVersionResolver
    Implements IPcdmisVersionResolver

    ''' <summary>The minimum PCDMIS version number (inclusive) supported by the
    ''' converter.  Versions strictly below this value are rejected by the
    ''' caller, who is responsible for displaying the Below Minimum Version
    ''' dialog.</summary>
    Public Const MinimumVersionNumber As Double = 8.1

    ''' <inheritdoc />
    Public Function Resolve(selectedVersionName As String, isVersionSelectorVisible As Boolean) As PcdmisVersionResolution Implements IPcdmisVersionResolver.Resolve
        Dim versionNumber As String = String.Empty

        If isVersionSelectorVisible Then
            ' User manually selected the version
            ' Iterate through the PCDMIS_Version array until the version matches and grab the correct version number.
            Procedures.ct1 = 1

            Do Until Procedures.ct1 > 100
                ' Names are compared ordinally and case-sensitively over entries 1 to 100.
                If String.Equals(selectedVersionName, Procedures.PCDMIS_Version(Procedures.ct1).strVersionName, System.StringComparison.Ordinal) Then
                    versionNumber = Procedures.PCDMIS_Version(Procedures.ct1).strVersionNumber
                    Exit Do
                End If

                Procedures.ct1 += 1
            Loop
        Else
            ' No version selection required
            ' Highest PCDMIS version number retrieved
            versionNumber = Procedures.PCDMIS_Version(1).strVersionNumber
        End If

        ' An unmatched name yields an empty version number and 0.0, which is not flagged as below
        ' minimum.
        Dim versionNumberAsDouble As Double = 0.0R
        If Not String.IsNullOrEmpty(versionNumber) Then
            versionNumberAsDouble = CDbl(versionNumber)
        End If

        ' Example: 7.5 is below minimum, while 8.1 and 0.0 are not.
        Return New PcdmisVersionResolution() With {
            .VersionNumber = versionNumber,
            .VersionNumberAsDouble = versionNumberAsDouble,
            .IsBelowMinimumVersion = (versionNumberAsDouble > 0.0R AndAlso versionNumberAsDouble < MinimumVersionNumber)
        }
    End Function
End Class
End Namespace
