Imports LaserConverter.Models.Localization

Namespace Services
    ''' <summary>
    ''' Snapshot captured at the start of a conversion run. The view layer uses
    ''' this to start the elapsed-time display and to label the start-time status
    ''' line.
    ''' </summary>
    Public NotInheritable Class ConversionRunContext

        Public ReadOnly Property StartTime As Date
        Public ReadOnly Property FormattedStartTime As String

        ''' <summary>
        ''' Nothing checks that the two values describe the same moment; the caller must keep them
        ''' consistent.
        ''' </summary>
        Public Sub New(startTime As Date, formattedStartTime As String)
            Me.StartTime = startTime
            Me.FormattedStartTime = formattedStartTime
        End Sub

        ''' <summary>
        ''' Evaluated on every read, not cached. It formats FormattedStartTime into the
        ''' "Status_StartTime_Format" resource.
        ''' </summary>
        Public ReadOnly Property StartTimeLabel As String
            Get
                Return LocalizedResource.LookupFormat("Status_StartTime_Format", "Start time: {0}", FormattedStartTime)
            End Get
        End Property
    End Class
End Namespace
