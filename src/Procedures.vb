' Holds the state shared while commands of one part program are rebuilt in another through the
' PCDLRN automation objects, and the helpers that copy single commands across. The source side
' lives in PCDPP1, CMDs1 and Cmd1, and the target side in PCDPP2, CMDs2 and Cmd2. The Caso
' routines expect Cmd1 and CMDs2 to be set before they run, and they leave the new command in Cmd2
' or hand it back by reference. DestroyPCDMISObjects drops the automation references after a run,
' and ChangeRegionalSettings fixes how numbers are turned into text and back. DefineKeys fills the
' registry paths used to look up plugin locations.
Imports PCDLRN

Partial Module Procedures
    ''' <summary>
    ''' Forms the "Procedures - Method" prefix used in trace lines and message box captions.
    ''' </summary>
    Private Const ConstClassName As String = "Procedures"
    ''' <summary>
    ''' Declared with upper bound 100, so indexes 0 to 100 are valid.
    ''' </summary>
    Public PCDMIS_Version(100) As PCDMIS_Version_EX
    Public int1 As Long = 0

#Region "/ PC-DMIS Collections /"
    Public PCDApp As Application = Nothing
    Public PCDPPs As PartPrograms = Nothing

    ''' <summary>
    ''' PCDPP1 is the program copied from and PCDPP2 the program copied into, as CasoCopyPaste_1
    ''' shows.
    ''' </summary>
    Public PCDPP1 As PartProgram = Nothing
    Public PCDPP2 As PartProgram = Nothing
    Public PCDPPDummy As PartProgram = Nothing

    ''' <summary>
    ''' CMDs1 lists the source commands and CMDs2 the target commands. Each Caso routine adds to
    ''' CMDs2.
    ''' </summary>
    Public CMDs1 As Commands = Nothing
    Public CMDs2 As Commands = Nothing

    ''' <summary>
    ''' Cmd1 is the source command being converted. Cmd2 receives the command just created in the
    ''' target.
    ''' </summary>
    Public Cmd1 As Command = Nothing
    Public Cmd2 As Command = Nothing
    Public Cmd3 As Command = Nothing
    Public LabelPartialCmd As Command = Nothing

    Public CMD_Start_GRP As Command = Nothing
    Public CMD_End_GRP As Command = Nothing
    ''' <summary>
    ''' The upper bounds 1000 and 10000 are the same limits DestroyPCDMISObjects loops to. If either
    ''' bound changes, those loops must change with it.
    ''' </summary>
    Public CmdMemory(1000) As Command
    Public ScanCommand(10000) As Command
    ''' <summary>
    ''' Held only briefly by VerifyCloudLabel, which clears it again once the lookup succeeds.
    ''' </summary>
    Public CMDCloud As Command = Nothing
    Public PartProgram1Units As UNITTYPE = 0

    Public PCD_CW1 As CadWindow = Nothing
    Public PCD_CW2 As CadWindow = Nothing
    Public PCD_EW1 As EditWindow = Nothing
    Public PCD_EW2 As EditWindow = Nothing
    Public PCD_RW1 As ReportWindow = Nothing
    Public PCD_RW2 As ReportWindow = Nothing


#End Region


#Region "/ Global Variables and Settings /"
    Public strProbefilesPath As String = ""
    Public strProbeFileName(1000) As String
    Public LaserPPNameMode1 As String = ""
    Public LaserPPNameMode2 As String = ""

    Public SourcePPName As String = ""

    Public DualArmMode As Boolean = False
    Public ConvertMachineMotion As Boolean = False
    Public ConvertTools As Boolean = False
    Public CAxisPresent As Boolean = False
    Public CreateNewPointCloud As Boolean = False
    Public NewPointCloudName As String = ""
    Public PointCloudCreated As Boolean = False
    Public ConvertFeaturesToEdgePoints As Boolean = False
    Public NextFeatureIsMeasPlane As Boolean = False
    Public NextFeatureIsMeasLine As Boolean = False
    Public NextFeatureIsMeasSET As Boolean = False
    Public LastAlignmentID As String = ""
    Public EndMEASFromScan As Boolean = False
    Public IterativeJustCreated As Boolean = False
    Public CommandCounter As Double = 0
    Public StartTime As Date = Nothing
    Public EstimatedTime As Date = Nothing
    Public LastEstimatedTime As Date = Nothing
    Public CurrentTime As Date = Nothing
    Public ClippingParametersAuto As Boolean = False
    Public ScanConversionType As Integer = -1
    Public GlobalConversionType As Integer = 0
    Public ErrorsFound As Boolean = False
    Public WarningsFound As Boolean = False
    Public Counter As Long = 0
    Public TotalCommands As Long = 0
    Public HitCounter As Long = 0
    Public X1 As Double = 0
    Public Y1 As Double = 0
    Public Z1 As Double = 0
    Public InVal As String = ""
    Public RetVal As Boolean = False
    Public InvalMemory As String = ""
    Public dblValue As Double = 0
    Public ct1 As Long = 0
    Public strPCDMISLanguage As String = ""
    Public Property PcdmisVersion As String = String.Empty

#End Region
    Public ConvertingScan As Boolean = False
    Public NextFeatureIsBasicScan As Boolean = False
    Public ThisIsABasicScanAlone As Boolean = False
    Public ScanName As String = ""
    Public ScanThiknessValue As String = ""
    Public ConvertedFeature As Boolean = False
    Public ConversionLogFileName As String = ""
    Public HCSurfacePoints As Double = 0
    Public VCSurfacePoints As Double = 0
    Public HCEdgePoints As Double = 0
    Public VCEdgePoints As Double = 0
    Public SpacerEdgePoints As Double = 0
    Public IndentEdgePoints As Double = 0
    Public HC2DFeatures As Double = 0
    Public VC2DFeatures As Double = 0
    Public CP2DFeatures As Boolean
    Public CPInternal2DFeatures As Double = 0
    Public CPExternal2DFeatures As Double = 0
    Public HCCylinder As Double = 0
    Public VCCylinder As Double = 0
    Public StudsPP As Boolean = False
    Public CPInternalCylinder As Double = 0
    Public CPExternalCylinder As Double = 0
    ''' <summary>
    ''' Filled by DefineKeys starting at index 1. Each KeyToOpen entry is the KeyToRead entry at the
    ''' same index plus "\PluginsLocation".
    ''' </summary>
    Public KeyToRead(500) As String
    Public KeyToOpen(500) As String
    Public ProbeFilesOK As Boolean = False
    Public ProbeFileArm1_OK As Boolean = False
    Public ProbeFileArm2_OK As Boolean = False
    Public ProbeFileNameArm1 As String = ""
    Public ProbeFileNameArm2 As String = ""
    Public ProbeFileNameArm1_Tactile As String = ""
    Public ProbeFileNameArm2_Tactile As String = ""
    Public LogFileCompleteName As String = ""

    Public EndMeasureCommand(10000) As Boolean
    Public ScanCommandCounter As Integer = 0
    Public ThereAreScanCommands As Boolean = False
    Public ThisIsTheFirstScanConverted As Boolean = True
    Public PartialConversion As Boolean = False
    Public MeasCylAdapt As Boolean = False
    Public IWantPCDMISVisible As Boolean = True
    Public PortableConversion As Boolean = False
    ''' <summary>
    ''' The running conversion's progress, set by ConversionService at the start of a run. The scan
    ''' steps report through it to the host's display; the form's default instance would be a new,
    ''' hidden form on the conversion thread.
    ''' </summary>
    Public RunProgress As IProgress(Of Services.ConversionProgress) = Nothing
    ''' <summary>
    ''' Drops the references in order: commands and windows first, then the part programs, and the
    ''' application last. Nothing is left pointing into a program once PCDApp is Nothing. The shared
    ''' counter ct1 is reused for the loops and ends past the array bounds.
    ''' </summary>
    Public Sub DestroyPCDMISObjects()
        CMDs1 = Nothing
        CMDs2 = Nothing
        Cmd1 = Nothing
        Cmd2 = Nothing
        Cmd3 = Nothing
        CMD_Start_GRP = Nothing
        CMD_End_GRP = Nothing
        LabelPartialCmd = Nothing
        ct1 = 0
        ' Visits indexes 0 to 10000 inclusive, the array's full range. A larger limit would throw
        ' IndexOutOfRangeException.
        Do Until ct1 > 10000
            ScanCommand(ct1) = Nothing
            ct1 = ct1 + 1
        Loop
        ct1 = 0
        Do Until ct1 > 1000
            CmdMemory(ct1) = Nothing
            ct1 = ct1 + 1
        Loop
        PartProgram1Units = 0
        PCD_CW1 = Nothing
        PCD_CW2 = Nothing
        PCD_EW1 = Nothing
        PCD_EW2 = Nothing
        PCD_RW1 = Nothing
        PCD_RW2 = Nothing
        PCDPPDummy = Nothing
        PCDPP1 = Nothing
        PCDPP2 = Nothing
        PCDPPs = Nothing
        PCDApp = Nothing

    End Sub
    ''' <summary>
    ''' Each product release gets its 32-bit path at one index and its 64-bit path at the next.
    ''' Entries from index 18 on hold only a 64-bit path. Older releases sit under one vendor node
    ''' and newer ones under another.
    ''' </summary>
    Public Sub DefineKeys()
        KeyToRead(1) = "SOFTWARE\Wow6432Node\WAI\PC-DMIS\2013 MR1\PLUGINS\Release\32-bit"
        KeyToOpen(1) = KeyToRead(1) & "\PluginsLocation"
        KeyToRead(2) = "SOFTWARE\Wow6432Node\WAI\PC-DMIS\2013 MR1\PLUGINS\Release\64-bit"
        KeyToOpen(2) = KeyToRead(2) & "\PluginsLocation"

        'pcdmis 2014
        KeyToRead(3) = "SOFTWARE\Wow6432Node\WAI\PC-DMIS\2014\PLUGINS\Release\32-bit"
        KeyToOpen(3) = KeyToRead(3) & "\PluginsLocation"
        KeyToRead(4) = "SOFTWARE\Wow6432Node\WAI\PC-DMIS\2014\PLUGINS\Release\64-bit"
        KeyToOpen(4) = KeyToRead(4) & "\PluginsLocation"

        'PCDMIS 2014.1
        KeyToRead(5) = "SOFTWARE\Wow6432Node\WAI\PC-DMIS\2014.1\PLUGINS\Release\32-bit"
        KeyToOpen(5) = KeyToRead(5) & "\PluginsLocation"
        KeyToRead(6) = "SOFTWARE\Wow6432Node\WAI\PC-DMIS\2014.1\PLUGINS\Release\64-bit"
        KeyToOpen(6) = KeyToRead(6) & "\PluginsLocation"

        'pcdmis 2015.0
        KeyToRead(7) = "SOFTWARE\Wow6432Node\WAI\PC-DMIS\2015.0\PLUGINS\Release\32-bit"
        KeyToOpen(7) = KeyToRead(7) & "\PluginsLocation"
        KeyToRead(8) = "SOFTWARE\Wow6432Node\WAI\PC-DMIS\2015.0\PLUGINS\Release\64-bit"
        KeyToOpen(8) = KeyToRead(8) & "\PluginsLocation"

        'pcdmis 2015.1
        KeyToRead(9) = "SOFTWARE\Wow6432Node\WAI\PC-DMIS\2015.1\PLUGINS\Release\32-bit"
        KeyToOpen(9) = KeyToRead(9) & "\PluginsLocation"
        KeyToRead(10) = "SOFTWARE\Wow6432Node\WAI\PC-DMIS\2015.1\PLUGINS\Release\64-bit"
        KeyToOpen(10) = KeyToRead(10) & "\PluginsLocation"

        'pcdmis 2016.0
        KeyToRead(11) = "SOFTWARE\Wow6432Node\Hexagon\PC-DMIS\2016.0\PLUGINS\Release\32-bit"
        KeyToOpen(11) = KeyToRead(11) & "\PluginsLocation"
        KeyToRead(12) = "SOFTWARE\Wow6432Node\Hexagon\PC-DMIS\2016.0\PLUGINS\Release\64-bit"
        KeyToOpen(12) = KeyToRead(12) & "\PluginsLocation"

        'pcdmis 2017 R1
        KeyToRead(13) = "SOFTWARE\Wow6432Node\Hexagon\PC-DMIS\2017 R1\PLUGINS\Release\32-bit"
        KeyToOpen(13) = KeyToRead(13) & "\PluginsLocation"
        KeyToRead(14) = "SOFTWARE\Wow6432Node\Hexagon\PC-DMIS\2017 R1\PLUGINS\Release\64-bit"
        KeyToOpen(14) = KeyToRead(14) & "\PluginsLocation"

        'pcdmis 2017 R2
        KeyToRead(15) = "SOFTWARE\Wow6432Node\Hexagon\PC-DMIS\2017 R2\PLUGINS\Release\32-bit"
        KeyToOpen(15) = KeyToRead(15) & "\PluginsLocation"
        KeyToRead(16) = "SOFTWARE\Wow6432Node\Hexagon\PC-DMIS\2017 R2\PLUGINS\Release\64-bit"
        KeyToOpen(16) = KeyToRead(16) & "\PluginsLocation"

        'pcdmis 2018 R1
        KeyToRead(18) = "SOFTWARE\Wow6432Node\Hexagon\PC-DMIS\2018 R1\PLUGINS\Release\64-bit"
        KeyToOpen(18) = KeyToRead(18) & "\PluginsLocation"

        'pcdmis 2018 R2
        KeyToRead(19) = "SOFTWARE\Wow6432Node\Hexagon\PC-DMIS\2018 R2\PLUGINS\Release\64-bit"
        KeyToOpen(19) = KeyToRead(19) & "\PluginsLocation"


    End Sub
    ''' <summary>
    ''' Reports through ErrorCloudLabel whether the source command list has a command labelled
    ''' CLOUD. The flag is True only when the lookup returns Nothing. If the lookup throws, a
    ''' warning box is shown and the flag stays False, because it was reset first.
    ''' </summary>
    Public Sub VerifyCloudLabel(ByRef ErrorCloudLabel As Boolean)
        Dim MethodName As String = $"{ConstClassName} - {NameOf(VerifyCloudLabel)}"
        Try
            ErrorCloudLabel = False
            CMDCloud = CMDs1.Item("CLOUD")


            If CMDCloud Is Nothing Then
                ErrorCloudLabel = True
            Else
                ' Only the command's existence matters, so the reference is released at once.
                CMDCloud = Nothing
            End If
            Trace.WriteLine($"{MethodName} - ErrorCloudLabel = {ErrorCloudLabel}")

        Catch ex As Exception
            MessageBox.Show(ex.Message, MethodName, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try
    End Sub

    ''' <summary>
    ''' Creates a command of the source command's type in the target and takes the target's last
    ''' command as that new command. It then copies both status radio fields across as text. Their
    ''' success flags land in RetVal and are not checked.
    ''' </summary>
    Public Sub CasoAlignmentRotateOffset()
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_STAT_1_RADIO, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_STAT_1_RADIO, 0)
        InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_STAT_2_RADIO, 0)
        RetVal = Cmd2.PutText(InVal, ENUM_FIELD_TYPES.FT_STAT_2_RADIO, 0)
    End Sub
    ''' <summary>
    ''' Copies how an alignment is recalled. If the source names an external alignment, the external
    ''' ID and file ID are copied, and LastAlignmentID becomes the new command's own ID. Otherwise
    ''' the InitID is copied and becomes LastAlignmentID, so the stored value differs in kind
    ''' between the two branches.
    ''' </summary>
    Public Sub CasoRecallAlign()
        CMDs2.Add(Cmd1.Type, True)
        Cmd2 = CMDs2.LastCommand
        If Not (Cmd1.AlignmentCommand.ExternalID = "") Then
            Cmd2.AlignmentCommand.ExternalID = Cmd1.AlignmentCommand.ExternalID
            Cmd2.AlignmentCommand.ExternalFileID = Cmd1.AlignmentCommand.ExternalFileID
            LastAlignmentID = Cmd2.ID
            Exit Sub
        Else
            Cmd2.AlignmentCommand.InitID = Cmd1.AlignmentCommand.InitID
            LastAlignmentID = Cmd2.AlignmentCommand.InitID
        End If
    End Sub

    ''' <summary>
    ''' The new move is read from CurrentCommand rather than LastCommand. It is returned through
    ''' InsertionPointAfterMove so the caller can place the next command after it. DoEvents lets
    ''' pending window messages run between automation calls.
    ''' </summary>
    Public Sub CasoMachineMovesInsideAScan(ByRef InsertionPointAfterMove As Command)
        CMDs2.Add(Cmd1.Type, True)
        Dim NewMove As Command = CMDs2.CurrentCommand
        System.Windows.Forms.Application.DoEvents()
        ' Plain and point moves copy their coordinates directly. Compare the text-field copy used
        ' for the other move type below.
        If Cmd1.Type = DMIS_CMDS.CMD_MOVE Or Cmd1.Type = DMIS_CMDS.CMD_MOVEPOINT Then 'PC-DMIS 26XY,154XYZ moves
            NewMove.MoveCommand.XYZ = Cmd1.MoveCommand.XYZ
        End If
        If Cmd1.Type = DMIS_CMDS.CMD_MOVEPOINTCPLATE Then 'PC-DMIS 179 moves
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_X_AXIS, 0)
            RetVal = NewMove.PutText(InVal, ENUM_FIELD_TYPES.FT_X_AXIS, 0)
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_Y_AXIS, 0)
            RetVal = NewMove.PutText(InVal, ENUM_FIELD_TYPES.FT_Y_AXIS, 0)
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_Z_AXIS, 0)
            RetVal = NewMove.PutText(InVal, ENUM_FIELD_TYPES.FT_Z_AXIS, 0)
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_RADIO_MOVE_POINTS, 0)
            System.Windows.Forms.Application.DoEvents()

            ' With a C axis present, "C0" is appended to the copied move-points text. For example,
            ' source text T is written as T & "C0".
            If CAxisPresent = False Then
                RetVal = NewMove.PutText(InVal, ENUM_FIELD_TYPES.FT_RADIO_MOVE_POINTS, 0)
            Else
                RetVal = NewMove.PutText(InVal & "C0", ENUM_FIELD_TYPES.FT_RADIO_MOVE_POINTS, 0)
            End If

        End If
        ' Both arm flags are checked separately, so a move can be tagged for the master arm, the
        ' slave arm, or both.
        If Cmd1.MasterArm Then NewMove.SetMasterArm()
        If Cmd1.SlaveArm Then NewMove.SetSlaveArm()
        InsertionPointAfterMove = NewMove
    End Sub
    ''' <summary>
    ''' Copies a rotary table move only when no C axis is present. Otherwise no command is added and
    ''' a warning citing source line Counter is recorded. In that case InsertionPointAfterMove keeps
    ''' the value it came in with.
    ''' </summary>
    Public Sub CasoRotABInsdideAScan(ByRef InsertionPointAfterMove As Command)
        If CAxisPresent = False Then
            CMDs2.Add(Cmd1.Type, True)
            Dim RotABMove As Command = CMDs2.CurrentCommand
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_ROT_TABLE_DOUBLE, 0)
            RetVal = RotABMove.PutText(InVal, ENUM_FIELD_TYPES.FT_ROT_TABLE_DOUBLE, 0)
            System.Windows.Forms.Application.DoEvents()
            InVal = Cmd1.GetText(ENUM_FIELD_TYPES.FT_ROT_SOLUTION_STRING, 0)
            RetVal = RotABMove.PutText(InVal, ENUM_FIELD_TYPES.FT_ROT_SOLUTION_STRING, 0)
            If Cmd1.MasterArm Then RotABMove.SetMasterArm()
            If Cmd1.SlaveArm Then RotABMove.SetSlaveArm()
            InsertionPointAfterMove = RotABMove
        Else
            System.Windows.Forms.Application.DoEvents()
            Services.ConversionContext.Diagnostics.RecordWarning("ROTARY TABLE MOVE statement ignored since CW43 is present. Source PP Line = " & Counter)
        End If
    End Sub

    ''' <summary>
    ''' Moves Cmd1 into the target through the clipboard. Each program is made active before its
    ''' edit window is used, and the insertion point is set before pasting so the pasted text lands
    ''' after the last command. PCD_EW1 and PCD_EW2 must already belong to the two programs. The
    ''' clipboard is emptied afterwards, losing whatever it held before.
    ''' </summary>
    Public Sub CasoCopyPaste_1()
        PCDApp.ActivePartProgram = PCDPP1
        PCDPP1.EditWindow.SummaryMode()
        PCDPP1.EditWindow.CommandMode()
        CMDs1.SetCurrentCommand(Cmd1)
        PCD_EW1.SelectCommand()
        PCD_EW1.CopySelectedToClipboard()
        PCDApp.ActivePartProgram = PCDPP2
        CMDs2.InsertionPointAfter(CMDs2.LastCommand())
        PCD_EW2.PasteFromClipboard()
        Cmd2 = CMDs2.LastCommand()
        Clipboard.Clear()
    End Sub


    ''' <summary>
    ''' Finds the two ends of a cylinder: the nominal center plus and minus half the theoretical
    ''' length along the orientation vector. It reports which end lies nearer the first nominal hit.
    ''' Example: center (0,0,0), orientation (0,0,1) and length 20 give ends (0,0,10) and (0,0,-10).
    ''' A first hit at z=8 gives distances 2 and 18, so the result is 1. A tie also gives 1.
    ''' </summary>
    Public Sub CalculateNewCylinderNominal(InputCmd As Command, ByRef NewX1 As Double, ByRef NewY1 As Double,
                                           ByRef NewZ1 As Double, ByRef NewX2 As Double, ByRef NewY2 As Double,
                                           ByRef NewZ2 As Double, ByRef EstimatedBestSolution As Integer)
        Dim Xa, Ya, Za, Xb, Yb, Zb, Length As Double
        Xa = 0
        Ya = 0
        Za = 0
        Xb = 0
        Yb = 0
        Zb = 0
        InputCmd.FeatureCommand.GetPoint(FPOINT_TYPES.ptCenter, FDATA_DATASET.FD_NOMINAL, Xa, Ya, Za)
        InputCmd.FeatureCommand.GetPoint(FPOINT_TYPES.FPT_ORIENT, FDATA_DATASET.FD_NOMINAL, Xb,
                                                          Yb, Zb)
        Length = InputCmd.FeatureCommand.TheoLength / 2

        ' The ends are a half-length from the center only when the orientation vector has unit
        ' length. Otherwise they scale with that vector's length.
        NewX1 = Xa + (Xb * Length)
        NewY1 = Ya + (Yb * Length)
        NewZ1 = Za + (Zb * Length)

        NewX2 = Xa - (Xb * Length)
        NewY2 = Ya - (Yb * Length)
        NewZ2 = Za - (Zb * Length)

        Dim Distance1, Distance2, XA1, YA1, ZA1, HitXb, HitYb, HitZb As Double
        ' Hits are numbered from 1, so NumHits is the last hit. Both are read in the current
        ' alignment of the command's parent list, which must be a Commands collection.
        Dim H1 As PointData = InputCmd.FeatureCommand.GetHit(1, FHITDATA_TYPES.FHT_PROBE_XYZ, FDATA_DATASET.FD_NOMINAL, FDATA_COORDSYS.COORD_SYS_ALIGN, CType(InputCmd.Parent, Commands).CurrentAlignment.ID, ENUM_PLANE_TYPE.PLANE_All)
        Dim H2 As PointData = InputCmd.FeatureCommand.GetHit(InputCmd.FeatureCommand.NumHits, FHITDATA_TYPES.FHT_PROBE_XYZ, FDATA_DATASET.FD_NOMINAL, FDATA_COORDSYS.COORD_SYS_ALIGN, CType(InputCmd.Parent, Commands).CurrentAlignment.ID, ENUM_PLANE_TYPE.PLANE_All)
        XA1 = H1.X
        YA1 = H1.Y
        ZA1 = H1.Z

        HitXb = H2.X
        HitYb = H2.Y
        HitZb = H2.Z

        Distance1 = Math.Sqrt((NewX1 - XA1) ^ 2 + (NewY1 - YA1) ^ 2 + (NewZ1 - ZA1) ^ 2)
        Distance2 = Math.Sqrt((NewX2 - XA1) ^ 2 + (NewY2 - YA1) ^ 2 + (NewZ2 - ZA1) ^ 2)
        If Distance1 <= Distance2 Then
            EstimatedBestSolution = 1
        Else
            EstimatedBestSolution = 2
        End If
    End Sub

    ''' <summary>
    ''' Values go to PC-DMIS as text through CStr and come back through CDbl, both in the current
    ''' culture, while PC-DMIS writes numbers with a decimal point. The point is made the decimal
    ''' separator here, also for threads started later, such as the conversion's own thread.
    ''' </summary>
    Public Sub ChangeRegionalSettings()
        ' The current culture is cloned to get a writable copy before its separators are changed.
        Dim culture = CType(Globalization.CultureInfo.CurrentCulture.Clone(), Globalization.CultureInfo)
        culture.NumberFormat.NumberDecimalSeparator = "."
        ' Setting the comma as group separator keeps it distinct from the decimal point. Under
        ' this culture, CDbl("1,234.5") gives 1234.5.
        culture.NumberFormat.NumberGroupSeparator = ","
        Threading.Thread.CurrentThread.CurrentCulture = culture
        ' Sets the culture for the current thread now, and for threads created later through
        ' DefaultThreadCurrentCulture.
        Globalization.CultureInfo.DefaultThreadCurrentCulture = culture
    End Sub

End Module
