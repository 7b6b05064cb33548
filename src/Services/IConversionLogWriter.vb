' Log-writing contract; each member receives the target path, so the file is chosen per call.
Imports System.Collections.Generic

Namespace Services

    ''' <summary>
    ''' Writes the conversion log file.
    ''' </summary>
    Public Interface IConversionLogWriter

        ''' <summary>
        ''' The start time arrives as preformatted text, not a Date.
        ''' </summary>
        Sub WriteHeader(logPath As String, applicationTitle As String, sourcePartProgramPath As String, targetPartProgramPath As String, conversionStartedOn As String)
        Sub AppendLine(logPath As String, line As String)
        Sub AppendLines(logPath As String, lines As IEnumerable(Of String))

    End Interface

End Namespace
