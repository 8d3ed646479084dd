' Collects an electronic programme guide for a New Zealand DVB-T tuner by running the external
' CVMHEG5.exe helper, on top of the DVB-T capture and smooth-streaming behaviour inherited from
' TunerCaptureDVBT. Init refuses to run unless the culture's country code is NZL. CheckAndScanEPG
' calls ScanMHEG5EPG, which builds the helper from the scheduled service's tuning values, starts
' it and polls it until it exits or killEPGScanProcess is set. The shared _epgScanResult flag then
' decides whether capture continues, whether an EITEPGFailed message is sent and whether the base
' EPG update thread starts. The stop paths call KillEPGProcess so the helper cannot outlive the
' capture.
Imports CaptureAndConvert
Imports System.IO
Imports CaptureAndConvert.Commands
Imports CaptureAndConvert.Graphs
Imports AppModule.InterProcessComm
Imports CaptureAndConvert.Utilities
Imports CalbeVex


Namespace OBLETRA
    Public Class TunerCaptureDVBTNZ : Inherits TunerCaptureDVBT
#Region "private variables"
        ''' <summary>
        ''' Holds at most one helper at a time; ScanMHEG5EPG's Finally block closes it and resets it
        ''' to Nothing so the next scan can create a new one.
        ''' </summary>
        Private _mheg5EPGScanProc As Process = Nothing
        Private _mheg5EPGScanProcID As Integer = 0
#End Region

#Region "Constructor"
        Public Sub New()
            MyBase.New()
        End Sub
#End Region

