' Wraps another progress reporter and writes selected reports to the Serilog log before forwarding
' each report unchanged. State kept between calls decides what gets logged. The first report, each
' status change and the first report at 100% or more are logged at once. Other percent changes are
' logged only after the minimum interval has passed. Logging errors are swallowed, so forwarding
' always happens.
Imports Serilog

Namespace Services

    ''' <summary>
    ''' IProgress decorator that writes throttled entries to the application log right before forwarding.
    ''' The view model stays unaware of logging and the Serilog dependency. The first report, 100% completion
    ''' and status changes are always logged; percent changes are logged at most once per minimum interval.
    ''' </summary>
    Public NotInheritable Class LoggingConversionProgressReporter
        Implements IProgress(Of ConversionProgress)

        Private ReadOnly _inner As IProgress(Of ConversionProgress)
        Private ReadOnly _minInterval As TimeSpan
        ''' <summary>
        ''' -1 also stands for a report without a percent, so a missing percent is never a change.
        ''' </summary>
        Private _lastLoggedPercent As Integer = -1
        ''' <summary>
        ''' Milliseconds derived from Stopwatch, not wall-clock time.
        ''' </summary>
        Private _lastLoggedTicks As Long = 0
        Private _lastStatus As String
        Private _hasLogged As Boolean

        ''' <summary>
        ''' inner may be Nothing, and then reports are only logged; the interval defaults to 250 ms.
        ''' </summary>
        Public Sub New(ByVal inner As IProgress(Of ConversionProgress), Optional ByVal minInterval As TimeSpan? = Nothing)
            _inner = inner
            _minInterval = If(minInterval, TimeSpan.FromMilliseconds(250))
        End Sub

        Public Sub Report(ByVal value As ConversionProgress) Implements IProgress(Of ConversionProgress).Report
            Try
                LogIfNeeded(value)
            Catch
            End Try
            _inner?.Report(value)
        End Sub

        Private Sub LogIfNeeded(ByVal value As ConversionProgress)
            If value Is Nothing Then Exit Sub

            ' With a frequency of 10,000,000 ticks per second, dividing by 10,000 turns the
            ' timestamp into milliseconds.
            Dim nowTicks As Long = Stopwatch.GetTimestamp() \ (Stopwatch.Frequency \ 1000)
            Dim percent As Integer = If(value.Percent.HasValue, value.Percent.Value, -1)
            Dim status As String = value.StatusText

            Dim isFirst As Boolean = Not _hasLogged
            ' This fires once: after 100 is logged, a further 100 is no longer a completion.
            Dim isCompletion As Boolean = (percent >= 100 AndAlso _lastLoggedPercent < 100)
            Dim isPercentChange As Boolean = (percent >= 0 AndAlso percent <> _lastLoggedPercent)
            ' A Nothing status neither counts as a change nor replaces the remembered one.
            Dim isStatusChange As Boolean = (status IsNot Nothing AndAlso Not String.Equals(status, _lastStatus, StringComparison.Ordinal))
            Dim elapsed As Long = nowTicks - _lastLoggedTicks
            ' With the last log at 1000 ms, a change from 40% to 41% at 1200 ms is skipped, and
            ' one at 1260 ms is logged.
            Dim throttleOk As Boolean = (elapsed >= CLng(_minInterval.TotalMilliseconds))

            If isFirst OrElse isCompletion OrElse isStatusChange OrElse (isPercentChange AndAlso throttleOk) Then
                _hasLogged = True
                _lastLoggedPercent = percent
                _lastLoggedTicks = nowTicks
                If status IsNot Nothing Then _lastStatus = status
                Log.Information("Conversion progress: {Percent}% | {ProgressText} | Status={StatusText} | Elapsed={ElapsedText} | Remaining={EstimatedText}",
                    If(percent >= 0, CType(percent, Object), "--"),
                    If(value.ProgressText, String.Empty),
                    If(status, String.Empty),
                    If(value.ElapsedText, String.Empty),
                    If(value.EstimatedText, String.Empty))
            End If
        End Sub

    End Class

End Namespace
