Imports System.IO

Imports PcdmisSettings

''' <summary>
''' Service class to handle PCDMIS application state and file operations
''' </summary>
Public Class PCDMISService
    ''' <summary>
    ''' The name of the PCDMIS process (without extension)
    ''' </summary>
    Public Const PcdmisProcessName As String = "PCDLRN"

    ''' <summary>
    ''' Checks if PCDMIS is currently running
    ''' </summary>
    ''' <param name="process">Receives the running PCDMIS process, if any.</param>
    ''' <returns>True when a PCDMIS process was found.</returns>
    Public Function IsRunning(ByRef process As System.Diagnostics.Process) As Boolean
        ' Check if any process with the specified name exists and return it if found
        process = Nothing
        ' Returns the first process named PCDLRN, matched case-insensitively; the names of other
        ' processes are not read. Any further instances are not reported.
        For Each pr In System.Diagnostics.Process.GetProcessesByName(PcdmisProcessName)
            process = pr
            Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Gets the probefiles path from PCDMIS configuration for the given version.
    ''' </summary>
    ''' <param name="pcdmisVersion">The PCDMIS version to look up (e.g. "V230")</param>
    ''' <returns>The probefiles search path</returns>
    Public Function GetProbefilesPath(pcdmisVersion As String) As String
        Dim settingsHandler As New SettingsHandler(pcdmisVersion)

        Dim probeFilesPath As String = String.Empty

        ' Try to obtain the probefiles path from the standard option folder first,
        ' then fall back to the USER_Option folder if it is not found there.

        Dim mode As String = "Option"
        ' The Option section with key 1 is tried first, then USER_Option with key 2. An empty
        ' value counts as missing, and both missing throws.
        If Not settingsHandler.GetValue(1, mode, "LoadProbeUserSearchDirectory", probeFilesPath) OrElse String.IsNullOrEmpty(probeFilesPath) Then
            mode = "USER_Option"
            If Not settingsHandler.GetValue(2, mode, "LoadProbeUserSearchDirectory", probeFilesPath) OrElse String.IsNullOrEmpty(probeFilesPath) Then
                Throw New InvalidOperationException("LoadProbeUserSearchDirectory - Error")
            End If
        End If

        mode = "Option"
        Dim searchOrder As String = String.Empty
        ' SearchOrder must be present and non-empty, or the call throws even after a probe path
        ' was found. Its value is not returned.
        If Not settingsHandler.GetValue(1, mode, "SearchOrder", searchOrder) OrElse String.IsNullOrEmpty(searchOrder) Then
            Throw New InvalidOperationException("SearchOrder - Error")
        End If

        ' Return the obtained probe file search path
        Return probeFilesPath
    End Function

    ''' <summary>
    ''' Gets the probe file names from the specified probefiles path.
    ''' </summary>
    ''' <param name="probefilesPath">The path to search for probe files</param>
    ''' <returns>Collection of probe file names (file names only, no path)</returns>
    Public Function GetProbeFileNames(probefilesPath As String) As IEnumerable(Of String)
        ' Return empty collection if the probefiles path is empty or does not exist
        If String.IsNullOrEmpty(probefilesPath) OrElse Not Directory.Exists(probefilesPath) Then
            ' An empty or missing directory gives an empty array, not an exception. Otherwise only
            ' top-level *.PRB files are listed, and ToArray reads the directory once, at call
            ' time.
            Return Array.Empty(Of String)()
        End If

        ' Get list of probe files in the specified directory
        Dim probefiles As IEnumerable(Of String) = Directory.EnumerateFiles(probefilesPath, "*.PRB", SearchOption.TopDirectoryOnly)

        ' Extract file names only from file paths
        Return probefiles.Select(Function(file) Path.GetFileName(file)).ToArray()
    End Function
End Class
