Imports System.Globalization
Imports System.IO
Imports LaserConverter.Services
Imports Xunit

''' <summary>
''' The conversions the rows of <see cref="RuleTests.EachKindOfCommandIsConverted"/> read, each run once:
''' A with conversion type 1, manual clipping, edge points, clip plane, studs and scans as generic
''' features; B with conversion type 2 and automatic clipping; C with scans as surface points; D
''' with scans as scans + surface points. All in English.
''' </summary>
Public NotInheritable Class ConversionRuns
    ''' <summary>
    ''' Keyed by run letter "A" to "D". Ensure fills each entry at most once and reuses it, so every
    ''' row of one run reads the same converted laser program.
    ''' </summary>
    Friend ReadOnly Laser As New Dictionary(Of String, PCDLRN.PartProgram)
    ''' <summary>
    ''' Every line of the Conversion_log.txt that the run wrote into the host's folder. It is read
    ''' after the conversion, so a row's "Log=" value must equal one whole line.
    ''' </summary>
    Friend ReadOnly Log As New Dictionary(Of String, String())
    ''' <summary>The status texts the run reported to the display.</summary>
    Friend ReadOnly Status As New Dictionary(Of String, String())

    ''' <summary>
    ''' Each COMMAND line gives a source command's type, arm and ID; the FIELD, PROP and POINT lines
    ''' after it belong to that command. The rows check what these become: for example, 612 CIR1
    ''' with TheoDiam 12 is expected as type 270 with TheoDiam=12, and 999 X99 as a NOT SUPPORTED
    ''' comment.
    ''' </summary>
    Private Shared ReadOnly SourceA As String() = {
        "COMMAND|PCD_ALIGNMENT|MASTER|A1", "PROP|InitID|A0",
        "COMMAND|170|MASTER|C1", "FIELD|iFT_COMMENT_DESC|0|Check the part",
        "COMMAND|170|SLAVE|C2", "FIELD|iFT_COMMENT_DESC|0|Second arm",
        "COMMAND|72|NONE|LBL1", "FIELD|2|0|MY LABEL",
        "COMMAND|602|MASTER|PNT1", "POINT|0|2|1|2|3",
        "COMMAND|602|MASTER|PNT2", "PROP|ShowIDOnCad|False",
        "COMMAND|604|MASTER|EDG1",
        "COMMAND|612|MASTER|CIR1", "PROP|TheoDiam|12",
        "COMMAND|616|MASTER|CYL1", "PROP|TheoDiam|30", "PROP|TheoLength|20",
        "COMMAND|621|MASTER|ELL1", "PROP|TheoDiam|8",
        "COMMAND|505|MASTER|CON1", "FIELD|3|0|CIR1",
        "COMMAND|1000|MASTER|D1", "FIELD|3|1|CIR1",
        "COMMAND|211|MASTER|SC1",
        "COMMAND|62|MASTER|", "FIELD|iFT_TEMPCOMP_ZEROTA_HISTORIC|0|20",
        "COMMAND|97|MASTER|", "FIELD|198|0|F1", "FIELD|198|1|F2", "FIELD|199|0|a", "FIELD|199|1|b",
        "COMMAND|196|MASTER|", "FIELD|277|0|x", "FIELD|279|0|z",
        "COMMAND|999|MASTER|X99",
        "COMMAND|45|MASTER|", "PROP|Speed|20"}

    ''' <summary>
    ''' Reuses IDs from A with values of its own. A row's run letter therefore decides which source
    ''' it checks: CIR1 has diameter 50 here and 12 in A.
    ''' </summary>
    Private Shared ReadOnly SourceB As String() = {
        "COMMAND|PCD_TIP_COMMAND|MASTER|", "FIELD|PCD_FIELD_ACTIVE_TIP|0|T2A90B0",
        "COMMAND|602|MASTER|PNT1",
        "COMMAND|612|MASTER|CIR1", "PROP|TheoDiam|50",
        "COMMAND|616|MASTER|CYL1", "PROP|TheoDiam|30", "PROP|TheoLength|20",
        "COMMAND|45|MASTER|", "PROP|Speed|20",
        "COMMAND|150|MASTER|", "PROP|X|10"}

    ''' <summary>
    ''' The scan's two FIELD|7 values, 1.5 and 2.5, are expected back as the points PNT_1_SCAN1 and
    ''' PNT_2_SCAN1. The row for PNT_2_SCAN1 checks 7:0=2.5, and SCAN1 becomes type 596 referring to
    ''' both points.
    ''' </summary>
    Private Shared ReadOnly SourceC As String() = {
        "COMMAND|214|MASTER|SCAN1", "FIELD|70|0|2", "FIELD|77|1000001|0", "FIELD|7|1|1.5", "FIELD|7|2|2.5",
        "COMMAND|213|MASTER|"}

    ''' <summary>
    ''' The same scan lines as C, but with an empty ID, under an alignment and a 211 scan. Run D
    ''' converts them with scan conversion type 2.
    ''' </summary>
    Private Shared ReadOnly SourceD As String() = {
        "COMMAND|PCD_ALIGNMENT|MASTER|A5", "PROP|InitID|A0",
        "COMMAND|211|MASTER|SC1",
        "COMMAND|214|MASTER|", "FIELD|70|0|2", "FIELD|77|1000001|0", "FIELD|7|1|1.5", "FIELD|7|2|2.5",
        "COMMAND|213|MASTER|"}

    ''' <summary>
    ''' Ensure indexes this table directly, so a run letter other than A to D throws
    ''' KeyNotFoundException.
    ''' </summary>
    Private Shared ReadOnly Sources As New Dictionary(Of String, String()) From {
        {"A", SourceA}, {"B", SourceB}, {"C", SourceC}, {"D", SourceD}}

    ''' <summary>
    ''' Writes and opens the run's tactile program, sets the shared Procedures settings, opens the
    ''' laser program, converts, and then captures the laser program, log and status texts. The
    ''' order matters: settings are assigned before OpenLaser and StartConversion run, and results
    ''' are read before the host is disposed.
    ''' </summary>
    Friend Sub Ensure(run As String)
        ' Acts as the cache check: a run already in Laser is not converted again, however many
        ' rows ask for it.
        If Laser.ContainsKey(run) Then Return
        Using host As New FormHost()
            ' The written Part.prg starts with FormHost.TactileStart and a type-72 command with ID
            ' CLOUD. The run's own lines come after them.
            host.OpenTactile(host.WriteProgram("Part.prg", FormHost.TactileStart, "COMMAND|72|MASTER|CLOUD", Sources(run)))
            ' These three shared settings are assigned on every run. The A-only settings below are
            ' assigned only when run is "A".
            Procedures.ProbeFileNameArm1 = "LASER_A.PRB"
            Procedures.ScanConversionType = 0
            Procedures.strPCDMISLanguage = "EN"
            ' The A values are all different, so each expected field shows which setting landed
            ' there. PNT1 expects 899:0=1.1 and 900:0=2.7 from HCEdgePoints and VCEdgePoints, and
            ' CIR1 expects PCDLRN_FIELD_CPEXT:0=2.9 from CPExternal2DFeatures.
            If run = "A" Then
                Procedures.ConvertFeaturesToEdgePoints = True
                Procedures.CP2DFeatures = True
                Procedures.StudsPP = True
                Procedures.HCSurfacePoints = 2.2 : Procedures.VCSurfacePoints = 3.3
                Procedures.HCEdgePoints = 1.1 : Procedures.VCEdgePoints = 2.7
                Procedures.SpacerEdgePoints = 2.4 : Procedures.IndentEdgePoints = 3.6
                Procedures.HC2DFeatures = 2.6 : Procedures.VC2DFeatures = 3.1
                Procedures.CPInternal2DFeatures = 1.7 : Procedures.CPExternal2DFeatures = 2.9
                Procedures.HCCylinder = 10.5 : Procedures.VCCylinder = 4
                Procedures.CPInternalCylinder = 8.2 : Procedures.CPExternalCylinder = 9.4
            ElseIf run = "B" Then
                ' Run B uses conversion type 2 with automatic clipping. Its rows expect values not
                ' set here, such as 899:0=2 and 900:0=3 for PNT1.
                FormHost.SetConversionType(2)
                Procedures.ClippingParametersAuto = True
            Else
                ' C converts scans with type 1 and D with type 2. Both override the 0 assigned
                ' above.
                Procedures.ScanConversionType = If(run = "C", 1, 2)
            End If
            host.PartProgramOpen.OpenLaser()
            ' Run B reads the mode 2 program and every other run reads mode 1. The name is taken
            ' after OpenLaser.
            Dim laserPath = If(run = "B", Procedures.LaserPPNameMode2, Procedures.LaserPPNameMode1)

            host.StartConversion()

            ' All three results are read inside the Using block, while the host and its folder
            ' still exist.
            Laser(run) = FormHost.OpenProgram(laserPath)
            Log(run) = File.ReadAllLines(Path.Combine(host.Folder, "Conversion_log.txt"))
            ' Only reports with a StatusText are kept, so a "Status=" row compares against shown
            ' texts alone.
            Status(run) = host.Reports.Select(Function(r) r.StatusText).Where(Function(t) t IsNot Nothing).ToArray()
        End Using
    End Sub
