' Builds the form's service graph from one AppCoreServices instance and wires those services to
' the form's controls through bridge objects made of lambdas. It then hands a command adapter to
' an AppWindowView view model, which the controls bind to. Conversion progress travels through an
' IProgress chain into ApplyConversionProgress. That method moves onto the UI thread, copies each
' supplied field into both the view model and a label, and lets any WPF dispatcher on the thread
' catch up. Order matters: settings are upgraded, BuildHostServices creates the view model, and
' only then are bindings, handlers and the probe blinker attached. Menu items open a WPF window
' over the same view model, or open the current log file or its folder through the shell.
Imports System.Threading
Imports System.Windows.Threading

Partial Friend Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used as the first part of message box captions in New and OpenInShell.
    ''' </summary>
    Private Const ConstClassName As String = "Form1"

    ''' <summary>
    ''' Bound two-way to SettingsView.CanEditComment in New.
    ''' </summary>
    Friend WithEvents CheckBox5 As CheckBox

    ''' <summary>
    ''' Every ReadOnly field below that reads from _core depends on this one. VB runs field
    ''' initializers in textual order, so this declaration must stay above them.
    ''' </summary>
    Private ReadOnly _core As New Services.AppCoreServices()

    Private ReadOnly _pcdmisService As PCDMISService = _core.PcdmisService
    Private ReadOnly _conversionTypeCommentWriter As Services.IConversionTypeCommentWriter = _core.ConversionTypeCommentWriter
    Private ReadOnly _userSettingsService As Services.IUserSettingsService = _core.UserSettings
    Private ReadOnly _partProgramPathService As Services.IPartProgramPathService = _core.PartProgramPathService
    Private ReadOnly _pcdmisProcessGuard As Services.IPcdmisProcessGuard = _core.PcdmisProcessGuard
    Private ReadOnly _pcdmisVersionResolver As Services.IPcdmisVersionResolver = _core.PcdmisVersionResolver
    Private ReadOnly _probeFileDetector As Services.IProbeFileDetector = _core.ProbeFileDetector
    Private ReadOnly _tipDetector As Services.IPartProgramTipDetector = _core.TipDetector
    Private ReadOnly _pcdmisLifecycleService As Services.IPcdmisLifecycleService = _core.PcdmisLifecycleService
    Private ReadOnly _partProgramAlreadyOpenGuard As Services.IPartProgramAlreadyOpenGuard = _core.PartProgramAlreadyOpenGuard

    ''' <summary>
    ''' These six are assigned in BuildHostServices, not here, because their bridges capture
    ''' controls and the view model. They stay Nothing until New has called it.
    ''' </summary>
    Private _pcdmisOpenService As Services.IPcdmisOpenService
    Private _partProgramOpenService As Services.IPartProgramOpenService
    Private _pcdmisCreationService As Services.IPcdmisCreationService
    Private _partProgramSourceLoader As Services.IPartProgramSourceLoader
    Private _partProgramDestinationLoader As Services.IPartProgramDestinationLoader
    Private _conversionFinalizer As Services.IConversionFinalizer
    ''' <summary>
    ''' The log writer is declared before the diagnostics so that it already exists when the next
    ''' initializer passes it along. The same writer later goes to the conversion service.
    ''' </summary>
    Private ReadOnly _conversionLogWriter As New Services.ConversionLogWriter()
    Private ReadOnly _conversionDiagnostics As New Services.ConversionDiagnostics(_conversionLogWriter)
    Private ReadOnly _conversionClock As New Services.ConversionClock()
    Private ReadOnly _conversionPreflight As New Services.ConversionPreflight()
    ''' <summary>
    ''' Holds ExitApplication as a delegate. BuildHostServices gives this service to the command
    ''' adapter.
    ''' </summary>
    Private ReadOnly _exitService As Services.IExitService = New Services.WinFormsExitService(AddressOf ExitApplication)
    ''' <summary>
    ''' Gets the form itself plus five of its methods. The conversion service reaches the UI only
    ''' through these callbacks.
    ''' </summary>
    Private ReadOnly _conversionUiBridge As Services.IConversionUiBridge =
        New Services.WinFormsConversionUiBridge(Me,
                                                AddressOf ResetConversionUi,
                                                AddressOf SetPcdmisVisibleCheck,
                                                AddressOf TickElapsedDisplay,
                                                AddressOf MarkConversionStarting,
                                                AddressOf PersistAndExit)
    ''' <summary>
    ''' Each report passes through the logging reporter and then to a SynchronousProgress whose
    ''' callback is ApplyConversionProgress. This same instance is also handed to the destination
    ''' loader and the command adapter.
    ''' </summary>
    Private ReadOnly _conversionProgress As IProgress(Of Services.ConversionProgress) =
        New Services.LoggingConversionProgressReporter(
            New Services.SynchronousProgress(Of Services.ConversionProgress)(AddressOf ApplyConversionProgress))

    ''' <summary>
    ''' Each field of a report is optional: a missing Percent or a Nothing text leaves that display
    ''' unchanged. For example, a report with Percent 40 and only StatusText set updates
    ''' ProgressBar1 and Label2 and nothing else.
    ''' </summary>
    Private Sub ApplyConversionProgress(p As Services.ConversionProgress)
        If p Is Nothing Then Return
        ' Off the UI thread, the method re-enters itself through Invoke, which blocks the
        ' reporting thread until the update has run. If Invoke throws, that report is dropped.
        If InvokeRequired Then
            Try
                Invoke(New Action(Of Services.ConversionProgress)(AddressOf ApplyConversionProgress), p)
            Catch
            End Try
            Return
        End If

        ' The view model is written first and the bar reads the value back from it, so both show
        ' the same number.
        If p.Percent.HasValue Then
            AppWindowView.ConversionProgressPercent = p.Percent.Value
            ProgressBar1.Value = AppWindowView.ConversionProgressPercent
        End If

        ' Refresh repaints the label at once instead of waiting for the message loop.
        If p.ProgressText IsNot Nothing Then
            AppWindowView.ConversionProgressText = p.ProgressText
            Label1.Text = AppWindowView.ConversionProgressText
            Label1.Refresh()
        End If

        If p.StatusText IsNot Nothing Then
            AppWindowView.ConversionStatusText = p.StatusText
            Label2.Text = AppWindowView.ConversionStatusText
            Label2.Refresh()
        End If

        If p.ElapsedText IsNot Nothing Then
            AppWindowView.ConversionElapsedTimeText = p.ElapsedText
            Label4.Text = AppWindowView.ConversionElapsedTimeText
            Label4.Refresh()
        End If

        If p.EstimatedText IsNot Nothing Then
            AppWindowView.ConversionEstimatedTimeText = p.EstimatedText
            Label5.Text = AppWindowView.ConversionEstimatedTimeText
            Label5.Refresh()
        End If

        ' Unlike the other labels, the start time label is set without an immediate Refresh.
        If p.StartTimeText IsNot Nothing Then
            AppWindowView.ConversionStartTimeText = p.StartTimeText
            Label3.Text = AppWindowView.ConversionStartTimeText
        End If

        ' Lets a WPF window bound to the same view model redraw as well.
        PumpWpfDispatcher()
    End Sub

    ''' <summary>
    ''' Dispatcher.FromThread returns Nothing when the current thread has no WPF dispatcher, and
    ''' then nothing is done. Otherwise the empty action is invoked at Render priority. The call
    ''' returns only after queued work of that priority and above, such as layout and rendering, has
    ''' run. Any exception is ignored.
    ''' </summary>
    Private Shared Sub PumpWpfDispatcher()
        Try
            Dim disp = Dispatcher.FromThread(Thread.CurrentThread)
            If disp Is Nothing Then Return
            disp.Invoke(Sub()
                        End Sub, DispatcherPriority.Render)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' The exit service runs this before Application.Exit, so PC-DMIS is not left hidden and
    ''' silent after this form exits, as with the Exit button.
    ''' </summary>
    Private Sub ExitApplication()
        _pcdmisLifecycleService.RestoreInteractive()
    End Sub

    ' The four callbacks below are the conversion bridge's. The conversion runs on its own
    ' thread, so each one is re-run on the UI thread, as ApplyConversionProgress is.

    ''' <summary>
    ''' After a failed preflight PC-DMIS is shown again, and the visibility box follows it.
    ''' </summary>
    Private Sub ResetConversionUi()
        SetPcdmisVisibleCheck(True)
    End Sub

    ''' <summary>
    ''' Check1's CheckStateChanged handler passes the state on to IWantPCDMISVisible, PC-DMIS and
    ''' the view model.
    ''' </summary>
    Private Sub SetPcdmisVisibleCheck(wantVisible As Boolean)
        If InvokeRequired Then
            Invoke(New Action(Of Boolean)(AddressOf SetPcdmisVisibleCheck), wantVisible)
            Return
        End If
        Check1.CheckState = If(wantVisible, CheckState.Checked, CheckState.Unchecked)
    End Sub

    ''' <summary>
    ''' Called after each converted command. Timer1_Tick redraws the elapsed and the estimated
    ''' remaining time.
    ''' </summary>
    Private Sub TickElapsedDisplay()
        If InvokeRequired Then
            Invoke(New Action(AddressOf TickElapsedDisplay))
            Return
        End If
        Timer1_Tick(Timer1, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' StartTime is what Timer1_Tick measures from, so it is set before the first tick. Start is
    ''' disabled for the rest of the run.
    ''' </summary>
    Private Sub MarkConversionStarting()
        If InvokeRequired Then
            Invoke(New Action(AddressOf MarkConversionStarting))
            Return
        End If
        StartTime = Now
        AppWindowView.IsStartConversionEnabled = False
    End Sub

    ''' <summary>
    ''' Hidden keeps the designer from writing this property into InitializeComponent. It is
    ''' assigned in New from BuildHostServices.
    ''' </summary>
    <System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Hidden)>
    Public Property AppWindowView As ViewModel.AppWindowView

    ''' <summary>
    ''' InitializeComponent runs first so every control exists before it is bound. If a step in the
    ''' Try throws, the steps after it are skipped and the error is shown with a caption ending in
    ''' "Sub New()".
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        Dim strErrMsg As String = String.Format("{0} - Sub New()", ConstClassName)

        Try
            ' Runs before the view model, whose SettingsView the bindings below read, is created.
            UpgradeUserSettingsIfNeeded()
            ' Must come before every binding and handler below, since they all read AppWindowView.
            AppWindowView = BuildHostServices()

            AddHandler OpenLogFileMenuItem.Click, AddressOf OnOpenLogFileClick
            AddHandler OpenLogFileFolderMenuItem.Click, AddressOf OnOpenLogFileFolderClick

            ' The list is assigned before SelectedIndex is bound, so the bound index refers to
            ' entries that already exist.
            PCDVersionsCombobox.DataSource = AppWindowView.PCDVersionsObservableCollection
            ' With OnPropertyChanged, a change in the control is written back to SettingsView at
            ' once. The Enabled bindings below use Never, so for them the values flow only from
            ' the view model to the controls.
            PCDVersionsCombobox.DataBindings.Add("SelectedIndex", AppWindowView.SettingsView, "SelectedPCDVersionIndex", False, DataSourceUpdateMode.OnPropertyChanged)
            CheckBox5.DataBindings.Add("Checked", AppWindowView.SettingsView, "CanEditComment", False, DataSourceUpdateMode.OnPropertyChanged)
            Command1.DataBindings.Add("Enabled", AppWindowView, "IsOpenPCDMISEnabled", False, DataSourceUpdateMode.Never)
            OpenPPTactileCommand.DataBindings.Add("Enabled", AppWindowView, "IsOpenTactileEnabled", False, DataSourceUpdateMode.Never)
            OpenPPLaserCommand.DataBindings.Add("Enabled", AppWindowView, "IsOpenLaserEnabled", False, DataSourceUpdateMode.Never)
            StartConversionCommand.DataBindings.Add("Enabled", AppWindowView, "IsStartConversionEnabled", False, DataSourceUpdateMode.Never)
            Check1.DataBindings.Add("Enabled", AppWindowView, "IsPCDMISVisibleCheckEnabled", False, DataSourceUpdateMode.Never)
            CheckBox3.DataBindings.Add("Enabled", AppWindowView, "IsPartialConversionEnabled", False, DataSourceUpdateMode.Never)
            CheckBox4.DataBindings.Add("Enabled", AppWindowView, "IsCylAdaptEnabled", False, DataSourceUpdateMode.Never)
            ComboBox1.DataBindings.Add("Enabled", AppWindowView, "IsProbeArm1Enabled", False, DataSourceUpdateMode.Never)
            ComboBox2.DataBindings.Add("Enabled", AppWindowView, "IsProbeArm2Enabled", False, DataSourceUpdateMode.Never)
            ' Both radio buttons share one enable flag.
            RadioButton1.DataBindings.Add("Enabled", AppWindowView, "IsConversionTypeEnabled", False, DataSourceUpdateMode.Never)
            RadioButton2.DataBindings.Add("Enabled", AppWindowView, "IsConversionTypeEnabled", False, DataSourceUpdateMode.Never)

            ' This menu item is created at run time, not by the designer.
            Dim wpfItem = New ToolStripMenuItem("WPF View (Phase 3)")
            AddHandler wpfItem.Click, AddressOf OnOpenWpfSmokeTestWindowClick
            MenuStrip.Items.Add(wpfItem)

            AddHandler AppWindowView.PropertyChanged, AddressOf OnAppWindowViewPropertyChanged

            AddHandler ComboBox2.SelectedIndexChanged, AddressOf OnComboBox2SelectionMirrorToVm
            AddHandler ComboBox3.SelectedIndexChanged, AddressOf OnComboBox3SelectionMirrorToVm

            ' Arm 1's probe list feeds ComboBox1 and Arm 2's list feeds ComboBox2.
            AttachProbeListMirror(AppWindowView.ProbeFilesArm1, ComboBox1)
            AttachProbeListMirror(AppWindowView.ProbeFilesArm2, ComboBox2)

            ' Created after BuildHostServices, whose lambdas use _probeStatusBlinker only when
            ' they run later. A source load during construction would therefore find it unset.
            _probeStatusBlinker = New Services.WinFormsProbeStatusBlinker(AppWindowView, Timer2, Timer3, Timer4)

        Catch ex As Exception
            MessageBox.Show(ex.Message, strErrMsg, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Builds services in dependency order: the finalizer before the conversion service, the
    ''' creation service before the open service that calls it, and both loaders before the part
    ''' program open service. The lambdas capture the form, so they read control and field values
    ''' when called, not when built.
    ''' </summary>
    Private Function BuildHostServices() As ViewModel.AppWindowView
        Dim dialogService As Services.IDialogService = New Services.WinFormsDialogService()
        Dim uiDispatcher As Services.IUiDispatcher = New Services.WinFormsUiDispatcher(Me)

        _conversionFinalizer = New Services.ConversionFinalizer(_pcdmisLifecycleService)
        _conversionService =
            New Services.ConversionService(
                 Nothing,
                 _conversionDiagnostics,
                 Nothing,
                 Nothing,
                 _conversionClock,
                 _conversionPreflight,
                 _conversionLogWriter,
                 _conversionFinalizer,
                 _pcdmisLifecycleService,
                 _conversionUiBridge)

        ' The static context and the conversion service log through the same diagnostics instance.
        Services.ConversionContext.Initialize(_conversionDiagnostics)

        ' The two getters read the combobox each time they are called. The two subs hide and
        ' disable, or show and enable, the version selector together. The minimum-version message
        ' ignores the button pressed. The close-program prompt returns True for Retry and False
        ' for Cancel.
        Dim pcdmisCreationUiBridge As Services.IPcdmisCreationUiBridge = New Services.WinFormsPcdmisCreationUiBridge(
             Function() PCDVersionsCombobox.Text,
             Function() PCDVersionsCombobox.Visible,
             Sub()
                 AppWindowView.IsPCDVersionSelectorVisible = False
                 PCDVersionsCombobox.Enabled = False
             End Sub,
             Sub()
                 AppWindowView.IsPCDVersionSelectorVisible = True
                 PCDVersionsCombobox.Enabled = True
             End Sub,
             Sub() MsgBox(Models.Localization.LocalizedResource.Lookup("MsgBox_PcdmisMinVersion"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel),
             Function() MsgBox(Models.Localization.LocalizedResource.Lookup("MsgBox_PcdmisCloseOpenProgram"), MsgBoxStyle.Exclamation + MsgBoxStyle.RetryCancel) <> MsgBoxResult.Cancel)

        ' The last argument stores the resolved version number in element 0 of PCDMIS_Version.
        _pcdmisCreationService = New Services.PcdmisCreationService(
             _pcdmisVersionResolver,
             _pcdmisLifecycleService,
             _partProgramAlreadyOpenGuard,
             pcdmisCreationUiBridge,
             Sub(value) PCDMIS_Version(0).dblVersionNumber = value)

        ' The first callback returns True unless Cancel is pressed. The second prepares probe
        ' selection. Arm 1 is always enabled, marked pending and blinked. Arm 2 is pending and
        ' blinked only for dual arm; for a single arm it is disabled and marked Selected without
        ' blinking.
        _partProgramSourceLoader = New Services.PartProgramSourceLoader(
            _partProgramAlreadyOpenGuard,
            _probeFileDetector,
            New Services.WinFormsPartProgramSourceLoaderUiBridge(
                Function()
                    Return MsgBox(Models.Localization.LocalizedResource.Lookup("MsgBox_PcdmisCloseOpenProgramBeforeSource"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel) <> MsgBoxResult.Cancel
                End Function,
                Sub(dualArm)
                    AppWindowView.IsProbeArm1Enabled = True
                    AppWindowView.IsProbeArm2Enabled = dualArm
                    AppWindowView.ProbeArm1Status = ViewModel.ProbeSelectionStatus.PendingSelection
                    AppWindowView.ProbeArm2Status = If(dualArm, ViewModel.ProbeSelectionStatus.PendingSelection, ViewModel.ProbeSelectionStatus.Selected)

                    _probeStatusBlinker.Start(Services.ProbeBlinkTarget.Arm1)
                    If dualArm Then _probeStatusBlinker.Start(Services.ProbeBlinkTarget.Arm2)

                    ' A ScanConversionType of -1 is treated as no scan type chosen yet, so that
                    ' status is marked pending and blinks. Any other value marks it selected and
                    ' stops its blinking.
                    If ScanConversionType = -1 Then
                        AppWindowView.ScanConversionTypeStatus = ViewModel.ProbeSelectionStatus.PendingSelection
                        _probeStatusBlinker.Start(Services.ProbeBlinkTarget.ScanConversionType)
                    Else
                        AppWindowView.ScanConversionTypeStatus = ViewModel.ProbeSelectionStatus.Selected
                        _probeStatusBlinker.Stop(Services.ProbeBlinkTarget.ScanConversionType)
                    End If
                End Sub,
                Sub(checked)
                    ' Sets both CheckState and Checked to the same state.
                    Check1.CheckState = If(checked, CheckState.Checked, CheckState.Unchecked)
                    Check1.Checked = checked
                End Sub,
                Sub()
                    ' Probe names load only while ComboBox1 is empty, so opening another source
                    ' does not reload them. Each step has its own Try, so a failed version or
                    ' language lookup still lets the next step run. Probe names are read only when
                    ' the probe files path is not empty.
                    If ComboBox1.Items.Count = 0 Then
                        Try : DeterminePCDMISVersion() : Catch : End Try
                        Try : DeterminePCDMISLanguage() : Catch : End Try
                        Try
                            If Not String.IsNullOrEmpty(GetPCDMISProbefilesPath()) Then
                                GetPCDMISProbeFilesNames()
                            End If
                        Catch : End Try
                    End If
                End Sub,
                AddressOf RefreshOpenLaserEnabledState))

        _partProgramDestinationLoader =
            New Services.PartProgramDestinationLoader(
                New Services.WinFormsPartProgramDestinationLoaderUiBridge(
                    Sub() AppWindowView.IsPartialConversionEnabled = False,
                    Sub(fileName) MsgBox(Models.Localization.LocalizedResource.LookupFormat("MsgBox_PartProgramExists_Format", " The partprogram {0} exists. Please DELETE it before continue.  ", fileName), MsgBoxStyle.Exclamation),
                    Sub(checked)
                        Check1.CheckState = If(checked, CheckState.Checked, CheckState.Unchecked)
                        Check1.Checked = checked
                    End Sub,
                    AddressOf GlobalConversionType1_Comments,
                    AddressOf GlobalConversionType2_Comments,
                    Sub() _probeStatusBlinker.Start(Services.ProbeBlinkTarget.ScanConversionType),
                    Sub(header, message) MessageBox.Show(message, header, MessageBoxButtons.OK, MessageBoxIcon.Exclamation),
                    Sub()
                        CheckBox3.Checked = False
                        MsgBox(Models.Localization.LocalizedResource.Lookup("MsgBox_PartialConversion_NoLabel"), MsgBoxStyle.Critical)
                        AppWindowView.IsOpenLaserEnabled = True
                    End Sub),
                _tipDetector)
        ' Set after construction, so destination loading reports through the same chain as the
        ' conversion itself.
        _partProgramDestinationLoader.Progress = _conversionProgress

        Dim pcdmisOpenUiBridge As Services.IPcdmisOpenUiBridge = New Services.WinFormsPcdmisOpenUiBridge(
             Sub(busy) Cursor = If(busy, Cursors.AppStarting, Cursors.Arrow),
             Sub()
                 CheckBox3.Checked = False
                 AppWindowView.IsOpenTactileEnabled = True
                 AppWindowView.IsOpenPCDMISEnabled = False
                 AppWindowView.IsPCDMISVisibleCheckEnabled = True
                 Check1.CheckState = CheckState.Checked
             End Sub,
             AddressOf PersistAndExit)

        ' Passed as lambdas, so Create, the probe path and strPCDMISLanguage are evaluated when
        ' the open service calls them. _pcdmisCreationService is assigned above and so is never
        ' Nothing here.
        _pcdmisOpenService = New Services.PcdmisOpenService(
             _pcdmisProcessGuard,
             _pcdmisLifecycleService,
             pcdmisOpenUiBridge,
             Function() _pcdmisCreationService.Create(),
             Function() GetPCDMISProbefilesPath(),
             Sub() GetPCDMISProbeFilesNames(),
             AddressOf PersistAndExit,
             Function() strPCDMISLanguage)

        Dim partProgramOpenUiBridge As Services.IPartProgramOpenUiBridge = New Services.WinFormsPartProgramOpenUiBridge(
             Function()
                 ' Returns an empty string, never Nothing, when the dialog is cancelled or gives
                 ' no file name.
                 CommonDialog1Open.Filter = "PC?DMIS Partprograms | *.prg"
                 If CommonDialog1Open.ShowDialog() <> DialogResult.OK Then Return String.Empty
                 Return If(CommonDialog1Open.FileName, String.Empty)
             End Function,
             Sub() AppWindowView.IsOpenTactileEnabled = False,
             Sub(path)
                 Text1.Text = path
                 AppWindowView.SourcePartprogramPath = path
             End Sub,
             Sub(path)
                 Text2.Text = path
                 AppWindowView.DestinationPartprogramPath = path
             End Sub,
             Sub()
                 AppWindowView.IsOpenLaserEnabled = False
                 AppWindowView.IsOpenTactileEnabled = True
                 Text1.Text = "Origin Tactile partprogram"
                 Text2.Text = "Destination laser partprogram"
                 AppWindowView.SourcePartprogramPath = "Origin Tactile partprogram"
                 AppWindowView.DestinationPartprogramPath = "Destination laser partprogram"
             End Sub,
             Sub() AppWindowView.IsPartialConversionEnabled = True,
             Sub() AppWindowView.IsOpenLaserEnabled = False,
             Sub(canStart)
                 AppWindowView.IsConversionTypeEnabled = False
                 If canStart Then AppWindowView.IsStartConversionEnabled = True
             End Sub,
             Sub()
                 AppWindowView.IsOpenLaserEnabled = True
                 AppWindowView.IsConversionTypeEnabled = True
             End Sub,
             Sub()
                 MsgBox(Models.Localization.LocalizedResource.Lookup("MsgBox_MissingCloudLabel"), MsgBoxStyle.Exclamation)
                 Check1.CheckState = CheckState.Checked
             End Sub,
             Sub(header, message) MessageBox.Show(message, header, MessageBoxButtons.OK, MessageBoxIcon.Exclamation))

        _partProgramOpenService = New Services.PartProgramOpenService(
             partProgramOpenUiBridge,
             _partProgramPathService,
             _pcdmisLifecycleService,
             Function(path)
                 ' SourcePPName is recorded before the source is opened offline.
                 SourcePPName = path
                 Return _partProgramSourceLoader.OpenSource(path, "OFFLINE")
             End Function,
             Function()
                 ' True for exactly 9.1 or any major version above 9, and False when PCDApp is
                 ' Nothing. For example, 9.0 and 9.2 give False, while 10.0 gives True.
                 Return (PCDApp IsNot Nothing AndAlso PCDApp.MajorVersion = 9 AndAlso PCDApp.MinorVersion = 1) OrElse (PCDApp IsNot Nothing AndAlso PCDApp.MajorVersion > 9)
             End Function,
             Function(path) _partProgramDestinationLoader.OpenFull(path, "OFFLINE"),
             Function(path) _partProgramDestinationLoader.OpenPartial(path, "OFFLINE"),
             Function()
                 ' Starts as True and returns isValid as it stands after VerifyCloudLabel has
                 ' received it.
                 Dim isValid As Boolean = True
                 VerifyCloudLabel(isValid)
                 Return isValid
             End Function,
             Sub()
                 ' Makes PCDPP1 the active part program, but only when a PC-DMIS application
                 ' object exists.
                 If PCDApp IsNot Nothing Then
                     PCDApp.ActivePartProgram = PCDPP1
                 End If
             End Sub)

        ' These services reach the view model only through this adapter.
        Dim commands As Services.IAppCommands = New Services.AppCommandsAdapter(
             _exitService,
             _conversionService,
             _conversionProgress,
             _pcdmisOpenService,
             _partProgramOpenService)

        Return New ViewModel.AppWindowView(dialogService, uiDispatcher, commands)
    End Function

    ' Held as Object: where WPF is missing, a form with a field of a WPF type cannot load.
    Private _wpfSmokeTestApp As Object
    ''' <summary>
    ''' Cleared when the window closes, so the next click creates a new window instead of reusing a
    ''' closed one.
    ''' </summary>
    Private _wpfSmokeTestWindow As Object


    ''' <summary>
    ''' Calls on the Object fields are late-bound. An existing window is shown if hidden, restored
    ''' if minimized and activated. Otherwise the window is created from the App instance and made
    ''' the application's main window.
    ''' </summary>
    Private Sub OpenWpfSmokeTestWindow()
        Try
            If _wpfSmokeTestWindow IsNot Nothing Then
                If Not _wpfSmokeTestWindow.IsVisible Then
                    _wpfSmokeTestWindow.Show()
                End If
                If _wpfSmokeTestWindow.WindowState = System.Windows.WindowState.Minimized Then
                    _wpfSmokeTestWindow.WindowState = System.Windows.WindowState.Normal
                End If
                _wpfSmokeTestWindow.Activate()
                Return
            End If

            If _wpfSmokeTestApp Is Nothing Then
                ' WPF allows one Application per AppDomain, so a running App is reused. A new one
                ' is created only when Application.Current is not an App.
                _wpfSmokeTestApp = TryCast(System.Windows.Application.Current, App)
                If _wpfSmokeTestApp Is Nothing Then
                    _wpfSmokeTestApp = New App()
                End If
            End If
            _wpfSmokeTestWindow = _wpfSmokeTestApp.CreateSmokeTestWindow(Me.AppWindowView)
            _wpfSmokeTestApp.MainWindow = _wpfSmokeTestWindow

            ' The window that CreateSmokeTestWindow returns must be a View.MainWindow for this
            ' cast to succeed.
            AddHandler DirectCast(_wpfSmokeTestWindow, View.MainWindow).Closed, Sub()
                                                       _wpfSmokeTestWindow = Nothing
                                                   End Sub

            _wpfSmokeTestWindow.Show()
        Catch ex As Exception
            ' Resetting the field lets the next click start over from the beginning. The full
            ' exception text, stack included, is shown.
            _wpfSmokeTestWindow = Nothing
            MessageBox.Show(ex.ToString(), "WPF View (Phase 3) — Smoke Test", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Where WPF is missing, OpenWpfSmokeTestWindow fails as a whole before its own Try runs, so
    ''' the call has a Try here as well.
    ''' </summary>
    Private Sub OnOpenWpfSmokeTestWindowClick(sender As Object, e As EventArgs)
        Try
            OpenWpfSmokeTestWindow()
        Catch ex As Exception
            MessageBox.Show(ex.ToString(), "WPF View (Phase 3) — Smoke Test", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub OnOpenLogFileClick(sender As Object, e As EventArgs)
        ' CurrentLogFile is read from the AppWindowView type, not from this form's instance. An
        ' empty value opens nothing.
        OpenInShell(ViewModel.AppWindowView.CurrentLogFile, NameOf(OnOpenLogFileClick))
    End Sub

    Private Sub OnOpenLogFileFolderClick(sender As Object, e As EventArgs)
        Dim logFile = ViewModel.AppWindowView.CurrentLogFile
        ' An empty log path becomes Nothing, which OpenInShell ignores. Otherwise the log file's
        ' directory is opened; for example, logs\run.log opens logs.
        OpenInShell(If(String.IsNullOrEmpty(logFile), Nothing, System.IO.Path.GetDirectoryName(logFile)), NameOf(OnOpenLogFileFolderClick))
    End Sub

    ''' <summary>
    ''' Opens a file or folder with the same shell call ConversionFinalizer uses for the conversion
    ''' log. With no path, nothing is opened.
    ''' </summary>
    Private Sub OpenInShell(path As String, caller As String)
        If String.IsNullOrEmpty(path) Then Return
        Try
            ' Uses the Shell.Application COM object with the "open" verb, and 1 as the show
            ' command for a normal window.
            CreateObject("shell.application").ShellExecute(path, "", "", "open", 1)
        Catch ex As Exception
            MessageBox.Show(ex.Message, $"{ConstClassName} - {caller}", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub


End Class
