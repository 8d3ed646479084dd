Imports System.IO
Imports System.Threading

Imports CaptureAndConvert.Utilities

Imports CalbeVex

Namespace OBLETRA
  Partial Public MustInherit Class TunerCapture

    Protected _startRecordingTicks As Long
    Protected _stopRecordingTicks As Long

    Protected _waitForHDSpaceMRE As ManualResetEvent

    ''' <summary>
    ''' Shared across all instances, so only one SendSynchronousMessage send-and-wait runs at a time
    ''' in the process, and other callers queue behind it for up to its full timeout.
    ''' </summary>
    Private Shared _sendSyncMsgSyncObj As New Object()

    Protected Function ToUInt32(ByVal value As UInt16) As UInt32

      Return Convert.ToUInt32(value)

    End Function

    ''' <summary>
    ''' Sends msg without waiting on the pipe, then blocks until mre is set or the timeout passes.
    ''' mre is ByRef, so a field passed here gets the new event, and code that sets that field can
    ''' wake the wait. The field is reset to Nothing on return.
    ''' </summary>
    Protected Sub SendSynchronousMessage(ByVal pipeName As String, _
                                         ByVal msg As String, _
                                         ByRef mre As ManualResetEvent, _
                                         ByVal millisecondsTimeout As Int32
                                        )
      LnLog("SendSynchronousMessage...")

      Log("Time out value: " & millisecondsTimeout & " milliseconds...")

      ' A Nothing message returns before taking the lock, so no event is created or cleared.
      If IsNothing(msg) = True Then
        Exit Sub
      End If
      Log("Message: " & msg)

      SyncLock _sendSyncMsgSyncObj

        LnLog("Entering _sendSyncMsgSyncObj")

        Try
          If IsNothing(mre) = True Then
            mre = New ManualResetEvent(False)
          End If

          ' Exiting here still runs the Finally block, so the event is closed even though no wait
          ' happened.
          If Me.SendAsyncMessage(pipeName, msg) = False Then
            Log("Pipe message is not sent. Return.")
            Exit Sub
          End If

          Log("SendSynchronousMessage:blocked.")

          ' WaitOne returns False on timeout. The result is only logged, so callers cannot tell a
          ' reply from a timeout.
          Dim result As Boolean = mre.WaitOne(millisecondsTimeout, False)

          LnLog("SendSynchronousMessage:unblocked result: " & result.ToString())

        Catch ex As Exception
          LogException(ex)
        Finally
          ' Runs on every path, including exceptions and early exits, so each call leaves mre as
          ' Nothing.
          If IsNothing(mre) = False Then
            mre.Close()
            mre = Nothing
          End If
          LogLn("SendSynchronousMessage done.")
        End Try
      End SyncLock
    End Sub

    ' Pipe message is handled in OnReceivePipeMessage, sub class handles more messages here.
    Protected Overridable Sub OnReceivePipeMessage_Internal(ByVal msg As String)
    End Sub

    ''' <summary>
    ''' Dispatches on message prefixes, and the first matching branch wins. Fields are separated by
    ''' "#". Work is queued through ThreadFactory instead of running on the receiving thread.
    ''' </summary>
    Protected Sub OnReceivePipeMessage(ByVal msg As String)

      Try
        ' Applies the configured culture before any fields are parsed on this thread.
        System.Threading.Thread.CurrentThread.CurrentCulture = CalbeVex.Instance().CVCultureInfo.DotNetCultureInfo

        LnLog("OnReceivePipeMessage: " & msg)

        If IsNothing(msg) = True Then
          Exit Sub

        ElseIf msg.StartsWith("OBLETRA::StopAndDisposeCaptureGraph") Then

          ThreadFactory.QueueUserWorkItem(AddressOf StopAndDisposeDShowGraph)

        ElseIf msg.StartsWith("ALROTIA::StopAndDisposeGraph") Then

          ' A message with no "#" field makes the index throw, and the outer Catch logs it.
          VideoCMD = CV247ExtensionModule.Parse(Of TunerActions)(msg.Split("#".ToCharArray())(1))
          ThreadFactory.QueueUserWorkItem(AddressOf StopAndDisposeDShowGraph)

        ElseIf msg.StartsWith("OBLETRA::GetDTTTvReception") Then

          ThreadFactory.QueueUserWorkItem(AddressOf GetReception)

        ElseIf msg.StartsWith("ALROTIA::StartManualCapture") OrElse msg.StartsWith("ALROTIA::StartScheduleCapture") Then

          ' Expected form is prefix#action#startTicks#stopTicks#path. For example,
          ' "ALROTIA::StartManualCapture#A#100#200#f.ts" yields StartTime and StopTime of 100 and
          ' 200 ticks. These properties are set before OnStartCapture is queued, so the worker
          ' reads them.
          Dim param() As String = msg.Split("#".ToCharArray())

          Me.VideoCMD = CV247ExtensionModule.Parse(Of TunerActions)(param(1))
          Me.StartTime = New DateTime(Convert.ToInt64(param(2)))
          Me.StopTime = New DateTime(Convert.ToInt64(param(3)))
          Me.CaptureFileInfo = New FileInfo(param(4))

          ThreadFactory.QueueUserWorkItem(AddressOf OnStartCapture)

        ElseIf msg.StartsWith("ALROTIA::StopCapture") Then

          Me.VideoCMD = CV247ExtensionModule.Parse(Of TunerActions)(msg.Split("#".ToCharArray())(1))
          ThreadFactory.QueueUserWorkItem(AddressOf OnStopCapture)

        ElseIf msg.Equals("OBLETRA::SmoothStreaming_GraphDisposed") Then

          ' Uses an exact match, unlike the other branches. It releases whoever waits on
          ' _waitForPipeMsgEvent.
          If Not IsNothing(_waitForPipeMsgEvent) Then
            _waitForPipeMsgEvent.Set()
          End If

        Else

          ' Only messages that no branch above matched reach the subclass hook.
          OnReceivePipeMessage_Internal(msg)

        End If

        LogLn("OnReceivePipeMessage done.")

      Catch ex As System.Exception
        LogException(ex)
      End Try

    End Sub

    Private Shared _logSyncLockObj As New Object()

    ''' <summary>
    ''' Registers one log file with both Logger and the CalbeVex instance, so both write to it. It
    ''' must run before the LnLog call below.
    ''' </summary>
    Protected Sub CreateLog()

      _logger = CalbeVex.CreateLogFileAndAddToTraceListener(LogFileName)
      CaptureAndConvert.Utilities.Logger.AddLogFile(_logger)
      CalbeVex.Instance().LogFile = _logger

      LnLog("CreateLog...")
      Log("LogFileName: " & LogFileName)

    End Sub

    Protected Function IsCurrentTimeCloseToScheduledStopTime() As Boolean

      ' Uses the absolute difference, so stop times just past count too. A gap of 9.9 minutes
      ' returns True; 10 minutes exactly returns False.
      Dim tspan As TimeSpan = New TimeSpan(Math.Abs(Now.Ticks - TunerScheduleRecordingStopTime.Ticks))
      If tspan.TotalMinutes < 10 Then
        Log("Time span to scheduled recording stop time is less than 10 minutes.")
        Return True
      End If

      Return False

    End Function

    Protected Overridable Function GetIPCLogDirectory() As DirectoryInfo
      Return New DirectoryInfo("C:\TalmeNex\Log\Pipe\")
    End Function

    ''' <summary>
    ''' Stops and disposes the graph on the calling thread, not through ThreadFactory.
    ''' </summary>
    Protected Overridable Sub OnLowHDSpaceEvent()
      StopAndDisposeDShowGraph()
    End Sub

  End Class
End Namespace
