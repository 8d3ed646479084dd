' Watches free space on the drive that holds one tuner's 24/7 captures and frees space when it
' runs low. Start sets up a one-shot System.Threading.Timer. Each tick runs OnHDSpaceTimedEvent,
' which can purge two-week-old recordings, reads free space and deletes the earliest recordings
' while space is at or below the threshold. It also backs up the capture XML every two days,
' writes DiskSpace.xml and raises the shared events. The Finally block of each tick re-arms the
' timer through HDSpaceMonitorTimerInterval, with a delay picked by
' CalculateTimerIntervalForNextHDSpaceTimer. _lockedFilesList is shared by the scans and the
' deletion loop, so recordings that could not be deleted are left out of later candidate lists.
Imports System.IO
Imports System.Threading
Imports System.Runtime.InteropServices
Imports CalbeVex
Namespace OBLETRA
Public Class HardDriveSpaceDetector : Implements IDisposable
    ''' <summary>
    ''' Both events are Shared, so a handler receives them from every detector instance and cannot
    ''' tell which tuner raised them.
    ''' </summary>
    Public Shared Event HardDriveSpaceRetrievalErrorEvent()
    Public Shared Event HasEnoughHDSpace()
    Private disposedValue As Boolean = False        ' To detect redundant calls
    ''' <summary>
    ''' Files whose deletion failed, or that are in use by the current capture. GetListOfRecordings2
    ''' retries deleting these on each scan and leaves the remaining ones out of its results.
    ''' </summary>
    Private _lockedFilesList As New List(Of System.IO.FileInfo)
    Dim _tunerCaptureProcess As TunerCapture
    ''' <summary>
    ''' Consecutive ticks on which free space could not be read or the drive looked unreadable. It
    ''' is reset to 0 on the first good reading; the fourth consecutive failure stops monitoring.
    ''' </summary>
    Dim _failedtoGetHDSpaceCounter As Integer = 0
    Dim _hdSpaceCheckTimerDelegate As System.Threading.TimerCallback
    Dim _hdSpaceCheckTimer As System.Threading.Timer
    ''' <summary>
    ''' Held in seconds; the setter multiplies it by 1000 for the timer.
    ''' </summary>
    Dim _HDSpaceMonitorTimerInterval As Long
    ''' <summary>
    ''' Failed backup attempts since the last reset of the backup clock. Reaching 5 restarts the
    ''' clock so that attempts pause for another two days.
    ''' </summary>
    Dim xmlFileBackupErrorNum As Integer
    ''' <summary>
    ''' Start of the two-day backup window. Start sets it, and a successful backup or the fifth
    ''' failure resets it.
    ''' </summary>
    Dim _xmlBackupLastDateTime As System.DateTime
    ''' <summary>
    ''' Read once in Start. It stays 0 if that read fails, and that 0 is then written to
    ''' DiskSpace.xml on each tick.
    ''' </summary>
    Dim _totalDiskStorage As UInt64
    Dim _totalWorkingTuners As Byte

    ''' <summary>
    ''' Setting this re-arms the one-shot timer rather than only storing a number. It is the only
    ''' place where the next tick is scheduled.
    ''' </summary>
    Public Property HDSpaceMonitorTimerInterval As Long
        Get
            Return _HDSpaceMonitorTimerInterval
        End Get
        Set(ByVal value As Long)
            ' A local copy is used so Dispose cannot set the field to Nothing between the null
            ' check and Change.
            Dim checkTimer As System.Threading.Timer = _hdSpaceCheckTimer
            If Not IsNothing(checkTimer) Then ' added 2015-12-14 to prevent occasional crash once timer has been disposed for some reasons
                _HDSpaceMonitorTimerInterval = value
                Try
                    ' Period 0 makes the timer one-shot. For example, a value of 30 gives a due
                    ' time of 30000 ms and one callback, with nothing more until the setter runs
                    ' again.
                    checkTimer.Change(_HDSpaceMonitorTimerInterval * 1000, 0) ' it will fire once after _HDSpaceMonitorTimerInterval
                Catch ex As ObjectDisposedException
                    ' The timer was disposed after the copy was taken, so nothing is scheduled and
                    ' the new interval is not logged.
                    Return
                End Try
                LnLog("HDSpaceMonitorTimerInterval will be fired in " & _HDSpaceMonitorTimerInterval & " seconds")
            End If
        End Set
    End Property

    ''' <summary>
    ''' Must be called after construction and only once. It counts the working tuners, which the
    ''' search for the earliest file needs when all tuners share a drive, and starts the backup
    ''' clock at now. It arms the first check for 1 second later and queues log-file cleanup on
    ''' another thread.
    ''' </summary>
    Public Sub Start()
        LnLog("HardDriveSpaceDetector : Start...")
        Dim detectedCaptureDevices As IList(Of CaptureAndConvert.CaptureDevice) = CalbeVex.CalbeVex.Instance().FindTVTuners(CaptureAndConvert.ApplicationSource.CaptureEncoder, CalbeVex.CalbeVex.Instance().CVCultureInfo.CountryCode)
        _totalWorkingTuners = detectedCaptureDevices.Count
        Log(String.Format("number of working tuners: {0}", _totalWorkingTuners))
        _xmlBackupLastDateTime = Now
        Try
            ' Failure here is only logged and does not stop Start from arming the timer.
            _totalDiskStorage = CalbeVex.CalbeVex.Instance().GetHardDriveTotalSize(CalbeVex.CalbeVex.Instance().Get247CaptureDriveRootPathBytunerFriendlyID(_tunerCaptureProcess.TunerFriendlyID))
        Catch ex As Exception
            Log("GetHardDriveTotalSize failed." & vbCrLf & ex.ToString)
        End Try

        _hdSpaceCheckTimerDelegate = AddressOf OnHDSpaceTimedEvent
        ' Due time 1000 ms and period 0, so the first check runs about 1 second after Start. Every
        ' later check is chained from the tick's Finally block.
        _hdSpaceCheckTimer = New Timer(_hdSpaceCheckTimerDelegate, Nothing, 1000, 0)
        ' Log cleanup runs on a worker thread so Start returns without waiting for it. It may run
        ' at the same time as the first tick.
        CaptureAndConvert.Utilities.ThreadFactory.QueueUserWorkItem(Sub()
                                                                        DetectAndRemoveLogFiles()
                                                                    End Sub)
        LogLn("HardDriveSpaceDetector : Start done.")
    End Sub

    Private Sub DetectAndRemoveLogFiles()
        CalbeVex.CalbeVex.Instance().DetectAndRemoveLogFiles_247()
    End Sub

    Public Sub New(ByVal tunerCaptureProcess As OBLETRA.TunerCapture)
        _tunerCaptureProcess = tunerCaptureProcess
    End Sub

    ''' <summary>
    ''' Disposes the timer and clears the field. A callback already running can still finish; it
    ''' then finds the field empty or gets ObjectDisposedException in the setter, so it schedules
    ''' nothing. Repeat calls skip the cleanup because disposedValue is already True.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        LnLog("HardDriveSpaceDetector : Disposing...")
        If Not Me.disposedValue Then
            Try
                LnLog("HardDriveSpaceDetector : not disposed yet.")
                If Not IsNothing(_hdSpaceCheckTimer) Then
                    _hdSpaceCheckTimer.Dispose()
                    _hdSpaceCheckTimer = Nothing
                    LnLog("HardDriveSpaceDetector timer is disposed.")
                End If
                LogLn("HardDriveSpaceDetector : dispose done.")
            Catch ex As Exception
                LnLog("Encountered an exception in HardDriveSpaceDetector : Dispose." & vbCrLf & ex.ToString)
            End Try
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' GC.SuppressFinalize is called after cleanup because the class declares no finalizer and
        ' holds nothing that still needs one.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Copies the capture XML to a per-tuner folder on drive C at most about every two days. Early
    ''' returns still pass through Finally. With backupSuccess False and the error count below 5,
    ''' the clock is left alone, so the next tick checks again.
    ''' </summary>
    Private Sub DetectAndBackupCaptureXmlFile()
        LnLog("DetectAndBackupCaptureXmlFile...")
        Dim backupSuccess As Boolean = False
        Try
            ' Ticks of 0 means the clock was never set, which happens if Start was not run, so no
            ' backup is tried.
            If _xmlBackupLastDateTime.Ticks = 0 Then
                Return
            End If
            Dim timeSpan As TimeSpan = New TimeSpan(Now.Ticks - _xmlBackupLastDateTime.Ticks)
            ' Example: if the last reset was 47 hours ago, TotalDays is about 1.96, which is below
            ' 2.0, so the method returns with the clock unchanged.
            If timeSpan.TotalDays < 2.0 Then
                Return
            End If
            Try
                LnLog("Number of days since last xml backup is > 2. _xmlBackupLastDateTime: " & CalbeVex.Instance().ToLongTimeShortDateString(_xmlBackupLastDateTime))
                ' The folder name is the fixed prefix followed by the tuner ID, so each tuner gets
                ' its own backup folder.
                Dim backupDirName As String = "C:\TalmeNexT" & _tunerCaptureProcess.TunerFriendlyID
                If Not Directory.Exists(backupDirName) Then
                    Log("Creating " & backupDirName & " folder")
                    Directory.CreateDirectory(backupDirName)
                End If
                Dim sourceFileInfo As System.IO.FileInfo = _tunerCaptureProcess.CaptureXmlFileInfo
                Log("Copy " & sourceFileInfo.FullName & " to " & backupDirName & "\")
                Dim destFileInfo As System.IO.FileInfo = CalbeVex.Instance().GetFullPathToCaptureXmlFile(backupDirName)
                ' Setting the attributes to Archive alone clears ReadOnly. An overwriting copy
                ' onto a read-only file would otherwise fail.
                If destFileInfo.Exists Then
                    destFileInfo.Attributes = System.IO.FileAttributes.Archive
                End If
                sourceFileInfo.CopyTo(destFileInfo.FullName, True)
                backupSuccess = True
            Catch ex As Exception
                ' Only copy failures count toward the limit of 5. Exceptions caught by the outer
                ' handler are logged but not counted.
                xmlFileBackupErrorNum += 1
                LnLog("Encountered an exception in copying backup xml files." & vbCrLf & ex.ToString)
            End Try
        Catch ex As Exception
            Log("Encountered an exception in BackupCaptureXmlFiles: " & _tunerCaptureProcess.CaptureXmlFileInfo.FullName & " to C dirve." & vbCrLf & ex.ToString)
        Finally
            ' The clock restarts on success or on exactly the fifth failure. Example: four failed
            ' ticks leave the clock unchanged and the fifth resets both the count and the clock,
            ' so the next try comes two days later.
            Dim resetBackupTimer As Boolean = True
            If Not backupSuccess Then
                resetBackupTimer = False
                If xmlFileBackupErrorNum = 5 Then
                    resetBackupTimer = True
                    Log("Number of failure to back up 24_7_capture.xml to C drive is equal to 5, resetting timer...")
                End If
            End If
            If resetBackupTimer Then
                xmlFileBackupErrorNum = 0
                _xmlBackupLastDateTime = Now
                Log("Capture xml file back-up timer is reset.")
            End If
            LogLn("DetectAndBackupCaptureXmlFile done.")
        End Try
    End Sub

    ''' <summary>
    ''' Maps free bytes to the delay in seconds before the next check, so less free space means more
    ''' frequent checks. Example: 3,000,000,000 bytes divided by 1,048,576 gives 2861 MB. That falls
    ''' in the range above 2560 and up to 3072, so the next check is in 600 seconds. Above 9216 MB
    ''' the delay is always 5100 seconds.
    ''' </summary>
    Private Function CalculateTimerIntervalForNextHDSpaceTimer(ByVal hdSpaceInBytes As UInt64) As Integer
        Dim timerInterval As Integer ' in second
        ' UInt64 cannot be negative, so this only matches 0, which gets the same 60 seconds as
        ' the lowest tier.
        If hdSpaceInBytes <= 0 Then ' the harddrive is buggy
            timerInterval = 60
        Else
            Dim hdSpaceInMB As Long
            Dim remain As Long
            ' DivRem keeps only the whole megabytes; the remainder is ignored.
            hdSpaceInMB = Math.DivRem(Convert.ToInt64(hdSpaceInBytes), 1048576L, remain)
            If hdSpaceInMB <= 700 Then
                timerInterval = 60
            Else
                If (700 < hdSpaceInMB) And (hdSpaceInMB <= 800) Then
                    timerInterval = 120
                Else
                    If (800 < hdSpaceInMB) And (hdSpaceInMB <= 900) Then
                        timerInterval = 180
                    Else
                        If (900 < hdSpaceInMB) And (hdSpaceInMB <= 1024) Then
                            timerInterval = 240
                        Else
                            If (1024 < hdSpaceInMB) And (hdSpaceInMB <= 2560) Then
                                timerInterval = 300
                            Else
                                If (2560 < hdSpaceInMB) And (hdSpaceInMB <= 3072) Then
                                    timerInterval = 600
                                Else
                                    If (3072 < hdSpaceInMB) And (hdSpaceInMB <= 4096) Then
                                        timerInterval = 1500
                                    Else
                                        If (4096 < hdSpaceInMB) And (hdSpaceInMB <= 5120) Then
                                            timerInterval = 2100
                                        Else
                                            If (5120 < hdSpaceInMB) And (hdSpaceInMB <= 6144) Then
                                                timerInterval = 2700
                                            Else
                                                If (6144 < hdSpaceInMB) And (hdSpaceInMB <= 7168) Then
                                                    timerInterval = 3300
                                                Else
                                                    If (7168 < hdSpaceInMB) And (hdSpaceInMB <= 8192) Then
                                                        timerInterval = 3900
                                                    Else
                                                        If (8192 < hdSpaceInMB) And (hdSpaceInMB <= 9216) Then
                                                            timerInterval = 4500
                                                        Else
                                                            timerInterval = 5100
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        Return timerInterval
    End Function

    ''' <summary>
    ''' Timer callback for one check, run on a thread-pool thread. The order is: old-recording
    ''' purge, free-space read with failure handling, cleanup of earliest recordings, XML backup,
    ''' DiskSpace.xml, event, then the reschedule in Finally. The new delay is based on free space
    ''' after cleanup, because the cleanup updates hdSpaceInByte by reference.
    ''' </summary>
    Private Sub OnHDSpaceTimedEvent(ByVal obj As Object)
        ' Sets the culture on this pool thread so that formatted values in logs and written XML
        ' follow the configured culture.
        Threading.Thread.CurrentThread.CurrentCulture = CalbeVex.Instance().CVCultureInfo.DotNetCultureInfo
        LnLog("OnHDSpaceTimedEvent...")

        Dim hdSpaceInByte As UInt64 = 0
        Dim retryScheduled As Boolean = False
        Try
            ' The two-week purge runs only when live streaming is enabled in the registry. Without
            ' it, old files are removed only when space is low.
            If CaptureAndConvert.Utilities.RegistryEditor.Instance().IsLiveStreamingEnabled Then
                CheckAndDeleteListOfTwoWeeksOldRecordings(_tunerCaptureProcess.TunerFriendlyID)
            End If

            Dim getHDSpaceFailed As Boolean = False
            Dim hdDriveRootPath As String = String.Empty
            Try
                hdDriveRootPath = CalbeVex.Instance().Get247CaptureDriveRootPathBytunerFriendlyID(_tunerCaptureProcess.TunerFriendlyID)
                Log("HD drive: " & hdDriveRootPath)
                hdSpaceInByte = CalbeVex.Instance().GetHardDriveFreeSpace(hdDriveRootPath)
            Catch ex As Exception
                _failedtoGetHDSpaceCounter += 1
                Log("GetHardDriveSpace failed." & vbCrLf & ex.ToString)
                Log("_failedtoGetHDSpaceCounter: " & _failedtoGetHDSpaceCounter.ToString)
                getHDSpaceFailed = True
            End Try

            If Not getHDSpaceFailed Then
                ' A reading of zero is checked by listing the root folder. If listing works, zero
                ' is taken as a real full drive and the tick goes on to cleanup; if it throws, the
                ' tick counts as a failure.
                If hdSpaceInByte <= 0 Then ' bad hard drive
                    Log("Detected a zero-sized hard drive: " & hdDriveRootPath)
                    Try
                        System.IO.Directory.GetDirectories(hdDriveRootPath)
                    Catch ex As Exception
                        _failedtoGetHDSpaceCounter += 1
                        LnLog("Could not list directories." & vbCrLf & ex.ToString)
                        Log("It seems like a bad Hard Drive: (" & hdSpaceInByte & " bytes)")
                        Log("_failedtoGetHDSpaceCounter: " & _failedtoGetHDSpaceCounter.ToString)
                        getHDSpaceFailed = True
                    End Try
                End If
            End If

            If getHDSpaceFailed Then
                ' Greater than 3 means the fourth consecutive failing tick. Ticks one to three
                ' each retry after 30 seconds.
                If _failedtoGetHDSpaceCounter > 3 Then
                    ' notify device control to stop current recording
                    LnLog("Failed to get hard drive space for more than 3 times. It seems to be a bad hard drive. Notify device control to stop current recording.")
                    RaiseEvent HardDriveSpaceRetrievalErrorEvent()
                    If Not IsNothing(_hdSpaceCheckTimer) Then ' added 2015-12-14 to prevent occasional crash once timer has been disposed for some reasons
                        ' With the field set to Nothing, the setter call in Finally finds no
                        ' timer, so monitoring stops for good until a new detector is started.
                        _hdSpaceCheckTimer.Dispose()
                        _hdSpaceCheckTimer = Nothing
                    End If
                    Return
                Else
                    ' try again after 30 seconds
                    HDSpaceMonitorTimerInterval = 30
                    retryScheduled = True
                    Return
                End If
            Else
                _failedtoGetHDSpaceCounter = 0
            End If

            Log(CalbeVex.Instance().GetFormattedHDSpace(hdSpaceInByte))
            ' hdSpaceInByte is passed ByRef and comes back as the free space measured after
            ' deletions. The XML file, the event check and the next delay all use that updated
            ' value.
            DetectAndRemoveEarliestlyRecordedFiles(hdSpaceInByte) ' this function removes already converted and recorded files to make more disk space
            DetectAndBackupCaptureXmlFile()

            Dim writer As System.Xml.XmlTextWriter = Nothing
            Try
                ' The snapshot is rewritten into the capture directory on every successful tick.
                ' Write failures are only logged, and the tick continues.
                Dim hdSpaceData As New HardDriveSpace(hdDriveRootPath, _totalDiskStorage, hdSpaceInByte)
                CalbeVex.Instance().WriteXmlObject(New System.IO.FileInfo(System.IO.Path.Combine(_tunerCaptureProcess.CaptureDirectoryInfo.FullName, "DiskSpace.xml")), hdSpaceData, GetType(HardDriveSpace))
            Catch ex As Exception
                Log("Encountered an exception in save disk sapce size.")
            Finally
                If Not IsNothing(writer) Then
                    writer.Close()
                    writer = Nothing
                End If
            End Try
            Log("HD space data is saved.")

            If hdSpaceInByte < 0 Then hdSpaceInByte = 1
            ' The threshold is 2,097,152,000 bytes (2000 × 1,048,576), the same limit as in the
            ' deletion loop. The event is raised on every tick that ends above it, not only when
            ' space first recovers.
            If hdSpaceInByte > 2097152000L Then
                Log("Enough HD Space.")
                RaiseEvent HasEnoughHDSpace()
            End If
        Catch ex As Exception
            Log("Encountered an exception in OnHDSpaceTimedEvent." & vbCrLf & ex.ToString)
        Finally
            ' Runs on every path, including the Returns above, and schedules the next tick unless
            ' the 30-second retry already has. That is what keeps the one-shot timer going.
            If Not retryScheduled Then
                HDSpaceMonitorTimerInterval = CalculateTimerIntervalForNextHDSpaceTimer(hdSpaceInByte)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns whichever name is not Nothing. When both are given, it returns the one with the
    ''' older last-write time, and a tie goes to fileName2. It returns Nothing when both are
    ''' Nothing.
    ''' </summary>
    Private Function SelectEarliestRecordedFile(ByVal fileName1 As String, ByVal fileName2 As String) As String
        Dim result As String
        If Not IsNothing(fileName1) AndAlso IsNothing(fileName2) Then
            result = fileName1
        ElseIf IsNothing(fileName1) AndAlso Not IsNothing(fileName2) Then
            result = fileName2
        ElseIf Not IsNothing(fileName1) AndAlso Not IsNothing(fileName2) Then
            Dim timeA As System.DateTime = System.IO.File.GetLastWriteTime(fileName1)
            Dim timeB As System.DateTime = System.IO.File.GetLastWriteTime(fileName2)
            If timeA.Ticks < timeB.Ticks Then
                result = fileName1
            Else
                result = fileName2
            End If
        Else
            result = Nothing
        End If
        Return result
    End Function

    ''' <summary>
    ''' Picks the single deletion candidate. When all tuners record to the same drive, it gathers
    ''' capture folders for tuner IDs 1 to _totalWorkingTuners; otherwise it uses only this tuner's
    ''' folders. It takes the first file from each folder and extension, then sorts those candidates
    ''' with the same comparer and returns the first, or Nothing if there are none.
    ''' </summary>
    Private Function GetEarliestlyCapturedVideoFile(ByVal tunerFriendlyID As Byte) As System.IO.FileInfo
        LnLog("GetEarliestlyCapturedVideoFile...")
        Dim fiList As New List(Of System.IO.FileInfo)

        ' traverse the recording folder for 2 different type recorded video files and find the earliest one
        Dim recordingDirList As New List(Of System.IO.DirectoryInfo)
        If CalbeVex.Instance().AllTunersRecordingToSameDrive(_totalWorkingTuners) Then

            ' With _totalWorkingTuners at 0, the loop body never runs and the candidate list stays
            ' empty.
            For i As Byte = 1 To _totalWorkingTuners
                recordingDirList.AddRange(CalbeVex.Instance().GetCaptureDirectoryList_All(i))
            Next i

        Else
            recordingDirList = CalbeVex.Instance().GetCaptureDirectoryList_All(_tunerCaptureProcess.TunerFriendlyID)
        End If

        For Each dirInfo As System.IO.DirectoryInfo In recordingDirList
            Log(String.Format("recording dir: {0}", dirInfo))
            If Not dirInfo.Exists Then
                Log("Folder does not exist: " & dirInfo.FullName)
                Continue For
            End If
            ' Each supported container extension is searched separately, so one folder can add one
            ' candidate per extension.
            For Each videoFileExt As String In SupportedCaptureFormat.Instance().GetCaptureContainerFileExtensionList()
                Dim fiA As FileInfo = GetEarliestlyCapturedVideoFile(dirInfo, videoFileExt)
                If Not IsNothing(fiA) Then
                    fiList.Add(fiA)
                End If
            Next
        Next

        fiList.Sort(New CV247FileLastTimeComparer)

        If fiList.Count = 0 Then
            Return Nothing
        Else
            Return fiList.Item(0)
        End If
    End Function

    ''' <summary>
    ''' Returns the first file after sorting the folder's files that are not locked and match the
    ''' extension. It returns Nothing when there are none or when any step throws.
    ''' </summary>
    Private Function GetEarliestlyCapturedVideoFile(ByVal recordingFolder As System.IO.DirectoryInfo, ByVal videoFileExt As String) As System.IO.FileInfo
        Try
            LnLog("GetEarliestlyCapturedVideoFile...")
            Dim fiList As List(Of FileInfo) = GetListOfRecordings2(recordingFolder, videoFileExt)
            If IsNothing(fiList) OrElse fiList.Count = 0 Then
                Log("Could not find earliest recording.")
                Return Nothing
            End If

            fiList.Sort(New CV247FileLastTimeComparer)
            Log("The earliest " & videoFileExt & " files is " & fiList(0).FullName)

            Return fiList(0)
        Catch ex As Exception
            Log("Encountered an exception in GetEarliestlyCapturedVideoFile." & vbCrLf & ex.ToString)
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns Nothing, not an empty list, when an argument is Nothing, the folder is missing, no
    ''' files match or listing throws. Callers check for both Nothing and a count of 0.
    ''' </summary>
    Private Function GetListOfRecordings(ByVal recordingDir As System.IO.DirectoryInfo, ByVal videoFileExt As String) As List(Of FileInfo)
        LnLog("GetListOfRecordings...")
        If IsNothing(recordingDir) OrElse IsNothing(videoFileExt) Then
            Return Nothing
        End If

        Try
            If Not recordingDir.Exists Then
                Log("Folder does not exist: " & recordingDir.FullName)
                Return Nothing
            End If

            Log("recordingDir: " & recordingDir.FullName)

            ' fetch all recorded video files
            Dim fiList As List(Of FileInfo) = New List(Of FileInfo)(recordingDir.GetFiles("*" & videoFileExt))
            If IsNothing(fiList) Then
                Log("Detected corrupted directory: " & recordingDir.FullName)
                Return Nothing
            End If

            If fiList.Count = 0 Then
                Log("Folder: " & recordingDir.FullName & " contains no " & videoFileExt & " files.")
                Return Nothing
            End If

            Log("Number of " & videoFileExt & " files in " & recordingDir.FullName & " is " & fiList.Count.ToString)
            Return fiList
        Catch ex As Exception
            Log("Encountered an exception in GetListOfRecordings." & vbCrLf & ex.ToString)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Wraps GetListOfRecordings and applies _lockedFilesList. First it retries deleting every
    ''' locked file, then drops the entries that are gone, then removes the ones still present from
    ''' the result. Paths are matched by FullName through a dictionary.
    ''' </summary>
    Private Function GetListOfRecordings2(ByVal recordingDir As System.IO.DirectoryInfo, ByVal videoFileExt As String) As List(Of FileInfo)
        Try
            Dim fiList As List(Of FileInfo) = GetListOfRecordings(recordingDir, videoFileExt)
            If IsNothing(fiList) OrElse fiList.Count = 0 Then
                Return Nothing
            End If

            Dim fiDict As New Dictionary(Of String, FileInfo)
            For Each fi In fiList
                Log("Recording: " & fi.FullName & ", last modified at: " & fi.LastWriteTime.ToString)
                fiDict.Add(fi.FullName, fi)
            Next

            If Not IsNothing(_lockedFilesList) Then
                If _lockedFilesList.Count > 0 Then

                    ' delete already unlocked file
                    For Each fi In _lockedFilesList
                        ' Refresh updates the cached Exists value so that a file removed since it
                        ' was locked is not deleted again.
                        fi.Refresh()
                        Try
                            If fi.Exists Then
                                fi.Delete()
                            End If
                        Catch ex As Exception
                            Log(ex.ToString)
                        End Try
                    Next
                    ' The list keeps only entries whose delete failed, so they are retried on the
                    ' next scan.
                    _lockedFilesList.RemoveAll(Function(p1 As FileInfo) Not p1.Exists)
                    Log("_lockedFilesList length: " & _lockedFilesList.Count)

                    ' excluded locked recordings from the non-locked list
                    For Each fi In _lockedFilesList
                        ' The match is by full path, because the locked entries and the new
                        ' listing are different FileInfo objects.
                        If fiDict.ContainsKey(fi.FullName) Then
                            Log("Found one locked file: " & fi.FullName)
                            fiList.Remove(fiDict.Item(fi.FullName))
                        End If
                    Next
                Else
                    Log("Locked file list is empty.")
                End If
            End If

            Log("Number of non-locked files: " & fiList.Count.ToString)
            Return fiList
        Catch ex As Exception
            Log(ex.ToString)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs the two-week purge over every capture folder and extension of this tuner. Missing
    ''' folders are skipped with a log entry.
    ''' </summary>
    Private Sub CheckAndDeleteListOfTwoWeeksOldRecordings(ByVal tunerFriendlyID As Byte)
        LnLog("CheckAndDeleteListOfTwoWeeksOldRecordings...")
        Dim dirInfoList As List(Of System.IO.DirectoryInfo) = CalbeVex.Instance().GetCaptureDirectoryList_All(_tunerCaptureProcess.TunerFriendlyID)
        For Each dirInfo As System.IO.DirectoryInfo In dirInfoList
            If Not dirInfo.Exists Then
                Log("Folder does not exist: " & dirInfo.FullName)
                Continue For
            End If
            For Each videoFileExt As String In SupportedCaptureFormat.Instance().GetCaptureContainerFileExtensionList()
                DeleteListOfTwoWeeksOldRecordings(dirInfo, videoFileExt)
            Next
        Next
    End Sub

    Private Sub DeleteListOfTwoWeeksOldRecordings(ByVal recordingDir As System.IO.DirectoryInfo, ByVal videoFileExt As String)
        Try
            LnLog("DeleteListOfTwoWeeksOldRecordings...")
            Dim fiList As List(Of FileInfo) = GetListOfRecordings2(recordingDir, videoFileExt)
            If IsNothing(fiList) OrElse fiList.Count = 0 Then
                Log("Could not find any recording.")
                Return
            End If

            ' The age comes from LastWriteTime. Example: a file last written 15 days ago gives
            ' TotalDays of about 15, which is above 14, so it is deleted; one written exactly 14
            ' days ago is kept.
            fiList = fiList.FindAll(Function(p1 As FileInfo) New TimeSpan(Now.Ticks - p1.LastWriteTime.Ticks).TotalDays > 14)
            Log("Number of old recordings to delete: " & fiList.Count)
            For Each fi As FileInfo In fiList
                Try
                    Log("Old recording to delete: " & fi.FullName & ", last modified at: " & fi.LastWriteTime.ToString)
                    fi.Refresh()
                    fi.Delete()
                    Log("Deleted: " & fi.FullName)
                Catch ex As Exception
                    Log(ex.ToString)
                    ' A failed delete is remembered, so later scans retry it and leave it out of
                    ' candidate lists.
                    _lockedFilesList.Add(fi)
                    Log("Detected a locked file: " & fi.FullName)
                End Try
            Next
            Log("DeleteListOfTwoWeeksOldRecordings done.")
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Deletes the earliest recordings one at a time while free space is at or below 2,097,152,000
    ''' bytes. After each deletion it re-reads free space into the ByRef argument. It stops when
    ''' there is no candidate, when the candidate is the file being captured, or after repeated
    ''' attempts that delete nothing.
    ''' </summary>
    Private Sub DetectAndRemoveEarliestlyRecordedFiles(ByRef hdSpaceInByte As UInt64)
            LnLog("DetectAndRemoveEarliestlyRecordedFiles...")
            Dim failedCounter As Integer = 0
            Dim lastDetectedEarliestVideoFile As IO.FileInfo = Nothing

            ' The loop ends only through Exit While or when a deletion brings free space above the
            ' threshold. Free space is re-read only after a successful delete.
            While hdSpaceInByte <= 2097152000L
                LnLog("Low HD space detected!! Left HD space: " & hdSpaceInByte.ToString & " bytes.")
                failedCounter += 1
                ' failedCounter is reset after each deletion, so this counts iterations in a row
                ' without one. On the fourth such iteration, the last candidate is locked so the
                ' next tick skips it.
                If failedCounter > 3 Then
                    Log("Number of attempt to delete file > 3, exit loop")
                    If IsNothing(lastDetectedEarliestVideoFile) Then
                        Exit While
                    End If
                    _lockedFilesList.Add(lastDetectedEarliestVideoFile)
                    Log("Detected a locked file: " & lastDetectedEarliestVideoFile.FullName)
                    Exit While
                End If
                Try
                    ' here always get the earliest videos accross tuners if all tuners are recording on to the same HD
                    Dim deletingFileInfo As IO.FileInfo = GetEarliestlyCapturedVideoFile(_tunerCaptureProcess.TunerFriendlyID)
                    lastDetectedEarliestVideoFile = deletingFileInfo
                    If deletingFileInfo Is Nothing Then
                        LnLog("Could not find earliest capture files. return.")
                        Exit While
                    End If

                    LnLog("The earliest video: " & deletingFileInfo.FullName)

                    ' Nothing here means no capture file is known, and the in-use check is
                    ' skipped.
                    If Not IsNothing(_tunerCaptureProcess.CaptureFileInfo) Then ' added on 2013-11-12 to remove a bug temporarily
                        _tunerCaptureProcess.CaptureFileInfo.Refresh()
                        LnLog("_tunerCaptureProcess.CaptureFileInfo.FullName: " & _tunerCaptureProcess.CaptureFileInfo.FullName)
                        Log("_tunerCaptureProcess.CaptureFileInfo.Exists: " & _tunerCaptureProcess.CaptureFileInfo.Exists)
                        ' check if this recording file is currently used
                        ' The detected earliest recording is currently recording by WMV encoder
                        If _tunerCaptureProcess.CaptureFileInfo.Exists AndAlso _tunerCaptureProcess.CaptureFileInfo.FullName.Equals(deletingFileInfo.FullName) Then
                            Log("The detected earliest video is currently recording. Ignore it.")
                            If Not _lockedFilesList.Contains(deletingFileInfo) Then
                                _lockedFilesList.Add(deletingFileInfo)
                            End If
                            Exit While
                        End If
                    End If

                    Dim videoFileDeleted As Boolean = False
                    Try
                        If deletingFileInfo.Exists Then
                            ' The attributes are reset so that ReadOnly does not make the delete
                            ' fail.
                            deletingFileInfo.Attributes = IO.FileAttributes.Archive
                            deletingFileInfo.Delete()
                            videoFileDeleted = True
                            Log(deletingFileInfo.FullName & " is deleted." & vbCrLf)
                        End If
                    Catch ex As Exception
                        Log("Encountered an exception in deleting video file." & ex.ToString)
                    End Try

                    ' remove the audited program node from the capture xml file
                    If videoFileDeleted Then
                        Try
                            ' The XML backup is refreshed only when RemoveProgramNode reports that
                            ' it changed the capture XML. The old backup's attributes are cleared
                            ' first so the overwrite can succeed.
                            If _tunerCaptureProcess.RemoveProgramNode(deletingFileInfo.FullName) Then
                                ' backup the modified xml file
                                Dim backupFullFilePath As String = Path.Combine(_tunerCaptureProcess.CaptureDirectoryInfo.FullName, "24_7_Capture_bak.xml")
                                If File.Exists(backupFullFilePath) Then
                                    File.SetAttributes(backupFullFilePath, IO.FileAttributes.Archive)
                                End If
                                _tunerCaptureProcess.CaptureXmlFileInfo.CopyTo(backupFullFilePath, True)
                                Log(_tunerCaptureProcess.CaptureXmlFileInfo.FullName & " is backed up.")
                            End If
                        Catch ex As Exception
                            Log("Encountered an exception in deleting capture xml file." & ex.ToString)
                        End Try

                        ' remove all the non-recording video files with the same file name
                        CalbeVex.Instance().DeleteCapturedFileSet(deletingFileInfo)
                        lastDetectedEarliestVideoFile = Nothing
                        ' Resetting the counter after a deletion lets the loop keep deleting files
                        ' for as long as each attempt frees a file.
                        failedCounter = 0
                        ' This is the re-read that is handed back to OnHDSpaceTimedEvent through
                        ' ByRef, and the loop condition is tested against it.
                        hdSpaceInByte = CalbeVex.Instance().GetHardDriveFreeSpace(CalbeVex.Instance().Get247CaptureDriveRootPathBytunerFriendlyID(_tunerCaptureProcess.TunerFriendlyID))
                        Log(CalbeVex.Instance().GetFormattedHDSpace(hdSpaceInByte))
                    End If

                Catch ex As Exception
                    Log(vbCrLf & CalbeVex.Instance().NowTimeString & "Encountered an exception in low HD space detection thread!" & vbCrLf & ex.ToString)
                End Try
            End While
            LogLn("DetectAndRemoveEarliestlyRecordedFiles done.")
    End Sub


    ''' <summary>
    ''' The argument must be a FileInfo, because DirectCast throws on anything else and that
    ''' exception is caught and logged. It builds a UNC path from this machine's IPv4 address and
    ''' the path without its root, then only logs that path.
    ''' </summary>
    Private Sub SendFileDeletionEvent(ByVal fullPathToDeletedFile As Object)
        Try
            Dim fullUNCPathToCapturedFile As String = Path.Combine("\\" & CalbeVex.Instance().ReadIP4Address, CalbeVex.Instance().StripRootPortionOfPath(New System.IO.DirectoryInfo(DirectCast(fullPathToDeletedFile, System.IO.FileInfo).FullName)))
            Log("fullUNCPathToCapturedFile: " & fullUNCPathToCapturedFile)
        Catch ex As Exception
            Log("Encountered an exception to notify Cloud 24-7 a video deletion event!" & vbCrLf & ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Log, LnLog and LogLn forward to the matching methods of the tuner capture process, so the
    ''' constructor argument must not be Nothing before any method here logs.
    ''' </summary>
    Public Sub Log(ByVal msg As String)
        _tunerCaptureProcess.Log(msg)
    End Sub


    Public Sub LnLog(ByVal msg As String)
        _tunerCaptureProcess.LnLog(msg)
    End Sub

    Public Sub LogLn(ByVal msg As String)
        _tunerCaptureProcess.LogLn(msg)
    End Sub
End Class
End Namespace
