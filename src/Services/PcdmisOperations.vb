' Each of the five Async members forwards to the Procedures method of the same base name and
' returns that method's Task as it is. Nothing here awaits the Task, wraps it or catches its
' errors, so completion and failures reach whoever awaits the returned Task.
Namespace Services
''' <summary>
''' Default <see cref="IPcdmisOperations"/> implementation that delegates
''' directly to the existing <see cref="Procedures"/> helpers.
''' </summary>
Public NotInheritable Class PcdmisOperations
    Implements IPcdmisOperations

    ''' <inheritdoc />
    Public Function CasoClearPlaneAsync() As Task Implements IPcdmisOperations.CasoClearPlaneAsync
        ' The caller receives the exact Task that Procedures returns.
        Return Procedures.CasoClearPlane()
    End Function

    ''' <inheritdoc />
    Public Function CasoMachineMovesAsync() As Task Implements IPcdmisOperations.CasoMachineMovesAsync
        Return Procedures.CasoMachineMoves()
    End Function

    ''' <inheritdoc />
    Public Function CasoRotABAsync() As Task Implements IPcdmisOperations.CasoRotABAsync
        Return Procedures.CasoRotAB()
    End Function

    ''' <inheritdoc />
    Public Function CasoMoveWristOffsetAsync() As Task Implements IPcdmisOperations.CasoMoveWristOffsetAsync
        Return Procedures.CasoMoveWristOffset()
    End Function

    ''' <inheritdoc />
    Public Function CasoMoveExclusiveAsync() As Task Implements IPcdmisOperations.CasoMoveExclusiveAsync
        Return Procedures.CasoMoveExclusive()
    End Function
End Class
End Namespace
