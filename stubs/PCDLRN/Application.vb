' Plain stand-in for PC-DMIS's automation library PCDLRN (the application object and its part
' program list), written from the program's callers. Mono's CreateObject(progId) makes the class
' whose ProgId, or full name when it has none, is progId (case does not matter): "PCDLRN.Application"
' makes an Application and "PCDLRN.Application.14.1", the version it reports, a VersionedApplication.
' A real PC-DMIS is one process: every Application made in this process shares one set of open
' part programs (Host), one active program and one edit-window clipboard. The programs still
' held, when changed since they were read or written, are written to their files when the
' process ends.
Imports System.Runtime.InteropServices

Namespace PCDLRN

    ''' <summary>The PC-DMIS application. Version 2019 R1 (14.1).</summary>
    <ProgId("PCDLRN.Application")>
    Public Class Application

        Public Property Visible As Boolean
            Get
                Return Host.Visible
            End Get
            Set(value As Boolean)
                Host.Visible = value
            End Set
        End Property

        Public Property VerboseDialogs As Boolean
            Get
                Return Host.VerboseDialogs
            End Get
            Set(value As Boolean)
                Host.VerboseDialogs = value
            End Set
        End Property

        Public ReadOnly Property VersionString As String
            Get
                Return "2019 R1"
            End Get
        End Property

        Public ReadOnly Property MajorVersion As Integer
            Get
                Return 14
            End Get
        End Property

        Public ReadOnly Property MinorVersion As Integer
            Get
                Return 1
            End Get
        End Property

        ''' <summary>The program that edit operations and new commands go to; Nothing when none is open.</summary>
        Public Property ActivePartProgram As PartProgram
            Get
                Return Host.Active
            End Get
            Set(value As PartProgram)
                Host.Active = value
            End Set
        End Property

        Public ReadOnly Property PartPrograms As PartPrograms
            Get
                Return New PartPrograms()
            End Get
        End Property

        ''' <summary>Closes every open program, writing those changed since they were read or written.</summary>
        Public Sub Quit()
            For Each program In Host.Programs.ToArray()
                program.Close()
            Next
        End Sub
    End Class

    ''' <summary>The application made by the versioned ProgId (one ProgId a class).</summary>
    <ProgId("PCDLRN.Application.14.1")>
    Friend NotInheritable Class VersionedApplication
        Inherits Application
    End Class

    ''' <summary>The open part programs.</summary>
    Public Class PartPrograms

        Friend Sub New()
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Host.Programs.Count
            End Get
        End Property

        ''' <summary>The program at a 1-based index, or with that name (file name); Nothing when none.</summary>
        Public Function Item(nameOrIndex As Object) As PartProgram
            If TypeOf nameOrIndex Is String Then
                Return Host.Programs.Find(Function(p) String.Equals(p.Name, CStr(nameOrIndex), StringComparison.OrdinalIgnoreCase))
            End If
            Dim index = Convert.ToInt32(nameOrIndex)
            If index < 1 OrElse index > Host.Programs.Count Then Return Nothing
            Return Host.Programs(index - 1)
        End Function

        ''' <summary>
        ''' Reads a part program file (the stand-in's format, PartProgramFile.vb) and makes it the
        ''' active program. A program already open from the same file is made active again.
        ''' </summary>
        Public Function Open(name As String, machineName As String) As PartProgram
            Dim program = Host.Programs.Find(Function(p) String.Equals(p.FullName, name, StringComparison.OrdinalIgnoreCase))
            If program Is Nothing Then
                program = PartProgramFile.Read(name)
                Host.Programs.Add(program)
            End If
            Host.Active = program
            Return program
        End Function

        ''' <summary>
        ''' Creates a new program as a new PC-DMIS program starts: the start alignment, the mode
        ''' (draft change), the probe to load and its tip. It becomes the active program and is
        ''' written to its file at once.
        ''' </summary>
        Public Function Add(name As String, units As UNITTYPE, machineName As String, probeName As String) As PartProgram
            Dim program As New PartProgram(name) With {.Units = units}
            Dim commands = program.Commands
            commands.Add(OBTYPE.PCD_ALIGNMENT, True).ID = "A0"
            commands.Add(OBTYPE.PCD_DRAFT_CHANGE_COMMAND, True)
            commands.Add(OBTYPE.PCD_LOAD_PROBE_COMMAND, True).LoadProbeCommand.FileName = probeName
            commands.Add(OBTYPE.PCD_TIP_COMMAND, True).ActiveTipCommand.TipID = "T1A0B0"
            Host.Programs.Add(program)
            Host.Active = program
            program.Write()
            Return program
        End Function
    End Class

    ''' <summary>The state every Application of this process shares.</summary>
    Friend NotInheritable Class Host
        Friend Shared ReadOnly Programs As New List(Of PartProgram)
        Friend Shared Active As PartProgram
        Friend Shared Visible As Boolean
        Friend Shared VerboseDialogs As Boolean = True
        ''' <summary>Copies of the commands the last CopySelectedToClipboard took.</summary>
        Friend Shared Clipboard As New List(Of CommandData)
        Private Shared _written As Boolean

        Shared Sub New()
            AddHandler AppDomain.CurrentDomain.ProcessExit, AddressOf WriteAll
            AddHandler AppDomain.CurrentDomain.DomainUnload, AddressOf WriteAll
        End Sub

        ''' <summary>Writes every program still held that changed since it was read or written.</summary>
        Private Shared Sub WriteAll(sender As Object, e As EventArgs)
            If _written Then Return
            _written = True
            For Each program In Programs.ToArray()
                Try
                    If program.Changed Then program.Write()
                Catch
                    ' Nothing can report a failed write while the process ends.
                End Try
            Next
        End Sub

        Friend Shared Sub Remove(program As PartProgram)
            Programs.Remove(program)
            If Active Is program Then
                Active = If(Programs.Count > 0, Programs(Programs.Count - 1), Nothing)
            End If
        End Sub
    End Class

End Namespace
