Imports System.IO
Imports CaptureAndConvert
Imports CaptureAndConvert.Graphs
Imports System.Threading
Imports CalbeVex

Namespace OBLETRA
''' <summary>
''' This handles collecting information about a single TV/Audio connected to the DVR. One Video and Audio Device.
''' </summary>
''' <remarks></remarks>
Public Class TunerScanDVBT
    Inherits TunerCapture
    Dim _Frequency As Integer
    Dim _ONID As Integer
    Dim _TSID As Integer
    Dim _SID As Integer
    Dim _NumberOfAttemptedRecordingErrors As Integer = 0
    ' Use a shared object for locking _stopGraphLockObj
    Shared ReadOnly _stopGraphLockObj As New Object
    Dim _SBEProfile As String = String.Empty

    Public Property Frequency() As Integer
        Get
            Return _Frequency
        End Get
        Set(ByVal value As Integer)
            _Frequency = value
        End Set
    End Property
    Public Property ONID() As Integer
        Get
            Return _ONID
        End Get
        Set(ByVal value As Integer)
            _ONID = value
        End Set
    End Property
    Public Property TSID() As Integer
        Get
            Return _TSID
        End Get
        Set(ByVal value As Integer)
            _TSID = value
        End Set
    End Property
    Public Property SID() As Integer
        Get
            Return _SID
        End Get
        Set(ByVal value As Integer)
            _SID = value
        End Set
    End Property
    Public Property NumberOfAttemptedRecordingErrors() As Integer
        Get
            Return _NumberOfAttemptedRecordingErrors
        End Get
        Set(ByVal value As Integer)
            _NumberOfAttemptedRecordingErrors = value
        End Set
    End Property
    Protected Property SBEProfile() As String
        Get
            Return _SBEProfile
        End Get
        Set(ByVal value As String)
            _SBEProfile = value
        End Set
    End Property

    Public Sub New()
    End Sub

    Protected Overrides Sub InitInternal()
        LogLn("Frequency:" & Me.Frequency.ToString() &
              vbCrLf & "ONID:" & Me.ONID.ToString() &
              vbCrLf & "TSID: " & Me.TSID.ToString() &
              vbCrLf & "SID: " & Me.SID.ToString())
    End Sub

    ''' <summary>
    ''' This will create the DVB-T Scanning Graph
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub StartAndCreateDShowGraph()
        Try
            LnLog("StartAndCreateDShowGraph...")

            Dim captureDevice As CaptureDevice = GetTunerDevice()
            ' With no device found, the failure is reported (Error) like any other.
            If IsNothing(captureDevice) Then
                Throw New Exception("CaptureDevice has a null reference: tuner T" & TunerFriendlyID.ToString() & " (" & TunerName.ToString() & ") was not found.")
            End If

            ' Either DVB-T or DAB support is enough to scan.
            If captureDevice.SupportDVBT = False AndAlso captureDevice.SupportDABT = False Then
                Throw New Exception("Tuner doesn't support DVB-T / DAB!")
            End If


            _captureGraph = CalbeVex.Instance().CreateTunerScanGraph(AppSource, captureDevice, AddressOf EventHandler, AddressOf FailureHandler, _logger)

            ' start building graph
            _captureGraph.ScanTunerServices(Nothing)

            ' Set before the stop check so that a concurrent StopAndDisposeDShowGraph leaves its
            ' wait loop. If a stop is already underway, Running is not reported, so it cannot
            ' overwrite the Stopped state.
            _passedPointGraphIsCreatedAndRunning = True
            If _stopAndDisposeGraphStarted Then
                LnLog("_stopAndDisposeGraphStarted is true. Return.")
                Return
            End If
            
            Log("Capture graph state: " & _captureGraph.State.ToString())

            UpdateTunerAction(TunerWorkStates.Running)
            LogLn("StartAndCreateDShowGraph done.")
        Catch tae As ThreadAbortException
            '' not an exception
        Catch e As System.Exception
            ' Marks the failure so StopAndDisposeDShowGraph skips its wait for the graph.
            _fatalError = True
            UpdateTunerAction(TunerWorkStates.Error, True)
            LnLog("Encountered an exception in StartAndCreateDShowGraph." & vbCrLf & e.ToString())
            ' When a stop is in progress, the exception is logged but not rethrown.
            If _stopAndDisposeGraphStarted Then
                LnLog("StartAndCreateDShowGraph : _stopAndDisposeGraphStarted is true. Return.")
                Exit Sub
            End If
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' This will closes the DirectShow Conversion Graph and free all of the resources (COM Objects) allocated for this graph.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub StopAndDisposeDShowGraph()
        LnLog("StopAndDisposeDShowGraph...")

        ' The lock object is Shared, so stops are serialized across every instance in the process,
        ' not just this tuner.
        SyncLock _stopGraphLockObj
            Try
                Log("Entered _stopGraphLockObj block")
                ' While this flag is set, StartAndCreateDShowGraph neither reports Running nor
                ' rethrows its exceptions.
                _stopAndDisposeGraphStarted = True

                ' broadcast that we are stopping tuner
                RaiseStopCapturingEvent()

                If IsNothing(_captureGraph) Then
                    Log("_captureGraph has a null reference.")
                Else
                    Log("_captureGraph has a reference.")
                    ' After a fatal error the start path never sets
                    ' _passedPointGraphIsCreatedAndRunning, so waiting would only add delay.
                    If _fatalError = False Then
                        Dim loopCount As Integer = 0
                        ' Waits for StartAndCreateDShowGraph to set
                        ' _passedPointGraphIsCreatedAndRunning, so the graph is not disposed while
                        ' it is still being built. Each pass sleeps 500 ms and the loop exits once
                        ' loopCount reaches 7, so the wait is at most about 3.5 seconds.
                        Do While _passedPointGraphIsCreatedAndRunning = False
                            LnLog("_passedPointGraphIsCreatedAndRunning is not true.")
                            Threading.Thread.Sleep(500)
                            loopCount += 1
                            If loopCount > 6 Then
                                LnLog("Waited for 3 seconds and _passedPointGraphIsCreatedAndRunning is false. Exit loop.")
                                Exit Do
                            End If
                        Loop

                    End If

                    DisposeDShowGraph()

                    If _isLowHDDetected Then
                        ' On low disk space the SBE profile is cleared after disposal.
                        _SBEProfile = String.Empty
                    End If
                End If

                ' The queue file is only rewritten when low disk space was detected. Otherwise
                ' Stopped reaches the client over the pipe only.
                UpdateTunerAction(TunerWorkStates.Stopped, _isLowHDDetected)

            Catch e As Exception
                LnLog("Encountered an exception in StopAndDisposeDShowGraph." & vbCrLf & e.ToString())
                UpdateTunerAction(TunerWorkStates.Error, True)
            Finally
                Try
                    ' Runs in Finally, so the process exits even when disposal or the status
                    ' update throws. The flag below is only cleared if ExitProcess returns.
                    ExitProcess()
                    ' clear flag
                    _stopAndDisposeGraphStarted = False
                    LogLn("StopAndDisposeDShowGraph done.")

                Catch ex2 As Exception
                    LogException(ex2)
                End Try
            End Try
        End SyncLock
    End Sub

    Protected Overrides Sub WriteRecordedFile(ByVal capturedFI As System.IO.FileInfo, ByVal stopTimeTicks As Long)
    End Sub
    
    Protected Sub OnWriteRecordedFile(ByVal stopTimeTickObj As Object, ByVal capturedFI As FileInfo)
        ' stopTimeTickObj must hold a value convertible to Long. Otherwise CLng throws.
        Dim stopTimeTicks As Long = CLng(stopTimeTickObj)
        WriteRecordedFile(capturedFI, stopTimeTicks)
    End Sub

    ''' <summary>
    ''' This will ask for the Program Status for a current channel and if supported title, description and ratings
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub GetReception()
    End Sub

    ''' <summary>
    ''' This will remove the recorded TV Program from the XML Script file
    ''' </summary>
    ''' <param name="recordedVideoFileName">the program name to be removed</param>
    ''' <returns>True if the link was removed or False if the link was not removed</returns>
    ''' <remarks></remarks>
    Public Overrides Function RemoveProgramNode(ByVal recordedVideoFileName As String) As Boolean
        ' A scan records no program, so there is never a node to remove.
        Return False
    End Function

    '---------------------------------------------------------------------------------------
    ' IRobot overrides
    'The scan tuner code makes use of the built in IRobot functionality. It does not need to initialize anything.
    '---------------------------------------------------------------------------------------

    ''' <summary>
    ''' Overide so that out own code does not collide with the existing IRobot code.
    ''' </summary>
    Protected Overrides Sub OnStartCapture()
    End Sub

    ''' <summary>
    ''' Overide so that out own code does not collide with the existing IRobot code.
    ''' </summary>
    Protected Overrides Sub OnStopCapture()
    End Sub

    Protected Sub UpdateTunerAction(ByVal scanStatus As TunerWorkStates, Optional ByVal updateXmlFile As Boolean = False)

        LnLog("UpdateTunerAction...")

        Log("VideoCMD: " & Me.VideoCMD.ToString())
        Log("scanStatus: " & scanStatus.ToString())
        Log(CalbeVex.Instance().ToLongTimeShortDateString(StartTime))
        Log(CalbeVex.Instance().ToLongTimeShortDateString(StopTime))

        SendAsyncMessage(ClientPipeName, CalbeVex.Instance().GetIPCMessage(scanStatus))


