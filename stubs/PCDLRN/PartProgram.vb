' Plain stand-in for PC-DMIS's automation library PCDLRN (a part program, its command list and
' its windows), written from the program's callers. A program holds its commands in order in
' memory; PartProgramFile.vb reads and writes them.

Namespace PCDLRN

    ''' <summary>An open part program.</summary>
    Public Class PartProgram
        Friend ReadOnly Nodes As New List(Of CommandData)
        ''' <summary>The insertion point: Commands.Add inserts after it (at the end when Nothing).</summary>
        Friend Current As CommandData
        ''' <summary>The commands selected in the edit window.</summary>
        Friend ReadOnly Selection As New List(Of CommandData)
        ''' <summary>True when the program changed since it was read or written.</summary>
        Friend Changed As Boolean
        Friend FullName As String
        Private _units As UNITTYPE
        Private _connectedToSlave As Boolean
        Private _currentArm As Integer = 1
        Private ReadOnly _commands As Commands
        Private ReadOnly _editWindow As EditWindow
        Private ReadOnly _cadWindows As New CadWindows()
        Private ReadOnly _reportWindow As New ReportWindow()

        Friend Sub New(fullName As String)
            Me.FullName = fullName
            _commands = New Commands(Me)
            _editWindow = New EditWindow(Me)
        End Sub

        ''' <summary>The file name, e.g. "Part.prg".</summary>
        Public ReadOnly Property Name As String
            Get
                Return FullName.Substring(FullName.LastIndexOfAny({"/"c, "\"c}) + 1)
            End Get
        End Property

        ''' <summary>The folder of the file, e.g. "C:\Progs" (empty for a bare file name).</summary>
        Public ReadOnly Property Path As String
            Get
                Return FullName.Substring(0, Math.Max(0, FullName.LastIndexOfAny({"/"c, "\"c})))
            End Get
        End Property

        Public Property Units As UNITTYPE
            Get
                Return _units
            End Get
            Friend Set(value As UNITTYPE)
                _units = value
                Changed = True
            End Set
        End Property

        ''' <summary>True for a dual-arm (master/slave) program.</summary>
        Public ReadOnly Property ConnectedToSlave As Boolean
            Get
                Return _connectedToSlave
            End Get
        End Property

        Friend Sub SetConnectedToSlave(value As Boolean)
            _connectedToSlave = value
        End Sub

        Public Sub ToggleMasterSlaveMode()
            _connectedToSlave = Not _connectedToSlave
            Changed = True
        End Sub

        ''' <summary>The arm new commands go to: 1 master, 2 slave.</summary>
        Public Property CurrentArm As Integer
            Get
                Return _currentArm
            End Get
            Set(value As Integer)
                _currentArm = value
            End Set
        End Property

        Public ReadOnly Property Commands As Commands
            Get
                Return _commands
            End Get
        End Property

        Public ReadOnly Property EditWindow As EditWindow
            Get
                Return _editWindow
            End Get
        End Property

        Public ReadOnly Property CadWindows As CadWindows
            Get
                Return _cadWindows
            End Get
        End Property

        Public ReadOnly Property ReportWindow As ReportWindow
            Get
                Return _reportWindow
            End Get
        End Property

        Public Sub Activate()
            Host.Active = Me
        End Sub

        ''' <summary>Closes the program, writing it first when it changed since it was read or written.</summary>
        Public Sub Quit()
            Close()
        End Sub

        ''' <summary>Closes the program, writing it first when it changed since it was read or written.</summary>
        Public Sub Close()
            If Changed Then Write()
            Host.Remove(Me)
        End Sub

        Friend Sub Write()
            PartProgramFile.Write(Me, FullName)
            Changed = False
        End Sub

        ''' <summary>Inserts a command after the insertion point and makes it the insertion point.</summary>
        Friend Sub Insert(node As CommandData)
            node.Owner = Me
            If Current Is Nothing OrElse Current Is Nodes.LastOrDefault() Then
                Nodes.Add(node)
            Else
                Nodes.Insert(Nodes.IndexOf(Current) + 1, node)
            End If
            Current = node
            Changed = True
        End Sub
    End Class

    ''' <summary>The commands of a part program, 1-based.</summary>
    Public Class Commands
        Private ReadOnly _program As PartProgram

        Friend Sub New(program As PartProgram)
            _program = program
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _program.Nodes.Count
            End Get
        End Property

        ''' <summary>
        ''' The command at a 1-based index, or the first whose ID is the given text (case does not
        ''' matter), e.g. the label "CONV_START". Nothing when there is none.
        ''' </summary>
        Public Function Item(nameOrIndex As Object) As Command
            If TypeOf nameOrIndex Is String Then
                Dim id = CStr(nameOrIndex)
                Return Command.Wrap(_program.Nodes.Find(Function(n) String.Equals(n.ID, id, StringComparison.OrdinalIgnoreCase)))
            End If
            Dim index = Convert.ToInt32(nameOrIndex)
            If index < 1 OrElse index > _program.Nodes.Count Then Return Nothing
            Return Command.Wrap(_program.Nodes(index - 1))
        End Function

        ''' <summary>Adds a command of the given type after the insertion point and returns it; it becomes the insertion point.</summary>
        Public Function Add(type As OBTYPE, autoPosition As Boolean) As Command
            Dim node As New CommandData() With {.Type = type}
            node.Arm = If(_program.CurrentArm = 2, CommandData.SlaveArm, CommandData.MasterArm)
            _program.Insert(node)
            Return Command.Wrap(node)
        End Function

        ''' <summary>Makes the command the insertion point; False when it is not in this program.</summary>
        Public Function InsertionPointAfter(command As Command) As Boolean
            Return SetCurrentCommand(command)
        End Function

        ''' <summary>Makes the command the current one (the insertion point); False when it is not in this program.</summary>
        Public Function SetCurrentCommand(command As Command) As Boolean
            If command Is Nothing OrElse command.Node.Owner IsNot _program Then Return False
            _program.Current = command.Node
            Return True
        End Function

        ''' <summary>The current command: the last one added, pasted or set; Nothing when none is.</summary>
        Public ReadOnly Property CurrentCommand As Command
            Get
                Return Command.Wrap(_program.Current)
            End Get
        End Property

        Public ReadOnly Property LastCommand As Command
            Get
                Return Command.Wrap(_program.Nodes.LastOrDefault())
            End Get
        End Property

        ''' <summary>
        ''' The alignment in force at the current command: the last alignment start
        ''' (OBTYPE.PCD_ALIGNMENT) at or before it, or before the end when there is no current
        ''' command. Nothing when there is none.
        ''' </summary>
        Public ReadOnly Property CurrentAlignment As Command
            Get
                Dim last = If(_program.Current Is Nothing, _program.Nodes.Count - 1, _program.Nodes.IndexOf(_program.Current))
                For i = last To 0 Step -1
                    If _program.Nodes(i).Type = OBTYPE.PCD_ALIGNMENT Then Return Command.Wrap(_program.Nodes(i))
                Next
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The edit window. Selection, copy and paste work on its own program, through a clipboard
    ''' that the stand-in keeps for itself.
    ''' </summary>
    Public Class EditWindow
        Private ReadOnly _program As PartProgram

        Friend Sub New(program As PartProgram)
            _program = program
        End Sub

        Public Property Visible As Boolean

        ''' <summary>Switches to command mode; the selection is cleared.</summary>
        Public Sub CommandMode()
            _program.Selection.Clear()
        End Sub

        ''' <summary>Switches to summary mode; the selection is cleared.</summary>
        Public Sub SummaryMode()
            _program.Selection.Clear()
        End Sub

        ''' <summary>Adds the program's current command to the selection.</summary>
        Public Sub SelectCommand()
            If _program.Current IsNot Nothing AndAlso Not _program.Selection.Contains(_program.Current) Then
                _program.Selection.Add(_program.Current)
            End If
        End Sub

        ''' <summary>Puts copies of the selected commands, in program order, on the clipboard.</summary>
        Public Sub CopySelectedToClipboard()
            Host.Clipboard = _program.Nodes.Where(Function(n) _program.Selection.Contains(n)).Select(Function(n) n.Copy()).ToList()
        End Sub

        ''' <summary>Inserts copies of the clipboard's commands after the insertion point; the last becomes the insertion point.</summary>
        Public Sub PasteFromClipboard()
            For Each node In Host.Clipboard
                _program.Insert(node.Copy())
            Next
        End Sub
    End Class

    ''' <summary>The CAD windows of a program (one).</summary>
    Public Class CadWindows
        Private ReadOnly _window As New CadWindow()

        Friend Sub New()
        End Sub

        ''' <summary>The CAD window at a 1-based index; Nothing for any other index.</summary>
        Public Function Item(index As Object) As CadWindow
            Return If(Convert.ToInt32(index) = 1, _window, Nothing)
        End Function
    End Class

    Public Class CadWindow
        Friend Sub New()
        End Sub

        Public Property Visible As Boolean
    End Class

    Public Class ReportWindow
        Friend Sub New()
        End Sub

        Public Property Visible As Boolean
    End Class

End Namespace
