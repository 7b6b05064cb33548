' Plain stand-in for PC-DMIS's automation library PCDLRN (a command of a part program), written
' from the program's callers. A Command object points at one command of a program; Next and Prev
' move the object itself to the neighbouring command, so every Item/Add/LastCommand call returns
' a new object. A command holds its data in one place (CommandData): its type, ID, arm, field
' texts by (field, index), expressions, named values of its sub-objects (PROP), points and hits.
' Every sub-object (FeatureCommand, CommentCommand, ...) reads and writes that same data.
Imports System.Globalization

Namespace PCDLRN

    ''' <summary>
    ''' The command interface of the library. In the library ICommand, IFeatCmd, IComment, ... are
    ''' interfaces and Command, FeatCmd, CommentCmd, ... the names of their objects; here each
    ''' I-name is a base class and the other name inherits it, so both names the code writes work.
    ''' </summary>
    Public Class ICommand
        Friend Node As CommandData

        Friend Sub New()
        End Sub

        ''' <summary>The command's ID (feature name, label, alignment ID); empty when it has none.</summary>
        Public Property ID As String
            Get
                Return Node.ID
            End Get
            Set(value As String)
                Node.ID = If(value, "")
                Node.Touch()
            End Set
        End Property
    End Class

    Public Class Command
        Inherits ICommand

        Friend Sub New(node As CommandData)
            Me.Node = node
        End Sub

        Friend Shared Function Wrap(node As CommandData) As Command
            Return If(node Is Nothing, Nothing, New Command(node))
        End Function

        Public ReadOnly Property Type As OBTYPE
            Get
                Return CType(Node.Type, OBTYPE)
            End Get
        End Property

        Public ReadOnly Property TypeDescription As String
            Get
                Return CommandKinds.Describe(Node.Type)
            End Get
        End Property

        ''' <summary>The program's Commands.</summary>
        Public ReadOnly Property Parent As Object
            Get
                Return If(Node.Owner Is Nothing, Nothing, Node.Owner.Commands)
            End Get
        End Property

        ''' <summary>Moves this object to the next command; False (and no move) at the last one.</summary>
        Public Function [Next]() As Boolean
            Return MoveBy(1)
        End Function

        ''' <summary>Moves this object to the previous command; False (and no move) at the first one.</summary>
        Public Function Prev() As Boolean
            Return MoveBy(-1)
        End Function

        Private Function MoveBy(offset As Integer) As Boolean
            If Node.Owner Is Nothing Then Return False
            Dim nodes = Node.Owner.Nodes
            Dim index = nodes.IndexOf(Node) + offset
            If index < 0 OrElse index >= nodes.Count Then Return False
            Node = nodes(index)
            Return True
        End Function

        ''' <summary>The field's text; empty when the field was never written.</summary>
        Public Function GetText(fieldType As ENUM_FIELD_TYPES, Optional typeIndex As Integer = 0) As String
            Return Node.GetField(CInt(fieldType), typeIndex)
        End Function

        Public Function PutText(text As String, fieldType As ENUM_FIELD_TYPES, Optional typeIndex As Integer = 0) As Boolean
            Node.SetField(CInt(fieldType), typeIndex, text)
            Return True
        End Function

        ''' <summary>Chooses the field's toggle value by number; the stand-in has no toggle texts, so the field holds the number.</summary>
        Public Function SetToggleString(toggleIndex As Integer, fieldType As ENUM_FIELD_TYPES, Optional typeIndex As Integer = 0) As Boolean
            Node.SetField(CInt(fieldType), typeIndex, toggleIndex.ToString(CultureInfo.InvariantCulture))
            Return True
        End Function

        ''' <summary>The field's expression; empty when it has none.</summary>
        Public Function GetExpression(fieldType As ENUM_FIELD_TYPES, Optional typeIndex As Integer = 0) As String
            Dim text As String = Nothing
            Return If(Node.Expressions.TryGetValue(Tuple.Create(CInt(fieldType), typeIndex), text), text, "")
        End Function

        Public Function SetExpression(expression As String, fieldType As ENUM_FIELD_TYPES, Optional typeIndex As Integer = 0) As Boolean
            Node.Expressions(Tuple.Create(CInt(fieldType), typeIndex)) = If(expression, "")
            Node.Touch()
            Return True
        End Function

        ''' <summary>Two numbers that tell this command apart from every other command of the process.</summary>
        Public Sub GetUniqueID(ByRef id1 As Double, ByRef id2 As Double)
            id1 = Node.Serial
            id2 = 0
        End Sub

        ''' <summary>Drawing is not done by the stand-in.</summary>
        Public Sub ReDraw()
        End Sub

        Public ReadOnly Property MasterArm As Boolean
            Get
                Return Node.Arm = CommandData.MasterArm
            End Get
        End Property

        Public ReadOnly Property SlaveArm As Boolean
            Get
                Return Node.Arm = CommandData.SlaveArm
            End Get
        End Property

        Public ReadOnly Property BothArms As Boolean
            Get
                Return Node.Arm = CommandData.BothArms
            End Get
        End Property

        Public Sub SetMasterArm()
            Node.SetArm(CommandData.MasterArm)
        End Sub

        Public Sub SetSlaveArm()
            Node.SetArm(CommandData.SlaveArm)
        End Sub

        Public Sub SetBothArms()
            Node.SetArm(CommandData.BothArms)
        End Sub

        Public Property Marked As Boolean
            Get
                Return Node.GetBoolean("Marked", False)
            End Get
            Set(value As Boolean)
                Node.SetFlag("Marked", value, False)
            End Set
        End Property

        Public Property ShowIDOnCad As Boolean
            Get
                Return Node.GetBoolean("ShowIDOnCad", True)
            End Get
            Set(value As Boolean)
                Node.SetFlag("ShowIDOnCad", value, True)
            End Set
        End Property

        Public ReadOnly Property IsFeature As Boolean
            Get
                Return CommandKinds.IsFeature(Node.Type)
            End Get
        End Property

        Public ReadOnly Property IsFlowControl As Boolean
            Get
                Return CommandKinds.IsFlowControl(Node.Type)
            End Get
        End Property

        Public ReadOnly Property IsScan As Boolean
            Get
                Return Node.Type = OBTYPE.SCAN
            End Get
        End Property

        Public ReadOnly Property IsBasicScan As Boolean
            Get
                Return Node.Type = CommandKinds.BasicScan
            End Get
        End Property

        Public ReadOnly Property IsLoadProbe As Boolean
            Get
                Return Node.Type = OBTYPE.PCD_LOAD_PROBE_COMMAND
            End Get
        End Property

        Public ReadOnly Property FeatureCommand As FeatCmd
            Get
                Return New FeatCmd(Node)
            End Get
        End Property

        Public ReadOnly Property AlignmentCommand As AlignCommand
            Get
                Return New AlignCommand(Node)
            End Get
        End Property

        Public ReadOnly Property CommentCommand As CommentCmd
            Get
                Return New CommentCmd(Node)
            End Get
        End Property

        Public ReadOnly Property FlowControlCommand As FlowControlCmd
            Get
                Return New FlowControlCmd(Node)
            End Get
        End Property

        Public ReadOnly Property LoadProbeCommand As LoadProbe
            Get
                Return New LoadProbe(Node)
            End Get
        End Property

        Public ReadOnly Property ActiveTipCommand As ActiveTipCmd
            Get
                Return New ActiveTipCmd(Node)
            End Get
        End Property

        Public ReadOnly Property ModalCommand As ModalCmd
            Get
                Return New ModalCmd(Node)
            End Get
        End Property

        Public ReadOnly Property MoveCommand As MoveCmd
            Get
                Return New MoveCmd(Node)
            End Get
        End Property

        Public ReadOnly Property TempCompCommand As TempCompCmd
            Get
                Return New TempCompCmd(Node)
            End Get
        End Property

        Public ReadOnly Property ScanCommand As ScanCmd
            Get
                Return New ScanCmd(Node)
            End Get
        End Property

        Public ReadOnly Property BasicScanCommand As BasicScanCmd
            Get
                Return New BasicScanCmd(Node)
            End Get
        End Property
    End Class

    ''' <summary>The kinds of command types, as the converter's own dispatch treats the numbers.</summary>
    Friend Module CommandKinds
        ''' <summary>ConversionService Case 214: a basic scan ("SCAN TO" without a scan command before it).</summary>
        Friend Const BasicScan As Integer = 214

        ''' <summary>
        ''' Features: 200-299 (measured features 200-210, scans 211 and 214, the laser features the
        ''' converter adds, 270-281) but for the end of measurement 213, and 500-699 (constructed
        ''' and generic features 505-598, points, edge points, circles ... polygons 601-627, and
        ''' the named feature types of OBTYPE, 640-652).
        ''' </summary>
        Friend Function IsFeature(type As Integer) As Boolean
            Return (type >= 200 AndAlso type <= 299 AndAlso type <> PCDLRN_CMD_TYPES.PCD_END_MEAS_STEP) OrElse (type >= 500 AndAlso type <= 699)
        End Function

        ''' <summary>Flow control: loops 70/71, label 72, control pairs 73/74, subroutines 75/76.</summary>
        Friend Function IsFlowControl(type As Integer) As Boolean
            Return type >= 70 AndAlso type <= 76
        End Function

        ''' <summary>A short text naming the kind of a type, with its number, e.g. "Comment (170)".</summary>
        Friend Function Describe(type As Integer) As String
            Dim kind As String
            If type >= 1 AndAlso type <= 5 Then
                kind = "Alignment"
            ElseIf type = OBTYPE.PCD_TIP_COMMAND Then
                kind = "Tip"
            ElseIf type = OBTYPE.PCD_LOAD_PROBE_COMMAND Then
                kind = "Load probe"
            ElseIf type = OBTYPE.PCD_COMMENT_COMMAND Then
                kind = "Comment"
            ElseIf IsFlowControl(type) Then
                kind = "Flow control"
            ElseIf type = OBTYPE.SCAN Then
                kind = "Scan"
            ElseIf type = BasicScan Then
                kind = "Basic scan"
            ElseIf type = PCDLRN_CMD_TYPES.PCD_END_MEAS_STEP Then
                kind = "End of measurement"
            ElseIf IsFeature(type) Then
                kind = "Feature"
            Else
                kind = "Command"
            End If
            Return kind & " (" & type.ToString(CultureInfo.InvariantCulture) & ")"
        End Function
    End Module

    ''' <summary>The data of one command.</summary>
    Friend NotInheritable Class CommandData
        Friend Const MasterArm As String = "MASTER"
        Friend Const SlaveArm As String = "SLAVE"
        Friend Const BothArms As String = "BOTH"
        Friend Const NoArm As String = "NONE"
        Private Shared _lastSerial As Long

        Friend Owner As PartProgram
        Friend Type As Integer
        Friend ID As String = ""
        Friend Arm As String = MasterArm
        Friend ReadOnly Serial As Long = Threading.Interlocked.Increment(_lastSerial)
        Friend ReadOnly Fields As New SortedDictionary(Of Tuple(Of Integer, Integer), String)
        Friend ReadOnly Expressions As New SortedDictionary(Of Tuple(Of Integer, Integer), String)
        Friend ReadOnly Props As New SortedDictionary(Of String, String)(StringComparer.Ordinal)
        Friend ReadOnly Points As New SortedDictionary(Of Tuple(Of Integer, Integer), Double())
        Friend ReadOnly Hits As New List(Of Double())

        ''' <summary>Marks the owning program changed.</summary>
        Friend Sub Touch()
            If Owner IsNot Nothing Then Owner.Changed = True
        End Sub

        Friend Sub SetArm(arm As String)
            Me.Arm = arm
            Touch()
        End Sub

        Friend Function GetField(field As Integer, index As Integer) As String
            Dim text As String = Nothing
            Return If(Fields.TryGetValue(Tuple.Create(field, index), text), text, "")
        End Function

        Friend Sub SetField(field As Integer, index As Integer, text As String)
            Fields(Tuple.Create(field, index)) = If(text, "")
            Touch()
        End Sub

        Friend Function GetProp(name As String) As String
            Dim text As String = Nothing
            Return If(Props.TryGetValue(name, text), text, "")
        End Function

        Friend Sub SetProp(name As String, text As String)
            Props(name) = If(text, "")
            Touch()
        End Sub

        Friend Function GetDouble(name As String) As Double
            Dim value As Double
            Return If(Double.TryParse(GetProp(name), NumberStyles.Float, CultureInfo.InvariantCulture, value), value, 0)
        End Function

        Friend Sub SetDouble(name As String, value As Double)
            SetProp(name, value.ToString("R", CultureInfo.InvariantCulture))
        End Sub

        Friend Function GetBoolean(name As String, defaultValue As Boolean) As Boolean
            Dim value As Boolean
            Return If(Boolean.TryParse(GetProp(name), value), value, defaultValue)
        End Function

        Friend Sub SetBoolean(name As String, value As Boolean)
            SetProp(name, value.ToString(CultureInfo.InvariantCulture))
        End Sub

        ''' <summary>A flag kept only while it differs from its default, so the file lists the flags set.</summary>
        Friend Sub SetFlag(name As String, value As Boolean, defaultValue As Boolean)
            If value = defaultValue Then
                Props.Remove(name)
                Touch()
            Else
                SetBoolean(name, value)
            End If
        End Sub

        Friend Function GetInteger(name As String) As Integer
            Dim value As Integer
            Return If(Integer.TryParse(GetProp(name), NumberStyles.Integer, CultureInfo.InvariantCulture, value), value, 0)
        End Function

        Friend Sub SetInteger(name As String, value As Integer)
            SetProp(name, value.ToString(CultureInfo.InvariantCulture))
        End Sub

        ''' <summary>A copy with all the data, no owner and a serial of its own.</summary>
        Friend Function Copy() As CommandData
            Dim result As New CommandData() With {.Type = Type, .ID = ID, .Arm = Arm}
            For Each pair In Fields
                result.Fields.Add(pair.Key, pair.Value)
            Next
            For Each pair In Expressions
                result.Expressions.Add(pair.Key, pair.Value)
            Next
            For Each pair In Props
                result.Props.Add(pair.Key, pair.Value)
            Next
            For Each pair In Points
                result.Points.Add(pair.Key, CType(pair.Value.Clone(), Double()))
            Next
            For Each hit In Hits
                result.Hits.Add(CType(hit.Clone(), Double()))
            Next
            Return result
        End Function
    End Class

End Namespace
