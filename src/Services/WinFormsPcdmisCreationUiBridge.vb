Namespace Services
''' <summary>
''' WinForms implementation of <see cref="IPcdmisCreationUiBridge"/>. Bundles
''' the host's version-selector, version-check and already-open prompts so the
''' host Form no longer owns any part of the PCDMIS creation validation.
'''
''' Each delegate is supplied by the host Form at construction time and wraps
''' the existing native controls and dialogs. Keeping the host the source of
''' truth for presentation state keeps the bridge a pure host-composition
''' hook rather than a UI mini-app of its own.
''' </summary>
Public NotInheritable Class WinFormsPcdmisCreationUiBridge
    Implements IPcdmisCreationUiBridge

    Private ReadOnly _getSelectedVersionName As Func(Of String)
    Private ReadOnly _isVersionSelectorVisible As Func(Of Boolean)
    Private ReadOnly _hideVersionSelector As Action
    Private ReadOnly _showVersionSelector As Action
    Private ReadOnly _showBelowMinimumVersion As Action
    Private ReadOnly _promptCloseAlreadyOpenProgram As Func(Of Boolean)

    ''' <param name="getSelectedVersionName">
    ''' Returns the PCDMIS version name currently selected in the host's
    ''' version selector.
    ''' </param>
    ''' <param name="isVersionSelectorVisible">
    ''' Returns whether the host's version selector is visible.
    ''' </param>
    ''' <param name="hideVersionSelector">
    ''' Collapses the selector control on the host.
    ''' </param>
    ''' <param name="showVersionSelector">
    ''' Re-expands the selector after an unrecognized version.
    ''' </param>
    ''' <param name="showBelowMinimumVersion">
    ''' Displays the host's "version below minimum" advisory.
    ''' </param>
    ''' <param name="promptCloseAlreadyOpenProgram">
    ''' Shows the Yes/No host prompt that allows the operator to decide
    ''' whether to close an already-open PCDMIS program.
    ''' </param>
    Public Sub New(getSelectedVersionName As Func(Of String),
                   isVersionSelectorVisible As Func(Of Boolean),
                   hideVersionSelector As Action,
                   showVersionSelector As Action,
                   showBelowMinimumVersion As Action,
                   promptCloseAlreadyOpenProgram As Func(Of Boolean))
        ' Every hook is mandatory. A missing one fails at construction instead of halfway through
        ' version validation.
        ArgumentNullException.ThrowIfNull(getSelectedVersionName, NameOf(getSelectedVersionName))
        ArgumentNullException.ThrowIfNull(isVersionSelectorVisible, NameOf(isVersionSelectorVisible))
        ArgumentNullException.ThrowIfNull(hideVersionSelector, NameOf(hideVersionSelector))
        ArgumentNullException.ThrowIfNull(showVersionSelector, NameOf(showVersionSelector))
        ArgumentNullException.ThrowIfNull(showBelowMinimumVersion, NameOf(showBelowMinimumVersion))
        ArgumentNullException.ThrowIfNull(promptCloseAlreadyOpenProgram, NameOf(promptCloseAlreadyOpenProgram))
        _getSelectedVersionName = getSelectedVersionName
        _isVersionSelectorVisible = isVersionSelectorVisible
        _hideVersionSelector = hideVersionSelector
        _showVersionSelector = showVersionSelector
        _showBelowMinimumVersion = showBelowMinimumVersion
        _promptCloseAlreadyOpenProgram = promptCloseAlreadyOpenProgram
    End Sub

    Public Function GetSelectedVersionName() As String Implements IPcdmisCreationUiBridge.GetSelectedVersionName
        ' Read fresh from the host on each call and never cached, so it reflects the selector at
        ' that moment. Whatever the host returns is passed on unchanged.
        Return _getSelectedVersionName.Invoke()
    End Function

    Public Function IsVersionSelectorVisible() As Boolean Implements IPcdmisCreationUiBridge.IsVersionSelectorVisible
        ' No visibility state is kept here. The answer depends entirely on the host's control, so
        ' it is accurate after Hide or Show only if the host applied them.
        Return _isVersionSelectorVisible.Invoke()
    End Function

    Public Sub HideVersionSelector() Implements IPcdmisCreationUiBridge.HideVersionSelector
        ' Forwarded as is. The bridge does not check whether the selector was already hidden.
        _hideVersionSelector.Invoke()
    End Sub

    Public Sub ShowVersionSelector() Implements IPcdmisCreationUiBridge.ShowVersionSelector
        ' Forwarded as is. Repeat calls reach the host each time.
        _showVersionSelector.Invoke()
    End Sub

    Public Sub ShowBelowMinimumVersion() Implements IPcdmisCreationUiBridge.ShowBelowMinimumVersion
        ' The advisory belongs entirely to the host. The bridge adds no text or icon.
        _showBelowMinimumVersion.Invoke()
    End Sub

    Public Function PromptCloseAlreadyOpenProgram() As Boolean Implements IPcdmisCreationUiBridge.PromptCloseAlreadyOpenProgram
        ' The bridge supplies no default answer. The result is exactly what the host callback
        ' returns.
        Return _promptCloseAlreadyOpenProgram.Invoke()
    End Function

End Class
End Namespace
