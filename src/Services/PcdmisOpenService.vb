Namespace Services
''' <summary>
''' Orchestrates starting PCDMIS: guarding against a running instance,
''' creating the application object, and determining version, language
''' and probe files.
'''
''' All widget mutations and user prompts go through
''' <see cref="IPcdmisOpenUiBridge"/>; lifecycle calls go through
''' <see cref="IPcdmisLifecycleService"/>.
''' </summary>
Public NotInheritable Class PcdmisOpenService
    Implements IPcdmisOpenService

    Private ReadOnly _processGuard As IPcdmisProcessGuard
    Private ReadOnly _lifecycle As IPcdmisLifecycleService
    Private ReadOnly _ui As IPcdmisOpenUiBridge
    Private ReadOnly _createObject As Func(Of Boolean)
    Private ReadOnly _getProbefilesPath As Func(Of String)
    Private ReadOnly _loadProbeFileNames As Action
    Private ReadOnly _persistAndExit As Action
    Private ReadOnly _getPcdmisLanguage As Func(Of String)

    ''' <summary>
    ''' Initializes a new <see cref="PcdmisOpenService"/> with its service
    ''' collaborators, the widget bridge, and the hooks (create object,
    ''' probe-files-path query, probe-name reloader, persist+exit, language
    ''' query).
    ''' </summary>
    Public Sub New(processGuard As IPcdmisProcessGuard,
                   lifecycle As IPcdmisLifecycleService,
                   ui As IPcdmisOpenUiBridge,
                   createObject As Func(Of Boolean),
                   getProbefilesPath As Func(Of String),
                   loadProbeFileNames As Action,
                   persistAndExit As Action,
                   getPcdmisLanguage As Func(Of String))

        ArgumentNullException.ThrowIfNull(processGuard)
        ArgumentNullException.ThrowIfNull(lifecycle)
        ArgumentNullException.ThrowIfNull(ui)
        ArgumentNullException.ThrowIfNull(createObject)
        ArgumentNullException.ThrowIfNull(getProbefilesPath)
        ArgumentNullException.ThrowIfNull(loadProbeFileNames)
        ArgumentNullException.ThrowIfNull(persistAndExit)
        ArgumentNullException.ThrowIfNull(getPcdmisLanguage)

        _processGuard = processGuard
        _lifecycle = lifecycle
        _ui = ui
        _createObject = createObject
        _getProbefilesPath = getProbefilesPath
        _loadProbeFileNames = loadProbeFileNames
        _persistAndExit = persistAndExit
        _getPcdmisLanguage = getPcdmisLanguage
    End Sub

    ''' <inheritdoc />
    Public Sub Open() Implements IPcdmisOpenService.Open
        Try
            Trace.WriteLine("PcdmisOpenService.Open - Entry")
            'get if there is PCDMIS running
            Dim processGuardOutcome As IPcdmisProcessGuard.GuardResult = _processGuard.EnsureNotRunning()

            ' Only a failed kill of a windowless instance blocks startup. AlreadyRunning and
            ' ClearedOrphan both continue to create the application.
            If processGuardOutcome = IPcdmisProcessGuard.GuardResult.Blocked Then
                _ui.ShowPcdmisAlreadyRunning()
                Return
            End If

            Trace.WriteLine("PcdmisOpenService.Open - PCDMISRunning : " & CStr(CBool(processGuardOutcome)))

            _ui.SetBusyCursor(True)
            ' Instantiate PCDMIS
            Dim createFailed As Boolean = _createObject.Invoke()
            _ui.SetBusyCursor(False)

            If createFailed Then
                Return
            End If

            _ui.ApplyPostOpenUiState()

            ' DETERMINE PCDMIS VERSION (VERSION ARRAY)
            Procedures.DeterminePCDMISVersion()

            'Cogemos el lenguage de pcdmis a través de la lectura de la carpeta de numerical format. (manual paths).
            ' DETERMINE PCDMIS LANGUAGE
            Procedures.DeterminePCDMISLanguage()

            ' Ask for probefiles directory (we use it to look for laser probes)
            If String.IsNullOrEmpty(_getProbefilesPath.Invoke()) Then
                ' This exception, like any other in Open, lands in the catch below, which reports
                ' it and exits through persistAndExit.
                Throw New Exception("The specific probe directory may not be empty. Please assign a specific probe directory in the Search Path dialog in PC-DMIS." & vbCrLf & vbCrLf & "The application will close.")
            End If

            ' Probe names are loaded only once the probe directory check has passed.
            _loadProbeFileNames.Invoke()

            ' Determine pcdmis language; only Spanish and English are supported.
            Dim pcdmisLanguage As String = _getPcdmisLanguage.Invoke()

            ' An empty language code is tolerated and only produces a warning. Any code other than
            ' ES or EN destroys the PCDMIS objects before exiting.
            If pcdmisLanguage <> "ES" AndAlso pcdmisLanguage <> "EN" AndAlso pcdmisLanguage <> "" Then
                _lifecycle.Destroy()
                _ui.ShowUnsupportedLanguageAndExit()
                Return
            End If

            If pcdmisLanguage = "" Then
                _ui.ShowUndeterminedLanguage()
            End If

        Catch ex As Exception
            _ui.ShowOpenError("PcdmisOpenService.Open", ex.Message)
            ' Every failure in Open ends the application, and there is no retry path.
            _persistAndExit.Invoke()
        End Try
    End Sub
End Class
End Namespace
