Imports System.Threading

Namespace Services
    Partial Public NotInheritable Class ConversionService

        ''' <summary>
        ''' Shared with the operations. TryHandleCommandAsync writes the command it dispatches into
        ''' this session before awaiting the operation.
        ''' </summary>
        Private ReadOnly _session As IPcdmisSession
        Private ReadOnly _diagnostics As IConversionDiagnostics
        Private ReadOnly _operations As IPcdmisOperations
        Private ReadOnly _defaultProgress As IProgress(Of ConversionProgress)
        Private ReadOnly _clock As IConversionClock
        Private ReadOnly _preflight As IConversionPreflight
        Private ReadOnly _logWriter As IConversionLogWriter
        Private ReadOnly _finalizer As IConversionFinalizer
        Private ReadOnly _lifecycle As IPcdmisLifecycleService
        Private ReadOnly _uiBridge As IConversionUiBridge
        ''' <summary>
        ''' Exposed read-only through CurrentRunContext.
        ''' </summary>
        Private _currentRunContext As ConversionRunContext

        ''' <summary>
        ''' Session, operations and default progress left at Nothing get their default
        ''' implementations; a run started without progress then reports to the application log only.
        ''' </summary>
        Public Sub New(session As IPcdmisSession,
                       diagnostics As IConversionDiagnostics,
                       operations As IPcdmisOperations,
                       defaultProgress As IProgress(Of ConversionProgress),
                       clock As IConversionClock,
                       preflight As IConversionPreflight,
                       logWriter As IConversionLogWriter,
                       finalizer As IConversionFinalizer,
                       lifecycle As IPcdmisLifecycleService,
                       uiBridge As IConversionUiBridge)
            _session = If(session, New PcdmisSession())
            ' The other seven collaborators are stored exactly as passed, so a Nothing argument
            ' here stays Nothing.
            _diagnostics = diagnostics
            _operations = If(operations, New PcdmisOperations())
            _defaultProgress = If(defaultProgress, New LoggingConversionProgressReporter(Nothing))
            _clock = clock
            _preflight = preflight
            _logWriter = logWriter
            _finalizer = finalizer
            _lifecycle = lifecycle
            _uiBridge = uiBridge
        End Sub

        Public ReadOnly Property CurrentRunContext As ConversionRunContext Implements IConversionService.CurrentRunContext
            Get
                Return _currentRunContext
            End Get
        End Property

        Public Function RunAsync(progress As IProgress(Of ConversionProgress), Optional cancellationToken As CancellationToken = Nothing) As Task Implements IConversionService.RunAsync
            ' The fallback is chosen per call: passing a progress to one run does not change the
            ' reporter a later run without one gets. An omitted token is the default
            ' CancellationToken, which never signals cancellation.
            Return RunAsyncCore(If(progress, _defaultProgress), cancellationToken)
        End Function

        ''' <summary>
        ''' The machine motions that the type switch drops (moves, clearance plane, rotary table,
        ''' wrist and exclusive moves) are converted through the operations when machine motion is
        ''' converted. True when the command was handled here.
        ''' </summary>
        Public Async Function TryHandleCommandAsync(cmd As PCDLRN.Command, sourcePartProgramLine As Long, Optional options As ConversionOptions = Nothing) As Task(Of Boolean) Implements IConversionService.TryHandleCommandAsync
            ' OrElse stops at a null command, so options are not read and the session is left
            ' untouched. Missing options are rebuilt from the globals on every call, so a change
            ' to them between calls takes effect on the next one.
            If cmd Is Nothing OrElse Not If(options, ConversionOptions.FromGlobals()).ConvertMachineMotion Then Return False
            ' Each Case only picks a delegate. The session write and the await then happen once,
            ' after a match.
            Dim operation As Func(Of Task)
            Select Case cmd.Type
                ' These four move kinds all go to the same operation.
                Case PCDLRN.DMIS_CMDS.CMD_MOVE, PCDLRN.DMIS_CMDS.CMD_MOVEPOINT, PCDLRN.DMIS_CMDS.CMD_MOVEPOINTCPLATE, PCDLRN.DMIS_CMDS.CMD_CLEARPMOVEPOINT
                    operation = AddressOf _operations.CasoMachineMovesAsync
                Case PCDLRN.DMIS_CMDS.CMD_CLEARPLANE
                    operation = AddressOf _operations.CasoClearPlaneAsync
                Case PCDLRN.DMIS_CMDS.CMD_MOVEROTAB
                    operation = AddressOf _operations.CasoRotABAsync
                Case PCDLRN.DMIS_CMDS.CMD_MOVEWRISTOFFSET
                    operation = AddressOf _operations.CasoMoveWristOffsetAsync
                Case PCDLRN.DMIS_CMDS.CMD_MOVEEXCLUSIVE
                    operation = AddressOf _operations.CasoMoveExclusiveAsync
                ' An unlisted type returns False before the session is written, so the caller's
                ' other handling still runs.
                Case Else
                    Return False
            End Select
            ' The operations copy the session's current source command.
            _session.CurrentSourceCommand = cmd
            ' An exception from the operation reaches the caller instead of a False result. True
            ' is returned only after the operation has completed.
            Await operation()
            Return True
        End Function

    End Class
End Namespace
