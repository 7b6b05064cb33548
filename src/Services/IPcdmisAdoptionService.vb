Imports LaserConverter.ViewModel

Namespace Services

    ''' <summary>
    ''' Detects an already-running PC-DMIS session, loads its engine into it,
    ''' and (depending on availability):
    ''' - when missing : guesses the active version so the version selector
    ''' can be pre-populated;
    ''' - when found   : attaches to the running instance, opens the source
    ''' and destination programs already in use, loads
    ''' the probe files and synchronizes all UI state.
    ''' </summary>
    Public Interface IPcdmisAdoptionService

        ' Returns True when a selectable version is found.
        Function PreselectRunningVersion(vm As AppWindowView) As Boolean
        ''' <summary>
        ''' The service holds no UI controls, so the blinker and bridge are passed in and carry
        ''' every UI effect of adopting a running instance.
        ''' </summary>
        Sub AttachAndAdoptIfRunning(vm As AppWindowView,
                                    blinker As IProbeStatusBlinker,
                                    bridge As IPcdmisAdoptionUiBridge)

    End Interface

End Namespace
