' Samples a tuner's signal reception at fixed intervals while its capture graph runs, appends each
' sample to an XML history file in the capture folder, and raises cloud alert events for low or
' missing reception and for a recording that runs past its scheduled stop time. Init subscribes
' StopLoggingTunerReception to TunerCapture.StopCapturing. StartLogTunerReception then launches
' one low-priority thread running TimedLogTunerReception, which reads the signal through
' GetTunerReception every five minutes. Stopping sets _exitMainThread, aborts the thread if it is
' asleep, and joins it. The four logging helpers serialize writes to Logger through one shared
' lock.
Imports System.Threading
Imports System.Globalization
Imports CaptureAndConvert.Utilities
Imports CaptureAndConvert.Graphs


Namespace OBLETRA
    Public Class TunerReceptionLog

        ''' <summary>
        ''' Shared, so GetTunerReception calls from every instance's logging thread are serialized,
        ''' not only calls within one instance.
        ''' </summary>
        Private Shared _syncLockObj As New Object
        ''' <summary>
        ''' Shared by all instances and all four logging helpers, so their writes never interleave.
        ''' </summary>
        Private Shared _logSyncLockObj As New Object

        Public Property TuningParameter As TunerSchedule
        Public Property TunerCaptureGraph As CaptureAndConvert.Graphs.CaptureGraph
        Public Property CaptureFolder As String
        Public Property Logger As TextWriterTraceListener
        Private _tunerReceptionXmlRWLock As ReaderWriterLock
        Private _getTunerSignalStatisticsThread As Thread
        ''' <summary>
        ''' Stop request read by the logging loop. StopLoggingTunerReception sets it and clears it
        ''' again after the join, and Init also clears it.
        ''' </summary>
        Private _exitMainThread As Boolean = False
        ''' <summary>
        ''' Holds zero-quality samples until three have accumulated. Only
        ''' ContinueToSendBadReceptionEmail adds to it or clears it.
        ''' </summary>
        Private DVBTReceptionDataQueue As New List(Of Utility.XmlDVBTReception.QItem)
        ''' <summary>
        ''' Used both to detect an overrunning recording and to skip reception checks within 10
        ''' minutes of this time.
        ''' </summary>
        Protected Property TunerScheduleRecordingStopTime As DateTime

        Public Sub New(tunerRecordingStopTime As DateTime)
            TunerScheduleRecordingStopTime = tunerRecordingStopTime
        End Sub

        ''' <summary>
        ''' Returns an empty string when the graph is not capturing or the read fails.
        ''' TimedLogTunerReception splits a non-empty result on commas into lock, present, strength
        ''' and quality, e.g. "1,1,-45,80".
        ''' </summary>
        Public Function GetTunerReception(tunerInput As CaptureAndConvert.Graphs.ICVTunerInput) As String
            LnLog("Log : GetTunreReception...")
            SyncLock _syncLockObj
                If Not TunerCaptureGraph.IsCapturing Then
                    LnLog("GetTunreReception : Graph is not running. State: " & TunerCaptureGraph.State.ToString())
                    Return String.Empty
                End If
                Try
                    Return Utility.CalbeVex.Instance.GetTunerReception(tunerInput, TunerCaptureGraph, False).ToString()
                Catch ex As ThreadAbortException
                    Return String.Empty
                Catch ex As Exception
                    LogException(ex)
                    Return String.Empty
                Finally
                    ' Runs on every path through the Try, but not on the not-capturing return
                    ' above it.
                    LogLn("GetTunreReception done.")
                End Try
            End SyncLock
        End Function

        ''' <summary>
        ''' Call before stopping is needed; the StopCapturing subscription made here is what routes
        ''' a capture stop to StopLoggingTunerReception.
        ''' </summary>
        Public Sub Init()
            _exitMainThread = False
            _tunerReceptionXmlRWLock = New ReaderWriterLock
            ' StopCapturing is reached through the type, so one capture stop notifies every
            ' subscribed instance. The handler removes itself on its first run.
            AddHandler TunerCapture.StopCapturing, AddressOf StopLoggingTunerReception
        End Sub

        Public Function IsReceptionLoggingStopped() As Boolean
            ' During StopLoggingTunerReception the flag stays True until after the join, so this
            ' returns False while a stop is in progress.
            Return (IsNothing(_getTunerSignalStatisticsThread) And Not _exitMainThread)
        End Function

        ''' <summary>
        ''' Receives the tuner input as Object because ParameterizedThreadStart passes a single
        ''' Object argument. The loop also ends when the stored thread field no longer refers to
        ''' this thread, so a thread left running after a timed-out join still exits.
        ''' </summary>
        Private Sub TimedLogTunerReception(tunerInputObj As Object)
            Try
                LnLog("TimedLogTunerReception...")
                Dim tunerInput As CaptureAndConvert.Graphs.ICVTunerInput = CType(tunerInputObj, CaptureAndConvert.Graphs.ICVTunerInput)
                Log("Frequency: " & tunerInput.Frequency.ToString())
                Dim dvbtReception As String = ""
                ' These values carry over between iterations. When a read returns empty, the
                ' previous sample is logged again; if the first read fails, quality 0 is logged
                ' and counts as no reception.
                Dim _signalLock As Boolean = False
                Dim _signalPresent As Boolean = False
                Dim _signalStrength As Integer = -100
                Dim _signalQuality As Integer = 0
                Dim tunerSignalStatisticsXmlFile As New IO.FileInfo(IO.Path.Combine(CaptureFolder, "TunerSignalStatistics.xml"))
                ' The file's age is measured from its creation time when the thread starts, or
                ' from now if no file exists yet.
                Dim scanFileCreationTime As DateTime = If(tunerSignalStatisticsXmlFile.Exists, tunerSignalStatisticsXmlFile.CreationTime, Now)
                Dim resetTunerReceptionScanFile As Boolean = False
                Do While Not _exitMainThread AndAlso Thread.CurrentThread Is _getTunerSignalStatisticsThread
                    Try
                        ' Sleeping comes first, so the first sample is taken five minutes after
                        ' start. StopLoggingTunerReception aborts the thread only while it is in
                        ' this sleep.
                        Thread.Sleep(300000)   '5 minutes
                        If (DateAndTime.Now > TunerScheduleRecordingStopTime) Then
                            Log("tuner recording process should exit by now.")
                            ' Example: stop time 10:00 and now 10:45 gives 45 minutes, so the
                            ' alert is sent. Between 0 and 40 minutes only the log line is
                            ' written. Past 40 minutes the alert repeats on every iteration.
                            Dim timeSpanTillCurrentTime As TimeSpan = New TimeSpan(Now.Ticks - TunerScheduleRecordingStopTime.Ticks)
                            If timeSpanTillCurrentTime.TotalMinutes >= 40 Then
                                Dim errorMsg As String = "Recording process didn't exit on tuner: T" & TunerCaptureGraph.CaptureCard.FriendlyID.ToString()
                                Log(errorMsg)
                                Utility.CalbeVex.Instance().ReportCloudAlertEmailEvent(CV247Events.ErrorCloudOther, errorMsg, TunerCaptureGraph.CaptureCard.FriendlyID)
                            End If
                        End If
                        ' Continue Do returns to the loop test, so the sample is skipped and the
                        ' thread sleeps another five minutes.
                        If IsCurrentTimeCloseToScheduledStopTime() Then Continue Do
                        dvbtReception = GetTunerReception(tunerInput)
                        If Not dvbtReception.Equals(String.Empty) Then
                            Dim receptionItems As String() = dvbtReception.Split(","c)
                            ' A reply with fewer than four fields throws here; the inner handler
                            ' logs the exception and this sample is skipped.
                            _signalLock = receptionItems(0).Equals("1")
                            _signalPresent = receptionItems(1).Equals("1")
                            _signalStrength = Convert.ToInt32(receptionItems(2))
                            _signalQuality = Convert.ToInt32(receptionItems(3))
                        End If
                        ' FileInfo caches Exists, so it must be refreshed to see files created or
                        ' deleted since the last iteration.
                        tunerSignalStatisticsXmlFile.Refresh()
                        resetTunerReceptionScanFile = False
                        Try
                            If tunerSignalStatisticsXmlFile.Exists Then
                                Dim timeSpanFromFileCreation As TimeSpan = New TimeSpan(Now.Ticks - scanFileCreationTime.Ticks)
                                ' Only the whole-day component is compared; 30 days and 2 hours
                                ' gives 30 and triggers a reset. Setting the creation time to now
                                ' starts a new 30-day period.
                                If timeSpanFromFileCreation.Days >= 30 Then
                                    Log(String.Format("Detected that {0} is created {1} days ago, wipe off old data...", tunerSignalStatisticsXmlFile.FullName, 30.ToString()))
                                    resetTunerReceptionScanFile = True
                                    scanFileCreationTime = Now
                                    tunerSignalStatisticsXmlFile.Delete()
                                End If
                            End If
                        Catch ex As Exception
                            LogException(ex)
                        End Try
                        Dim xmlDVBTReception As New Utility.XmlDVBTReception
                        ' The reset flag keeps a just-deleted file from being read back, since the
                        ' FileInfo is not refreshed after Delete.
                        If tunerSignalStatisticsXmlFile.Exists AndAlso Not resetTunerReceptionScanFile Then
                            xmlDVBTReception = Utility.CalbeVex.Instance().ReadXmlTunerReception(tunerSignalStatisticsXmlFile)
                        End If
                        ' This LogTime string is parsed back with Date.ParseExact in
                        ' ContinueToSendBadReceptionEmail under the logging thread's culture.
                        Dim dvbtReceptionItem = New Utility.XmlDVBTReception.QItem() With {
                            .Frequency = CType(tunerInput.Frequency, Integer),
                            .LogTime = Now.ToString("HH:mm:ss, ddd, dd/MM/yyyy"),
                            .SignalLock = _signalLock,
                            .SignalPresent = _signalPresent,
                            .SignalStreangth = _signalStrength,
                            .SignalQuality = _signalQuality
                        }
                        ' The whole history is read, extended by one item and written back on each
                        ' sample.
                        xmlDVBTReception.ItemQueue.Add(dvbtReceptionItem)
                        Utility.CalbeVex.Instance().WriteXmlTunerReception(tunerSignalStatisticsXmlFile, xmlDVBTReception)
                        If (resetTunerReceptionScanFile) Then resetTunerReceptionScanFile = False
                        ' A per-device registry setting turns off every reception alert for this
                        ' tuner; the sample is still written to the file above.
                        If Not RegistryEditor.Instance.IsIgnoreZeroReceptionEnabled(TunerCaptureGraph.GetCaptureDevice().FriendlyID) Then
                            ' Quality below the configured threshold raises a low-reception alert.
                            ' Quality of exactly 0 raises a no-reception alert instead, and only
                            ' when ContinueToSendBadReceptionEmail confirms a run of such samples.
                            If (_signalQuality < Utility.CalbeVex.Instance().ReadLowDVBReceptionThreshold()) Then
                                Dim noToCloudAlertEventId As CV247Events = CV247Events.ErrorCloudLowReception
                                Dim continueToReport As Boolean = True
                                If _signalQuality = 0 Then
                                    noToCloudAlertEventId = CV247Events.ErrorCloudNoReception
                                    continueToReport = ContinueToSendBadReceptionEmail(dvbtReceptionItem)
                                End If
                                Log("continueToReport: " & continueToReport.ToString())
                                If continueToReport Then Utility.CalbeVex.Instance.ReportCloudAlertEmailEvent(noToCloudAlertEventId, String.Format("T{0}, Frequency: {1}, Lock: {2}, Present: {3}, Strength: {4}, Quality: {5}", TunerCaptureGraph.CaptureCard.FriendlyID.ToString, dvbtReceptionItem.Frequency.ToString, dvbtReceptionItem.SignalLock.ToString, dvbtReceptionItem.SignalPresent.ToString, dvbtReceptionItem.SignalStreangth.ToString, dvbtReceptionItem.SignalQuality.ToString), Convert.ToByte(TunerCaptureGraph.CaptureCard.FriendlyID))
                            End If
                        End If
                    Catch ex As ThreadAbortException
                    Catch ex As Exception
                        LogException(ex)
                    End Try
                Loop
                LogLn("Exit TimedLogTunerReception thread.")
            Catch ex As ThreadAbortException
            Catch ex As Exception
                LogException(ex)
            End Try
        End Sub

        ''' <summary>
        ''' Returns True only on the third queued sample, and only if both gaps between the three
        ''' logged times are under 360 seconds. Example: 10:00:00, 10:05:01 and 10:10:02 give gaps
        ''' of 301 and 301 seconds, so it returns True. A skipped interval near the stop time gives
        ''' a gap of about 600 seconds, so it returns False.
        ''' </summary>
        Private Function ContinueToSendBadReceptionEmail(ByVal m_dvbtReceptionItem As Utility.XmlDVBTReception.QItem) As Boolean
            Try
                LnLog("ContinueToSendBadReceptionEmail...")
                DVBTReceptionDataQueue.Add(m_dvbtReceptionItem)
                Log("DVBTReceptionDataQueue size: " & DVBTReceptionDataQueue.Count.ToString())
                If Me.DVBTReceptionDataQueue.Count >= 3 Then
                    Dim _1stItem As Date = Date.ParseExact(DVBTReceptionDataQueue.Item(0).LogTime, "HH:mm:ss, ddd, dd/MM/yyyy", CultureInfo.CurrentCulture)
                    Dim _2ndItem As Date = Date.ParseExact(DVBTReceptionDataQueue.Item(1).LogTime, "HH:mm:ss, ddd, dd/MM/yyyy", CultureInfo.CurrentCulture)
                    Dim _3rdItem As Date = Date.ParseExact(DVBTReceptionDataQueue.Item(2).LogTime, "HH:mm:ss, ddd, dd/MM/yyyy", CultureInfo.CurrentCulture)
                    Log("_1stItem: " & _1stItem.ToString())
                    Log("_2ndItem: " & _2ndItem.ToString())
                    Log("_3rdItem: " & _3rdItem.ToString())
                    Dim _12TS_Delta As New TimeSpan(_2ndItem.Ticks - _1stItem.Ticks)
                    Dim _23TS_Delta As New TimeSpan(_3rdItem.Ticks - _2ndItem.Ticks)
                    Log("_12TS TotalSeconds: " & _12TS_Delta.TotalSeconds)
                    Log("_23TS TotalSeconds: " & _23TS_Delta.TotalSeconds)
                    ' The queue is cleared before the decision, so each outcome uses three fresh
                    ' samples.
                    DVBTReceptionDataQueue.Clear()
                    If (_12TS_Delta.TotalSeconds < 360) AndAlso (_23TS_Delta.TotalSeconds < 360) Then Return True
                End If
                LogLn("ContinueToSendBadReceptionEmail done.")
                Return False
            Catch ex As Exception
                ' On a parse or other failure the queue is emptied and True is returned, so the
                ' alert is still sent.
                LogException(ex)
                DVBTReceptionDataQueue.Clear()
                Return True
            End Try
        End Function

        ''' <summary>
        ''' Does nothing while a thread is already stored, so repeated calls start at most one
        ''' logging thread.
        ''' </summary>
        Public Sub StartLogTunerReception(tunerInput As CaptureAndConvert.Graphs.ICVTunerInput)
            If (IsNothing(_getTunerSignalStatisticsThread)) Then
                _getTunerSignalStatisticsThread = ThreadFactory.CreateThread(New ParameterizedThreadStart(AddressOf TimedLogTunerReception))
                _getTunerSignalStatisticsThread.Name = "Reception Log Thread"
                _getTunerSignalStatisticsThread.Priority = ThreadPriority.Lowest
                _getTunerSignalStatisticsThread.Start(tunerInput)
                LnLog("Timed DVB-T reception log is started.")
            End If
        End Sub

        'Shouldn't wait for the tuner capture graph, since tuner capture is stopped after tuner recording.
        Private Sub StopLoggingTunerReception()
            ' This handler runs on whichever thread raises StopCapturing; its culture is set to
            ' the configured one before logging.
            Thread.CurrentThread.CurrentCulture = Utility.CalbeVex.Instance().CVCultureInfo.DotNetCultureInfo
            LnLog("StopLoggingTunerReception...")
            ' Unsubscribing here makes the handler run once per Init.
            RemoveHandler TunerCapture.StopCapturing, AddressOf StopLoggingTunerReception
            If Not IsNothing(_getTunerSignalStatisticsThread) Then
                Try
                    _exitMainThread = True
                    ' The loop sleeps for five minutes, far longer than the join timeout, so a
                    ' sleeping thread is aborted. A thread that is mid-sample is left to see the
                    ' flag at its next loop test.
                    If (_getTunerSignalStatisticsThread.ThreadState And Threading.ThreadState.WaitSleepJoin) = Threading.ThreadState.WaitSleepJoin Then
                        Log("getTunerSignalStatisticsThread is sleeping, call Abort to abort it...")
                        _getTunerSignalStatisticsThread.Abort()
                    Else
                        Log("TimedLogTunerReception thread is running, wait for it to exit...")
                    End If
                    ' Waits at most 8 seconds and ignores the result. If the thread is still
                    ' running after the field is cleared, it exits at its next loop test because
                    ' it no longer matches the stored thread.
                    _getTunerSignalStatisticsThread.Join(8000)
                    LogLn("Joined with TimedLogTunerReception thread.")
                    _getTunerSignalStatisticsThread = Nothing
                    ' Clearing the flag lets IsReceptionLoggingStopped report True and lets
                    ' StartLogTunerReception create a new thread.
                    _exitMainThread = False
                Catch ex As Exception
                    LnLog("Encountered and exception in StopTunerSignalThread" & vbCrLf & ex.ToString())
                End Try
            Else
                Log("Tuner signal statistics retrieving thread is not started." & vbCrLf)
            End If
            LogLn("StopLoggingTunerReception done.")
        End Sub

        Private Function IsCurrentTimeCloseToScheduledStopTime() As Boolean
            ' The absolute value covers both sides of the stop time. With a 22:00 stop, 21:52 and
            ' 22:09 are denied, but 22:11 is allowed.
            Dim tsToRecordingStopTime As New TimeSpan(Math.Abs(Now.Ticks - TunerScheduleRecordingStopTime.Ticks))
            If tsToRecordingStopTime.TotalMinutes < 10 Then
                Log("Denied reception check. Time span to scheduled recording stop time is less than 10 minutes.")
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' The four helpers differ only in line-break placement: this one and LnLog put a break
        ''' before the timestamp, and LogLn puts one after the message. Each flushes after every
        ''' write and swallows writer errors, so logging never throws into its caller.
        ''' </summary>
        Public Sub LogException(exp As Exception)
            SyncLock _logSyncLockObj
                If Not IsNothing(Logger) AndAlso Not IsNothing(exp) Then
                    Try
                        Logger.WriteLine(vbCrLf & Utility.CalbeVex.Instance().NowTimeString & exp.ToString())
                        Logger.Flush()
                    Catch ex As Exception
                    End Try
                End If
            End SyncLock
        End Sub

        Public Sub Log(msg As String)
            SyncLock _logSyncLockObj
                If Not IsNothing(Logger) AndAlso Not IsNothing(msg) Then
                    Try
                        Logger.WriteLine(Utility.CalbeVex.Instance().NowTimeString & msg)
                        Logger.Flush()
                    Catch ex As Exception
                    End Try
                End If
            End SyncLock
        End Sub

        Public Sub LnLog(msg As String)
            SyncLock _logSyncLockObj
                If Not IsNothing(Logger) AndAlso Not IsNothing(msg) Then
                    Try
                        Logger.WriteLine(vbCrLf & Utility.CalbeVex.Instance().NowTimeString & msg)
                        Logger.Flush()
                    Catch ex As Exception
                    End Try
                End If
            End SyncLock
        End Sub

        Public Sub LogLn(msg As String)
            SyncLock _logSyncLockObj
                If Not IsNothing(Logger) AndAlso Not IsNothing(msg) Then
                    Try
                        Logger.WriteLine(Utility.CalbeVex.Instance().NowTimeString & msg & vbCrLf)
                        Logger.Flush()
                    Catch ex As Exception
                    End Try
                End If
            End SyncLock
        End Sub

    End Class
End Namespace