End Class

''' <summary>The rules the jobs rest on.</summary>
Public Class RuleTests
    Implements IClassFixture(Of ConversionRuns)

    ''' <summary>
    ''' A single ConversionRuns shared by every test of this class through IClassFixture, so each
    ''' run's conversion is paid for once.
    ''' </summary>
    Private ReadOnly _runs As ConversionRuns

    Public Sub New(runs As ConversionRuns)
        _runs = runs
    End Sub

    ''' <summary>
    ''' What a source command becomes in the laser program: the command of <paramref name="type"/>
    ''' with the source's <paramref name="id"/> (or the one command of that type that fits, when
    ''' the ID is empty; none of that type, when the type is negative), whose values are those of
    ''' <paramref name="expected"/>: "key=value;..." with key a field "field:index" or Comment,
    ''' TipID, TheoDiam, InitID, Speed, MoveX, Arm; "Log=line" is a line of the conversion log,
    ''' "Status=text" a status text shown.
    ''' </summary>
    <Theory>
    <InlineData("A", "", 170, "Comment=LOADPROBE COMMAND Ignored. Probe file name:  TACT1.PRB")>
    <InlineData("A", "POINTCLOUD_1", 5008, "")>
    <InlineData("A", "A1", 1, "InitID=A0")>
    <InlineData("A", "C1", 170, "Comment=Check the part;Arm=MASTER")>
    <InlineData("A", "C2", 170, "Comment=Second arm;Arm=SLAVE")>
    <InlineData("A", "", 72, "2:0=MY_LABEL;Arm=BOTH")>
    <InlineData("A", "PNT1", 276, "899:0=1.1;900:0=2.7;75:0=2.4;36:0=3.6;3:0=POINTCLOUD_1;Log=WARNING: Feature PNT1 converted to EDGE POINT. Please edit with F9 and set vectors correctly. ")>
    <InlineData("A", "PNT2", 271, "899:0=2.2;900:0=3.3")>
    <InlineData("A", "EDG1", 276, "899:0=1.1;900:0=2.7;75:0=2.4;36:0=3.6")>
    <InlineData("A", "CIR1", 270, "TheoDiam=12;PCD_NORMAL_VECT:0=3A;PCDLRN_FIELD_HC:0=2.6;PCDLRN_FIELD_VC:0=3.1;PCDLRN_FIELD_OPP_SIDE:0=ON;PCDLRN_FIELD_CPEXT:0=2.9;PCD_OBJ_NAME:0=POINTCLOUD_1")>
    <InlineData("A", "CYL1", 279, "PCDLRN_FIELD_HC:0=10;PCDLRN_FIELD_VC:0=9;PCDLRN_FIELD_SET_FIT:0=STUD;PCDLRN_FIELD_CPEXT:0=9.4")>
    <InlineData("A", "ELL1", 270, "TheoDiam=8;Log=WARNING: CMD ID = ELL1   TACTILE ELLIPSE CONVERTED TO LASER CIRCLE.")>
    <InlineData("A", "CON1", 505, "3:0=CIR1")>
    <InlineData("A", "D1", 1000, "3:1=CIR1")>
    <InlineData("A", "SC1", 646, "Log=WARNING:  CMD ID =  SC1    -  SCAN converted to GENERIC FEATURE ")>
    <InlineData("A", "", 170, "Comment=COMMAND: X99   TYPE: 999   Command (999)   NOT SUPPORTED.  ;Log=NOT SUPPORTED: CMD ID = X99 -  CMD TYPE = 999 - Command (999)")>
    <InlineData("A", "", 62, "iFT_TEMPCOMP_ZEROTA_HISTORIC:0=20")>
    <InlineData("A", "", 97, "199:0=a;199:1=b")>
    <InlineData("A", "", 196, "277:0=x;279:0=z")>
    <InlineData("A", "", -45, "")>
    <InlineData("B", "", -5008, "")>
    <InlineData("B", "PNT1", 271, "899:0=2;900:0=3;3:0=")>
    <InlineData("B", "CIR1", 270, "PCD_NORMAL_VECT:0=1A;PCD_LMEAS_OPTIMIZE_STR:0=OFF;PCD_LSR_MAJOR_AXIS:0=2.5")>
    <InlineData("B", "CYL1", 279, "PCD_LSR_MAJOR_AXIS:0=8;PCD_LSR_MINOR_AXIS:0=7.5;PCD_LOLM_DIST:0=7.5")>
    <InlineData("B", "", 60, "TipID=T1A90B0")>
    <InlineData("B", "", 45, "Speed=20")>
    <InlineData("B", "", 150, "MoveX=10")>
    <InlineData("C", "PNT_2_SCAN1", 271, "7:0=2.5;3:0=POINTCLOUD_1;Status=Converted command    SCAN1 Type: Basic scan (214)  >>>>  PNT_2_SCAN1 Type: Feature (271)")>
    <InlineData("C", "SCAN1", 596, "3:1=PNT_1_SCAN1;3:2=PNT_2_SCAN1")>
    <InlineData("D", "", 1, "FT_ALIGNMENT:0=A0")>
    <InlineData("D", "SC1_MOTION", 211, "3:0=POINTCLOUD_1;Log=Found SCAN: SC1 - Scan (211)")>
    Public Sub EachKindOfCommandIsConverted(run As String, id As String, type As Integer, expected As String)
        ' Converts lazily: the first row of a run does the conversion, and later rows reuse it.
        _runs.Ensure(run)
        Dim commands = FormHost.CommandsOf(_runs.Laser(run))
        ' Splits on ";" and then on the first "=" only. "Log=WARNING: CMD ID = ELL1   TACTILE..."
        ' thus gives key "Log" with the rest, inner "=" included, as the value. A value may not
        ' contain ";", and an entry without "=" fails when its value is read.
        Dim checks = expected.Split({";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(c) c.Split({"="c}, 2)).ToList()
        ' Log and Status entries are checked against the run's texts, not against the command.
        Dim values = checks.Where(Function(c) c(0) <> "Log" AndAlso c(0) <> "Status").ToList()

        ' A negative type asks for absence: -45 in run A passes only if no command of type 45 is
        ' left.
        If type < 0 Then
            Assert.DoesNotContain(commands, Function(c) CInt(c.Type) = -type)
        ElseIf id = "" Then
            ' With no ID, exactly one command of the type must match every value. This is how a
            ' row picks out one of several 170 comments by its Comment text. With no values, the
            ' type must occur exactly once.
            Assert.Single(commands, Function(c) CInt(c.Type) = type AndAlso values.All(Function(v) ValueOf(c, v(0)) = v(1)))
        Else
            ' SingleOrDefault throws if two commands share the ID, so IDs in the laser program
            ' must be unique for this branch.
            Dim command = commands.SingleOrDefault(Function(c) c.ID = id)
            Assert.True(command IsNot Nothing, id & " is not in the laser program")
            Assert.Equal(type, CInt(command.Type))
            For Each v In values
                ' Comparing "key=value" strings makes a failure name the key that differs.
                Assert.Equal(v(0) & "=" & v(1), v(0) & "=" & ValueOf(command, v(0)))
            Next
        End If
        ' Assert.Contains on the string array needs an exact line match, trailing spaces included.
        ' The PNT1 log line ends in a space.
        For Each line In checks.Where(Function(c) c(0) = "Log")
            Assert.Contains(line(1), _runs.Log(run))
        Next
        For Each shown In checks.Where(Function(c) c(0) = "Status")
            Assert.Contains(shown(1), _runs.Status(run))
        Next
    End Sub

    ''' <summary>
    ''' Named keys read typed values from the command's sub-objects. Numbers are formatted with the
    ''' invariant culture, so 12 compares as "12" on any machine. Any other key is "field:index" and
    ''' is read as text.
    ''' </summary>
    Private Shared Function ValueOf(command As PCDLRN.Command, key As String) As String
        Select Case key
            Case "Comment" : Return command.CommentCommand.Comment
            Case "TipID" : Return command.ActiveTipCommand.TipID
            Case "TheoDiam" : Return command.FeatureCommand.TheoDiam.ToString(CultureInfo.InvariantCulture)
            Case "InitID" : Return command.AlignmentCommand.InitID
            Case "Speed" : Return command.ModalCommand.Speed.ToString(CultureInfo.InvariantCulture)
            Case "MoveX" : Return command.MoveCommand.XYZ.X.ToString(CultureInfo.InvariantCulture)
            ' BothArms is tested first, then SlaveArm and then MasterArm, so a both-arms command
            ' reports BOTH even if the other flags are also set.
            Case "Arm" : Return If(command.BothArms, "BOTH", If(command.SlaveArm, "SLAVE", If(command.MasterArm, "MASTER", "NONE")))
        End Select
        ' "899:0" gives field 899 at index 0, and a non-numeric field such as "PCD_NORMAL_VECT" is
        ' parsed as an ENUM_FIELD_TYPES name. A key without ":" fails on parts(1).
        Dim parts = key.Split(":"c)
        Dim field As Integer
        If Not Integer.TryParse(parts(0), field) Then field = CInt([Enum].Parse(GetType(PCDLRN.ENUM_FIELD_TYPES), parts(0)))
        Return command.GetText(CType(field, PCDLRN.ENUM_FIELD_TYPES), CInt(parts(1)))
    End Function

    ''' <summary>Command1: the version chosen by its install folder name, the newest when no selector shows, 8.1 the minimum.</summary>
    <Theory>
    <InlineData("V13", True, "13.2", False)>
    <InlineData("V7", True, "7.5", True)>
    <InlineData("Unknown", True, "", False)>
    <InlineData("V7", False, "13.2", False)>
    Public Sub VersionIsResolvedFromTheSelector(selected As String, selectorVisible As Boolean, number As String, belowMinimum As Boolean)
        Using New FormHost()
            ' Two versions fill slots 1 and 2 of the shared table. Per the rows, a visible
            ' selector picks by name (V7 gives 7.5, below the minimum), a hidden one gives 13.2
            ' whatever is selected, and an unknown name gives "" and 0.
            Procedures.PCDMIS_Version(1) = New Procedures.PCDMIS_Version_EX With {.strVersionName = "V13", .strVersionNumber = "13.2"}
            Procedures.PCDMIS_Version(2) = New Procedures.PCDMIS_Version_EX With {.strVersionName = "V7", .strVersionNumber = "7.5"}

            Dim resolution = New PcdmisVersionResolver().Resolve(selected, selectorVisible)

            Assert.Equal(number, resolution.VersionNumber)
            ' An empty expected number stands for 0 as a double. Any other value is parsed with
            ' the invariant culture, so "7.5" gives 7.5.
            Assert.Equal(If(number = "", 0, Double.Parse(number, CultureInfo.InvariantCulture)), resolution.VersionNumberAsDouble)
            Assert.Equal(belowMinimum, resolution.IsBelowMinimumVersion)
        End Using
    End Sub

    ''' <summary>Command1: the probe folder from PC-DMIS's settings, Option before USER_Option; SearchOrder must be set.</summary>
    <Theory>
    <InlineData("", "/probes/user", "1", "/probes/user")>
    <InlineData("/probes/option", "", "", "SearchOrder - Error")>
    Public Sub ProbeFolderIsReadFromThePcdmisSettings(optionFolder As String, userFolder As String, searchOrder As String, expected As String)
        Using host As New FormHost()
            ' A new GUID-based version key for each case keeps registry values written by another
            ' case or run out of this one.
            Dim version = "V" & Guid.NewGuid().ToString("N")
            ' In row 1 an empty Option folder yields the USER_Option folder. In row 2 an empty
            ' SearchOrder ends in an InvalidOperationException, even though an Option folder is
            ' set.
            host.SetPcdmisRegistryValue(version & "\Option", "LoadProbeUserSearchDirectory", optionFolder)
            host.SetPcdmisRegistryValue(version & "\USER_Option", "LoadProbeUserSearchDirectory", userFolder)
            host.SetPcdmisRegistryValue(version & "\Option", "SearchOrder", searchOrder)

            Dim result As String
            ' The exception's message becomes the result, so success and failure are both checked
            ' by the one Assert.Equal.
            Try
                result = New PCDMISService().GetProbefilesPath(version)
            Catch ex As InvalidOperationException
                result = ex.Message
            End Try

            Assert.Equal(expected, result)
        End Using
    End Sub

    ''' <summary>OpenPPTactileCommand: the laser programs and the conversion log beside the source.</summary>
    <Theory>
    <InlineData("C:\Parts\Bracket.PRG", "C:\Parts\Bracket", "C:\Parts\Conversion_log.txt")>
    <InlineData("/home/qa/parts/bracket.prg", "/home/qa/parts/bracket", "/home/qa/parts/Conversion_log.txt")>
    Public Sub LaserAndLogPathsAreDerivedFromTheSource(source As String, laserBase As String, log As String)
        ' Both rows show the extension dropped whatever its case, "_Laser_Mode_1.PRG" or
        ' "_Laser_Mode_2.PRG" appended, and the log placed in the source's folder, for Windows and
        ' POSIX paths alike.
        Dim paths = New PartProgramPathService().Derive(source)

        Assert.Equal(laserBase & "_Laser_Mode_1.PRG", paths.LaserMode1Path)
        Assert.Equal(laserBase & "_Laser_Mode_2.PRG", paths.LaserMode2Path)
        Assert.Equal(log, paths.ConversionLogPath)
    End Sub

    ''' <summary>The conversion log's footer and the completion message follow the warnings and errors recorded.</summary>
    <Theory>
    <InlineData(False, False, "CONVERSION FINISHED WITH NO ERRORS OR WARNINGS. !!!", MsgBoxStyle.Information)>
    <InlineData(True, False, "CONVERSION FINISHED WITH NO ERRORS. !!!", MsgBoxStyle.Exclamation)>
    <InlineData(True, True, "PLEASE VERIFY PART PROGRAM FOR CONSISTENCY AND FIX THE PROBLEMS!!! USE THE PARTPROGRAM AT YOUR OWN RISK!!!", MsgBoxStyle.Critical)>
    Public Sub LogFooterGivesTheVerdict(warning As Boolean, [error] As Boolean, verdict As String, icon As MsgBoxStyle)
        ' A unique temporary file per case, deleted in Finally even when an assertion fails.
        Dim log = Path.Combine(Path.GetTempPath(), "lc-tests-" & Guid.NewGuid().ToString("N") & ".txt")
        Try
            ' BeginRun must come before the records and EndRun after them. EndRun writes the
            ' footer and returns the summary.
            Dim diagnostics As New ConversionDiagnostics(New ConversionLogWriter())
            diagnostics.BeginRun(log)
            If warning Then diagnostics.RecordWarning("WARNING: a warning")
            If [error] Then diagnostics.RecordError("NOT SUPPORTED: an error")

            ' With 3 commands and "0:00:01", the last log line must read "Processed 3 PC-DMIS
            ' commands in 0:00:01".
            Dim summary = diagnostics.EndRun(3, "0:00:01", Now)

            Dim lines = File.ReadAllLines(log)
            Assert.Contains(verdict, lines)
            Assert.Equal("Processed 3 PC-DMIS commands in 0:00:01", lines.Last())
            Assert.Equal(icon, summary.CompletionIcon)
            ' The shared Procedures flags must mirror what was recorded: a warning alone sets only
            ' WarningsFound, and gives Exclamation.
            Assert.Equal(warning, Procedures.WarningsFound)
            Assert.Equal([error], Procedures.ErrorsFound)
        Finally
            File.Delete(log)
        End Try
    End Sub

End Class
