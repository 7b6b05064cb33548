Namespace Services

    ''' <summary>
    ''' Owns the conversion stopwatch and the timestamp taken at conversion
    ''' start. Produces a <see cref="ConversionRunContext"/> which is then
    ''' threaded through the run unchanged.
    ''' </summary>
    Public Interface IConversionClock

        ''' <summary>
        ''' Call this once at run start and pass the returned context to FormatElapsed. For example,
        ''' 45 min 12 s gives 00:45:12, or 45:12 with shortHours.
        ''' </summary>
        Function BeginRun() As ConversionRunContext

        ' Formats the elapsed time of this run as a HH:MM:SS string (or, if
        ' shortHours is True, MM:SS when the run has not crossed the one-hour
        ' boundary).
        Function FormatElapsed(context As ConversionRunContext, now As Date, Optional shortHours As Boolean = False) As String

    End Interface

End Namespace
