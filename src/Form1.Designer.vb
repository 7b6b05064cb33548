<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.MenuStrip = New System.Windows.Forms.MenuStrip()
        Me.OpenLogFileMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OpenLogFileFolderMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer2 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer3 = New System.Windows.Forms.Timer(Me.components)
        Me.Timer4 = New System.Windows.Forms.Timer(Me.components)
        Me.CommonDialog1Open = New System.Windows.Forms.OpenFileDialog()
        Me.Command1 = New System.Windows.Forms.Button()
        Me.PCDVersionsCombobox = New System.Windows.Forms.ComboBox()
        Me.OpenPPTactileCommand = New System.Windows.Forms.Button()
        Me.OpenPPLaserCommand = New System.Windows.Forms.Button()
        Me.StartConversionCommand = New System.Windows.Forms.Button()
        Me.ExitCommand = New System.Windows.Forms.Button()
        Me.Frame1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.Text1 = New System.Windows.Forms.TextBox()
        Me.Text2 = New System.Windows.Forms.TextBox()
        Me.LabelProbeArm1 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.LabelProbeArm2 = New System.Windows.Forms.Label()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.LabelScanConversionType = New System.Windows.Forms.Label()
        Me.ComboBox3 = New System.Windows.Forms.ComboBox()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.RadioButton2 = New System.Windows.Forms.RadioButton()
        Me.Check1 = New System.Windows.Forms.CheckBox()
        Me.Check6 = New System.Windows.Forms.CheckBox()
        Me.Check7 = New System.Windows.Forms.CheckBox()
        Me.CheckBox3 = New System.Windows.Forms.CheckBox()
        Me.CheckBox5 = New System.Windows.Forms.CheckBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.LabelClipHorizontal = New System.Windows.Forms.Label()
        Me.LabelClipVertical = New System.Windows.Forms.Label()
        Me.LabelClipInternal = New System.Windows.Forms.Label()
        Me.LabelClipExternal = New System.Windows.Forms.Label()
        Me.LabelClipSurfacePoints = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.LabelClipEdgePoints = New System.Windows.Forms.Label()
        Me.TextBox4 = New System.Windows.Forms.TextBox()
        Me.TextBox3 = New System.Windows.Forms.TextBox()
        Me.TextBox10 = New System.Windows.Forms.TextBox()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.LabelClip2DFeatures = New System.Windows.Forms.Label()
        Me.TextBox6 = New System.Windows.Forms.TextBox()
        Me.TextBox5 = New System.Windows.Forms.TextBox()
        Me.TextBox12 = New System.Windows.Forms.TextBox()
        Me.TextBox11 = New System.Windows.Forms.TextBox()
        Me.CheckBox1 = New System.Windows.Forms.CheckBox()
        Me.LabelClip3DFeatures = New System.Windows.Forms.Label()
        Me.TextBox8 = New System.Windows.Forms.TextBox()
        Me.TextBox7 = New System.Windows.Forms.TextBox()
        Me.TextBox14 = New System.Windows.Forms.TextBox()
        Me.TextBox13 = New System.Windows.Forms.TextBox()
        Me.CheckBox2 = New System.Windows.Forms.CheckBox()
        Me.CheckBox4 = New System.Windows.Forms.CheckBox()
        Me.MenuStrip.SuspendLayout()
        Me.Frame1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip
        '
        Me.MenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenLogFileMenuItem, Me.OpenLogFileFolderMenuItem})
        Me.MenuStrip.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip.Name = "MenuStrip"
        Me.MenuStrip.Size = New System.Drawing.Size(700, 24)
        Me.MenuStrip.TabIndex = 0
        '
        'OpenLogFileMenuItem
        '
        Me.OpenLogFileMenuItem.Name = "OpenLogFileMenuItem"
        Me.OpenLogFileMenuItem.Size = New System.Drawing.Size(90, 20)
        Me.OpenLogFileMenuItem.Text = "Open log file"
        '
        'OpenLogFileFolderMenuItem
        '
        Me.OpenLogFileFolderMenuItem.Name = "OpenLogFileFolderMenuItem"
        Me.OpenLogFileFolderMenuItem.Size = New System.Drawing.Size(104, 20)
        Me.OpenLogFileFolderMenuItem.Text = "Open log folder"
        '
        'Timer1
        '
        Me.Timer1.Interval = 1000
        '
        'Timer2
        '
        Me.Timer2.Interval = 500
        '
        'Timer3
        '
        Me.Timer3.Interval = 500
        '
        'Timer4
        '
        Me.Timer4.Interval = 500
        '
        'Command1
        '
        Me.Command1.Location = New System.Drawing.Point(12, 35)
        Me.Command1.Name = "Command1"
        Me.Command1.Size = New System.Drawing.Size(110, 40)
        Me.Command1.TabIndex = 1
        Me.Command1.Text = "Open PC-DMIS"
        Me.Command1.UseVisualStyleBackColor = True
        '
        'PCDVersionsCombobox
        '
        Me.PCDVersionsCombobox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.PCDVersionsCombobox.FormattingEnabled = True
        Me.PCDVersionsCombobox.Location = New System.Drawing.Point(12, 81)
        Me.PCDVersionsCombobox.Name = "PCDVersionsCombobox"
        Me.PCDVersionsCombobox.Size = New System.Drawing.Size(110, 21)
        Me.PCDVersionsCombobox.TabIndex = 2
        '
        'OpenPPTactileCommand
        '
        Me.OpenPPTactileCommand.Location = New System.Drawing.Point(12, 115)
        Me.OpenPPTactileCommand.Name = "OpenPPTactileCommand"
        Me.OpenPPTactileCommand.Size = New System.Drawing.Size(110, 40)
        Me.OpenPPTactileCommand.TabIndex = 3
        Me.OpenPPTactileCommand.Text = "Open tactile program"
        Me.OpenPPTactileCommand.UseVisualStyleBackColor = True
        '
        'OpenPPLaserCommand
        '
        Me.OpenPPLaserCommand.Location = New System.Drawing.Point(12, 161)
        Me.OpenPPLaserCommand.Name = "OpenPPLaserCommand"
        Me.OpenPPLaserCommand.Size = New System.Drawing.Size(110, 40)
        Me.OpenPPLaserCommand.TabIndex = 4
        Me.OpenPPLaserCommand.Text = "Create laser program"
        Me.OpenPPLaserCommand.UseVisualStyleBackColor = True
        '
        'StartConversionCommand
        '
        Me.StartConversionCommand.Location = New System.Drawing.Point(12, 207)
        Me.StartConversionCommand.Name = "StartConversionCommand"
        Me.StartConversionCommand.Size = New System.Drawing.Size(110, 40)
        Me.StartConversionCommand.TabIndex = 5
        Me.StartConversionCommand.Text = "Start conversion"
        Me.StartConversionCommand.UseVisualStyleBackColor = True
        '
        'ExitCommand
        '
        Me.ExitCommand.Location = New System.Drawing.Point(12, 308)
        Me.ExitCommand.Name = "ExitCommand"
        Me.ExitCommand.Size = New System.Drawing.Size(110, 40)
        Me.ExitCommand.TabIndex = 9
        Me.ExitCommand.Text = "Exit"
        Me.ExitCommand.UseVisualStyleBackColor = True
        '
        'Frame1
        '
        Me.Frame1.Controls.Add(Me.Label5)
        Me.Frame1.Controls.Add(Me.Label4)
        Me.Frame1.Controls.Add(Me.Label2)
        Me.Frame1.Controls.Add(Me.Label1)
        Me.Frame1.Controls.Add(Me.Label3)
        Me.Frame1.Controls.Add(Me.CheckBox5)
        Me.Frame1.Controls.Add(Me.CheckBox3)
        Me.Frame1.Controls.Add(Me.Check7)
        Me.Frame1.Controls.Add(Me.Check6)
        Me.Frame1.Controls.Add(Me.Check1)
        Me.Frame1.Controls.Add(Me.RadioButton2)
        Me.Frame1.Controls.Add(Me.RadioButton1)
        Me.Frame1.Controls.Add(Me.ComboBox3)
        Me.Frame1.Controls.Add(Me.LabelScanConversionType)
        Me.Frame1.Controls.Add(Me.ComboBox2)
        Me.Frame1.Controls.Add(Me.LabelProbeArm2)
        Me.Frame1.Controls.Add(Me.ComboBox1)
        Me.Frame1.Controls.Add(Me.LabelProbeArm1)
        Me.Frame1.Controls.Add(Me.Text2)
        Me.Frame1.Controls.Add(Me.Text1)
        Me.Frame1.Location = New System.Drawing.Point(128, 27)
        Me.Frame1.Name = "Frame1"
        Me.Frame1.Size = New System.Drawing.Size(560, 321)
        Me.Frame1.TabIndex = 6
        Me.Frame1.TabStop = False
        Me.Frame1.Text = "Conversion"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.CheckBox4)
        Me.GroupBox1.Controls.Add(Me.CheckBox2)
        Me.GroupBox1.Controls.Add(Me.TextBox13)
        Me.GroupBox1.Controls.Add(Me.TextBox14)
        Me.GroupBox1.Controls.Add(Me.TextBox7)
        Me.GroupBox1.Controls.Add(Me.TextBox8)
        Me.GroupBox1.Controls.Add(Me.LabelClip3DFeatures)
        Me.GroupBox1.Controls.Add(Me.CheckBox1)
        Me.GroupBox1.Controls.Add(Me.TextBox11)
        Me.GroupBox1.Controls.Add(Me.TextBox12)
        Me.GroupBox1.Controls.Add(Me.TextBox5)
        Me.GroupBox1.Controls.Add(Me.TextBox6)
        Me.GroupBox1.Controls.Add(Me.LabelClip2DFeatures)
        Me.GroupBox1.Controls.Add(Me.TextBox9)
        Me.GroupBox1.Controls.Add(Me.TextBox10)
        Me.GroupBox1.Controls.Add(Me.TextBox3)
        Me.GroupBox1.Controls.Add(Me.TextBox4)
        Me.GroupBox1.Controls.Add(Me.LabelClipEdgePoints)
        Me.GroupBox1.Controls.Add(Me.TextBox2)
        Me.GroupBox1.Controls.Add(Me.TextBox1)
        Me.GroupBox1.Controls.Add(Me.LabelClipSurfacePoints)
        Me.GroupBox1.Controls.Add(Me.LabelClipExternal)
        Me.GroupBox1.Controls.Add(Me.LabelClipInternal)
        Me.GroupBox1.Controls.Add(Me.LabelClipVertical)
        Me.GroupBox1.Controls.Add(Me.LabelClipHorizontal)
        Me.GroupBox1.Location = New System.Drawing.Point(128, 358)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(560, 170)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Manual clipping parameters"
        Me.GroupBox1.Visible = False
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(128, 362)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(560, 23)
        Me.ProgressBar1.TabIndex = 8
        '
        'Text1
        '
        Me.Text1.Location = New System.Drawing.Point(10, 20)
        Me.Text1.Name = "Text1"
        Me.Text1.ReadOnly = True
        Me.Text1.Size = New System.Drawing.Size(540, 20)
        Me.Text1.TabIndex = 0
        Me.Text1.Text = "Origin Tactile partprogram"
        '
        'Text2
        '
        Me.Text2.Location = New System.Drawing.Point(10, 46)
        Me.Text2.Name = "Text2"
        Me.Text2.ReadOnly = True
        Me.Text2.Size = New System.Drawing.Size(540, 20)
        Me.Text2.TabIndex = 1
        Me.Text2.Text = "Destination laser partprogram"
        '
        'LabelProbeArm1
        '
        Me.LabelProbeArm1.AutoSize = True
        Me.LabelProbeArm1.Location = New System.Drawing.Point(10, 80)
        Me.LabelProbeArm1.Name = "LabelProbeArm1"
        Me.LabelProbeArm1.Size = New System.Drawing.Size(88, 13)
        Me.LabelProbeArm1.TabIndex = 2
        Me.LabelProbeArm1.Text = "Probe file arm 1:"
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(120, 77)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(430, 21)
        Me.ComboBox1.TabIndex = 3
        '
        'LabelProbeArm2
        '
        Me.LabelProbeArm2.AutoSize = True
        Me.LabelProbeArm2.Location = New System.Drawing.Point(10, 107)
        Me.LabelProbeArm2.Name = "LabelProbeArm2"
        Me.LabelProbeArm2.Size = New System.Drawing.Size(88, 13)
        Me.LabelProbeArm2.TabIndex = 4
        Me.LabelProbeArm2.Text = "Probe file arm 2:"
        '
        'ComboBox2
        '
        Me.ComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Location = New System.Drawing.Point(120, 104)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(430, 21)
        Me.ComboBox2.TabIndex = 5
        '
        'LabelScanConversionType
        '
        Me.LabelScanConversionType.AutoSize = True
        Me.LabelScanConversionType.Location = New System.Drawing.Point(10, 134)
        Me.LabelScanConversionType.Name = "LabelScanConversionType"
        Me.LabelScanConversionType.Size = New System.Drawing.Size(88, 13)
        Me.LabelScanConversionType.TabIndex = 6
        Me.LabelScanConversionType.Text = "Scan conversion:"
        '
        'ComboBox3
        '
        Me.ComboBox3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox3.FormattingEnabled = True
        Me.ComboBox3.Location = New System.Drawing.Point(120, 131)
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Size = New System.Drawing.Size(430, 21)
        Me.ComboBox3.TabIndex = 7
        '
        'RadioButton1
        '
        Me.RadioButton1.Location = New System.Drawing.Point(10, 160)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(260, 20)
        Me.RadioButton1.TabIndex = 8
        Me.RadioButton1.Text = "Type 1: features from a new point cloud"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'RadioButton2
        '
        Me.RadioButton2.Location = New System.Drawing.Point(280, 160)
        Me.RadioButton2.Name = "RadioButton2"
        Me.RadioButton2.Size = New System.Drawing.Size(270, 20)
        Me.RadioButton2.TabIndex = 9
        Me.RadioButton2.Text = "Type 2: features measured directly"
        Me.RadioButton2.UseVisualStyleBackColor = True
        '
        'Check1
        '
        Me.Check1.Location = New System.Drawing.Point(10, 184)
        Me.Check1.Name = "Check1"
        Me.Check1.Size = New System.Drawing.Size(260, 20)
        Me.Check1.TabIndex = 10
        Me.Check1.Text = "PC-DMIS visible"
        Me.Check1.UseVisualStyleBackColor = True
        '
        'Check6
        '
        Me.Check6.Location = New System.Drawing.Point(280, 184)
        Me.Check6.Name = "Check6"
        Me.Check6.Size = New System.Drawing.Size(270, 20)
        Me.Check6.TabIndex = 11
        Me.Check6.Text = "Convert features to edge points"
        Me.Check6.UseVisualStyleBackColor = True
        '
        'Check7
        '
        Me.Check7.Location = New System.Drawing.Point(10, 207)
        Me.Check7.Name = "Check7"
        Me.Check7.Size = New System.Drawing.Size(260, 20)
        Me.Check7.TabIndex = 12
        Me.Check7.Text = "Automatic clipping parameters"
        Me.Check7.UseVisualStyleBackColor = True
        '
        'CheckBox3
        '
        Me.CheckBox3.Location = New System.Drawing.Point(280, 207)
        Me.CheckBox3.Name = "CheckBox3"
        Me.CheckBox3.Size = New System.Drawing.Size(270, 20)
        Me.CheckBox3.TabIndex = 13
        Me.CheckBox3.Text = "Partial conversion from label CONV_START"
        Me.CheckBox3.UseVisualStyleBackColor = True
        '
        'CheckBox5
        '
        Me.CheckBox5.Location = New System.Drawing.Point(10, 230)
        Me.CheckBox5.Name = "CheckBox5"
        Me.CheckBox5.Size = New System.Drawing.Size(260, 20)
        Me.CheckBox5.TabIndex = 14
        Me.CheckBox5.Text = "Allow editing comments"
        Me.CheckBox5.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(10, 258)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(260, 16)
        Me.Label3.TabIndex = 15
        Me.Label3.Text = "Start time:"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(280, 258)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(270, 16)
        Me.Label1.TabIndex = 16
        Me.Label1.Text = "0 % done."
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(10, 278)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(540, 16)
        Me.Label2.TabIndex = 17
        Me.Label2.Text = "Ready"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(10, 298)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(260, 16)
        Me.Label4.TabIndex = 18
        Me.Label4.Text = "Elapsed time:"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(280, 298)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(270, 16)
        Me.Label5.TabIndex = 19
        Me.Label5.Text = "Estimated remaining time:"
        '
        'LabelClipHorizontal
        '
        Me.LabelClipHorizontal.AutoSize = True
        Me.LabelClipHorizontal.Location = New System.Drawing.Point(110, 16)
        Me.LabelClipHorizontal.Name = "LabelClipHorizontal"
        Me.LabelClipHorizontal.Size = New System.Drawing.Size(54, 13)
        Me.LabelClipHorizontal.TabIndex = 0
        Me.LabelClipHorizontal.Text = "Horizontal"
        '
        'LabelClipVertical
        '
        Me.LabelClipVertical.AutoSize = True
        Me.LabelClipVertical.Location = New System.Drawing.Point(185, 16)
        Me.LabelClipVertical.Name = "LabelClipVertical"
        Me.LabelClipVertical.Size = New System.Drawing.Size(42, 13)
        Me.LabelClipVertical.TabIndex = 1
        Me.LabelClipVertical.Text = "Vertical"
        '
        'LabelClipInternal
        '
        Me.LabelClipInternal.AutoSize = True
        Me.LabelClipInternal.Location = New System.Drawing.Point(260, 16)
        Me.LabelClipInternal.Name = "LabelClipInternal"
        Me.LabelClipInternal.Size = New System.Drawing.Size(77, 13)
        Me.LabelClipInternal.TabIndex = 2
        Me.LabelClipInternal.Text = "Indent/internal"
        '
        'LabelClipExternal
        '
        Me.LabelClipExternal.AutoSize = True
        Me.LabelClipExternal.Location = New System.Drawing.Point(355, 16)
        Me.LabelClipExternal.Name = "LabelClipExternal"
        Me.LabelClipExternal.Size = New System.Drawing.Size(82, 13)
        Me.LabelClipExternal.TabIndex = 3
        Me.LabelClipExternal.Text = "Spacer/external"
        '
        'LabelClipSurfacePoints
        '
        Me.LabelClipSurfacePoints.AutoSize = True
        Me.LabelClipSurfacePoints.Location = New System.Drawing.Point(6, 37)
        Me.LabelClipSurfacePoints.Name = "LabelClipSurfacePoints"
        Me.LabelClipSurfacePoints.Size = New System.Drawing.Size(75, 13)
        Me.LabelClipSurfacePoints.TabIndex = 4
        Me.LabelClipSurfacePoints.Text = "Surface points"
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(110, 34)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(64, 20)
        Me.TextBox1.TabIndex = 5
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(185, 34)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(64, 20)
        Me.TextBox2.TabIndex = 6
        '
        'LabelClipEdgePoints
        '
        Me.LabelClipEdgePoints.AutoSize = True
        Me.LabelClipEdgePoints.Location = New System.Drawing.Point(6, 63)
        Me.LabelClipEdgePoints.Name = "LabelClipEdgePoints"
        Me.LabelClipEdgePoints.Size = New System.Drawing.Size(75, 13)
        Me.LabelClipEdgePoints.TabIndex = 7
        Me.LabelClipEdgePoints.Text = "Edge points"
        '
        'TextBox4
        '
        Me.TextBox4.Location = New System.Drawing.Point(110, 60)
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Size = New System.Drawing.Size(64, 20)
        Me.TextBox4.TabIndex = 8
        '
        'TextBox3
        '
        Me.TextBox3.Location = New System.Drawing.Point(185, 60)
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Size = New System.Drawing.Size(64, 20)
        Me.TextBox3.TabIndex = 9
        '
        'TextBox10
        '
        Me.TextBox10.Location = New System.Drawing.Point(260, 60)
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Size = New System.Drawing.Size(64, 20)
        Me.TextBox10.TabIndex = 10
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(355, 60)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(64, 20)
        Me.TextBox9.TabIndex = 11
        '
        'LabelClip2DFeatures
        '
        Me.LabelClip2DFeatures.AutoSize = True
        Me.LabelClip2DFeatures.Location = New System.Drawing.Point(6, 89)
        Me.LabelClip2DFeatures.Name = "LabelClip2DFeatures"
        Me.LabelClip2DFeatures.Size = New System.Drawing.Size(75, 13)
        Me.LabelClip2DFeatures.TabIndex = 12
        Me.LabelClip2DFeatures.Text = "2D features"
        '
        'TextBox6
        '
        Me.TextBox6.Location = New System.Drawing.Point(110, 86)
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Size = New System.Drawing.Size(64, 20)
        Me.TextBox6.TabIndex = 13
        '
        'TextBox5
        '
        Me.TextBox5.Location = New System.Drawing.Point(185, 86)
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Size = New System.Drawing.Size(64, 20)
        Me.TextBox5.TabIndex = 14
        '
        'TextBox12
        '
        Me.TextBox12.Location = New System.Drawing.Point(260, 86)
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Size = New System.Drawing.Size(64, 20)
        Me.TextBox12.TabIndex = 15
        '
        'TextBox11
        '
        Me.TextBox11.Location = New System.Drawing.Point(355, 86)
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Size = New System.Drawing.Size(64, 20)
        Me.TextBox11.TabIndex = 16
        '
        'CheckBox1
        '
        Me.CheckBox1.Location = New System.Drawing.Point(440, 86)
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.Size = New System.Drawing.Size(114, 20)
        Me.CheckBox1.TabIndex = 17
        Me.CheckBox1.Text = "Clip plane"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'LabelClip3DFeatures
        '
        Me.LabelClip3DFeatures.AutoSize = True
        Me.LabelClip3DFeatures.Location = New System.Drawing.Point(6, 115)
        Me.LabelClip3DFeatures.Name = "LabelClip3DFeatures"
        Me.LabelClip3DFeatures.Size = New System.Drawing.Size(75, 13)
        Me.LabelClip3DFeatures.TabIndex = 18
        Me.LabelClip3DFeatures.Text = "3D features"
        '
        'TextBox8
        '
        Me.TextBox8.Location = New System.Drawing.Point(110, 112)
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.Size = New System.Drawing.Size(64, 20)
        Me.TextBox8.TabIndex = 19
        '
        'TextBox7
        '
        Me.TextBox7.Location = New System.Drawing.Point(185, 112)
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Size = New System.Drawing.Size(64, 20)
        Me.TextBox7.TabIndex = 20
        '
        'TextBox14
        '
        Me.TextBox14.Location = New System.Drawing.Point(260, 112)
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Size = New System.Drawing.Size(64, 20)
        Me.TextBox14.TabIndex = 21
        '
        'TextBox13
        '
        Me.TextBox13.Location = New System.Drawing.Point(355, 112)
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Size = New System.Drawing.Size(64, 20)
        Me.TextBox13.TabIndex = 22
        '
        'CheckBox2
        '
        Me.CheckBox2.Location = New System.Drawing.Point(440, 112)
        Me.CheckBox2.Name = "CheckBox2"
        Me.CheckBox2.Size = New System.Drawing.Size(114, 20)
        Me.CheckBox2.TabIndex = 23
        Me.CheckBox2.Text = "Studs program"
        Me.CheckBox2.UseVisualStyleBackColor = True
        '
        'CheckBox4
        '
        Me.CheckBox4.Location = New System.Drawing.Point(110, 138)
        Me.CheckBox4.Name = "CheckBox4"
        Me.CheckBox4.Size = New System.Drawing.Size(200, 20)
        Me.CheckBox4.TabIndex = 24
        Me.CheckBox4.Text = "Adaptive cylinders"
        Me.CheckBox4.UseVisualStyleBackColor = True
        '
        'Form1
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.ClientSize = New System.Drawing.Size(700, 395)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Frame1)
        Me.Controls.Add(Me.ExitCommand)
        Me.Controls.Add(Me.StartConversionCommand)
        Me.Controls.Add(Me.OpenPPLaserCommand)
        Me.Controls.Add(Me.OpenPPTactileCommand)
        Me.Controls.Add(Me.PCDVersionsCombobox)
        Me.Controls.Add(Me.Command1)
        Me.Controls.Add(Me.MenuStrip)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MainMenuStrip = Me.MenuStrip
        Me.MaximizeBox = False
        Me.Name = "Form1"
        Me.Text = "Tactile to laser converter"
        Me.MenuStrip.ResumeLayout(False)
        Me.MenuStrip.PerformLayout()
        Me.Frame1.ResumeLayout(False)
        Me.Frame1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents MenuStrip As System.Windows.Forms.MenuStrip
    Friend WithEvents OpenLogFileMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents OpenLogFileFolderMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents Timer2 As System.Windows.Forms.Timer
    Friend WithEvents Timer3 As System.Windows.Forms.Timer
    Friend WithEvents Timer4 As System.Windows.Forms.Timer
    Friend WithEvents CommonDialog1Open As System.Windows.Forms.OpenFileDialog
    Friend WithEvents Command1 As System.Windows.Forms.Button
    Friend WithEvents PCDVersionsCombobox As System.Windows.Forms.ComboBox
    Friend WithEvents OpenPPTactileCommand As System.Windows.Forms.Button
    Friend WithEvents OpenPPLaserCommand As System.Windows.Forms.Button
    Friend WithEvents StartConversionCommand As System.Windows.Forms.Button
    Friend WithEvents ExitCommand As System.Windows.Forms.Button
    Friend WithEvents Text1 As System.Windows.Forms.TextBox
    Friend WithEvents Text2 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents LabelProbeArm1 As System.Windows.Forms.Label
    Friend WithEvents LabelProbeArm2 As System.Windows.Forms.Label
    Friend WithEvents LabelScanConversionType As System.Windows.Forms.Label
    Friend WithEvents LabelClipHorizontal As System.Windows.Forms.Label
    Friend WithEvents LabelClipVertical As System.Windows.Forms.Label
    Friend WithEvents LabelClipInternal As System.Windows.Forms.Label
    Friend WithEvents LabelClipExternal As System.Windows.Forms.Label
    Friend WithEvents LabelClipSurfacePoints As System.Windows.Forms.Label
    Friend WithEvents LabelClipEdgePoints As System.Windows.Forms.Label
    Friend WithEvents LabelClip2DFeatures As System.Windows.Forms.Label
    Friend WithEvents LabelClip3DFeatures As System.Windows.Forms.Label
End Class
