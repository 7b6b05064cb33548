Imports System
Imports System.Windows.Data

Namespace View

  ''' <summary>
  ''' Formats an integer progress value as a percent label for WPF bindings and works one way only:
  ''' Convert builds the text, and ConvertBack returns nothing to the source.
  ''' </summary>
  Public Class ProgressToStringConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object,
                            ByVal targetType As Type,
                            ByVal parameter As Object,
                            ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
      ' Only a boxed Integer is formatted, with no clamping, so 42 gives "42 %" and 130 gives "130
      ' %". Double, Nothing and other types give "0 %".
      If TypeOf value Is Integer Then
        ' The interpolation formats with the current thread culture, not the culture argument.
        Return $"{CInt(value)} %"
      Else
        Return "0 %"
      End If
    End Function

    Public Function ConvertBack(ByVal value As Object,
                                ByVal targetType As Type,
                                ByVal parameter As Object,
                                ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
      ' Binding.DoNothing makes the binding engine leave the source value unchanged.
      Return Binding.DoNothing
    End Function
  End Class

End Namespace