#Region "Private Methods/Functions ..."
        Private Sub CreateMHEG5EPGCollectProcess(pDvbService As Graphs.DvbService)
            LnLog("CreateConvertProcess...")

            Dim epgFile As String = GetFullPathtoEPGXmlFile()
            ' The log name joins the tuner id, the capture file's base name and a timestamp, so
            ' each run writes a separate log under the fixed Log folder.
            Dim _epgLogFile As String = System.IO.Path.Combine("C:\TalmeNex\Log\", _
                                                                 "T" & CStr(TunerFriendlyID) & _
                                                                 "-" & System.IO.Path.GetFileNameWithoutExtension(CaptureFileInfo.FullName) & _
                                                                 "_mheg5_epg_log_" & Now.ToString("yyyy.MM.dd.HH.mm.ss") & ".txt")
            Dim countryCode As String = CalbeVex.Instance().CVCultureInfo.GetCountryAlphaName3

            ' Every switch comes from the scheduled DvbService and its DVBNetwork, plus the
            ' three-letter country code read above.
            Dim mheg5ArgFormat As String = String.Format(" /T:{0} /F:{1} /B:{2} /ONID:{3} /TSID:{4} /SID:{5} /PID:{6} /C:{7}", _
                                                          TunerFriendlyID, _
                                                          pDvbService.DVBNetwork.Frequency, _
                                                          pDvbService.DVBNetwork.Bandwidth, _
                                                          pDvbService.DVBNetwork.OriginalNetworkID, _
                                                          pDvbService.DVBNetwork.TransportStreamID, _
                                                          pDvbService.ServiceID, _
                                                          pDvbService.DVBNetwork.Mheg5Id, _
                                                          countryCode)
            ' The match is exact and case-sensitive, so only this service name adds /RAW.
            If pDvbService.ServiceName.Equals("Maori Television") Then
                mheg5ArgFormat &= " /RAW"
            End If

            ' The EPG output path and log path go last and are quoted so paths with spaces stay
            ' single arguments.
            mheg5ArgFormat &= String.Format(" ""{0}"" ""{1}""", epgFile, _epgLogFile)

            LnLog("MHEG5EPGCollect process arguments: " & mheg5ArgFormat)

            Dim psiMheg5EPGCollect As New ProcessStartInfo()
            psiMheg5EPGCollect.FileName = """CVMHEG5.exe"""
            psiMheg5EPGCollect.WorkingDirectory = "C:\TalmeNex"
            psiMheg5EPGCollect.Arguments = mheg5ArgFormat
            psiMheg5EPGCollect.UseShellExecute = False
            psiMheg5EPGCollect.CreateNoWindow = True

            ' A leftover process reference means an earlier scan was not cleaned up, so this
            ' throws rather than overwrite it.
            If Not IsNothing(_mheg5EPGScanProc) Then
                Throw New Exception("mheg5 EPG Scan Process is not null!")
            Else
                Log("mheg5 EPG Scan Process is null")
            End If

            ' The process is only configured here; ScanMHEG5EPG starts it.
            _mheg5EPGScanProc = New Process()
            _mheg5EPGScanProc.StartInfo = psiMheg5EPGCollect
            _mheg5EPGScanProc.EnableRaisingEvents = False

            LnLog("CreateConvertProcess done.")
        End Sub

        ''' <summary>
        ''' Maps the six Australian_TVCapture ids to device/path pairs, two paths per device:
        ''' Australian_TVCapture4 gives device 2, path 1. Any other id returns without assigning, so
        ''' both ByRef arguments keep the caller's values.
        ''' </summary>
        Private Sub GetTunerDeviceAndPathNumber(ByRef devNumber As Integer, ByRef pathNumber As Integer)
            Select Case TunerFriendlyID
                Case FriendlyId.Australian_TVCapture1
                    devNumber = 1
                    pathNumber = 0
                Case FriendlyId.Australian_TVCapture2
                    devNumber = 1
                    pathNumber = 1
                Case FriendlyId.Australian_TVCapture3
                    devNumber = 2
                    pathNumber = 0
                Case FriendlyId.Australian_TVCapture4
                    devNumber = 2
                    pathNumber = 1
                Case FriendlyId.Australian_TVCapture5
                    devNumber = 3
                    pathNumber = 0
                Case FriendlyId.Australian_TVCapture6
                    devNumber = 3
                    pathNumber = 1
                Case Else
                    Return
            End Select
        End Sub
#End Region

#Region "Override/Overload functions"
        Public Overrides Sub Init()
            ' The base initialisation runs first, so the country check comes after it and throws
            ' instead of returning.
            MyBase.Init()

            ' Check country code by culture info
            If Not CalbeVex.Instance().CVCultureInfo.IsCountryCodeNZL Then
                Throw New Exception("Country code is not set to NZL. Return!!")
            End If
            LogLn("Country code is set to NZL.")
        End Sub

        ''' <summary>
        ''' Blocks until the helper exits or killEPGScanProcess is set, checking the flag every 500
        ''' ms. _epgScanResult is assigned when HasExited is true and cleared when the helper fails;
        ''' otherwise it keeps its earlier value.
        ''' </summary>
        Protected Sub ScanMHEG5EPG()
            Try
                LnLog("ScanMHEG5EPG...")

                CreateMHEG5EPGCollectProcess(TuningSchedule.TuningService)

                _mheg5EPGScanProc.Start()
                LnLog("Started to collect MHEG-5 EPG...")
                _mheg5EPGScanProcID = _mheg5EPGScanProc.Id
                Log("EPG process id: " & _mheg5EPGScanProcID.ToString())

                ' WaitForExit(500) returns early when the helper ends, so the kill flag is checked
                ' at most every half second.
                While Not _mheg5EPGScanProc.HasExited
                    _mheg5EPGScanProc.WaitForExit(500)
                    If killEPGScanProcess _
                        And Not IsNothing(_mheg5EPGScanProc) Then
                        Log("Forced to exit MHEG-5 EPG scan...")
                        _mheg5EPGScanProc.Kill()
                        Threading.Thread.Sleep(500)
                        Exit While
                    End If
                End While

                ' After a forced kill and the 500 ms sleep, HasExited may already be true, and
                ' then the result comes from the killed helper's exit code.
                If _mheg5EPGScanProc.HasExited Then
                    _epgScanResult = (_mheg5EPGScanProc.ExitCode = 0)
                    Log("MHEG-5 EPG collecting is completed.")
                    Log("MHEG-5 EPG collecting result: " & If(_epgScanResult, "Success", "Failure : " & _mheg5EPGScanProc.ExitCode.ToString()))
                Else
                    Log("MHEG-5 EPG collecting process is interruped!!")
                End If
            Catch ex As Threading.ThreadAbortException
                ' we could get a thread abort exception on this thread if another thread
                ' terminates it by calling abort
            Catch ex As Exception
                ' Any failure to create, start or watch the helper counts as a failed scan.
                _epgScanResult = False
                LogException(ex)
            Finally
                ' make sure ET EPG collect is not running
                If Not IsNothing(_mheg5EPGScanProc) Then
                    ' Kill first, then Close to release the process handle, then clear the field
                    ' so CreateMHEG5EPGCollectProcess will accept a new scan.
                    KillEPGProcess()
                    Me._mheg5EPGScanProc.Close()
                    Me._mheg5EPGScanProc = Nothing
                End If
                LogLn("ScanMHEG5EPG done.")
            End Try
        End Sub
