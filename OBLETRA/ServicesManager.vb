Imports System.IO
Imports System.Threading
Imports CalbeVex
Imports CaptureAndConvert
Imports AppModule.NamedPipes

''' <summary>
''' The recording engine of the DVR record service. It polls the tuners' action queues
''' (T&lt;n&gt;_action.xml in the file watch folder) and runs each scheduled recording whose time
''' has come through the capture program (CV247CaptureCMD.exe), one process per recording: the
''' program builds the tuner graph and reports it running on the client pipe, the
''' engine then sends it the start command on the server pipe and, at the stop time, the stop
''' command, after which the program writes the outcome to the queue and exits.
''' </summary>
Public Class ServicesManager

  Private Shared ReadOnly _default As New ServicesManager()

  Public Shared ReadOnly Property [Default]() As ServicesManager
    Get
      Return _default
    End Get
  End Property

  ''' <summary>
  ''' One running recording.
  ''' </summary>
  Private Class Recording
    Public TunerFriendlyID As Byte
    Public Item As TunerConfig.Tuner
    Public Process As Process
    Public ServerPipeName As String
    Public ClientPipeName As String
    Public CaptureFile As String
    Public ClientPipe As CVPipeManager
    Public StopSent As Boolean
  End Class

  Private ReadOnly _syncObj As New Object()
  Private ReadOnly _recordings As New List(Of Recording)
  Private _pollTimer As Timer
  Private _paused As Boolean

  ''' <summary>
  ''' The capture program; the one beside the service unless set.
  ''' </summary>
  Public Property CaptureProgram As String = Path.Combine(Path.GetDirectoryName(New Uri(GetType(ServicesManager).Assembly.CodeBase).LocalPath), CV247Constants.OBLETRA_CAPTURE_TUNER_APP)

  ''' <summary>
  ''' Where recordings and the capture program's logs are written; the tuner's capture folder
  ''' unless set.
  ''' </summary>
  Public Property CaptureDirectory As String

  ''' <summary>
  ''' Milliseconds between two looks at the queues.
  ''' </summary>
  Public Property PollInterval As Integer = 5000

  ''' <summary>
  ''' How long the stop waits for a capture program to end before it is killed.
  ''' </summary>
  Public Property StopTimeout As Integer = CV247Constants.MAX_RECORD_SERVICE_STOP_TIME_OUT

  Private Sub New()
  End Sub

  Private Sub Log(ByVal msg As String)
    DVRActionLog.Instance.Log(DVRActionLog.Instance.ServiceLog, msg)
  End Sub

  Public Sub Initialize()
    Log("ServicesManager Initialize. Capture program: " & CaptureProgram)
    CalbeVex.Instance().CreateDirectory(CalbeVex.Instance().GetALROTIAFileWatchDirectory())
    _paused = False
  End Sub

  Public Sub OnStart()
    Log("ServicesManager OnStart. Watching " & CalbeVex.Instance().GetALROTIAFileWatchDirectory().FullName)
    _pollTimer = New Timer(AddressOf OnPoll, Nothing, 0, PollInterval)
  End Sub

  Public Sub OnPause()
    Log("ServicesManager OnPause: no new recordings start.")
    _paused = True
  End Sub

  Public Sub OnContinue()
    Log("ServicesManager OnContinue.")
    _paused = False
  End Sub

  ''' <summary>
  ''' Stops polling and ends every running recording.
  ''' </summary>
  Public Sub OnEnd()
    Log("ServicesManager OnEnd...")
    If _pollTimer IsNot Nothing Then
      _pollTimer.Dispose()
      _pollTimer = Nothing
    End If
    Dim running As List(Of Recording)
    SyncLock _syncObj
      running = New List(Of Recording)(_recordings)
    End SyncLock
    For Each rec As Recording In running
      StopRecording(rec)
    Next
    For Each rec As Recording In running
      WaitForRecordingEnd(rec)
    Next
    Log("ServicesManager OnEnd done.")
  End Sub

  Public Sub Uninitialize()
    SyncLock _syncObj
      For Each rec As Recording In _recordings
        rec.ClientPipe.Dispose()
      Next
      _recordings.Clear()
    End SyncLock
    Log("ServicesManager Uninitialize.")
  End Sub

  ''' <summary>
  ''' Starts the scheduled items whose time has come, stops those whose stop time has passed and
  ''' forgets the finished ones.
  ''' </summary>
  Private Sub OnPoll(ByVal state As Object)
    If Not Monitor.TryEnter(_syncObj) Then Return
    Try
      For Each rec As Recording In _recordings.ToArray()
        If rec.Process.HasExited Then
          FinishRecording(rec)
        ElseIf Not rec.StopSent AndAlso DateTime.Now >= rec.Item.StopTimeValue() Then
          StopRecording(rec)
        End If
      Next
      If _paused Then Return
      Dim watchDir As DirectoryInfo = CalbeVex.Instance().GetALROTIAFileWatchDirectory()
      If Not watchDir.Exists Then Return
      For Each queueFile As FileInfo In watchDir.GetFiles("T*_action.xml")
        Dim tunerFriendlyID As Byte
        If Not Byte.TryParse(queueFile.Name.Substring(1, queueFile.Name.IndexOf("_"c) - 1), tunerFriendlyID) Then Continue For
        If _recordings.Exists(Function(r) r.TunerFriendlyID = tunerFriendlyID) Then Continue For
        Dim queue As XmlDVRTunerAction = CalbeVex.Instance().ReadXmlDVRTunerAction(queueFile)
        Dim now As DateTime = DateTime.Now
        Dim item As TunerConfig.Tuner = queue.ItemQueue.Find(Function(p1) p1.IsTunerAction_START_CAPTURE_SCHEDULE() _
                                                               AndAlso (p1.Status = TunerWorkStates.NONE OrElse p1.Status = TunerWorkStates.Idle) _
                                                               AndAlso p1.StartTimeValue() <= now AndAlso now < p1.StopTimeValue())
        If item IsNot Nothing Then
          StartRecording(tunerFriendlyID, queue, item)
        End If
      Next
    Catch ex As Exception
      DVRActionLog.Instance.LogException(DVRActionLog.Instance.ServiceLog, ex)
    Finally
      Monitor.Exit(_syncObj)
    End Try
  End Sub

  Private Function GetCaptureDirectory(ByVal tunerFriendlyID As Byte) As String
    If Not String.IsNullOrEmpty(CaptureDirectory) Then Return CaptureDirectory
    Return Path.GetFullPath(CalbeVex.Instance().GetCaptureDirectoryList_All(tunerFriendlyID)(0).FullName)
  End Function

  ''' <summary>
  ''' Runs the capture program for the item and marks the item initialised in the queue.
  ''' </summary>
  Private Sub StartRecording(ByVal tunerFriendlyID As Byte, ByVal queue As XmlDVRTunerAction, ByVal item As TunerConfig.Tuner)
    Dim rec As New Recording With {.TunerFriendlyID = tunerFriendlyID, .Item = item}
    Dim captureDir As String = GetCaptureDirectory(tunerFriendlyID)
    Dim stamp As String = item.StartTimeValue().ToString("yyyy.MM.dd-HH.mm.ss")
    rec.CaptureFile = Path.Combine(captureDir, "T" & tunerFriendlyID.ToString() & "_" & stamp & ".wtv")
    rec.ServerPipeName = "CV247_T" & tunerFriendlyID.ToString() & "_Server"
    rec.ClientPipeName = "CV247_T" & tunerFriendlyID.ToString() & "_Client"
    Dim tunerName As String = If(String.IsNullOrEmpty(queue.TunerDisplayName), CV_TUNER.Other.ToString(), queue.TunerDisplayName)
    Dim args As String() = {tunerFriendlyID.ToString(), tunerName, item.VideoSource.ToString(), TunerActions.ScheduleCapture.ToString(),
                            item.StartTime, item.StopTime, rec.CaptureFile, rec.ServerPipeName, rec.ClientPipeName,
                            Path.Combine(captureDir, "T" & tunerFriendlyID.ToString() & "_" & stamp & "_capture.log"),
                            item.Frequency.ToString(), item.ONID.ToString(), item.TSID.ToString(), item.SID.ToString(),
                            "False", "False", "False", "0"}

    rec.ClientPipe = New CVPipeManager(rec.ClientPipeName)
    rec.ClientPipe.LogDirectory = CalbeVex.Instance().GetDVRServiceIPCLogDirectoryInfo()
    AddHandler rec.ClientPipe.IPCMsgReceivedEvent, Sub(msg) OnCaptureMessage(rec, msg)
    rec.ClientPipe.Initialize()

    Log(String.Format("Recording T{0} '{1}' {2} - {3}: starting {4} {5}", tunerFriendlyID, item.SubChannel, item.StartTime, item.StopTime, CaptureProgram, String.Join(" ", args)))
    Dim startInfo As New ProcessStartInfo(CaptureProgram, String.Join(" ", Array.ConvertAll(args, Function(a) """" & a & """"))) With {.UseShellExecute = False, .WorkingDirectory = Path.GetDirectoryName(CaptureProgram)}
    Try
      rec.Process = Process.Start(startInfo)
    Catch ex As Exception
      rec.ClientPipe.Dispose()
      Log("Recording T" & tunerFriendlyID.ToString() & ": the capture program did not start. " & ex.Message)
      UpdateItemStatus(tunerFriendlyID, item, TunerWorkStates.TUNER_CAPTURING_FAILED)
      Return
    End Try
    _recordings.Add(rec)
    Log("Recording T" & tunerFriendlyID.ToString() & ": capture program started, process ID " & rec.Process.Id.ToString())
    UpdateItemStatus(tunerFriendlyID, item, TunerWorkStates.TUNER_CAPTURING_INITIALISED)
  End Sub

  ''' <summary>
  ''' A message from a capture program: once its graph and pipe are up, it is told to record.
  ''' </summary>
  Private Sub OnCaptureMessage(ByVal rec As Recording, ByVal msg As String)
    Log("Recording T" & rec.TunerFriendlyID.ToString() & " message: " & msg)
    If msg = CalbeVex.Instance().GetIPCMessage(TunerWorkStates.Running) Then
      SendMessage(rec, String.Join("#", "ALROTIA::StartScheduleCapture", TunerActions.ScheduleCapture.ToString(),
                                   rec.Item.StartTimeValue().Ticks.ToString(), rec.Item.StopTimeValue().Ticks.ToString(), rec.CaptureFile))
    End If
  End Sub

  Private Sub StopRecording(ByVal rec As Recording)
    If rec.StopSent OrElse rec.Process.HasExited Then Return
    rec.StopSent = True
    Log("Recording T" & rec.TunerFriendlyID.ToString() & ": stop time reached, stopping.")
    SendMessage(rec, "ALROTIA::StopAndDisposeGraph#" & TunerActions.Stop_Capture.ToString())
  End Sub

  Private Sub WaitForRecordingEnd(ByVal rec As Recording)
    If Not rec.Process.WaitForExit(StopTimeout) Then
      Log("Recording T" & rec.TunerFriendlyID.ToString() & ": the capture program did not end, killing it.")
      rec.Process.Kill()
      rec.Process.WaitForExit()
    End If
    SyncLock _syncObj
      If _recordings.Contains(rec) Then FinishRecording(rec)
    End SyncLock
  End Sub

  Private Sub FinishRecording(ByVal rec As Recording)
    _recordings.Remove(rec)
    rec.ClientPipe.Dispose()
    Log(String.Format("Recording T{0} finished: capture program exit code {1}, file {2}", rec.TunerFriendlyID, rec.Process.ExitCode, rec.CaptureFile))
  End Sub

  Private Sub SendMessage(ByVal rec As Recording, ByVal msg As String)
    Try
      Using pipe As New ClientPipeConnection(rec.ServerPipeName, ".")
        pipe.Connect()
        pipe.Write(msg)
        pipe.Read()
      End Using
      Log("Recording T" & rec.TunerFriendlyID.ToString() & " sent: " & msg)
    Catch ex As Exception
      Log("Recording T" & rec.TunerFriendlyID.ToString() & ": could not send " & msg & ". " & ex.Message)
    End Try
  End Sub

  Private Sub UpdateItemStatus(ByVal tunerFriendlyID As Byte, ByVal item As TunerConfig.Tuner, ByVal status As TunerWorkStates)
    Dim queue As XmlDVRTunerAction = CalbeVex.Instance().ReadXmlDVRTunerAction(tunerFriendlyID, DVR_STAKEHOLDER.POLLING_ENGINE)
    Dim queued As TunerConfig.Tuner = queue.ItemQueue.Find(Function(p1) p1.ID = item.ID AndAlso p1.StartTime = item.StartTime)
    If queued Is Nothing Then Return
    queued.Status = status
    item.Status = status
    CalbeVex.Instance().WriteXmlDVRTunerAction(queue, DVR_STAKEHOLDER.POLLING_ENGINE, tunerFriendlyID)
  End Sub

End Class
