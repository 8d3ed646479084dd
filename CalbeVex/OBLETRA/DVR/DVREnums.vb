Namespace OBLETRA
    ''' <summary>
    ''' What a tuner is asked to do: an item of a tuner's action queue, a pipe command and argument
    ''' 3 of the capture program. Stored by name in the queue files, so renaming breaks them.
    ''' </summary>
    Public Enum TunerActions
        None = 0
        Capture
        ScanDVBT
        DVBTScan
        Start_Capture
        Stop_Capture
        Stop_Preview
        skipandwait
        PreviewStart
        PreviewStop
        CaptureStart
        CaptureStop
        ScheduleCapture
        STOP_CAPTURE_SCHEDULE
        SchedulesRecording
        PREVIEW_LIVE_STREAM
        Render
        [Stop]
        IGNORE_ACTION
        SpecifyValidSBEProfileWithouSubChannel
    End Enum

    ''' <summary>
    ''' The state a tuner reports for a queue item and over the pipe.
    ''' </summary>
    Public Enum TunerWorkStates
        NONE = 0
        Idle
        Initialised
        Running
        IsCapturing
        IsPreviewing
        IsRecordingStopped
        RecordingDeleted
        Stopped
        Complete
        DONE
        [Error]
        EncounteredException
        LowHDSpace
        LowDiskSpaceEvent
        ScanDVBTSource
        TunerEdit
        TUNER_START_PREVIEWING
        TUNER_STARTING_STOPPING
        TUNER_SCAN_DVBT_MIDDLE
        TUNER_SCAN_DVBT_DONE
        TUNER_FAILED
        TUNER_DISPOSING
        TUNER_CAPTURING_STARTED
        TUNER_CAPTURING_PAUSED
        TUNER_CAPTURING_IN_PROGRESS
        TUNER_CAPTURING_INITIALISED
        TUNER_CAPTURING_FAILED
    End Enum

    ''' <summary>
    ''' The times of a tuner's daily recording schedule.
    ''' </summary>
    Public Enum RecordingEvents
        RecordStart
        RecordEnd
        Snapshot
        [Stop]
    End Enum

    ''' <summary>
    ''' Who last wrote a tuner's action queue file.
    ''' </summary>
    Public Enum DVR_STAKEHOLDER
        NONE
        TUNER_WATCH_FOLDER
        POLLING_ENGINE
        ALROTIATunerService
        rec
    End Enum

    ''' <summary>
    ''' Events reported as cloud alerts.
    ''' </summary>
    Public Enum CV247Events
        ErrorCloudOther
        ErrorCloudNoReception
        ErrorCloudLowReception
        DVR_CaptureFileNotGrowing
        p_f_EPG_update_thread_timed_out
    End Enum

    ''' <summary>
    ''' Tuner friendly ids; two tuner paths per capture device.
    ''' </summary>
    Public Enum FriendlyId As Byte
        Australian_TVCapture1 = 1
        Australian_TVCapture2 = 2
        Australian_TVCapture3 = 3
        Australian_TVCapture4 = 4
        Australian_TVCapture5 = 5
        Australian_TVCapture6 = 6
    End Enum

    ''' <summary>
    ''' Settings of the capture program's hard drive space detector.
    ''' </summary>
    Public NotInheritable Class HDSpaceDetector
        Private Sub New()
        End Sub

        ''' <summary>
        ''' Seconds between two free space checks while capturing.
        ''' </summary>
        Public Const FileSpaceFreeSizeCheckingInterval As Integer = 30
    End Class
End Namespace
