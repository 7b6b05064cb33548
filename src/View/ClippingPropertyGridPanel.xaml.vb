Imports System.ComponentModel
Imports System.Reflection
Imports System.Windows
Imports System.Windows.Controls
Imports Common.WpfCustomControlLib.SimplePropertyGrid
Imports LaserConverter.Models.Localization
Imports LaserConverter.Services

Namespace View

  ''' <summary>
  ''' Interaction logic for ClippingPropertyGridPanel.xaml
  ''' </summary>
  Partial Public Class ClippingPropertyGridPanel
    Inherits UserControl

    Public Sub New()
      InitializeComponent()
      AddHandler Loaded, AddressOf OnLoaded
      AddHandler Unloaded, AddressOf OnUnloaded
    End Sub

    ''' <summary>
    ''' Subscribing on Loaded and unsubscribing on Unloaded keeps LanguageManager from holding on to
    ''' this panel after it leaves the visual tree.
    ''' </summary>
    Private Sub OnLoaded(sender As Object, e As RoutedEventArgs)
      ' Language change subscribers: refresh visible strings (section labels as well).
      AddHandler LanguageManager.LanguageChanged, AddressOf OnLanguageChanged
      ' The window applies the saved language before this panel is loaded, so the grid is
      ' brought to the current language here once.
      OnLanguageChanged(Me, LanguageManager.Current)
    End Sub
    Private Sub OnUnloaded(sender As Object, e As RoutedEventArgs)
      RemoveHandler LanguageManager.LanguageChanged, AddressOf OnLanguageChanged
    End Sub

    Private Sub OnLanguageChanged(sender As Object, shortName As String)
      Dim grid As SimplePropertyGrid = PART_PropertyGrid
      If grid Is Nothing Then
        Exit Sub
      End If

      Dim target As Object = grid.SelectedObject
      If target IsNot Nothing Then
        ' The attribute caches are reset before the TypeDescriptor refresh, so the rebuilt
        ' descriptors pick up category text in the new language.
        ResetLocalizedCategoryCache(target)
        TypeDescriptor.Refresh(target.GetType())
        TypeDescriptor.Refresh(target)
      End If

      ' Runs even with no selected object, so the grid's own labels still follow the language.
      SimplePropertyGrid.RefreshAllLocalization()
      grid.Refresh()
    End Sub
    Private Shared Sub ResetLocalizedCategoryCache(target As Object)
      If target Is Nothing Then
        Exit Sub
      End If

      ' Errors here are swallowed: a failed reset keeps old category text but never blocks the
      ' language switch.
      Try
        ' The attributes TypeDescriptor holds, not new copies from reflection: it hands the same
        ' instances to the descriptors it rebuilds after Refresh.
        For Each property_descriptor As PropertyDescriptor In TypeDescriptor.GetProperties(target)
          Dim attributes As LocalizedCategoryAttribute() = property_descriptor.Attributes.OfType(Of LocalizedCategoryAttribute)().ToArray()
          Dim index As Integer = 0
          Do While index < attributes.Length
            Dim category_attribute As LocalizedCategoryAttribute = attributes(index)
            category_attribute?.ResetLocalizationCache()
            index += 1
          Loop
        Next
      Catch
      End Try
    End Sub

  End Class
End Namespace
