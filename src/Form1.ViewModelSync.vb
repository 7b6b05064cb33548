' Keeps the form's controls and its AppWindowView view model in step in both directions, and ties
' settings persistence, probe-file loading and a few command buttons to services held on the form.
' OnAppWindowViewPropertyChanged dispatches on the property name and writes to a control only when
' the shown value differs, while the control handlers push user edits back to the view model under
' the same differs-check, so a round trip settles after one pass instead of looping. Clipping
' values are copied into form fields as well as text boxes, so those fields share state with
' AppWindowView.ClippingValues. Probe names are upper-cased when they are added, and they are
' matched ignoring case wherever combo boxes and view model lists meet.
Option Strict On
Option Explicit On

Imports LaserConverter.Services
Imports LaserConverter.ViewModel

Partial Friend Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Passed with the view model to OpenLaserGate.Refresh; nothing in this file assigns it.
    ''' </summary>
    Private _probeStatusBlinker As IProbeStatusBlinker

    Public WithEvents Check7 As System.Windows.Forms.CheckBox
    Public WithEvents Check6 As System.Windows.Forms.CheckBox
    Public WithEvents Check1 As System.Windows.Forms.CheckBox
    Public WithEvents Frame1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents CheckBox2 As CheckBox
    Friend WithEvents CheckBox1 As CheckBox
    Friend WithEvents TextBox13 As TextBox
    Friend WithEvents TextBox14 As TextBox
    Friend WithEvents TextBox11 As TextBox
    Friend WithEvents TextBox12 As TextBox
    Friend WithEvents TextBox9 As TextBox
    Friend WithEvents TextBox10 As TextBox
    Friend WithEvents TextBox7 As TextBox
    Friend WithEvents TextBox8 As TextBox
    Friend WithEvents TextBox5 As TextBox
    Friend WithEvents TextBox6 As TextBox
    Friend WithEvents TextBox3 As TextBox
    Friend WithEvents TextBox4 As TextBox
    Friend WithEvents ComboBox2 As ComboBox
    Friend WithEvents ComboBox1 As ComboBox
    Friend WithEvents ComboBox3 As ComboBox
    Friend WithEvents RadioButton2 As RadioButton
    Friend WithEvents RadioButton1 As RadioButton
    Friend WithEvents CheckBox3 As CheckBox
    Friend WithEvents CheckBox4 As CheckBox
    Friend WithEvents ProgressBar1 As ProgressBar

    ' ============================================================
    ' Generic AppWindowView <-> Form synchronization helpers
    ' ============================================================

    Private Sub OnAppWindowViewPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs)
        ' Any exception thrown while updating a control ends this call here and is not passed to
        ' the caller.
        Try
            Select Case e.PropertyName

                Case "SelectedProbeArm1"
                    Dim value = AppWindowView.SelectedProbeArm1
                    ' A null or empty selection clears the combo to no selection rather than
                    ' writing empty Text. The SelectedIndex check avoids a redundant write that
                    ' would raise SelectedIndexChanged again.
                    If String.IsNullOrEmpty(value) Then
                        If ComboBox1.SelectedIndex <> -1 Then ComboBox1.SelectedIndex = -1
                    Else
                        ' The <> comparison is case-sensitive, so a combo showing "PROBE_A" is
                        ' rewritten when the view model holds "probe_a".
                        If ComboBox1.Text <> value Then ComboBox1.Text = value
                    End If

                Case "SelectedProbeArm2"
                    Dim value = AppWindowView.SelectedProbeArm2
                    If String.IsNullOrEmpty(value) Then
                        If ComboBox2.SelectedIndex <> -1 Then ComboBox2.SelectedIndex = -1
                    Else
                        If ComboBox2.Text <> value Then ComboBox2.Text = value
                    End If

                Case "ScanConversionTypeIndex"
                    Dim value = AppWindowView.ScanConversionTypeIndex
                    ' Only -1 (no selection) through Items.Count - 1 are applied. For example,
                    ' with 3 items the values -1, 0, 1 and 2 are set, while 3 or -2 are ignored
                    ' and the current selection stays.
                    If value >= -1 AndAlso value < ComboBox3.Items.Count Then
                        If ComboBox3.SelectedIndex <> value Then ComboBox3.SelectedIndex = value
                    End If

                Case "IsPartialConversion"
                    Dim value = AppWindowView.IsPartialConversion
                    If CheckBox3.Checked <> value Then CheckBox3.Checked = value

                ' Check1, Check6 and Check7 are handled on CheckStateChanged, which Mono raises
                ' only when CheckState is set, not Checked.
                Case "IsPCDMISVisible"
                    Dim value = AppWindowView.IsPCDMISVisible
                    ' Because of the guard, Check1_CheckStateChanged runs only when the box really
                    ' flips. That handler writes back to the view model only on a difference, so
                    ' the exchange stops there.
                    If Check1.Checked <> value Then Check1.CheckState = If(value, CheckState.Checked, CheckState.Unchecked)

                Case "IsConvertEdgePoints"
                    Dim value = AppWindowView.IsConvertEdgePoints
                    If Check6.Checked <> value Then Check6.CheckState = If(value, CheckState.Checked, CheckState.Unchecked)

                Case "IsClipAutoEnabled"
                    Dim value = AppWindowView.IsClipAutoEnabled
                    ' Flipping Check7 here also runs Check7_CheckStateChanged, which reloads
                    ' default clipping values and resizes the form.
                    If Check7.Checked <> value Then Check7.CheckState = If(value, CheckState.Checked, CheckState.Unchecked)

                Case "IsConversionMode1"
                    Dim value = AppWindowView.IsConversionMode1
                    ' Each radio button case is guarded on its own, so a later notification for
                    ' the other mode writes only if that button still differs.
                    If RadioButton1.Checked <> value Then RadioButton1.Checked = value

                Case "IsConversionMode2"
                    Dim value = AppWindowView.IsConversionMode2
                    If RadioButton2.Checked <> value Then RadioButton2.Checked = value

                Case "ClipSP_H"
                    ' Each clipping case first copies the value into a form field (here
                    ' HCSurfacePoints) and then updates the text box. The field is written even
                    ' when the text box already matches.
                    HCSurfacePoints = AppWindowView.ClippingValues.ClipSP_H
                    SetTextBoxIfChanged(TextBox1, AppWindowView.ClippingValues.ClipSP_H)

                Case "ClipSP_V"
                    VCSurfacePoints = AppWindowView.ClippingValues.ClipSP_V
                    SetTextBoxIfChanged(TextBox2, AppWindowView.ClippingValues.ClipSP_V)

                Case "ClipEP_Indent"
                    IndentEdgePoints = AppWindowView.ClippingValues.ClipEP_Indent
                    ' Text box numbers do not follow the order of the cases (Indent goes to
                    ' TextBox10, Spacer to TextBox9), so check this mapping before moving
                    ' controls.
                    SetTextBoxIfChanged(TextBox10, AppWindowView.ClippingValues.ClipEP_Indent)

                Case "ClipEP_Spacer"
                    SpacerEdgePoints = AppWindowView.ClippingValues.ClipEP_Spacer
                    SetTextBoxIfChanged(TextBox9, AppWindowView.ClippingValues.ClipEP_Spacer)

                Case "ClipEP_H"
                    HCEdgePoints = AppWindowView.ClippingValues.ClipEP_H
                    SetTextBoxIfChanged(TextBox4, AppWindowView.ClippingValues.ClipEP_H)

                Case "ClipEP_V"
                    VCEdgePoints = AppWindowView.ClippingValues.ClipEP_V
                    SetTextBoxIfChanged(TextBox3, AppWindowView.ClippingValues.ClipEP_V)

                Case "Clip2D_H"
                    HC2DFeatures = AppWindowView.ClippingValues.Clip2D_H
                    SetTextBoxIfChanged(TextBox6, AppWindowView.ClippingValues.Clip2D_H)

                Case "Clip2D_V"
                    VC2DFeatures = AppWindowView.ClippingValues.Clip2D_V
                    SetTextBoxIfChanged(TextBox5, AppWindowView.ClippingValues.Clip2D_V)

                Case "Clip3D_H"
                    HCCylinder = AppWindowView.ClippingValues.Clip3D_H
                    SetTextBoxIfChanged(TextBox8, AppWindowView.ClippingValues.Clip3D_H)

                Case "Clip3D_V"
                    VCCylinder = AppWindowView.ClippingValues.Clip3D_V
                    SetTextBoxIfChanged(TextBox7, AppWindowView.ClippingValues.Clip3D_V)

                Case "CylInternal"
                    CPInternalCylinder = AppWindowView.ClippingValues.CylInternal
                    SetTextBoxIfChanged(TextBox14, AppWindowView.ClippingValues.CylInternal)

                Case "CylExternal"
                    CPExternalCylinder = AppWindowView.ClippingValues.CylExternal
                    SetTextBoxIfChanged(TextBox13, AppWindowView.ClippingValues.CylExternal)

                Case "Clip2DInternal"
                    CPInternal2DFeatures = AppWindowView.ClippingValues.Clip2DInternal
                    SetTextBoxIfChanged(TextBox12, AppWindowView.ClippingValues.Clip2DInternal)

                Case "Clip2DExternal"
                    CPExternal2DFeatures = AppWindowView.ClippingValues.Clip2DExternal
                    SetTextBoxIfChanged(TextBox11, AppWindowView.ClippingValues.Clip2DExternal)

                Case "IsClipPlane"
                    Dim value = AppWindowView.ClippingValues.IsClipPlane
                    ' Boolean clipping flags also go to a form field first, then to the check box
                    ' under a differs-check.
                    CP2DFeatures = value
                    If CheckBox1.Checked <> value Then CheckBox1.Checked = value

                Case "IsCylinderStud"
                    Dim value = AppWindowView.ClippingValues.IsCylinderStud
                    StudsPP = value
                    If CheckBox2.Checked <> value Then CheckBox2.Checked = value

                Case "IsCylAdapt"
                    Dim value = AppWindowView.ClippingValues.IsCylAdapt
                    MeasCylAdapt = value
                    If CheckBox4.Checked <> value Then CheckBox4.Checked = value

                Case "ProbeArm1Status"
                    ' Each combo has its own pending color (Red, GreenYellow, Blue). It is used
                    ' only when the status is Missing; ApplyProbeStatusBackColor shows DarkGray
                    ' for every other status.
                    ApplyProbeStatusBackColor(ComboBox1, AppWindowView.ProbeArm1Status, System.Drawing.Color.Red)

                Case "ProbeArm2Status"
                    ApplyProbeStatusBackColor(ComboBox2, AppWindowView.ProbeArm2Status, System.Drawing.Color.GreenYellow)

                Case "ScanConversionTypeStatus"
                    ApplyProbeStatusBackColor(ComboBox3, AppWindowView.ScanConversionTypeStatus, System.Drawing.Color.Blue)

            End Select
        Catch ex As System.Exception
        End Try
    End Sub

    ' ============================================================
    ' Non-ViewModel controls <-> VM sync helpers
    ' ============================================================

    ' Updates a TextBox only when parsed double value differs (avoids unnecessary paint).
    Private Shared Sub SetTextBoxIfChanged(tb As TextBox, value As Double)
        ' A missing text box is ignored.
        If tb Is Nothing Then Return
        Dim current As Double
        ' Text that does not parse, such as empty text or letters, counts as NaN and is always
        ' overwritten. Text "2.50" with value 2.5 parses as equal, so it is left as typed. Both
        ' TryParse and CStr use the current culture, so the decimal format round-trips.
        If Not Double.TryParse(tb.Text, current) Then current = Double.NaN
        If Double.IsNaN(current) OrElse current <> value Then tb.Text = CStr(value)
    End Sub

    ' Push ComboBox2 manual selection to VM when user changes it (non-observable).
    Private Sub OnComboBox2SelectionMirrorToVm(sender As Object, e As EventArgs)
        Try
            ' With no view model the method returns, and ComboBox2_SelectedIndexChanged is not
            ' called either.
            If AppWindowView Is Nothing Then Return
            Dim value = ComboBox2.Text
            ' The guard avoids a SelectedProbeArm2 notification whose handler would find
            ' ComboBox2.Text already equal and do nothing.
            If AppWindowView.SelectedProbeArm2 <> value Then AppWindowView.SelectedProbeArm2 = value
            ' The arm 2 checks run on the value just mirrored.
            ComboBox2_SelectedIndexChanged()
        Catch ex As System.Exception
        End Try
    End Sub

    ' Push ComboBox3 (ScanConversion) selection into ScanConversionType and the VM.
    Private Sub OnComboBox3SelectionMirrorToVm(sender As Object, e As EventArgs)
        Try
            If AppWindowView Is Nothing Then Return
            Dim idx = ComboBox3.SelectedIndex
            ' The ScanConversionType field takes the index on every call, including -1. The view
            ' model is written only when it differs.
            ScanConversionType = idx
            If AppWindowView.ScanConversionTypeIndex <> idx Then AppWindowView.ScanConversionTypeIndex = idx
        Catch ex As System.Exception
        End Try
    End Sub

    ' Attach an ObservableCollection<string> to a ComboBox (initial add + incremental adds).
    Private Shared Sub AttachProbeListMirror(items As System.Collections.ObjectModel.ObservableCollection(Of String), combo As ComboBox)
        ' If either argument is Nothing, nothing is copied and no handler is attached.
        If items Is Nothing OrElse combo Is Nothing Then Return
        ' The initial copy skips entries already present, compared ignoring case, so "probe_a" is
        ' not added when "PROBE_A" is listed.
        For Each item In items
            If Not ContainsItem(combo, item) Then combo.Items.Add(item)
        Next
        ' Only Add actions are mirrored; Remove, Replace and Reset leave the combo items as they
        ' are. Null, empty and non-string items are skipped.
        AddHandler items.CollectionChanged, Sub(s, e)
                                                If e.Action = Specialized.NotifyCollectionChangedAction.Add AndAlso e.NewItems IsNot Nothing Then
                                                    For Each newItem As Object In e.NewItems
                                                        Dim text = TryCast(newItem, String)
                                                        If Not String.IsNullOrEmpty(text) AndAlso Not ContainsItem(combo, text) Then combo.Items.Add(text)
                                                    Next
                                                End If
                                            End Sub
    End Sub

    ' Case-insensitive existence check in a ComboBox.
    Private Shared Function ContainsItem(combo As ComboBox, value As String) As Boolean
        Return IndexOfItem(combo, value) >= 0
    End Function

    ' Case-insensitive index lookup in a ComboBox.
    Private Shared Function IndexOfItem(combo As ComboBox, value As String) As Integer
        ' A linear scan that returns the first match. Items that are not strings become Nothing
        ' through TryCast and so never match a non-empty value.
        For i = 0 To combo.Items.Count - 1
            If String.Equals(TryCast(combo.Items(i), String), value, StringComparison.OrdinalIgnoreCase) Then Return i
        Next
        Return -1
    End Function

    ' Visual probe status (missing/pending vs normal).
    Private Shared Sub ApplyProbeStatusBackColor(combo As ComboBox, status As ProbeSelectionStatus, pendingColor As System.Drawing.Color)
        If combo Is Nothing Then Return

        Dim color As System.Drawing.Color
        ' Only Missing uses the caller's pending color; every other status falls to DarkGray.
        ' Assigning only on a change avoids a needless repaint.
        Select Case status
            Case ProbeSelectionStatus.Missing
                color = pendingColor
            Case Else
                color = System.Drawing.Color.DarkGray
        End Select

        If combo.BackColor <> color Then combo.BackColor = color
    End Sub


#Region "Manage Form events and settings"
    Private Sub Form1_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        PersistUserSettings()
    End Sub

    Private Sub PersistUserSettings()
        ' Without a view model there is nothing to save, and closing goes on.
        If AppWindowView IsNot Nothing Then
            _core.UserSettingsPersistence.Persist(AppWindowView)
        End If
    End Sub

    Private Sub PersistAndExit()
        PersistUserSettings()
        System.Windows.Forms.Application.Exit()
    End Sub

    Private Sub RestoreUserSettings()
        Try
            ' The view model is filled first, and the combos are then selected from it. The
            ' returned snapshot tells whether saved settings existed.
            Dim snapshot = _core.UserSettingsPersistence.RestoreToViewModel(AppWindowView)
            SyncComboSelectedIndexFromVm(ComboBox1, AppWindowView.SelectedProbeArm1)
            SyncComboSelectedIndexFromVm(ComboBox2, AppWindowView.SelectedProbeArm2)

            ' With no saved settings, the probe combos are still synced, but
            ' DefineManualClippingValues and SyncManualClippingToViewModel are skipped.
            If Not snapshot.HasSavedSettings Then
                Return
            End If

            ' DefineManualClippingValues runs before SyncManualClippingToViewModel.
            DefineManualClippingValues()
            SyncManualClippingToViewModel()

        Catch ex As System.Exception
            ' A failure is only traced, and the form carries on with whatever was restored before
            ' it.
            Trace.WriteLine($"{NameOf(RestoreUserSettings)} - {ex.Message}")
        End Try
    End Sub

    Private Shared Sub SyncComboSelectedIndexFromVm(combo As ComboBox, value As String)
        ' A null or empty value leaves the combo's current selection untouched.
        If combo Is Nothing OrElse String.IsNullOrEmpty(value) Then Return
        Dim normalized = value.ToUpperInvariant()
        Dim idx = -1
        For i = 0 To combo.Items.Count - 1
            If String.Equals(TryCast(combo.Items(i), String), normalized, StringComparison.OrdinalIgnoreCase) Then
                idx = i
                Exit For
            End If
        Next
        ' A missing name is appended in upper case and selected. For example, "probe_x" with items
        ' "PROBE_Y" adds "PROBE_X" at index 1 and selects it.
        If idx < 0 Then
            combo.Items.Add(normalized)
            idx = combo.Items.Count - 1
        End If
        If combo.SelectedIndex <> idx Then combo.SelectedIndex = idx
    End Sub

    ''' <summary>
    ''' Migrates user settings from a previous installation when needed.
    ''' </summary>
    Private Sub UpgradeUserSettingsIfNeeded()
        _userSettingsService.UpgradeIfNeeded()
    End Sub
