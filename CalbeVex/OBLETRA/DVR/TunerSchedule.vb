Imports CaptureAndConvert
Imports CaptureAndConvert.Graphs

Namespace OBLETRA
    ''' <summary>
    ''' One event of a tuner's schedule: when it fires.
    ''' </summary>
    Public Class TunerScheduleEvent
        Public Property EventType As RecordingEvents
        Public Property StartTime As DateTime

        Public Sub New(ByVal eventType As RecordingEvents, ByVal startTime As DateTime)
            Me.EventType = eventType
            Me.StartTime = startTime
        End Sub
    End Class

    ''' <summary>
    ''' What a tuner records and when: the service to tune to and the record start, stop and
    ''' snapshot events (CalbeVex.GetTunerSchedule).
    ''' </summary>
    Public Class TunerSchedule
        Public Property TuningService As ICVTunerInput
        Public Property RecStart As TunerScheduleEvent
        Public Property RewStop As TunerScheduleEvent
        Public Property Snapshot As TunerScheduleEvent

        ''' <summary>
        ''' The service as a DVB service; Nothing for other inputs.
        ''' </summary>
        Public Function DVBTunerService() As DvbService
            Return TryCast(TuningService, DvbService)
        End Function

        Public ReadOnly Property Frequency As UInteger
            Get
                Return TuningService.Frequency
            End Get
        End Property

        Public ReadOnly Property ServiceName As String
            Get
                Return TuningService.ChannelName
            End Get
        End Property

        Public Function IsValidSubtitle() As Boolean
            Return DVBTunerService() IsNot Nothing AndAlso DVBTunerService().IsValidSubtitle()
        End Function
    End Class
End Namespace
