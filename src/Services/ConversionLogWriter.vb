' Writes the conversion log as plain text. WriteHeader creates or overwrites the file, so it must
' run before any append, or the appended lines are lost. AppendLine and AppendLines open the file
' in append mode and close it again on every call, so nothing stays open between writes.
' AppendLines writes its whole batch through a single open.
Imports System.IO

Namespace Services
Public NotInheritable Class ConversionLogWriter
    Implements IConversionLogWriter

    Public Sub WriteHeader(logPath As String, applicationTitle As String, sourcePartProgramPath As String, targetPartProgramPath As String, conversionStartedOn As String) Implements IConversionLogWriter.WriteHeader
        ' Opening with append set to False truncates any earlier log at this path.
        Using sw As StreamWriter = New StreamWriter(logPath, False)
            sw.WriteLine(applicationTitle)
            sw.WriteLine("#")
            sw.WriteLine("Source Partprogram: " & sourcePartProgramPath)
            sw.WriteLine("Laser Partprogram: " & targetPartProgramPath)
            sw.WriteLine("Conversion started on " & conversionStartedOn)
            sw.WriteLine("#")
            sw.WriteLine("#")
        End Using
    End Sub

    Public Sub AppendLine(logPath As String, line As String) Implements IConversionLogWriter.AppendLine
        Using sw As StreamWriter = New StreamWriter(logPath, True)
            sw.WriteLine(line)
        End Using
    End Sub

    Public Sub AppendLines(logPath As String, lines As IEnumerable(Of String)) Implements IConversionLogWriter.AppendLines
        ' A single writer is used for the whole sequence, so one call writes the whole footer.
        Using sw As StreamWriter = New StreamWriter(logPath, True)
            For Each line As String In lines
                sw.WriteLine(line)
            Next
        End Using
    End Sub

End Class
End Namespace
