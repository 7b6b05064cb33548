' Builds a new PCDLRN scan command from an existing one and fills its header with fixed manual,
' trigger-mode laser settings. The method writes to shared module state: it sets
' PCDPP2.CurrentArm, adds to CMDs2, keeps the result in Cmd2 and leaves the last PutText status in
' RetVal. Text values are chosen by strPCDMISLanguage, and only "EN" and "ES" are handled; any
' other value leaves those fields unwritten. The Task.Yield calls split the field writes into
' batches so the caller can resume between them.
Imports GeometricTools.InscribedCircle2D
Imports System.Linq.Expressions
Imports System.Reflection
Imports System.Text.Json
Imports System.Windows.Forms.DataGridView
Imports GeometricTools
Imports LaserConverter.FilterResults
Imports Microsoft.Win32



Partial Module Procedures

    Public Async Function CreateScanAsScan_Header(NewScan As PCDLRN.Command) As Task

        ' MasterArm is checked first, so it wins if both flags are set; with neither set,
        ' CurrentArm keeps its previous value.
        If NewScan.MasterArm Then
            PCDPP2.CurrentArm = 1
        ElseIf NewScan.SlaveArm Then
            PCDPP2.CurrentArm = 2
        End If

        ' A standalone basic scan gets the generic SCAN type; otherwise the new command copies the
        ' source scan's type.
        If ThisIsABasicScanAlone Then
            CMDs2.Add(PCDLRN.OBTYPE.SCAN, True)
        Else
            CMDs2.Add(NewScan.Type, True)
        End If

        ' Cmd2 is taken as the command the Add just appended, and every write below goes to it.
        Cmd2 = CMDs2.LastCommand

        Await Task.Yield()

        ' The source ID gets a suffix, e.g. "SCN1" becomes "SCN1_MOTION" in EN.
        InVal = NewScan.GetText(PCDLRN.ENUM_FIELD_TYPES.CMD_PART_TEXT)
        If (strPCDMISLanguage = "EN") Then RetVal = Cmd2.PutText(InVal & "_MOTION", PCDLRN.ENUM_FIELD_TYPES.CMD_PART_TEXT)
        If (strPCDMISLanguage = "ES") Then RetVal = Cmd2.PutText(InVal & "_MOVIMIENTO", PCDLRN.ENUM_FIELD_TYPES.CMD_PART_TEXT)

        InVal = NewScan.GetText(PCDLRN.ENUM_FIELD_TYPES.SCAN_STYLE)
        If (strPCDMISLanguage = "EN") Then RetVal = Cmd2.PutText("FREEFORM", PCDLRN.ENUM_FIELD_TYPES.SCAN_STYLE)
        If (strPCDMISLanguage = "ES") Then RetVal = Cmd2.PutText("FORMALIBRE", PCDLRN.ENUM_FIELD_TYPES.SCAN_STYLE)

        ' The point cloud name is written only once PointCloudCreated is set.
        If (PointCloudCreated = True) Then RetVal = Cmd2.PutText(NewPointCloudName, PCDLRN.ENUM_FIELD_TYPES.CMD_3A_FIELD)

        Await Task.Yield()

        Cmd2.ScanCommand.OperationMode = PCDLRN.BSCANOPMODE_ENUM.BSOP_MANUAL
        Cmd2.ScanCommand.NominalMode = PCDLRN.BSCANNMODE_ENUM.BSNM_TRIGGER

        RetVal = Cmd2.PutText("NO", PCDLRN.ENUM_FIELD_TYPES.CENTER_MACHINE_CRCOMP)
        RetVal = Cmd2.PutText("NO", PCDLRN.ENUM_FIELD_TYPES.CMD_TIP_CHANGE)
        ' Probe T and R vectors are both set to (0, 0, 1).
        RetVal = Cmd2.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PIT_T_PROBE_XAXIS)

        RetVal = Cmd2.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PIT_T_PROBE_YAXIS)
        RetVal = Cmd2.PutText("1", PCDLRN.ENUM_FIELD_TYPES.PIT_T_PROBE_ZAXIS)

        Await Task.Yield()

        RetVal = Cmd2.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PIT_R_PROBE_IAXIS)
        RetVal = Cmd2.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PIT_R_PROBE_JAXIS)
        RetVal = Cmd2.PutText("1", PCDLRN.ENUM_FIELD_TYPES.PIT_R_PROBE_KAXIS)

        RetVal = Cmd2.PutText("0", PCDLRN.ENUM_FIELD_TYPES.VECTOR_A_XCOMP, 1)
        RetVal = Cmd2.PutText("0", PCDLRN.ENUM_FIELD_TYPES.VECTOR_A_YCOMP, 1)
        RetVal = Cmd2.PutText("0", PCDLRN.ENUM_FIELD_TYPES.VECTOR_A_ZCOMP, 1)

        RetVal = Cmd2.PutText("3B", PCDLRN.ENUM_FIELD_TYPES.LASER_MFGR)
        RetVal = Cmd2.PutText("NORMAL", PCDLRN.ENUM_FIELD_TYPES.LASER_OP_MODE)

        RetVal = Cmd2.PutText("10", PCDLRN.ENUM_FIELD_TYPES.LASER_START_DELAY)

        Await Task.Yield()

        If (strPCDMISLanguage = "ES") Then RetVal = Cmd2.PutText("DES", PCDLRN.ENUM_FIELD_TYPES.INSP_ANG_AUTO_CH)
        If (strPCDMISLanguage = "EN") Then RetVal = Cmd2.PutText("OFF", PCDLRN.ENUM_FIELD_TYPES.INSP_ANG_AUTO_CH)
        If (strPCDMISLanguage = "ES") Then RetVal = Cmd2.PutText("Desactivado", PCDLRN.ENUM_FIELD_TYPES.PIT_SLANT_ANGLE_COMP)
        If (strPCDMISLanguage = "EN") Then RetVal = Cmd2.PutText("Disabled", PCDLRN.ENUM_FIELD_TYPES.PIT_SLANT_ANGLE_COMP)

        RetVal = Cmd2.PutText("100", PCDLRN.ENUM_FIELD_TYPES.AUTO_PROBE_SAFE_CLMD)
        RetVal = Cmd2.PutText("0", PCDLRN.ENUM_FIELD_TYPES.PROBE_LENGTH_STANDOFF)
        RetVal = Cmd2.PutText("0", PCDLRN.ENUM_FIELD_TYPES.CMD_RELATIVE_CHECK)
        RetVal = Cmd2.PutText("100", PCDLRN.ENUM_FIELD_TYPES.CENTERLINE_DEVIATION_CHECK)

        ' Manual operation mode is set again after all the field writes.
        Cmd2.ScanCommand.OperationMode = PCDLRN.BSCANOPMODE_ENUM.BSOP_MANUAL

    End Function
End Module
