' Contract for an asynchronous conversion run, with progress reports and optional cancellation,
' plus per-command conversion.
Imports System.Threading
Imports System.Threading.Tasks

Namespace Services

    Public Interface IConversionService

        Function RunAsync(progress As IProgress(Of ConversionProgress), Optional cancellationToken As CancellationToken = Nothing) As Task

        Function TryHandleCommandAsync(cmd As PCDLRN.Command, sourcePartProgramLine As Long, Optional options As ConversionOptions = Nothing) As Task(Of Boolean)

        ''' <summary>
        ''' Exposes the run context, the type that IConversionClock.BeginRun produces.
        ''' </summary>
        ReadOnly Property CurrentRunContext As ConversionRunContext

    End Interface

End Namespace
