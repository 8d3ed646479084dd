Imports CaptureAndConvert
Imports System.Threading
Imports CaptureAndConvert.Utilities
Imports System.IO
Imports CalbeVex

Namespace OBLETRA
    ''' <summary>
    ''' Captures from the composite input and records each capture in the capture xml file.
    ''' </summary>
    Public Class TunerCaptureComposite : Inherits TunerCapture
#Region "private member variables"
        ''' <summary>
        ''' Shared, so a stop in any instance blocks stops in every other instance in this process.
        ''' </summary>
        Private Shared _stopGraphLockObj As New Object()
#End Region

#Region "Constructor"
        Public Sub New()
            MyBase.New()
        End Sub
#End Region

#Region "overwrite methods"
        Protected Overrides Sub InitInternal()
        End Sub

        Public Overrides Sub StartAndCreateDShowGraph()
            Try
                LnLog("StartAndCreateDShowGraph...")

                Dim captureDevice As CaptureDevice = CalbeVex.Instance().FindTVTuner(AppSource, _
                                                                             TunerFriendlyID, _
                                                                             0, _
                                                                             TunerName)

                If IsNothing(captureDevice) Then
                    Log("CaptureDevice has a null reference. return.")
                    Return
                End If

                ' Start HD Space Detector
                If Not IsNothing(_hdSpaceDetector) Then
                    _hdSpaceDetector.Start()
                End If

                ' Waits up to 60 s for the disk space detector to signal. A timeout throws into
                ' the Catch below, which marks a fatal error.
                If _waitForHDSpaceMRE.WaitOne(60000, False) = False Then
                    Throw New Exception("_waitForHDSpaceMRE is timed out. IO ERROR/Low HD space!")
                End If

                ' A stop that began during the wait means no graph is built.
                If (_stopAndDisposeGraphStarted) Then
                    LnLog("_stopAndDisposeGraphStarted is true. Return.")
                    Return
                End If

                _captureGraph = CaptureAndConvert.GraphCreator.CreateCaptureGraph(AppSource, IntPtr.Zero, captureDevice, TunerCaptureSource)
                _captureGraph.TunerLog = _logger
                _captureGraph.Build()

                ' register the callbacks when events and failures happen
                _captureGraph.EventCallback = New CaptureAndConvert.Graphs.OnEvent(AddressOf Me.EventHandler)
                _captureGraph.FailureCallback = New CaptureAndConvert.Graphs.OnFailure(AddressOf Me.FailureHandler)

                ' start capturing video - capture to file & timeshift buffer
                _captureGraph.Start()
                ' StopAndDisposeDShowGraph polls this flag before stopping capture, unless a fatal
                ' error was recorded.
                _passedPointGraphIsCreatedAndRunning = True

                ' The file name is set after Start and before StartCapture.
                _captureGraph.CaptureFilename = CaptureFileInfo.FullName
                _captureGraph.StartCapture()

                ' Copy the start recording time to member class: _startRecordingTicks
                _startRecordingTicks = _captureGraph.StartRecordingTimeTick

                Log("Capture graph state: " & _captureGraph.State.ToString)

                If _captureGraph.IsCapturing Then
                    ' Write completed recording file to xml - needed for 24/7 recording which doesn't use timeshifting
                    If _captureGraph.RecordFormat = DTTRecordFormat.ts Then
                        ' A ts recording is listed at start with stop time 0. The stop path
                        ' rewrites the same entry with the real stop time, relying on Contains and
                        ' IndexOf finding the equal QItem.
                        WriteRecordedFile(CaptureFileInfo, 0)
                    End If

                    SendAsyncMessage(Me.ClientPipeName, "OBLETRA::StartCaptureSucceeded")
                Else
                    ' Delete the empty captured file - for dvb-t & dvb-s, the captured file contains sound only in case, the input video channel 
                    ' does not have signal. We want to keep the sound file.
                    CalbeVex.Instance().DeleteCapturedFileSet(CaptureFileInfo)
                    ' The throw reaches the Catch below, which sets _fatalError so the stop path
                    ' skips its wait.
                    Throw New Exception("Capture graph state is not capturing. Fatal error!")
                End If

                If Not IsNothing(_hdSpaceDetector) Then
                    _hdSpaceDetector.HDSpaceMonitorTimerInterval = HDSpaceDetector.FileSpaceFreeSizeCheckingInterval
                End If

                LogLn("StartAndCreateDShowGraph done.")
            Catch e As ThreadAbortException
                ' this would happen if someone has forced an abort
            Catch ex As Exception
                ' With _fatalError set, StopAndDisposeDShowGraph does not wait for
                ' _passedPointGraphIsCreatedAndRunning.
                _fatalError = True
                LnLog("Encountered an exception in StartAndCreateDShowGraph." & vbNewLine & ex.ToString)

                ' check if we have already stopped the graph (most probably due to) an access 
                ' denied error (caused by incorrect file store permissions
                If _stopAndDisposeGraphStarted Then
                    LnLog("StartAndCreateDShowGraph : _stopAndDisposeGraphStarted is true. Return.")
                    Return
                Else
                    ' A bare Throw keeps the original stack trace.
                    Throw
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Teardown order: set the flag, raise the stop event, wait for the graph, stop capture,
        ''' keep the stop ticks, write the xml entry, dispose. ExitProcess always runs in Finally.
        ''' </summary>
        Public Overrides Sub StopAndDisposeDShowGraph()
            LnLog("StopAndDisposeDShowGraph...")
            SyncLock _stopGraphLockObj
                Try
                    Log("Entered _stopGraphLockObj block")

                    _stopAndDisposeGraphStarted = True

                    ' Notify CI that we are about to stop the graph. So CI will
                    ' clean up current station
                    RaiseStopCapturingEvent()

                    If IsNothing(_captureGraph) Then
                        Log("_captureGraph has a null reference.")
                    Else
                        Log("_captureGraph has a reference.")
                        If _fatalError = False Then
                            Dim waitCount As Integer = 0
                            ' Polls every 500 ms and exits once waitCount exceeds 6, i.e. after 7
                            ' sleeps or about 3.5 s.
                            While (_passedPointGraphIsCreatedAndRunning = False)
                                LnLog("_passedPointGraphIsCreatedAndRunning is not true.")
                                Threading.Thread.Sleep(500)

                                waitCount += 1
                                If waitCount > 6 Then
                                    LnLog("Waited for 3 seconds and _passedPointGraphIsCreatedAndRunning is false. Exit loop.")
                                    Exit While
                                End If
                            End While
                        End If

                        ' Read before StopCapture so an xml entry is written only for a graph that
                        ' was capturing when the stop began.
                        Dim tmpIsCapturing As Boolean = False
                        If _captureGraph.IsCapturing Then
                            tmpIsCapturing = True
                        End If

                        _captureGraph.StopCapture()

                        ' Copy the stop recording time to member class: _stopRecordingTicks
                        _stopRecordingTicks = _captureGraph.StopRecordingTimeTick

                        Thread.Sleep(5000)

                        If tmpIsCapturing Then
                            WriteRecordedFile(CaptureFileInfo, _stopRecordingTicks)
                        End If
                        LnLog("Reception logging should be stopped.")

                        ' release the graph
                        DisposeDShowGraph()
                    End If

                    SendAsyncMessage(ClientPipeName, "OBLETRA::CaptureGraphStoppedAndDisposed")
                Catch ex As Exception
                    LnLog("Encountered an exception in StopAndDisposeDShowGraph." & vbNewLine & ex.ToString())
                Finally
                    Try
                        ExitProcess()
                        ' Reset even when teardown failed, so a later start is not turned away by
                        ' the check in StartAndCreateDShowGraph.
                        _stopAndDisposeGraphStarted = False
                        LogLn("StopAndDisposeDShowGraph done.")
                    Catch ex As Exception
                        LogException(ex)
                    End Try
                End Try
            End SyncLock
        End Sub

        ''' <summary>
        ''' Returns True only when an entry with the same file name was found and the xml rewritten.
        ''' A null name, a missing xml file, or no match returns False.
        ''' </summary>
        Public Overrides Function RemoveProgramNode(recordedVideoFileName As String) As Boolean
            LnLog("RemoveProgramNode...")

            If IsNothing(recordedVideoFileName) Then
                Log("Encountered an error when removing a program node, NULL pointer")
                Return False
            End If

            Log("Video to remove: " & recordedVideoFileName)
            Log("Capture xml file: " & CaptureXmlFileInfo.FullName)

            ' Only the name is compared, case-sensitively, because WriteRecordedFile stores
            ' capturedFI.Name without a directory. The first match is removed.
            Dim targetFileName As String = Path.GetFileName(recordedVideoFileName)

            If Not CaptureXmlFileInfo.Exists Then
                Log("Could not find capture xml file.")

                Return False
            End If
            Dim _xmlCompositeRecording As XmlTunerRecording = CalbeVex.Instance().ReadXmlTunerRecording(CaptureXmlFileInfo)

            Dim _instanceToBeRemoved As XmlTunerRecording.QItem = Nothing

            For Each cItem As XmlTunerRecording.QItem In _xmlCompositeRecording
                LnLog("Next Composite program: " & cItem.FileName)
                If cItem.FileName.Equals(targetFileName) Then
                    _instanceToBeRemoved = cItem
                    Log("Found the node to remove.")
                    Exit For
                End If
            Next

            If Not IsNothing(_instanceToBeRemoved) Then
                _xmlCompositeRecording.Remove(_instanceToBeRemoved)
                CalbeVex.Instance().WriteXmlTunerRecording(CaptureXmlFileInfo, _xmlCompositeRecording)

                Return True
            End If

            LnLog("RemoveProgramNode DONE.")
            Return False
        End Function

        ''' <summary>
        ''' Replaces an equal entry or appends a new one, writes the xml, then refreshes the backup
        ''' copy.
        ''' </summary>
        Protected Overrides Sub WriteRecordedFile(ByVal capturedFI As FileInfo, ByVal stopTimeTicks As Long)
            LnLog("WriteRecordedFile...")
            Log("Captured file name: " & capturedFI.FullName)

            ' serialise xml data
            Dim _oRecording As XmlTunerRecording = Nothing
            Dim _nextItem As XmlTunerRecording.QItem = New XmlTunerRecording.QItem()
            With _nextItem
                ' fileName stored will be the same for both composite and dvb-t/dvb-s as the fileinfo passed in is the same.
                .FileName = capturedFI.Name
                .SubChannel = DirectShowUtils.Instance().GetTunerInputNameComposite()
                .StartTime = _startRecordingTicks
                .StopTime = stopTimeTicks
                .ActualStopTime = GetCapturedFileActualStopTime(stopTimeTicks)
                .ShareShow = "False"
                .ProcessID = Process.GetCurrentProcess.Id
                .CaptureDirectory = CaptureDirectoryInfo.FullName
            End With

            If CaptureXmlFileInfo.Exists Then
                ' Entries for any other input are dropped here, so the written file holds
                ' composite entries only.
                Log(CaptureXmlFileInfo.FullName & " is located.")
                ' deserializing xml data
                _oRecording = CalbeVex.Instance().ReadXmlTunerRecording(CaptureXmlFileInfo)

                ' remove any entries that are not for the composite input
                _oRecording.RemoveAll(Function(p) Not p.SubChannel.Equals(DirectShowUtils.Instance().GetTunerInputNameComposite()))

                ' add or modify entries
                If _oRecording.Contains(_nextItem) Then
                    ' replace existing item
                    _oRecording(_oRecording.IndexOf(_nextItem)) = _nextItem
                Else
                    ' add the next item
                    _oRecording.Add(_nextItem)
                End If
            Else
                Log(CaptureXmlFileInfo.FullName & " doesn't exit, create a new xml file and write recorded video info into it now...")
                _oRecording = New XmlTunerRecording()
                _oRecording.Add(_nextItem)
            End If

            CalbeVex.Instance().WriteXmlTunerRecording(CaptureXmlFileInfo, _oRecording)

            ' Backup xml file, so that a corrupted capture xml file can be investigated using the bak file.
            Dim _xmlFileNameBak As String = Path.Combine(CaptureDirectoryInfo.FullName, "24_7_Capture_bak.xml")
            ' SetAttributes replaces all attributes, which clears read-only or hidden flags that
            ' would make the overwriting CopyTo fail.
            If File.Exists(_xmlFileNameBak) Then
                File.SetAttributes(_xmlFileNameBak, FileAttributes.Archive)
            End If
            ' Overwrite is True, so the backup always mirrors the last write.
            CaptureXmlFileInfo.CopyTo(_xmlFileNameBak, True)
            Log(CaptureXmlFileInfo.FullName & " is backed up.")

            LogLn("WriteRecordedFile DONE.")
        End Sub

        Protected Overrides Sub GetReception()
            'Do Nothing for composite input.
            'Reception check functionality is only availiable for dvb-t and dvb-s as
            'you will always get sound from the tuner even if there is no video
        End Sub

        Protected Overrides Sub OnStartCapture()
            'Do nothing
        End Sub

        Protected Overrides Sub OnStopCapture()
            'Do Nothing
        End Sub
#End Region
    End Class
End Namespace