#End Region

#Region "Check Boxes Status Changed"
    ' Toggle PCDMIS visibility for conversion. Persist to ViewModel when Check1 acts as toggle.
    Private Sub Check1_Click(eventSender As Object, eventArgs As EventArgs) Handles Check1.Click
        ' A user click raises both Click and CheckStateChanged, and each updates the flag and the
        ' view model. The differs-check turns the second view model write into a no-op.
        If Check1.Checked Then
            IWantPCDMISVisible = True
        Else
            IWantPCDMISVisible = False
        End If
        If AppWindowView IsNot Nothing Then
            If AppWindowView.IsPCDMISVisible <> Check1.Checked Then
                AppWindowView.IsPCDMISVisible = Check1.Checked
            End If
        End If
    End Sub

    ' Keeps external PCDMIS window visibility aligned with IWantPCDMISVisible flag.
    Private Sub Check1_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Check1.CheckStateChanged
        IWantPCDMISVisible = Check1.Checked
        ' The visibility of PCDApp is changed only when it exists; otherwise only the flag and the
        ' view model are updated.
        If PCDApp IsNot Nothing Then
            If Check1.CheckState = System.Windows.Forms.CheckState.Checked Then
                PCDApp.Visible = True
            Else
                PCDApp.Visible = False
            End If
        End If
        If AppWindowView IsNot Nothing AndAlso AppWindowView.IsPCDMISVisible <> Check1.Checked Then
            AppWindowView.IsPCDMISVisible = Check1.Checked
        End If
    End Sub

    ' Enable conversion of feature points to edge points.
    Private Sub Check6_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Check6.CheckStateChanged
        If Check6.CheckState = System.Windows.Forms.CheckState.Checked Then
            ConvertFeaturesToEdgePoints = True
        Else
            ConvertFeaturesToEdgePoints = False
        End If
        ' Written only on a difference, so a change that came from OnAppWindowViewPropertyChanged
        ' does not raise the notification again.
        If AppWindowView IsNot Nothing AndAlso AppWindowView.IsConvertEdgePoints <> Check6.Checked Then
            AppWindowView.IsConvertEdgePoints = Check6.Checked
        End If
    End Sub

    ' Automatic clipping parameter loading. Adjust visible controls when auto clip disabled.
    Private Sub Check7_CheckStateChanged(ByVal eventSender As Object, ByVal eventArgs As EventArgs) Handles Check7.CheckStateChanged
        ' Checked: defaults are loaded, the clipping group is hidden, the form is 434 high and the
        ' progress bar goes to a fixed (128, 362). Unchecked: the form is 608 high, GroupBox1 sits
        ' 10 px below Frame1 and the progress bar 4 px below GroupBox1. For example, Frame1 Top 20
        ' and Height 150 put GroupBox1 at y 180; a GroupBox1 Height of 160 then puts the bar at y
        ' 344.
        If Check7.CheckState = System.Windows.Forms.CheckState.Checked Then
            ClippingParametersAuto = True
            LoadDefaultClippingValues()
            ' Visibility is set on the view model first and then read back into GroupBox1, so the
            ' view model holds the value the layout uses.
            AppWindowView.IsClippingGroupVisible = False
            GroupBox1.Visible = AppWindowView.IsClippingGroupVisible
            Me.Size = New System.Drawing.Size(Me.Size.Width, 434)
            ProgressBar1.Location = New System.Drawing.Point(128, 362)
        Else
            ClippingParametersAuto = False
            AppWindowView.IsClippingGroupVisible = True
            GroupBox1.Visible = AppWindowView.IsClippingGroupVisible
            Me.Size = New System.Drawing.Size(Me.Size.Width, 608)
            GroupBox1.Location = New System.Drawing.Point(128, Frame1.Top + Frame1.Height + 10)
            ProgressBar1.Location = New System.Drawing.Point(128, GroupBox1.Top + GroupBox1.Height + 4)
        End If
        ' Check7 mirrors to IsClipAutoEnabled only on a difference, the same way as the other
        ' check boxes.
        If AppWindowView IsNot Nothing AndAlso AppWindowView.IsClipAutoEnabled <> Check7.Checked Then
            AppWindowView.IsClipAutoEnabled = Check7.Checked
        End If
    End Sub

