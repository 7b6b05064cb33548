' Routes UI commands and UI update calls to delegates supplied by the caller, so the code that
' raises them never touches the form. The two bridges treat missing handlers differently. In
' DelegateAppCommands, settable properties may stay Nothing, and each command does nothing until
' its action is assigned. DelegatingPcdmisAdoptionUiBridge takes all five callbacks in its
' constructor, refuses Nothing, and keeps them fixed for its lifetime. Neither class adds logic,
' threading or ordering: each method passes its arguments through unchanged and runs the callback
' on the calling thread.
Namespace Services
    ''' <summary>
    ''' Default <see cref="IAppCommands"/> implementation that delegates to settable
    ''' actions. MainForm populates the delegates with its existing button-click logic.
    ''' The view-model holds the bridge instance, so command dispatch needs no
    ''' indirection through app-level code.
    ''' </summary>
    Public NotInheritable Class DelegateAppCommands
        Implements IAppCommands

        ''' <summary>
        ''' These properties can be assigned or replaced at any time; each method reads its property
        ''' when called, so a reassignment takes effect on the next call.
        ''' </summary>
        Public Property OpenPcdmisAction As Action
        Public Property OpenTactileAction As Action
        Public Property OpenLaserAction As Action
        Public Property StartConversionAction As Action
        Public Property ExitAction As Action

        Public Sub OpenPcdmis() Implements IAppCommands.OpenPcdmis
            ' The null-conditional call makes the command a no-op rather than an exception while
            ' no action is assigned.
            OpenPcdmisAction?.Invoke()
        End Sub

        Public Sub OpenTactilePartProgram() Implements IAppCommands.OpenTactilePartProgram
            OpenTactileAction?.Invoke()
        End Sub

        Public Sub OpenLaserPartProgram() Implements IAppCommands.OpenLaserPartProgram
            OpenLaserAction?.Invoke()
        End Sub

        Public Sub StartConversion() Implements IAppCommands.StartConversion
            StartConversionAction?.Invoke()
        End Sub

        Public Sub [Exit]() Implements IAppCommands.[Exit]
            ExitAction?.Invoke()
        End Sub
    End Class

    ''' <summary>
    ''' Default <see cref="IPcdmisAdoptionUiBridge"/> implementation that delegates
    ''' to action callbacks supplied by the caller (MainForm or tests).
    ''' </summary>
    Public NotInheritable Class DelegatingPcdmisAdoptionUiBridge
        Implements IPcdmisAdoptionUiBridge

        ''' <summary>
        ''' These fields are read-only and set once in the constructor, which rejects Nothing, so
        ''' the forwarding methods below invoke them without null checks.
        ''' </summary>
        Private ReadOnly _showSourcePath As Action(Of String)
        Private ReadOnly _showDestinationPath As Action(Of String)
        Private ReadOnly _markPcdmisVisibleChecked As Action
        Private ReadOnly _loadProbeFilesIntoUi As Action(Of String)
        Private ReadOnly _promptMultipleProgramsOpenAndExit As Action

        Public Sub New(
            showSourcePath As Action(Of String),
            showDestinationPath As Action(Of String),
            markPcdmisVisibleChecked As Action,
            loadProbeFilesIntoUi As Action(Of String),
            promptMultipleProgramsOpenAndExit As Action)
            ' All checks run before any field is assigned, so a Nothing argument throws
            ' ArgumentNullException naming that parameter, and no partly built bridge is left
            ' behind.
            ArgumentNullException.ThrowIfNull(showSourcePath, NameOf(showSourcePath))
            ArgumentNullException.ThrowIfNull(showDestinationPath, NameOf(showDestinationPath))
            ArgumentNullException.ThrowIfNull(markPcdmisVisibleChecked, NameOf(markPcdmisVisibleChecked))
            ArgumentNullException.ThrowIfNull(loadProbeFilesIntoUi, NameOf(loadProbeFilesIntoUi))
            ArgumentNullException.ThrowIfNull(promptMultipleProgramsOpenAndExit, NameOf(promptMultipleProgramsOpenAndExit))

            _showSourcePath = showSourcePath
            _showDestinationPath = showDestinationPath
            _markPcdmisVisibleChecked = markPcdmisVisibleChecked
            _loadProbeFilesIntoUi = loadProbeFilesIntoUi
            _promptMultipleProgramsOpenAndExit = promptMultipleProgramsOpenAndExit
        End Sub

        Public Sub ShowSourcePath(path As String) Implements IPcdmisAdoptionUiBridge.ShowSourcePath
            ' The path is passed on unchanged; whether Nothing or an empty path is acceptable is
            ' left to the supplied callback.
            _showSourcePath.Invoke(path)
        End Sub

        Public Sub ShowDestinationPath(path As String) Implements IPcdmisAdoptionUiBridge.ShowDestinationPath
            _showDestinationPath.Invoke(path)
        End Sub

        Public Sub MarkPcdmisVisibleChecked() Implements IPcdmisAdoptionUiBridge.MarkPcdmisVisibleChecked
            _markPcdmisVisibleChecked.Invoke()
        End Sub

        Public Sub LoadProbeFilesIntoUi(probesPath As String) Implements IPcdmisAdoptionUiBridge.LoadProbeFilesIntoUi
            _loadProbeFilesIntoUi.Invoke(probesPath)
        End Sub

        Public Sub PromptMultipleProgramsOpenAndExit() Implements IPcdmisAdoptionUiBridge.PromptMultipleProgramsOpenAndExit
            _promptMultipleProgramsOpenAndExit.Invoke()
        End Sub
    End Class

End Namespace
