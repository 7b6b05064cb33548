' Adopts a PC-DMIS session that is already running into the converter window.
' PreselectRunningVersion matches the running executable to an installed version and locks the
' version choice. AttachAndAdoptIfRunning gets the COM application and hands it to the lifecycle
' service. It then either prepares tactile opening when no program is active or calls
' AdoptActivePartProgram. That method fills shared globals such as PCDApp, PCDPP1 and CMDs1,
' starts the probe blinkers, detects probe files and derives the laser output paths. Most COM
' steps sit in their own Try, so a failure skips only that step.
Imports System.Runtime.InteropServices

Namespace Services

    ''' <summary> Implementation of <see cref="IPcdmisAdoptionService"/>. </summary>
    Public NotInheritable Class PcdmisAdoptionService
        Implements IPcdmisAdoptionService

        Private ReadOnly _pcdmisService As PCDMISService
        Private ReadOnly _lifecycle As IPcdmisLifecycleService
        Private ReadOnly _pathService As IPartProgramPathService
        Private ReadOnly _probeFileDetector As IProbeFileDetector

        Public Sub New(pcdmisService As PCDMISService,
                       lifecycle As IPcdmisLifecycleService,
                       pathService As IPartProgramPathService,
                       probeFileDetector As IProbeFileDetector)
            ArgumentNullException.ThrowIfNull(pcdmisService, NameOf(pcdmisService))
            ArgumentNullException.ThrowIfNull(lifecycle, NameOf(lifecycle))
            ArgumentNullException.ThrowIfNull(pathService, NameOf(pathService))
            ArgumentNullException.ThrowIfNull(probeFileDetector, NameOf(probeFileDetector))
            _pcdmisService = pcdmisService
            _lifecycle = lifecycle
            _pathService = pathService
            _probeFileDetector = probeFileDetector
        End Sub

        ''' <summary>
        ''' Returns False and changes nothing when no versions are installed or no PC-DMIS process
        ''' is found. Otherwise it disables both open buttons, hides the version selector and
        ''' returns True, even when the running executable matches no installed entry; in that case
        ''' the selected index keeps its old value.
        ''' </summary>
        Public Function PreselectRunningVersion(vm As LaserConverter.ViewModel.AppWindowView) As Boolean Implements IPcdmisAdoptionService.PreselectRunningVersion
            ArgumentNullException.ThrowIfNull(vm, NameOf(vm))
            If vm.InstalledPCDVersionList Is Nothing OrElse vm.InstalledPCDVersionList.Count = 0 Then Return False

            Dim runningProc As System.Diagnostics.Process = Nothing
            If Not _pcdmisService.IsRunning(runningProc) OrElse runningProc Is Nothing Then Return False

            vm.IsOpenPCDMISEnabled = False
            vm.IsOpenTactileEnabled = False

            Dim runningExe As String = Nothing
            Try
                ' Reading MainModule can throw, for example when access to the process is denied,
                ' so a failure here only skips the preselection.
                runningExe = runningProc.MainModule?.FileName
            Catch
                runningExe = Nothing
            End Try
            If Not String.IsNullOrEmpty(runningExe) Then
                Dim preIdx As Integer = -1
                For i As Integer = 0 To vm.InstalledPCDVersionList.Count - 1
                    Dim fullPath As String = vm.InstalledPCDVersionList(i).VersionFullPath
                    ' Full paths are compared case-insensitively and the first match wins, so a
                    ' running C:\X\PCDLRN.exe matches an entry stored as c:\x\pcdlrn.exe.
                    If Not String.IsNullOrEmpty(fullPath) AndAlso String.Equals(fullPath, runningExe, StringComparison.OrdinalIgnoreCase) Then
                        preIdx = i
                        Exit For
                    End If
                Next
                If preIdx >= 0 Then vm.SettingsView.SelectedPCDVersionIndex = preIdx
            End If
            vm.IsPCDVersionSelectorVisible = False
            Return True
        End Function

        Public Sub AttachAndAdoptIfRunning(vm As LaserConverter.ViewModel.AppWindowView,
                                           blinker As IProbeStatusBlinker,
                                           bridge As IPcdmisAdoptionUiBridge) Implements IPcdmisAdoptionService.AttachAndAdoptIfRunning
            ArgumentNullException.ThrowIfNull(vm, NameOf(vm))
            ArgumentNullException.ThrowIfNull(blinker, NameOf(blinker))
            ArgumentNullException.ThrowIfNull(bridge, NameOf(bridge))
            Dim objApplication As Object = Nothing
            Dim appWasAttached As Boolean = False
            ' The outer Catch swallows anything thrown in the body, and every early Exit Sub below
            ' still passes through the Finally that decides whether the COM reference is released.
            Try
                ' --- Attach ---
                Try
                    ' First tries to attach to an instance already registered as running. If none
                    ' is found, it tries a version-specific ProgID built from the selected
                    ' installed version, then the generic ProgID; CreateObject can launch a server
                    ' rather than attach to one.
                    objApplication = GetObject(, "PCDLRN.Application")
                Catch
                    objApplication = Nothing
                End Try
                If objApplication Is Nothing Then
                    Dim pcdSuffix As String = TryGetRunningPcdmisVersionSuffix(vm)
                    If Not String.IsNullOrEmpty(pcdSuffix) Then
                        Try
                            objApplication = CreateObject("PCDLRN.Application." & pcdSuffix)
                        Catch
                            objApplication = Nothing
                        End Try
                    End If

                    If objApplication Is Nothing Then
                        Try
                            objApplication = CreateObject("PCDLRN.Application")
                        Catch
                            objApplication = Nothing
                        End Try
                    End If
                End If
                If objApplication Is Nothing Then Exit Sub

                Try
                    ' If the cast or the attach fails, the object stays unowned and is released in
                    ' Finally, but the steps below still run on the late-bound object.
                    _lifecycle.AttachApplication(DirectCast(objApplication, PCDLRN.Application))
                    appWasAttached = True
                Catch
                    appWasAttached = False
                End Try

                If appWasAttached Then
                    Try
                        ' Each UI update has its own Try, so a failure in showing the window does
                        ' not stop the flag updates after it.
                        If _lifecycle.Application IsNot Nothing AndAlso Not _lifecycle.Application.Visible Then _lifecycle.SetVisible(True)
                    Catch
                    End Try
                    Try
                        vm.IsPCDMISVisible = True
                    Catch
                    End Try
                    Try
                        bridge.MarkPcdmisVisibleChecked()
                    Catch
                    End Try
                End If

                ' Adoption works on a single program. With more than one open, the bridge prompts
                ' and the method stops before anything is read from the active program.
                If IsMoreThanOnePartProgramOpen(objApplication) Then
                    bridge.PromptMultipleProgramsOpenAndExit()
                    Exit Sub
                End If

                ' --- Snapshot active partprogram ---
                Dim activeObj As Object = Nothing
                Try
                    activeObj = objApplication.ActivePartProgram
                Catch
                    activeObj = Nothing
                End Try

                ' With no active program, opening a tactile program is enabled only if the attach
                ' succeeded. Version, language and probe path are then resolved in that order,
                ' because the probe path lookup takes the version found first.
                If activeObj Is Nothing Then
                    vm.IsOpenTactileEnabled = appWasAttached
                    If appWasAttached Then
                        Try
                            Procedures.DeterminePCDMISVersion()
                        Catch
                        End Try
                        Try
                            Procedures.DeterminePCDMISLanguage()
                        Catch
                        End Try
                        Try
                            Dim probePath As String = _pcdmisService.GetProbefilesPath(Procedures.PcdmisVersion)
                            Procedures.strProbefilesPath = probePath
                            If Not String.IsNullOrEmpty(probePath) Then bridge.LoadProbeFilesIntoUi(probePath)
                        Catch
                        End Try
                    End If
                    Exit Sub
                End If

                vm.IsOpenTactileEnabled = False

                Dim ppName As String = String.Empty
                Dim ppPath As String = String.Empty
                ' Name and Path are read late-bound and stay empty on failure. Path C:\Progs with
                ' Name part.prg displays C:\Progs\part.prg, and a name alone displays the name.
                ' With neither, the fixed label is displayed; it later fails the .prg test, so no
                ' laser paths are derived.
                Try : ppName = CStr(activeObj.Name) : Catch : End Try
                Try : ppPath = CStr(activeObj.Path) : Catch : End Try
                Dim displayedProgramPath As String
                If Not String.IsNullOrEmpty(ppPath) AndAlso Not String.IsNullOrEmpty(ppName) Then
                    displayedProgramPath = System.IO.Path.Combine(ppPath, ppName)
                ElseIf Not String.IsNullOrEmpty(ppName) Then
                    displayedProgramPath = ppName
                Else
                    displayedProgramPath = "Origin Tactile partprogram"
                End If
                vm.SourcePartprogramPath = displayedProgramPath
                bridge.ShowSourcePath(displayedProgramPath)

                AdoptActivePartProgram(vm, blinker, bridge, displayedProgramPath)
            Catch
                ' best-effort
            Finally
                ' Once the lifecycle service holds the application, it is not released here.
                ' Otherwise the reference obtained above is released on every exit path, including
                ' the early Exit Sub returns.
                If Not appWasAttached AndAlso objApplication IsNot Nothing AndAlso Marshal.IsComObject(objApplication) Then
                    Try : Marshal.ReleaseComObject(objApplication) : Catch : End Try
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Works on globals such as PCDApp, PCDPP1, PCD_EW1 and CMDs1 rather than on the caller's
        ''' local object, and quietly exits if PCDApp or its active program is missing. Order
        ''' matters here: commands are read before probe detection and command lookup, and the
        ''' version is detected before the probe path lookup.
        ''' </summary>
        Private Sub AdoptActivePartProgram(vm As LaserConverter.ViewModel.AppWindowView,
                                           blinker As IProbeStatusBlinker,
                                           bridge As IPcdmisAdoptionUiBridge,
                                           displayPath As String)
            If PCDApp Is Nothing Then Exit Sub
            Try : PCDPPs = PCDApp.PartPrograms : Catch : End Try
            ' Unlike its neighbours this read is not wrapped, so a failure propagates to the outer
            ' Catch of AttachAndAdoptIfRunning.
            PCDPP1 = PCDApp.ActivePartProgram
            If PCDPP1 Is Nothing Then Exit Sub

            ' SourcePPName keeps its earlier value when the display path is empty.
            If Not String.IsNullOrEmpty(displayPath) Then SourcePPName = displayPath
            Try : PartProgram1Units = PCDPP1.Units : Catch : End Try
            Try : PCD_EW1 = PCDApp.ActivePartProgram.EditWindow : Catch : End Try
            Try : PCD_CW1 = PCDPP1.CadWindows.Item(1) : Catch : End Try
            Try : PCD_RW1 = PCDPP1.ReportWindow : Catch : End Try

            Try
                If PCD_EW1 IsNot Nothing Then PCD_EW1.Visible = True
            Catch
            End Try
            Try
                If PCD_CW1 IsNot Nothing Then PCD_CW1.Visible = True
            Catch
            End Try
            Try
                ' The edit and CAD windows are shown, while the report window's Visible is set to
                ' 0.
                If PCD_RW1 IsNot Nothing Then PCD_RW1.Visible = 0
            Catch
            End Try

            bridge.MarkPcdmisVisibleChecked()

            Try
                ' ConnectedToSlave decides dual-arm mode. A failed read counts as a single arm:
                ' arm 2 is disabled, its status set to None, and only arm 1 blinks.
                DualArmMode = PCDPP1.ConnectedToSlave
            Catch
                DualArmMode = False
            End Try
            vm.IsProbeArm1Enabled = True
            vm.IsProbeArm2Enabled = DualArmMode
            vm.ProbeArm1Status = LaserConverter.ViewModel.ProbeSelectionStatus.PendingSelection
            vm.ProbeArm2Status = If(DualArmMode, LaserConverter.ViewModel.ProbeSelectionStatus.PendingSelection,
                                    LaserConverter.ViewModel.ProbeSelectionStatus.None)
            blinker.Start(ProbeBlinkTarget.Arm1)
            If DualArmMode Then blinker.Start(ProbeBlinkTarget.Arm2)

            ' -1 marks a scan conversion type not yet chosen, which then pends and blinks; any
            ' other value counts as selected and stops that blinker.
            If ScanConversionType = -1 Then
                vm.ScanConversionTypeStatus = LaserConverter.ViewModel.ProbeSelectionStatus.PendingSelection
                blinker.Start(ProbeBlinkTarget.ScanConversionType)
            Else
                vm.ScanConversionTypeStatus = LaserConverter.ViewModel.ProbeSelectionStatus.Selected
                blinker.Stop(ProbeBlinkTarget.ScanConversionType)
            End If

            Try : CMDs1 = PCDPP1.Commands : Catch : End Try
            Try
                DeterminePCDMISVersion()
            Catch
            End Try
            Try
                DeterminePCDMISLanguage()
            Catch
            End Try

            Try
                ' Uses the PcdmisVersion just set by DeterminePCDMISVersion. An empty path is
                ' still stored in strProbefilesPath but skips loading the UI list.
                Dim probePath As String = _pcdmisService.GetProbefilesPath(PcdmisVersion)
                strProbefilesPath = probePath
                If Not String.IsNullOrEmpty(probePath) Then bridge.LoadProbeFilesIntoUi(probePath)
            Catch
            End Try

            Try
                If CMDs1 IsNot Nothing Then
                    Dim detectResult As ProbeFileDetectionResult = _probeFileDetector.Detect(CMDs1, DualArmMode)
                    ' Only non-empty detections overwrite, so probe names already held are kept
                    ' when the commands name none.
                    If detectResult.MasterArmProbeFile <> "" Then ProbeFileNameArm1_Tactile = detectResult.MasterArmProbeFile
                    If detectResult.SlaveArmProbeFile <> "" Then ProbeFileNameArm2_Tactile = detectResult.SlaveArmProbeFile
                End If
            Catch
            End Try

            Try
                If CMDs1 IsNot Nothing Then
                    ' Both lookups share one Try, so if Item(3) throws, LabelPartialCmd is not
                    ' updated.
                    Cmd1 = CMDs1.Item(3)
                    LabelPartialCmd = CMDs1.Item("CONV_START")
                End If
            Catch
            End Try

            ' Paths are derived only for a source ending in .prg, case-insensitively.
            ' GlobalConversionType 1 shows the mode 1 laser path and 2 the mode 2 path; any other
            ' value stores all three paths but leaves the destination unchanged.
            If Not String.IsNullOrEmpty(SourcePPName) AndAlso SourcePPName.EndsWith(".prg", StringComparison.OrdinalIgnoreCase) Then
                Try
                    Dim derived As PartProgramPaths = _pathService.Derive(SourcePPName)
                    LaserPPNameMode1 = derived.LaserMode1Path
                    LaserPPNameMode2 = derived.LaserMode2Path
                    ConversionLogFileName = derived.ConversionLogPath
                    If GlobalConversionType = 1 Then
                        vm.DestinationPartprogramPath = LaserPPNameMode1
                        bridge.ShowDestinationPath(LaserPPNameMode1)
                    ElseIf GlobalConversionType = 2 Then
                        vm.DestinationPartprogramPath = LaserPPNameMode2
                        bridge.ShowDestinationPath(LaserPPNameMode2)
                    End If
                Catch
                End Try
            End If

            vm.IsOpenTactileEnabled = False
            vm.IsOpenPCDMISEnabled = False

            Try
                ' Partial conversion is switched on for 9.1 and for any major version above 9, so
                ' 9.0 and 9.2 leave the flag as it was; it is never switched off here.
                If PCDApp.MajorVersion = 9 And PCDApp.MinorVersion = 1 Then vm.IsPartialConversionEnabled = True
                If PCDApp.MajorVersion > 9 Then vm.IsPartialConversionEnabled = True
            Catch
            End Try
        End Sub

        ''' <summary>
        ''' Any failure reading PartPrograms or its Count yields False, so adoption goes ahead
        ''' rather than prompting.
        ''' </summary>
        Private Shared Function IsMoreThanOnePartProgramOpen(runningApp As Object) As Boolean
            If runningApp Is Nothing Then Return False
            Try
                Dim partPrograms As Object = runningApp.PartPrograms
                If partPrograms Is Nothing Then Return False
                Return CInt(partPrograms.Count) > 1
            Catch
                Return False
            End Try
        End Function

        ''' <summary>
        ''' It does not inspect the process; it returns the VersionNumber of the selected installed
        ''' version, which is the running one when PreselectRunningVersion matched it. An index
        ''' outside the list falls back to entry 0: index 5 with three versions uses the first. A
        ''' null number yields an empty string, which skips the version-specific ProgID.
        ''' </summary>
        Private Shared Function TryGetRunningPcdmisVersionSuffix(vm As LaserConverter.ViewModel.AppWindowView) As String
            Try
                If vm Is Nothing Then Return String.Empty

                Dim versions As System.Collections.Generic.List(Of clsPCDVersion) = vm.InstalledPCDVersionList
                If versions Is Nothing OrElse versions.Count = 0 Then Return String.Empty

                Dim idx As Integer = -1
                Try : idx = vm.SettingsView.SelectedPCDVersionIndex : Catch : idx = -1 : End Try
                If idx < 0 OrElse idx >= versions.Count Then
                    idx = 0
                End If

                Return If(versions(idx).VersionNumber, String.Empty)
            Catch
                Return String.Empty
            End Try
        End Function

    End Class

End Namespace
