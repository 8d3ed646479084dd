' Watches a running capture file on a timer and raises a not-growing alert when its size is
' unchanged between two checks. StartWork arms the timer and hooks StopWork to the shared
' TunerCapture.StopCapturing event; StopWork unhooks itself and disposes the timer. The three
' logging methods share one lock across all instances and write through the optional Logger.
Imports OBLETRA.CaptureAndConvert
Imports OBLETRA.CaptureAndConvert.Graphs
Imports CalbeVex
Imports System.Threading
Imports System.IO
Imports System.Diagnostics

Namespace OBLETRA
    Public Class TunerCaptureFileMonitor

        ''' <summary>
        ''' TunerFriendlyID
        ''' </summary>
        ''' <remarks></remarks>
        Public Property TunerFriendlyID As Byte

        ''' <summary>
        ''' MHz + ONID + TSID + SID
        ''' </summary>
        ''' <remarks></remarks>
        Public Property TunerChannel As String

        ''' <summary>
        ''' CaptureFileInfo
        ''' </summary>
        ''' <remarks></remarks>
        Public Property CaptureFileInfo As FileInfo = Nothing

        ''' <summary>
        ''' Used to log information
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Logger As TextWriterTraceListener

        ''' <summary>
        ''' The channel to be recorded
        ''' </summary>
        ''' <remarks></remarks>
        Public Property Subchannel As ICVTunerInput

        ''' <summary>
        ''' Shared, so log writes from all monitors and timer callbacks are serialized even when
        ''' they use different Logger instances.
        ''' </summary>
        Private Shared _logSyncLockObj As New Object

        ''' <summary>
        ''' Starts at 0, so if the file is still empty at the first check, that check already sees
        ''' no growth and alerts.
        ''' </summary>
        Private Property LastFileSize As Long

        ''' <summary>
        '''  a thread to monitor capture file size within a given time
        ''' </summary>
        ''' <remarks></remarks>
        Protected Property FileSizeCheckTimer As Threading.Timer

        Public Sub New()

            ' StopWork runs when TunerCapture raises StopCapturing, and it disposes the check
            ' timer.
            AddHandler TunerCapture.StopCapturing, AddressOf StopWork

        End Sub

        ''' <summary>
        ''' Runs on a thread-pool thread on each timer tick; Refresh is needed because FileInfo
        ''' caches Length. Example: 100 MB at the last tick and 100 MB now gives a diff of 0 and one
        ''' alert, while 100 MB then 250 MB logs a diff of 150 MB and no alert. Any exception is
        ''' logged and the timer keeps running.
        ''' </summary>
        Private Sub OnCheckCaptureFileSize(ByVal state As Object)

            Try

                LnLog("OnCheckCaptureFileSize...")

                Log("FullPathToCaptureFile: " & _CaptureFileInfo.FullName)

                _CaptureFileInfo.Refresh()
                Dim currentFileSize As Long = _CaptureFileInfo.Length
                Log("Last capture file size: " & CalbeVex.Instance().GetFormattedHDSpace(Convert.ToUInt64(LastFileSize)))
                Log("Current capture file size: " & CalbeVex.Instance().GetFormattedHDSpace(Convert.ToUInt64(currentFileSize)))

                Dim diffFileSize = currentFileSize - LastFileSize
                Log("Diff: " & CalbeVex.Instance().GetFormattedHDSpace(Convert.ToUInt64(diffFileSize)))

                If LastFileSize = currentFileSize Then
                    CalbeVex.Instance().ReportCloudAlertEmailEvent(CV247Events.DVR_CaptureFileNotGrowing, String.Format("T{0}, Channel: {1}", TunerFriendlyID.ToString(), TunerChannel), TunerFriendlyID)
                End If

                LastFileSize = currentFileSize

            Catch ex As Exception
                LnLog("Encountered an exception to check capture file size!" & vbNewLine & ex.ToString())
            End Try


        End Sub

        ''' <summary>
        ''' Start a timer thread to monitor capture file size
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub StartWork()

            ' Timer values are milliseconds: a check every 5 hours, or every 12 hours for
            ' audio-only recordings, with the first check 5 minutes after start.
            Dim period As Integer = 18000000

            If IsDigitalAudioRecording() Then
                period = 43200000
            End If

            ' Removing first keeps the handler from being attached twice, since the constructor
            ' already added it; removing a handler that is not attached does nothing.
            RemoveHandler TunerCapture.StopCapturing, AddressOf StopWork
            AddHandler TunerCapture.StopCapturing, AddressOf StopWork

            FileSizeCheckTimer = New Threading.Timer(AddressOf OnCheckCaptureFileSize, Nothing, 300000, period)
            LnLog("Timed capture file monitoring thread is started.")

        End Sub

        ''' <summary>
        ''' Stop the timer thread 
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub StopWork()

            Try

                ' Sets the culture of whichever thread raised StopCapturing, and it stays set
                ' after this method returns.
                System.Threading.Thread.CurrentThread.CurrentCulture = CalbeVex.Instance().CVCultureInfo.DotNetCultureInfo
                LnLog("StopWork...")

                RemoveHandler TunerCapture.StopCapturing, AddressOf StopWork

                If Not IsNothing(FileSizeCheckTimer) Then
                    ' Dispose does not wait for pending callbacks, so a check already in progress
                    ' may still be running after StopWork returns.
                    FileSizeCheckTimer.Dispose()
                End If

            Catch ex As Exception
                Log("Encountered an exception in StopWork" & vbNewLine & ex.ToString())
            End Try

            LogLn("StopWork done.")

        End Sub

        Private Function IsDigitalAudioRecording() As Boolean

            Dim isAudioOnlyRecording As Boolean

            ' Compares exact runtime types, so a subclass of DABService is not counted here; any
            ' other input is treated as a DvbService and asked whether it is audio only.
            If Subchannel.GetType() = GetType(Graphs.DABService) Then
                isAudioOnlyRecording = True
            Else
                Dim dvbService As Graphs.DvbService = CType(Subchannel, Graphs.DvbService)
                isAudioOnlyRecording = Not IsNothing(dvbService) AndAlso dvbService.IsAudioOnly()
                Log("IsDigitalAudioRecording: " & isAudioOnlyRecording.ToString())
            End If

            Return isAudioOnlyRecording

        End Function

        ''' <summary>
        ''' Does nothing when Logger or msg is Nothing, and swallows write failures so logging
        ''' cannot stop monitoring; each line is prefixed with NowTimeString and flushed at once.
        ''' </summary>
        Public Sub Log(ByVal msg As String)

            SyncLock _logSyncLockObj

                If Not IsNothing(_Logger) AndAlso Not IsNothing(msg) Then
                    Try
                        _Logger.WriteLine(CalbeVex.Instance.NowTimeString & msg)
                        _Logger.Flush()
                    Catch e As Exception
                        ' Ignore Exception...
                    End Try
                End If

            End SyncLock

        End Sub

        ''' <summary>
        ''' Same as Log but puts a blank line before the message.
        ''' </summary>
        Public Sub LnLog(ByVal msg As String)

            SyncLock _logSyncLockObj

                If Not IsNothing(_Logger) AndAlso Not IsNothing(msg) Then
                    Try
                        _Logger.WriteLine(vbNewLine & CalbeVex.Instance.NowTimeString & msg)
                        _Logger.Flush()
                    Catch e As Exception
                        ' Ignore Exception...
                    End Try
                End If

            End SyncLock

        End Sub

        ''' <summary>
        ''' Same as Log but puts a blank line after the message.
        ''' </summary>
        Public Sub LogLn(ByVal msg As String)

            SyncLock _logSyncLockObj

                If Not IsNothing(_Logger) AndAlso Not IsNothing(msg) Then
                    Try
                        _Logger.WriteLine(CalbeVex.Instance.NowTimeString & msg & vbNewLine)
                        _Logger.Flush()
                    Catch e As Exception
                        ' Ignore Exception...
                    End Try
                End If

            End SyncLock

        End Sub

    End Class
End Namespace