#End Region

#Region "Manage PCDMIS and File Paths"
    ''' <summary>
    ''' Retrieves PCDMIS probe files path based on configured PCDMIS version.
    ''' </summary>
    ''' <returns>Path string or Nothing on failure</returns>
    Private Function GetPCDMISProbefilesPath() As String
        Try
            Trace.WriteLine("GetPCDMISProbefilesPath - Entry")
            ' The result is also stored in strProbefilesPath, which GetPCDMISProbeFilesNames
            ' reads. This method has to run first for the probe list to load from the configured
            ' path.
            strProbefilesPath = _core.ProbeCatalog.GetProbefilesPath(PcdmisVersion)
            Trace.WriteLine("GetPCDMISProbefilesPath - strProbefilesPath : " & strProbefilesPath)
            Trace.WriteLine("GetPCDMISProbefilesPath - Exit")
            Return strProbefilesPath
        Catch ex As System.Exception
            ' If GetProbefilesPath throws, strProbefilesPath keeps its earlier value because the
            ' assignment never runs, and Nothing is returned.
            MessageBox.Show(ex.Message, NameOf(GetPCDMISProbefilesPath), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Populates ViewModel probe lists from discovered probe files.
    ''' </summary>
    Private Sub GetPCDMISProbeFilesNames()
        Try
            Trace.WriteLine($"{NameOf(GetPCDMISProbeFilesNames)} - Entry")
            ' LoadInto fills the view model lists from strProbefilesPath. The combo selections are
            ' then applied again from the view model, and a missing name is added in upper case.
            _core.ProbeCatalog.LoadInto(AppWindowView, strProbefilesPath)
            SyncComboSelectedIndexFromVm(ComboBox1, AppWindowView.SelectedProbeArm1)
            SyncComboSelectedIndexFromVm(ComboBox2, AppWindowView.SelectedProbeArm2)
            Trace.WriteLine($"{NameOf(GetPCDMISProbeFilesNames)} - Done")
        Catch ex As System.Exception
            MessageBox.Show(ex.Message, NameOf(GetPCDMISProbeFilesNames), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Selects a probe file name in the combo and the VM, adding it to the
    ''' combo items and VM items when missing.
    ''' </summary>
    Private Shared Sub SelectProbeInCombo(combo As ComboBox, vmItems As System.Collections.ObjectModel.ObservableCollection(Of String), probeFileName As String, setVm As System.Action(Of String), Optional overwriteExistingSelection As Boolean = False)
        ' Unless overwriteExistingSelection is True, a combo already showing text is left alone,
        ' and setVm is not called.
        If combo Is Nothing OrElse String.IsNullOrEmpty(probeFileName) Then Return
        If Not overwriteExistingSelection AndAlso Not String.IsNullOrEmpty(combo.Text) Then Return

        ' The name goes into vmItems before the combo is searched. If the combo mirrors vmItems
        ' through AttachProbeListMirror, the scan then finds the mirrored entry instead of adding
        ' it a second time.
        Dim toSelect As String = probeFileName.ToUpperInvariant()

        If vmItems IsNot Nothing Then
            If Not vmItems.Any(Function(x) String.Equals(x, toSelect, StringComparison.OrdinalIgnoreCase)) Then
                vmItems.Add(toSelect)
            End If
        End If

        Dim idx = -1
        For i = 0 To combo.Items.Count - 1
            If String.Equals(TryCast(combo.Items(i), String), toSelect, StringComparison.OrdinalIgnoreCase) Then
                idx = i : Exit For
            End If
        Next

        If idx < 0 Then
            combo.Items.Add(toSelect)
            idx = combo.Items.Count - 1
        End If

        ' SelectedIndex is set even when it already equals idx. setVm then receives the
        ' upper-cased name and is skipped when it is Nothing.
        combo.SelectedIndex = idx
        setVm?.Invoke(toSelect)
    End Sub

    Private Shared Sub ApplyPersistedProbeSelection(combo As ComboBox, vmItems As System.Collections.ObjectModel.ObservableCollection(Of String), persistedValue As String, setVm As System.Action(Of String))
        ' Works like SelectProbeInCombo with overwrite always on: any current combo text is
        ' replaced by the persisted name.
        If combo Is Nothing OrElse String.IsNullOrEmpty(persistedValue) Then Return

        Dim toSelect As String = persistedValue.ToUpperInvariant()

        If vmItems IsNot Nothing Then
            If Not vmItems.Any(Function(x) String.Equals(x, toSelect, StringComparison.OrdinalIgnoreCase)) Then
                vmItems.Add(toSelect)
            End If
        End If

        Dim idx = -1
        For i = 0 To combo.Items.Count - 1
            If String.Equals(TryCast(combo.Items(i), String), toSelect, StringComparison.OrdinalIgnoreCase) Then
                idx = i
                Exit For
            End If
        Next

        If idx < 0 Then
            combo.Items.Add(toSelect)
            idx = combo.Items.Count - 1
        End If

        combo.SelectedIndex = idx
        setVm?.Invoke(toSelect)
    End Sub

    ''' <summary>
    ''' Handler for opening PCDMIS. Delegates to the open service.
    ''' </summary>
    Private Sub Command_OpenPCDMIS(eventSender As Object, eventArgs As EventArgs) Handles Command1.Click
        _pcdmisOpenService.Open()
    End Sub

    ''' <summary>
    ''' Locates a running PCDMIS process and returns running state and process handle.
    ''' </summary>
    ''' <param name="PCDMISRunning">Output running flag</param>
    ''' <param name="PCDProcess">Output process</param>
    Private Sub CheckPCDMISRunning(ByRef PCDMISRunning As Boolean, ByRef PCDProcess As Process)
        Try
            ' If IsRunning throws, a message is shown and PCDMISRunning keeps the value the caller
            ' passed in.
            PCDMISRunning = _pcdmisService.IsRunning(PCDProcess)
        Catch ex As System.Exception
            MessageBox.Show(ex.Message, NameOf(CheckPCDMISRunning), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Checks whether a part program is already open.
    ''' </summary>
    ''' <param name="AlreadyOpen">Output existence flag</param>
    Private Sub VerifyOpenedPartProgram(ByRef AlreadyOpen As Boolean)
        ' There is no Try here, so an exception from IsPartProgramOpen reaches the caller and
        ' AlreadyOpen is left unchanged.
        AlreadyOpen = _pcdmisLifecycleService.IsPartProgramOpen()
    End Sub
#End Region

#Region "Manage Controls state and position"
    ''' <summary>
    ''' Updates the enabled state of the Open Laser command based on
    ''' probe selection and clipping button state.
    ''' </summary>
    Private Sub RefreshOpenLaserEnabledState()
        ' The enabled state is decided entirely by OpenLaserGate from the view model and the
        ' blinker; this form keeps no state of its own for it.
        OpenLaserGate.Refresh(AppWindowView, _probeStatusBlinker)
    End Sub

    ''' <summary>
    ''' Handler for open tactile command button click.
    ''' </summary>
    Private Sub Command2_Click(eventSender As Object, eventArgs As EventArgs) Handles OpenPPTactileCommand.Click
        _partProgramOpenService.OpenTactile()
    End Sub

    ''' <summary>
    ''' Opens the laser part program.
    ''' </summary>
    Private Sub OpenPPLaser() Handles OpenPPLaserCommand.Click
        _partProgramOpenService.OpenLaser()
    End Sub
#End Region

End Class
