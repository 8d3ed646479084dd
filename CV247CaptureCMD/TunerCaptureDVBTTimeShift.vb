' Drives one DVB-T time-shift recording on a tuner. InitInternal looks up a tuning schedule for
' the Frequency, ONID, TSID and SID set by the caller. OnStartCapture and OnStopCapture start and
' stop content recording on the inherited capture graph, and StopAndDisposeDShowGraph tears the
' graph down. Status changes from these methods and from the low-disk event go through
' UpdateTunerAction. It sends an IPC message to the client pipe and, when asked or on an exception
' or low-disk status, rewrites this tuner's DVR action queue XML, matching the queue item by the
' four channel ids plus StartTime. SBEProfile and _startRecordingTicks carry state from the
' capture calls into that XML item.
Imports OBLETRA.CaptureAndConvert
Imports OBLETRA.CaptureAndConvert.Graphs
Imports CalbeVex
Imports System.IO
Imports System.Threading
Imports System.Collections.Generic
Imports AppModule.InterProcessComm
Imports AppModule.NamedPipes

Namespace OBLETRA
    Partial Public Class TunerCaptureDVBTTimeShift : Inherits TunerCapture

        ''' <summary>
        ''' Filled by InitInternal only when the source is DVB-T; it stays Nothing otherwise or when
        ''' no schedule matches.
        ''' </summary>
        Protected _tuningParam As TunerSchedule
        Public ReadOnly Property TuningParameter() As TunerSchedule
            Get
                Return Me._tuningParam
            End Get
        End Property

        ''' <summary>
        ''' Together with ONID, TSID and SID this identifies the sub-channel; UpdateTunerAction uses
        ''' all four plus StartTime to find the queue item, so they must be set before InitInternal
        ''' and kept unchanged while recording.
        ''' </summary>
        Public Property Frequency As Integer

        Public Property ONID As Integer

        Public Property TSID() As Integer

        Public Property SID() As Integer

        ''' <summary>
        ''' Number Of Attempted Recording Errors to obtain the same status from tuner
        ''' </summary>
        ''' <remarks></remarks>
        Public Property NumberOfAttemptedRecordingErrors As Integer

        ''' <summary>
        ''' Return the SBE profile name if it is recording a high definition sub-channel
        ''' </summary>
        ''' <remarks></remarks>
        Protected Property SBEProfile As String

        Public Sub New()

            Me.NumberOfAttemptedRecordingErrors = 0


        End Sub

        ''' <summary>
        ''' Passes Now for all three time arguments of the schedule lookup; a missing schedule is
        ''' only logged, not raised, so later code must tolerate TuningParameter being Nothing.
        ''' </summary>
        Protected Overrides Sub InitInternal()

            LogLn("Frequency:" & Frequency.ToString() _
                & vbNewLine & "ONID:" & ONID.ToString() _
                & vbNewLine & "TSID: " & TSID.ToString() _
                & vbNewLine & "SID: " & SID.ToString())

            If CV247ExtensionModule.IsDVBT(TunerCaptureSource) Then
                _tuningParam = CalbeVex.Instance().GetTunerSchedule(AppSource, TunerCaptureSource, TunerFriendlyID, Frequency, ONID, TSID, SID, Nothing, Now, Now, Now)

                If IsNothing(TuningParameter) Then
                    Me.Log("Could not find tuning parameter for the given sub channel, frequency = " + Me.Frequency.ToString())
                End If
            End If
        End Sub

        ''' <summary>
        ''' Shared, so stops of every instance in the process are serialized, not just repeated
        ''' stops of this one.
        ''' </summary>
        Private Shared _stopGraphLockObj As New Object

        ''' <summary>
        ''' Stop and Dispose the recording session.
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Sub StopAndDisposeDShowGraph()

            LnLog("StopAndDisposeDShowGraph...")

            SyncLock _stopGraphLockObj
                Try

                    Me.Log("Entered _stopGraphLockObj block")
                    ' Stays True for the whole teardown and is lowered only in the Finally block,
                    ' after ExitProcess.
                    _stopAndDisposeGraphStarted = True

                    Dim isCapturingStopping = False

                    If Not IsNothing(_captureGraph) Then

                        Me.Log("_captureGraph has a reference.")

                        ' Wait for the graph to load before attempting to stop
                        If Not _fatalError Then
                            ' Polls every 500 ms; the counter passes 6 on the seventh sleep, so
                            ' the wait is bounded at about 3.5 seconds, after which stopping goes
                            ' ahead even if the graph never reported running. After a fatal error
                            ' the wait is skipped entirely.
                            Dim graphLoadingCounter As Integer = 0
                            While Not _passedPointGraphIsCreatedAndRunning
                                Me.LnLog("_passedPointGraphIsCreatedAndRunning is not true.")
                                Thread.Sleep(500)
                                graphLoadingCounter = graphLoadingCounter + 1
                                If graphLoadingCounter > 6 Then
                                    Me.LnLog("Waited for 3 seconds and _passedPointGraphIsCreatedAndRunning is false. Exit loop.")
                                    Exit While
                                End If
                            End While
                        End If

                        Try
                            ' StopContentRecording is called only while capturing; a True result
                            ' marks the file as worth saving, and the 2 second sleep comes before
                            ' disposal. A throw here is logged and disposal still runs.
                            If (_captureGraph.IsCapturing() AndAlso _captureGraph.StopContentRecording()) Then
                                isCapturingStopping = True
                                System.Threading.Thread.Sleep(2000)
                            End If
                        Catch ex As Exception
                            Me.Log(ex.ToString())
                        End Try

                        DisposeDShowGraph()

                        ' Reset SBEProfile
                        If (_isLowHDDetected) Then
                            Me.SBEProfile = String.Empty
                        End If

                    Else
                        Me.Log("_captureGraph has a null reference.")
                    End If

                    ' isCapturingStopping becomes saveOutputCaptureFile, so StopTime and
                    ' OutputFile are written to the queue item only when a running recording was
                    ' stopped here.
                    UpdateTunerAction(TunerWorkStates.IsRecordingStopped, True, isCapturingStopping)

                Catch ex As Exception

                    Me.LnLog("Encountered an exception in StopAndDisposeDShowGraph." & vbNewLine & ex.ToString())
                    UpdateTunerAction(TunerWorkStates.EncounteredException, True)

                Finally

                    ' ExitProcess runs on success and on exception alike; its own failure is
                    ' logged and does not escape the lock.
                    Try

                        Me.ExitProcess()
                        _stopAndDisposeGraphStarted = False
                        Me.LogLn("StopAndDisposeDShowGraph done.")

                    Catch ex As Exception
                        Me.LogException(ex)
                    End Try

                End Try
            End SyncLock

        End Sub

        ''' <summary>
        ''' Extension methods can be added to this inherited class to handle TVTuner specific business logic. E.g. Renaming capture file.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub WriteRecordedFile(ByVal capturedFI As FileInfo, ByVal stopTimeTicks As Long)

        End Sub

        ''' <summary>
        ''' Unboxes the stop time with CLng, so the object must hold a value convertible to Long,
        ''' such as a boxed Long of ticks; the work goes to the WriteRecordedFile override, which is
        ''' empty in this class.
        ''' </summary>
        Protected Sub OnWriteRecordedFile(ByVal stopTimeTickObj As Object, ByVal capturedFI As FileInfo)

            Dim stopTimeTicks As Long = CLng(stopTimeTickObj)
            WriteRecordedFile(capturedFI, stopTimeTicks)

        End Sub

        Protected Overrides Sub GetReception()

        End Sub

        ''' <summary>
        ''' Remove a program node from the drop list
        ''' </summary>
        ''' <remarks></remarks>
        Public Overrides Function RemoveProgramNode(ByVal recordedVideoFileName As String) As Boolean

            ' Returning False reports that no node was removed.
            Return False

        End Function

        Protected Overrides Sub OnStartCapture()

            Try

                Me.LnLog("OnStartCapture...")

                ' The graph's previous file name is kept so that, if StartContentRecording throws,
                ' both CaptureFileInfo and the graph are pointed back to it instead of the new
                ' target.
                Dim org_capturedFileName = _captureGraph.CaptureFilename
                _captureGraph.CaptureFilename = CaptureFileInfo.FullName

                Dim encounteredRecordingError = False
                Try
                    _captureGraph.StartContentRecording()
                    _startRecordingTicks = _captureGraph.StartRecordingTimeTick

                Catch ex As Exception
                    encounteredRecordingError = True
                    CaptureFileInfo = New FileInfo(org_capturedFileName)
                    _captureGraph.CaptureFilename = CaptureFileInfo.FullName
                    Me.Log("Encountered an exception in OnStartCapture!" & vbNewLine & ex.ToString())
                End Try

                ' The status comes from GetTunerStatus with the error flag; the XML queue is
                ' updated only when no low disk condition was detected, though
                ' EncounteredException and LowHDSpace statuses force the update inside
                ' UpdateTunerAction.
                UpdateTunerAction(CalbeVex.Instance().GetTunerStatus(VideoCMD, False, encounteredRecordingError), (Not Me._isLowHDDetected), False)

                Me.LogLn("OnStartCapture done.")

            Catch ex As Exception
                Me.LogException(ex)
                UpdateTunerAction(TunerWorkStates.EncounteredException)
            End Try

        End Sub

        Protected Overrides Sub OnStopCapture()

            Try
                LnLog("OnStopCapture...")

                Dim isCapturingStopping = False
                ' Passing isCapturingStopping as both flags means the queue XML is rewritten and
                ' the output file saved only when a running capture was actually stopped.
                If (_captureGraph.IsCapturing() AndAlso _captureGraph.StopContentRecording()) Then
                    isCapturingStopping = True
                End If
                UpdateTunerAction(CalbeVex.Instance().GetTunerStatus(VideoCMD, False, False), isCapturingStopping, isCapturingStopping)

                LogLn("OnStopCapture done.")

            Catch ex As Exception
                Me.LogException(ex)
                UpdateTunerAction(TunerWorkStates.EncounteredException)
            End Try

        End Sub

        ''' <summary>
        ''' Always sends the status over IPC first; the XML queue is read, edited and written back
        ''' only when updateXmlFile is True or the status is EncounteredException or LowHDSpace.
        ''' Example: UpdateTunerAction(IsCapturing, False) sends the message but leaves the XML file
        ''' untouched.
        ''' </summary>
        Protected Sub UpdateTunerAction(ByVal m_status As TunerWorkStates, Optional ByVal updateXmlFile As Boolean = True, Optional ByVal saveOutputCaptureFile As Boolean = False)

            Me.LnLog("UpdateTunerAction...")
            Me.Log("updateXmlFile: " & updateXmlFile.ToString())
            Me.Log("m_status: " & m_status.ToString())
            Me.Log("saveOutputCaptureFile: " & saveOutputCaptureFile.ToString())
            Me.Log("VideoCMD: " & VideoCMD.ToString())
            Me.Log(CalbeVex.Instance().ToLongTimeShortDateString(StartTime) & ", ticks: " & StartTime.Ticks.ToString())
            Me.Log(CalbeVex.Instance().ToLongTimeShortDateString(StopTime))
            Me.Log(CaptureFileInfo.FullName)
            Me.Log("Frequency: " + Me.Frequency.ToString())
            Me.Log("ONID:" + Me.ONID.ToString())
            Me.Log("TSID:" + Me.TSID.ToString())
            Me.Log("SID:" + Me.SID.ToString())


            SendAsyncMessage(ClientPipeName, CalbeVex.Instance().GetIPCMessage(m_status))

            If (updateXmlFile OrElse m_status = TunerWorkStates.EncounteredException OrElse m_status = TunerWorkStates.LowHDSpace) Then

                Dim watchQueueDVRActionFI As FileInfo = CalbeVex.Instance().GetWatchXMLQueueDVRAction(CalbeVex.Instance().GetALROTIAFileWatchDirectory().FullName, Me.TunerFriendlyID)
                Dim dvrTunerAction As XmlDVRTunerAction = CalbeVex.Instance().ReadXmlDVRTunerAction(watchQueueDVRActionFI)

                ' Pending Start_Capture items are dropped for every command except Start_Capture
                ' and Stop_Preview, so a stop capture or other command also clears queued starts.
                If Not (VideoCMD = TunerActions.Start_Capture OrElse VideoCMD = TunerActions.Stop_Preview) Then
                    dvrTunerAction.ItemQueue.RemoveAll(Function(p1) p1.Action = TunerActions.Start_Capture)
                End If

                ' Only stop items of the same kind as the current command are removed; other
                ' commands leave stop items in place.
                If VideoCMD = TunerActions.Stop_Capture Then
                    dvrTunerAction.ItemQueue.RemoveAll(Function(p1) p1.IsTunerAction_STOP_CAPTURE())
                ElseIf VideoCMD = TunerActions.Stop_Preview Then
                    dvrTunerAction.ItemQueue.RemoveAll(Function(p1) p1.IsTunerAction_STOP_PREVIEW())
                End If

                ' Every item whose capture is done loses its SBEProfile, not only the item this
                ' instance matches below.
                Dim findTVTunerList = dvrTunerAction.ItemQueue.FindAll(Function(p1) p1.IsTunerCapturingDone())
                For Each tvTuner In findTVTunerList
                    tvTuner.SBEProfile = String.Empty
                Next

                ' The match needs exact equality of the four ids and of StartTime; if no item
                ' matches, only the pruning above changes the queue, and the file is still written
                ' back.
                Dim tvTunerQueueItem = dvrTunerAction.ItemQueue.Find(
                    Function(p1) _
                        p1.Frequency = Me.Frequency _
                        AndAlso p1.ONID = Me.ONID _
                        AndAlso p1.TSID = Me.TSID _
                        AndAlso p1.SID = Me.SID _
                        AndAlso DateTime.Compare(p1.StartTimeValue(), StartTime) = 0
                )


                If Not IsNothing(tvTunerQueueItem) Then

                    ' A stop on an item already flagged as deleted is recorded as RecordingDeleted
                    ' instead.
                    If (m_status = TunerWorkStates.IsRecordingStopped AndAlso tvTunerQueueItem.IsTunerRecordingDeleted()) Then
                        m_status = TunerWorkStates.RecordingDeleted
                    End If

                    tvTunerQueueItem.Status = m_status
                    If (m_status = TunerWorkStates.IsCapturing OrElse m_status = TunerWorkStates.IsPreviewing) Then
                        ' Only capturing and previewing statuses stamp StartTimeActual, from the
                        ' ticks stored by OnStartCapture.
                        tvTunerQueueItem.StartTimeActual = CalbeVex.Instance().ToDateTimeString_ISO8601(New DateTime(Me._startRecordingTicks))
                    End If
                    ' Stopped, deleted and low-disk statuses clear the profile; any other status
                    ' stores just the file name part of SBEProfile.
                    tvTunerQueueItem.SBEProfile = If(m_status = TunerWorkStates.IsRecordingStopped OrElse m_status = TunerWorkStates.RecordingDeleted OrElse m_status = TunerWorkStates.LowHDSpace, String.Empty, IO.Path.GetFileName(Me.SBEProfile))

                    If (saveOutputCaptureFile) Then
                        tvTunerQueueItem.StopTime = CalbeVex.Instance().ToDateTimeString_ISO8601(Now)
                        tvTunerQueueItem.OutputFile = CaptureFileInfo.Name
                    End If

                End If

                CalbeVex.Instance().WriteXmlDVRTunerAction(dvrTunerAction, DVR_STAKEHOLDER.ALROTIATunerService, TunerFriendlyID)

            End If

            Me.LogLn("UpdateTunerAction DONE.")

        End Sub

        ''' <summary>
        ''' Uses the default flags, so the XML is updated but no output file is saved.
        ''' </summary>
        Protected Overrides Sub OnLowHDSpaceEvent()
            UpdateTunerAction(TunerWorkStates.LowHDSpace)
        End Sub

        ''' <summary>
        ''' Reads the tuner's queue XML and sets TunerName from its display name as a side effect,
        ''' then looks up the device with that name and the queue's PrecedentDiffTunersNumber.
        ''' </summary>
        Protected Function GetTunerDevice() As CaptureDevice

            Dim watchQueueDVRActionFI As FileInfo = CalbeVex.Instance().GetWatchXMLQueueDVRAction(CalbeVex.Instance().GetALROTIAFileWatchDirectory().FullName, TunerFriendlyID)
            Dim dvrTunerAction As XmlDVRTunerAction = CalbeVex.Instance().ReadXmlDVRTunerAction(watchQueueDVRActionFI)
            TunerName = CV247ExtensionModule.Parse(Of CV_TUNER)(dvrTunerAction.TunerDisplayName)

            Return CalbeVex.Instance().FindTVTuner(AppSource, TunerFriendlyID, dvrTunerAction.PrecedentDiffTunersNumber, TunerName)

        End Function

        ''' <summary>
        ''' Override to return the IPC log directory info.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Protected Overrides Function GetIPCLogDirectory() As DirectoryInfo

            Return CalbeVex.Instance().GetDVRServiceIPCLogDirectoryInfo()

        End Function

    End Class
End Namespace
