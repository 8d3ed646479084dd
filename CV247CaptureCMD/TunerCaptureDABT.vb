' Runs a capture through the DVB flow of TunerCaptureDVB, but tunes a DAB audio service built from
' the tuning schedule's frequency and service name. Init turns EPG capture off. The EIT scan, the
' now/next update thread, their shutdown steps and the watch-directory xml copy become no-ops, so
' graph building, reception logging and capture xml writing remain.
Imports CaptureAndConvert
Imports CaptureAndConvert.Graphs

Namespace OBLETRA
Public Class TunerCaptureDABT
    Inherits TunerCaptureDVB

    ''' <summary>
    ''' Only logged; the tuned service name comes from TuningSchedule.ServiceName instead.
    ''' </summary>
    Private _DABServiceName As String
    Public Property DABServiceName() As String
        Get
            Return _DABServiceName
        End Get
        Set(ByVal value As String)
            _DABServiceName = value
        End Set
    End Property

    Public Sub New()
        DABServiceName = String.Empty
    End Sub

#Region "TunerCaptureDVBT Overrides"

    ''' <summary>
    ''' CaptureEPG is forced off before the base init, which logs the tuning values and loads the
    ''' tuning schedule through SetTunerSchedule.
    ''' </summary>
    Protected Overrides Sub InitInternal()
        'set this to False for now
        CaptureEPG = False

        LnLog("TunerCaptureDABT:InitInternal...")
        LogLn(vbCrLf + "Frequency:" + Frequency.ToString() + vbCrLf + _
              "DABServiceName:" + DABServiceName + vbCrLf + _
              "NumberOfAttemptedRecordingErrors: " + NumberOfAttemptedRecordingErrors.ToString())
        MyBase.InitInternal()
    End Sub

    Protected Overrides Sub SetTunerService(ByVal graph As CaptureAndConvert.Graphs.CaptureGraph)
        ' Takes the frequency and service name from TuningSchedule, not from the DABServiceName
        ' property, and sets the service on the graph passed in.
        graph.DABAudioService = New DABParameter(Me.TuningSchedule.Frequency(), Me.TuningSchedule.ServiceName())
    End Sub

    Protected Overrides Sub CheckAndStartEPGUpdateThread()
        'currently don't support this for DAB-T
    End Sub

    Protected Overrides Sub CheckAndStartEITEPGScan()
        'currently don't support this for DAB-T
    End Sub

    Protected Overrides Sub CheckAndWaitForEPGUpdateThreadToExit()
    End Sub

    Protected Overrides Sub CheckAndStopEPGScan()
    End Sub

    ''' <summary>
    ''' WriteRecordedFile still writes and backs up the capture xml; only the copy to the watch
    ''' directory is skipped.
    ''' </summary>
    Protected Overrides Sub CheckAndCopyTunerRecordingXmlFile(ByVal isValidWTVFile As Boolean, ByVal stopTimeTicks As Long)
        'currently don't support this for DAB-T
    End Sub

#End Region

End Class
End Namespace
