' Runs one tuner's DirectShow DVB capture session from graph creation to process exit.
' StartAndCreateDShowGraph finds the device and waits for the disk-space signal. It then builds
' and tunes the graph, records the file in the capture xml, and starts reception logging, optional
' cloud file monitoring, the EIT EPG scan and a now/next EPG thread. StopAndDisposeDShowGraph,
' serialised on a lock shared by every instance, sets _stopAndDisposeGraphStarted, which the scan
' loop and EPG thread poll. It then waits for that thread, stops the graph, writes the final xml
' entry and exits the process. Overridable hooks let subclasses change service setup and EPG
' steps.
Imports CaptureAndConvert
Imports CaptureAndConvert.Graphs
Imports CalbeVex
Imports System.IO
Imports System.Threading
Imports System.Xml
Imports System.Xml.Linq

Namespace OBLETRA
Public Class TunerCaptureDVB
    Inherits TunerCapture

    ''' <summary>
    ''' Created by CheckAndStartEPGUpdateThread only when now/next EPG is enabled;
    ''' CheckAndWaitForEPGUpdateThreadToExit joins it and sets it back to Nothing.
    ''' </summary>
    Protected _epgUpdateThread As System.Threading.Thread
    ''' <summary>
    ''' Set only after the graph reports capturing and cleared during stop, so GetReception returns
    ''' early outside that window.
    ''' </summary>
    Protected _tvReceptionLogger As TunerReceptionLog
    ''' <summary>
    ''' Created only when cloud monitoring is enabled; dropped during stop.
    ''' </summary>
    Protected _fileMonitor As TunerCaptureFileMonitor
    ''' <summary>
    ''' Set by ScanEITEPG; once True it ends the retry loop in CheckAndStartEITEPGScan, and
    ''' CheckAndReportEPGError reads it.
    ''' </summary>
    Protected _epgScanResult As Boolean = False
    ''' <summary>
    ''' Shared, so stops of all instances in the process run one at a time.
    ''' </summary>
    Protected Shared _stopGraphLockObj As Object = New Object()

#Region "Propertise"
    Private _Frequency As Integer = 0
    Public Property Frequency() As Integer
        Get
            Return _Frequency
        End Get
        Set(ByVal value As Integer)
            _Frequency = value
        End Set
    End Property

    Private _ONID As Integer = 0
    Public Property ONID() As Integer
        Get
            Return _ONID
        End Get
        Set(ByVal value As Integer)
            _ONID = value
        End Set
    End Property

    Private _TSID As Integer = 0
    Public Property TSID() As Integer
        Get
            Return _TSID
        End Get
        Set(ByVal value As Integer)
            _TSID = value
        End Set
    End Property

    Private _SID As Integer = 0
    Public Property SID() As Integer
        Get
            Return _SID
        End Get
        Set(ByVal value As Integer)
            _SID = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as text in each capture xml entry's ShareShow.
    ''' </summary>
    Private _ShowSharingEnabled As Boolean = False
    Public Property ShowSharingEnabled() As Boolean
        Get
            Return _ShowSharingEnabled
        End Get
        Set(ByVal value As Boolean)
            _ShowSharingEnabled = value
        End Set
    End Property

    ''' <summary>
    ''' When True, CheckAndReportEPGError returns True even after a failed scan.
    ''' </summary>
    Private _IgnoreEPGScanError As Boolean = False
    Public Property IgnoreEPGScanError() As Boolean
        Get
            Return _IgnoreEPGScanError
        End Get
        Set(ByVal value As Boolean)
            _IgnoreEPGScanError = value
        End Set
    End Property

    ''' <summary>
    ''' Compared against 10 in CheckNumberOfAttemptedRecordingError.
    ''' </summary>
    Private _NumberOfAttemptedRecordingErrors As Integer = 0
    Public Property NumberOfAttemptedRecordingErrors() As Integer
        Get
            Return _NumberOfAttemptedRecordingErrors
        End Get
        Set(ByVal value As Integer)
            _NumberOfAttemptedRecordingErrors = value
        End Set
    End Property

    ''' <summary>
    ''' Gates the EIT EPG scan in CheckAndStartEITEPGScan.
    ''' </summary>
    Private _CaptureEPG As Boolean = False
    Public Property CaptureEPG() As Boolean
        Get
            Return _CaptureEPG
        End Get
        Set(ByVal value As Boolean)
            _CaptureEPG = value
        End Set
    End Property


#End Region 'Propertise


    Sub New()
    End Sub


#Region "Inits and Finish"

#End Region 'Inits and Finish


