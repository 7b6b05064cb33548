' Adapts the conversion runner's UI calls to a WinForms host. Three message calls go straight to
' MsgBox or MessageBox, and the title is read from the owner form's Text. The other five
' operations each invoke one delegate captured at construction. The bridge keeps nothing besides
' these read-only references, so the order of the runner's calls reaches the host's callbacks
' unchanged.
Namespace Services
''' <summary>
''' WinForms implementation of <see cref="IConversionUiBridge"/>. Wraps the
''' existing <c>MsgBox</c>/<c>MessageBox</c> calls plus the host-supplied
''' callbacks for preflight restore, PCDMIS visibility, elapsed-time ticks,
''' conversion start and host tear-down so the runner stays UI-agnostic.
''' </summary>
Public NotInheritable Class WinFormsConversionUiBridge
    Implements IConversionUiBridge

    Private ReadOnly _owner As Form
    Private ReadOnly _restorePreflight As Action
    Private ReadOnly _setPcdmisVisibleCheck As Action(Of Boolean)
    Private ReadOnly _tickElapsedDisplay As Action
    Private ReadOnly _markConversionStarting As Action
    Private ReadOnly _finalizeConversionHost As Action

    Public Sub New(owner As Form, restorePreflight As Action, setPcdmisVisibleCheck As Action(Of Boolean),
                   tickElapsedDisplay As Action, markConversionStarting As Action,
                   finalizeConversionHost As Action)
        ' Every argument is required, so a bridge can never be built with a missing callback, and
        ' the forwarding members below invoke their fields without null checks.
        ArgumentNullException.ThrowIfNull(owner, NameOf(owner))
        ArgumentNullException.ThrowIfNull(restorePreflight, NameOf(restorePreflight))
        ArgumentNullException.ThrowIfNull(setPcdmisVisibleCheck, NameOf(setPcdmisVisibleCheck))
        ArgumentNullException.ThrowIfNull(tickElapsedDisplay, NameOf(tickElapsedDisplay))
        ArgumentNullException.ThrowIfNull(markConversionStarting, NameOf(markConversionStarting))
        ArgumentNullException.ThrowIfNull(finalizeConversionHost, NameOf(finalizeConversionHost))
        _owner = owner
        _restorePreflight = restorePreflight
        _setPcdmisVisibleCheck = setPcdmisVisibleCheck
        _tickElapsedDisplay = tickElapsedDisplay
        _markConversionStarting = markConversionStarting
        _finalizeConversionHost = finalizeConversionHost
    End Sub

    Public ReadOnly Property ApplicationTitle As String Implements IConversionUiBridge.ApplicationTitle
        Get
            ' This is read on each access, so a title changed on the form after construction is
            ' the title callers see.
            Return _owner.Text
        End Get
    End Property

    Public Sub ShowPreflightError(message As String) Implements IConversionUiBridge.ShowPreflightError
        ' No title is passed, so this box gets MsgBox's default caption rather than the owner
        ' form's Text.
        MsgBox(message, MsgBoxStyle.Exclamation)
    End Sub

    Public Sub RestoreUiAfterPreflightFailure() Implements IConversionUiBridge.RestoreUiAfterPreflightFailure
        _restorePreflight.Invoke()
    End Sub

    Public Sub ShowCompletion(message As String, icon As MsgBoxStyle) Implements IConversionUiBridge.ShowCompletion
        ' The caller's MsgBoxStyle is passed through whole, so any button flags it carries take
        ' effect along with the icon.
        MsgBox(message, icon)
    End Sub

    Public Sub ShowConversionError(caption As String, message As String) Implements IConversionUiBridge.ShowConversionError
        ' Unlike the other two popups, this one takes an explicit caption and always shows a
        ' warning icon with a single OK button.
        MessageBox.Show(message, caption, MessageBoxButtons.OK, MessageBoxIcon.Warning)
    End Sub

    Public Sub SetPcdmisVisibleCheck(wantVisible As Boolean) Implements IConversionUiBridge.SetPcdmisVisibleCheck
        _setPcdmisVisibleCheck.Invoke(wantVisible)
    End Sub

    Public Sub TickElapsedDisplay() Implements IConversionUiBridge.TickElapsedDisplay
        _tickElapsedDisplay.Invoke()
    End Sub

    Public Sub MarkConversionStarting() Implements IConversionUiBridge.MarkConversionStarting
        _markConversionStarting.Invoke()
    End Sub

    Public Sub FinalizeConversionHost() Implements IConversionUiBridge.FinalizeConversionHost
        _finalizeConversionHost.Invoke()
    End Sub

End Class
End Namespace
