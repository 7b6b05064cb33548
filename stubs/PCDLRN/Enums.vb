' Plain stand-in for the enumerations of PC-DMIS's automation library PCDLRN, written from the
' program's callers: only the members src/ names. The values are the stand-in's own:
' - a member carries a number when the program's own code treats that number as the same thing
'   (written next to the member with the code that shows it);
' - every other member has a value that no number the program writes (CType(n, ...), Case n,
'   Add(n, ...)) uses, so such a number never meets a named member by accident.
' An enumeration needs one member; where the code names none, it has Unspecified = 0.

Namespace PCDLRN

    ''' <summary>Command types (Command.Type, Commands.Add).</summary>
    Public Enum OBTYPE
        ' Alignment start: CasoAlignment1 keeps LastAlignmentID only for source type 1, and the
        ' destination loader's to-memory handling looks for this type.
        PCD_ALIGNMENT = 1
        ' Tip: ConversionService Case 60 and PartProgramTipDetector (type 60) read the tip.
        PCD_TIP_COMMAND = 60
        ' Load probe: ConversionService Case 61 reads LoadProbeCommand.FileName.
        PCD_LOAD_PROBE_COMMAND = 61
        ' Comment: type 170 is added and filled through CommentCommand everywhere.
        PCD_COMMENT_COMMAND = 170
        otComment = 170
        PCDCOMMENT = 170
        PCD_OB_COMMENT = 170
        ' CasoMeasuredPlaneLineSet: type 204 -> line, 207 -> plane, 210 -> set.
        MeasureLine = 204
        MeasurePlane = 207
        MeasureSet = 210
        ' Scan: a basic scan alone gets "a type 211 command before the scan" (Procedures.ScansOnTop).
        SCAN = 211
        ' Groups: ExpandAllCollapsedGroups expands type 752; Case 752, 753 copies both.
        GROUP = 752
        ENDGROUP = 753
        ' Features the converter creates, with no number in the code (inside the feature range).
        otCircle = 640
        otCyl = 641
        otBallDiam = 642
        otCone = 643
        otSlot = 644
        otPoint = 645
        POINT = 646
        PC_CURVE_DATASET = 647
        PC_SLOT_DATASET = 648
        ' Other commands with no number in the code.
        PCD_DRAFT_CHANGE_COMMAND = 5001
        PCD_DEFINE_ACCELERATION_COMMAND = 5002
        PCD_DEFINE_SPEED_COMMAND = 5003
        PCD_SPECIFY_SPEED_COMMAND = 5004
        PCD_GOTO_COMMAND = 5005
        PCD_SET_NEXT_CMD_BOTHARMS = 5006
        PCD_TEXTCONTROL = 5007
        PCD_OB_AUTOPOINTCLOUD = 5008
        MEndInvisibleMode = 5009
        CMD_DWGVIEW_PL2L = 5010
        CMD_DWGVIEW_PL3D = 5011
        CMD_DWGVIEW_VWS = 5012
        CMD_DWGVIEW_PL2C = 5013
        CMD_DWGVIEW_VWC = 5014
    End Enum

    ''' <summary>Command types the code compares with Command.Type (Procedures.RoundFeaturesFromMeasured).</summary>
    Public Enum ICommandType
        ' ConversionService sends Case 202, 203, 205, 206, 208, 209 to
        ' CasoRoundFeaturesFromMeasured, which tests these six members: they take those numbers,
        ' in the order both are written.
        ctLaserCircle = 202
        ctLaserCylinder = 203
        ctLaserCornerRadius = 205
        ctLaserCone = 206
        ctLaserSlot = 208
        ctLaserPoint = 209
        ctLaserStud = 650
    End Enum

    ''' <summary>Command types the code compares with Command.Type (Procedures.Helpers).</summary>
    Public Enum PCDLRN_CMD_TYPES
        ' ConversionService Case 213 is the end-measure command that follows a scan.
        PCD_END_MEAS_STEP = 213
        PCD_SCAN_CONE = 651
        PCD_SCAN_CIRCLE = 652
    End Enum

    ''' <summary>Machine motion command types (Procedures.MachineMotion, ConversionService.EntryPoints).</summary>
    Public Enum DMIS_CMDS
        ' Inside a scan, types 150 and 154 copy MoveCommand.XYZ, 162 copies the point and its axis
        ' text (+ "C0" with a C axis), 151 is the fourth move, 153 the rotary table move: the same
        ' handling CasoMachineMoves and CasoRotAB give these members.
        CMD_MOVE = 150
        CMD_CLEARPMOVEPOINT = 151
        CMD_MOVEROTAB = 153
        CMD_MOVEPOINT = 154
        CMD_MOVEPOINTCPLATE = 162
        CMD_CLEARPLANE = 5101
        CMD_MOVEWRISTOFFSET = 5102
        CMD_MOVEEXCLUSIVE = 5103
    End Enum

    ''' <summary>Only cast from numbers (193, 194) in the code.</summary>
    Public Enum ENUM_COMMAND_TYPES
        Unspecified = 0
    End Enum

    ''' <summary>Only imported in the code.</summary>
    Public Enum ENUM_CMD_TYPES
        Unspecified = 0
    End Enum

    ''' <summary>Part program units; the code only passes values through.</summary>
    Public Enum UNITTYPE
        Unspecified = 0
    End Enum

    ''' <summary>Comment kinds (CommentCommand.CommentType); the code also casts 3.</summary>
    Public Enum ENUM_PCD_COMMENT_TYPES
        otTrailingPartProgramComment = 101
        PCDCMT_STANDALONE = 102
        PCD_COMMENT_ALL = 103
        COMMENT_GENERAL = 104
        PCD_COMMENT_EXTERNAL_DOCUMENT = 105
    End Enum

    ''' <summary>Point kinds of FeatCmd.GetPoint/PutPoint; the code also casts 0 1 7 19 2002.</summary>
    Public Enum FPOINT_TYPES
        ' Procedures.RoundFeaturesFromMeasured copies ptCenter then ptVector exactly as CasoContacts copies points 0 and 1.
        ptCenter = 0
        ptVector = 1
        PCDLRN_FPTFROMTARGET = 3001
        PCD_COORD_BASE = 3002
        PCD_COORD_POINT1 = 3003
        FDATA_START = 3004
        FDATA_ORIGINALGEO = 3005
        FDATA_END = 3006
        FPT_IJK = 3007
        FPT_ORIENT = 3008
    End Enum

    ''' <summary>Data sets of FeatCmd.GetPoint/PutPoint; the code also casts 2 3 27.</summary>
    Public Enum FDATA_DATASET
        ' The nominal value goes to nominal and target and the measured one is copied alone:
        ' pdNominal, pdTarget, pdMeasured in Procedures.RoundFeaturesFromMeasured; 2, 27, 3 in CasoContacts.
        pdNominal = 2
        pdMeasured = 3
        pdTarget = 27
        PCDLRN_DS_3D = 3001
        PCD_DATASET_FEAT_NOM = 3002
        PCD_DATASET_FEAT_MEAS = 3003
        PCD_DATASET_CALC_VECT = 3004
        FD_NOMINAL = 3005
    End Enum

    ''' <summary>Hit data kind of FeatCmd.GetHit.</summary>
    Public Enum FHITDATA_TYPES
        FHT_PROBE_XYZ = 0
    End Enum

    ''' <summary>Coordinate system of FeatCmd.GetHit.</summary>
    Public Enum FDATA_COORDSYS
        COORD_SYS_ALIGN = 0
    End Enum

    ''' <summary>Plane of FeatCmd.GetHit.</summary>
    Public Enum ENUM_PLANE_TYPE
        PLANE_All = 0
    End Enum

    ''' <summary>Scan operation mode; the code also casts 500021.</summary>
    Public Enum BSCANOPMODE_ENUM
        BSOP_MANUAL = 1
    End Enum

    ''' <summary>Scan nominal mode; the code also casts 400002.</summary>
    Public Enum BSCANNMODE_ENUM
        BSNM_TRIGGER = 1
    End Enum

    ''' <summary>
    ''' Command fields (Command.GetText/PutText). The code writes most fields as numbers
    ''' (CType(n, ENUM_FIELD_TYPES), 2 to 946); the named members are numbered from 10001, apart
    ''' from these, which the code shows to be the same as a number:
    ''' PCD_FIELD_ACTIVE_TIP = 2 (PartProgramTipDetector reads field 2 of the tip exactly as the
    ''' destination loader reads PCD_FIELD_ACTIVE_TIP); FT_COMBOBOX = 136 (both close the group
    ''' start with "NO"); INP_n_COL = n (Procedures.PlaneLine copies INP_n_COL exactly as Procedures.BasicScanPoints
    ''' copies field n).
    ''' </summary>
    Public Enum ENUM_FIELD_TYPES
        AUTO_PROBE_SAFE_CLMD = 10001
        CENTERLINE_DEVIATION_CHECK = 10002
        CENTER_MACHINE_CRCOMP = 10003
        CMD_3A_FIELD = 10004
        CMD_PART_TEXT = 10005
        CMD_RELATIVE_CHECK = 10006
        CMD_TIP_CHANGE = 10007
        FIELD_ALT_REF_VECTOR = 10008
        FIELD_ASSOCIATED_SURFACE = 10009
        FIELD_ASSOC_SURF_MODIFIERS = 10010
        FIELD_CLIPPING_TOLERANCE = 10011
        FIELD_DEFINED_BY = 10012
        FIELD_GUIDE_VECTOR = 10013
        FIELD_HIGHEST_THRESHOLD = 10014
        FIELD_HITS_PER_INCH = 10015
        FIELD_INNER_TEXT = 10016
        FIELD_PRIMARY_REF_VECTOR = 10017
        FIELD_REFERENCE = 10018
        FIELD_SCAN_DIRECTION = 10019
        FIELD_SCAN_STEP_INTERVAL = 10020
        FIELD_SINGLE_EXT_ELEM = 10021
        FIELD_TEMPERATURE_COMP_BASE = 10022
        FIELD_TEMPERATURE_COMP_COEFF = 10023
        FIELD_USER_DEFINED_COLOR = 10024
        FT_ALIGNMENT = 10025
        FT_COMBOBOX = 136
        FT_CPLA_ACTIVE_X = 10026
        FT_CPLA_ACTIVE_Y = 10027
        FT_ITEM = 10028
        FT_MODE = 10029
        FT_PM_A = 10030
        FT_PM_ACCE = 10031
        FT_PM_DECE = 10032
        FT_PM_EXCLI = 10033
        FT_PM_EXCLI2 = 10034
        FT_PM_EXCLJ1 = 10035
        FT_PM_EXCLJ12 = 10036
        FT_PM_EXCLK1 = 10037
        FT_PM_EXCLK12 = 10038
        FT_PM_ROTY = 10039
        FT_PM_ROTZ = 10040
        FT_PM_SYNC = 10041
        FT_PM_WRIST_ANGLE = 10042
        FT_PM_WRIST_CONTROL = 10043
        FT_PM_X = 10044
        FT_PM_XYZ_MODE = 10045
        FT_PM_Y = 10046
        FT_PM_Z = 10047
        FT_RADIO_MOVE_POINTS = 10048
        FT_RECALL = 10049
        FT_ROT_SOLUTION_STRING = 10050
        FT_ROT_TABLE_DOUBLE = 10051
        FT_STAT_1_RADIO = 10052
        FT_STAT_2_RADIO = 10053
        FT_STRING = 10054
        FT_X_AXIS = 10055
        FT_Y_AXIS = 10056
        FT_Z_AXIS = 10057
        INP_131_COL = 131
        INP_136_COL = 136
        INP_16_COL = 16
        INP_17_COL = 17
        INP_18_COL = 18
        INP_19_COL = 19
        INP_20_COL = 20
        INP_21_COL = 21
        INP_22_COL = 22
        INP_23_COL = 23
        INP_24_COL = 24
        INP_25_COL = 25
        INP_26_COL = 26
        INP_27_COL = 27
        INP_31_COL = 31
        INP_32_COL = 32
        INP_33_COL = 33
        INP_3_COL = 3
        INP_41_COL = 41
        INP_43_COL = 43
        INP_524_COL = 524
        INP_525_COL = 525
        INP_526_COL = 526
        INP_555_COL = 555
        INP_559_COL = 559
        INP_603_COL = 603
        INP_604_COL = 604
        INP_614_COL = 614
        INP_615_COL = 615
        INP_70_COL = 70
        INP_71_COL = 71
        INP_77_COL = 77
        INP_7_COL = 7
        INP_855_COL = 855
        INP_865_COL = 865
        INP_899_COL = 899
        INP_8_COL = 8
        INP_900_COL = 900
        INP_9_COL = 9
        INSP_ANG_AUTO_CH = 10058
        LASER_MFGR = 10059
        LASER_OP_MODE = 10060
        LASER_START_DELAY = 10061
        PCDLRN_FIELD_ADD_CLOUD_BUFFER = 10062
        PCDLRN_FIELD_APD = 10063
        PCDLRN_FIELD_CPEXT = 10064
        PCDLRN_FIELD_CPINT = 10065
        PCDLRN_FIELD_HC = 10066
        PCDLRN_FIELD_MD = 10067
        PCDLRN_FIELD_NP = 10068
        PCDLRN_FIELD_OPP_SIDE = 10069
        PCDLRN_FIELD_SAMPLE_DIST = 10070
        PCDLRN_FIELD_SET_FIT = 10071
        PCDLRN_FIELD_VC = 10072
        PCD_COORD_THICKNESS_DELTA = 10073
        PCD_DIST_PART_SENSOR = 10074
        PCD_FIELD_ACCELERATION = 10075
        PCD_FIELD_ACTIVE_TIP = 2
        PCD_FIELD_ATTR_FILENAME = 10076
        PCD_FIELD_EXPANDED = 10077
        PCD_FIELD_MM_PER_SEC = 10078
        PCD_FIELD_NAME_DMIS_STRINGS = 10079
        PCD_FIELD_ON_ERROR_MATCH = 10080
        PCD_FIELD_TACTILE_SPEED = 10081
        PCD_FIELD_TACT_SPEED_TIMES_MMS = 10082
        PCD_FIELD_TO_MEMORY = 10083
        PCD_FUDGE_FACTOR = 10084
        PCD_KBIF_FEAT_OPSTR = 10085
        PCD_LMEAS_OPTIMIZE_STR = 10086
        PCD_LOLM_DIST = 10087
        PCD_LSR_CONVERTED_FEAT = 10088
        PCD_LSR_MAJOR_AXIS = 10089
        PCD_LSR_MINOR_AXIS = 10090
        PCD_LSR_POWR = 10091
        PCD_LSR_PROFILE_TYPE = 10092
        PCD_LSR_TVALUE = 10093
        PCD_LTHOLE_SPDVALUE = 10094
        PCD_NORMAL_VECT = 10095
        PCD_OBJ_EMIT_BATCH_NUMBER = 10096
        PCD_OBJ_II = 10097
        PCD_OBJ_JJ = 10098
        PCD_OBJ_KK = 10099
        PCD_OBJ_NAME = 10100
        PCD_ONERROR_GO_ENABLE = 10101
        PCD_PLNTHICK = 10102
        PIT_R_PROBE_IAXIS = 10103
        PIT_R_PROBE_JAXIS = 10104
        PIT_R_PROBE_KAXIS = 10105
        PIT_SLANT_ANGLE_COMP = 10106
        PIT_T_PROBE_XAXIS = 10107
        PIT_T_PROBE_YAXIS = 10108
        PIT_T_PROBE_ZAXIS = 10109
        PROBE_LENGTH_STANDOFF = 10110
        SCAN_STYLE = 10111
        VAL_COLLECT_CENTER_PT_X = 10112
        VAL_COLLECT_CENTER_PT_Y = 10113
        VAL_COLLECT_CENTER_PT_Z = 10114
        VAL_DIMENSION_X = 10115
        VAL_DIMENSION_Y = 10116
        VAL_DIMENSION_Z = 10117
        VAL_GLOBAL_PT_X = 10118
        VAL_GLOBAL_PT_Y = 10119
        VAL_GLOBAL_PT_Z = 10120
        VAL_GLOBAL_PT_i = 10121
        VAL_GLOBAL_PT_j = 10122
        VAL_GLOBAL_PT_k = 10123
        VAL_I_VECTOR = 10124
        VAL_J_VECTOR = 10125
        VAL_K_VECTOR = 10126
        VAL_OBTYPE = 10127
        VAL_SCAN_BASE_QX = 10128
        VAL_SCAN_BASE_QY = 10129
        VAL_SCAN_BASE_QZ = 10130
        VECTOR_A_XCOMP = 10131
        VECTOR_A_YCOMP = 10132
        VECTOR_A_ZCOMP = 10133
        VIS_GROUP = 10134
        ftCIRCLE_CYL_AUTO = 10135
        ftCYLINDER_CONE_QUESTION = 10136
        ftFEATURE_TYPE = 10137
        ftFEAT_MEAS = 10138
        ftFEAT_NOMINAL = 10139
        ftFOUND_ITEM_SCANPOINTI = 10140
        ftFOUND_ITEM_THEO_SURF_POINT_I = 10141
        ftLASER_CLIPPING_SIZE = 10142
        ftLASER_CLIP_SPEED = 10143
        ftLASER_POINTCLOUD_NAME = 10144
        ftLASER_SCAN_INTERVAL = 10145
        ftLASER_SETT_SCAN_ROW_OFFSET = 10146
        ftNUM_PROBES_CIRCLE = 10147
        ftOFFSET_START_OF_MEAS = 10148
        ftPERCENTAGE_MEAS_CIRCLE_CYL = 10149
        ftPERCENTAGE_MEAS_CONE_END_OFFSET = 10150
        ftPERCENTAGE_MEAS_CONE_START_OFFSET = 10151
        ftPLANE_STATE = 10152
        ftRND_ANGLE1 = 10153
        ftRND_ANGLE2 = 10154
        ftSURFACE_VECTOR_COMP_NORMAL_J = 10155
        ftSURFACE_VECTOR_MEASURED_I = 10156
        ftSURFACE_VECTOR_MEASURED_J = 10157
        ftSURFACE_VECTOR_MEASURED_K = 10158
        ftSURFACE_VECTOR_NOM_I = 10159
        ftSURFACE_VECTOR_NOM_J = 10160
        ftSURFACE_VECTOR_NOM_K = 10161
        ftTHICKNESS_TEXT = 10162
        ftVECTOR_CALC_OPT_IJK_SRF_I = 10163
        ftVECTOR_CALC_OPT_IJK_SRF_J = 10164
        ftVECTOR_CALC_OPT_IJK_SRF_K = 10165
        iFT_COMMENT_DESC = 10166
        iFT_FLOW_GOTO_COMMAND = 10167
        iFT_FLOW_NAME = 10168
        iFT_FLOW_ON_NO = 10169
        iFT_LOOP_START_COMMENT = 10170
        iFT_LOOP_START_END_VALUE = 10171
        iFT_LOOP_START_EXIT_VALUE = 10172
        iFT_LOOP_START_EXIT_VARIABLE = 10173
        iFT_LOOP_START_INCREMENT = 10174
        iFT_LOOP_START_INLINE_LOOP = 10175
        iFT_LOOP_START_LOOP_NAME = 10176
        iFT_LOOP_START_LOOP_VAR = 10177
        iFT_SUB_COMMAND_ID = 10178
        iFT_SUB_NAME = 10179
        iFT_SUB_VAR = 10180
        iFT_SUB_VARIABLE_STATUS = 10181
        iFT_TEMPCOMP_COMMENT = 10182
        iFT_TEMPCOMP_MAT_COEF_CURRENT = 10183
        iFT_TEMPCOMP_MAT_COEF_HISTORIC = 10184
        iFT_TEMPCOMP_NO_OF_AXES = 10185
        iFT_TEMPCOMP_NO_OF_COMP = 10186
        iFT_TEMPCOMP_SENSOR_COLS = 10187
        iFT_TEMPCOMP_SENSOR_ROWS = 10188
        iFT_TEMPCOMP_ZEROTA_CURRENT = 10189
        iFT_TEMPCOMP_ZEROTA_HISTORIC = 10190
    End Enum

End Namespace
