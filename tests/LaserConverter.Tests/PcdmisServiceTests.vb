Imports System.IO
Imports Xunit

''' <summary>The probe folder and probe files of a PC-DMIS version (job: choose the laser probe file).</summary>
Public Class PcdmisServiceTests

    Private Shared Function WriteVersionSettings(version As String, values As IDictionary(Of String, String)) As String
        Dim keyPath = PcdmisSettings.PC_DMIS_InstalledVersions.RootKey & "\" & version & "\Option"
        Using key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(keyPath)
            For Each pair In values
                key.SetValue(pair.Key, pair.Value)
            Next
        End Using
        Return PcdmisSettings.PC_DMIS_InstalledVersions.RootKey & "\" & version
    End Function

    <Fact>
    Public Sub ProbeFolderFromSettingsListsOnlyTheProbeFiles()
        Dim folder = Path.Combine(Path.GetTempPath(), "probes-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        File.WriteAllText(Path.Combine(folder, "LASER_A.PRB"), "")
        File.WriteAllText(Path.Combine(folder, "notes.txt"), "")
        Dim version = "Test " & Guid.NewGuid().ToString("N")
        Dim key = WriteVersionSettings(version, New Dictionary(Of String, String) From {
            {"LoadProbeUserSearchDirectory", folder}, {"SearchOrder", "1"}})
        Try
            Dim service As New PCDMISService()
            Dim probePath = service.GetProbefilesPath(version)
            Assert.Equal(folder, probePath)
            Assert.Equal({"LASER_A.PRB"}, service.GetProbeFileNames(probePath).ToArray())
        Finally
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(key)
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub ProbeFolderWithoutSearchOrderIsAnError()
        Dim version = "Test " & Guid.NewGuid().ToString("N")
        Dim key = WriteVersionSettings(version, New Dictionary(Of String, String) From {
            {"LoadProbeUserSearchDirectory", Path.GetTempPath()}})
        Try
            Dim ex = Assert.Throws(Of InvalidOperationException)(Function() New PCDMISService().GetProbefilesPath(version))
            Assert.Equal("SearchOrder - Error", ex.Message)
        Finally
            Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(key)
        End Try
    End Sub

End Class
