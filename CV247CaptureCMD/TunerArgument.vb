Imports CaptureAndConvert

Namespace OBLETRA
Public Class TunerArgument
#Region "args order"
    ' 0 - tuner friendly id
    ' 1 - tuner name
    ' 2 - tuner source
    ' 3 - action
    ' 4 - action Starttime
    ' 5 - action StopTime
    ' 6 - full path to new capture file name
    ' 7 - server pipe name
    ' 8 - clietn pipe name
    ' 9 - logfile
    ' 10 - for DVBT/DVBS only, frequency
    ' 11 - for DVBT/DVBS only, onid
    ' 12 - for DVBT/DVBS only, tsid ' note for DVBT timeshift can we independent tune subchannel use same frequency, we can skip tsid
    ' 13 - for DVBT/DVBS only, sid
    ' 14 - for DVBT/DVBS only, this is boolean for capture EPG for DVBS/DVBT
    ' 15 - for DVBT/DVBS only, show sharing enabled which is out from boolean because the boolean return false ... odd!
    ' 16 - for DVBT/DVBS only, ignore EPG scan error
    ' 17 - for DVBT/DVBS only, number of attempted recording errors
#End Region

#Region "Property"
    ''' <summary>
    ''' Expected counts: composite uses indices 0-9, DAB-T uses 0-12 (frequency, service name, error
    ''' count), and DVB-T/DVB-S uses 0-17.
    ''' </summary>
    Const NUMBEROFARGS_COMPOSITE As Integer = 10
    Const NUMBEROFARGS_DABT As Integer = 13
    Const NUMBEROFARGS_DVB As Integer = 18
    Public TunerFriendlyID As Byte = 0
    Public TunerName As CV_TUNER = CV_TUNER.ElvaRiaRecorder
    Public TunerSource As TunerInput = TunerInput.Composite
    Public TunerAction As TunerActions = TunerActions.Capture
    Public ActionStarttime As Date = Date.MinValue
    Public ActionStoptime As Date = Date.MinValue
    Public FullPathToNewCaptureFile As String = String.Empty
    Public ServerPipeName As String = String.Empty
    Public ClientPipeName As String = String.Empty
    Public LogFile As String = String.Empty

    ' DVBT/DVBS Args only
    Public Frequency As Integer = 0
    Public ONID As Integer = 0
    Public TSID As Integer = 0
    Public SID As Integer = 0
    Public CaptureEPG As Boolean
    Public ShowSharingEnabled As Boolean = False

    Public IgnoreEPGScanError As Boolean = False
    Public NumberOfAttemptedRecordingErrors As Integer = 0

    ' DABT ARgs only
    Public DABServiceName As String = String.Empty
#End Region

#Region "functions"
    ''' <summary>
    ''' True for every action except skipandwait, so scans and captures both count as timeshifting
    ''' here.
    ''' </summary>
    Public Function TunerSupportTimeshifting() As Boolean
        Return TunerAction <> TunerActions.skipandwait
    End Function

    ''' <summary>
    ''' TunerSource must be set before calling, since the required count depends on it. Fewer than
    ''' 10 always fails. A DVB, composite or DAB-T source needs its exact count, and any other
    ''' source passes with 10 or more.
    ''' </summary>
    Public Function ValidateNumberOfArg(ByVal argLength As Integer) As Boolean
        If argLength < NUMBEROFARGS_COMPOSITE Then
            Return False
        End If

        If (TunerSource.IsDVBTOrDVBS AndAlso argLength <> TunerArgument.NUMBEROFARGS_DVB) OrElse (TunerSource.IsComposite AndAlso argLength <> TunerArgument.NUMBEROFARGS_COMPOSITE) OrElse (TunerSource.IsDABT AndAlso argLength <> TunerArgument.NUMBEROFARGS_DABT) Then
            Return False
        End If

        Return True
    End Function

    Public Function IsTunerAction_ScanChannel() As Boolean
        Return TunerAction = TunerActions.ScanDVBT
    End Function

    ''' <summary>
    ''' Only skipandwait maps to ExternalSource.
    ''' </summary>
    Public Function GetApplicationSource() As ApplicationSource
        If TunerAction = TunerActions.skipandwait Then
            Return CaptureAndConvert.ApplicationSource.ExternalSource
        Else
            Return CaptureAndConvert.ApplicationSource.Recorder
        End If
    End Function
#End Region
End Class
End Namespace