#End Region

#Region "Override/Overload methods/functions"
        Public Overrides Sub StopAndDisposeDShowGraph()
            Try
                LnLog("TunerCaptureCMDNZ:StopAndDisposeDShowGraph...")
                ' The flag is set before the helper is killed, so code that checks it already sees
                ' the shutdown in progress.
                _stopAndDisposeGraphStarted = True

                ' Check and kill EPG process
                KillEPGProcess()

                ' Exceptions from the inherited shutdown are logged here and not rethrown.
                MyBase.StopAndDisposeDShowGraph()
            Catch ex As Exception
                LnLog("Encountered an exception in StopAndDisposeDShowGraph." & vbNewLine & ex.ToString())
            End Try
        End Sub

        Protected Overrides Function CheckAndScanEPG(_cd As CaptureDevice) As Boolean
            ' When CaptureEPG is false no scan runs and the result is always True, after the same
            ' 5 second pause.
            If Me.CaptureEPG Then
                ' Scan MHEG EPG
                ScanMHEG5EPG()
                If Not Me._epgScanResult Then
                    Return False
                End If
            End If

            Threading.Thread.Sleep(5000)

            Return True
        End Function

        Protected Overrides Function CheckAndReportEPGError(epgSignalReceived As Boolean) As Boolean
            ' Fails if either the signal or the MHEG-5 scan failed: a received signal with
            ' _epgScanResult False still reports EITEPGFailed and returns False unless
            ' IgnoreEPGScanError is set.
            If Not epgSignalReceived OrElse Not Me._epgScanResult Then
                If Not IgnoreEPGScanError Then
                    ' Send EIT EPG Failed message back to capture manager
                    SendAsyncMessage(ClientPipeName, "OBLETRA::EITEPGFailed")

                    Return False
                Else
                    LnLog("Ignore EPG Scan error, continue to capture...")
                End If
            End If

            Return True
        End Function

        Protected Overrides Sub CheckAndStopEPGScan()
            ' Check and kill EPG process
            KillEPGProcess()
        End Sub

        Protected Overrides Function GetEPGTimeoutValue() As Integer
            ' 8 minutes 
            Return 8 * 60000 ' (8 minutes)
        End Function

        Protected Overrides Sub CheckAndStartEITEPGScan()
            ' Don't do anything because the Overridden base retrieves the physical channels of the tuner, to find out
            ' if we are scanning an uhf/vhf channel. For DVB there are no available physical channels.
        End Sub

#End Region

#Region "Helper Method"
        ''' <summary>
        ''' Does nothing when no helper exists or it has already exited; any error from WaitForExit
        ''' or Kill is logged and swallowed.
        ''' </summary>
        Private Sub KillEPGProcess()
            Try
                If Not IsNothing(_mheg5EPGScanProc) AndAlso Not _mheg5EPGScanProc.HasExited Then
                    ' Gives the helper one last half second to finish on its own before it is
                    ' killed.
                    _mheg5EPGScanProc.WaitForExit(500)
                    Log("MHEG5 EPG Process is running. Forced to exit...")
                    _mheg5EPGScanProc.Kill()

                    Threading.Thread.Sleep(500)
                End If
            Catch ex As Exception
                LogException(ex)
            End Try
        End Sub

        Protected Overrides Sub CheckAndStartEPGUpdateThread()
            ' The inherited EPG update thread only starts when the MHEG-5 scan did not succeed.
            If Not _epgScanResult Then
                MyBase.CheckAndStartEPGUpdateThread()
            End If
        End Sub
#End Region
    End Class
End Namespace
