' Small working replacement of the PcdmisSettings library, which reads the installed PC-DMIS
' versions and their settings. Written from the program's callers (PcdmisService.vb, the view
' model's version list). It reads the registry (under Mono: files under ~/.mono/registry):
'   HKEY_CURRENT_USER\Software\Hexagon\PC-DMIS\<version>            one key per installed version
'       ExePath        full path of the version's PCDLRN.exe (its folder name is the version name)
'       VersionNumber  the version number, e.g. "14.1" (also the suffix of PCDLRN.Application.<n>)
'   HKEY_CURRENT_USER\Software\Hexagon\PC-DMIS\<version>\<mode>     the settings of one mode
'       <key>          a setting, e.g. Option\LoadProbeUserSearchDirectory, Option\SearchOrder
Imports Microsoft.Win32

Namespace PcdmisSettings

    ''' <summary>One installed PC-DMIS version.</summary>
    Public Class clsPCDVersion
        Public Property VersionFullPath As String
        Public Property VersionNumber As String
    End Class

    ''' <summary>Lists the installed PC-DMIS versions, the newest version number first.</summary>
    Public NotInheritable Class PC_DMIS_InstalledVersions
        Public Const RootKey As String = "Software\Hexagon\PC-DMIS"

        Public Shared Function GetInstalledVersions() As List(Of clsPCDVersion)
            Dim versions As New List(Of clsPCDVersion)
            Using root = Registry.CurrentUser.OpenSubKey(RootKey)
                If root Is Nothing Then Return versions
                For Each name In root.GetSubKeyNames()
                    Using key = root.OpenSubKey(name)
                        Dim exePath = TryCast(key.GetValue("ExePath"), String)
                        If String.IsNullOrEmpty(exePath) Then Continue For
                        versions.Add(New clsPCDVersion With {
                            .VersionFullPath = exePath,
                            .VersionNumber = If(TryCast(key.GetValue("VersionNumber"), String), String.Empty)})
                    End Using
                Next
            End Using
            Return versions.OrderByDescending(Function(v) Val(v.VersionNumber)).ToList()
        End Function
    End Class

    ''' <summary>Reads the settings of one PC-DMIS version.</summary>
    Public Class SettingsHandler
        Private ReadOnly _version As String

        Public Sub New(pcdmisVersion As String)
            _version = pcdmisVersion
        End Sub

        ''' <summary>
        ''' Reads <paramref name="key"/> of <paramref name="mode"/> into <paramref name="value"/>.
        ''' The section number tells which table of the store the mode belongs to; the
        ''' replacement keeps every mode in a key of its own, so it is not needed here.
        ''' </summary>
        Public Function GetValue(section As Integer, mode As String, key As String, ByRef value As String) As Boolean
            Using modeKey = Registry.CurrentUser.OpenSubKey(PC_DMIS_InstalledVersions.RootKey & "\" & _version & "\" & mode)
                Dim found = If(modeKey Is Nothing, Nothing, modeKey.GetValue(key))
                If found Is Nothing Then Return False
                value = CStr(found)
                Return True
            End Using
        End Function
    End Class

End Namespace
