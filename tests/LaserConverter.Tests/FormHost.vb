Imports System.IO
Imports System.Threading
Imports LaserConverter.Services
Imports LaserConverter.ViewModel
Imports Xunit

' The stand-in's programs and the Procedures globals are shared by the whole process.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The services joined as Form1.BuildHostServices joins them, over the PCDLRN stand-in, with a
''' UiRecorder where the form passes its own methods and dialogs. Each test builds one and
''' disposes it; building it resets the process state a previous test left.
''' </summary>
Friend NotInheritable Class FormHost
    Implements IDisposable

    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "lc-tests-" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly Ui As New UiRecorder()
    Friend ReadOnly Core As New AppCoreServices()
    Friend ReadOnly Reports As New List(Of ConversionProgress)
    Friend ReadOnly PcdmisOpen As PcdmisOpenService
    Friend ReadOnly PartProgramOpen As PartProgramOpenService
    Friend ReadOnly Conversion As ConversionService
    ''' <summary>What the shell stand-in was asked to open during the conversion.</summary>
    Friend ShellOutput As String = ""
    Private ReadOnly _progress As IProgress(Of ConversionProgress)
    Private ReadOnly _undo As New List(Of Action)
    Private _viewModel As AppWindowView

    ''' <summary>
    ''' The view model keeps its settings file in the user's application data; under the tests that
    ''' is a folder of their own, so the program's own file stays as it is.
    ''' </summary>
    Shared Sub New()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "LaserConverter.Tests.config"))
    End Sub

    Friend Sub New()
        ResetProcess()
        ' Form1_Load: numbers go to PC-DMIS with a decimal point.
        Procedures.ChangeRegionalSettings()
        Directory.CreateDirectory(Folder)
        _progress = New LoggingConversionProgressReporter(New SynchronousProgress(Of ConversionProgress)(
            Sub(p)
                SyncLock Reports
                    Reports.Add(p)
                End SyncLock
            End Sub))

        Dim logWriter As New ConversionLogWriter()
        Dim diagnostics As New ConversionDiagnostics(logWriter)
        Conversion = New ConversionService(Nothing, diagnostics, Nothing, Nothing, New ConversionClock(), New ConversionPreflight(),
                                           logWriter, New ConversionFinalizer(Core.PcdmisLifecycleService), Core.PcdmisLifecycleService, Ui)
        ConversionContext.Initialize(diagnostics)

        Dim creation As New PcdmisCreationService(Core.PcdmisVersionResolver, Core.PcdmisLifecycleService, Core.PartProgramAlreadyOpenGuard, Ui,
                                                  Sub(value) Procedures.PCDMIS_Version(0).dblVersionNumber = value)
        Dim sourceLoader As New PartProgramSourceLoader(Core.PartProgramAlreadyOpenGuard, Core.ProbeFileDetector, Ui)
        Dim destinationLoader As New PartProgramDestinationLoader(Ui, Core.TipDetector) With {.Progress = _progress}

        PcdmisOpen = New PcdmisOpenService(Core.PcdmisProcessGuard, Core.PcdmisLifecycleService, Ui,
                                           Function() creation.Create(),
                                           AddressOf GetProbefilesPath,
                                           Sub() Core.ProbeCatalog.LoadInto(ViewModel, Procedures.strProbefilesPath),
                                           Sub() Ui.Record("PersistAndExit"),
                                           Function() Procedures.strPCDMISLanguage)

        PartProgramOpen = New PartProgramOpenService(Ui, Core.PartProgramPathService, Core.PcdmisLifecycleService,
            Function(path)
                Procedures.SourcePPName = path
                Return sourceLoader.OpenSource(path, "OFFLINE")
            End Function,
            Function() (Procedures.PCDApp IsNot Nothing AndAlso Procedures.PCDApp.MajorVersion = 9 AndAlso Procedures.PCDApp.MinorVersion = 1) OrElse (Procedures.PCDApp IsNot Nothing AndAlso Procedures.PCDApp.MajorVersion > 9),
            Function(path) destinationLoader.OpenFull(path, "OFFLINE"),
            Function(path) destinationLoader.OpenPartial(path, "OFFLINE"),
            Function()
                Dim isValid As Boolean = True
                Procedures.VerifyCloudLabel(isValid)
                Return isValid
            End Function,
            Sub()
                If Procedures.PCDApp IsNot Nothing Then Procedures.PCDApp.ActivePartProgram = Procedures.PCDPP1
            End Sub)
    End Sub

    ''' <summary>Built on first use, so that versions registered before are listed.</summary>
    Friend ReadOnly Property ViewModel As AppWindowView
        Get
            If _viewModel Is Nothing Then
                _viewModel = New AppWindowView(Ui, Ui, New AppCommandsAdapter(New WinFormsExitService(), Conversion, _progress, PcdmisOpen, PartProgramOpen))
            End If
            Return _viewModel
        End Get
    End Property

    ''' <summary>Form1.GetPCDMISProbefilesPath: a failed lookup is reported and gives Nothing.</summary>
    Private Function GetProbefilesPath() As String
        Try
            Procedures.strProbefilesPath = Core.ProbeCatalog.GetProbefilesPath(Procedures.PcdmisVersion)
            Return Procedures.strProbefilesPath
        Catch ex As Exception
            Ui.Record("ShowProbefilesPathError", ex.Message)
            Return Nothing
        End Try
    End Function

    ''' <summary>Form1_Load's start state: conversion type 1 (RadioButton1) and no scan type chosen.</summary>
    Friend Shared Sub ResetProcess()
        CType(CreateObject("PCDLRN.Application"), PCDLRN.Application).Quit()
        Procedures.DestroyPCDMISObjects()
        For i = 0 To Procedures.PCDMIS_Version.Length - 1
            Procedures.PCDMIS_Version(i) = Nothing
        Next
        Procedures.PcdmisVersion = ""
        Procedures.strPCDMISLanguage = ""
        Procedures.strProbefilesPath = ""
        Procedures.SourcePPName = ""
        Procedures.LaserPPNameMode1 = ""
        Procedures.LaserPPNameMode2 = ""
        Procedures.ConversionLogFileName = ""
        Procedures.ProbeFileNameArm1 = ""
        Procedures.ProbeFileNameArm2 = ""
        Procedures.ProbeFileNameArm1_Tactile = ""
        Procedures.ProbeFileNameArm2_Tactile = ""
        Procedures.ProbeFilesOK = False
        Procedures.ProbeFileArm1_OK = False
        Procedures.ProbeFileArm2_OK = False
        Procedures.DualArmMode = False
        Procedures.CAxisPresent = False
        Procedures.PortableConversion = False
        Procedures.IWantPCDMISVisible = True
        Procedures.PartialConversion = False
        Procedures.ScanConversionType = -1
        Procedures.ClippingParametersAuto = False
        Procedures.ConvertFeaturesToEdgePoints = False
        Procedures.CP2DFeatures = False
        Procedures.StudsPP = False
        Procedures.MeasCylAdapt = False
        Procedures.PointCloudCreated = False
        Procedures.ThereAreScanCommands = False
        Procedures.ConvertingScan = False
        Procedures.IterativeJustCreated = False
        Procedures.LastAlignmentID = ""
        SetConversionType(1)
    End Sub

    ''' <summary>What RadioButton1/RadioButton2_CheckedChanged set.</summary>
    Friend Shared Sub SetConversionType(type As Integer)
        Procedures.ConvertMachineMotion = (type = 2)
        Procedures.ConvertTools = (type = 2)
        Procedures.CreateNewPointCloud = (type = 1)
        Procedures.NewPointCloudName = "POINTCLOUD_1"
        Procedures.GlobalConversionType = type
    End Sub

    ''' <summary>
    ''' Sets a value under HKCU\Software\Hexagon\PC-DMIS (the PcdmisSettings replacement reads it);
    ''' Dispose removes a version key this made, or puts back the value it replaced.
    ''' </summary>
    Friend Sub SetPcdmisRegistryValue(keyPath As String, name As String, value As String)
        Dim versionKey = PcdmisSettings.PC_DMIS_InstalledVersions.RootKey & "\" & keyPath.Split("\"c)(0)
        Dim fullPath = PcdmisSettings.PC_DMIS_InstalledVersions.RootKey & "\" & keyPath
        Using existing = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(versionKey)
            If existing Is Nothing Then
                _undo.Add(Sub() Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree(versionKey, False))
            Else
                Dim old = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(fullPath)?.GetValue(name)
                _undo.Add(Sub()
                              Using key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(fullPath)
                                  If old Is Nothing Then key.DeleteValue(name, False) Else key.SetValue(name, old)
                              End Using
                          End Sub)
            End If
        End Using
        Using key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(fullPath)
            key.SetValue(name, value)
        End Using
    End Sub

    ''' <summary>
    ''' Writes a part program file in the stand-in's format; records are given with "|" between
    ''' the columns. Returns its path.
    ''' </summary>
    Friend Function WriteProgram(fileName As String, ParamArray records As Object()) As String
        Dim lines = records.SelectMany(Function(r) If(TypeOf r Is String(), DirectCast(r, String()), {CStr(r)}))
        Dim path = IO.Path.Combine(Folder, fileName)
        File.WriteAllText(path, "PCDLRN-PARTPROGRAM" & vbTab & "1" & vbLf & String.Join(vbLf, lines).Replace("|", vbTab) & vbLf)
        Return path
    End Function

    ''' <summary>The start of a tactile program: alignment A0, its probe and tip.</summary>
    Friend Shared ReadOnly TactileStart As String() = {
        "COMMAND|PCD_ALIGNMENT|MASTER|A0",
        "COMMAND|PCD_LOAD_PROBE_COMMAND|MASTER|", "PROP|FileName|TACT1.PRB",
        "COMMAND|PCD_TIP_COMMAND|MASTER|", "FIELD|PCD_FIELD_ACTIVE_TIP|0|T1A0B0"}

    ''' <summary>PC-DMIS as Command1 leaves it: the application (version 14.1) and its version number.</summary>
    Friend Sub StartPcdmis()
        Core.PcdmisLifecycleService.CreateApplication("14.1")
        Procedures.DeterminePCDMISVersion()
    End Sub

    ''' <summary>OpenPPTactileCommand with <paramref name="path"/> chosen in the file dialog.</summary>
    Friend Sub OpenTactile(path As String)
        If Procedures.PCDApp Is Nothing Then StartPcdmis()
        Ui.TactileChoice = path
        PartProgramOpen.OpenTactile()
    End Sub

    ''' <summary>StartConversionCommand: the run on its own STA thread, as Form1 starts it.</summary>
    Friend Sub StartConversion()
        Dim consoleOut = Console.Out
        Dim shell As New StringWriter()
        Console.SetOut(shell)
        Try
            Dim run = StaTaskFactory.Run(Function() Conversion.RunAsync(_progress, CancellationToken.None))
            Assert.True(run.Wait(TimeSpan.FromSeconds(60)), "The conversion did not end (a message box waiting?)")
        Finally
            Console.SetOut(consoleOut)
        End Try
        ShellOutput = shell.ToString()
    End Sub

    ''' <summary>An open program of the stand-in by its file name; Nothing when it is not open.</summary>
    Friend Shared Function OpenProgram(path As String) As PCDLRN.PartProgram
        Return CType(CreateObject("PCDLRN.Application"), PCDLRN.Application).PartPrograms.Item(IO.Path.GetFileName(path))
    End Function

    Friend Shared Function CommandsOf(program As PCDLRN.PartProgram) As List(Of PCDLRN.Command)
        Return Enumerable.Range(1, program.Commands.Count).Select(Function(i) program.Commands.Item(i)).ToList()
    End Function

    Friend Shared Function CommentsOf(program As PCDLRN.PartProgram) As List(Of String)
        Return CommandsOf(program).Where(Function(c) c.Type = PCDLRN.OBTYPE.PCD_COMMENT_COMMAND).Select(Function(c) c.CommentCommand.Comment).ToList()
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        CType(CreateObject("PCDLRN.Application"), PCDLRN.Application).Quit()
        Procedures.DestroyPCDMISObjects()
        For Each action In Enumerable.Reverse(_undo)
            action()
        Next
        Try
            Directory.Delete(Folder, True)
        Catch
        End Try
    End Sub

End Class
