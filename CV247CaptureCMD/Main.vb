' Turns the command-line arguments into a tuner capture process and returns an exit code.
' CreateTunerArgument parses and validates the arguments into a TunerArgument. Main uses it to
' choose a TunerCapture subclass and copy that subclass's settings, then the shared settings. It
' then runs Init, StartAndCreateDShowGraph and BlockAndWait in that order. It returns 0 once
' BlockAndWait returns, and -1 when validation fails or any exception reaches Main.
Imports System.IO
Imports CaptureAndConvert
Imports CalbeVex
Imports ElvaRia.Components.DVRUtility
Imports AppModule.InterProcessComm

Namespace OBLETRA
Module Main
#Region "note"
    ' 0 - tuner friendly id
    ' 1 - tuner name
    ' 2 - tuner source
    ' 3 - action
    ' 4 - action Starttime
    ' 5 - action StopTime
    ' 6 - full path to new capture file name
    ' 7 - server pipe name
    ' 8 - clietn pipe name
    ' 9 - logfile
    ' 10 - for DVBT/DVBS only, frequency
    ' 11 - for DVBT/DVBS only, onid
    ' 12 - for DVBT/DVBS only, tsid ' note for DVBT timeshift can we independent tune subchannel use same frequency, we can skip tsid
    ' 13 - for DVBT/DVBS only, sid
    ' 14 - for DVBT/DVBS only, this is boolean for capture EPG for DVBS/DVBT


    ' note user could excplictly disable tuner EPG scan by register addition
