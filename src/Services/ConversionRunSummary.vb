Namespace Services
    ''' <summary>
    ''' End-of-run decision object consumed by the view layer to set the
    ''' PCDMIS-visible checkbox, show completion UI, and finalize the host.
    ''' </summary>
    Public NotInheritable Class ConversionRunSummary

        Public ReadOnly Property HasErrors As Boolean
        Public ReadOnly Property HasWarnings As Boolean
        Public ReadOnly Property CompletionMessage As String
        Public ReadOnly Property CompletionIcon As MsgBoxStyle

        ''' <summary>
        ''' The flags are independent; nothing here forces both true to be allowed or disallowed.
        ''' The message and icon are stored unvalidated for the view to display.
        ''' </summary>
        Public Sub New(hasErrors As Boolean, hasWarnings As Boolean,
                       completionMessage As String, completionIcon As MsgBoxStyle)
            Me.HasErrors = hasErrors
            Me.HasWarnings = hasWarnings
            Me.CompletionMessage = completionMessage
            Me.CompletionIcon = completionIcon
        End Sub
    End Class
End Namespace
