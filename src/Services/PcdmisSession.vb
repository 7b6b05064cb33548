Namespace Services
''' <summary>
''' Default <see cref="IPcdmisSession"/> implementation that aggregates the
''' existing <c>Procedures.*</c> shared state into a single facade.
'''
''' Exposes read-only handles to the application, part programs, command
''' collections and edit windows; <see cref="CurrentSourceCommand"/> and
''' <see cref="CurrentDestinationCommand"/> delegate to the <c>Cmd1</c>/<c>Cmd2</c>
''' fields. <see cref="AppendDestinationCommand"/> adds a command to the
''' destination program and synchronises <c>Cmd2</c>.
''' </summary>
Public NotInheritable Class PcdmisSession
    Implements IPcdmisSession

    ''' <summary>
    ''' Holds no state of its own. Every property reads or writes the Procedures fields at call
    ''' time, so changes made elsewhere are seen at once.
    ''' </summary>
    Sub New()
    End Sub

    ''' <inheritdoc />
    Public ReadOnly Property Application As PCDLRN.Application Implements IPcdmisSession.Application
        Get
            Return Procedures.PCDApp
        End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property SourcePartProgram As PCDLRN.PartProgram Implements IPcdmisSession.SourcePartProgram
        Get
            Return Procedures.PCDPP1
        End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property DestinationPartProgram As PCDLRN.PartProgram Implements IPcdmisSession.DestinationPartProgram
        Get
            Return Procedures.PCDPP2
        End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property SourceCommands As PCDLRN.Commands Implements IPcdmisSession.SourceCommands
        Get
            Return Procedures.CMDs1
        End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property DestinationCommands As PCDLRN.Commands Implements IPcdmisSession.DestinationCommands
        Get
            Return Procedures.CMDs2
        End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property SourceEditWindow As PCDLRN.EditWindow Implements IPcdmisSession.SourceEditWindow
        Get
            Return Procedures.PCD_EW1
        End Get
    End Property

    ''' <inheritdoc />
    Public ReadOnly Property DestinationEditWindow As PCDLRN.EditWindow Implements IPcdmisSession.DestinationEditWindow
        Get
            Return Procedures.PCD_EW2
        End Get
    End Property

    ''' <inheritdoc />
    Public Property CurrentSourceCommand As PCDLRN.Command Implements IPcdmisSession.CurrentSourceCommand
        Get
            ' Cmd1 is shared with PartProgramSourceLoader, which positions it on command 3 after
            ' loading.
            Return Procedures.Cmd1
        End Get
        Set(value As PCDLRN.Command)
            Procedures.Cmd1 = value
        End Set
    End Property

    ''' <inheritdoc />
    Public Property CurrentDestinationCommand As PCDLRN.Command Implements IPcdmisSession.CurrentDestinationCommand
        Get
            Return Procedures.Cmd2
        End Get
        Set(value As PCDLRN.Command)
            Procedures.Cmd2 = value
        End Set
    End Property

    ''' <inheritdoc />
    Public Function AppendDestinationCommand(commandType As Integer) As PCDLRN.Command _
        Implements IPcdmisSession.AppendDestinationCommand

        Dim pp As PCDLRN.PartProgram = DestinationPartProgram
        ' Throws NullReferenceException when no destination program is loaded in PCDPP2.
        pp.Commands.Add(CType(commandType, PCDLRN.OBTYPE), True)
        Dim newCmd As PCDLRN.Command = pp.Commands.LastCommand
        ' Cmd2 is synchronised to the new command so that later edits through
        ' CurrentDestinationCommand target it.
        CurrentDestinationCommand = newCmd
        Return newCmd
    End Function
End Class
End Namespace
