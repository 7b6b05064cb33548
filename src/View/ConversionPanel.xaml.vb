' Keeps the two probe-arm combo boxes in step with the view model. Whenever DataContext changes,
' the panel subscribes to PropertyChanged on the current AppWindowView. It unsubscribes on unload
' or before switching to another view model. When a probe-arm property becomes empty, it clears
' the matching combo box's visible selection.
Imports System.ComponentModel
Imports System.Windows
Imports LaserConverter.ViewModel

Namespace View

  Public Class ConversionPanel

    Public Sub New()
      InitializeComponent()
      AddHandler Me.DataContextChanged, AddressOf OnDataContextChanged
      AddHandler Me.Unloaded, AddressOf OnUnloaded
    End Sub

    Private _vm As AppWindowView

    Private Sub OnDataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs)
      ' Detaching first means a replaced view model no longer calls into this panel. A DataContext
      ' that is not an AppWindowView leaves _vm as Nothing with no handler attached.
      DetachViewModel()
      _vm = TryCast(e.NewValue, AppWindowView)
      If _vm IsNot Nothing Then
        AddHandler _vm.PropertyChanged, AddressOf OnViewModelPropertyChanged
      End If
    End Sub

    Private Sub OnUnloaded(sender As Object, e As RoutedEventArgs)
      DetachViewModel()
    End Sub

    Private Sub DetachViewModel()
      If _vm IsNot Nothing Then
        RemoveHandler _vm.PropertyChanged, AddressOf OnViewModelPropertyChanged
        _vm = Nothing
      End If
    End Sub

    ''' <summary>
    ''' Clears the visible ComboBox selection when the bound SelectedProbeArm value is
    ''' reset to an empty value externally.
    ''' </summary>
    Private Sub OnViewModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
      Select Case e.PropertyName
        Case "SelectedProbeArm1"
          ' The SelectedIndex test avoids setting -1 again when nothing is selected. A non-empty
          ' value is left to the binding.
          If _vm IsNot Nothing AndAlso String.IsNullOrEmpty(_vm.SelectedProbeArm1) AndAlso
             cboProbeArm1 IsNot Nothing AndAlso cboProbeArm1.SelectedIndex <> -1 Then
            cboProbeArm1.SelectedIndex = -1
          End If
        Case "SelectedProbeArm2"
          If _vm IsNot Nothing AndAlso String.IsNullOrEmpty(_vm.SelectedProbeArm2) AndAlso
             cboProbeArm2 IsNot Nothing AndAlso cboProbeArm2.SelectedIndex <> -1 Then
            cboProbeArm2.SelectedIndex = -1
          End If
      End Select
    End Sub

  End Class

End Namespace
