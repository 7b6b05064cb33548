' Event handlers for the main form that turn control input into the shared conversion settings and
' push those settings to AppWindowView. Clipping text boxes are parsed on Leave, written to the
' clipping fields, checked so each external clip plane stays above its internal one, written back
' to the boxes, and then copied into AppWindowView.ClippingValues. The probe and conversion-type
' combos stop or start _probeStatusBlinker and enable the next step only once the earlier steps
' are done. Radio buttons and check boxes set conversion flags that the rest of the form reads.
' The timer reports elapsed and estimated remaining time, and PC-DMIS version preselection hands
' UI callbacks to the adoption service.
Imports System.IO
Imports LaserConverter.Models.Localization
Imports LaserConverter.Services

Partial Friend Class Form1
    Inherits System.Windows.Forms.Form

    ' --- Clipping helpers ---
    Private Sub DefineManualClippingValues()
        ' Each box's text is assigned straight to its field, so the field type converts the
        ' string. The boxes do not follow the field order: HCEdgePoints comes from TextBox4 and
        ' VCEdgePoints from TextBox3, the same pairing LoadDefaultClippingValues uses.
        HCSurfacePoints = TextBox1.Text
        VCSurfacePoints = TextBox2.Text
        HCEdgePoints = TextBox4.Text
        VCEdgePoints = TextBox3.Text
        IndentEdgePoints = TextBox10.Text
        SpacerEdgePoints = TextBox9.Text
        HC2DFeatures = TextBox6.Text
        VC2DFeatures = TextBox5.Text
        CPInternal2DFeatures = TextBox12.Text
        CPExternal2DFeatures = TextBox11.Text
        HCCylinder = TextBox8.Text
        VCCylinder = TextBox7.Text
        CPInternalCylinder = TextBox14.Text
        CPExternalCylinder = TextBox13.Text
        ' Equal values also count as invalid. For example, internal 8 and external 8 gives
        ' external 8.5, and internal 8 with external 7 also gives 8.5. The message shows the new
        ' value.
        If CPInternalCylinder >= CPExternalCylinder Then
            CPExternalCylinder = CPInternalCylinder + 0.5
            MsgBox(LocalizedResource.LookupFormat("Clip_3D_External_TooSmall_Format",
                "External 3D features clip plane value should be greater than internal value. Changed to {0}.", CStr(CPExternalCylinder)),
                MsgBoxStyle.Information)
        End If
        ' Same rule for the 2D clip planes. Internal 1.8 with external 1.5 moves the external
        ' value to 2.3.
        If CPInternal2DFeatures >= CPExternal2DFeatures Then
            CPExternal2DFeatures = CPInternal2DFeatures + 0.5
            MsgBox(LocalizedResource.LookupFormat("Clip_2D_External_TooSmall_Format",
                "External 2D features clip plane value should be greater than internal value. Changed to {0}.", CStr(CPExternal2DFeatures)),
                MsgBoxStyle.Information)
        End If
        ' Each field is written back to its own box, so the boxes show the parsed value and any
        ' raised external value, and the next Leave reads the normalized text.
        TextBox1.Text = HCSurfacePoints
        TextBox2.Text = VCSurfacePoints
        TextBox4.Text = HCEdgePoints
        TextBox3.Text = VCEdgePoints
        TextBox10.Text = IndentEdgePoints
        TextBox9.Text = SpacerEdgePoints
        TextBox6.Text = HC2DFeatures
        TextBox5.Text = VC2DFeatures
        TextBox12.Text = CPInternal2DFeatures
        TextBox11.Text = CPExternal2DFeatures
        TextBox8.Text = HCCylinder
        TextBox7.Text = VCCylinder
        TextBox14.Text = CPInternalCylinder
        TextBox13.Text = CPExternalCylinder
        ' Runs last so the view model gets the values after the external-plane adjustment.
        SyncManualClippingToViewModel()

    End Sub

    'Timer1
    'Timer---------------------------------------------------------------------------------------------------------------------------
    'calculate estimated remaining time and display current time left

    Public Sub Timer1_Tick(eventSender As System.Object, eventArgs As System.EventArgs) Handles Timer1.Tick
        ' Elapsed time comes from the conversion service's run context when a run is active.
        ' Otherwise it is the OADate difference from StartTime, which is a fraction of a day
        ' formatted as a time of day, so it only displays correctly below 24 hours.
        LastEstimatedTime = EstimatedTime
        LastEstimatedTime.ToOADate()
        CurrentTime = Now()
        Dim elapsedText As String
        Dim ctx = _conversionService?.CurrentRunContext
        If ctx IsNot Nothing Then
            elapsedText = _conversionClock.FormatElapsed(ctx, CurrentTime, False)
        Else
            elapsedText = Format(Date.FromOADate(CurrentTime.ToOADate - StartTime.ToOADate), "HH:mm:ss")
        End If
        AppWindowView.ConversionElapsedTimeText = LocalizedResource.LookupFormat(
            "Status_Elapsed_Format", "Elapsed time: {0}", elapsedText)
        ' Refresh repaints the label at once instead of waiting for the next paint message.
        Label4.Text = AppWindowView.ConversionElapsedTimeText
        Label4.Refresh()
        LastEstimatedTime = DateAdd(DateInterval.Second, 1, LastEstimatedTime)
        ' Remaining time is average time per command multiplied by the commands left. For example,
        ' 60 s elapsed with Counter = 20 and TotalCommands = 100 gives 60 / 20 * 80 = 240 s, which
        ' displays as 0:04:00.
        EstimatedTime = Date.FromOADate((CurrentTime.ToOADate - StartTime.ToOADate) / Counter * (TotalCommands - Counter))

        AppWindowView.ConversionEstimatedTimeText = LocalizedResource.LookupFormat(
            "Status_Estimated_Format", "Estimated remaining time: {0}", Format(EstimatedTime, "H:mm:ss"))
        Label5.Text = AppWindowView.ConversionEstimatedTimeText
        Label5.Refresh()

    End Sub

    'EXIT BUTTON
    'EXIT BUTTON---------------------------------------------------------------------------------------------------------------------
    'stop conversion, restore PC-DMIS environment and close application 
    Private Sub Command5_Click(eventSender As System.Object, eventArgs As System.EventArgs) Handles ExitCommand.Click
        ' The null check lets the form close even when no PC-DMIS application object was attached.
        If PCDApp IsNot Nothing Then
            PCDApp.Visible = True
            PCDApp.VerboseDialogs = -1
        End If
        Me.Close()

    End Sub

    ''' <summary>
    ''' Sets the boxes and the fields to the same defaults. Both are needed because the conversion
    ''' reads the fields, while the next Leave handler rebuilds the fields from the box text. The
    ''' defaults already keep internal below external (1.8 &lt; 2.3 and 8 &lt; 9), so no adjustment
    ''' message appears.
    ''' </summary>
    Private Sub LoadDefaultClippingValues()

        TextBox1.Text = "2"
        TextBox2.Text = "3"
        TextBox3.Text = "2.5"
        TextBox4.Text = "1.5"
        TextBox10.Text = "3.5"
        TextBox9.Text = "2"
        TextBox6.Text = "2.5"
        TextBox5.Text = "3"
        ' Unchecking raises CheckBox1_CheckedChanged when the state actually changes, which clears
        ' CP2DFeatures. The same happens for CheckBox2 below, which also clears StudsPP and
        ' CheckBox4.
        CheckBox1.CheckState = CheckState.Unchecked
        TextBox12.Text = "1.8"
        TextBox11.Text = "2.3"
        TextBox8.Text = "10"
        TextBox7.Text = "10"
        CheckBox2.CheckState = CheckState.Unchecked
        TextBox14.Text = "8"
        TextBox13.Text = "9"

        HCSurfacePoints = 2
        VCSurfacePoints = 3
        HCEdgePoints = 1.5
        VCEdgePoints = 2.5
        IndentEdgePoints = 3.5
        SpacerEdgePoints = 2
        HC2DFeatures = 2.5
        VC2DFeatures = 3
        CPInternal2DFeatures = 1.8
        CPExternal2DFeatures = 2.3
        HCCylinder = 10
        VCCylinder = 10
        CPInternalCylinder = 8
        CPExternalCylinder = 9

        SyncManualClippingToViewModel()
    End Sub

    ''' <summary>
    ''' Copies the form-level clipping fields into the view model's clipping object, so that object
    ''' reflects the text boxes only after this runs.
    ''' </summary>
    Private Sub SyncManualClippingToViewModel()
        ' The view model may not exist yet during form setup. In that case the fields are kept and
        ' only the sync is skipped.
        If AppWindowView Is Nothing Then
            Return
        End If
        ' Any exception from the view-model setters is swallowed so that a Leave handler or
        ' default load still finishes.
        Try
            With AppWindowView.ClippingValues
                .ClipSP_H = HCSurfacePoints
                .ClipSP_V = VCSurfacePoints
                .ClipEP_Indent = IndentEdgePoints
                .ClipEP_Spacer = SpacerEdgePoints
                .ClipEP_H = HCEdgePoints
                .ClipEP_V = VCEdgePoints
                .Clip2D_H = HC2DFeatures
                .Clip2D_V = VC2DFeatures
                .Clip3D_H = HCCylinder
                .Clip3D_V = VCCylinder
                .CylInternal = CPInternalCylinder
                .CylExternal = CPExternalCylinder
                .Clip2DInternal = CPInternal2DFeatures
                .Clip2DExternal = CPExternal2DFeatures
            End With
        Catch
        End Try
    End Sub

    ' TextBox validation

    Private Sub TextBox1_Leave(sender As Object, e As System.EventArgs) Handles TextBox1.Leave
        ' Val reads only the leading numeric part, using a period as the decimal point. "2.5mm"
        ' becomes 2.5, and "abc" or an empty box becomes 0. The value is rounded to Single and
        ' written back as text.
        Dim HCSurfacePointsLeave As Single = CType(Val(TextBox1.Text), Single)
        TextBox1.Text = CStr(HCSurfacePointsLeave)
        ' Only an exact zero is replaced by this box's fallback. Negative values such as -1 pass
        ' through unchanged.
        If Val(TextBox1.Text) = 0 Then
            TextBox1.Text = "2"
        End If
        ' Every Leave handler ends by re-reading all fourteen boxes, so a change in one box can
        ' also change another, such as an external clip plane.
        DefineManualClippingValues()
    End Sub
    Private Sub TextBox2_Leave(sender As Object, e As System.EventArgs) Handles TextBox2.Leave

        Dim VCSurfacePointsLeave As Single = CType(Val(TextBox2.Text), Single)
        TextBox2.Text = CStr(VCSurfacePointsLeave)
        If Val(TextBox2.Text) = 0 Then
            TextBox2.Text = "3"
        End If
        DefineManualClippingValues()
    End Sub

    Private Sub Textbox3_Leave(sender As Object, e As System.EventArgs) Handles TextBox3.Leave

        Dim VCEdgePointsLeave As Single = CType(Val(TextBox3.Text), Single)
        TextBox3.Text = CStr(VCEdgePointsLeave)
        If Val(TextBox3.Text) = 0 Then
            TextBox3.Text = "2.5"
        End If
        DefineManualClippingValues()
    End Sub

    Private Sub Textbox4_Leave(sender As Object, e As System.EventArgs) Handles TextBox4.Leave

        Dim HCEdgePointsLeave As Single = CType(Val(TextBox4.Text), Single)
        TextBox4.Text = CStr(HCEdgePointsLeave)
        If Val(TextBox4.Text) = 0 Then
            TextBox4.Text = "1.5"
        End If
        DefineManualClippingValues()
    End Sub

    Private Sub Textbox10_Leave(sender As Object, e As System.EventArgs) Handles TextBox10.Leave

        ' The fallback written here for a zero entry is 1.5, which is not the 3.5 set by
        ' LoadDefaultClippingValues.
        Dim IEdgePointsLeave As Single = CType(Val(TextBox10.Text), Single)
        TextBox10.Text = CStr(IEdgePointsLeave)
        If Val(TextBox10.Text) = 0 Then
            TextBox10.Text = "1.5"
        End If
        DefineManualClippingValues()
    End Sub

    Private Sub Textbox9_Leave(sender As Object, e As System.EventArgs) Handles TextBox9.Leave

        ' The fallback here is 3, while LoadDefaultClippingValues sets this box to 2.
        Dim SPEDGEPLeave As Single = CType(Val(TextBox9.Text), Single)
        TextBox9.Text = CStr(SPEDGEPLeave)
        If Val(TextBox9.Text) = 0 Then
            TextBox9.Text = "3"
        End If
        DefineManualClippingValues()
    End Sub

    Private Sub Textbox6_Leave(sender As Object, e As System.EventArgs) Handles TextBox6.Leave

        Dim HC2DFeaturesLeave As Single = CType(Val(TextBox6.Text), Single)
        TextBox6.Text = CStr(HC2DFeaturesLeave)
        If Val(TextBox6.Text) = 0 Then
            TextBox6.Text = "2.5"
        End If
        DefineManualClippingValues()
    End Sub

    Private Sub Textbox5_Leave(sender As Object, e As System.EventArgs) Handles TextBox5.Leave

        Dim VC2DFeaturesLeave As Single = CType(Val(TextBox5.Text), Single)
        TextBox5.Text = CStr(VC2DFeaturesLeave)
        If Val(TextBox5.Text) = 0 Then
            TextBox5.Text = "3"
        End If
        DefineManualClippingValues()
    End Sub

    Private Sub Textbox12_Leave(sender As Object, e As System.EventArgs) Handles TextBox12.Leave

        Dim CPIntern2DFeaturesLeave As Single = CType(Val(TextBox12.Text), Single)
        TextBox12.Text = CStr(CPIntern2DFeaturesLeave)
        If Val(TextBox12.Text) = 0 Then
            TextBox12.Text = "1.8"
        End If
        DefineManualClippingValues()
    End Sub

    Private Sub Textbox11_Leave(sender As Object, e As System.EventArgs) Handles TextBox11.Leave

        Dim CPExtern2DFeaturesLeave As Single = CType(Val(TextBox11.Text), Single)
        TextBox11.Text = CStr(CPExtern2DFeaturesLeave)
        If Val(TextBox11.Text) = 0 Then
            TextBox11.Text = "2.3"
        End If
        DefineManualClippingValues()
    End Sub

    Private Sub Textbox8_Leave(sender As Object, e As System.EventArgs) Handles TextBox8.Leave

        Dim HCCylinderLeave As Single = CType(Val(TextBox8.Text), Single)
        TextBox8.Text = CStr(HCCylinderLeave)
        If Val(TextBox8.Text) = 0 Then
            TextBox8.Text = "10"
        End If
        DefineManualClippingValues()
    End Sub

    Private Sub Textbox7_Leave(sender As Object, e As System.EventArgs) Handles TextBox7.Leave

        ' The fallback here is 3, while LoadDefaultClippingValues sets this box to 10.
        Dim VCCylinderLeave As Single = CType(Val(TextBox7.Text), Single)
        TextBox7.Text = CStr(VCCylinderLeave)
        If Val(TextBox7.Text) = 0 Then
            TextBox7.Text = "3"
        End If
        DefineManualClippingValues()
    End Sub

    Private Sub Textbox14_Leave(sender As Object, e As System.EventArgs) Handles TextBox14.Leave

        ' Only the text is replaced here. The rule that the external cylinder plane must exceed
        ' the internal one is applied afterwards in DefineManualClippingValues.
        Dim CPInternCylinderLeave As Single = CType(Val(TextBox14.Text), Single)
        TextBox14.Text = CStr(CPInternCylinderLeave)
        If Val(TextBox14.Text) = 0 Then
            TextBox14.Text = "8"
        End If
        DefineManualClippingValues()
    End Sub

    Private Sub Textbox13_Leave(sender As Object, e As System.EventArgs) Handles TextBox13.Leave

        Dim CPExternCylinderLeave As Single = CType(Val(TextBox13.Text), Single)
        TextBox13.Text = CStr(CPExternCylinderLeave)
        If Val(TextBox13.Text) = 0 Then
            TextBox13.Text = "9"
        End If
        DefineManualClippingValues()
    End Sub

    ' Probe combo drop-downs
    'ComboBox1---------------------------------------------------------------------------------------------------------------------

    Private Sub ComboBox1_DropDown(sender As Object, e As System.EventArgs) Handles ComboBox1.DropDown

        ' While the list is open, the arm 1 indicator shows the open state and stops blinking.
        AppWindowView.ProbeArm1Status = LaserConverter.ViewModel.ProbeSelectionStatus.DropDownOpen
        _probeStatusBlinker.Stop(ProbeBlinkTarget.Arm1)

    End Sub
    Private Sub ComboBox1_DropDownClosed(sender As Object, e As System.EventArgs) Handles ComboBox1.DropDownClosed

        ' When the list closes, ProbeFileArm1_OK (set by ComboBox1_SelectedIndexChanged) decides
        ' the state. Without a valid file the indicator returns to pending and blinks again.
        If ProbeFileArm1_OK = True Then
            _probeStatusBlinker.Stop(ProbeBlinkTarget.Arm1)
            AppWindowView.ProbeArm1Status = LaserConverter.ViewModel.ProbeSelectionStatus.Selected
        Else
            AppWindowView.ProbeArm1Status = LaserConverter.ViewModel.ProbeSelectionStatus.PendingSelection
            _probeStatusBlinker.Start(ProbeBlinkTarget.Arm1)
        End If

    End Sub
    'ComboBox2---------------------------------------------------------------------------------------------------------------------

    Private Sub ComboBox2_DropDown(sender As Object, e As System.EventArgs) Handles ComboBox2.DropDown
        ' Same handling as arm 1, but for the arm 2 indicator.
        AppWindowView.ProbeArm2Status = LaserConverter.ViewModel.ProbeSelectionStatus.DropDownOpen
        _probeStatusBlinker.Stop(ProbeBlinkTarget.Arm2)

    End Sub
    Private Sub ComboBox2_DropDownClosed(sender As Object, e As System.EventArgs) Handles ComboBox2.DropDownClosed

        ' Uses ProbeFileArm2_OK, which is set in ComboBox2_SelectedIndexChanged.
        If ProbeFileArm2_OK = True Then
            _probeStatusBlinker.Stop(ProbeBlinkTarget.Arm2)
            AppWindowView.ProbeArm2Status = LaserConverter.ViewModel.ProbeSelectionStatus.Selected
        Else
            AppWindowView.ProbeArm2Status = LaserConverter.ViewModel.ProbeSelectionStatus.PendingSelection
            _probeStatusBlinker.Start(ProbeBlinkTarget.Arm2)
        End If

    End Sub
    'ComboBox1 & 2 SelectedIndexChanged

    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles ComboBox1.SelectedIndexChanged
        ' The view model is written only when its value differs, so a binding that pushes the
        ' value back does not set it again.
        If AppWindowView IsNot Nothing AndAlso AppWindowView.SelectedProbeArm1 <> ComboBox1.Text Then
            AppWindowView.SelectedProbeArm1 = ComboBox1.Text
        End If

        ' Both names are read back from the view model, with an empty string when it or the
        ' selection is missing. Arm 2's name therefore comes from the view model rather than from
        ' ComboBox2.
        Dim ProbeFileName1 = If(AppWindowView?.SelectedProbeArm1, String.Empty), ProbeFileName2 = If(AppWindowView?.SelectedProbeArm2, String.Empty)
        ' If DualArmMode Is Off set ProbeFilesOK to True (Arm2 not available)
        If DualArmMode = False Then
            ' In single-arm mode only arm 1 needs a file. In dual-arm mode both names must be
            ' non-empty.
            If ProbeFileName1 <> "" Then ProbeFilesOK = True Else ProbeFilesOK = False
        Else
            'If DualArmMode Is On set ProbeFilesOK to True when ProbeFileName1 And ProbeFileName2 have valid files
            If ProbeFileName1 <> "" And ProbeFileName2 <> "" Then ProbeFilesOK = True Else ProbeFilesOK = False
        End If
        'This block checks if ProbeFileName1 has a valid file, if not it is set to False
        If ProbeFileName1 <> "" Then
            ' Arm 1's own flag and blinking depend only on arm 1's name, whatever the mode.
            ProbeFileArm1_OK = True
            _probeStatusBlinker.Stop(ProbeBlinkTarget.Arm1)
        Else
            ProbeFileArm1_OK = False
            _probeStatusBlinker.Start(ProbeBlinkTarget.Arm1)
        End If
        'If files are OK (True) and os set any selected workpart as PP1
        If ProbeFilesOK = True Then
            ' The laser program can be opened only after PCDPP1 is loaded. ProbeFileNameArm1 and
            ' ProbeFileNameArm2 are updated only on this path, so they keep their earlier values
            ' otherwise.
            If PCDPP1 IsNot Nothing Then
                AppWindowView.IsOpenLaserEnabled = True
                AppWindowView.IsOpenTactileEnabled = False
                AppWindowView.ProbeArm1Status = LaserConverter.ViewModel.ProbeSelectionStatus.Selected
                ProbeFileNameArm1 = ProbeFileName1
                ProbeFileNameArm2 = ProbeFileName2
            End If
        End If

    End Sub

    ''' <summary>
    ''' Has no Handles clause and no parameters. It reads both names from the view model and
    ''' requires both to be set, without checking DualArmMode.
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged() 'This code doesn't belong to a form representantion, keep here

        Dim ProbeFileName1 = If(AppWindowView?.SelectedProbeArm1, String.Empty), ProbeFileName2 = If(AppWindowView?.SelectedProbeArm2, String.Empty)

        ' Unlike the arm 1 handler, this always requires both names. An empty arm 1 name keeps
        ' ProbeFilesOK False even when arm 2 is set.
        If ProbeFileName1 <> "" And ProbeFileName2 <> "" Then ProbeFilesOK = True Else ProbeFilesOK = False
        If ProbeFileName2 <> "" Then
            ProbeFileArm2_OK = True
            _probeStatusBlinker.Stop(ProbeBlinkTarget.Arm2)
        Else
            ProbeFileArm2_OK = False
            _probeStatusBlinker.Start(ProbeBlinkTarget.Arm2)
        End If

        ' When both files are set and PCDPP1 is loaded, it makes the same changes as the arm 1
        ' handler, but marks arm 2's status as Selected.
        If ProbeFilesOK = True Then
            If PCDPP1 IsNot Nothing Then
                AppWindowView.IsOpenLaserEnabled = True
                AppWindowView.IsOpenTactileEnabled = False
                AppWindowView.ProbeArm2Status = LaserConverter.ViewModel.ProbeSelectionStatus.Selected
                ProbeFileNameArm1 = ProbeFileName1
                ProbeFileNameArm2 = ProbeFileName2

            End If
        End If


    End Sub

    'ComboBox3-------------------------------------------------------------------------------------------------------
    'select the type of conversion - shown at the bottom of the window - select probe contact points circle centres or surface points by probe vector
    Private Sub ComboBox3_DropDown(sender As Object, e As System.EventArgs) Handles ComboBox3.DropDown

        ' Opening the conversion-type list stops its blinking, as with the probe combos.
        AppWindowView.ScanConversionTypeStatus = LaserConverter.ViewModel.ProbeSelectionStatus.DropDownOpen
        _probeStatusBlinker.Stop(ProbeBlinkTarget.ScanConversionType)

    End Sub

    Private Sub ComboBox3_DropDownClosed(sender As Object, e As System.EventArgs) Handles ComboBox3.DropDownClosed

        ' SelectedIndex is -1 when nothing is chosen. Otherwise the index becomes
        ' ScanConversionType directly.
        ScanConversionType = ComboBox3.SelectedIndex
        If ScanConversionType <> -1 Then
            _probeStatusBlinker.Stop(ProbeBlinkTarget.ScanConversionType)
        Else
            ' Blinking restarts only when PCDPP2 is loaded, which is when choosing a type matters.
            If PCDPP2 IsNot Nothing Then
                _probeStatusBlinker.Start(ProbeBlinkTarget.ScanConversionType)
            End If
        End If
        ' Starting the conversion needs both PCDPP2 and a chosen type. This handler enables the
        ' command but never disables it again.
        If PCDPP2 IsNot Nothing And ScanConversionType <> -1 Then
            AppWindowView.IsStartConversionEnabled = True
            AppWindowView.ScanConversionTypeStatus = LaserConverter.ViewModel.ProbeSelectionStatus.Selected
        End If
    End Sub
    '
    'RadioButton1 ---------------------------------------------------------------------------------------------------------------------
    'RadioButton1 Cloud points - copies the Laser PP to a new PP
    'RadioButton2 Update measurement routines and attached tools or dress up tools and add to the end of th main PP - selecting "Update all MMs for Toolpath and Dress Up Tools" updates Machine Motion as well

    Private Sub RadioButton1_CheckedChanged(sender As Object, e As System.EventArgs) Handles RadioButton1.CheckedChanged
        ' CheckedChanged fires for both unchecking and checking. Only the checked case sets the
        ' mode, so the radio button being cleared leaves the globals to its partner.
        If RadioButton1.Checked = True Then
            ConvertMachineMotion = False
            ConvertTools = False
            ' Mode 1 only builds a new point cloud named POINTCLOUD_1, with no machine-motion or
            ' tool conversion. The destination shown in Text2 and in the view model is
            ' LaserPPNameMode1.
            CreateNewPointCloud = True
            NewPointCloudName = "POINTCLOUD_1"
            GlobalConversionType = 1
            Text2.Text = LaserPPNameMode1
            AppWindowView.DestinationPartprogramPath = LaserPPNameMode1
        End If
        ' This sync runs in both cases, so the view model's mode flag also becomes False when this
        ' button is cleared.
        If AppWindowView IsNot Nothing AndAlso AppWindowView.IsConversionMode1 <> RadioButton1.Checked Then
            AppWindowView.IsConversionMode1 = RadioButton1.Checked
        End If
    End Sub


    Private Sub RadioButton2_CheckedChanged(sender As Object, e As System.EventArgs) Handles RadioButton2.CheckedChanged
        If RadioButton2.Checked = True Then
            ' Mode 2 is the opposite of mode 1: it converts machine motion and tools and creates
            ' no point cloud. The destination is LaserPPNameMode2.
            ConvertMachineMotion = True
            ConvertTools = True
            CreateNewPointCloud = False
            NewPointCloudName = "POINTCLOUD_1"
            GlobalConversionType = 2
            Text2.Text = LaserPPNameMode2
            AppWindowView.DestinationPartprogramPath = LaserPPNameMode2
        End If
        ' The flag is mirrored only when it differs from the button, as in the mode 1 handler.
        If AppWindowView IsNot Nothing AndAlso AppWindowView.IsConversionMode2 <> RadioButton2.Checked Then
            AppWindowView.IsConversionMode2 = RadioButton2.Checked
        End If

    End Sub

    'CheckBox3 ------------------------------------------------------------------------------------------------------------------
    'partial conversion means conversion from a point in the PP
    'converts check the command "CONV_START", this will be the start of the partial conversion
    Private Sub CheckBox3_CheckedChanged(sender As Object, e As System.EventArgs) Handles CheckBox3.CheckedChanged
        If CheckBox3.Checked = True Then
            ' Partial conversion needs a CONV_START label in CMDs1. When the lookup returns
            ' Nothing, the box is unchecked again.
            LabelPartialCmd = CMDs1.Item("CONV_START")
            If LabelPartialCmd IsNot Nothing Then
                PartialConversion = True
            Else
                MsgBox(LocalizedResource.Lookup("MsgBox_PartialConversion_NoLabel"), MsgBoxStyle.Critical)
                PartialConversion = False
                ' Setting Checked here runs this handler again through the Else branch, which sets
                ' PartialConversion to False and syncs the view model. The outer call then reaches
                ' the sync with no difference left.
                CheckBox3.Checked = False
            End If
        Else
            PartialConversion = False
        End If
        ' Sync checkbox 3 (partial conversion) to view model
        Try
            If AppWindowView IsNot Nothing AndAlso AppWindowView.IsPartialConversion <> CheckBox3.Checked Then
                AppWindowView.IsPartialConversion = CheckBox3.Checked
            End If
        Catch
        End Try
    End Sub

    'CheckBox4 - create adaptive spheres and cylinders using HC values while measuring
    Private Sub CheckBox4_CheckedChanged(sender As Object, e As System.EventArgs) Handles CheckBox4.CheckedChanged

        ' MeasCylAdapt mirrors the box. The view model's IsCylAdapt is updated only when it
        ' differs.
        If CheckBox4.Checked = True Then
            MeasCylAdapt = True
        Else
            MeasCylAdapt = False
        End If

        If AppWindowView IsNot Nothing AndAlso AppWindowView.ClippingValues.IsCylAdapt <> CheckBox4.Checked Then
            AppWindowView.ClippingValues.IsCylAdapt = CheckBox4.Checked
        End If
    End Sub
    Private Sub CheckBox1_CheckedChanged(sender As Object, e As System.EventArgs) Handles CheckBox1.CheckedChanged
        Dim cbState As CheckState = CheckBox1.CheckState
        ' Only the Checked state turns on CP2DFeatures. Unchecked or Indeterminate turns it off.
        If cbState = CheckState.Checked Then
            CP2DFeatures = True
        Else
            CP2DFeatures = False
        End If
        If AppWindowView IsNot Nothing AndAlso AppWindowView.ClippingValues.IsClipPlane <> CheckBox1.Checked Then
            AppWindowView.ClippingValues.IsClipPlane = CheckBox1.Checked
        End If
    End Sub

    ' CheckBox2 - studs partprogram - includes spheres and cylinders
    Private Sub CheckBox2_CheckedChanged(sender As Object, e As System.EventArgs) Handles CheckBox2.CheckedChanged
        Dim cbState As CheckState = CheckBox2.CheckState
        ' The adaptive option is enabled only for a studs part program.
        If cbState = CheckState.Checked Then
            StudsPP = True
            AppWindowView.IsCylAdaptEnabled = True
        Else
            StudsPP = False
            ' Clearing CheckBox4 runs its handler, so MeasCylAdapt and the view model's IsCylAdapt
            ' are switched off together with StudsPP.
            CheckBox4.Checked = False
            AppWindowView.IsCylAdaptEnabled = False
        End If
        If AppWindowView IsNot Nothing AndAlso AppWindowView.ClippingValues.IsCylinderStud <> CheckBox2.Checked Then
            AppWindowView.ClippingValues.IsCylinderStud = CheckBox2.Checked
        End If
    End Sub
    ''' <summary>
    ''' Has no Handles clause. When start is enabled, it disables every top-level control except
    ''' menus, the start command and the exit command, and child controls are disabled through their
    ''' containers. When start is disabled it does nothing, so it never re-enables controls.
    ''' </summary>
    Private Sub StartConversionCommand_EnabledChanged()
        ' The caption combines the class name and this method's name, so an error box shows where
        ' the failure happened.
        Dim errorCaption As String = $"{ConstClassName} - {NameOf(StartConversionCommand_EnabledChanged)}"

        Try
            If AppWindowView Is Nothing Then Exit Sub
            If AppWindowView.IsStartConversionEnabled = True Then
                For Each ctrl As Control In Me.Controls
                    If TypeOf ctrl Is MenuStrip Then Continue For
                    If ctrl Is StartConversionCommand Then Continue For
                    If ctrl Is ExitCommand Then Continue For

                    ctrl.Enabled = False
                Next
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, errorCaption, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub
    Private Sub SelectedPCDMISVersionValueChanged(sender As Object, e As EventArgs) Handles PCDVersionsCombobox.SelectedValueChanged
        Try
            ' Retrieve the combo and the desired value
            Dim combo = TryCast(sender, ComboBox)
            If combo IsNot Nothing Then
                AppWindowView.SettingsView.SelectedPCDVersion = combo.Text
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, $"Form1 - {NameOf(SelectedPCDMISVersionValueChanged)}")
        End Try
    End Sub

    'MAIN CODE ---------------------------------------------------------------------------------------------------------------------

    Private Sub PreselectRunningPcdmisVersion()
        Try
            If AppWindowView Is Nothing Then Exit Sub
            ' Stops when the adoption service does not preselect a version for the view model.
            ' Otherwise the version combo is locked and the service attaches to the running
            ' instance.
            If Not _core.PcdmisAdoption.PreselectRunningVersion(AppWindowView) Then Exit Sub
            PCDVersionsCombobox.Enabled = False
            _core.PcdmisAdoption.AttachAndAdoptIfRunning(AppWindowView, _probeStatusBlinker, BuildAdoptionUiBridge())
        Catch ex As Exception
            MessageBox.Show(ex.Message, $"{ConstClassName} - {NameOf(PreselectRunningPcdmisVersion)}", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps form actions as delegates so the adoption service can update the form without
    ''' referencing it. The delegates fill Text1 and Text2 with supplied paths, check Check1, reload
    ''' probe file names (ignoring the path argument), and handle several open programs.
    ''' </summary>
    Private Function BuildAdoptionUiBridge() As Services.IPcdmisAdoptionUiBridge
        Return New Services.DelegatingPcdmisAdoptionUiBridge(
            Sub(p) Text1.Text = p,
            Sub(p) Text2.Text = p,
            Sub() Check1.CheckState = CheckState.Checked,
            Sub(probesPath) GetPCDMISProbeFilesNames(),
            Sub()
                ' The settings are saved before Application.Exit, so the user's choices are kept
                ' even though the application quits at this point.
                MsgBox(LocalizedResource.Lookup("MsgBox_MultipleProgramsOpen"), MsgBoxStyle.Critical, ConstClassName)
                PersistUserSettings()
                Application.Exit()
            End Sub)
    End Function

End Class
