Imports System.IO
Imports System.IO.Pipes
Imports System.Threading
Imports CaptureAndConvert
Imports OBLETRA
Imports Xunit

' The capture program (CV247CaptureCMD.exe) and the DVR recording service's engine.
Public Class OBLETRACaptureTests

    ''' <summary>
    ''' A composite capture whose graph stop only records that the job was told to stop.
    ''' </summary>
    Private Class WatchedCapture
        Inherits TunerCaptureComposite
        Public ReadOnly Stopped As New ManualResetEvent(False)
        Public Overrides Sub StopAndDisposeDShowGraph()
            Stopped.Set()
        End Sub
        Public Sub GraphEvent(ByVal evCode As Integer, ByVal param1 As Integer)
            EventHandler(evCode, param1, 0)
        End Sub
    End Class

    Private Shared Function ParseArguments(ByVal ParamArray args As String()) As TunerArgument
        Dim mainModule As Type = GetType(TunerArgument).Assembly.GetType("OBLETRA.Main")
        Return DirectCast(mainModule.GetMethod("CreateTunerArgument").Invoke(Nothing, New Object() {args}), TunerArgument)
    End Function

    <Fact>
    Public Sub ArgumentsSelectTheJobAndAShortListIsRefused()
        Dim arg As TunerArgument = ParseArguments("2", "Other", "DVBT", "ScheduleCapture", "2026-01-05T20:00:00", "2026-01-05T21:00:00",
                                                  "t2.wtv", "S", "C", "t2.txt", "177500", "4115", "1", "7", "True", "True", "False", "3")
        Assert.Equal(TunerActions.ScheduleCapture, arg.TunerAction)
        Assert.True(arg.TunerSupportTimeshifting())
        Assert.Equal(New DateTime(2026, 1, 5, 21, 0, 0), arg.ActionStoptime)
        Assert.Equal(7, arg.SID)
        Assert.Equal("t2.log", arg.LogFile)
        ' Only skipandwait reads the EPG and error arguments.
        Assert.Equal(0, arg.NumberOfAttemptedRecordingErrors)
        ' A DVB-T job needs all 18 arguments.
        Assert.Null(ParseArguments("2", "Other", "DVBT", "ScanDVBT", "x", "x", "t2.wtv", "S", "C", "t2.txt"))
    End Sub

    <Fact>
    Public Sub RecordingSettingsAreLoggedAtInit()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "obletra_dvb_" & Guid.NewGuid().ToString("N"))
        Dim capture As New TunerCaptureDVBT With {.TunerFriendlyID = 5, .CaptureEPG = True, .ShowSharingEnabled = True,
                                                  .CaptureFileInfo = New FileInfo(Path.Combine(folder, "t5.ts")),
                                                  .ServerPipeName = "obletra_test_" & Guid.NewGuid().ToString("N").Substring(0, 8),
                                                  .LogFileName = Path.Combine(folder, "t5.log")}
        capture.ClientPipeName = capture.ServerPipeName
        Try
            ' Without a 24-7 config the tuner schedule is missing, so Init ends after the settings are logged.
            Record.Exception(Sub() capture.Init())
        Finally
            capture.ExitProcess()
        End Try
        Dim text As String = File.ReadAllText(capture.LogFileName)
        Assert.Contains("CaptureEPG:True", text)
        Assert.Contains("ShowSharingEnabled:True", text)
    End Sub

    <Fact>
    Public Sub DiskFullGraphEventStopsTheJob()
        Dim capture As New WatchedCapture()
        capture.GraphEvent(810, 0)
        Assert.False(capture.Stopped.WaitOne(500))
        ' EC 810 with HRESULT_FROM_WIN32(ERROR_DISK_FULL).
        capture.GraphEvent(810, -2147024784)
        Assert.True(capture.Stopped.WaitOne(5000))
    End Sub

    <Fact>
    Public Sub DiskWatchCountsTheRecordersTuners()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "obletra_disk_" & Guid.NewGuid().ToString("N"))
        Dim capture As New WatchedCapture With {.TunerFriendlyID = 4, .CaptureFileInfo = New FileInfo(Path.Combine(folder, "t4.mpg")),
                                                .ServerPipeName = "obletra_test_" & Guid.NewGuid().ToString("N").Substring(0, 8),
                                                .LogFileName = Path.Combine(folder, "t4.log")}
        capture.ClientPipeName = capture.ServerPipeName
        ' The DirectShow runtime files the tuner search checks for, as on a recorder PC.
        Directory.CreateDirectory(folder)
        For Each name As String In {"quartz.dll", "qcap.dll", "psisrndr.ax", "mpeg2data.ax"}
            File.WriteAllBytes(Path.Combine(folder, name), New Byte() {})
        Next
        Dim stock As String = Utilities.DirectShowUtils.stockDirectShowPath
        Utilities.DirectShowUtils.stockDirectShowPath = folder & Path.DirectorySeparatorChar
        capture.Init()
        Dim detector As New HardDriveSpaceDetector(capture)
        Try
            detector.Start()
        Finally
            detector.Dispose()
            capture.ExitProcess()
            Utilities.DirectShowUtils.stockDirectShowPath = stock
        End Try
        Dim text As String = File.ReadAllText(capture.LogFileName)
        Assert.DoesNotContain("FindTVTuners failed", text)
        Assert.Contains("number of working tuners: 0", text)
    End Sub

    <Fact>
    Public Sub PipeCommandReachesTheCaptureProgram()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "obletra_pipe_" & Guid.NewGuid().ToString("N"))
        Dim capture As New WatchedCapture With {.TunerFriendlyID = 3, .CaptureFileInfo = New FileInfo(Path.Combine(folder, "t3.mpg")),
                                                .ServerPipeName = "obletra_test_" & Guid.NewGuid().ToString("N").Substring(0, 8),
                                                .LogFileName = Path.Combine(folder, "t3.log")}
        ' The capture program greets its client on start; here that is its own pipe.
        capture.ClientPipeName = capture.ServerPipeName
        capture.Init()
        Try
            Using client As New AppModule.NamedPipes.ClientPipeConnection(capture.ServerPipeName, ".")
                client.Connect()
                client.Write("OBLETRA::StopAndDisposeCaptureGraph")
                Assert.Equal("OK", client.Read())
            End Using
            Assert.True(capture.Stopped.WaitOne(5000))
        Finally
            capture.ExitProcess()
        End Try
    End Sub

    <Fact>
    Public Sub ServiceStartsTheRecordingOnceTheCaptureProgramRuns()
        Dim received As New System.Collections.Concurrent.BlockingCollection(Of String)
        Dim captureProgram As New OBLETRA.CVPipeManager("obletra_test_" & Guid.NewGuid().ToString("N").Substring(0, 8))
        AddHandler captureProgram.IPCMsgReceivedEvent, Sub(m) received.Add(m)
        captureProgram.Initialize()
        Dim recordingType As Type = GetType(ServicesManager).GetNestedType("Recording", Reflection.BindingFlags.NonPublic)
        Dim rec As Object = Activator.CreateInstance(recordingType)
        recordingType.GetField("ServerPipeName").SetValue(rec, captureProgram.PipeName)
        recordingType.GetField("CaptureFile").SetValue(rec, "t7.wtv")
        recordingType.GetField("Item").SetValue(rec, New TunerConfig.Tuner With {.StartTime = "2026-01-05T20:00:00", .StopTime = "2026-01-05T21:00:00"})
        Dim onCaptureMessage As Reflection.MethodInfo = GetType(ServicesManager).GetMethod("OnCaptureMessage", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Dim msg As String = Nothing
        Try
            ' The pipe is up before the graph is built: nothing to start yet.
            onCaptureMessage.Invoke(ServicesManager.Default, New Object() {rec, "OBLETRA::IPCCreated"})
            Assert.False(received.TryTake(msg, 1000))
            onCaptureMessage.Invoke(ServicesManager.Default, New Object() {rec, "OBLETRA::TunerWorkState#Running"})
            Assert.True(received.TryTake(msg, 5000))
            Assert.StartsWith("ALROTIA::StartScheduleCapture#ScheduleCapture#", msg)
        Finally
            captureProgram.Dispose()
        End Try
    End Sub

    <Fact>
    Public Sub ServiceRunsAScheduledRecordingThroughTheCaptureProgram()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "obletra_rec_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim utility As OBLETRA.Utility.CalbeVex = CalbeVex.CalbeVex.Instance()
        Dim queueFile As FileInfo = utility.GetWatchXMLQueueDVRAction(utility.GetALROTIAFileWatchDirectory().FullName, 6)
        Dim queue As New XmlDVRTunerAction With {.TunerDisplayName = "WINTV_HVR_2200"}
        queue.ItemQueue.Add(New TunerConfig.Tuner With {.ID = 1, .Action = TunerActions.ScheduleCapture, .VideoSource = TunerInput.DVBT,
                                                        .Frequency = 177500, .ONID = 4115, .TSID = 1, .SID = 7, .SubChannel = "News",
                                                        .StartTime = utility.ToDateTimeString_ISO8601(DateTime.Now.AddSeconds(2)),
                                                        .StopTime = utility.ToDateTimeString_ISO8601(DateTime.Now.AddSeconds(6))})
        utility.WriteXmlDVRTunerAction(queue, DVR_STAKEHOLDER.NONE, 6)

        DVRActionLog.Instance.LogDirectory = New DirectoryInfo(folder)
        Dim log As TextWriterTraceListener = DVRActionLog.Instance.CreateServiceLog("service")
        Dim manager As ServicesManager = ServicesManager.Default
        manager.CaptureDirectory = folder
        manager.PollInterval = 500
        ' The capture program's disk check writes a probe into its tuner drive folder (I:\TalmeNexT6\ beside it),
        ' which MONO_IOMAP reads as I:/TalmeNexT6.
        Directory.CreateDirectory(Path.Combine(Path.GetDirectoryName(manager.CaptureProgram), "I:", "TalmeNexT6"))
        manager.Initialize()
        manager.OnStart()
        Try
            Dim logFile As String = Path.Combine(folder, "service.log")
            Dim deadline As DateTime = DateTime.Now.AddSeconds(40)
            While Not File.ReadAllText(logFile).Contains("Recording T6 finished") AndAlso DateTime.Now < deadline
                Thread.Sleep(500)
            End While
            Dim text As String = File.ReadAllText(logFile)
            ' No tuner is installed here: the capture program reports the error and ends without being told to record.
            Assert.Contains("Recording T6: capture program started", text)
            Assert.Contains("Recording T6 message: OBLETRA::TunerWorkState#Error", text)
            Assert.DoesNotContain("StartScheduleCapture", text)
            Assert.Contains("Recording T6 finished: capture program exit code 255", text)
            ' The capture program wrote its own log and the outcome into the tuner's queue.
            Assert.Contains("tuner T6 (WINTV_HVR_2200) was not found", File.ReadAllText(Directory.GetFiles(folder, "T6_*_capture.log").Single()))
            Assert.Equal(TunerWorkStates.Error, utility.ReadXmlDVRTunerAction(queueFile).ItemQueue(0).Status)
        Finally
            manager.OnEnd()
            manager.Uninitialize()
            CalbeVex.CalbeVex.CloseLogFileAndRemoveFromTraceListener(log)
            queueFile.Delete()
        End Try
    End Sub

    <Fact>
    Public Sub AFailedDiskCheckIsNotRepeatedAtOnce()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "obletra_retry_" & Guid.NewGuid().ToString("N"))
        ' Tuner 0 has no capture drive, so its disk check fails.
        Dim capture As New WatchedCapture With {.TunerFriendlyID = 0, .CaptureFileInfo = New FileInfo(Path.Combine(folder, "t0.mpg")),
                                                .ServerPipeName = "obletra_test_" & Guid.NewGuid().ToString("N").Substring(0, 8),
                                                .LogFileName = Path.Combine(folder, "t0.log")}
        capture.ClientPipeName = capture.ServerPipeName
        capture.Init()
        Dim detector As New HardDriveSpaceDetector(capture)
        Try
            detector.Start()
            ' The first check runs after a second and fails; the next try waits, so the job goes on.
            Dim deadline As DateTime = DateTime.Now.AddSeconds(30)
            While Not File.ReadAllText(capture.LogFileName).Contains("will be fired in") AndAlso DateTime.Now < deadline
                Thread.Sleep(200)
            End While
            Assert.False(capture.Stopped.WaitOne(2000))
        Finally
            detector.Dispose()
            capture.ExitProcess()
        End Try
        Assert.DoesNotContain("will be fired in 0 seconds", File.ReadAllText(capture.LogFileName))
    End Sub

    <Fact>
    Public Sub NoReceptionAlertNeedsThreeReadingsInARow()
        Dim saved As Globalization.CultureInfo = Thread.CurrentThread.CurrentCulture
        ' A month-first culture, as the logging thread has on such a machine.
        Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        Try
            Dim receptionLog As New TunerReceptionLog(DateTime.Now)
            Dim decide As Reflection.MethodInfo = GetType(TunerReceptionLog).GetMethod("ContinueToSendBadReceptionEmail", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            Dim first As New DateTime(2026, 1, 13, 10, 0, 0)
            Dim sent As Boolean() = {0, 5, 10, 15, 20, 35}.Select(Function(m) CBool(decide.Invoke(receptionLog, New Object() {
                New OBLETRA.Utility.XmlDVBTReception.QItem With {.LogTime = first.AddMinutes(m).ToString("HH:mm:ss, ddd, dd/MM/yyyy")}}))).ToArray()
            ' Five-minute passes alert on the third; a gap before the third holds it back.
            Assert.Equal(New Boolean() {False, False, True, False, False, False}, sent)
        Finally
            Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

End Class
