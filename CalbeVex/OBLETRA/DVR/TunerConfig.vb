Imports System.Xml.Serialization
Imports CaptureAndConvert

Namespace OBLETRA
    ''' <summary>
    ''' The 24-7 configuration (config.xml): one Tuner per tuner friendly id, in id order. A Tuner
    ''' is also one item of a tuner's action queue (XmlDVRTunerAction).
    ''' </summary>
    <Serializable()> _
    <XmlRoot("Param")> _
    Public Class TunerConfig

        <XmlElement("Tuner")> _
        Public Tuners As New List(Of Tuner)
        ''' <summary>The device's account, place (state, region, country dialling code) and address.</summary>
        Public AccountID As Integer
        Public State As String = String.Empty
        Public Region As String = String.Empty
        Public CountryCode As Int16
        Public IP4Adress As String = String.Empty

        <Serializable()> _
        Public Class Tuner
            <XmlAttribute()> _
            Public ID As Integer
            Public Action As TunerActions = TunerActions.None
            Public Status As TunerWorkStates = TunerWorkStates.NONE
            Public VideoSource As TunerInput = TunerInput.DVBT
            Public Frequency As Integer
            Public ONID As Integer
            Public TSID As Integer
            Public SID As Integer
            ''' <summary>
            ''' The channel (service) name.
            ''' </summary>
            <XmlAttribute()> _
            Public SubChannel As String = String.Empty
            ''' <summary>
            ''' Times as CalbeVex.ToDateTimeString_ISO8601 writes them. In config.xml only their
            ''' time of day counts: the daily schedule.
            ''' </summary>
            Public StartTime As String = String.Empty
            Public StopTime As String = String.Empty
            Public SnapshotTime As String = String.Empty
            Public StartTimeActual As String = String.Empty
            ''' <summary>
            ''' File name of the recording, once stopped.
            ''' </summary>
            Public OutputFile As String = String.Empty
            Public SBEProfile As String = String.Empty
            ''' <summary>The tuner also receives digital radio (DAB+).</summary>
            Public SupportDABT As Boolean
            Public LiveStreamingMode As LiveStreamingModes = LiveStreamingModes.None
            Public LiveStreamingQuality As LiveStreamingQuality = LiveStreamingQuality.High

            Public Function StartTimeValue() As DateTime
                Return Utility.CalbeVex.Instance().ParseDate(StartTime, False)
            End Function

            Public Function StopTimeValue() As DateTime
                Return Utility.CalbeVex.Instance().ParseDate(StopTime, False)
            End Function

            <XmlIgnore()> _
            Public ReadOnly Property IsScanDVBT() As Boolean
                Get
                    Return Action = TunerActions.ScanDVBT OrElse Action = TunerActions.DVBTScan
                End Get
            End Property

            Public Function IsTunerAction_START_CAPTURE_SCHEDULE() As Boolean
                Return Action = TunerActions.ScheduleCapture
            End Function

            Public Function IsTunerAction_STOP_CAPTURE() As Boolean
                Return Action = TunerActions.Stop_Capture OrElse Action = TunerActions.CaptureStop OrElse Action = TunerActions.STOP_CAPTURE_SCHEDULE
            End Function

            Public Function IsTunerAction_STOP_PREVIEW() As Boolean
                Return Action = TunerActions.Stop_Preview OrElse Action = TunerActions.PreviewStop
            End Function

            ''' <summary>
            ''' The recording of this item has ended, one way or another.
            ''' </summary>
            Public Function IsTunerCapturingDone() As Boolean
                Select Case Status
                    Case TunerWorkStates.IsRecordingStopped, TunerWorkStates.RecordingDeleted, TunerWorkStates.EncounteredException, _
                         TunerWorkStates.LowHDSpace, TunerWorkStates.Error, TunerWorkStates.Complete, TunerWorkStates.DONE
                        Return True
                End Select
                Return False
            End Function

            Public Function IsTunerRecordingDeleted() As Boolean
                Return Status = TunerWorkStates.RecordingDeleted
            End Function

            Public Function IsValidSBEProfile() As Boolean
                Return Not String.IsNullOrEmpty(SBEProfile)
            End Function

            Public Function IsValidOutputFile() As Boolean
                Return Not String.IsNullOrEmpty(OutputFile)
            End Function

            Public Overrides Function ToString() As String
                Return String.Format("{0} {1} {2} {3}-{4} ({5}/{6}/{7}/{8}) {9}", ID, Action, SubChannel, StartTime, StopTime, Frequency, ONID, TSID, SID, Status)
            End Function
        End Class

    End Class
End Namespace
