' Captures a run's start time with its display text and turns the time since that start into a
' clock-style elapsed string.
Namespace Services
Public NotInheritable Class ConversionClock
    Implements IConversionClock

    Public Function BeginRun() As ConversionRunContext Implements IConversionClock.BeginRun
        Dim runStartTime As DateTime = Now
        Dim startTimeText As String = Format(runStartTime, "dd/MMM/yyyy  HH:mm")
        StartTime = runStartTime
        Return New ConversionRunContext(runStartTime, startTimeText)
    End Function

    Public Function FormatElapsed(context As ConversionRunContext, now As DateTime, Optional shortHours As Boolean = False) As String Implements IConversionClock.FormatElapsed
        Dim pattern As String = If(shortHours, "H:mm:ss", "HH:mm:ss")
        ' The OLE date difference is in days and is formatted as a time of day, so 1 h 30 min 15 s
        ' gives 01:30:15, or 1:30:15 with shortHours.
        Return Format(DateTime.FromOADate(now.ToOADate() - context.StartTime.ToOADate()), pattern)
    End Function

End Class
End Namespace
