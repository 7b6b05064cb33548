' Holds an immutable pass or fail result of a preflight check, built only through the shared Ok
' and Fail factories because the constructor is private.
Namespace Services
    ''' <summary>
    ''' Result object for explicit preflight validation.
    ''' </summary>
    Public NotInheritable Class ConversionPreflightResult
        Private Sub New(isValid As Boolean, errorMessage As String)
            Me.IsValid = isValid
            Me.ErrorMessage = errorMessage
        End Sub

        Public ReadOnly Property IsValid As Boolean
        Public ReadOnly Property ErrorMessage As String

        Public Shared Function Ok() As ConversionPreflightResult
            ' Ok always pairs IsValid True with String.Empty, while Fail stores its message as
            ' given, even Nothing.
            Return New ConversionPreflightResult(True, String.Empty)
        End Function

        Public Shared Function Fail(message As String) As ConversionPreflightResult
            Return New ConversionPreflightResult(False, message)
        End Function
    End Class
End Namespace
