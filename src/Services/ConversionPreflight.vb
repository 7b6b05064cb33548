' Checks the source program before conversion starts and reports a failure with a user-facing
' message.
Namespace Services
Public NotInheritable Class ConversionPreflight
    Implements IConversionPreflight

    Private Const CloudLabelMissingMessage As String = "I can't find the ""CLOUD"" label indicating the CLOUD position. " &
                                                        "Please add a label called ""CLOUD"" in the source partprogram before " &
                                                        "to start conversion. "

    ''' <summary>
    ''' VerifyCloudLabel receives commandFail. If it is True after the call, the check fails with
    ''' the fixed message asking for a CLOUD label; otherwise the result is Ok.
    ''' </summary>
    Public Function Validate() As ConversionPreflightResult Implements IConversionPreflight.Validate
        Dim commandFail As Boolean = False
        VerifyCloudLabel(commandFail)
        If commandFail Then
            Return ConversionPreflightResult.Fail(CloudLabelMissingMessage)
        End If

        Return ConversionPreflightResult.Ok()
    End Function

End Class
End Namespace
