' Stores a layout version as invariant-culture integer text in its own file, and compares it with
' the current version before a saved layout is reused. Reads and deletes swallow errors and treat
' a missing or unusable file as incompatible, while WriteVersion lets I/O exceptions reach its
' caller.
Imports System.IO
Imports System.Globalization

Namespace Services
    ''' <summary>
    ''' Small helper that reads/writes/deletes the numeric dock-layout version file
    ''' next to the layout itself. The version file lets the app discard a stale
    ''' layout when the panel set changes, avoiding a corrupted dock state.
    ''' </summary>
    Friend Module DockLayoutVersionStore

        Public Function IsCompatible(versionFilePath As String, currentVersion As Integer) As Boolean
            If String.IsNullOrEmpty(versionFilePath) Then
                Return False
            End If

            Try
                If Not File.Exists(versionFilePath) Then
                    Return False
                End If

                Dim versionText As String = File.ReadAllText(versionFilePath).Trim()
                Dim storedVersion As Integer
                ' The trimmed text is parsed with invariant culture, so ' 3' followed by a newline
                ' matches current version 3, while '3.0', 'v3' or an empty file returns False.
                If Not Integer.TryParse(versionText, NumberStyles.Integer, CultureInfo.InvariantCulture, storedVersion) Then
                    Return False
                End If

                Return storedVersion = currentVersion
            Catch
                Return False
            End Try
        End Function

        Public Sub WriteVersion(versionFilePath As String, currentVersion As Integer)
            If String.IsNullOrEmpty(versionFilePath) Then
                Return
            End If

            ' The parent folder is created first so the first write does not fail; a bare file
            ' name has no directory part and is written relative to the current directory.
            Dim versionDirectory As String = Path.GetDirectoryName(versionFilePath)
            If Not String.IsNullOrEmpty(versionDirectory) Then
                Directory.CreateDirectory(versionDirectory)
            End If
            File.WriteAllText(versionFilePath, currentVersion.ToString(CultureInfo.InvariantCulture))
        End Sub

        Public Sub Delete(versionFilePath As String)
            If String.IsNullOrEmpty(versionFilePath) Then
                Return
            End If

            Try
                If File.Exists(versionFilePath) Then
                    File.Delete(versionFilePath)
                End If
            Catch
                ' Best-effort cleanup.
            End Try
        End Sub
    End Module
End Namespace
