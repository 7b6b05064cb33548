' Maps a Boolean binding source to WPF visibility and back: True shows the element, while False or
' any non-Boolean value collapses it.
Imports System
Imports System.Windows
Imports System.Windows.Data

Namespace View

  Public Class BooleanToVisibilityConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object,
                            ByVal targetType As Type,
                            ByVal parameter As Object,
                            ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
      ' A Nothing or non-Boolean value, such as an unset binding, falls to Collapsed instead of
      ' reaching CBool.
      If TypeOf value Is Boolean Then
        Return If(CBool(value), Visibility.Visible, Visibility.Collapsed)
      Else
        Return Visibility.Collapsed
      End If
    End Function

    Public Function ConvertBack(ByVal value As Object,
                                ByVal targetType As Type,
                                ByVal parameter As Object,
                                ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
      ' Only Visible maps back to True. Hidden, Collapsed and Nothing all give False.
      Return (value IsNot Nothing AndAlso value.Equals(Visibility.Visible))
    End Function
  End Class

End Namespace
