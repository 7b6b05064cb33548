' Shows only the file name of a bound path string, falling back to the full path when no name can
' be taken from it. Nothing or an empty string gives an empty result, and the conversion is
' one-way.
Imports System
Imports System.IO
Imports System.Windows.Data

Namespace View

  Public Class PathToFileNameConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object,
                            ByVal targetType As Type,
                            ByVal parameter As Object,
                            ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
      Dim full_path As String = TryCast(value, String)
      If String.IsNullOrEmpty(full_path) Then Return String.Empty

      Try
        Dim file_name As String = Path.GetFileName(full_path)
        ' A path ending in a separator, such as "C:\logs\", has no file name, so the whole path is
        ' shown instead of a blank.
        Return If(String.IsNullOrEmpty(file_name), full_path, file_name)
      Catch
        ' If GetFileName throws, for instance on invalid path characters, the raw string is shown.
        Return full_path
      End Try
    End Function

    Public Function ConvertBack(ByVal value As Object,
                                ByVal targetType As Type,
                                ByVal parameter As Object,
                                ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
      Return Binding.DoNothing
    End Function
  End Class

End Namespace
