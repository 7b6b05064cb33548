' Mirrors BooleanToVisibilityConverter with the sense reversed: True collapses the element, and
' False or a non-Boolean value shows it. Only Collapsed converts back to True.
Imports System
Imports System.Windows
Imports System.Windows.Data

Namespace View

  Public Class InverseBooleanToVisibilityConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object,
                                   ByVal targetType As Type,
                                   ByVal parameter As Object,
                                   ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
      If TypeOf value Is Boolean Then
        Return If(CBool(value), Visibility.Collapsed, Visibility.Visible)
      Else
        ' Unlike the non-inverse converter, Nothing or a non-Boolean value here makes the element
        ' visible.
        Return Visibility.Visible
      End If
    End Function

    Public Function ConvertBack(ByVal value As Object,
                                       ByVal targetType As Type,
                                       ByVal parameter As Object,
                                       ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
      ' Visible, Hidden and Nothing all give False.
      Return (value IsNot Nothing AndAlso value.Equals(Visibility.Collapsed))
    End Function
  End Class

End Namespace