#Region "DShowDVB Start / Capture gragh"

    ''' <summary>
    ''' Asks the reception logger for the current tuning service's reception and sends it to the
    ''' client pipe as OBLETRA::SetTunerReception_ followed by the result. Exceptions are only
    ''' logged, and the Finally logs completion even after an early return.
    ''' </summary>
    Protected Overloads Overrides Sub GetReception()
        Try
            LnLog("GetReception [" + Frequency.ToString() + "]...")
            If IsNothing(_captureGraph) Then
                Log("_captureGraph has a null reference.")
                Exit Sub
            End If
            If IsNothing(_tvReceptionLogger) Then
                Log("_tvReceptionLogger has a null reference.")
                Exit Sub
            End If
            Dim rec As String = _tvReceptionLogger.GetTunerReception(TuningSchedule.TuningService)
            Log("GetReception result: " + rec)
            SendAsyncMessage(ClientPipeName, "OBLETRA::SetTunerReception_" + rec)
        Catch ex As Exception
            Log("Encountered an exception in GetReception" + vbCrLf + ex.ToString())
        Finally
            LogLn("GetReception done.")
        End Try
    End Sub


    ''' <summary>
    ''' Logs every tuning parameter, then loads the tuning schedule through SetTunerSchedule;
    ''' overrides that call back here get the same behaviour.
    ''' </summary>
    Protected Overrides Sub InitInternal()
        LnLog("TunerCaptureDVB:InitInternal...")
        LogLn(vbCrLf + "Frequency:" + Frequency.ToString() + vbCrLf + _
            "ONID:" + ONID.ToString() + vbCrLf + _
            "TSID: " + TSID.ToString() + vbCrLf + _
            "SID: " + SID.ToString() + vbCrLf + _
            "CaptureEPG:" & CaptureEPG & vbCrLf + _
            "ShowSharingEnabled:" & ShowSharingEnabled & vbCrLf + _
            "IgnoreEPGScanError: " + IgnoreEPGScanError.ToString() + vbCrLf + _
            "NumberOfAttemptedRecordingErrors: " + NumberOfAttemptedRecordingErrors.ToString())
        SetTunerSchedule()
    End Sub

    ''' <summary>
    ''' Removes the first capture xml entry whose FileName equals the file-name part of the given
    ''' path, then rewrites the xml. Example: a path ending in rec\show.wtv is compared as show.wtv.
    ''' It returns False for an empty argument, a missing xml file or no match, and writes nothing
    ''' in those cases.
    ''' </summary>
    Public Overrides Function RemoveProgramNode(ByVal recordedVideoFileName As String) As Boolean
        LnLog("RemoveProgramNode...")
        If String.IsNullOrEmpty(recordedVideoFileName) Then
            Log("Encountered an error when removing a program node, NULL pointer")
            Return False
        End If
        Log("Video to remove: " + recordedVideoFileName)
        Log("Capture xml file: " + CaptureXmlFileInfo.FullName)
        Dim removeFN As String = Path.GetFileName(recordedVideoFileName)
        If Not CaptureXmlFileInfo.Exists Then
            Log("Could not find capture xml file.")
            RemoveProgramNode = False
        Else
            Dim progList As XmlTunerRecording = CalbeVex.Instance().ReadXmlTunerRecording(CaptureXmlFileInfo)
            Dim progNode As XmlTunerRecording.QItem = Nothing
            For Each p As XmlTunerRecording.QItem In progList
                LnLog("Next program: " + p.FileName)
                If p.FileName.Equals(removeFN) Then
                    progNode = p
                    Log("Found the node to remove.")
                    Exit For
                End If
            Next
            If Not IsNothing(progNode) Then
                progList.Remove(progNode)
                CalbeVex.Instance().WriteXmlTunerRecording(CaptureXmlFileInfo, progList)
                RemoveProgramNode = True
            Else
                LnLog("RemoveProgramNode DONE.")
                RemoveProgramNode = False
            End If
        End If
    End Function

#End Region

#Region "Capture Graph"

    ' DVBT supports manually scan
    Protected Sub ScanEITEPG()
        ' Runs one EIT EPG scan from now until the actual recording time of the schedule's RewStop
        ' start and writes it to the xml beside the capture file. If a stop has begun, it sets
        ' _epgScanResult True only so the caller's retry loop ends. Other exceptions stop any
        ' running scan and leave _epgScanResult as it was.
        Try
            LnLog("ScanEITEPG...")
            If Me._stopAndDisposeGraphStarted Then
                LnLog("_stopAndDisposeGraphStarted is true. Return.")
                Me._epgScanResult = True
                Exit Sub
            End If
            Dim dvbGraph As DVBCaptureGraph = CType(_captureGraph, DVBCaptureGraph)
            _epgScanResult = dvbGraph.ScanEITEPG(TuningSchedule.DVBTunerService(),
                                                 DateTime.Now,
                                                 CalbeVex.Instance().GetTunerScheduleRecordingTime_Actual(TuningSchedule.RewStop.StartTime),
                                                 GetFullPathtoEPGXmlFile())
            LogLn("ScanEITEPG done.")
        Catch taex As ThreadAbortException
        Catch ex As Exception
            LogException(ex)
            CheckAndStopEPGScan()
        End Try
    End Sub

    'use UpdateEITEPG on DVB-T
    Private Sub UpdateNowNextEPGThread()
        ' Runs on its own thread for the whole recording. After InitEITEPG succeeds, it sleeps in
        ' 500 ms steps and checks the stop flag after each one. Every 600 steps it runs a burst of
        ' now/next updates, unless the current time is close to the scheduled stop.
        Try
            LnLog("UpdateNowNextEPGThread...")
            Dim epgXml As String = GetFullPathtoEPGXmlFile()
            Dim dvbGraph As DVBCaptureGraph = CType(_captureGraph, DVBCaptureGraph)
            ' The stop time is looked up by tuner and stop event, unlike ScanEITEPG, which uses
            ' the schedule's RewStop.
            Dim recordingStopTime As DateTime = CalbeVex.Instance().GetTunerScheduleRecordingTime_Actual(TunerFriendlyID, RecordingEvents.Stop)
            If Not dvbGraph.InitEITEPG(TuningSchedule.DVBTunerService(),
                                epgXml,
                                New DateTime(_startRecordingTicks),
                                recordingStopTime) Then
                LnLog("Failed to initialise capture graph for P/F EPG. Return.")
                Exit Sub
            End If
            Dim counter As Integer = 0
            Log("TunerScheduleRecordingStopTime: " + recordingStopTime.ToString())
            ' Both start at 0 and live outside the loop, so every UpdateEITEPG call is handed the
            ' same variables.
            Dim numberOfEvent As Integer = 0
            Dim eitTableVersion As Integer = 0

            While Me._stopAndDisposeGraphStarted = False
                ' The counter reaches 600 only after 600 half-second sleeps: 600 × 0.5 s = 300 s,
                ' about 5 minutes.
                If (counter = 600) Then
                    'check and only do update if the tuner is still on long running recording
                    If (Me.IsCurrentTimeCloseToScheduledStopTime()) Then
                        Exit While
                    End If
                    'do an EIT P/F EPG update every 5 minutes for 50 minutes 
                    counter = 1
                    ' Up to 10 calls run back to back with no sleep between them. NoUpdates,
                    ' ErrorCheckLog and BadUpdate end this burst, while WaitLonger or NoEvent end
                    ' the whole thread. Example: Ok, Ok, NoUpdates makes three calls, then the
                    ' thread waits another 5 minutes.
                    For i As Integer = 1 To 10
                        If _stopAndDisposeGraphStarted Then
                            Exit While
                        End If
                        Select Case (dvbGraph.UpdateEITEPG(TuningSchedule.DVBTunerService(),
                                                New DateTime(_startRecordingTicks),
                                                recordingStopTime,
                                                epgXml,
                                                numberOfEvent,
                                                eitTableVersion))
                            Case CaptureAndConvert.Graphs.EITUpdateStatus.WaitLonger
                                Exit While
                            Case CaptureAndConvert.Graphs.EITUpdateStatus.NoEvent
                                Exit While
                            ' VB Select has no fall-through, so Ok does nothing here and the For
                            ' moves on to the next call.
                            Case CaptureAndConvert.Graphs.EITUpdateStatus.Ok
                            Case CaptureAndConvert.Graphs.EITUpdateStatus.NoUpdates
                                Exit For
                            Case CaptureAndConvert.Graphs.EITUpdateStatus.ErrorCheckLog
                                Exit For
                            Case CaptureAndConvert.Graphs.EITUpdateStatus.BadUpdate
                                Exit For
                        End Select
                    Next
                    ' Resetting to 0 means the next burst comes after a full 600 sleeps.
                    counter = 0
                Else
                    counter = counter + 1
                    'checking every 0.5 seconds to see if _stopAndDisposeGraphStarted = true
                    'We don't care if it will kill this thread or not
                    Thread.Sleep(500)
                    If _stopAndDisposeGraphStarted Then Exit While
                End If
            End While
            Log("counter: " + counter.ToString())
            LogLn("UpdateNowNextEPGThread done.")
        Catch taex As ThreadAbortException
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Returns early, without error, whenever a stop has already begun. The order matters:
    ''' disk-space wait, graph build and callbacks, the running flag, tuning and capture start. Only
    ''' then come the recording-file, logger and EPG setup, which all need a capturing graph.
    ''' </summary>
    Public Overrides Sub StartAndCreateDShowGraph()
        Try
            LnLog("StartAndCreateDShowGraph...")
            ' A missing tuner throws, and the Catch turns that into _fatalError before rethrowing.
            Dim _cd As CaptureDevice = CalbeVex.CalbeVex.Instance().FindTVTuner(Me.AppSource, _
                                                                                         Me.TunerFriendlyID, _
                                                                                         0, _
                                                                                         Me.TunerName)
            If IsNothing(_cd) Then
                Throw New Exception("CaptureDevice has a null reference: tuner T" & TunerFriendlyID.ToString() & " (" & TunerName.ToString() & ") was not found.")
            End If

            If Not IsNothing(Me._hdSpaceDetector) Then
                Me._hdSpaceDetector.Start()
            End If
            ' Waits at most 60 s for the disk-space detector to signal.
            Dim isWaitForHDSpaceMRESignalled As Boolean = Me._waitForHDSpaceMRE.WaitOne(60000)
            ' The stop check comes before the timeout check, so a stop that arrives during the
            ' wait returns quietly instead of throwing.
            If Me._stopAndDisposeGraphStarted Then
                LnLog("_stopAndDisposeGraphStarted is true. Return.")
                Exit Sub
            End If

            If Not isWaitForHDSpaceMRESignalled Then
                Throw New Exception("_waitForHDSpaceMRE is timed out. IO ERROR/Low HD space!")
            End If

            'exit if this is a EPG scan
            If Not (CheckAndScanEPG(_cd)) Then
                Exit Sub
            End If
            _captureGraph = GraphCreator.CreateCaptureGraph(Me.AppSource,
                                                            IntPtr.Zero,
                                                            _cd,
                                                            Me.TunerCaptureSource)
            _captureGraph.TunerLog = _logger
            SetTunerService(_captureGraph)

            _captureGraph.CaptureFilename = Me.CaptureFileInfo.FullName
            _captureGraph.Build()
            ' Callbacks are attached after Build and before the capture starts.
            Me._captureGraph.EventCallback = New OnEvent(AddressOf EventHandler)
            Me._captureGraph.FailureCallback = New OnFailure(AddressOf FailureHandler)
            'Ok, now this flag can be set
            Me._passedPointGraphIsCreatedAndRunning = True

            ' The running flag is set just before this call. StopAndDisposeDShowGraph waits only a
            ' few seconds for that flag, so a slow tune does not hold up a stop.
            _captureGraph.TuneToTunerService()
            _captureGraph.StartCapture()

            If _stopAndDisposeGraphStarted Then
                LnLog("StartAndCreateDShowGraph : _stopAndDisposeGraphStarted is true. Return.")
                Exit Sub
            End If

            ' Only a capturing graph gets start ticks, an xml entry, reception logging and EPG
            ' work. Otherwise the captured files are deleted and the Catch rethrows.
            If Me._captureGraph.IsCapturing Then
                Me._startRecordingTicks = Me._captureGraph.StartRecordingTimeTick
                Log("Capture graph state: " + _captureGraph.State.ToString())

                If Me._captureGraph.RecordFormat = CaptureAndConvert.DTTRecordFormat.TransportStream Then
                    ' For transport streams the entry is written now with stop ticks 0, so the xml
                    ' lists the recording while it is still running. The WriteRecordedFile call
                    ' during stop rewrites it with the real ticks.
                    Me.WriteRecordedFile(CaptureFileInfo, 0)
                End If
                ' GetReception depends on this logger, so reception queries work only from this
                ' point on.
                Me._tvReceptionLogger = New TunerReceptionLog(Me.TunerScheduleRecordingStopTime)
                Me._tvReceptionLogger.TunerCaptureGraph = Me._captureGraph
                Me._tvReceptionLogger.CaptureFolder = Me.CaptureDirectoryInfo.FullName
                Me._tvReceptionLogger.TuningParameter = TuningSchedule
                Me._tvReceptionLogger.Logger = _logger
                Me._tvReceptionLogger.Init()
                Me._tvReceptionLogger.StartLogTunerReception(TuningSchedule.TuningService)


                ' File monitoring is optional and tied to the cloud monitoring setting.
                If CalbeVex.Instance().IsCloudMonitoringEnabled() Then
                    Me._fileMonitor = New TunerCaptureFileMonitor
                    Me._fileMonitor.Subchannel = TuningSchedule.TuningService
                    Me._fileMonitor.Logger = Me._logger
                    Me._fileMonitor.TunerFriendlyID = TunerFriendlyID
                    Me._fileMonitor.TunerChannel = TuningSchedule.TuningService.ChannelName
                    Me._fileMonitor.CaptureFileInfo = Me.CaptureFileInfo
                    Me._fileMonitor.StartWork()
                End If
                ' The client hears that capture succeeded before the EPG scan, which runs on this
                ' thread and can take several seconds.
                SendAsyncMessage(ClientPipeName, "OBLETRA::StartCaptureSucceeded")

                CheckAndStartLiveStreaming()
                ' When CaptureEPG is set, this blocks for up to three scan attempts with 1 s
                ' pauses. The now/next thread starts only after that.
                CheckAndStartEITEPGScan()
                CheckAndStartEPGUpdateThread()
            Else
                CalbeVex.Instance().DeleteCapturedFileSet(Me.CaptureFileInfo)
                Throw New Exception("Capture graph state is not capturing. Fatal error!")
            End If

            If Not IsNothing(Me._hdSpaceDetector) Then
                ' Set to 30 only after a successful start.
                Me._hdSpaceDetector.HDSpaceMonitorTimerInterval = 30
            End If

            LogLn("StartAndCreateDShowGraph done.")
        Catch taex As ThreadAbortException
            'Don't do anything now because of DVBT problem
        Catch ex As Exception
            ' _fatalError makes StopAndDisposeDShowGraph skip its wait for
            ' _passedPointGraphIsCreatedAndRunning. The exception is swallowed only if a stop has
            ' begun; otherwise it is rethrown to the caller.
            _fatalError = True
            LnLog("Encountered an exception in StartAndCreateDShowGraph." + vbCrLf + ex.ToString())
            If _stopAndDisposeGraphStarted Then
                LnLog("StartAndCreateDShowGraph : _stopAndDisposeGraphStarted is true. Return.")
            Else
                Throw
            End If
        End Try
    End Sub

    Protected Overridable Sub SetTunerService(ByVal graph As CaptureAndConvert.Graphs.CaptureGraph)
        ' Sets the DVB service on _captureGraph rather than on the parameter. When called from
        ' StartAndCreateDShowGraph, both are the same object.
        CType(_captureGraph, DVBCaptureGraph).DVBService = TuningSchedule.DVBTunerService()
        Return
    End Sub

    ''' <summary>
    ''' The shared lock lets only one of these run at a time across all instances. Setting
    ''' _stopAndDisposeGraphStarted first makes ScanEITEPG, the EIT retry loop, the now/next thread
    ''' and StartAndCreateDShowGraph return at their next check. Whatever happens, Finally calls
    ''' ExitProcess and only then clears the flag.
    ''' </summary>
    Public Overrides Sub StopAndDisposeDShowGraph()
        LnLog("StopAndDisposeDShowGraph...")
        SyncLock _stopGraphLockObj
            Try
                Log("Entered _stopGraphLockObj block")
                _stopAndDisposeGraphStarted = True

                'could try to check state to cancel possible ongoing scanning EPG operation first
                'dvbGraph.ScanEITEPG() should check the same _stopAndDisposeGraphStarted flag to exit. 
                'no need to be in synclock afterward because _scanEPGLockObj should be disposed after everything is done.
                CheckAndStopEPGScan()
                ' Waits up to 60 s for the now/next thread, which polls the flag every 500 ms.
                CheckAndWaitForEPGUpdateThreadToExit()

                RaiseStopCapturingEvent()
                'if the tuner is capturing, stop it...
                If IsNothing(_captureGraph) Then
                    Log("_captureGraph has a null reference.")
                Else
                    Log("_captureGraph has a reference.")
                    ' After a fatal start error the wait is skipped, since the start thread has
                    ' already failed.
                    If Not _fatalError Then 'normal case
                        Dim counter As Integer = 0
                        While Not _passedPointGraphIsCreatedAndRunning
                            'A little trick, in case that the thread that is starting the capture graph has not reached to end yet.
                            'We can't stop the capture graph while it is in changing state()
                            LnLog("_passedPointGraphIsCreatedAndRunning is not true.")
                            Thread.Sleep(500)
                            counter = counter + 1
                            ' If the flag never turns True, the loop ends after the seventh 500 ms
                            ' sleep, and the capture is stopped anyway.
                            If counter > 6 Then 'Waited 3 seconds already. Can't wait anymore
                                LnLog("Waited for 3 seconds and _passedPointGraphIsCreatedAndRunning is false. Exit loop.")
                                Exit While
                            End If
                        End While
                    End If

                    ' Read before StopCapture, so the final xml entry is written only for a graph
                    ' that was capturing.
                    Dim wasCapturing As Boolean = False
                    If _captureGraph.IsCapturing Then wasCapturing = True

                    _captureGraph.StopCapture()
                    ' The stop ticks feed the final xml entry; a value above 0 also lets the
                    ' MPEG-2 program stream case copy TS_Indexing.xml.
                    Me._stopRecordingTicks = Me._captureGraph.StopRecordingTimeTick
                    'Give the recording thread a chance to exit before copying the WTV file and disposing the DShow graph.
                    Thread.Sleep(5000)
                    If wasCapturing Then Me.WriteRecordedFile(Me.CaptureFileInfo, _stopRecordingTicks)

                    ' Dropping these references makes GetReception return early from now on.
                    _tvReceptionLogger = Nothing
                    _fileMonitor = Nothing
                    LnLog("Reception logging should be stopped.")
                    DisposeDShowGraph()
                End If
                ' Stopping live streaming and sending the pipe message happen even when no graph
                ' was created.
                CheckAndStopLiveStreaming()
                SendAsyncMessage(ClientPipeName, "OBLETRA::CaptureGraphStoppedAndDisposed")
            Catch ex As Exception
                LnLog("Encountered an exception in StopAndDisposeDShowGraph." + vbCrLf + ex.ToString())
            Finally
                ' ExitProcess runs even after an exception above; any exception it throws is only
                ' logged.
                Try
                    ExitProcess()
                    Me._stopAndDisposeGraphStarted = False
                    LogLn("StopAndDisposeDShowGraph done.")
                Catch ex As Exception
                    LogException(ex)
                End Try
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Adds or updates this recording's entry in the capture xml, then backs the xml up to
    ''' 24_7_Capture_bak.xml in the capture directory. For non-fake files,
    ''' CheckAndCopyTunerRecordingXmlFile may then copy it on. It is called at start with stop ticks
    ''' 0 for transport streams, at stop with real ticks, and for fake entries with the start ticks.
    ''' </summary>
    Protected Overrides Sub WriteRecordedFile(ByVal capturedFI As System.IO.FileInfo,
                                              ByVal stopTimeTicks As Long)
        LnLog("WriteRecordedFile...")
        Log("Captured file name: " + capturedFI.FullName)
        Dim _tunerRecording As XmlTunerRecording = Nothing
        Dim tunerRecordedObject As New XmlTunerRecording.QItem With _
                  {.FileName = capturedFI.Name,
                  .SubChannel = TuningSchedule.TuningService.ChannelName, 'this is the service name of the tuner schedule channel
                  .StartTime = Me._startRecordingTicks,
                  .StopTime = stopTimeTicks,
                  .ActualStopTime = GetCapturedFileActualStopTime(stopTimeTicks),
                  .ShareShow = Me.ShowSharingEnabled.ToString(),
                  .ProcessID = Diagnostics.Process.GetCurrentProcess.Id,
                  .CaptureDirectory = Me.CaptureDirectoryInfo.FullName
             }
        If Me.CaptureXmlFileInfo.Exists Then
            Log(CaptureXmlFileInfo.FullName + " is located.")
            ' If the corruption check returns True, the FileInfo is refreshed so later reads see
            ' the file's current state.
            If CalbeVex.Instance().CheckCorruptedXmlTunerRecording(Me.CaptureXmlFileInfo) Then
                CaptureXmlFileInfo.Refresh()
            End If

            Dim tunerRecordingDoc As XElement = XElement.Load(Me.CaptureXmlFileInfo.FullName)
            Dim childrenChanged As Boolean = False
            ' Elements named Program are renamed to QItem and saved before reading, so the reader
            ' below sees them.
            For Each qitem In tunerRecordingDoc.Elements("Program")
                qitem.Name = "QItem"
                childrenChanged = True
            Next
            If childrenChanged Then
                tunerRecordingDoc.Save(Me.CaptureXmlFileInfo.FullName)
            End If
            _tunerRecording = CalbeVex.Instance().ReadXmlTunerRecording(Me.CaptureXmlFileInfo)
            ' Entries for other channels are removed, so the rewritten xml holds only this
            ' channel's recordings.
            _tunerRecording.RemoveAll(Function(p1 As XmlTunerRecording.QItem) (Not p1.SubChannel.Equals(Me.TuningSchedule.TuningService.ChannelName)))

            ' Matching uses QItem equality: a match is replaced in place, otherwise the entry is
            ' appended.
            If _tunerRecording.Contains(tunerRecordedObject) Then
                _tunerRecording(_tunerRecording.IndexOf(tunerRecordedObject)) = tunerRecordedObject
            Else
                _tunerRecording.Add(tunerRecordedObject)
            End If
        Else
            Log(CaptureXmlFileInfo.FullName + " doesn't exit, create a new xml file and write recorded video info into it now...")
            _tunerRecording = New XmlTunerRecording
            _tunerRecording.Add(tunerRecordedObject)
        End If
        CalbeVex.Instance().WriteXmlTunerRecording(Me.CaptureXmlFileInfo, _tunerRecording)

        'perform back up CaptureXmlFileInfo
        Dim captureXmlFileInfoBak As String = Path.Combine(CaptureDirectoryInfo.FullName, "24_7_Capture_bak.xml")
        ' Resetting the attributes to Archive clears any ReadOnly flag that would make the
        ' overwriting copy fail.
        If (File.Exists(captureXmlFileInfoBak)) Then
            System.IO.File.SetAttributes(captureXmlFileInfoBak, IO.FileAttributes.Archive)
        End If
        Me.CaptureXmlFileInfo.CopyTo(captureXmlFileInfoBak, True)
        Log(CaptureXmlFileInfo.FullName + " is backed up.")

        Dim isFakeCaptureFile As Boolean = False
        ' "_fake" names come from CheckNumberOfAttemptedRecordingError. Such entries are never
        ' copied to the watch directory.
        If capturedFI.Name.Contains("_fake") Then
            isFakeCaptureFile = True
            Log("Detected a fake capture file!")
        End If
        'Performs a copy of capture xml file to permanent location, which is for SCTE marker purpose.
        CheckAndCopyTunerRecordingXmlFile(Not isFakeCaptureFile, stopTimeTicks)

        LogLn("WriteRecordedFile DONE.")
    End Sub

    ''' <summary>
    ''' Copies the capture xml to the watch directory as T{tuner}_{name}, only for non-fake
    ''' recordings whose capture source passes IsDVBTOrDVBS. Transport streams copy WTV_Capture.xml
    ''' when cloud 24/7 is on, or when the schedule has a valid subtitle with a PID above 0. MPEG-2
    ''' program streams copy TS_Indexing.xml only when stopTimeTicks is above 0. Example: tuner 3
    ''' with a transport stream and cloud on gives T3_WTV_Capture.xml. Copy errors are logged, not
    ''' thrown.
    ''' </summary>
    Protected Overridable Sub CheckAndCopyTunerRecordingXmlFile(ByVal isValidWTVFile As Boolean,
                                                                ByVal stopTimeTicks As Long)
        'perform copy valid wtv_capture.xml to permanent location to be consumed by other applications. 
        'e.g. the cloud broadcaster and cloud client as well as capturing scte markers if subtitle is on.
        Dim targetXmlFileName As String = Nothing
        'Not a fake wtv file nor dvbs tuner and cloud 24-7 is on or transpont stream indexing is enabled
        If isValidWTVFile AndAlso CV247ExtensionModule.IsDVBTOrDVBS(Me.TunerCaptureSource) Then
            If Me._captureGraph.RecordFormat = CaptureAndConvert.DTTRecordFormat.TransportStream Then
                If CalbeVex.Instance().IsCloud247Enabled() OrElse
                    (Me.TuningSchedule.IsValidSubtitle() AndAlso
                      CInt(Me.TuningSchedule.DVBTunerService().SubtitlePID) > 0) Then
                    targetXmlFileName = "WTV_Capture.xml"
                End If
            ElseIf Me._captureGraph.RecordFormat = CaptureAndConvert.DTTRecordFormat.MPEG2Program Then
                'perform ts_indexing.xml transfer
                'only transfer this if the recording is successfully stopped
                If stopTimeTicks > 0 Then
                    targetXmlFileName = "TS_Indexing.xml"
                End If
            End If
        End If
        LnLog("isFakeCaptureFile: " + (Not isValidWTVFile).ToString())
        Log("stopTimeTicks: " + stopTimeTicks.ToString())
        Log("valid subtitle: " + Me.TuningSchedule.IsValidSubtitle().ToString())
        ' Logs only whether a target was chosen, not its name.
        Log("targetXmlFileName: " + (Not IsNothing(targetXmlFileName)).ToString())
        Log("RecordFormat: " + _captureGraph.RecordFormat.ToString())
        If Not (IsNothing(targetXmlFileName)) Then
            Try
                Dim wtvXmlPermanentFullPath As String = IO.Path.Combine(CalbeVex.Instance().GetCV247FileWatchDirectory().FullName,
                                                               String.Format("T{0}_{1}",
                                                                             TunerFriendlyID.ToString(),
                                                                             targetXmlFileName))
                Log("Copying " + CaptureXmlFileInfo.FullName + " to " + wtvXmlPermanentFullPath)
                File.Copy(Me.CaptureXmlFileInfo.FullName, wtvXmlPermanentFullPath, True)
            Catch ex As Exception
                LogException(ex)
            End Try
        End If
    End Sub


    Protected Sub OnWriteRecordedFile(ByVal stopTimeTickObj As Object, ByVal capturedFI As System.IO.FileInfo)
        ' The object must convert to Long. CheckNumberOfAttemptedRecordingError passes the start
        ' ticks, so that entry has StopTime equal to StartTime.
        WriteRecordedFile(capturedFI, CType(stopTimeTickObj, Long))
    End Sub


    Protected Overrides Sub OnStartCapture()
    End Sub

    Protected Overrides Sub OnStopCapture()
    End Sub

    'It checks if we are scanning EPG only.
    Protected Overridable Function CheckAndScanEPG(ByVal _cd As CaptureDevice) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Returns False only when the EPG signal was missing or the scan failed, and
    ''' IgnoreEPGScanError is off. Example: signal True, _epgScanResult False and ignore off gives
    ''' False; with ignore on, it logs and returns True.
    ''' </summary>
    Protected Overridable Function CheckAndReportEPGError(ByVal epgSignalReceived As Boolean) As Boolean
        If epgSignalReceived = False OrElse Me._epgScanResult = False Then
            If Not Me.IgnoreEPGScanError Then
                Return False
            Else
                LnLog("Ignore EPG Scan error, continue to capture...")
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Does nothing before a graph exists. Otherwise it stops an EIT scan only if one is running,
    ''' so it can be called both from ScanEITEPG's error path and from stop.
    ''' </summary>
    Protected Overridable Sub CheckAndStopEPGScan()
        If IsNothing(_captureGraph) Then Exit Sub
        Log("Graph state: " + [Enum].GetName(GetType(GraphState), _captureGraph.State))
        Dim dvbCCG As DVBCaptureGraph = CType(_captureGraph, DVBCaptureGraph)
        'Stop scanning EPG if the tuner is scanning EPG.
        If dvbCCG.IsScanningEITEPG Then
            LnLog("DVBCaptureGraph state is ScanEITEPG.")
            dvbCCG.StopEITEPGScan()
        End If
    End Sub

    ''' <summary>
    ''' Subclasses can override this to return a different EPG scan timeout.
    ''' </summary>
    Protected Overridable Function GetEPGTimeoutValue() As Integer
        Return CV247Constants.WAIT_FOR_EPG_SCAN_TIME_OUT
    End Function

