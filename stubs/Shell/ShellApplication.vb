' Plain stand-in for the Windows desktop shell (CreateObject("shell.application")). It does not
' open anything: it writes the verb and the file it was asked to open to standard output.
Imports System.Runtime.InteropServices

Namespace Shell

    <ProgId("Shell.Application")>
    Public Class ShellApplication
        Public Sub ShellExecute(file As String, Optional args As Object = Nothing, Optional dir As Object = Nothing, Optional verb As Object = Nothing, Optional show As Object = Nothing)
            Console.WriteLine("shell: {0} {1}", verb, file)
        End Sub
    End Class

End Namespace
