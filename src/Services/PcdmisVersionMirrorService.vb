' Copies the installed version list into the 1-based PCDMIS_Version globals, and shows the version
' selector only when at least one version is installed.
Namespace Services

    ''' <summary> Implementation of <see cref="IPcdmisVersionMirrorService"/>. </summary>
    Public NotInheritable Class PcdmisVersionMirrorService
        Implements IPcdmisVersionMirrorService

        Public Sub PopulateGlobals(vm As LaserConverter.ViewModel.AppWindowView) Implements IPcdmisVersionMirrorService.PopulateGlobals
            ArgumentNullException.ThrowIfNull(vm, NameOf(vm))
            Dim versions = vm.InstalledPCDVersionList
            If versions IsNot Nothing Then
                For Each ver In versions
                    ' IndexOf finds the first equal entry, so the list's first item fills slot 1,
                    ' and equal items share one slot.
                    Dim i As Integer = versions.IndexOf(ver) + 1
                    ' Strips \PCDLRN.exe case-sensitively and keeps the last folder.
                    ' C:\Apps\V1\PCDLRN.exe gives path C:\Apps\V1 and name V1, and a null path
                    ' gives empty strings.
                    Dim pathFromVersion As String = If(ver.VersionFullPath, String.Empty).Replace("\PCDLRN.exe", String.Empty)
                    Dim folders As String() = pathFromVersion.Split("\"c)
                    Dim folder As String = If(folders.Length > 0, folders(folders.Length - 1), String.Empty)
                    PCDMIS_Version(i).strInstPath = pathFromVersion
                    PCDMIS_Version(i).strVersionName = folder
                    PCDMIS_Version(i).strVersionNumber = ver.VersionNumber
                Next
            End If
            vm.IsPCDVersionSelectorVisible = (versions IsNot Nothing AndAlso versions.Count > 0)
        End Sub

    End Class

End Namespace
