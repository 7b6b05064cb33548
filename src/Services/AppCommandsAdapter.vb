' Forwards each application command to an injected service: the three open commands go to optional
' services, Exit goes to the exit service, and StartConversion runs the conversion service through
' StaTaskFactory with the shared progress reporter.
Imports System.Threading
Imports Serilog

Namespace Services
Public NotInheritable Class AppCommandsAdapter
    Implements IAppCommands

    Private ReadOnly _exitService As IExitService
    Private ReadOnly _conversionService As IConversionService
    Private ReadOnly _conversionProgress As IProgress(Of ConversionProgress)
    Private ReadOnly _pcdmisOpenService As IPcdmisOpenService
    Private ReadOnly _partProgramOpenService As IPartProgramOpenService

    Public Sub New(
        exitService As IExitService,
        conversionService As IConversionService,
        Optional conversionProgress As IProgress(Of ConversionProgress) = Nothing,
        Optional pcdmisOpenService As IPcdmisOpenService = Nothing,
        Optional partProgramOpenService As IPartProgramOpenService = Nothing)

        ' Only these two services are required, so a missing one fails here at construction rather
        ' than at the first Exit or StartConversion call.
        ArgumentNullException.ThrowIfNull(exitService, NameOf(exitService))
        ArgumentNullException.ThrowIfNull(conversionService, NameOf(conversionService))

        _exitService = exitService
        _conversionService = conversionService
        _conversionProgress = conversionProgress
        _pcdmisOpenService = pcdmisOpenService
        _partProgramOpenService = partProgramOpenService
    End Sub


    Public Sub OpenPcdmis() Implements IAppCommands.OpenPcdmis
        ' Does nothing when no PCDMIS open service was given; the two part program commands below
        ' behave the same way.
        _pcdmisOpenService?.Open()
    End Sub


    Public Sub OpenTactilePartProgram() Implements IAppCommands.OpenTactilePartProgram
        _partProgramOpenService?.OpenTactile()
    End Sub


    Public Sub OpenLaserPartProgram() Implements IAppCommands.OpenLaserPartProgram
        _partProgramOpenService?.OpenLaser()
    End Sub

    Public Sub [Exit]() Implements IAppCommands.Exit
        _exitService.[Exit]()
    End Sub

    ''' <summary>
    ''' An Async Sub gives callers no task to observe, so every exception from the run is caught and
    ''' logged here; the run gets CancellationToken.None and cannot be cancelled from this adapter.
    ''' </summary>
    Public Async Sub StartConversion() Implements IAppCommands.StartConversion
        Try
            Await StaTaskFactory.Run(
                Function()
                    Return _conversionService.RunAsync(
                        _conversionProgress,
                        CancellationToken.None)
                End Function)
        Catch ex As Exception
            Try
                Log.Error(ex, "AppCommandsAdapter.StartConversion failed")
            Catch
            End Try
        End Try
    End Sub
End Class
End Namespace