#Region "SECTION 2 Update the XML file to show the tuner is in a ready or recording state"

        ' The pipe message is always sent. The queue file is only written for Idle,
        ' LowDiskSpaceEvent, or an explicit request.
        If updateXmlFile OrElse scanStatus = TunerWorkStates.Idle OrElse scanStatus = TunerWorkStates.LowDiskSpaceEvent Then
            Dim watchXMLQueueDVRAction As FileInfo = Utility.CalbeVex.Instance().GetWatchXMLQueueDVRAction(Utility.CalbeVex.Instance().GetALROTIAFileWatchDirectory().FullName, Me.TunerFriendlyID)
            Dim aXmlDVRTunerAction As XmlDVRTunerAction = Utility.CalbeVex.Instance.ReadXmlDVRTunerAction(watchXMLQueueDVRAction)

            ' Only the first queue item flagged as a DVB-T scan is updated. When none is found,
            ' the file is still written back with no status change.
            Dim currDVBTScanTunerList As TunerConfig.Tuner = aXmlDVRTunerAction.ItemQueue.Find(Function(p1) p1.IsScanDVBT)
            ' We expect this tuner list to contain only one tuner.
            If Not IsNothing(currDVBTScanTunerList) Then
                Log("found dvbt scan item!")
                currDVBTScanTunerList.Status = scanStatus  'set the status here. Then call writeXml.
            Else
                Log("Could not find a tuner with valid sbe profiles!")
            End If
            Utility.CalbeVex.Instance().WriteXmlDVRTunerAction(aXmlDVRTunerAction, DVR_STAKEHOLDER.POLLING_ENGINE, Me.TunerFriendlyID)
        End If
