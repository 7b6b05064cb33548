Namespace Services
''' <summary>
''' Orchestrates instantiating the PCDMIS application object.
'''
''' This service does not own any widgets: the selected version is read via
''' <see cref="IPcdmisCreationUiBridge"/>, and the selector visibility
''' toggles and below-minimum dialog are routed through the same bridge.
''' </summary>
Public NotInheritable Class PcdmisCreationService
    Implements IPcdmisCreationService

    Private ReadOnly _versionResolver As IPcdmisVersionResolver
    Private ReadOnly _lifecycle As IPcdmisLifecycleService
    Private ReadOnly _alreadyOpenGuard As IPartProgramAlreadyOpenGuard
    Private ReadOnly _ui As IPcdmisCreationUiBridge
    Private ReadOnly _writeResolvedVersionNumber As Action(Of Double)

    ''' <summary>
    ''' Initializes a new <see cref="PcdmisCreationService"/> with its
    ''' collaborators.  <paramref name="writeResolvedVersionNumber"/> is
    ''' invoked with the resolver's
    ''' <see cref="PcdmisVersionResolution.VersionNumberAsDouble"/> right
    ''' after a successful application instantiation.
    ''' </summary>
    Public Sub New(versionResolver As IPcdmisVersionResolver,
                   lifecycle As IPcdmisLifecycleService,
                   alreadyOpenGuard As IPartProgramAlreadyOpenGuard,
                   ui As IPcdmisCreationUiBridge,
                   writeResolvedVersionNumber As Action(Of Double))
        ArgumentNullException.ThrowIfNull(versionResolver)
        ArgumentNullException.ThrowIfNull(lifecycle)
        ArgumentNullException.ThrowIfNull(alreadyOpenGuard)
        ArgumentNullException.ThrowIfNull(ui)
        ArgumentNullException.ThrowIfNull(writeResolvedVersionNumber)

        _versionResolver = versionResolver
        _lifecycle = lifecycle
        _alreadyOpenGuard = alreadyOpenGuard
        _ui = ui
        _writeResolvedVersionNumber = writeResolvedVersionNumber
    End Sub

    ''' <inheritdoc />
    Public Function Create() As Boolean Implements IPcdmisCreationService.Create
        Try
            Trace.WriteLine("PcdmisCreationService.Create - Entry")

            ' Visibility is captured before the selector is hidden, because Resolve needs to know
            ' whether the user picked a version. Reading it after HideVersionSelector would see
            ' the hidden state.
            Dim selectedVersionName As String = _ui.GetSelectedVersionName()
            Dim versionSelectorWasVisible As Boolean = _ui.IsVersionSelectorVisible()

            _ui.HideVersionSelector()

            Dim resolution As PcdmisVersionResolution = _versionResolver.Resolve(selectedVersionName, versionSelectorWasVisible)
            ' Returning True means Create failed. The selector is shown again so that another
            ' version can be picked.
            If resolution.IsBelowMinimumVersion Then
                _ui.ShowBelowMinimumVersion()
                _ui.ShowVersionSelector()
                Return True
            End If

            ' An unmatched version passes an empty string here, which makes CreateApplication use
            ' the version-independent ProgID.
            _lifecycle.CreateApplication(resolution.VersionNumber)

            ' DETERMINE PCDMIS VERSION (VERSION NUMBER)
            _writeResolvedVersionNumber.Invoke(resolution.VersionNumberAsDouble)

            ' When the guard returns True, only the reference is dropped. The PCDMIS instance that
            ' was just started is not closed here.
            If _alreadyOpenGuard.EnsureNoPartProgramOpen(AddressOf _ui.PromptCloseAlreadyOpenProgram) Then
                _lifecycle.Reset()
                Return True
            End If

            Trace.WriteLine("PcdmisCreationService.Create - Done")
            Return False
        Catch ex As Exception
            Trace.WriteLine("PcdmisCreationService.Create - Error: " & ex.Message)
            ' Throw rethrows the original exception with its stack trace after logging.
            Throw
        End Try
    End Function
End Class
End Namespace
