Namespace Services

    ''' <summary>
    ''' Set of high-level PC-DMIS manipulations (-> contextual sequences of
    ''' successive commands). Each operation encapsulates several raw move
    ''' commands plus the associated bridge calls into PC-DMIS.
    '''
    ''' Implementation lives in the UI layer
    ''' </summary>
    Public Interface IPcdmisOperations

        ''' <summary>
        ''' Each operation issues several successive move commands, so await one before starting the
        ''' next.
        ''' </summary>
        Function CasoClearPlaneAsync() As Task
        Function CasoMachineMovesAsync() As Task
        Function CasoRotABAsync() As Task
        Function CasoMoveWristOffsetAsync() As Task
        Function CasoMoveExclusiveAsync() As Task

    End Interface

End Namespace
