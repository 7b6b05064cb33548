' Returns True when the bound culture's language matches the two-letter code given as the
' converter parameter, for example to mark the entry of the active language. An empty or missing
' value or parameter, or any exception, gives False, and conversion back is not supported.
Imports System
Imports System.Windows.Data
Imports System.Windows.Markup

Namespace View

  Public Class Converter_CultureToBoolean
    Implements IValueConverter

    Public Function Convert(ByVal value As Object,
                            ByVal targetType As Type,
                            ByVal parameter As Object,
                            ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
      Dim current_culture As String = String.Empty

      Try

        ' Parameter should contain a language name (e.g. de, en, fr, it, da, pl, nl, es, pt, tr, ko, hi)
        Dim desired_culture_to_check As Globalization.CultureInfo = TryCast(value, Globalization.CultureInfo)
        If desired_culture_to_check IsNot Nothing Then
          ' A CultureInfo value is reduced to its two-letter code, so de-DE gives "de". Otherwise
          ' a string value is used as is, and any other type becomes empty.
          current_culture = desired_culture_to_check.TwoLetterISOLanguageName
        Else
          current_culture = TryCast(value, String)
          If current_culture Is Nothing Then current_culture = String.Empty
        End If
        Dim culture_to_check As String = TryCast(parameter, String)
        If String.IsNullOrEmpty(current_culture) OrElse String.IsNullOrEmpty(culture_to_check) Then Return False
        ' Both sides are trimmed and lowercased, so a value of " DE" and a parameter of "de"
        ' match.
        Return current_culture.Trim.ToLowerInvariant.Equals(culture_to_check.Trim.ToLowerInvariant, StringComparison.Ordinal)

      Catch
      End Try
      Return False
    End Function

    Public Function ConvertBack(ByVal value As Object,
                                ByVal targetType As Type,
                                ByVal parameter As Object,
                                ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
      ' Binding.DoNothing leaves the source untouched when the target changes.
      Return Binding.DoNothing
    End Function
  End Class

End Namespace
