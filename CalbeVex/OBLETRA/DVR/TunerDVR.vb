Imports System.Xml.Serialization
Imports CaptureAndConvert

Namespace OBLETRA
    ''' <summary>
    ''' What the DVR (DigitalVideoRecorder) reads of a queue item: the extra stream ids and title,
    ''' and the state predicates its action queue and tuner controls filter on.
    ''' </summary>
    Partial Public Class TunerConfig

        Partial Public Class Tuner
            Public AudioID As Integer
            Public VideoID As Integer
            Public Title As String = String.Empty

            ''' <summary>
            ''' A schedule item counts as starting soon this many seconds before its start time.
            ''' </summary>
            Private Const StartSoonSeconds As Integer = 60
            ''' <summary>
            ''' The minimum recording length the DVR lets a user stop.
            ''' </summary>
            Private Const MinimumRecordingSeconds As Integer = 5

            Public Function StartTimeActualValue() As DateTime
                If String.IsNullOrEmpty(StartTimeActual) Then Return StartTimeValue()
                Return Utility.CalbeVex.Instance().ParseDate(StartTimeActual, False)
            End Function

            ''' <summary>
            ''' A video brought in from a file rather than recorded by a tuner.
            ''' </summary>
            Public Function IsExternalItem() As Boolean
                Return Action = TunerActions.IGNORE_ACTION
            End Function

            Public Function IsTunerAction_ADD_EXTERNAL_VIDEO() As Boolean
                Return IsExternalItem()
            End Function

            Public Function IsInputExternal() As Boolean
                Return VideoSource = TunerInput.Composite
            End Function

            Public Function IsInputDVBT() As Boolean
                Return VideoSource = TunerInput.DVBT
            End Function

            Public Function IsTunerAction_START_PREVIEW() As Boolean
                Return Action = TunerActions.PreviewStart OrElse Action = TunerActions.PREVIEW_LIVE_STREAM
            End Function

            Public Function IsTunerStatus_TUNER_FAILED() As Boolean
                Return Status = TunerWorkStates.TUNER_FAILED OrElse Status = TunerWorkStates.TUNER_CAPTURING_FAILED
            End Function

            Public Function IsScanDVBTInTheMiddle() As Boolean
                Return IsScanDVBT AndAlso Status = TunerWorkStates.TUNER_SCAN_DVBT_MIDDLE
            End Function

            Public Function IsScanDVBTDone() As Boolean
                Return IsScanDVBT AndAlso (Status = TunerWorkStates.TUNER_SCAN_DVBT_DONE OrElse IsTunerStatus_TUNER_FAILED())
            End Function

            Public Function IsScanDVBTSucceeded() As Boolean
                Return IsScanDVBT AndAlso Status = TunerWorkStates.TUNER_SCAN_DVBT_DONE
            End Function

            ''' <summary>
            ''' A schedule item whose start time has passed before the tuner took it up.
            ''' </summary>
            Public Function IsScheduleStartTimeExpired() As Boolean
                Return IsTunerAction_START_CAPTURE_SCHEDULE() AndAlso Status = TunerWorkStates.NONE AndAlso StartTimeValue() < Now
            End Function

            Public Function IsTunerScheduleCapturingInitialised() As Boolean
                Return IsTunerAction_START_CAPTURE_SCHEDULE() AndAlso Status = TunerWorkStates.TUNER_CAPTURING_INITIALISED
            End Function

            Public Function IsTunerScheduleCapturingStarted() As Boolean
                Return IsTunerAction_START_CAPTURE_SCHEDULE() AndAlso _
                    (Status = TunerWorkStates.TUNER_CAPTURING_STARTED OrElse Status = TunerWorkStates.TUNER_CAPTURING_IN_PROGRESS)
            End Function

            Public Function IsTunerScheduleCapturingStartSoon() As Boolean
                Dim start As DateTime = StartTimeValue()
                Return IsTunerAction_START_CAPTURE_SCHEDULE() AndAlso Now <= start AndAlso start <= Now.AddSeconds(StartSoonSeconds)
            End Function

            Public Function IsTunerScheduleCapturingJustStarted() As Boolean
                Dim start As DateTime = StartTimeValue()
                Return IsTunerAction_START_CAPTURE_SCHEDULE() AndAlso start < Now AndAlso Now <= start.AddSeconds(StartSoonSeconds)
            End Function

            Public Function IsTunerManualCapturingStarted() As Boolean
                Return Action = TunerActions.CaptureStart AndAlso _
                    (Status = TunerWorkStates.TUNER_CAPTURING_STARTED OrElse Status = TunerWorkStates.TUNER_CAPTURING_IN_PROGRESS)
            End Function

            Public Function CanScheduledCapturingBeStopped() As Boolean
                Return Now >= StartTimeActualValue().AddSeconds(MinimumRecordingSeconds)
            End Function

            ''' <summary>
            ''' Like IsTunerCapturingDone, also counting deleted and failed items and finished scans.
            ''' </summary>
            Public Function IsTunerCapturingDone2() As Boolean
                Return IsTunerCapturingDone() OrElse IsTunerStatus_TUNER_FAILED() OrElse IsScanDVBTDone()
            End Function

            ''' <summary>
            ''' The tuner has a time-shift profile for this item that a preview can render.
            ''' </summary>
            Public Function IsTunerReadyForRender() As Boolean
                Return IsValidSBEProfile() AndAlso Not IsTunerStatus_TUNER_FAILED()
            End Function

            ''' <summary>
            ''' The text of a recording in the DVR's list of recordings to edit.
            ''' </summary>
            Public Function GetDVRStep2VideoDescription() As String
                Dim name As String = If(String.IsNullOrEmpty(Title), If(String.IsNullOrEmpty(SubChannel), IO.Path.GetFileNameWithoutExtension(OutputFile), SubChannel), Title)
                If IsExternalItem() OrElse String.IsNullOrEmpty(StartTime) Then Return name
                Return String.Format("{0} ({1:g})", name, StartTimeActualValue())
            End Function

            ''' <summary>
            ''' The same queue item: what it asks for and when, whatever state it reports.
            ''' </summary>
            Public Overrides Function Equals(ByVal obj As Object) As Boolean
                Dim other As Tuner = TryCast(obj, Tuner)
                Return other IsNot Nothing AndAlso Action = other.Action AndAlso VideoSource = other.VideoSource AndAlso _
                    Frequency = other.Frequency AndAlso SID = other.SID AndAlso String.Equals(SubChannel, other.SubChannel) AndAlso _
                    String.Equals(StartTime, other.StartTime) AndAlso String.Equals(StopTime, other.StopTime)
            End Function

            Public Overrides Function GetHashCode() As Integer
                Return (Action.ToString() & "|" & StartTime & "|" & StopTime).GetHashCode()
            End Function
        End Class

    End Class
End Namespace

Namespace OBLETRA
    ''' <summary>
    ''' The conversion a watched tuner folder hands its files to; the DVR's action file watcher
    ''' holds one and sets none.
    ''' </summary>
    Public Enum ConversionType
        None = 0
    End Enum
End Namespace
