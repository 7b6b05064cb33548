Imports PCDLRN

Namespace Services

    ''' <summary>
    ''' Owns and exposes access to the five-or-so PC-DMIS COM objects that make up the active
    ''' conversion session
    '''
    ''' </summary>
    Public Interface IPcdmisSession

        ''' <summary>
        ''' Source and destination share one Application, but each side has its own program,
        ''' commands and edit window.
        ''' </summary>
        ReadOnly Property Application As PCDLRN.Application
        ReadOnly Property SourcePartProgram As PartProgram
        ReadOnly Property DestinationPartProgram As PartProgram
        ReadOnly Property SourceCommands As PCDLRN.Commands
        ReadOnly Property DestinationCommands As PCDLRN.Commands
        ReadOnly Property SourceEditWindow As EditWindow
        ReadOnly Property DestinationEditWindow As EditWindow

        ' Points to the commande currently under conversion.
        Property CurrentSourceCommand As Command
        ''' <summary>
        ''' Keep both current commands in step so each source command matches the destination
        ''' command being built from it.
        ''' </summary>
        Property CurrentDestinationCommand As Command

        ' Append and return a Destination commands based on the assigned source command type
        Function AppendDestinationCommand(commandType As Integer) As Command

    End Interface

End Namespace
