Namespace Services
''' <summary>
''' Single "description + pattern" pair used to build the OS file-picker
''' filter string.
''' </summary>
Public Class FileFilter
    Public Property Description As String
    Public Property Pattern As String

    Public Sub New(description As String, pattern As String)
        Me.Description = description
        Me.Pattern = pattern
    End Sub

    Friend Function ToWinFormsFilter() As String
        ' Joins with the pipe WinForms expects between description and pattern, e.g. ("Text
        ' files", "*.txt") gives "Text files|*.txt".
        Return $"{Description}|{Pattern}"
    End Function
End Class
End Namespace
