' Routes a conversion's info, warning and error messages into one log file and remembers whether
' any warnings or errors occurred. BeginRun sets the log path and clears both flags, so it must
' come before any Record call of a run. EndRun appends a footer that depends on those flags. It
' also returns a summary with a message and a message box style, so the caller can show the
' outcome.
Namespace Services
Public NotInheritable Class ConversionDiagnostics
    Implements IConversionDiagnostics

    Private ReadOnly _logWriter As IConversionLogWriter
    Private _logPath As String = String.Empty
    Private _hasWarnings As Boolean
    Private _hasErrors As Boolean

    Public Sub New(logWriter As IConversionLogWriter)
        If logWriter Is Nothing Then
            Throw New ArgumentNullException(NameOf(logWriter))
        End If

        _logWriter = logWriter
    End Sub

    ''' <summary>
    ''' Resets the private flags and their global mirrors together, so the flags from a previous run
    ''' never carry over.
    ''' </summary>
    Public Sub BeginRun(logPath As String) Implements IConversionDiagnostics.BeginRun
        _logPath = logPath
        _hasWarnings = False
        _hasErrors = False
        WarningsFound = False
        ErrorsFound = False
    End Sub

    Public Sub RecordInfo(message As String) Implements IConversionDiagnostics.RecordInfo
        _logWriter.AppendLine(_logPath, message)
    End Sub

    ''' <summary>
    ''' Warnings and errors also set the global WarningsFound and ErrorsFound, which BeginRun clears
    ''' again.
    ''' </summary>
    Public Sub RecordWarning(message As String) Implements IConversionDiagnostics.RecordWarning
        _logWriter.AppendLine(_logPath, message)
        _hasWarnings = True
        WarningsFound = True
    End Sub

    Public Sub RecordError(message As String) Implements IConversionDiagnostics.RecordError
        _logWriter.AppendLine(_logPath, message)
        _hasErrors = True
        ErrorsFound = True
    End Sub

    ''' <summary>
    ''' Appends the footer in a single write and builds the summary. Errors take precedence over
    ''' warnings in both the footer and the summary.
    ''' </summary>
    Public Function EndRun(processedCommandCount As Integer, elapsedShort As String, completedAt As DateTime) As ConversionRunSummary Implements IConversionDiagnostics.EndRun
        Dim logLines As New List(Of String) From {
            "#",
            "#"
        }

        ' Exactly one status block is chosen: a clean result, warnings only, or errors. The errors
        ' block is written whether or not there are warnings.
        If Not _hasErrors AndAlso Not _hasWarnings Then
            logLines.Add("CONVERSION FINISHED WITH NO ERRORS OR WARNINGS. !!!")
            logLines.Add("#")
        End If

        If Not _hasErrors AndAlso _hasWarnings Then
            logLines.Add("CONVERSION FINISHED WITH NO ERRORS. !!!")
            logLines.Add("#")
        End If

        If _hasErrors Then
            logLines.Add("Please send this log file and original tactile partprogram to converter.support@northwind-instruments.example")
            logLines.Add("#")
            logLines.Add("PLEASE VERIFY PART PROGRAM FOR CONSISTENCY AND FIX THE PROBLEMS!!! USE THE PARTPROGRAM AT YOUR OWN RISK!!!")
            logLines.Add("#")
        End If

        ' The count and the elapsed text are taken as given and are not checked.
        Dim elapsedLogLine As String = "Processed " & processedCommandCount & " PC-DMIS commands in " & elapsedShort
        logLines.Add("PC-DMIS Tactile >> Laser (CMS) converter - Northwind Instruments")
        logLines.Add("Conversion END on " & Format(completedAt, "HH:mm:ss"))
        logLines.Add(elapsedLogLine)
        _logWriter.AppendLines(_logPath, logLines)

        Dim summaryMessage As String
        Dim summaryStyle As MsgBoxStyle

        ' Each branch asks for a localized text. When the lookup returns an empty string or the
        ' key itself, as with "Conversion_End_WithErrors" coming back unchanged, the built-in
        ' English text is used instead.
        If _hasErrors Then
            summaryMessage = Models.Localization.LocalizedResource.Lookup("Conversion_End_WithErrors")
            If String.IsNullOrEmpty(summaryMessage) OrElse summaryMessage = "Conversion_End_WithErrors" Then
                summaryMessage = "End partprogram Tactile >>> Laser conversion end WITH ERRORS. " &
                                 "Please see log file. " &
                                 "Tactile >>> Laser (CMS) converter will end now."
            End If
            ' The style follows severity: Critical for errors, Exclamation for warnings,
            ' Information otherwise.
            summaryStyle = MsgBoxStyle.Critical
        ElseIf _hasWarnings Then
            summaryMessage = Models.Localization.LocalizedResource.Lookup("Conversion_End_WithWarnings")
            If String.IsNullOrEmpty(summaryMessage) OrElse summaryMessage = "Conversion_End_WithWarnings" Then
                summaryMessage = "End partprogram Tactile >>> Laser conversion end WITH WARNINGS. " &
                                 "Please see log file. " &
                                 "Tactile >>> Laser (CMS) converter will end now."
            End If
            summaryStyle = MsgBoxStyle.Exclamation
        Else
            summaryMessage = Models.Localization.LocalizedResource.Lookup("Conversion_End_NoErrors")
            If String.IsNullOrEmpty(summaryMessage) OrElse summaryMessage = "Conversion_End_NoErrors" Then
                summaryMessage = "End partprogram Tactile >>> Laser conversion end with NO Errors or Warnings. " &
                                 "Tactile >>> Laser (CMS) converter will end now."
            End If
            summaryStyle = MsgBoxStyle.Information
        End If

        Return New ConversionRunSummary(_hasErrors, _hasWarnings, summaryMessage, summaryStyle)
    End Function

    Public ReadOnly Property HasWarnings As Boolean Implements IConversionDiagnostics.HasWarnings
        Get
            Return _hasWarnings
        End Get
    End Property

    Public ReadOnly Property HasErrors As Boolean Implements IConversionDiagnostics.HasErrors
        Get
            Return _hasErrors
        End Get
    End Property

End Class
End Namespace
