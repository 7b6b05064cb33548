Namespace Services
''' <summary>
''' Plain holder for progress display values. Percent is nullable, so it can stay unset.
''' </summary>
Public Class ConversionProgress

    Public Property Percent As Integer?

    Public Property StatusText As String

    Public Property ElapsedText As String

    Public Property EstimatedText As String

    Public Property ProgressText As String

    Public Property StartTimeText As String

End Class
End Namespace