#End Region 'Capture Graph

    ''' <summary>
    ''' At 10 or more errors, it writes a capture xml entry for a file named like the capture file
    ''' with _fake before the extension. Example: show.wtv becomes show_fake.wtv in the capture
    ''' directory. The entry uses the start ticks as its stop time. It does not reset the count or
    ''' stop the graph itself.
    ''' </summary>
    Public Overrides Sub CheckNumberOfAttemptedRecordingError()
        If Me.NumberOfAttemptedRecordingErrors >= 10 Then
            Log("Number of attemps to start recording reaches " + Me.NumberOfAttemptedRecordingErrors.ToString() + ". Stop current recording session.")
            OnWriteRecordedFile(Me._startRecordingTicks,
                                New System.IO.FileInfo(Path.Combine(Me.CaptureDirectoryInfo.FullName, Path.GetFileNameWithoutExtension(Me.CaptureFileInfo.FullName) + "_fake" + Me.CaptureFileInfo.Extension)))
        End If
    End Sub

    ''' <summary>
    ''' Starts the now/next EPG thread only when that feature is enabled for this tuner.
    ''' </summary>
    Protected Overridable Sub CheckAndStartEPGUpdateThread()
        If CalbeVex.Instance().IsTunerNowAndNextEPGEnabled(Me.TunerFriendlyID) Then
            Me._epgUpdateThread = CaptureAndConvert.Utilities.ThreadFactory.CreateThread(AddressOf UpdateNowNextEPGThread)
            Me._epgUpdateThread.Name = "Now/Next EPG update Thread"
            Me._epgUpdateThread.Start()
        End If
    End Sub


    Protected Overridable Sub CheckAndStartEITEPGScan()
        LnLog("CheckAndStartEITEPGScan...")
        ' Makes at most three ScanEITEPG calls (counter 0, 1, 2), stopping early on success or
        ' once a stop begins. Each call is followed by a 1 s sleep, even a successful one.
        If Not CaptureEPG Then Exit Sub
        Dim counter As Integer = 0
        While Not _stopAndDisposeGraphStarted AndAlso counter <= 2 AndAlso Not _epgScanResult
            ScanEITEPG()
            counter = counter + 1
            Thread.Sleep(1000)
        End While
        Log("counter: " + counter.ToString())
        Log("_stopAndDisposeGraphStarted: " + _stopAndDisposeGraphStarted.ToString())
        Log("epgScanResult: " + _epgScanResult.ToString())
        LogLn("CheckAndStartEITEPGScan done.")
    End Sub

    ''' <summary>
    ''' Waits at most 60 s. On timeout it raises a cloud alert instead of blocking further, and the
    ''' reference is cleared either way.
    ''' </summary>
    Protected Overridable Sub CheckAndWaitForEPGUpdateThreadToExit()
        If Not IsNothing(_epgUpdateThread) Then
            Log("_epgUpdateThread state: " + _epgUpdateThread.ThreadState.ToString())
            Log("_epgUpdateThread IsAlive: " + _epgUpdateThread.IsAlive.ToString())
            If _epgUpdateThread.IsAlive Then
                LnLog("Waiting for Now/Next EPG update thread to join ...")
                Dim isThreadExited As Boolean = _epgUpdateThread.Join(60000)
                LnLog("Now/Next EPG update thread is joined")
                If Not isThreadExited Then
                    CalbeVex.Instance().ReportCloudAlertEmailEvent(CV247Events.p_f_EPG_update_thread_timed_out,
                                                                       "p/f EPG update thread did not respond on " + Me.TuningSchedule.TuningService.ChannelName,
                                                                       Me.TunerFriendlyID
                                                                       )
                End If
            End If
            _epgUpdateThread = Nothing
        End If
    End Sub

    Protected Function GetRecorderToStreamingPipeName() As String
        ' For tuner 2 this gives "OBLETRA_ASF_RecordingCMD_T2".
        Return "OBLETRA_ASF_RecordingCMD_T" + TunerFriendlyID.ToString()
    End Function

    ''' <summary>
    ''' For tuner 2 this gives OBLETRA_ASF_StreamingCMD_T2.
    ''' </summary>
    Protected Function GetStreamingClientPipeName() As String
        Return "OBLETRA_ASF_StreamingCMD_T" + Me.TunerFriendlyID.ToString()
    End Function

    ''' <summary>
    ''' Same folder and name as the capture file with a .xml extension, so show.wtv gives show.xml;
    ''' both the EIT scan and the now/next thread use it.
    ''' </summary>
    Protected Function GetFullPathtoEPGXmlFile() As String
        Return Path.ChangeExtension(Me.CaptureFileInfo.FullName, ".xml")
    End Function

    ''' <summary>
    ''' StartAndCreateDShowGraph calls this hook once capture is running, and
    ''' StopAndDisposeDShowGraph calls the matching stop hook; both do nothing unless a subclass
    ''' overrides them.
    ''' </summary>
    Protected Overridable Sub CheckAndStartLiveStreaming()
        'nothing here
    End Sub

    Protected Overridable Sub CheckAndStopLiveStreaming()
        'nothing here
    End Sub

End Class
End Namespace
