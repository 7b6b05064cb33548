Namespace Services
''' <summary>
''' Opens a single existing PC-DMIS part program into the <c>PCDPP1</c>
''' slot and performs the post-load widget bring-up:
''' <list type="number">
'''   <item>Ensure no other part program is open (the close prompt is
'''   delegated to the bridge).</item>
'''   <item>Open the part program via <c>Procedures.PCDApp</c>.</item>
'''   <item>On <c>PCDPP1 is Nothing</c> report the failure back to the
'''   caller.</item>
'''   <item>Otherwise copy units / edit window / CAD window / report
'''   window into the module-level globals and set their visibility.</item>
'''   <item>Discover the masterarm and slavearm probe files in
'''   <c>CMDs1</c>.</item>
'''   <item>Pick command 3 and the <c>CONV_START</c> partial marker label.</item>
'''   <item>Apply the requested PCDMIS visibility.</item>
''' </list>
''' All widget mutation is performed by
''' <see cref="IPartProgramSourceLoaderUiBridge"/>.
''' </summary>
Public NotInheritable Class PartProgramSourceLoader
    Implements IPartProgramSourceLoader

    Private ReadOnly _alreadyOpenGuard As IPartProgramAlreadyOpenGuard
    Private ReadOnly _probeFileDetector As IProbeFileDetector
    Private ReadOnly _ui As IPartProgramSourceLoaderUiBridge

    ''' <summary>
    ''' Initializes a new <see cref="PartProgramSourceLoader"/> with its
    ''' service collaborators and widget bridge.
    ''' </summary>
    Public Sub New(alreadyOpenGuard As IPartProgramAlreadyOpenGuard,
                   probeFileDetector As IProbeFileDetector,
                   ui As IPartProgramSourceLoaderUiBridge)
        ArgumentNullException.ThrowIfNull(alreadyOpenGuard)
        ArgumentNullException.ThrowIfNull(probeFileDetector)
        ArgumentNullException.ThrowIfNull(ui)

        _alreadyOpenGuard = alreadyOpenGuard
        _probeFileDetector = probeFileDetector
        _ui = ui
    End Sub

    ''' <inheritdoc />
    Public Function OpenSource(ppName As String, interfac As String) As Boolean Implements IPartProgramSourceLoader.OpenSource
        Trace.WriteLine("PartProgramSourceLoader.OpenSource - Entry")

        ' The user is asked to close the open program; a cancel stops the load, which reports True.
        If _alreadyOpenGuard.EnsureNoPartProgramOpen(AddressOf _ui.PromptCloseAlreadyOpenProgram) Then Return True

        ' The loaded program is taken from ActivePartProgram afterwards, not from the result of
        ' Open.
        Procedures.PCDPPs = Procedures.PCDApp.PartPrograms
        Procedures.PCDPPs.Open(ppName, interfac)

        Procedures.PCDPP1 = Procedures.PCDApp.ActivePartProgram
        ' True tells the caller the load failed. Apart from PCDPPs and PCDPP1, the globals keep
        ' their values from any previous load.
        If Procedures.PCDPP1 Is Nothing Then
            Trace.WriteLine("PartProgramSourceLoader.OpenSource - PCDPP1 is Nothing -> ErrorOpening")
            Return True
        End If

        ' Copy active part program variables to global variables.
        Procedures.PartProgram1Units = Procedures.PCDPP1.Units
        Procedures.PCD_EW1 = Procedures.PCDApp.ActivePartProgram.EditWindow
        ' CadWindows is indexed from 1, so this is the first CAD window.
        Procedures.PCD_CW1 = Procedures.PCDPP1.CadWindows.Item(1)
        Procedures.PCD_RW1 = Procedures.PCDPP1.ReportWindow

        Procedures.PCD_EW1.Visible = True
        Procedures.PCD_CW1.Visible = True
        Procedures.PCD_RW1.Visible = False

        ' PCDMIS is marked visible while loading. The requested visibility from IWantPCDMISVisible
        ' is applied at the end.
        _ui.MarkPcdmisVisibleCheck(True)

        'Query part program if CNC is dual-arm.... if so, enable it again if it was disabled( and display second tactile shortcut )
        Procedures.DualArmMode = Procedures.PCDPP1.ConnectedToSlave
        _ui.ApplyAfterSourceLoadedUiState(Procedures.DualArmMode)

        ' Query part program commands
        Procedures.CMDs1 = Procedures.PCDPP1.Commands

        _ui.EnsureProbeFilesLoaded()
        Dim detection As ProbeFileDetectionResult = _probeFileDetector.Detect(Procedures.CMDs1, Procedures.DualArmMode)
        ' An empty detection result leaves the previous tactile probe file name in place, for each
        ' arm separately.
        If detection.MasterArmProbeFile <> "" Then
            Procedures.ProbeFileNameArm1_Tactile = detection.MasterArmProbeFile
        End If

        If detection.SlaveArmProbeFile <> "" Then
            Procedures.ProbeFileNameArm2_Tactile = detection.SlaveArmProbeFile
        End If

        Procedures.Cmd1 = Procedures.CMDs1.Item(3) ' incremento de + 1 así que se quedará en COMMAND 3 QUE SUELE SER EL PRIMERO
        Procedures.LabelPartialCmd = Procedures.CMDs1.Item("CONV_START") ' DETECTA SI HAY ALGUNA PARTIAL LABEL AL PRINCIPIO!

        Procedures.PCDApp.Visible = Procedures.IWantPCDMISVisible
        _ui.MarkPcdmisVisibleCheck(Procedures.IWantPCDMISVisible)
        _ui.RefreshOpenLaserEnabledState()

        Trace.WriteLine("PartProgramSourceLoader.OpenSource - Done")
        ' False tells the caller the load succeeded.
        Return False
    End Function
End Class
End Namespace
