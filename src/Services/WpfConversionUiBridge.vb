Imports System.Windows
Imports LaserConverter.ViewModel

Namespace Services
''' <summary>
''' WPF implementation of <see cref="IConversionUiBridge"/>. Uses
''' <see cref="System.Windows.MessageBox"/> for the three modal popups (with
''' the owning <see cref="System.Windows.Window"/> as parent), mirrors the
''' conversion-start / finish state into the shared view-model so the WPF
''' view's <c>IsPCDMISVisible</c> CheckBox reflects the worker's
''' expectation, and delegates <see cref="FinalizeConversionHost"/> to
''' whatever tear-down the host wants to run after the worker terminates.
''' </summary>
Public NotInheritable Class WpfConversionUiBridge
    Implements IConversionUiBridge

    Private ReadOnly _owner As Window
    Private ReadOnly _vm As AppWindowView
    Private ReadOnly _finalizeConversionHost As Action

    Public Sub New(owner As Window,
                   vm As AppWindowView,
                   finalizeConversionHost As Action)
        ArgumentNullException.ThrowIfNull(owner, NameOf(owner))
        ArgumentNullException.ThrowIfNull(vm, NameOf(vm))
        ArgumentNullException.ThrowIfNull(finalizeConversionHost, NameOf(finalizeConversionHost))
        _owner = owner
        _vm = vm
        _finalizeConversionHost = finalizeConversionHost
    End Sub

    Public ReadOnly Property ApplicationTitle As String Implements IConversionUiBridge.ApplicationTitle
        Get
            Return _owner.Title
        End Get
    End Property

    Public Sub ShowPreflightError(message As String) Implements IConversionUiBridge.ShowPreflightError
        ' Preflight errors use the window title as caption and always show a warning icon.
        ShowOnUi(message, _owner.Title, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Sub

    Public Sub RestoreUiAfterPreflightFailure() Implements IConversionUiBridge.RestoreUiAfterPreflightFailure
        ' This host restores only the PCDMIS visibility box. No host callback runs.
        _vm.IsPCDMISVisible = True
    End Sub

    Public Sub ShowCompletion(message As String, icon As MsgBoxStyle) Implements IConversionUiBridge.ShowCompletion
        ShowOnUi(message, _owner.Title, MessageBoxButton.OK, MapIcon(icon))
    End Sub

    Public Sub ShowConversionError(caption As String, message As String) Implements IConversionUiBridge.ShowConversionError
        ShowOnUi(message, caption, MessageBoxButton.OK, MessageBoxImage.Warning)
    End Sub

    Public Sub SetPcdmisVisibleCheck(wantVisible As Boolean) Implements IConversionUiBridge.SetPcdmisVisibleCheck
        _vm.IsPCDMISVisible = wantVisible
    End Sub

    Public Sub TickElapsedDisplay() Implements IConversionUiBridge.TickElapsedDisplay
        ' The WPF host has no manual elapsed-time tick to advance.
    End Sub

    Public Sub MarkConversionStarting() Implements IConversionUiBridge.MarkConversionStarting
        ' Only disables start. Nothing in this bridge turns it back on.
        _vm.IsStartConversionEnabled = False
    End Sub

    Public Sub FinalizeConversionHost() Implements IConversionUiBridge.FinalizeConversionHost
        _finalizeConversionHost.Invoke()
    End Sub

    Private Sub ShowOnUi(message As String,
                         caption As String,
                         buttons As MessageBoxButton,
                         icon As MessageBoxImage)
        ' Dispatcher.Invoke blocks the calling thread until the user dismisses the box. Called on
        ' the UI thread, it runs directly. Passing the window as owner keeps the box modal to it.
        _owner.Dispatcher.Invoke(
            Sub() System.Windows.MessageBox.Show(_owner, message, caption, buttons, icon))
    End Sub

    ''' <summary>
    ''' Only icon bits are examined, and any button bits in the style are ignored because every box
    ''' shows OK. A style with none of the tested bits, such as OkOnly, shows Information.
    ''' </summary>
    Private Shared Function MapIcon(style As MsgBoxStyle) As MessageBoxImage
        ' Exclamation (48) includes the Critical bit (16), so only 16 alone within those bits is Critical.
        If (style And MsgBoxStyle.Exclamation) = MsgBoxStyle.Critical Then
            Return MessageBoxImage.Error
        ElseIf (style And MsgBoxStyle.Exclamation) = MsgBoxStyle.Exclamation Then
            Return MessageBoxImage.Warning
        ElseIf (style And MsgBoxStyle.Question) = MsgBoxStyle.Question Then
            Return MessageBoxImage.Question
        Else
            Return MessageBoxImage.Information
        End If
    End Function

End Class
End Namespace
