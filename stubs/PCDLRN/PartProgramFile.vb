' Plain stand-in for PC-DMIS's automation library PCDLRN: the part program file of the stand-in.
' PC-DMIS's own file format is not read; the stand-in reads and writes a plain text format of its
' own, so that a conversion can be set up and checked from the files.
'
' The file: UTF-8 text, one record a line, the columns of a record separated by one TAB.
' Blank lines and lines starting with # are skipped when read (and not written).
'   PCDLRN-PARTPROGRAM  1                          first record: the format and its version
'   UNITS    <units>                               PartProgram.Units (a number)
'   SLAVE    <0|1>                                 1 for a dual-arm program (ConnectedToSlave)
'   COMMAND  <type>  <arm>  <id>                   a command, in program order: its type number
'                                                  (OBTYPE), MASTER, SLAVE, BOTH or NONE, its ID
' The records below belong to the COMMAND before them (any order when read):
'   PROP     <name>  <text>                        a named value of the command's views, e.g.
'                                                  FileName (load probe), CommentType, TheoDiam,
'                                                  InitID, Label, Marked, ShowIDOnCad
'   FIELD    <field>  <index>  <text>              GetText/PutText of (field, index)
'   EXPR     <field>  <index>  <expression>        GetExpression/SetExpression
'   POINT    <point kind>  <data set>  <x> <y> <z> FeatCmd.GetPoint/PutPoint (FPOINT_TYPES,
'                                                  FDATA_DATASET numbers)
'   HIT      <x>  <y>  <z>                         FeatCmd.GetHit, hit 1, 2, ... in order
' Numbers are written as invariant numbers (decimal point); type, field, point kind and data set
' may also be given by their enum member name when read. In texts \\ \t \n \r stand for a
' backslash, a TAB, a line feed and a carriage return. The writer writes PROP, FIELD, EXPR and
' POINT records sorted, so a file the stand-in wrote reads back and writes out unchanged.
' The comment text of a comment command is FIELD <iFT_COMMENT_DESC> 0, the tip of a tip command
' FIELD 2 0 (PCD_FIELD_ACTIVE_TIP).
Imports System.Globalization
Imports System.IO
Imports System.Text

