Imports System.IO
Imports System.Threading

Imports CaptureAndConvert.Graphs
Imports CaptureAndConvert.Utilities

Imports CalbeVex

Namespace OBLETRA

  Public MustInherit Class TunerCapture

    Public Shared Event StopCapturing()
    Protected _captureGraph As CaptureAndConvert.Graphs.CaptureGraph = Nothing
    Protected _logger As TextWriterTraceListener
    Protected Property killEPGScanProcess As Boolean = False

    Protected recordingServicePipeManager As CVPipeManager

    Protected _waitForPipeMsgEvent As ManualResetEvent = Nothing
    Protected _stopAndDisposeGraphStarted As Boolean = False
    Protected _passedPointGraphIsCreatedAndRunning As Boolean = False
    Protected _fatalError As Boolean = False

    Public Property AppSource As CaptureAndConvert.ApplicationSource
    Public Property TunerFriendlyID As Byte
    Public Property TunerName As CaptureAndConvert.CV_TUNER
    Public Property TunerCaptureSource As CaptureAndConvert.TunerInput
    Public Property VideoCMD As TunerActions
    Public Property StartTime As DateTime
    Public Property StopTime As DateTime
    Public Property CaptureDirectoryInfo As DirectoryInfo
    Public Property CaptureFileInfo As FileInfo
    Public Property CaptureXmlFileInfo As FileInfo
    Public Property ServerPipeName As String
    Public Property ClientPipeName As String
    Public Property LogFileName As String

    Protected _hdSpaceDetector As HardDriveSpaceDetector

    Protected exitEvent As ManualResetEvent = New ManualResetEvent(False)

    Protected Property TunerScheduleRecordingStopTime As DateTime
    Protected Property LogFileSizeCheckTimer As Threading.Timer

    Protected _isLowHDDetected As Boolean = False

    Protected tunerSchedule As TunerSchedule

    Public ReadOnly Property TuningSchedule() As TunerSchedule
      Get
        Return tunerSchedule
      End Get
    End Property

    Protected MustOverride Sub InitInternal()
    Public MustOverride Function RemoveProgramNode(ByVal recordedVideoFileName As String) As Boolean
    Public MustOverride Sub StartAndCreateDShowGraph()
    Public MustOverride Sub StopAndDisposeDShowGraph()
    Protected MustOverride Sub OnStartCapture()
    Protected MustOverride Sub OnStopCapture()
    Protected MustOverride Sub WriteRecordedFile(ByVal capturedFI As FileInfo, ByVal stopTimeTicks As Long)
    Protected MustOverride Sub GetReception()

    Public Overridable Sub CheckNumberOfAttemptedRecordingError()
    End Sub

    Public Overridable Sub Init()

      killEPGScanProcess = False
      _stopAndDisposeGraphStarted = False

      DirectShowUtils.Instance().Init(AppSource)
      CreateLog()
      LnLog("Init...")

      If AppSource = CaptureAndConvert.ApplicationSource.OBLETRA Then
        TunerScheduleRecordingStopTime = CalbeVex.Instance().GetTunerScheduleRecordingTime_Actual(TunerFriendlyID, RecordingEvents.RecordEnd)
      End If

      LnLog((vbCrLf + "Process ID: ") _
            & System.Diagnostics.Process.GetCurrentProcess().Id & vbCrLf _
      & "TunerScheduleRecordingStopTime: " & TunerScheduleRecordingStopTime.ToString() & vbCrLf _
      & "AppSource: " & AppSource.ToString() & vbCrLf _
      & "TunerFriendlyID: " & TunerFriendlyID.ToString() & vbCrLf _
      & "StartTime: " & Me.StartTime.ToString() & vbCrLf _
      & "StopTime: " & Me.StopTime.ToString() & vbCrLf _
      & "VideoCMD: " & Me.VideoCMD.ToString() & vbCrLf _
      & "TunerCaptureSource:" & Me.TunerCaptureSource.ToString() & vbCrLf _
      & "CaptureFileName: " & CaptureFileInfo.FullName & vbCrLf _
      & "ServerPipeName: " & Me.ServerPipeName & vbCrLf _
      & "ClientPipeName: " & Me.ClientPipeName & vbCrLf _
      & "LogFileName: " & Me.LogFileName & vbCrLf _
      & "Country code: " & CalbeVex.Instance().CVCultureInfo.CountryCode.ToString())

      If AppSource = CaptureAndConvert.ApplicationSource.OBLETRA Then
        If CalbeVex.Instance().IsHealthHardDrive(TunerFriendlyID) = False Then
          Throw New BadHardDriveException()
        End If
      End If

      _hdSpaceDetector = New HardDriveSpaceDetector(Me)
      AddHandler HardDriveSpaceDetector.HardDriveSpaceRetrievalErrorEvent, AddressOf OnDetectHardDriveSpaceError
      AddHandler HardDriveSpaceDetector.HasEnoughHDSpace, AddressOf OnHasEnoughHardDriveSpaceEvent

      recordingServicePipeManager = New CVPipeManager(ServerPipeName)
      recordingServicePipeManager.LogDirectory = GetIPCLogDirectory()
      recordingServicePipeManager.Initialize()
      AddHandler recordingServicePipeManager.IPCMsgReceivedEvent, AddressOf OnReceivePipeMessage

      Me.CaptureDirectoryInfo = New DirectoryInfo(Path.GetDirectoryName(CaptureFileInfo.FullName))
      Log("Full path to capture directory: " & CaptureDirectoryInfo.FullName)
      If CaptureDirectoryInfo.Exists() = False Then
        CaptureDirectoryInfo.Create()
      End If

      Me.CaptureXmlFileInfo = CalbeVex.Instance().GetFullPathToCaptureXmlFile(CaptureDirectoryInfo)
      Log("Full path to capture file: " & CaptureFileInfo.FullName)
      Log("Full path to capture xml: " & CaptureXmlFileInfo.FullName)

      LogFileSizeCheckTimer = New Threading.Timer(New TimerCallback(AddressOf OnCheckLogFileSize), Nothing, 60000, 24 * 60 * 60 * 1000)

      _waitForHDSpaceMRE = New ManualResetEvent(False)

      InitInternal()

      SendAsyncMessage(Me.ClientPipeName, "OBLETRA::IPCCreated")
      LogLn("Init done.")

    End Sub

    Protected Sub SetTunerSchedule()
      LnLog("SetTunerSchedule...")
      Try
        Dim _cv247Config As TunerConfig = CalbeVex.Instance().ReadXmlConfigUtility(CalbeVex.Instance().GetFullPathToCV247ConfigFile(Nothing))

        Dim _tunerConfig As TunerConfig.Tuner = _cv247Config.Tuners(TunerFriendlyID - 1)
        tunerSchedule = CalbeVex.Instance().GetTunerSchedule(AppSource, TunerCaptureSource, TunerFriendlyID, _
                                                                    _tunerConfig.Frequency, _tunerConfig.ONID, _tunerConfig.TSID, _tunerConfig.SID, _tunerConfig.SubChannel, _
                                                                    CalbeVex.Instance().GetTunerScheduleTime(_tunerConfig, RecordingEvents.RecordStart), _
                                                                    CalbeVex.Instance().GetTunerScheduleTime(_tunerConfig, RecordingEvents.RecordEnd), _
                                                                    CalbeVex.Instance().GetTunerScheduleTime(_tunerConfig, RecordingEvents.Snapshot))
        If IsNothing(tunerSchedule) Then
          Log(String.Format("GetTunerSchedule failed on channel: {0}, frequency: {1}", _tunerConfig.SubChannel, _tunerConfig.Frequency.ToString()))
        End If

        Log(TuningSchedule.TuningService.ToString())

      Catch ex As Exception
        LogException(ex)
        Throw
      End Try
    End Sub

    Public Sub BlockAndWait()

      LnLog("BlockAndWait...")
      exitEvent.WaitOne()
      LogLn("BlockAndWait DONE.")
      CalbeVex.Instance().Dispose()
      CalbeVex.CloseLogFileAndRemoveFromTraceListener(_logger)
      _logger = Nothing
    End Sub

    Public Overridable Sub ExitProcess()
      killEPGScanProcess = True
      CloseResources()
      If IsNothing(exitEvent) = False Then
        exitEvent.Set()
        exitEvent.Close()
        exitEvent = Nothing
      End If
    End Sub

    Protected Sub OnCheckLogFileSize()
      LnLog("OnCheckLogFileSize...")

      If CalbeVex.Instance().IsLogFileSizeTooBig(LogFileName) = True Then
        SyncLock _logSyncLockObj
          CalbeVex.CloseLogFileAndRemoveFromTraceListener(_logger)
          _logger = Nothing
          LogFileName = Path.Combine(Path.GetDirectoryName(LogFileName), "T" & TunerFriendlyID.ToString() & "_" & Now.ToString("yyyy.MM.dd-HH.mm.ss") & "_action.log")
          CreateLog()
        End SyncLock
      End If

      LogLn("OnCheckLogFileSize DONE.")
    End Sub

    Protected Sub OnDetectHardDriveSpaceError()

      System.Threading.Thread.CurrentThread.CurrentCulture = CalbeVex.Instance().CVCultureInfo.DotNetCultureInfo
      LnLog("OnDetectHardDriveSpaceError...")

      StopAndDisposeDShowGraph()

      LogLn("OnDetectHardDriveSpaceError done.")

    End Sub

    ' Detector will raise this event when freespace is restored.
    Protected Sub OnHasEnoughHardDriveSpaceEvent()

      LnLog("OnHasEnoughHardDriveSpaceEvent...")
      System.Threading.Thread.CurrentThread.CurrentCulture = CalbeVex.Instance().CVCultureInfo.DotNetCultureInfo

      If IsNothing(_waitForHDSpaceMRE) = False Then
        _waitForHDSpaceMRE.Set()
      End If

      LogLn("OnHasEnoughHardDriveSpaceEvent done.")

    End Sub

    Private Shared _sendAsyncMsgSyncObj As New Object()

    Public Function SendAsyncMessage(ByVal pipeName As String, ByVal msg As String) As Boolean
      LnLog("SendAsyncMessage...")

      If IsNothing(msg) = True Then
        Return False
      End If
      Log("Message: " & msg)

      If _stopAndDisposeGraphStarted = True _
      AndAlso msg.Equals("OBLETRA::CaptureGraphStoppedAndDisposed") = False _
      AndAlso msg.Equals("ALROTIA::GraphDisposed") = False _
      AndAlso msg.Equals("OBLETRA::SmoothStreaming_DisposeGraph") = False Then
        LnLog("SendAsyncMessage : _stopAndDisposeGraphStarted is true. Wrong message! Return.")
        Return False
      End If

      SyncLock _sendAsyncMsgSyncObj
        Dim clientPipeConnection As AppModule.InterProcessComm.IInterProcessConnection = Nothing
        Try
          clientPipeConnection = New AppModule.NamedPipes.ClientPipeConnection(pipeName, ".")
          clientPipeConnection.Connect()
          clientPipeConnection.Write(msg)
          Log("Response from server: " & clientPipeConnection.Read())
          clientPipeConnection.Close()
          Return True
        Catch ex As Exception
          Log("Encountered an exception in SendAsyncMessage." & vbCrLf & ex.ToString())
          Return False
        Finally
          If IsNothing(clientPipeConnection) = False Then
            DirectCast(clientPipeConnection, IDisposable).Dispose()
          End If
          LogLn("SendAsyncMessage done.")
        End Try
      End SyncLock

    End Function

    Protected Overridable Sub CloseResources()

      If IsNothing(recordingServicePipeManager) = False Then
        recordingServicePipeManager.Stop()
        recordingServicePipeManager.Dispose()
        recordingServicePipeManager = Nothing
      End If

      If IsNothing(_waitForHDSpaceMRE) = False Then
        _waitForHDSpaceMRE.Close()
        _waitForHDSpaceMRE = Nothing
      End If

      If IsNothing(_hdSpaceDetector) = False Then
        RemoveHandler HardDriveSpaceDetector.HardDriveSpaceRetrievalErrorEvent, AddressOf OnDetectHardDriveSpaceError
        RemoveHandler HardDriveSpaceDetector.HasEnoughHDSpace, AddressOf OnHasEnoughHardDriveSpaceEvent
        _hdSpaceDetector.Dispose()
        _hdSpaceDetector = Nothing
      End If

      If IsNothing(_waitForPipeMsgEvent) = False Then
        _waitForPipeMsgEvent.Set()
        _waitForPipeMsgEvent.Close()
        _waitForPipeMsgEvent = Nothing
      End If

      If IsNothing(LogFileSizeCheckTimer) = False Then
        LogFileSizeCheckTimer.Dispose()
        LogFileSizeCheckTimer = Nothing
      End If

    End Sub

    Protected Function GetCapturedFileActualStopTime(ByVal stopTimeTicks As Long) As Long
      LnLog("GetCapturedFileActualStopTime...")

      Dim actualStopTimeTicks As Long = 0
      Try
        If stopTimeTicks = 0 Then
          actualStopTimeTicks = 0
        ElseIf _captureGraph.RecordFormat = CaptureAndConvert.DTTRecordFormat.ES Then
          actualStopTimeTicks = stopTimeTicks
        ElseIf File.Exists(CaptureFileInfo.FullName) Then
          actualStopTimeTicks = DirectShowUtils.Instance().GetVideoFileDurationMedaTime(AppSource, CaptureFileInfo.FullName)
          Log("Video duration: " & DirectShowUtils.Instance().FormatNanoSeconds(actualStopTimeTicks))
        End If

      Catch ex As Exception
        Log("Encountered an exception in GetCapturedFileActualStopTime" & vbCrLf & ex.ToString())
      End Try

      LogLn("GetCapturedFileActualStopTime DONE.")

      Return actualStopTimeTicks + _startRecordingTicks

    End Function

    Protected Sub DisposeDShowGraph()

      If IsNothing(_captureGraph) = False Then
        _captureGraph.Stop()
        _captureGraph.Dispose()
        _captureGraph = Nothing
      End If

    End Sub

    Protected Overridable Sub EventHandler(ByVal evCode As Integer, ByVal param1 As Integer, ByVal param2 As Integer)
      Try
        ' This function is called when an error event appears in the DirectShow event queue. 
        ' The original error event was sent to DirectShow from some filter downstream, 
        ' and DirectShow have triggered this event.

        If evCode = 810 _
            AndAlso param1 = -2147024784 Then

          Dim freeBytes As UInt64 = 0

          Select AppSource

            'SnapShot mode (DVR)
            Case CaptureAndConvert.ApplicationSource.ALROTIA
              freeBytes = CalbeVex.Instance().GetDVRHardDriveFreeSpaceInByte(AppSource)

              'Scheduled OBLETRA or OBLETRA Manual capture (mpeg2ts, ts, or 247ts).
            Case CaptureAndConvert.ApplicationSource.OBLETRA
              freeBytes = CalbeVex.Instance().GetHardDriveFreeSpace(CalbeVex.Instance().Get247CaptureDriveRootPathBytunerFriendlyID(TunerFriendlyID))

          End Select

          LnLog("Low HD space DShow event !!! " & CalbeVex.Instance().GetFormattedHDSpace(freeBytes))

          ' If this function is called more than once, do not call OnLowHDSpaceEvent() more than once
          If _isLowHDDetected = False Then
            ThreadFactory.QueueUserWorkItem(AddressOf OnLowHDSpaceEvent)
          End If

          _isLowHDDetected = True

        End If
      Catch ex As Exception
        LogException(ex)
      End Try
    End Sub

    Public Sub FailureHandler(ByVal ex As Exception)

      LnLog("FailureHandler: " & vbCrLf & ex.ToString())

    End Sub

    Public Sub Log(ByVal msg As String)
      SyncLock _logSyncLockObj
      If IsNothing(_logger) = False _
        AndAlso IsNothing(msg) = False Then
          Try
            _logger.WriteLine(CalbeVex.Instance().NowTimeString & msg)
            _logger.Flush()
          Catch
          End Try
        End If
      End SyncLock
    End Sub

    Public Sub LnLog(ByVal msg As String)
      SyncLock _logSyncLockObj
        If IsNothing(_logger) = False _
          AndAlso IsNothing(msg) = False Then
          Try
            _logger.WriteLine(vbCrLf & CalbeVex.Instance().NowTimeString & msg)
            _logger.Flush()
          Catch
          End Try
        End If
      End SyncLock
    End Sub


    Public Sub LogLn(ByVal msg As String)
      SyncLock _logSyncLockObj
        If IsNothing(_logger) = False _
          AndAlso IsNothing(msg) = False Then
          Try
            _logger.WriteLine(CalbeVex.Instance().NowTimeString & msg & vbCrLf)
            _logger.Flush()
          Catch
          End Try
        End If
      End SyncLock
    End Sub


    Public Sub LogException(ByVal ex As System.Exception)
      SyncLock _logSyncLockObj
        If IsNothing(_logger) = False _
          AndAlso IsNothing(ex) = False Then
          Try
            _logger.WriteLine(CalbeVex.Instance().NowTimeString & ex.ToString() & vbCrLf)
            _logger.Flush()
          Catch
          End Try
        End If
      End SyncLock
    End Sub

    Protected Sub RaiseStopCapturingEvent()
      RaiseEvent StopCapturing()
    End Sub

  End Class

End Namespace
