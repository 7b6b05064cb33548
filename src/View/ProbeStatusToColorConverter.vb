' Colours a probe status indicator from a ProbeSelectionStatus value. Selected is green-yellow, an
' open drop-down is dark grey and every other status is dark orange. A value of any other type,
' including Nothing, is dark grey.
Imports System
Imports System.Windows.Data
Imports System.Windows.Media
Imports LaserConverter.ViewModel

Namespace View

  Public Class ProbeStatusToColorConverter
    Implements IValueConverter

    Public Function Convert(ByVal value As Object,
                            ByVal targetType As Type,
                            ByVal parameter As Object,
                            ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
      Dim ret As Object
      ' Each call builds a new brush, so bound elements never share a brush instance.
      If TypeOf value Is ProbeSelectionStatus Then
        Select Case CType(value, ProbeSelectionStatus)
          Case ProbeSelectionStatus.Selected
            ret = New SolidColorBrush(Colors.GreenYellow)
          Case ProbeSelectionStatus.DropDownOpen
            ret = New SolidColorBrush(Colors.DarkGray)
          ' Case Else covers every other member, including numeric values not named in the enum,
          ' so they all show as orange.
          Case Else
            ret = New SolidColorBrush(Colors.DarkOrange)
        End Select
      Else
        ret = New SolidColorBrush(Colors.DarkGray)
      End If
      Return ret
    End Function

    Public Function ConvertBack(ByVal value As Object,
                                ByVal targetType As Type,
                                ByVal parameter As Object,
                                ByVal culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
      ' Colours are not mapped back, so the source keeps its value.
      Return Binding.DoNothing
    End Function
  End Class

End Namespace