Namespace PCDLRN

    Friend Module PartProgramFile
        Private Const Header As String = "PCDLRN-PARTPROGRAM"
        Private Const Version As String = "1"

        Friend Function Read(fileName As String) As PartProgram
            Dim program As New PartProgram(fileName)
            Dim node As CommandData = Nothing
            Dim lineNumber = 0
            Dim headerSeen = False
            For Each line In File.ReadAllLines(fileName, Encoding.UTF8)
                lineNumber += 1
                line = line.TrimEnd(ChrW(13))
                If line.Trim() = "" OrElse line.StartsWith("#", StringComparison.Ordinal) Then Continue For
                Dim columns = line.Split(ChrW(9))
                Try
                    If Not headerSeen Then
                        If columns(0) <> Header Then Throw New InvalidDataException("not a stand-in part program file (no " & Header & " record)")
                        headerSeen = True
                        Continue For
                    End If
                    Select Case columns(0)
                        Case "UNITS"
                            program.Units = CType(ParseInteger(columns(1)), UNITTYPE)
                        Case "SLAVE"
                            program.SetConnectedToSlave(ParseInteger(columns(1)) <> 0)
                        Case "COMMAND"
                            node = New CommandData() With {
                                .Type = ParseEnum(Of OBTYPE)(columns(1)),
                                .Arm = ParseArm(Column(columns, 2)),
                                .ID = Unescape(Column(columns, 3))}
                            program.Insert(node)
                        Case "PROP"
                            RequireCommand(node).Props(Unescape(columns(1))) = Unescape(Column(columns, 2))
                        Case "FIELD"
                            RequireCommand(node).Fields(Tuple.Create(ParseEnum(Of ENUM_FIELD_TYPES)(columns(1)), ParseInteger(columns(2)))) = Unescape(Column(columns, 3))
                        Case "EXPR"
                            RequireCommand(node).Expressions(Tuple.Create(ParseEnum(Of ENUM_FIELD_TYPES)(columns(1)), ParseInteger(columns(2)))) = Unescape(Column(columns, 3))
                        Case "POINT"
                            RequireCommand(node).Points(Tuple.Create(ParseEnum(Of FPOINT_TYPES)(columns(1)), ParseEnum(Of FDATA_DATASET)(columns(2)))) =
                                {ParseDouble(columns(3)), ParseDouble(columns(4)), ParseDouble(columns(5))}
                        Case "HIT"
                            RequireCommand(node).Hits.Add({ParseDouble(columns(1)), ParseDouble(columns(2)), ParseDouble(columns(3))})
                        Case Else
                            Throw New InvalidDataException("unknown record " & columns(0))
                    End Select
                Catch ex As Exception When TypeOf ex Is InvalidDataException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is IndexOutOfRangeException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is OverflowException
                    Throw New InvalidDataException(fileName & ", line " & lineNumber & ": " & ex.Message, ex)
                End Try
            Next
            If Not headerSeen Then Throw New InvalidDataException(fileName & ": not a stand-in part program file (no " & Header & " record)")
            program.Current = Nothing
            program.Changed = False
            Return program
        End Function

        Friend Sub Write(program As PartProgram, fileName As String)
            Dim text As New StringBuilder()
            AppendRecord(text, Header, Version)
            AppendRecord(text, "UNITS", FormatInteger(program.Units))
            AppendRecord(text, "SLAVE", If(program.ConnectedToSlave, "1", "0"))
            For Each node In program.Nodes
                AppendRecord(text, "COMMAND", FormatInteger(node.Type), node.Arm, Escape(node.ID))
                For Each pair In node.Props
                    AppendRecord(text, "PROP", Escape(pair.Key), Escape(pair.Value))
                Next
                For Each pair In node.Fields
                    AppendRecord(text, "FIELD", FormatInteger(pair.Key.Item1), FormatInteger(pair.Key.Item2), Escape(pair.Value))
                Next
                For Each pair In node.Expressions
                    AppendRecord(text, "EXPR", FormatInteger(pair.Key.Item1), FormatInteger(pair.Key.Item2), Escape(pair.Value))
                Next
                For Each pair In node.Points
                    AppendRecord(text, "POINT", FormatInteger(pair.Key.Item1), FormatInteger(pair.Key.Item2), FormatDouble(pair.Value(0)), FormatDouble(pair.Value(1)), FormatDouble(pair.Value(2)))
                Next
                For Each hit In node.Hits
                    AppendRecord(text, "HIT", FormatDouble(hit(0)), FormatDouble(hit(1)), FormatDouble(hit(2)))
                Next
            Next
            File.WriteAllText(fileName, text.ToString(), New UTF8Encoding(False))
        End Sub

        Private Sub AppendRecord(text As StringBuilder, ParamArray columns As String())
            text.Append(String.Join(ChrW(9), columns)).Append(ChrW(10))
        End Sub

        Private Function Column(columns As String(), index As Integer) As String
            Return If(index < columns.Length, columns(index), "")
        End Function

        Private Function RequireCommand(node As CommandData) As CommandData
            If node Is Nothing Then Throw New InvalidDataException("record before the first COMMAND")
            Return node
        End Function

        Private Function ParseArm(text As String) As String
            Select Case text.ToUpperInvariant()
                Case "", CommandData.MasterArm
                    Return CommandData.MasterArm
                Case CommandData.SlaveArm, CommandData.BothArms, CommandData.NoArm
                    Return text.ToUpperInvariant()
                Case Else
                    Throw New InvalidDataException("unknown arm " & text)
            End Select
        End Function

        ''' <summary>A number, or the name of a member of the enum.</summary>
        Private Function ParseEnum(Of T As Structure)(text As String) As Integer
            Dim number As Integer
            If Integer.TryParse(text, NumberStyles.Integer, CultureInfo.InvariantCulture, number) Then Return number
            Return Convert.ToInt32([Enum].Parse(GetType(T), text.Trim(), True), CultureInfo.InvariantCulture)
        End Function

        Private Function ParseInteger(text As String) As Integer
            Return Integer.Parse(text, NumberStyles.Integer, CultureInfo.InvariantCulture)
        End Function

        Private Function ParseDouble(text As String) As Double
            Return Double.Parse(text, NumberStyles.Float, CultureInfo.InvariantCulture)
        End Function

        Private Function FormatInteger(value As Integer) As String
            Return value.ToString(CultureInfo.InvariantCulture)
        End Function

        Private Function FormatDouble(value As Double) As String
            Return value.ToString("R", CultureInfo.InvariantCulture)
        End Function

        Private Function Escape(text As String) As String
            Return text.Replace("\", "\\").Replace(ChrW(9), "\t").Replace(ChrW(10), "\n").Replace(ChrW(13), "\r")
        End Function

        Private Function Unescape(text As String) As String
            Dim result As New StringBuilder()
            Dim i = 0
            While i < text.Length
                Dim c = text(i)
                If c = "\"c AndAlso i + 1 < text.Length Then
                    i += 1
                    Select Case text(i)
                        Case "t"c : result.Append(ChrW(9))
                        Case "n"c : result.Append(ChrW(10))
                        Case "r"c : result.Append(ChrW(13))
                        Case Else : result.Append(text(i))
                    End Select
                Else
                    result.Append(c)
                End If
                i += 1
            End While
            Return result.ToString()
        End Function
    End Module

End Namespace
