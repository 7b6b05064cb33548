Imports System.IO
Imports System.Windows.Forms
Imports LaserConverter.Services
Imports Xunit

''' <summary>
''' One test a job of the WinForms form, through the services Form1 builds (FormHost), or through the
''' form itself where the job lives in its handlers.
''' </summary>
Public Class JobTests

    ''' <summary>The stand-in's class for the ProgId "PCDLRN.Application.14.1".</summary>
    Private Const VersionedStandIn As String = "VersionedApplication"

    ''' <summary>Command1: PC-DMIS of the version chosen in PCDVersionsCombobox, probe lists from its probe folder.</summary>
    <Fact>
    Public Sub OpenPcdmisOfTheChosenVersionFillsTheProbeLists()
        Using host As New FormHost()
            Dim probes = Path.Combine(host.Folder, "probes")
            Directory.CreateDirectory(probes)
            ' There are two probe files and one file of another type; the assertion on
            ' ProbeFilesArm1 expects only the two .PRB names, so the readme checks that other
            ' files are left out.
            File.WriteAllText(Path.Combine(probes, "LASER_B.PRB"), "")
            File.WriteAllText(Path.Combine(probes, "LASER_A.PRB"), "")
            File.WriteAllText(Path.Combine(probes, "readme.txt"), "")
            ' A fresh GUID name cannot match an existing key. SetPcdmisRegistryValue therefore
            ' records a DeleteSubKeyTree undo, and Dispose removes the whole version key again.
            Dim versionName = "V" & Guid.NewGuid().ToString("N")
            ' GetInstalledVersions skips any version key whose ExePath is missing or empty.
            ' Without this value, the version would not be listed at all.
            host.SetPcdmisRegistryValue(versionName, "ExePath", "C:\Programs\" & versionName & "\PCDLRN.exe")
            ' The version number "14.1" sorts the list through Val. It is also the number the
            ' later assertions expect PC-DMIS to be created with, as the VersionedStandIn class
            ' and dblVersionNumber 14.1.
            host.SetPcdmisRegistryValue(versionName, "VersionNumber", "14.1")
            ' SettingsHandler reads RootKey\<version>\<mode>\<key>, so these two values land in
            ' the Option mode of the "2019 R1" key. The GUID version key holds only ExePath and
            ' VersionNumber.
            host.SetPcdmisRegistryValue("2019 R1\Option", "LoadProbeUserSearchDirectory", probes)
            host.SetPcdmisRegistryValue("2019 R1\Option", "SearchOrder", "1")
            ' Form1_Load mirrors the installed versions; the selector shows the install folder name.
            host.Core.PcdmisVersionMirror.PopulateGlobals(host.ViewModel)
            ' The selection is the install folder name, not the version number. Everything here
            ' runs after the registry writes because host.ViewModel is built on first use, which
            ' happens on the line above.
            host.Ui.SelectedVersionName = versionName

            ' Open goes through the delegates FormHost gave PcdmisOpenService: creation.Create,
            ' GetProbefilesPath, the probe catalog's LoadInto, and the recorder standing in for
            ' PersistAndExit.
            host.PcdmisOpen.Open()

            Assert.Equal(VersionedStandIn, TypeName(Procedures.PCDApp))
            Assert.False(Procedures.PCDApp.VerboseDialogs)
            ' The creation service's callback, set up in FormHost's constructor, is what writes
            ' this value into PCDMIS_Version(0).
            Assert.Equal(14.1, Procedures.PCDMIS_Version(0).dblVersionNumber)
            ' The probe names are sorted here, so the assertion does not depend on the order in
            ' which the folder lists its files.
            Assert.Equal({"LASER_A.PRB", "LASER_B.PRB"}, host.ViewModel.ProbeFilesArm1.OrderBy(Function(n) n).ToArray())
            Assert.Equal(host.ViewModel.ProbeFilesArm1, host.ViewModel.ProbeFilesArm2)
            Assert.Contains("ApplyPostOpenUiState", host.Ui.Calls)
            Assert.DoesNotContain("PersistAndExit", host.Ui.Calls)
        End Using
    End Sub

    ''' <summary>Command1 with no probe folder set in PC-DMIS: the code's message, then the form ends.</summary>
    <Fact>
    Public Sub OpenPcdmisWithoutProbeFolderEndsWithTheMessage()
        Using host As New FormHost()
            ' The probe directory is set to empty in both the Option and USER_Option modes, so
            ' both settings read as empty.
            host.SetPcdmisRegistryValue("2019 R1\Option", "LoadProbeUserSearchDirectory", "")
            host.SetPcdmisRegistryValue("2019 R1\USER_Option", "LoadProbeUserSearchDirectory", "")

            host.PcdmisOpen.Open()

            ' The failure is reported through ShowOpenError, not through GetProbefilesPath's
            ' ShowProbefilesPathError. Only the start of the message is compared.
            Assert.Contains(host.Ui.Calls, Function(c) c.StartsWith("ShowOpenError The specific probe directory may not be empty."))
            ' Ending the form must be the last thing recorded; no other UI call may follow it.
            Assert.Equal("PersistAndExit", host.Ui.Calls.Last())
        End Using
    End Sub

    ''' <summary>At start-up, a PC-DMIS already running with a program open: that program becomes the source.</summary>
    <Fact>
    Public Sub AdoptionTakesTheProgramOpenInPcdmisAsSource()
        Using host As New FormHost()
            ' "SLAVE|1" marks the program as dual-arm; the theory below writes "SLAVE|0" for a
            ' single arm. That is why IsProbeArm2Enabled is expected to be True.
            Dim source = host.WriteProgram("Bracket.prg", "SLAVE|1", FormHost.TactileStart)
            CType(CreateObject("PCDLRN.Application"), PCDLRN.Application).PartPrograms.Open(source, "OFFLINE")

            ' The one UiRecorder is passed for both UI parameters, so every call from adoption
            ' lands in the same list.
            host.Core.PcdmisAdoption.AttachAndAdoptIfRunning(host.ViewModel, host.Ui, host.Ui)

            Assert.Equal("Bracket.prg", Procedures.PCDPP1.Name)
            Assert.Equal(source, Procedures.SourcePPName)
            Assert.Contains("ShowSourcePath " & source, host.Ui.Calls)
            ' The laser program name is derived from the source: Bracket.prg in the test folder
            ' gives Bracket_Laser_Mode_1.PRG in the same folder.
            Assert.Equal(Path.Combine(host.Folder, "Bracket_Laser_Mode_1.PRG"), Procedures.LaserPPNameMode1)
            Assert.Equal("TACT1.PRB", Procedures.ProbeFileNameArm1_Tactile)
            Assert.True(host.ViewModel.IsProbeArm2Enabled)
            Assert.False(host.ViewModel.IsOpenTactileEnabled)
            Assert.True(host.ViewModel.IsPartialConversionEnabled)
        End Using
    End Sub

    ''' <summary>OpenPPTactileCommand on a dual-arm program: paths derived, tactile probes found, arm 2 enabled.</summary>
    <Fact>
    Public Sub OpenTactileDerivesThePathsAndFindsBothArms()
        Using host As New FormHost()
            ' The second load-probe command is under SLAVE with TACT2.PRB. It becomes the arm 2
            ' tactile probe, while TactileStart supplies TACT1.PRB for arm 1.
            Dim source = host.WriteProgram("Bracket.prg", "SLAVE|1", FormHost.TactileStart,
                                           "COMMAND|PCD_LOAD_PROBE_COMMAND|SLAVE|", "PROP|FileName|TACT2.PRB")

            ' OpenTactile starts PC-DMIS 14.1 first if there is no application. It then sets the
            ' file dialog's answer and runs OpenTactile.
            host.OpenTactile(source)

            Assert.Equal("Bracket.prg", Procedures.PCDPP1.Name)
            Assert.Equal(source, Procedures.SourcePPName)
            ' For Bracket.prg, the derived names are Bracket_Laser_Mode_1.PRG and
            ' Bracket_Laser_Mode_2.PRG, plus Conversion_log.txt, all in the source's folder.
            Assert.Equal(Path.Combine(host.Folder, "Bracket_Laser_Mode_1.PRG"), Procedures.LaserPPNameMode1)
            Assert.Equal(Path.Combine(host.Folder, "Bracket_Laser_Mode_2.PRG"), Procedures.LaserPPNameMode2)
            Assert.Equal(Path.Combine(host.Folder, "Conversion_log.txt"), Procedures.ConversionLogFileName)
            Assert.Equal({"TACT1.PRB", "TACT2.PRB"}, {Procedures.ProbeFileNameArm1_Tactile, Procedures.ProbeFileNameArm2_Tactile})
            Assert.Contains("ApplyAfterSourceLoadedUiState True", host.Ui.Calls)
            Assert.Contains("ShowDestinationPartProgram " & Procedures.LaserPPNameMode1, host.Ui.Calls)
            Assert.Contains("EnablePartialConversionToggle", host.Ui.Calls)
        End Using
    End Sub

    ''' <summary>OpenPPTactileCommand with the file dialog cancelled.</summary>
    <Fact>
    Public Sub OpenTactileWithNoFileChosenResetsTheButtons()
        Using host As New FormHost()
            ' An empty path is what a cancelled file dialog gives.
            host.OpenTactile("")

            ' The whole call list is compared, so any extra UI step on the cancel path fails the
            ' test.
            Assert.Equal({"MarkTactileOpenStarting", "ResetTactileOpenAfterError"}, host.Ui.Calls)
            Assert.Null(Procedures.PCDPP1)
        End Using
    End Sub

    ''' <summary>OpenPPTactileCommand while a program is open in PC-DMIS and the prompt to close it is cancelled.</summary>
    <Fact>
    Public Sub OpenTactileWithAProgramOpenAndTheCloseCancelledLoadsNothing()
        Using host As New FormHost()
            ' The first program has to be loaded successfully so that the second open meets an
            ' open program and the close prompt.
            host.OpenTactile(host.WriteProgram("First.prg", FormHost.TactileStart))
            Dim second = host.WriteProgram("Second.prg", FormHost.TactileStart)

            ' The second open runs on a task with a ten-second limit. If the prompt is never
            ' answered with cancel, the test fails instead of hanging.
            Assert.True(Task.Run(Sub() host.OpenTactile(second)).Wait(TimeSpan.FromSeconds(10)), "The cancel was not taken")

            Assert.Equal("ResetTactileOpenAfterError", host.Ui.Calls.Last())
            ' After the cancelled close, the first program stays the active source.
            Assert.Equal("First.prg", Procedures.PCDPP1.Name)
        End Using
    End Sub

    ''' <summary>ComboBox1/2: Open Laser once every arm of the program has its laser probe.</summary>
    <Theory>
    <InlineData(False, "LASER_A.PRB", "", True)>
    <InlineData(True, "LASER_A.PRB", "", False)>
    <InlineData(True, "LASER_A.PRB", "LASER_B.PRB", True)>
    Public Sub ProbeFilePerArmEnablesOpenLaser(dualArm As Boolean, arm1 As String, arm2 As String, enabled As Boolean)
        Using host As New FormHost()
            ' The SLAVE record follows the row's dualArm flag. So row 1 is a single-arm program,
            ' and rows 2 and 3 are dual-arm.
            host.OpenTactile(host.WriteProgram("Part.prg", "SLAVE|" & If(dualArm, "1", "0"), FormHost.TactileStart))

            ' Arm 1 first, then arm 2, each selection refreshing the gate.
            host.ViewModel.SelectedProbeArm1 = arm1
            ' The gate is refreshed after each selection, as each combo box change would do. Row
            ' 2, for example: dual-arm with only LASER_A.PRB stays disabled.
            OpenLaserGate.Refresh(host.ViewModel, host.Ui)
            host.ViewModel.SelectedProbeArm2 = arm2
            OpenLaserGate.Refresh(host.ViewModel, host.Ui)

            Assert.Equal(enabled, host.ViewModel.IsOpenLaserEnabled)
            ' The arm globals are written only when the gate opens. Otherwise they keep the empty
            ' string that ResetProcess set.
            Assert.Equal(If(enabled, arm1, ""), Procedures.ProbeFileNameArm1)
            Assert.Equal(If(enabled, arm2, ""), Procedures.ProbeFileNameArm2)
        End Using
    End Sub

    ''' <summary>The form's options reach the globals the conversion reads.</summary>
    <Fact>
    Public Sub FormOptionsReachTheConversionGlobals()
        Using host As New FormHost()
            ' The source has to be open before Form1 is built, because Check1 later changes
            ' PCDApp.Visible.
            host.OpenTactile(host.WriteProgram("Part.prg", FormHost.TactileStart, "COMMAND|72|MASTER|CONV_START"))
            Using form As New Form1()
                ' Choosing RadioButton2 should do what SetConversionType(2) does: machine motion
                ' and tools converted, and no new point cloud.
                form.RadioButton2.Checked = True
                Assert.Equal(2, Procedures.GlobalConversionType)
                Assert.True(Procedures.ConvertMachineMotion AndAlso Procedures.ConvertTools)
                Assert.False(Procedures.CreateNewPointCloud)

                ' The items are added here so that index 2 exists. The selected index goes
                ' straight into ScanConversionType.
                form.ComboBox3.Items.AddRange({"Scans as Generic features", "Scans as Surface Points", "Scans as Scans + Surface Points"})
                form.ComboBox3.SelectedIndex = 2
                Assert.Equal(2, Procedures.ScanConversionType)

                form.Check7.CheckState = CheckState.Checked
                Assert.True(Procedures.ClippingParametersAuto)
                ' Turning on automatic clipping also fills TextBox3 and TextBox4 with 2.5 and 1.5.
                Assert.Equal({"2.5", "1.5"}, {form.TextBox3.Text, form.TextBox4.Text})
                form.Check7.CheckState = CheckState.Unchecked
                Assert.False(Procedures.ClippingParametersAuto)
                form.CheckBox1.Checked = True
                form.CheckBox2.Checked = True
                form.CheckBox4.Checked = True
                Assert.True(Procedures.CP2DFeatures AndAlso Procedures.StudsPP AndAlso Procedures.MeasCylAdapt)

                form.Check6.CheckState = CheckState.Checked
                Assert.True(Procedures.ConvertFeaturesToEdgePoints)

                form.CheckBox3.Checked = True
                Assert.True(Procedures.PartialConversion)

                ' The box is checked first so that unchecking is a real state change, whatever
                ' state the box started in. The unchecked state must reach both the global and the
                ' running application.
                form.Check1.CheckState = CheckState.Checked
                form.Check1.CheckState = CheckState.Unchecked
                Assert.False(Procedures.IWantPCDMISVisible)
                Assert.False(Procedures.PCDApp.Visible)
            End Using
        End Using
    End Sub

    ''' <summary>OpenPPLaserCommand, full conversion: the new program with the laser probe and its header.</summary>
    <Fact>
    Public Sub OpenLaserCreatesTheLaserProgramWithItsHeader()
        Using host As New FormHost()
            ' The program contains the CLOUD label; the preflight test further down leaves it out.
            host.OpenTactile(host.WriteProgram("Bracket.prg", FormHost.TactileStart, "COMMAND|72|MASTER|CLOUD"))
            ' These globals are set directly, in place of the probe combo box and ComboBox3.
            Procedures.ProbeFileNameArm1 = "LASER_A.PRB"
            Procedures.ScanConversionType = 0

            host.PartProgramOpen.OpenLaser()

            Dim laser = FormHost.OpenProgram(Procedures.LaserPPNameMode1)
            Assert.True(File.Exists(Procedures.LaserPPNameMode1))
            Dim commands = FormHost.CommandsOf(laser)
            ' The laser program starts with the source's alignment A0.
            Assert.Equal("A0", commands(0).ID)
            Assert.Equal("LASER_A.PRB", commands.First(Function(c) c.IsLoadProbe).LoadProbeCommand.FileName)
            Dim comments = FormHost.CommentsOf(laser)
            Assert.Contains(comments, Function(c) c.StartsWith("** LASER PARTPROGRAM CREATED BY TACTILE >>> LASER (CMS) CONVERTER,  V."))
            Assert.Contains("** Conversion mode type = 1", comments)
            ' The header contains exactly one acceleration command, with the value 150.
            Assert.Equal("150", commands.Single(Function(c) c.Type = PCDLRN.OBTYPE.PCD_DEFINE_ACCELERATION_COMMAND).GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_ACCELERATION))
            Assert.Contains("AppendGlobalConversionType1Comments", host.Ui.Calls)
            Assert.Contains("ApplyLaserOpenSuccessUiState True", host.Ui.Calls)
            ' The laser open must report no loader error and no missing CLOUD label.
            Assert.DoesNotContain(host.Ui.Calls, Function(c) c.StartsWith("ShowLoaderError") OrElse c = "ShowMissingCloudLabel")
        End Using
    End Sub

    ''' <summary>
    ''' Partial conversion (CheckBox3): the laser program holds the source up to CONV_START as it
    ''' is, and the conversion converts only what follows the label.
    ''' </summary>
    <Fact>
    Public Sub PartialConversionCopiesUpToConvStartAndConvertsTheRest()
        Using host As New FormHost()
            ' C0 lies before CONV_START and C1 after it. This lets the assertions tell the part
            ' that was copied from the part that was converted.
            host.OpenTactile(host.WriteProgram("Bracket.prg", FormHost.TactileStart,
                                               "COMMAND|72|MASTER|CLOUD",
                                               "COMMAND|170|MASTER|C0", "FIELD|iFT_COMMENT_DESC|0|before",
                                               "COMMAND|72|MASTER|CONV_START",
                                               "COMMAND|170|MASTER|C1", "FIELD|iFT_COMMENT_DESC|0|after"))
            Procedures.ProbeFileNameArm1 = "LASER_A.PRB"
            Procedures.ScanConversionType = 0
            ' PartialConversion is set as CheckBox3 would set it, before OpenLaser reads it.
            Procedures.PartialConversion = True

            host.PartProgramOpen.OpenLaser()
            host.StartConversion()

            Dim commands = FormHost.CommandsOf(FormHost.OpenProgram(Procedures.LaserPPNameMode1))
            Dim ids = commands.Select(Function(c) c.ID).ToList()
            Assert.Equal("150", commands.Single(Function(c) c.Type = PCDLRN.OBTYPE.PCD_DEFINE_ACCELERATION_COMMAND).GetText(PCDLRN.ENUM_FIELD_TYPES.PCD_FIELD_ACCELERATION))
            ' Each comment appears exactly once: the copied part before CONV_START must not be
            ' converted a second time.
            Assert.Equal(1, ids.Where(Function(id) id = "C0").Count())
            Assert.Equal(1, ids.Where(Function(id) id = "C1").Count())
            Assert.True(ids.IndexOf("CONV_START") < ids.IndexOf("C1"))
            Assert.Contains(host.Ui.Calls, Function(c) c.StartsWith("ShowCompletion") AndAlso c.Contains("Information End partprogram"))
        End Using
    End Sub

    ''' <summary>Partial conversion of a source without the CONV_START label: the code's message, no laser program.</summary>
    <Fact>
    Public Sub PartialConversionWithoutConvStartIsRefused()
        Using host As New FormHost()
            host.OpenTactile(host.WriteProgram("Bracket.prg", FormHost.TactileStart, "COMMAND|72|MASTER|CLOUD"))
            Procedures.ProbeFileNameArm1 = "LASER_A.PRB"
            ' PartialConversion is on, but the source has no CONV_START label.
            Procedures.PartialConversion = True

            host.PartProgramOpen.OpenLaser()

            Assert.Contains("ShowPartialConversionLabelMissing", host.Ui.Calls)
            Assert.Contains("ResetLaserOpenAfterError", host.Ui.Calls)
            ' OpenLaser turns partial conversion back off when the label is missing.
            Assert.False(Procedures.PartialConversion)
            ' OpenProgram returns Nothing when no open program has that file name, so no laser
            ' program was created.
            Assert.Null(FormHost.OpenProgram(Procedures.LaserPPNameMode1))
        End Using
    End Sub

    ''' <summary>StartConversionCommand: converted commands, the conversion log, the completion, the log in the shell.</summary>
    <Fact>
    Public Sub StartConversionConvertsAndWritesTheLog()
        Using host As New FormHost()
            ' The source holds six commands: the three COMMAND records of TactileStart, then
            ' CLOUD, C1 and PNT1. That count appears twice in the log assertions.
            Dim source = host.WriteProgram("Bracket.prg", FormHost.TactileStart,
                                           "COMMAND|72|MASTER|CLOUD",
                                           "COMMAND|170|MASTER|C1", "FIELD|iFT_COMMENT_DESC|0|Check the part",
                                           "COMMAND|602|MASTER|PNT1", "POINT|0|2|1|2|3")
            host.OpenTactile(source)
            Procedures.ProbeFileNameArm1 = "LASER_A.PRB"
            Procedures.ScanConversionType = 0
            host.PartProgramOpen.OpenLaser()
            Dim laserPath = Procedures.LaserPPNameMode1
            Dim logPath = Path.Combine(host.Folder, "Conversion_log.txt")

            host.StartConversion()

            Dim laser = FormHost.CommandsOf(FormHost.OpenProgram(laserPath))
            ' POINTCLOUD_1 is the NewPointCloudName that ResetProcess sets through
            ' SetConversionType(1), which also turns on CreateNewPointCloud.
            Assert.Equal(PCDLRN.OBTYPE.PCD_OB_AUTOPOINTCLOUD, laser.Single(Function(c) c.ID = "POINTCLOUD_1").Type)
            Assert.Equal("Check the part", laser.Single(Function(c) c.ID = "C1").CommentCommand.Comment)
            Dim point = laser.Single(Function(c) c.ID = "PNT1")
            Assert.Equal(271, CInt(point.Type))
            ' The converted point names POINTCLOUD_1 in field 3.
            Assert.Equal("POINTCLOUD_1", point.GetText(CType(3, PCDLRN.ENUM_FIELD_TYPES)))

            Dim log = File.ReadAllLines(logPath)
            ' The log starts with the title line, "#", and the source and laser paths, followed by
            ' the start line.
            Assert.Equal({"LaserConverter under test", "#", "Source Partprogram: " & source, "Laser Partprogram: " & laserPath}, log.Take(4))
            Assert.StartsWith("Conversion started on ", log(4))
            Assert.Contains("Main conversion loop START - 6 source commands", log)
            Assert.Contains(log, Function(l) l.Contains("Converted command    PNT1"))
            ' A0 is copied, not converted, so the log has no "Converted command" line for it.
            Assert.DoesNotContain(log, Function(l) l.Contains("Converted command    A0"))
            Assert.Contains("CONVERSION FINISHED WITH NO ERRORS OR WARNINGS. !!!", log)
            Assert.StartsWith("Processed 6 PC-DMIS commands in ", log.Last())

            ' The last progress report that carries a percentage must be 100.
            Assert.Equal(100, host.Reports.Last(Function(r) r.Percent.HasValue).Percent)
            Assert.Contains(host.Ui.Calls, Function(c) c.StartsWith("ShowCompletion") AndAlso c.Contains("Information End partprogram"))
            Assert.Equal("shell: open " & logPath, host.ShellOutput.Trim())
            Assert.Equal("FinalizeConversionHost", host.Ui.Calls.Last())
            ' Finalizing the conversion releases the application, leaving PCDApp as Nothing.
            Assert.Null(Procedures.PCDApp)
        End Using
    End Sub

    ''' <summary>StartConversionCommand on a source without the CLOUD label: stops at the preflight.</summary>
    <Fact>
    Public Sub StartConversionWithoutCloudLabelStopsAtThePreflight()
        Using host As New FormHost()
            host.OpenTactile(host.WriteProgram("Bracket.prg", FormHost.TactileStart))
            Procedures.ProbeFileNameArm1 = "LASER_A.PRB"
            host.PartProgramOpen.OpenLaser()
            ' OpenLaser only warns about the missing CLOUD label; the laser program still opens.
            Assert.Contains("ShowMissingCloudLabel", host.Ui.Calls)

            host.StartConversion()

            ' The conversion is stopped by the preflight, before MarkConversionStarting and before
            ' finalizing.
            Assert.Contains(host.Ui.Calls, Function(c) c.StartsWith("ShowPreflightError I can't find the ""CLOUD"" label"))
            Assert.Contains("RestoreUiAfterPreflightFailure", host.Ui.Calls)
            Assert.DoesNotContain("MarkConversionStarting", host.Ui.Calls)
            Assert.DoesNotContain("FinalizeConversionHost", host.Ui.Calls)
            Assert.Equal("Bracket.prg", Procedures.PCDApp.ActivePartProgram.Name)
            ' A failed preflight leaves no conversion log file behind.
            Assert.False(File.Exists(Procedures.ConversionLogFileName))
        End Using
    End Sub

    ''' <summary>ExitCommand saves the user settings; the next start restores them.</summary>
    <Fact>
    Public Sub ExitSavesTheSettingsAndTheNextStartRestoresThem()
        Using host As New FormHost()
            Dim vm = host.ViewModel
            vm.SelectedProbeArm1 = "LASER_A.PRB"
            vm.SelectedProbeArm2 = "LASER_B.PRB"
            vm.IsConversionMode2 = True
            vm.ScanConversionTypeIndex = 2
            vm.IsClipAutoEnabled = False
            vm.IsConvertEdgePoints = True
            vm.IsPCDMISVisible = False
            vm.ClippingValues.ClipSP_H = 4.5
            vm.ClippingValues.CylExternal = 12.5
            vm.ClippingValues.IsCylinderStud = True
            ' Persist writes the settings through the view model. The settings file sits in the
            ' test folder set through XDG_CONFIG_HOME.
            host.Core.UserSettingsPersistence.Persist(vm)
        End Using
        ' Reload drops the values held in memory, so the second host has to read the persisted
        ' ones.
        Global.LaserConverter.My.MySettings.Default.Reload()

        Using host As New FormHost()
            Dim vm = host.ViewModel
            ' A new host and view model are built, like a fresh start, and the saved settings are
            ' restored into them.
            host.Core.UserSettingsPersistence.RestoreToViewModel(vm)

            Assert.Equal({"LASER_A.PRB", "LASER_B.PRB"}, {vm.SelectedProbeArm1, vm.SelectedProbeArm2})
            ' The restored selection must also appear in the arm 1 probe list.
            Assert.Contains("LASER_A.PRB", vm.ProbeFilesArm1)
            Assert.True(vm.IsConversionMode2)
            ' The two conversion modes are exclusive: restoring mode 2 clears mode 1.
            Assert.False(vm.IsConversionMode1)
            Assert.Equal(2, vm.ScanConversionTypeIndex)
            Assert.False(vm.IsClipAutoEnabled)
            Assert.True(vm.IsConvertEdgePoints)
            Assert.False(vm.IsPCDMISVisible)
            Assert.Equal(4.5, vm.ClippingValues.ClipSP_H)
            Assert.Equal(12.5, vm.ClippingValues.CylExternal)
            Assert.True(vm.ClippingValues.IsCylinderStud)
        End Using
    End Sub

    ''' <summary>The log menu items hand the application log and its folder to the shell.</summary>
    <Fact>
    Public Sub LogMenuOpensTheLogAndItsFolderInTheShell()
        Using host As New FormHost()
            Dim logFile = Path.Combine(host.Folder, "LaserConverter.log")
            File.WriteAllText(logFile, "")
            ' CurrentLogFile is shared, so its old value is kept here and put back in the Finally
            ' block.
            Dim previousLog = ViewModel.AppWindowView.CurrentLogFile
            Dim consoleOut = Console.Out
            Dim shell As New StringWriter()
            ViewModel.AppWindowView.CurrentLogFile = logFile
            Try
                Using form As New Form1()
                    ' Output is captured only after the form is built, so only the two menu clicks
                    ' reach the writer.
                    Console.SetOut(shell)
                    form.OpenLogFileMenuItem.PerformClick()
                    form.OpenLogFileFolderMenuItem.PerformClick()
                End Using
            Finally
                Console.SetOut(consoleOut)
                ViewModel.AppWindowView.CurrentLogFile = previousLog
            End Try

            ' The text is split on both line-break characters with empty entries removed, so
            ' either line ending gives the same two lines.
            Assert.Equal({"shell: open " & logFile, "shell: open " & host.Folder},
                         shell.ToString().Split({vbLf, vbCr}, StringSplitOptions.RemoveEmptyEntries))
        End Using
    End Sub

End Class
