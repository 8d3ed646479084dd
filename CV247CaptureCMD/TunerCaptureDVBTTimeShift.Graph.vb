Imports CaptureAndConvert
Imports CaptureAndConvert.Graphs
Imports System.Threading

Namespace OBLETRA
    Partial Public Class TunerCaptureDVBTTimeShift

        ''' <summary>
        ''' Builds the tuner's time-shift graph, tunes it to the service and starts it. Recording
        ''' itself starts and stops on the pipe commands (OnStartCapture / OnStopCapture).
        ''' </summary>
        Public Overrides Sub StartAndCreateDShowGraph()
            Try
                LnLog("StartAndCreateDShowGraph...")

                Dim captureDevice As CaptureDevice = GetTunerDevice()
                If IsNothing(captureDevice) Then
                    Throw New Exception("CaptureDevice has a null reference: tuner T" & TunerFriendlyID.ToString() & " (" & TunerName.ToString() & ") was not found.")
                End If

                If Not IsNothing(Me._hdSpaceDetector) Then
                    Me._hdSpaceDetector.Start()
                End If
                ' Waits up to 60 s for the disk space check, as the other tuner captures do.
                Dim isWaitForHDSpaceMRESignalled As Boolean = Me._waitForHDSpaceMRE.WaitOne(60000)
                If Me._stopAndDisposeGraphStarted Then
                    LnLog("_stopAndDisposeGraphStarted is true. Return.")
                    Return
                End If
                If Not isWaitForHDSpaceMRESignalled Then
                    Throw New Exception("_waitForHDSpaceMRE is timed out. IO ERROR/Low HD space!")
                End If

                _captureGraph = GraphCreator.CreateCaptureGraph(AppSource, IntPtr.Zero, captureDevice, TunerCaptureSource)
                ' Logger, service and file name must be set before Build().
                _captureGraph.TunerLog = _logger
                If Not IsNothing(TuningParameter) AndAlso TypeOf _captureGraph Is DVBCaptureGraph Then
                    CType(_captureGraph, DVBCaptureGraph).DVBService = TuningParameter.DVBTunerService()
                End If
                _captureGraph.CaptureFilename = CaptureFileInfo.FullName
                _captureGraph.Build()
                _captureGraph.EventCallback = New OnEvent(AddressOf EventHandler)
                _captureGraph.FailureCallback = New OnFailure(AddressOf FailureHandler)
                Me.SBEProfile = _captureGraph.FullPathToSBEProfileDirectory
                _passedPointGraphIsCreatedAndRunning = True

                _captureGraph.TuneToTunerService()
                _captureGraph.StartTimeShiftGraph()

                If _stopAndDisposeGraphStarted Then
                    LnLog("StartAndCreateDShowGraph : _stopAndDisposeGraphStarted is true. Return.")
                    Return
                End If

                Log("Capture graph state: " & _captureGraph.State.ToString())
                UpdateTunerAction(TunerWorkStates.Running, False)

                If Not IsNothing(Me._hdSpaceDetector) Then
                    Me._hdSpaceDetector.HDSpaceMonitorTimerInterval = HDSpaceDetector.FileSpaceFreeSizeCheckingInterval
                End If

                LogLn("StartAndCreateDShowGraph done.")
            Catch taex As ThreadAbortException
            Catch ex As Exception
                ' Marks the failure so StopAndDisposeDShowGraph skips its wait for the graph.
                _fatalError = True
                LnLog("Encountered an exception in StartAndCreateDShowGraph." & vbCrLf & ex.ToString())
                UpdateTunerAction(TunerWorkStates.Error, True)
                If _stopAndDisposeGraphStarted Then
                    LnLog("StartAndCreateDShowGraph : _stopAndDisposeGraphStarted is true. Return.")
                    Return
                End If
                Throw
            End Try
        End Sub

    End Class
End Namespace
