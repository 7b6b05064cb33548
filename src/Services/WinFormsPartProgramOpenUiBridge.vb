' Relays the UI steps of the part-program-open flow to host callbacks. One Func returns the path
' chosen in the tactile prompt. Ten Actions carry the start, display, success, reset and
' error-message steps of the tactile and laser paths. Each member makes exactly one invoke, so the
' sequencing comes entirely from the caller, such as a starting call before the matching success
' or reset call. Exceptions from a callback propagate unchanged.
Namespace Services
''' <summary>
''' WinForms implementation of <see cref="IPartProgramOpenUiBridge"/>. It keeps
''' the main-window widget mutations of both PART PROGRAM OPEN paths
''' centralized while leaving modal dialog opening decisions with the host.
''' </summary>
Public NotInheritable Class WinFormsPartProgramOpenUiBridge
    Implements IPartProgramOpenUiBridge

    ''' <summary>
    ''' This is the only delegate that returns a value. What it yields when the user cancels is
    ''' decided by the host callback, not here.
    ''' </summary>
    Private ReadOnly _promptForTactile As Func(Of String)
    Private ReadOnly _markTactileStarting As Action
    Private ReadOnly _showSource As Action(Of String)
    Private ReadOnly _showDestination As Action(Of String)
    Private ReadOnly _resetAfterError As Action
    Private ReadOnly _enablePartial As Action
    Private ReadOnly _markLaserStarting As Action
    Private ReadOnly _applyLaserSuccess As Action(Of Boolean)
    Private ReadOnly _resetLaserAfterError As Action
    Private ReadOnly _showMissingCloud As Action
    Private ReadOnly _showLaserError As Action(Of String, String)

    Public Sub New(promptForTactile As Func(Of String),
                   markTactileStarting As Action,
                   showSource As Action(Of String),
                   showDestination As Action(Of String),
                   resetAfterError As Action,
                   enablePartial As Action,
                   markLaserStarting As Action,
                   applyLaserSuccess As Action(Of Boolean),
                   resetLaserAfterError As Action,
                   showMissingCloud As Action,
                   showLaserError As Action(Of String, String))
        ' All eleven callbacks are required; a null one fails here rather than on the first open
        ' attempt.
        ArgumentNullException.ThrowIfNull(promptForTactile, NameOf(promptForTactile))
        ArgumentNullException.ThrowIfNull(markTactileStarting, NameOf(markTactileStarting))
        ArgumentNullException.ThrowIfNull(showSource, NameOf(showSource))
        ArgumentNullException.ThrowIfNull(showDestination, NameOf(showDestination))
        ArgumentNullException.ThrowIfNull(resetAfterError, NameOf(resetAfterError))
        ArgumentNullException.ThrowIfNull(enablePartial, NameOf(enablePartial))
        ArgumentNullException.ThrowIfNull(markLaserStarting, NameOf(markLaserStarting))
        ArgumentNullException.ThrowIfNull(applyLaserSuccess, NameOf(applyLaserSuccess))
        ArgumentNullException.ThrowIfNull(resetLaserAfterError, NameOf(resetLaserAfterError))
        ArgumentNullException.ThrowIfNull(showMissingCloud, NameOf(showMissingCloud))
        ArgumentNullException.ThrowIfNull(showLaserError, NameOf(showLaserError))
        _promptForTactile = promptForTactile
        _markTactileStarting = markTactileStarting
        _showSource = showSource
        _showDestination = showDestination
        _resetAfterError = resetAfterError
        _enablePartial = enablePartial
        _markLaserStarting = markLaserStarting
        _applyLaserSuccess = applyLaserSuccess
        _resetLaserAfterError = resetLaserAfterError
        _showMissingCloud = showMissingCloud
        _showLaserError = showLaserError
    End Sub

    Public Function PromptForTactilePartProgram() As String Implements IPartProgramOpenUiBridge.PromptForTactilePartProgram
        ' The host's result is returned as is, with no check for empty or Nothing, so the
        ' orchestration must handle a cancelled prompt itself.
        Return _promptForTactile.Invoke()
    End Function

    Public Sub MarkTactileOpenStarting() Implements IPartProgramOpenUiBridge.MarkTactileOpenStarting
        _markTactileStarting.Invoke()
    End Sub

    Public Sub ShowSourcePartProgram(path As String) Implements IPartProgramOpenUiBridge.ShowSourcePartProgram
        ' Source and destination share the same string-taking shape but use separate callbacks, so
        ' the host routes each to its own control.
        _showSource.Invoke(path)
    End Sub

    Public Sub ShowDestinationPartProgram(path As String) Implements IPartProgramOpenUiBridge.ShowDestinationPartProgram
        _showDestination.Invoke(path)
    End Sub

    Public Sub ResetTactileOpenAfterError() Implements IPartProgramOpenUiBridge.ResetTactileOpenAfterError
        ' The tactile and laser paths have separate reset callbacks; this one runs only the host's
        ' tactile reset.
        _resetAfterError.Invoke()
    End Sub

    Public Sub EnablePartialConversionToggle() Implements IPartProgramOpenUiBridge.EnablePartialConversionToggle
        _enablePartial.Invoke()
    End Sub

    Public Sub MarkLaserOpenStarting() Implements IPartProgramOpenUiBridge.MarkLaserOpenStarting
        _markLaserStarting.Invoke()
    End Sub

    Public Sub ApplyLaserOpenSuccessUiState(canStartConversion As Boolean) Implements IPartProgramOpenUiBridge.ApplyLaserOpenSuccessUiState
        ' canStartConversion is forwarded unchanged, and the host callback decides from it whether
        ' the start control is enabled.
        _applyLaserSuccess.Invoke(canStartConversion)
    End Sub

    Public Sub ResetLaserOpenAfterError() Implements IPartProgramOpenUiBridge.ResetLaserOpenAfterError
        _resetLaserAfterError.Invoke()
    End Sub

    Public Sub ShowMissingCloudLabel() Implements IPartProgramOpenUiBridge.ShowMissingCloudLabel
        _showMissingCloud.Invoke()
    End Sub

    Public Sub ShowLaserOpenError(header As String, message As String) Implements IPartProgramOpenUiBridge.ShowLaserOpenError
        ' The header precedes the message, matching the Action(Of String, String) order the host
        ' must follow.
        _showLaserError.Invoke(header, message)
    End Sub

End Class
End Namespace