#End Region

    ''' <summary>
    ''' Puts the main thread in a single-threaded COM apartment before the DirectShow graph is built
    ''' on it.
    ''' </summary>
    <STAThread()>
    Function Main(ByVal args As String()) As Integer
        Process.GetCurrentProcess.PriorityClass = ProcessPriorityClass.High
        ' Set before CreateTunerArgument runs, so the CInt and CBool conversions of the argument
        ' strings use this culture.
        System.Threading.Thread.CurrentThread.CurrentCulture = CalbeVex.Instance.CVCultureInfo.DotNetCultureInfo

        Dim tc As TunerCapture = Nothing
        Try
            Dim tunerArg As TunerArgument = CreateTunerArgument(args)
            ' Nothing means the argument count did not match the tuner source, and the process
            ' exits with -1 without creating a tuner.
            If IsNothing(tunerArg) Then
                Return -1
            End If

            ' TunerSupportTimeshifting is true for every action except skipandwait. So every other
            ' action is handled here whatever the source, and the source-based branches below are
            ' reached only for skipandwait.
            If tunerArg.TunerSupportTimeshifting Then
                If tunerArg.IsTunerAction_ScanChannel Then
                    tc = New TunerScanDVBT
                Else
                    tc = New TunerCaptureDVBTTimeShift

                    If Not tunerArg.IsTunerAction_ScanChannel Then
                        Dim dvbttimeshift As TunerCaptureDVBTTimeShift = tc
                        dvbttimeshift.Frequency = tunerArg.Frequency
                        dvbttimeshift.ONID = tunerArg.ONID
                        dvbttimeshift.TSID = tunerArg.TSID
                        dvbttimeshift.SID = tunerArg.SID
                    End If
                End If

            ElseIf tunerArg.TunerSource.IsComposite Then
                tc = New TunerCaptureComposite
            ElseIf tunerArg.TunerSource.IsDVBT Then
                ' The New Zealand variant is chosen only from the country code in the application
                ' culture. It gets the same settings below through the TunerCaptureDVBT variable.
                If CalbeVex.Instance.CVCultureInfo.IsCountryCodeNZL Then
                    tc = New TunerCaptureDVBTNZ()
                Else
                    tc = New TunerCaptureDVBT()
                End If

                Dim dvbt As TunerCaptureDVBT = tc
                dvbt.Frequency = tunerArg.Frequency
                dvbt.ONID = tunerArg.ONID
                dvbt.TSID = tunerArg.TSID
                dvbt.SID = tunerArg.SID
                dvbt.CaptureEPG = tunerArg.CaptureEPG
                dvbt.ShowSharingEnabled = tunerArg.ShowSharingEnabled
                dvbt.IgnoreEPGScanError = tunerArg.IgnoreEPGScanError
                dvbt.NumberOfAttemptedRecordingErrors = tunerArg.NumberOfAttemptedRecordingErrors
            ElseIf tunerArg.TunerSource.IsDABT Then
                tc = New TunerCaptureDABT
                Dim dabt As TunerCaptureDABT = tc
                dabt.Frequency = tunerArg.Frequency
                dabt.DABServiceName = tunerArg.DABServiceName
                dabt.NumberOfAttemptedRecordingErrors = tunerArg.NumberOfAttemptedRecordingErrors

            ElseIf tunerArg.TunerSource.IsDVBS Then
                tc = New TunerCaptureDVBS
                Dim dvbs As TunerCaptureDVBS = tc
                dvbs.Frequency = tunerArg.Frequency
                dvbs.ONID = tunerArg.ONID
                dvbs.TSID = tunerArg.TSID
                dvbs.SID = tunerArg.SID
                dvbs.CaptureEPG = tunerArg.CaptureEPG
                dvbs.ShowSharingEnabled = tunerArg.ShowSharingEnabled
                dvbs.IgnoreEPGScanError = tunerArg.IgnoreEPGScanError
                dvbs.NumberOfAttemptedRecordingErrors = CInt(args(17))
            End If

            ' These shared settings are applied after the source-specific ones, whichever subclass
            ' was created.
            tc.TunerFriendlyID = tunerArg.TunerFriendlyID
            tc.TunerName = tunerArg.TunerName
            tc.TunerCaptureSource = tunerArg.TunerSource
            tc.VideoCMD = tunerArg.TunerAction
            tc.AppSource = tunerArg.GetApplicationSource
            tc.StartTime = tunerArg.ActionStarttime
            tc.StopTime = tunerArg.ActionStoptime
            tc.CaptureFileInfo = New FileInfo(tunerArg.FullPathToNewCaptureFile)
            tc.ServerPipeName = tunerArg.ServerPipeName
            tc.ClientPipeName = tunerArg.ClientPipeName
            tc.LogFileName = tunerArg.LogFile
            ' Init must precede graph creation. BlockAndWait keeps Main here until the capture
            ' ends, so 0 is returned only after that.
            tc.Init()

            tc.StartAndCreateDShowGraph()
            tc.BlockAndWait()

            Return 0
        Catch ex As BadHardDriveException
            Try
                tc.LnLog("Encountered an BadHardDriveException in main." & vbCrLf & ex.ToString)
                If Not TypeOf tc Is TunerCaptureDVBTTimeShift AndAlso Not TypeOf tc Is TunerScanDVBT Then
                    ' timeshift tuner class return don't record
                    tc.SendAsyncMessage(tc.ClientPipeName, "OBLETRA::CaptureGraphStoppedAndDisposed")
                    tc.ExitProcess()
                End If
            Catch ex2 As Exception
            End Try
            Return -1
        Catch ex As Exception

            Try
                If Not IsNothing(tc) Then
                    tc.LnLog("Encountered an exception in main." & vbCrLf & ex.ToString)
                    ' The attempted recording error check runs before the graph is stopped, and
                    ' only when a tuner object was created.
                    tc.CheckNumberOfAttemptedRecordingError()
                    If Not TypeOf tc Is TunerCaptureDVBTTimeShift AndAlso Not TypeOf tc Is TunerScanDVBT Then
                        ' timeshift tuner class return don't record
                        tc.StopAndDisposeDShowGraph()
                        tc.ExitProcess()
                    End If
                End If

                ' Written even when tc is Nothing, so failures during argument parsing also reach
                ' this fixed error file.
                Dim textWriterTraceListener As TextWriterTraceListener = CalbeVex.CreateLogFileAndAddToTraceListener(Path.Combine("C:\TalmeNex\Log\", "QuaveTro_error.txt"))
                textWriterTraceListener.WriteLine(ex.ToString)
                textWriterTraceListener.Flush()
            Catch ex2 As Exception

            End Try

            Return -1
        End Try
    End Function

    Public Function CreateTunerArgument(ByVal args As String()) As TunerArgument
        Dim tunerArg As TunerArgument = New TunerArgument

        ' The first three arguments are read before validation because the required count depends
        ' on the source: 10 for composite, 13 for DAB-T and 18 for DVB-T/DVB-S.
        tunerArg.TunerFriendlyID = CByte(args(0))
        tunerArg.TunerName = args(1).Parse(Of CV_TUNER)()
        tunerArg.TunerSource = args(2).Parse(Of TunerInput)()

        If Not tunerArg.ValidateNumberOfArg(args.Length) Then
            Return Nothing
        End If

        tunerArg.TunerAction = args(3).Parse(Of TunerActions)()
        tunerArg.ActionStarttime = CalbeVex.Instance.ParseDate(args(4), False)
        tunerArg.ActionStoptime = CalbeVex.Instance.ParseDate(args(5), False)
        tunerArg.FullPathToNewCaptureFile = args(6)
        tunerArg.ServerPipeName = args(7)
        tunerArg.ClientPipeName = args(8)
        ' The extension is replaced with .log, for example "rec.txt" becomes "rec.log". A name
        ' without an extension gets ".log" appended.
        tunerArg.LogFile = Path.ChangeExtension(args(9), ".log")

        If tunerArg.TunerSource.IsDVBTOrDVBS Then
            tunerArg.Frequency = CInt(args(10))
            tunerArg.ONID = CInt(args(11))
            tunerArg.TSID = CInt(args(12))
            tunerArg.SID = CInt(args(13))

            ' For timeshifting actions, arguments 14 to 17 must still be present to pass the count
            ' of 18, but they are not read, so those fields keep their defaults.
            If Not tunerArg.TunerSupportTimeshifting Then
                ' EPG capture needs both this argument and the per-tuner scan setting. For
                ' example, "True" with scanning disabled for the tuner gives False.
                tunerArg.CaptureEPG = CBool(args(14)) AndAlso CalbeVex.Instance.IsTunerEPGScanEnabled(tunerArg.TunerFriendlyID)
                tunerArg.ShowSharingEnabled = CBool(args(15))
                tunerArg.IgnoreEPGScanError = CBool(args(16))
                tunerArg.NumberOfAttemptedRecordingErrors = CInt(args(17))
            End If
        ElseIf tunerArg.TunerSource.IsDABT Then
            ' DAB-T reuses index 11 for the service name and index 12 for the error count,
            ' matching its 13-argument total.
            tunerArg.Frequency = CInt(args(10))
            tunerArg.DABServiceName = args(11)
            tunerArg.NumberOfAttemptedRecordingErrors = CInt(args(12))
        End If

        Return tunerArg
    End Function

End Module
End Namespace
