' Builds the WPF host and keeps the program's module-level globals in step with its view model.
' The constructor creates the core services first, then the view model, window and UI bridges,
' then the conversion, PC-DMIS and part-program services. It wires the command delegates last, so
' the view model's commands reach the services only after all of them exist. After that, every
' view-model property change goes through one handler, which writes the matching global and runs
' side rules such as blink prompts, enable states and label checks. Bridge callbacks that can come
' from other threads show messages through the window's dispatcher.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports System.Runtime.InteropServices
Imports LaserConverter.ViewModel
Imports LaserConverter.Services
Imports LaserConverter.View

Namespace Services
''' <summary>
''' Every service is a read-only field set once in the constructor, so the window's commands and any
''' other caller share the same instances.
''' </summary>
Public NotInheritable Class AppWpfHostServices
    Public ReadOnly Core As AppCoreServices
    Public ReadOnly ExitService As IExitService

    ''' <summary>
    ''' The one view model that the window, the blinker, every bridge and the globals sync read and
    ''' write.
    ''' </summary>
    Public ReadOnly ViewModel As AppWindowView
    Public ReadOnly ProbeStatusBlinker As IProbeStatusBlinker
    Public ReadOnly Window As Window
    Public ReadOnly ConversionUiBridge As IConversionUiBridge

    Public ReadOnly ConversionService As IConversionService
    Public ReadOnly PcdmisCreationService As IPcdmisCreationService
    Public ReadOnly PartProgramSourceLoader As IPartProgramSourceLoader
    Public ReadOnly PartProgramDestinationLoader As IPartProgramDestinationLoader
    Public ReadOnly PcdmisOpenService As IPcdmisOpenService
    Public ReadOnly PartProgramOpenService As IPartProgramOpenService

    Public ReadOnly AppCommands As IAppCommands

    ''' <summary>
    ''' Builds the WPF host on the thread that runs its window: the services Form1.BuildHostServices
    ''' builds, with the WPF bridges below. The view model comes first, because the window, the
    ''' blinker and the bridges need it; its commands forward to the services once they exist.
    ''' </summary>
    Public Sub New()
        ' Created first because almost every later service takes one of its parts, such as the
        ' shared PcdmisLifecycleService or ProbeCatalog.
        Core = New AppCoreServices()
        ExitService = Core.ExitService

        ' Starts with no actions; they are filled in after AppCommands exists. This lets the view
        ' model be built before the services its commands forward to.
        Dim commands As New DelegateAppCommands()
        ' Dispatcher.CurrentDispatcher is the dispatcher of the calling thread, so the view
        ' model's UI dispatcher is bound to whichever thread runs this constructor.
        ViewModel = New AppWindowView(New WpfDialogService(),
                                      New WpfUiDispatcher(Dispatcher.CurrentDispatcher),
                                      commands)
        ' The blinker needs the view model, and the window needs both, which fixes this order.
        ProbeStatusBlinker = New WpfProbeStatusBlinker(ViewModel)
        Window = New MainWindow(ViewModel, ProbeStatusBlinker)
        ' The conversion runs on its own thread, so the bridge's calls are marshalled to the
        ' window's thread.
        ConversionUiBridge = New DispatcherConversionUiBridge(
            New WpfConversionUiBridge(Window, ViewModel, AddressOf PersistAndExit),
            Window.Dispatcher)

        ' The service gets the dispatcher-wrapped bridge rather than the WPF bridge itself. The
        ' finalizer and the service hold the same PcdmisLifecycleService from Core.
        ConversionService = New Services.ConversionService(
             Nothing,
             Core.ConversionDiagnostics,
             Nothing,
             Nothing,
             Core.ConversionClock,
             Core.ConversionPreflight,
             Core.ConversionLogWriter,
             New ConversionFinalizer(Core.PcdmisLifecycleService),
             Core.PcdmisLifecycleService,
             ConversionUiBridge)
        ' Initialized with the same diagnostics object the conversion service just received, so
        ' both report into one place.
        ConversionContext.Initialize(Core.ConversionDiagnostics)

        ' The final delegate stores the version number the creation service settles on into the
        ' first entry of PCDMIS_Version.
        PcdmisCreationService = New Services.PcdmisCreationService(
             Core.PcdmisVersionResolver,
             Core.PcdmisLifecycleService,
             Core.PartProgramAlreadyOpenGuard,
             BuildCreationUiBridge(),
             Sub(value) PCDMIS_Version(0).dblVersionNumber = value)

        ' Shares Core's PartProgramAlreadyOpenGuard with the creation service, so both check open
        ' programs the same way.
        PartProgramSourceLoader = New Services.PartProgramSourceLoader(
             Core.PartProgramAlreadyOpenGuard,
             Core.ProbeFileDetector,
             BuildSourceLoaderUiBridge())

        ' The same progress object goes to the destination loader here and to AppCommandsAdapter
        ' below. Reports from either pass through the logging reporter and end in
        ' ApplyConversionProgress.
        Dim progress As IProgress(Of ConversionProgress) =
            New LoggingConversionProgressReporter(
                New SynchronousProgress(Of ConversionProgress)(AddressOf ApplyConversionProgress))
        PartProgramDestinationLoader = New Services.PartProgramDestinationLoader(
             BuildDestinationLoaderUiBridge(),
             Core.TipDetector)
        ' Set as a property right after construction and before any command is wired, so no open
        ' call can run without it.
        PartProgramDestinationLoader.Progress = progress

        ' The creation, probe-path, probe-loading and language steps are passed as delegates. Each
        ' reads its fields and globals when the service calls it, not when it is built here.
        PcdmisOpenService = New Services.PcdmisOpenService(
             Core.PcdmisProcessGuard,
             Core.PcdmisLifecycleService,
             BuildPcdmisOpenUiBridge(AddressOf PersistAndExit),
             Function() PcdmisCreationService.Create(),
             Function()
                 ' Kept in strProbefilesPath, which the probe-name loader below reads.
                 strProbefilesPath = Core.ProbeCatalog.GetProbefilesPath(PcdmisVersion)
                 Return strProbefilesPath
             End Function,
             Sub() Core.ProbeCatalog.LoadInto(ViewModel, strProbefilesPath),
             AddressOf PersistAndExit,
             Function() strPCDMISLanguage)

        ' Source and destination opening are passed in as delegates over the two loaders. Each
        ' opens in "OFFLINE" mode, and full and partial destination opening are separate
        ' delegates.
        PartProgramOpenService = New Services.PartProgramOpenService(
             BuildPartProgramOpenUiBridge(),
             Core.PartProgramPathService,
             Core.PcdmisLifecycleService,
             Function(path)
                 ' SourcePPName is set before the open is tried, so it holds the chosen path even
                 ' when OpenSource fails.
                 SourcePPName = path
                 Return PartProgramSourceLoader.OpenSource(path, "OFFLINE")
             End Function,
             AddressOf IsPartialConversionSupported,
             Function(path) PartProgramDestinationLoader.OpenFull(path, "OFFLINE"),
             Function(path) PartProgramDestinationLoader.OpenPartial(path, "OFFLINE"),
             Function()
                 Dim isValid As Boolean = True
                 VerifyCloudLabel(isValid)
                 Return isValid
             End Function,
             Sub()
                 ' With no PCDApp this step does nothing; otherwise PCDPP1 becomes PC-DMIS's
                 ' active part program.
                 If PCDApp IsNot Nothing Then
                     PCDApp.ActivePartProgram = PCDPP1
                 End If
             End Sub)

        ' Built last among the services because it takes the exit, conversion, PC-DMIS-open and
        ' part-program-open services plus the shared progress object.
        AppCommands = New AppCommandsAdapter(
             ExitService,
             ConversionService,
             progress,
             PcdmisOpenService,
             PartProgramOpenService)
        ' Closes the loop opened where commands was created. From here on, each view-model command
        ' runs the matching AppCommands method.
        commands.OpenPcdmisAction = AddressOf AppCommands.OpenPcdmis
        commands.OpenTactileAction = AddressOf AppCommands.OpenTactilePartProgram
        commands.OpenLaserAction = AddressOf AppCommands.OpenLaserPartProgram
        commands.StartConversionAction = AddressOf AppCommands.StartConversion
        commands.ExitAction = AddressOf AppCommands.[Exit]

        ' Form1's start (its constructor and Form1_Load): the user settings store is upgraded
        ' once; the host-neutral defaults are applied (decimal point, registry keys, default
        ' clipping values into the globals and the view model); the installed versions reach the
        ' globals; the saved user settings are restored into the view model.
        Core.UserSettings.UpgradeIfNeeded()
        Core.DefaultsBootstrapper.BootstrapHostNeutral(ViewModel)
        Core.PcdmisVersionMirror.PopulateGlobals(ViewModel)
        ' Runs after the defaults, so any saved user setting overrides the default written just
        ' before it.
        Core.UserSettingsPersistence.RestoreToViewModel(ViewModel)

        ' The view model's choices reach the globals the conversion reads: all of them once now,
        ' each again when it changes, as Form1's handlers of the matching controls do.
        ApplyViewModelToGlobals()
        ' The handler is attached only after the defaults, restore and full apply above. Their
        ' property changes therefore do not each run through OnViewModelPropertyChanged; the
        ' single full apply covers them instead.
        AddHandler ViewModel.PropertyChanged, AddressOf OnViewModelPropertyChanged

        ' A PC-DMIS that is already running is adopted once the window shows, as Form1_Load does
        ' after the form is drawn; the user settings are saved when the window closes, as Form1
        ' saves them when it closes.
        AddHandler Window.ContentRendered, AddressOf OnWindowContentRendered
        ' The closing handler only saves settings and never sets e.Cancel, so it does not stop the
        ' window from closing.
        AddHandler Window.Closing, AddressOf OnWindowClosing
    End Sub

    ''' <summary>
    ''' IsPartialConversion is routed to its own validation and never reaches ApplyOptionToGlobals.
    ''' The other special names run extra steps around the shared write, and any other name goes
    ''' straight to ApplyOptionToGlobals.
    ''' </summary>
    Private Sub OnViewModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        ' Like Form1's handlers, a failure here never reaches the control that made the change.
        Try
            Select Case e.PropertyName
                Case NameOf(AppWindowView.IsPartialConversion)
                    ValidatePartialConversion()
                Case NameOf(AppWindowView.ScanConversionTypeIndex)
                    ApplyOptionToGlobals(e.PropertyName)
                    ' The global is written first because RefreshScanConversionTypeState reads
                    ' ScanConversionType, not the view model. For example, picking index 2 sets
                    ' ScanConversionType to 2, then the prompt stops.
                    RefreshScanConversionTypeState()
                Case NameOf(AppWindowView.IsClipAutoEnabled)
                    ApplyOptionToGlobals(e.PropertyName)
                    ' Switching automatic clipping on loads the default clipping values (flags
                    ' off), as Form1's Check7 does; their changes come back here as well.
                    If ViewModel.IsClipAutoEnabled Then ViewModel.ClippingValues.CopyFrom(New Models.ClippingValues())
                Case NameOf(AppWindowView.SelectedProbeArm1)
                    ' The probe is marked missing before ApplyOptionToGlobals, so
                    ' OpenLaserGate.Refresh already sees ProbeFileArm1_OK as False.
                    If String.IsNullOrEmpty(ViewModel.SelectedProbeArm1) Then MarkProbeMissing(ProbeBlinkTarget.Arm1)
                    ApplyOptionToGlobals(e.PropertyName)
                Case NameOf(AppWindowView.SelectedProbeArm2)
                    ' Arm 2 is awaited only while it can be chosen, as the window's reset code does.
                    If ViewModel.IsProbeArm2Enabled AndAlso String.IsNullOrEmpty(ViewModel.SelectedProbeArm2) Then
                        MarkProbeMissing(ProbeBlinkTarget.Arm2)
                    End If
                    ApplyOptionToGlobals(e.PropertyName)
                Case Else
                    ApplyOptionToGlobals(e.PropertyName)
            End Select
        Catch ex As Exception
            ' Only traced. The view-model property keeps the value the user gave it, even if its
            ' global was not updated.
            Trace.WriteLine($"{NameOf(AppWpfHostServices)} - {e.PropertyName}: {ex.Message}")
        End Try
    End Sub

    ''' <summary>
    ''' Every choice once, at start, after the restore. The partial conversion is left off: no source
    ''' program is open yet to hold the CONV_START label, and opening PC-DMIS clears the choice. The
    ''' probe selection counts only once a source program is open.
    ''' </summary>
    Private Sub ApplyViewModelToGlobals()
        ' IsConversionMode2 is not listed because ApplyConversionModeToGlobals reads both mode
        ' flags whichever name triggers it. IsCylAdapt comes after IsCylinderStud, so at start
        ' MeasCylAdapt picks up the value IsCylinderStud may have just cleared.
        For Each propertyName In {NameOf(AppWindowView.IsConversionMode1),
                                  NameOf(AppWindowView.ScanConversionTypeIndex),
                                  NameOf(AppWindowView.IsPCDMISVisible),
                                  NameOf(AppWindowView.IsConvertEdgePoints),
                                  NameOf(AppWindowView.IsClipAutoEnabled),
                                  NameOf(Models.ClippingValues.ClipSP_H), NameOf(Models.ClippingValues.ClipSP_V),
                                  NameOf(Models.ClippingValues.ClipEP_H), NameOf(Models.ClippingValues.ClipEP_V),
                                  NameOf(Models.ClippingValues.ClipEP_Indent), NameOf(Models.ClippingValues.ClipEP_Spacer),
                                  NameOf(Models.ClippingValues.Clip2D_H), NameOf(Models.ClippingValues.Clip2D_V),
                                  NameOf(Models.ClippingValues.Clip2DInternal), NameOf(Models.ClippingValues.Clip2DExternal),
                                  NameOf(Models.ClippingValues.Clip3D_H), NameOf(Models.ClippingValues.Clip3D_V),
                                  NameOf(Models.ClippingValues.CylInternal), NameOf(Models.ClippingValues.CylExternal),
                                  NameOf(Models.ClippingValues.IsClipPlane),
                                  NameOf(Models.ClippingValues.IsCylinderStud),
                                  NameOf(Models.ClippingValues.IsCylAdapt)}
            ' Each start value goes through the same Select as a live change, so start state and
            ' later edits follow one set of rules.
            ApplyOptionToGlobals(propertyName)
        Next
    End Sub

    ''' <summary>
    ''' Writes one choice of the view model into the globals the conversion reads, as Form1's
    ''' handlers of RadioButton1/2, ComboBox3, Check1, Check6, Check7, the clipping text boxes,
    ''' CheckBox1/2/4 and ComboBox1/2 do. The clipping values arrive under their own names, which
    ''' the view model raises again for its ClippingValues. Other names change nothing.
    ''' </summary>
    Private Sub ApplyOptionToGlobals(propertyName As String)
        ' Read once up front; only the clipping cases use it.
        Dim clipping As Models.ClippingValues = ViewModel.ClippingValues
        Select Case propertyName
            Case NameOf(AppWindowView.IsConversionMode1), NameOf(AppWindowView.IsConversionMode2)
                ' Either radio name leads here, and the globals follow whichever mode flag is set
                ' when the call runs.
                ApplyConversionModeToGlobals(ViewModel)
            Case NameOf(AppWindowView.ScanConversionTypeIndex)
                ScanConversionType = ViewModel.ScanConversionTypeIndex
            Case NameOf(AppWindowView.IsPCDMISVisible)
                IWantPCDMISVisible = ViewModel.IsPCDMISVisible
                ' The visibility choice is sent to the lifecycle service at once, not only stored
                ' for the next conversion.
                Core.PcdmisLifecycleService.SetVisible(IWantPCDMISVisible)
            Case NameOf(AppWindowView.IsConvertEdgePoints)
                ConvertFeaturesToEdgePoints = ViewModel.IsConvertEdgePoints
            Case NameOf(AppWindowView.IsClipAutoEnabled)
                ClippingParametersAuto = ViewModel.IsClipAutoEnabled
            Case NameOf(Models.ClippingValues.ClipSP_H) : HCSurfacePoints = clipping.ClipSP_H
            Case NameOf(Models.ClippingValues.ClipSP_V) : VCSurfacePoints = clipping.ClipSP_V
            Case NameOf(Models.ClippingValues.ClipEP_H) : HCEdgePoints = clipping.ClipEP_H
            Case NameOf(Models.ClippingValues.ClipEP_V) : VCEdgePoints = clipping.ClipEP_V
            Case NameOf(Models.ClippingValues.ClipEP_Indent) : IndentEdgePoints = clipping.ClipEP_Indent
            Case NameOf(Models.ClippingValues.ClipEP_Spacer) : SpacerEdgePoints = clipping.ClipEP_Spacer
            Case NameOf(Models.ClippingValues.Clip2D_H) : HC2DFeatures = clipping.Clip2D_H
            Case NameOf(Models.ClippingValues.Clip2D_V) : VC2DFeatures = clipping.Clip2D_V
            Case NameOf(Models.ClippingValues.Clip2DInternal) : CPInternal2DFeatures = clipping.Clip2DInternal
            Case NameOf(Models.ClippingValues.Clip2DExternal) : CPExternal2DFeatures = clipping.Clip2DExternal
            Case NameOf(Models.ClippingValues.Clip3D_H) : HCCylinder = clipping.Clip3D_H
            Case NameOf(Models.ClippingValues.Clip3D_V) : VCCylinder = clipping.Clip3D_V
            Case NameOf(Models.ClippingValues.CylInternal) : CPInternalCylinder = clipping.CylInternal
            Case NameOf(Models.ClippingValues.CylExternal) : CPExternalCylinder = clipping.CylExternal
            Case NameOf(Models.ClippingValues.IsClipPlane) : CP2DFeatures = clipping.IsClipPlane
            Case NameOf(Models.ClippingValues.IsCylinderStud)
                StudsPP = clipping.IsCylinderStud
                ' Adaptive cylinders go with studs only, as Form1's CheckBox2 unchecks CheckBox4.
                ViewModel.IsCylAdaptEnabled = StudsPP
                If Not StudsPP Then clipping.IsCylAdapt = False
            Case NameOf(Models.ClippingValues.IsCylAdapt) : MeasCylAdapt = clipping.IsCylAdapt
            Case NameOf(AppWindowView.SelectedProbeArm1), NameOf(AppWindowView.SelectedProbeArm2)
                ' The laser probe names reach ProbeFileNameArm1/2 once every active arm has one
                ' and the source program is open.
                OpenLaserGate.Refresh(ViewModel, ProbeStatusBlinker)
        End Select
    End Sub

    ''' <summary>
    ''' As Form1's ComboBox3_DropDownClosed: a chosen scan conversion type stops its prompt and, with
    ''' the laser program open, allows the start; with none chosen the prompt returns once the laser
    ''' program is open.
    ''' </summary>
    Private Sub RefreshScanConversionTypeState()
        ' Traced: -1 with no PCDPP2 changes nothing. -1 with PCDPP2 set starts the blink. Any
        ' other value with PCDPP2 set stops the blink, enables the start and marks the type
        ' Selected. Nothing here turns the start off again.
        If ScanConversionType <> -1 Then
            ProbeStatusBlinker.Stop(ProbeBlinkTarget.ScanConversionType)
        ElseIf PCDPP2 IsNot Nothing Then
            ProbeStatusBlinker.Start(ProbeBlinkTarget.ScanConversionType)
        End If
        If PCDPP2 IsNot Nothing AndAlso ScanConversionType <> -1 Then
            ViewModel.IsStartConversionEnabled = True
            ViewModel.ScanConversionTypeStatus = ProbeSelectionStatus.Selected
        End If
    End Sub

    ''' <summary>
    ''' As Form1's ComboBox1/ComboBox2 handlers for an empty choice: the arm's probe is no longer
    ''' accepted and its prompt blinks until a probe is chosen (after Reset probe selection or Reset
    ''' Settings, too).
    ''' </summary>
    Private Sub MarkProbeMissing(target As ProbeBlinkTarget)
        ' The overall ProbeFilesOK flag is cleared together with the arm's own flag, so one
        ' missing arm is enough to hold back the probe files.
        ProbeFilesOK = False
        If target = ProbeBlinkTarget.Arm1 Then
            ProbeFileArm1_OK = False
        Else
            ProbeFileArm2_OK = False
        End If
        ProbeStatusBlinker.Start(target)
    End Sub

    ''' <summary>
    ''' Runs once, after the window is first drawn: as Form1.PreselectRunningPcdmisVersion, a running
    ''' PC-DMIS preselects its version and is adopted with its active program, under a wait cursor.
    ''' </summary>
    Private Sub OnWindowContentRendered(sender As Object, e As EventArgs)
        ' The handler is removed before anything can throw, so adoption is tried once even if this
        ' run fails.
        RemoveHandler Window.ContentRendered, AddressOf OnWindowContentRendered
        Try
            ' When no running version is preselected, the method returns before the wait cursor is
            ' shown.
            If Not Core.PcdmisAdoption.PreselectRunningVersion(ViewModel) Then Return
            ' The Using disposes the scope on both normal exit and exception, so the wait cursor
            ' is released either way.
            Using New WaitCursorScope(Window)
                Core.PcdmisAdoption.AttachAndAdoptIfRunning(ViewModel, ProbeStatusBlinker, BuildAdoptionUiBridge())
            End Using
        Catch ex As Exception
            ' The failure is shown as a warning and the window stays open, so the user can still
            ' open PC-DMIS by hand.
            ShowMessage(ex.Message, $"{NameOf(AppWpfHostServices)} - {NameOf(OnWindowContentRendered)}", MessageBoxImage.Warning)
        End Try
    End Sub

    Private Sub OnWindowClosing(sender As Object, e As CancelEventArgs)
        ' The same persistence PersistAndExit uses, so settings are saved on a plain window close
        ' as well.
        Core.UserSettingsPersistence.Persist(ViewModel)
    End Sub

    ''' <summary>
    ''' Writes a progress report into the view model; a field with no value leaves its property as
    ''' it is. Reports come from the conversion thread, so this runs on the window's thread.
    ''' </summary>
    Private Sub ApplyConversionProgress(p As ConversionProgress)
        ' A Nothing report is ignored rather than dispatched.
        If p Is Nothing Then Return
        ' Invoke is synchronous, so the reporting thread waits until the view model is updated,
        ' and reports are applied in the order they are sent.
        Window.Dispatcher.Invoke(
            Sub()
                If p.Percent.HasValue Then ViewModel.ConversionProgressPercent = p.Percent.Value
                If p.ProgressText IsNot Nothing Then ViewModel.ConversionProgressText = p.ProgressText
                If p.StatusText IsNot Nothing Then ViewModel.ConversionStatusText = p.StatusText
                If p.ElapsedText IsNot Nothing Then ViewModel.ConversionElapsedTimeText = p.ElapsedText
                If p.EstimatedText IsNot Nothing Then ViewModel.ConversionEstimatedTimeText = p.EstimatedText
                If p.StartTimeText IsNot Nothing Then ViewModel.ConversionStartTimeText = p.StartTimeText
            End Sub)
    End Sub

    ''' <summary>
    ''' Saves the user settings, then exits through the exit service, which restores PC-DMIS before
    ''' the application shuts down.
    ''' </summary>
    Private Sub PersistAndExit()
        ' Saved before Exit is called, so the settings are written even though the exit service
        ' ends the application.
        Core.UserSettingsPersistence.Persist(ViewModel)
        ExitService.[Exit]()
    End Sub

    ' ==============================================================================================================
    ' WINFORMS / UI BRIDGE FACTORY METHODS
    ' ==============================================================================================================

    Private Function BuildCreationUiBridge() As IPcdmisCreationUiBridge
        ' Every delegate reads ViewModel or Window when the creation service calls it, so it sees
        ' the current selector state rather than a copy taken here.
        Return New WinFormsPcdmisCreationUiBridge(
            getSelectedVersionName:=Function() GetSelectedPcdVersionName(),
            isVersionSelectorVisible:=Function() ViewModel.IsPCDVersionSelectorVisible,
            hideVersionSelector:=Sub() ViewModel.IsPCDVersionSelectorVisible = False,
            showVersionSelector:=Sub() ViewModel.IsPCDVersionSelectorVisible = True,
            showBelowMinimumVersion:=Sub()
                                   ' ShowMessage marshals to the window's thread, so this warning
                                   ' can be raised from whichever thread the creation service runs
                                   ' on.
                                   ShowMessage(
                                       "The minimum PC-DMIS version needed for the converter is 2013 MR1. Please use this version or newer!!",
                                       Window.Title, MessageBoxImage.Warning)
                               End Sub,
            promptCloseAlreadyOpenProgram:=Function() As Boolean
                                                  ' Only OK counts as consent; Cancel or closing the
                                                  ' box returns False.
                                                  Return ShowMessage(
                                                      "There can't be a program opened in PC●DMIS to start " &
                                                      "conversion." & vbCrLf &
                                                      "Please close all open programs NOW, before clicking OK " &
                                                      "in this dialog.     ",
                                                      Window.Title, MessageBoxImage.Warning,
                                                      MessageBoxButton.OKCancel) = MessageBoxResult.OK
                                              End Function
        )
    End Function

    ''' <summary>
    ''' The callbacks here set the view-model state that follows a source load: enabled probe
    ''' selectors, pending statuses and blink prompts.
    ''' </summary>
    Private Function BuildSourceLoaderUiBridge() As IPartProgramSourceLoaderUiBridge
        Return New WinFormsPartProgramSourceLoaderUiBridge(
            promptCloseAlreadyOpenProgram:=Function() As Boolean
                                                        Return ShowMessage(
                                                            "There can't be part programs opened in " &
                                                            "PC●DMIS to start conversion process. Please " &
                                                            "close all open programs NOW, before clicking " &
                                                            "OK in this dialog.",
                                                            Window.Title, MessageBoxImage.Warning,
                                                            MessageBoxButton.OKCancel) = MessageBoxResult.OK
                                                    End Function,
            applyAfterSourceLoadedUiState:=Sub(dualArm As Boolean)
                                            ' Arm 1 is always enabled after a source load. For
                                            ' example, with dualArm False, arm 2 is disabled,
                                            ' marked NotApplicable and does not blink.
                                            ViewModel.IsProbeArm1Enabled = True
                                            ViewModel.IsProbeArm2Enabled = dualArm
                                            ViewModel.ProbeArm1Status =
                                                ProbeSelectionStatus.PendingSelection
                                            ViewModel.ProbeArm2Status =
                                                If(dualArm, ProbeSelectionStatus.PendingSelection,
                                                   ProbeSelectionStatus.NotApplicable)
                                            ' Blink until the user makes a selection.
                                            ProbeStatusBlinker.Start(ProbeBlinkTarget.Arm1)
                                            If dualArm Then _
                                                ProbeStatusBlinker.Start(ProbeBlinkTarget.Arm2)
                                            ' An undefined scan conversion type (-1) still has to be
                                            ' selected; any other value counts as already selected.
                                            If ScanConversionType = -1 Then
                                                ViewModel.ScanConversionTypeStatus =
                                                    ProbeSelectionStatus.PendingSelection
                                                ProbeStatusBlinker.Start(
                                                    ProbeBlinkTarget.ScanConversionType)
                                            Else
                                                ViewModel.ScanConversionTypeStatus =
                                                    ProbeSelectionStatus.Selected
                                                ProbeStatusBlinker.Stop(
                                                    ProbeBlinkTarget.ScanConversionType)
                                            End If
                                        End Sub,
            markPcdmisVisibleCheck:=Sub(checked As Boolean)
                                  ViewModel.IsPCDMISVisible = checked
                              End Sub,
            ensureProbeFilesLoaded:=Sub()
                                          ' Probe files load only while the arm 1 list is empty,
                                          ' so a later source load keeps the lists already filled.
                                          If ViewModel.ProbeFilesArm1.Count = 0 Then
                                              Try
                                                  ' Each of the three steps has its own Try, so a
                                                  ' failure in the version or language step still lets
                                                  ' the probe path be tried.
                                                  DeterminePCDMISVersion()
                                              Catch
                                              End Try

                                              Try
                                                  DeterminePCDMISLanguage()
                                              Catch
                                              End Try

                                              Try
                                                  Dim path As String =
                                                          Core.ProbeCatalog.GetProbefilesPath _
                                                          (PcdmisVersion)
                                                  ' The global is set even when the path is empty,
                                                  ' replacing any earlier value; only a non-empty path
                                                  ' loads the lists.
                                                  strProbefilesPath = path

                                                  If Not String.IsNullOrEmpty(path) Then _
                                                      Core.ProbeCatalog.LoadInto(ViewModel, path)
                                              Catch
                                              End Try
                                          End If
                                      End Sub,
            refreshOpenLaserEnabledState:=Sub()
                                                ' Re-run after a source load because the laser gate
                                                ' depends on the source program being open as well
                                                ' as on the probe choices.
                                                OpenLaserGate.Refresh _
                                                    (ViewModel, ProbeStatusBlinker)
                                            End Sub
        )
    End Function

    ''' <summary>
    ''' Callbacks for the destination loader: messages, the partial-conversion switch, the PC-DMIS
    ''' visible choice and the per-type comment writers.
    ''' </summary>
    Private Function BuildDestinationLoaderUiBridge() _
        As IPartProgramDestinationLoaderUiBridge
        Return New WinFormsPartProgramDestinationLoaderUiBridge(
            disablePartialConversion:=Sub()
                                                  ' This turns off only the partial-conversion
                                                  ' control's enabled state; the choice itself is left
                                                  ' as it is.
                                                  ViewModel.IsPartialConversionEnabled = False
                                              End Sub,
            showPartProgramAlreadyExists:=Sub(fileName As String)
                                           ' The file name sits between fixed texts; an empty name
                                           ' still gives a readable sentence.
                                           ShowMessage(
                                               " The partprogram " & fileName & " exists. " &
                                               "Please DELETE it before continue.  ",
                                               Window.Title, MessageBoxImage.Warning)
                                       End Sub,
            markPcdmisVisibleCheck:=Sub(checked As Boolean)
                                  ViewModel.IsPCDMISVisible = checked
                              End Sub,
            appendGlobalConversionType1Comments:=Async Sub()
                                                        Try
                                                            Await _
                                                                Core.ConversionTypeCommentWriter _
                                                                .WriteType1Async()
                                                        Catch ex As Exception
                                                            ShowMessage _
                                                                (ex.Message,
                                                                 "GlobalConversionType1_Comments",
                                                                 MessageBoxImage.Warning)
                                                        End Try
                                                    End Sub,
            appendGlobalConversionType2Comments:=Async Sub()
                                                        Try
                                                            Await _
                                                                Core.ConversionTypeCommentWriter _
                                                                .WriteType2Async()
                                                        Catch ex As Exception
                                                            ShowMessage _
                                                                (ex.Message,
                                                                 "GlobalConversionType2_Comments",
                                                                 MessageBoxImage.Warning)
                                                        End Try
                                                    End Sub,
            enableScanAutoSaveTimer:=Sub()
                                              ' It only starts the ScanConversionType blink on the
                                              ' shared blinker.
                                              ProbeStatusBlinker.Start(
                                                  ProbeBlinkTarget.ScanConversionType)
                                          End Sub,
            showLoaderError:=Sub(header As String, message As String)
                                                ShowMessage(
                                                    message, header,
                                                    MessageBoxImage.Warning)
                                            End Sub,
            showPartialConversionLabelMissing:=Sub()
                                                     ' Clearing the choice raises PropertyChanged, which
                                                     ' runs ValidatePartialConversion with the box
                                                     ' unchecked and so sets PartialConversion to False
                                                     ' before the message shows.
                                                     ViewModel.IsPartialConversion = False

                                                     ShowMessage(
                                                         "Partial conversion not possible. Please" &
                                                         " add the ""CONV_START"" label in the " &
                                                         "source partprogram.",
                                                         Window.Title,
                                                         MessageBoxImage.Error)

                                                     ' Opening the laser program is allowed again, so the
                                                     ' user can retry without the partial conversion.
                                                     ViewModel.IsOpenLaserEnabled = True
                                                 End Sub
        )
    End Function

    ''' <summary>
    ''' The exit callback is passed in rather than built here; the constructor passes
    ''' PersistAndExit.
    ''' </summary>
    Private Function BuildPcdmisOpenUiBridge(
            finalizeConversionHost As Action) _
        As IPcdmisOpenUiBridge
        Return New WinFormsPcdmisOpenUiBridge(
            setCursor:=Sub(busy As Boolean)
                               ' The cursor change goes through the dispatcher, so the open
                               ' service can set it from any thread. Nothing clears WPF's cursor
                               ' override.
                               Window.Dispatcher.Invoke _
                                   (Sub()
                                        Mouse.OverrideCursor =
                                            If(busy, Cursors.AppStarting, Nothing)
                                    End Sub)
                           End Sub,
            applyPostOpenUiState:=Sub()
                                              ' Each assignment raises PropertyChanged.
                                              ' IsPartialConversion False runs the validation,
                                              ' which clears PartialConversion, and
                                              ' IsPCDMISVisible True sets IWantPCDMISVisible and
                                              ' calls SetVisible(True).
                                              ViewModel.IsPartialConversion = False
                                              ViewModel.IsOpenTactileEnabled = True
                                              ViewModel.IsOpenPCDMISEnabled = False
                                              ViewModel.IsPCDMISVisibleCheckEnabled = True
                                              ViewModel.IsPCDMISVisible = True
                                          End Sub,
            exitApplication:=finalizeConversionHost
        )
    End Function

    ''' <summary>
    ''' Form1.BuildAdoptionUiBridge for the window: the paths and the PC-DMIS visible choice go to
    ''' the view model, the probe files into its lists, and several open programs end the
    ''' application with the user settings saved.
    ''' </summary>
    Private Function BuildAdoptionUiBridge() As IPcdmisAdoptionUiBridge
        ' Every callback forwards to the view model, ProbeCatalog or PersistAndExit; the bridge
        ' keeps no state of its own.
        Return New DelegatingPcdmisAdoptionUiBridge(
            showSourcePath:=Sub(path As String) ViewModel.SourcePartprogramPath = path,
            showDestinationPath:=Sub(path As String) ViewModel.DestinationPartprogramPath = path,
            markPcdmisVisibleChecked:=Sub() ViewModel.IsPCDMISVisible = True,
            loadProbeFilesIntoUi:=Sub(probesPath As String) Core.ProbeCatalog.LoadInto(ViewModel, probesPath),
            promptMultipleProgramsOpenAndExit:=Sub()
                                                   ' The text is looked up by key in the localized
                                                   ' resources, unlike the fixed English texts
                                                   ' elsewhere in this file.
                                                   ShowMessage(Models.Localization.LocalizedResource.Lookup("MsgBox_MultipleProgramsOpen"),
                                                               Window.Title, MessageBoxImage.Error)
                                                   PersistAndExit()
                                               End Sub)
    End Function

    Private Function BuildPartProgramOpenUiBridge() As IPartProgramOpenUiBridge
        Return New WinFormsPartProgramOpenUiBridge(
            promptForTactile:=Function() As String
                                      ' Only .prg files can be chosen, and CheckFileExists makes
                                      ' the dialog refuse a name that does not exist.
                                      Dim dialog = New Microsoft.Win32.OpenFileDialog With {
                                          .Filter = "PC●DMIS Partprograms | *.prg",
                                          .CheckFileExists = True
                                      }

                                      ' ShowDialog returns a Nullable(Of Boolean); Cancel or
                                      ' closing the dialog gives False and so an empty string.
                                      Return If(dialog.ShowDialog(Window).GetValueOrDefault(False),
                                                 dialog.FileName, String.Empty)
                                  End Function,
            markTactileStarting:=Sub()
                                    ViewModel.IsOpenTactileEnabled = False
                                End Sub,
            showSource:=Sub(path As String)
                                           ViewModel.SourcePartprogramPath = path
                                       End Sub,
            showDestination:=Sub(path As String)
                                          ViewModel.DestinationPartprogramPath = path
                                      End Sub,
            resetAfterError:=Sub()
                                               ' Returns to the state before a tactile program was
                                               ' chosen: the placeholder path texts are put back
                                               ' and only tactile opening is allowed.
                                               ViewModel.IsOpenLaserEnabled = False
                                               ViewModel.IsOpenTactileEnabled = True
                                               ViewModel.SourcePartprogramPath =
                                                   "Origin Tactile partprogram"
                                               ViewModel.DestinationPartprogramPath =
                                                   "Destination laser partprogram"
                                           End Sub,
            enablePartial:=Sub()
                                         ViewModel.IsPartialConversionEnabled = True
                                     End Sub,
            markLaserStarting:=Sub()
                                               ViewModel.IsOpenLaserEnabled = False
                                           End Sub,
            applyLaserSuccess:=Sub(canStart As Boolean)
                                              ' The conversion type is locked once the laser
                                              ' program is open; the start is enabled only when
                                              ' canStart is True.
                                              ViewModel.IsConversionTypeEnabled = False

                                              If canStart Then _
                                                  ViewModel.IsStartConversionEnabled = True
                                          End Sub,
            resetLaserAfterError:=Sub()
                                                ' Both controls are unlocked again, so the user can
                                                ' change the type and retry opening the laser
                                                ' program.
                                                ViewModel.IsOpenLaserEnabled = True
                                                ViewModel.IsConversionTypeEnabled = True
                                            End Sub,
            showMissingCloud:=Sub()
                                            ShowMessage(
                                                "I can't find the ""CLOUD"" label indicating " &
                                                "the CLOUD position. Please add a label " &
                                                "called ""CLOUD"" in the source partprogram " &
                                                "before to start conversion. ",
                                                Window.Title, MessageBoxImage.Warning)

                                            ' Setting this raises PropertyChanged, which makes
                                            ' PC-DMIS visible through ApplyOptionToGlobals so the
                                            ' user can add the label.
                                            ViewModel.IsPCDMISVisible = True
                                        End Sub,
            showLaserError:=Sub(header As String, message As String)
                                                ShowMessage(
                                                    message, header, MessageBoxImage.Warning)
                                            End Sub
        )
    End Function

    ''' <summary>
    ''' Example: with three versions and index 1, it returns the second name. Index -1 or 3, a
    ''' missing SettingsView or a Nothing entry all give an empty string.
    ''' </summary>
    Private Function GetSelectedPcdVersionName() As String
        Dim versionsSource =
                ViewModel.PCDVersionsObservableCollection
        Dim selectedIndex = ViewModel.SettingsView?.SelectedPCDVersionIndex
        Return If(
            versionsSource Is Nothing OrElse
            Not selectedIndex.HasValue OrElse
            selectedIndex.Value < 0 OrElse
            selectedIndex.Value >= versionsSource.Count,
            String.Empty,
            If(versionsSource(selectedIndex.Value), String.Empty))
    End Function

    ' CV-2535: Partial conversion needs PC-DMIS 9.1 or a major version above 9.
    Private Shared Function IsPartialConversionSupported() As Boolean
        ' Traced: 9.1 and any major version from 10 up return True. 9.0, 9.2 and versions below 9
        ' return False, as does having no PCDApp.
        If Procedures.PCDApp Is Nothing Then
            Return False
        ElseIf Procedures.PCDApp.MajorVersion = 9 AndAlso Procedures.PCDApp.MinorVersion = 1 Then
            Return True
        ElseIf Procedures.PCDApp.MajorVersion > 9 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' With neither mode flag set, no global is changed.
    ''' </summary>
    Private Shared Sub ApplyConversionModeToGlobals(vm As AppWindowView)
        If vm Is Nothing Then Return

        If vm.IsConversionMode1 Then
            ConvertMachineMotion = False
            ConvertTools = False
            CreateNewPointCloud = True
            NewPointCloudName = "POINTCLOUD_1"
            GlobalConversionType = 1

            ' A remembered destination name for the mode replaces the shown path; an empty one
            ' leaves the path as it was.
            If Not String.IsNullOrEmpty(LaserPPNameMode1) Then _
                vm.DestinationPartprogramPath = LaserPPNameMode1

        ElseIf vm.IsConversionMode2 Then
            ConvertMachineMotion = True
            ConvertTools = True
            CreateNewPointCloud = False
            NewPointCloudName = "POINTCLOUD_1"
            GlobalConversionType = 2

            If Not String.IsNullOrEmpty(LaserPPNameMode2) Then _
                vm.DestinationPartprogramPath = LaserPPNameMode2

        End If
    End Sub

    Private Shared Function TryGetRunningPcdmisVersionSuffix(vm As AppWindowView) _
        As String
        Try
            If vm Is Nothing Then Return String.Empty
            Dim versions =
                    vm.InstalledPCDVersionList
            If versions Is Nothing OrElse versions.Count = 0 Then Return _
                String.Empty

            Dim selectedIndex As Integer = -1
            Try
                selectedIndex =
                        vm.SettingsView.SelectedPCDVersionIndex
            Catch
                selectedIndex = -1
            End Try

            If selectedIndex < 0 OrElse selectedIndex >= versions.Count Then selectedIndex = 0

            Return If(versions(selectedIndex).VersionNumber, String.Empty)
        Catch
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Invoke runs the box on the window's thread and waits for it, so mbResult is set before it is
    ''' returned. Callers on any thread therefore get the user's answer.
    ''' </summary>
    Private Function ShowMessage(
            message As String, caption As String,
            icon As MessageBoxImage,
            Optional buttons As MessageBoxButton = MessageBoxButton.OK) _
        As MessageBoxResult
        Dim mbResult As MessageBoxResult

        Window.Dispatcher.Invoke(Sub() _
        mbResult =
                MessageBox.Show(Window, message, caption, buttons, icon))

        Return mbResult
    End Function

    ''' <summary>
    ''' Set only while ValidatePartialConversion clears IsPartialConversion itself.
    ''' </summary>
    Private _suppressPartialConversionValidation As Boolean

    ' ==============================================================================================================
    ' VALIDATE PARTIAL CONVERSION (Source PP must contain CONV_START label)
    ' ==============================================================================================================
    ''' <summary>
    ''' Validates that a partial conversion can proceed. When IsPartialConversion is checked,
    ''' the source partprogram must contain a "CONV_START" label. If it does not, the checkbox
    ''' is automatically unchecked and a warning is shown to the user.
    ''' </summary>
    Private Sub ValidatePartialConversion()
        ' Reentrancy guard: flipping IsPartialConversion below raises PropertyChanged
        ' synchronously, which would re-enter this method and show the message a
        ' second time.
        If _suppressPartialConversionValidation Then Return

        Try
            ' Unchecking needs no label lookup; the global simply follows the box.
            If Not ViewModel.IsPartialConversion Then
                PartialConversion = False
                Return
            End If

            Dim partialConversionCMD As Object = Nothing

            ' A missing CMDs1 and a failed lookup both end as no label, and both lead to the
            ' message below.
            Try
                If CMDs1 IsNot Nothing Then
                    partialConversionCMD = CMDs1.Item("CONV_START")
                End If
            Catch
                partialConversionCMD = Nothing
            End Try

            If partialConversionCMD IsNot Nothing Then
                ' A found item that is not a PCDLRN.Command makes DirectCast throw; the outer
                ' Catch traces it, and PartialConversion keeps its earlier value.
                LabelPartialCmd = DirectCast(partialConversionCMD, PCDLRN.Command)
                PartialConversion = True
            Else
                ShowMessage("Partial conversion not possible. Please add the ""CONV_START""" &
                            " label in the source partprogram.", Window.Title, MessageBoxImage.Error)

                ' The global is cleared before the box is unchecked, so it is already False when
                ' the guarded PropertyChanged fires.
                PartialConversion = False

                _suppressPartialConversionValidation = True
                Try
                    ViewModel.IsPartialConversion = False
                Finally
                    _suppressPartialConversionValidation = False
                End Try
            End If
        Catch ex As Exception
            ' Failures are only traced, so the box and PartialConversion may be left as they were
            ' when the error happened.
            Trace.WriteLine($"{NameOf(AppWpfHostServices)} - IsPartialConversion validation failed: {ex.Message}")
        End Try
    End Sub

End Class
End Namespace