#End Region

    End Sub

    Protected Overrides Sub OnLowHDSpaceEvent()
        ' Low disk space is always written to the queue file as well as sent to the client.
        UpdateTunerAction(TunerWorkStates.LowDiskSpaceEvent, True)
    End Sub

    ''' <summary>
    ''' Returns the tuner that we have information on. One tuner per instance of ChannelData.
    ''' </summary>
    ''' <returns>Returns a Cvcapture.CaptureDevice</returns>
    ''' <remarks></remarks>
    Protected Function GetTunerDevice() As CaptureAndConvert.CaptureDevice
        ' The tuner's queue file supplies the display name and precedence number used to find the
        ' device.
        Dim watchXMLQueueDVRAction As FileInfo = Utility.CalbeVex.Instance().GetWatchXMLQueueDVRAction(Utility.CalbeVex.Instance().GetALROTIAFileWatchDirectory().FullName, TunerFriendlyID)
        Dim aXmlDVRTunerAction As XmlDVRTunerAction = Utility.CalbeVex.Instance.ReadXmlDVRTunerAction(watchXMLQueueDVRAction)
        TunerName = aXmlDVRTunerAction.TunerDisplayName.Parse(Of CV_TUNER)()
        'Find the tuner from the above fileinfo above. If there is no associated vidcap, then we are not going to start.
        Return CalbeVex.Instance().FindTVTuner(AppSource, TunerFriendlyID, aXmlDVRTunerAction.PrecedentDiffTunersNumber, TunerName)
    End Function

    Protected Overrides Sub EventHandler(ByVal evCode As Integer, ByVal param1 As Integer, ByVal param2 As Integer)
        Try
            ' For progress events, param1 is percent done and param2 is the number of channels
            ' found so far.
            If evCode = CaptureAndConvert.Graphs.CaptureGraph.DIGITALTV_SCANNING_PROGRESS Then
                LnLog("DVB-T TV channel scan: " & param1 & " % done")
                CalbeVex.CalbeVex.Instance().WriteXmlDVRScanDVBTProgress(Me.TunerFriendlyID, New XmlDVRScanDVBTProgress() With {.ScanProgress = param1, .NumberOfChannelsFound = param2})

            ElseIf evCode = CaptureAndConvert.Graphs.CaptureGraph.END_OF_DIGITALTV_SCANNING Then
                ' tell VB side scan completed, par1 is completion state (1- found channels, 0- channels are not found)
                If param1 = 1 Then
                    ' The final status is written to the queue file before the process exits,
                    ' whether or not channels were found.
                    UpdateTunerAction(TunerWorkStates.Complete, True)
                Else
                    UpdateTunerAction(TunerWorkStates.Error, True)
                End If
                ExitProcess()
            Else
                MyBase.EventHandler(evCode, param1, param2)
            End If
        Catch e As Exception
            ' Exceptions are logged and swallowed so none propagate back into the graph's event
            ' callback.
            Log("Encountered an exception in EventHandler." & vbCrLf & e.ToString())
        End Try
    End Sub
End Class
End Namespace
