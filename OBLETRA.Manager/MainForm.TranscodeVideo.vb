' Runs one queued show at a time through transcoding, saving and subtitle handling on a worker
' thread. StartANewVideoTranscode takes the head of convertQueueList, locks that show's action
' cell, resets any other item left in the Transcoding status to Queued, and starts TranscodeVideo
' on a new thread. It then waits on convertThreadStartedEvent and
' progressForAShowThreadStartedEvent, each with a timeout. TranscodeVideo either retries the
' import of leftover intermediate files or converts through TranscodeViaConverter. After that it
' saves the outputs to a shared folder or the library, cuts the source .srt into one file per
' chapter, and encodes and saves those chapter subtitles. The methods share the two start events,
' timeSignal, exitProgressForAShowMonitorThread, transcodeForAShowThread, and the tag's
' ImportingVideoFileList, which TranscodeViaConverter rewrites to the names of the files it
' produced.
Imports System.Configuration
Imports XPTable
Imports XPTable.Models
Imports XPTable.Editors
Imports XPTable.Renderers
Imports XPTable.Sorting
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Components.DVRUtility
Imports ElvaRia.Base
Imports ElvaRia.Components.ProfileManager
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Components.FootpedalLibrary
Imports ElvaRia.JpegEncoder
Imports ElvaRia.PlayerComponent
Imports ElvaRia.PlayerComponent.ZalroNex
Imports ElvaRia.VideoStitcher
Imports ElvaRia.Res
Imports CaptureAndConvert
Imports CaptureAndConvert.Configuration
Imports CaptureAndConvert.Utilities
Imports CaptureAndConvert.Utilities.Chinese
Imports System.Threading
Imports System.Data.SqlClient
Imports System.IO
Imports System.ComponentModel
Imports System.ServiceProcess
Imports Microsoft.Win32
Imports ElvaRia.Components.CommonFolder.ElvaRiaUtil
Imports ElvaRia.Upload.Components
Imports ElvaRia.Components.CommonFolder.Chinese
Imports ElvaRia.Components.MediaEditor.VideoConversion
Imports ElvaRia.Components.MediaEditor
Imports System.Threading.Thread
Imports ElvaRia.Components.MediaEditor.Srt
Imports ElvaRia.LiveCaptionSync
Imports ElvaRia.Components.CommonFolder.SMS
Imports System.Net.Mail
Imports System.ComponentModel.Design
Imports System.Multimedia
Imports CaptureAndConvert.ThumbnailImage
Imports IO = System.IO.Path
Imports ElvaRia.Components.CommonFolder.CV247Trace
Imports ElvaRia.Components.CommonFolder.ServiceConfiguration
Imports ElvaRia.VideoStitcher.StitchAndSplit
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements System.IServiceProvider

#Region "Variables - Transcoding Queue for a Show"
#End Region

#Region "Methods - Transcoding Queue for a Show"
    ''' <summary>
    ''' Start a new video transcoding.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StartANewVideoTranscode()
        ' curSelectedRow is declared outside the Try so that the Catch can cancel the show it
        ' belongs to when starting fails.
        Dim curSelectedRow As Row = Nothing
        Try
            'Obtain the first undone table item
            If convertQueueList.Count = 0 Then
                LnLog("StartANewVideoTranscode: detected no queued videos left in convertQueueList, return.")
                Return
            Else
                ' The head of convertQueueList is read here but not removed from the list.
                curSelectedRow = CType(convertQueueList(0), Row)
            End If

            If IsNothing(curSelectedRow) Then
                LnLog("Selected transcoding queue table row has a NULL reference! return.")
                Return
            End If

            ' Cell 5 is disabled on the queue row and, when the shows panel is visible, on the
            ' matching row of the shows table, so the show cannot be acted on again while it
            ' starts.
            If Not IsNothing(curSelectedRow.Cells(5)) Then
                curSelectedRow.Cells(5).Enabled = False
            End If

            Dim curSelectedTag As TCQTag = CType(curSelectedRow.Tag, TCQTag)
            If transcodeQueueForShowsPanel.Visible Then
                Dim rowForShowsTable As Row = GetRowFromTranscodeQueueForShowsTable(curSelectedTag.ID)
                If Not IsNothing(rowForShowsTable) Then
                    rowForShowsTable.Cells(5).Enabled = False
                    transcodeQueueForShowsTable.InvalidateRow(rowForShowsTable)
                End If
            End If

            ' disableActionRowID records which show has its action cell locked; it is assigned
            ' again after a rebuild of the shows table.
            disableActionRowID = curSelectedTag.ID
            Me.Cursor = Cursors.WaitCursor

            LnLog("Checking EditStatus...")
            ' Before a new worker starts, no queued item may keep the Transcoding status. Each one
            ' found, including the head row, is reset to Queued in three places: its table row,
            ' the stored status written by WriteTranscodeStatus, and its tag.
            Dim rowEnumerator As IEnumerator = convertQueueList.GetEnumerator()
            Dim needToReloadShowsTranscodeQ As Boolean = False
            While rowEnumerator.MoveNext()
                Dim queuedRow As Row = CType(rowEnumerator.Current, Row)
                Dim tag As TCQTag = CType(queuedRow.Tag, TCQTag)
                If tag.VideoEditStatus = VideoEditingStatus.Transcoding Then
                    Log("Show: " & tag.ID & " has '" & GetVideoStatusStr(VideoEditingStatus.Transcoding) & "' status!!")
                    UpdateTranscodeRowStatusToQueued(queuedRow)
                    WriteTranscodeStatus(tag, VideoEditingStatus.Queued)
                    tag.VideoEditStatus = VideoEditingStatus.Queued
                    needToReloadShowsTranscodeQ = True
                    Log("Show: " & tag.ID & " changed EditStatus to Queued.")
                End If
            End While

            ' Rebuilding the shows table replaces its rows, so the disabled state of cell 5 for
            ' the current show has to be applied again to the new row.
            If needToReloadShowsTranscodeQ Then
                Log("At least on show status is changed, rebuild TranscodeQueueForShowsTable.")
                RebuildTranscodeQueueForShowsTable()
                Dim r As Row = GetRowFromTranscodeQueueForShowsTable(curSelectedTag.ID)
                If Not IsNothing(r) Then
                    r.Cells(5).Enabled = False
                    transcodeQueueForShowsTable.InvalidateRow(r)
                End If
                disableActionRowID = curSelectedTag.ID
                Me.Cursor = Cursors.WaitCursor
            End If
            LnLog("EditStatus is checked.")

            ' Both events are cleared first so that the WaitOne calls below block until the new
            ' threads signal them; a False result from Reset is only logged.
            Dim retStatus As Boolean = convertThreadStartedEvent.Reset()
            If retStatus Then
                Log("convertThreadStartedEvent is set to nonsignalled")
            Else
                Log("Could not set convertThreadStartedEvent to nonsignalled")
            End If

            retStatus = progressForAShowThreadStartedEvent.Reset()
            If retStatus Then
                Log("progressForAShowThreadStartedEvent is set to nonsignalled")
            Else
                Log("Could not set progressForAShowThreadStartedEvent to nonsignalled")
            End If

            'Abort existing thread.
            If Not IsNothing(transcodeForAShowThread) Then
                ' Any earlier worker is aborted and then joined, so that only one transcoding
                ' thread runs; the aborted thread's Finally block runs before Join returns.
                Try
                    transcodeForAShowThread.Abort()
                    transcodeForAShowThread.Join()
                    transcodeForAShowThread = Nothing
                Catch ex As Exception
                    Log(ex.ToString)
                End Try
            End If

            ' Wait for Transcoding_Progress thread to start
            retStatus = progressForAShowThreadStartedEvent.WaitOne(Constants.WAIT_FOR_THREAD_START_TIME_OUT, False)
            ' WaitOne returns False when WAIT_FOR_THREAD_START_TIME_OUT elapses without a signal;
            ' this is only logged, and the transcode starts anyway.
            Log("progressForAShowThreadStartedEvent received signal: " & retStatus)

            ' Transcode video
            transcodeForAShowThread = TranscodeVideoThread.CreateThread(AddressOf TranscodeVideo, curSelectedRow)
            ' The row is the thread's argument, so TranscodeVideo takes everything it needs from
            ' that row's TCQTag.
            transcodeForAShowThread.Name = "Transcoding thread"

            'Make a note of the current time.
            cnvStartTime = New DateTime(DateTime.Now.Ticks)
            ' cnvStartTime is taken immediately before the thread starts, so it marks the
            ' beginning of this show's work.
            transcodeForAShowThread.Start()

            ' Wait Transcoding thread to start
            retStatus = convertThreadStartedEvent.WaitOne(Constants.WAIT_FOR_THREAD_START_TIME_OUT, False)
            ' TranscodeVideo sets convertThreadStartedEvent in three places: when
            ' TranscodeViaConverter begins, on the re-import path, and in its Finally block. This
            ' wait therefore ends at the first of those, or at the timeout.
            Log("convertThreadStartedEvent received signal: " & retStatus.ToString)

        Catch ex As Exception
            ' A failure while starting cancels the head show with both flags True. The worker's
            ' own Catch calls CancelVideoTranscodingForAShow with True, False instead.
            LnLog("Occurred an exception in StartANewVideoTranscode" & vbNewLine & ex.ToString)
            If Not IsNothing(curSelectedRow) Then
                Dim tag As TCQTag = CType(curSelectedRow.Tag, TCQTag)
                If Not IsNothing(tag) Then
                    CancelVideoTranscodingForAShow(tag, True, True)
                End If
            End If
        Finally
            ' Both events are set on every exit, including the early Returns, so nothing waiting
            ' on them is left blocked.
            convertThreadStartedEvent.Set()
            progressForAShowThreadStartedEvent.Set()
        End Try
    End Sub

    ''' <summary>
    ''' Stops the video conversion.
    ''' </summary>
    ''' <param name="abortTranscodeThread">if set to <c>true</c> then abort the transcoding thread.</param>
    ''' <remarks></remarks>
    Private Sub StopConvertGraphAndAbortTranscodeThread(ByVal abortTranscodeThread As Boolean)
        Try
            ' The thread is only asked to abort here and is not joined; an exception from Abort is
            ' ignored.
            If abortTranscodeThread And Not IsNothing(transcodeForAShowThread) Then
                LnLog("Aborting transcoding thread...")
                Try
                    transcodeForAShowThread.Abort()
                Catch ex As Exception
                End Try
            End If

            Try
                'Delete all intermediate video files in the ServerTranscodeTemp folder.
                If Directory.Exists(sourceVideoFilePath) Then
                    Dim strFile As String() = Directory.GetFiles(sourceVideoFilePath)
                    For Each szFile As String In strFile
                        Dim fi As New FileInfo(szFile)
                        ' Setting the attributes to Archive alone clears ReadOnly, Hidden and
                        ' System, so Delete does not fail on a read-only intermediate file.
                        fi.Attributes = FileAttributes.Archive
                        fi.Delete()
                    Next
                End If
            Catch ex As Exception
                ' An exception stops the loop at the file that failed, so the files after it in
                ' the listing are left in sourceVideoFilePath.
                Log(ex.ToString)
            End Try

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Transcodes the video.
    ''' </summary>
    ''' <param name="tcqSelectedRow"></param>
    ''' <remarks></remarks>
    Private Sub TranscodeVideo(ByVal tcqSelectedRow As Row)
        ' selectedTag and chapterDurations are declared outside the Try so that the Catch, the
        ' Finally and the later subtitle stage can read them.
        Dim selectedTag As TCQTag
        ' chapterDurations stays Nothing unless the mode includes both MPEG4 and SaveFiles and
        ' there is more than one chapter file; the subtitle loop checks for Nothing before using
        ' it.
        Dim chapterDurations As Dictionary(Of String, Integer)
        Try
            LnLog("TranscodeVideo...")
            ' The row's progress starts from 0 for every run, including retried imports.
            UpdateTranscodeProgress(tcqSelectedRow, 0)
            selectedTag = CType(tcqSelectedRow.Tag, TCQTag)
            ' When the last status is Importing or ImportingError, the video was already
            ' transcoded. If any of its intermediate files still exist, only the import is
            ' retried; otherwise the show is transcoded again from the start.
            If selectedTag.LastVideoEditStatus = VideoEditingStatus.ImportingError OrElse selectedTag.LastVideoEditStatus = VideoEditingStatus.Importing Then
                Log("Detected a video [" & selectedTag.EqTag.FileName & "] that was transcoded successfully, but not imported into ElvaRia Server properly.")

                'Go through the importing video file list to detect any intermediate video files associated with this source video file path.
                Log("Checking existence of all intermediate video files for source video[" & selectedTag.EqTag.FileName & "]...")

                Dim foundIntermediateFiles As Boolean = False
                ' A single existing intermediate file is enough to take the import-only path.
                For Each fVideo As String In selectedTag.ImportingVideoFileList
                    If File.Exists(fVideo) Then
                        foundIntermediateFiles = True
                        Log("Found the intermediate video file: [" + fVideo + "]")
                        Exit For
                    End If
                Next

                If foundIntermediateFiles Then

                    'Set the ConvertThreadStarted event to signal state
                    If Not convertThreadStartedEvent.Set() Then
                        Log("transcodeForAShowThread started, but could not set startPreviewEvent to signalled")
                    End If

                    ' No conversion progress is reported on this path, so the progress monitor is
                    ' told to exit through the flag and timeSignal.
                    exitProgressForAShowMonitorThread = True
                    timeSignal.Set()
                    Log("Monitoring thread is aborted.")

                    LnLog("One more intermediate video files are found, start to import video into ElvaRia Library Server now...")
                    UpdateTranscodeRowStatusToVideoImporting(selectedTag)

                    ' ImportVideoIntoLibrary receives the whole recorded list, including any
                    ' entries whose files no longer exist.
                    If ImportVideoIntoLibrary(selectedTag, selectedTag.ImportingVideoFileList) Then
                        UpdateTranscodeProgress(tcqSelectedRow, 100)
                        UpdateTranscodeRowStatusToVideoImportingCompleted(selectedTag, True)
                        curVideoConversionProgress = 0
                        Log("Video is successfully imported into ElvaRia Library Server.")
                    Else
                        UpdateTranscodeRowStatusToVideoImportingError(selectedTag)
                        Log("Video is not imported into ElvaRia Library Server!!!")
                    End If

                    ' Exit Sub still runs the Finally block, which signals the events and calls
                    ' SetReImportStatus.
                    Me.Cursor = Cursors.Default
                    Exit Sub
                Else
                    LnLog("No intermediate video files are found, start transcoding...")
                    ' Cell 6 holds the status icon and tooltip from the earlier failed run; it is
                    ' cleared before the transcode is retried.
                    If Not IsNothing(tcqSelectedRow.Cells(6)) Then
                        tcqSelectedRow.Cells(6).Image = Nothing
                        tcqSelectedRow.Cells(6).ToolTipText = ""
                    End If
                End If

            ElseIf selectedTag.LastVideoEditStatus = VideoEditingStatus.TranscodingError Then
                If Not IsNothing(tcqSelectedRow.Cells(6)) Then
                    tcqSelectedRow.Cells(6).Image = Nothing
                    tcqSelectedRow.Cells(6).ToolTipText = ""
                End If
            End If

            Dim videoItem As EQTag = selectedTag.EqTag
            ' A tag without an EqTag ends the thread without an error status; the Finally block
            ' still runs.
            If IsNothing(videoItem) Then
                Exit Sub
            Else
                'Check existence of Video File Path
                If Not File.Exists(videoItem.FileName) Then
                    ' A missing source recording is thrown as an exception. The outer Catch stores
                    ' the message on the tag, cancels the show and marks it TranscodingError.
                    Dim caughtMsg As String = "ElvaRia 24-7 Manager could not find the selected TV Recording." & vbNewLine + vbNewLine _
                                                    + "Missing video file: [" & videoItem.FileName & "]"
                    Log(caughtMsg)
                    Throw New Exception(caughtMsg)
                End If
            End If

            Log("Transcoding is completed. Abort the monitoring thread before importing video into server...")
            ' The separate progress monitor is stopped before conversion starts.
            ' TranscodeViaConverter passes timeSignal to its XPTableProcessMonitor, which reports
            ' progress for this stage.
            exitProgressForAShowMonitorThread = True
            timeSignal.Set()
            Log("Monitoring thread is aborted.")

            Dim retStatus As Boolean
            ' TranscodeViaConverter rewrites ImportingVideoFileList twice. First it holds the
            ' expected output names with the new extension; on success it holds the converter's
            ' actual output names.
            retStatus = TranscodeViaConverter(tcqSelectedRow)

            ' On failure the list holds the expected output names, and each file is deleted.
            ' Nothing entries are skipped, and delete failures are logged. TranscodeViaConverter
            ' has already set the error status and message.
            If Not retStatus Then
                Log("Encountered an transcoding error.")
                For Each fVideo As String In selectedTag.ImportingVideoFileList
                    If IsNothing(fVideo) Then
                        Continue For
                    Else
                        Try
                            File.Delete(fVideo)
                        Catch ex As Exception
                            LogException(ex)
                            Continue For
                        End Try
                    End If
                Next
                Exit Sub
            End If

            LnLog("Start to import video into ElvaRia Library Server now...")
            UpdateTranscodeRowStatusToVideoImporting(selectedTag)

            ' importedVideoFileList refers to the same list as the tag, and the subtitle stages
            ' derive their .srt names from it.
            Dim importedVideoFileList As List(Of String) = selectedTag.ImportingVideoFileList
            Dim transcodedVideoFilePath As String = Nothing
            Dim returnStatus As Boolean

            ' TransCodeMode is a set of flags. With the SaveFiles bit clear, outputs go to the
            ' shared folder, and transcodedVideoFilePath is later passed to
            ' SaveSubtitlesToSharedFolder. With it set, outputs go through SaveFiles.
            If (selectedTag.TransCodeMode And TCQTransCodeMode.SaveFiles) = 0 Then
                returnStatus = SaveToSharedFolder(selectedTag, transcodedVideoFilePath)
            Else
                ' Durations are measured only for a chaptered MPEG4 output. For example, MPEG4 Or
                ' SaveFiles with three output files is measured; the same mode with one file is
                ' not.
                If (selectedTag.TransCodeMode And TCQTransCodeMode.MPEG4) = TCQTransCodeMode.MPEG4 AndAlso selectedTag.ImportingVideoFileList.Count > 1 Then
                    'Track chapter durations, for adding into MP4 container later on
                    chapterDurations = GetChapterDurations(selectedTag.ImportingVideoFileList)
                End If
                returnStatus = SaveFiles(selectedTag)
            End If

            If returnStatus Then
                Dim isSubtileMissing As Boolean = False
                ' A missing .srt beside the source recording only sets the missing-subtitle flag
                ' passed to the status update; the subtitle stages still run.
                If Not File.Exists(IO.GetDirectoryName(videoItem.FileName) + "\" + IO.GetFileNameWithoutExtension(videoItem.FileName) + ".srt") Then
                    Log("Could not find subtitle file for " + videoItem.FileName)
                    isSubtileMissing = True
                    'Continue to splice video.
                End If

                UpdateTranscodeRowStatusToVideoImportingCompleted(selectedTag, isSubtileMissing)
                curVideoConversionProgress = 0
                Log("Video is successfully imported into ElvaRia Library Server.")

                'With a transcoded video (created if videos are being imported over to the ElvaRia Library Server or to a shared folder), we shall set its progress to
                'be completed i.e. 100% completed if there is no subtitle data to be processed thereafter because subtitle extraction and splicing comes after this code section.
                If selectedTag.EqTag.IsVideoContainsAudioDataOnly Then
                    UpdateTranscodeProgress(tcqSelectedRow, 100)
                End If
            Else
                ' A failed save still falls through to the subtitle stages, unless the device is
                ' DABT.
                UpdateTranscodeRowStatusToVideoImportingError(selectedTag)
                Log("Video is not imported into ElvaRia Library Server!!!")
            End If

            ' Subtitle splicing is skipped for DABT devices
            If selectedTag.EqTag.OBLETRA.IsDABTDevice = True Then
                ' On a DABT device the subtitle stages are skipped; the AudioExported status is
                ' set only when the save succeeded.
                If returnStatus Then UpdateTranscodeRowStatusToAudioExported(selectedTag, True)
                Exit Sub
            End If

            'Start of Subtitle Splicing stage -
            LnLog("********************************************************************************")
            Log("*                                                                              *")
            Log("*                    Subtitle Splicing (" & Now.ToShortDateString & " " & Now.ToShortTimeString & ")                   *")
            Log("*                                                                              *")
            Log("********************************************************************************")

            ' Splice the subtitle file stage
            Dim casArray As Long() = selectedTag.SplicePointList.ToArray
            ' These split points and chapter flags are the same arrays that TranscodeViaConverter
            ' gave the converter as SplitPoints and EnabledSegments, so the subtitle slices line
            ' up with the video chapters.
            Dim trimBooleanArray As Boolean() = selectedTag.DesiredChapters
            Try
                '1. Check existence of subtitle file.
                Dim fHasSubtitle As Boolean = False
                Dim fileSubtitleExported As Boolean = False

                'The user-defined subtitle has higher priority than that of source file.
                'Input file shall be taken one by one, starting from the user-defined subtitle.
                Dim srtFilesForSegments As New List(Of String)
                Dim srtPathToUse As String = Nothing
                ' Possible locations of subtitle files:
                '   1. Along with the source TV Recording (.ts one)
                '   2. Along with each converted file, i.e. .mp4, .mov, .flv..., which is added into the database
                '   3. User-defined subtitle file (.srt), which is loaded next to the source TV Recording.

                'Check the Subtitle file delivered with the source TV Recording.
                Dim sourceSRTFile As String = IO.Combine(videoItem.OBLETRA.GetLocal247CaptureFolder.FullName, _
                                                         String.Format("T{0}\{1}", videoItem.TunerFriendlyID.ToString, IO.ChangeExtension(IO.GetFileName(videoItem.FileName), ".srt")))
                ' The first candidate lies in the local capture folder, under a subfolder named T
                ' plus the tuner's friendly ID. For example, recording show1.ts on tuner 2 gives
                ' <capture folder>\T2\show1.srt.
                fileSubtitleExported = IsValidSRTFile(sourceSRTFile)
                ' IIf returns an Object, so the Boolean is boxed and printed as True or False.
                Log("Found a valid user .srt file of source file: " + IIf(fileSubtitleExported, True, False).ToString)

                If fileSubtitleExported Then
                    srtPathToUse = sourceSRTFile
                End If

                Dim allSrtFilesExist As Boolean = False

                If Not fileSubtitleExported Then
                    ' The fallback candidate is the .srt with the same base name beside the
                    ' recording, checked only when the capture-folder file is not valid.
                    Dim srt As Object = IO.GetDirectoryName(videoItem.FileName) + "\" + IO.GetFileNameWithoutExtension(videoItem.FileName) + ".srt"
                    fHasSubtitle = IsValidSRTFile(srt)
                    Log("Found valid .srt file of source file: " + IIf(fHasSubtitle, True, False).ToString)
                    If fHasSubtitle Then
                        srtPathToUse = srt
                    End If

                    For Each srfFile As String In srtFilesForSegments
                        If Not File.Exists(srfFile) Then
                            allSrtFilesExist = False
                        End If
                    Next
                    Log("Found all .srt files for each video chapter: " + IIf(allSrtFilesExist, True, False).ToString)
                End If

                ' Splicing runs when either candidate passed IsValidSRTFile. srtPathToUse then
                ' holds the capture-folder file if it was valid, and otherwise the file beside the
                ' recording.
                If fileSubtitleExported OrElse (fHasSubtitle AndAlso Not allSrtFilesExist) Then
                    '2. Start to splice the .srt file.
                    Log("Start to splice srt subtitle file...")
                    UpdateTranscodeRowStatusToSubtitleRipping(selectedTag)
                    UpdateSubtitleSpliceProgress(tcqSelectedRow, 0)

                    ' One output .srt is named per imported video file, in the same folder and
                    ' with the same base name; for example, X\ch1.mp4 gives X\ch1.srt.
                    ' SrtSlicer.Run writes to these paths in the list's order.
                    For Each tmpFile As String In importedVideoFileList
                        srtFilesForSegments.Add(IO.Combine(IO.GetDirectoryName(tmpFile.ToString), IO.GetFileNameWithoutExtension(tmpFile.ToString) & ".srt"))
                        Log("output .srt file: " + IO.Combine(IO.GetDirectoryName(tmpFile.ToString), IO.GetFileNameWithoutExtension(tmpFile.ToString) & ".srt"))
                    Next

                    ' The logger is assigned before Run so that the slicer writes to the device's
                    ' log.
                    SrtSlicer.Logger = selectedTag.EqTag.OBLETRA.LogWriter
                    SrtSlicer.Run(srtPathToUse, casArray, trimBooleanArray, srtFilesForSegments.ToArray)
                End If
            Catch ex As Exception
                ' A splicing error ends the thread at this point. The subtitle import is skipped,
                ' but the Finally block still runs.
                selectedTag.ErrorMsg = "ElvaRia 24-7 Manager encountered an error whilst extracting subtitle." & vbNewLine & vbNewLine & ex.Message
                UpdateTranscodeRowStatusToSubtitleRippingError(selectedTag)
                Log("Encountered an exception in splicing subtitle file." + ex.Message)
                Exit Sub
            End Try

            ' Start of importing subtitle file stage
            Try
                LnLog("Start to import subtitle file into ElvaRia Library Server...")
                UpdateTranscodeRowStatusToSubtitleImporting(selectedTag)

                'Every chapter should have a srt file and is copied to ElvaRia Library Server.
                'Since, some chapters may not contain subtitle text, a file with underscore '_' will then be used as a placeholder.
                Dim tmpSRTFileNames As New ArrayList
                Dim srtFileName As String

                'Ordered set of .srt files - each entry maps to a chapter index
                Dim translatableSrts As New Queue(Of ChapterSrtInfo)

                ' Exactly one ChapterSrtInfo is queued per imported file, even when an exception
                ' occurs, so the queue order matches chapter order for SaveSubtitles.
                For Each vFileName As String In importedVideoFileList
                    Dim chapterSRTinfo As New ChapterSrtInfo
                    Try

                        'Set chapter duration (if known)
                        If chapterDurations IsNot Nothing AndAlso chapterDurations.ContainsKey(vFileName) Then
                            chapterSRTinfo.ChapterDuration = chapterDurations(vFileName)
                        End If

                        'locate chapter .srt file
                        srtFileName = IO.Combine(IO.GetDirectoryName(vFileName.ToString), IO.GetFileNameWithoutExtension(vFileName.ToString) & ".srt")
                        ' The encoded file name adds __1 to the chapter name; for example, ch1.srt
                        ' becomes ch1__1.srt in the same folder.
                        Dim encodedSRTFileName = IO.Combine(IO.GetDirectoryName(srtFileName), IO.GetFileNameWithoutExtension(srtFileName) & "__1.srt")

                        If File.Exists(srtFileName) Then
                            Log("Found subtitle file: " + srtFileName)
                            Dim srFileChapter As New StreamReader(srtFileName)
                            Try
                                'Leave placeholder file if no content
                                If srFileChapter.BaseStream.Length > 0 Then
                                    ' Only non-empty chapter files are synced, compressed and
                                    ' added to tmpSRTFileNames, so its count can be lower than the
                                    ' number of chapters.
                                    LiveCaptionService.SyncAndCompress(srtFileName).Write(encodedSRTFileName, True)

                                    tmpSRTFileNames.Add(encodedSRTFileName)
                                End If
                            Finally
                                ' The reader is closed in the Finally block so that the chapter
                                ' .srt can be deleted just after.
                                srFileChapter.Close()
                            End Try

                            'capture chapter subtitle file info
                            chapterSRTinfo.SrtAvailable = True
                            chapterSRTinfo.SrtFilePath = encodedSRTFileName

                            Try
                                'cleanup: delete tmp srt file.
                                File.Delete(srtFileName)
                            Catch ex1 As Exception
                                ' A failed delete of the unencoded chapter file is only logged;
                                ' the chapter still counts as having a subtitle.
                                LogException(ex1)
                            End Try
                        Else
                            ' A chapter without a file is still queued, with SrtAvailable set to
                            ' False, keeping its place in the order.
                            chapterSRTinfo.SrtAvailable = False
                            Log("Could not find subtitle file: " + srtFileName)
                        End If

                        'add chapter .srt file info
                        translatableSrts.Enqueue(chapterSRTinfo)
                    Catch ex As Exception
                        LogException(ex)
                        chapterSRTinfo.SrtAvailable = False
                        translatableSrts.Enqueue(chapterSRTinfo)
                    End Try
                Next

                'translate and save .srt content
                Dim srtFileImported As Boolean = False
                Dim srtFilesImported As Integer = 0

                ' The subtitle destination follows the same SaveFiles bit as the video. The shared
                ' folder gets the list of encoded files, and the library gets the ordered chapter
                ' queue with durations. srtFilesImported is passed in to carry the count of files
                ' saved.
                If (selectedTag.TransCodeMode And TCQTransCodeMode.SaveFiles) = 0 Then
                    srtFileImported = SaveSubtitlesToSharedFolder(transcodedVideoFilePath, tmpSRTFileNames, srtFilesImported)
                Else
                    srtFileImported = SaveSubtitles(selectedTag, translatableSrts, srtFilesImported)
                End If

                If srtFileImported Then
                    UpdateSubtitleSpliceProgress(tcqSelectedRow, 100)
                    UpdateTranscodeRowStatusToSubtitleRippingCompleted(selectedTag)
                    curVideoConversionProgress = 0

                    ' Success with zero files saved counts as completed and only logs that the
                    ' video had no subtitles.
                    If srtFilesImported = 0 Then
                        Log(String.Format("No subtitle found for the video - {0}", selectedTag.VideoTitle))
                    Else
                        LnLog("All srt files are successfully imported into ElvaRia Library Server.")
                    End If
                Else
                    ' The failure message compares saved files with non-empty encoded files; for
                    ' example, 2 saved out of 5 encoded reads "2 out of 5 subtitle files are
                    ' imported."
                    If tmpSRTFileNames.Count = 0 Then
                        selectedTag.ErrorMsg = "Video was transcoded successfully. But no subtitle data was found."
                    ElseIf tmpSRTFileNames.Count > 0 Then
                        selectedTag.ErrorMsg = "ElvaRia 24-7 Manager detected that some chapters do not have subtitle data." & vbNewLine & vbNewLine & _
                                          "Possible reasons includes:" & vbNewLine & vbNewLine & _
                                          " - Chapters may not contain subtitle data (e.g. commercial ads.)" & vbNewLine & _
                                          " - Errors are encountered whilst decoding and extracting subtitle data." & vbNewLine & vbNewLine & _
                                          CStr(srtFilesImported) & " out of " & CStr(tmpSRTFileNames.Count) & " subtitle files are imported."
                    End If
                    UpdateTranscodeRowStatusToSubtitleImportingError(selectedTag)
                    LnLog("Not all srt files are imported into ElvaRia Library Server!!!")
                End If

            Catch ex As Exception
                Log("Encountered an exception in importing subtitle file into the ElvaRia library." & vbNewLine + ex.Message)
                selectedTag.ErrorMsg = "ElvaRia 24-7 Manager encountered an error whilst splicing subtitle." + vbNewLine + vbNewLine + ex.Message
                UpdateTranscodeRowStatusToSubtitleImportingError(selectedTag)
            End Try

        Catch terminated As ThreadAbortException
            ' An abort, whether from StartANewVideoTranscode or
            ' StopConvertGraphAndAbortTranscodeThread, exits quietly. The Finally block still
            ' runs, and the runtime raises the abort again at the end of the Catch.
            Exit Sub
        Catch ex As Exception
            LnLog("*************************************************************************************")
            ' The log records the tag's status at the time of failure, naming the stage in which
            ' the exception occurred.
            Log("Encountered an exception at " + GetVideoStatusStr(selectedTag.VideoEditStatus) + " stage!" & vbNewLine + ex.ToString)
            Log("*************************************************************************************")

            If Not IsNothing(selectedTag) Then
                selectedTag.ErrorMsg = ex.Message
                ' The show is cancelled with True, False, marked TranscodingError, and its row is
                ' redrawn so the new status shows.
                CancelVideoTranscodingForAShow(selectedTag, True, False)
                UpdateTranscodeRowStatusToTranscodingError(selectedTag)
            End If
            transcodeQueueForAShowTable.InvalidateRow(tcqSelectedRow)
        Finally
            'Send signal to the Transcoding_Progress thread to quit when exiting this thread
            exitProgressForAShowMonitorThread = True
            ' This block runs on every exit path. It stops the progress monitor and sets
            ' convertThreadStartedEvent, so a waiting StartANewVideoTranscode does not sit out its
            ' full timeout. SetReImportStatus runs last.
            If timeSignal IsNot Nothing Then
                timeSignal.Set()
            End If
            Dim areOntoTheNextTranscode As Boolean = convertThreadStartedEvent.Set()
            Log("Signalled to unlock conversion thread: " + areOntoTheNextTranscode.ToString())

            Log("Transcode thread completed its job and ready to exit." & vbNewLine)

            SetReImportStatus(selectedTag, tcqSelectedRow)
        End Try
    End Sub

    ''' <summary>
    '''   Determines the chapter durations and file paths from the .mp4 chapters.
    ''' </summary>
    Private Function GetChapterDurations(ByVal chapterFiles As List(Of String)) As Dictionary(Of String, Integer)
        ' Keys are the paths exactly as listed. A blank or missing path is skipped and logged. An
        ' exception on one file, including Add on a duplicate path, is logged, and the loop goes
        ' on with the next file, keeping the first entry for that path.
        Dim chapterDurations As New Dictionary(Of String, Integer)
        For Each curVideoFilePath As String In chapterFiles
            Try
                ' And evaluates both sides, but File.Exists returns False for an empty or null
                ' path, so blank entries still fail the test.
                If Not String.IsNullOrWhiteSpace(curVideoFilePath) And File.Exists(curVideoFilePath) Then
                    ' The duration is converted with CInt from whatever unit GetVideoFileDuration
                    ' returns, and is later copied into ChapterSrtInfo.ChapterDuration.
                    Dim videoDuration As Integer = CInt(DirectShowUtils.Instance.GetVideoFileDuration(GetApplicationSource(), curVideoFilePath))
                    chapterDurations.Add(curVideoFilePath, videoDuration)
                Else
                    Log(String.Format("No duration as chapter does not exist at {0}", curVideoFilePath))
                End If
            Catch ex As Exception
                LogException(ex)
            End Try
        Next
        Return chapterDurations
    End Function

    ''' <summary>
    ''' "Valid" here means the path is not Nothing, the file exists and its length is above zero;
    ''' the content is not parsed.
    ''' </summary>
    Private Function IsValidSRTFile(ByVal fullPathToSubtitleFile As String) As Boolean
        LnLog("IsValidSRTFile...")
        If IsNothing(fullPathToSubtitleFile) Then
            Log("fullPathToSubtitleFile has a null reference!")
            Return False
        End If

        If Not File.Exists(fullPathToSubtitleFile) Then
            Log("Could not find fullPathToSubtitleFile!")
            Return False
        End If

        Log(".srt file path: " + fullPathToSubtitleFile)

        Dim retStatus As Boolean = False
        Dim srFile As StreamReader = Nothing
        Try

            srFile = New StreamReader(fullPathToSubtitleFile)
            ' Returning inside the Try still runs the Finally block, which closes the reader and
            ' logs the result.
            retStatus = srFile.BaseStream.Length > 0
            Return retStatus

        Catch ex As Exception
            ' An error while opening yields False, and retStatus stays False, so the Finally log
            ' agrees with the return value.
            LogException(ex)
            Return False
        Finally
            If Not IsNothing(srFile) Then
                srFile.Close()
            End If
            Log("IsValidSRTFile: " + retStatus.ToString)
        End Try
    End Function

    ''' <summary>
    ''' Using converter for transcoding.
    ''' </summary>
    ''' <param name="tcqRow"></param>
    ''' <returns></returns>
    Private Function TranscodeViaConverter(ByVal tcqRow As Row) As Boolean
        ' The start event is set before any setup, so StartANewVideoTranscode stops waiting as
        ' soon as conversion begins.
        convertThreadStartedEvent.Set()
        Dim tag As TCQTag = CType(tcqRow.Tag, TCQTag)
        Dim context As New ConversionContext

        'set configuration based on what option the users have selected.
        Dim extension As String = CaptureAndConvert.Constants.FILE_EXTENSION_MP4
        ' Branches are tried in this order: the MPEG4 flag, the MP3 flag, the FlashVideo server
        ' profile (.avi), the other named server profile (MP4 with Baseline AVC), and otherwise
        ' Windows Media (.wmv). For example, a mode holding both MPEG4 and MP3 encodes MP4.
        If (tag.TransCodeMode And TCQTransCodeMode.MPEG4) = TCQTransCodeMode.MPEG4 Then
            context.Strategy = ElvaRia.Components.MediaEditor.VideoConversion.ConversionStrategy.Mp4Encode
            context.H264Encoder = Utilities.RegistryEditor.Instance.ReadMP4Encoder
        ElseIf (tag.TransCodeMode And TCQTransCodeMode.MP3) = TCQTransCodeMode.MP3 Then
            context.Strategy = ElvaRia.Components.MediaEditor.VideoConversion.ConversionStrategy.Mp3
            extension = CaptureAndConvert.Constants.FILE_EXTENSION_MP3
        ElseIf ElvaRia.Components.ProfileManager.Configuration.ServerProfile = Profiles.FlashVideo Then
            context.Strategy = ElvaRia.Components.MediaEditor.VideoConversion.ConversionStrategy.FlashVideo
            extension = CaptureAndConvert.Constants.FILE_EXTENSION_AVI
        ElseIf ElvaRia.Components.ProfileManager.Configuration.ServerProfile = Profiles.ElvaRia Then
            context.Strategy = ElvaRia.Components.MediaEditor.VideoConversion.ConversionStrategy.Mp4Encode
            ' This profile also stores ProfileValue, parsed from the library's ConversionProfile
            ' setting. Enum.Parse throws if the name does not match a Profiles member, and that
            ' exception leaves this method without the Catch below.
            context.SetValue("ProfileValue", [Enum].Parse(GetType(Profiles), CConfig.Library.ConversionProfile))
            context.AVCProfile = CaptureAndConvert.MP4Profiles.Baseline
        Else
            context.Strategy = ElvaRia.Components.MediaEditor.VideoConversion.ConversionStrategy.WindowsMedia
            extension = CaptureAndConvert.Constants.FILE_EXTENSION_WMV
        End If

        Dim convertFileList As New List(Of String)
        ' Every listed name gets the target extension; for example, C:\t\ch1.ts with MP3 becomes
        ' C:\t\ch1.mp3. These are the files TranscodeVideo deletes if conversion fails.
        For Each FileName As String In tag.ImportingVideoFileList.ToList
            convertFileList.Add(IO.ChangeExtension(FileName, extension))
        Next
        tag.ImportingVideoFileList = convertFileList

        ' The comparison uses =, so DirectConvert is added only when TransCodeMode is exactly
        ' SafeMode and no other flag is set.
        If tag.TransCodeMode = TCQTransCodeMode.SafeMode Then context.Strategy = context.Strategy Or _
            ElvaRia.Components.MediaEditor.VideoConversion.ConversionStrategy.DirectConvert

        'set context group.
        context.SourceFileNames = tag.EqTag.GetSourceFiles
        ' The context carries everything the converter needs: sources, enabled chapters, virtual
        ' chapters, captions, split points and the temp target folder.
        context.ApplicationSource = GetApplicationSource()
        context.EnabledSegments = tag.DesiredChapters
        context.VirtualChapters = tag.VirtualChapters
        context.Captions = tag.ChapterNames
        context.SplitPoints = tag.SplicePointList.ToArray
        context.TargetDirectory = sourceVideoFilePath
        context.UseFrame = False
        ' IndexPath is the folder of the first source with a trailing separator; for example,
        ' D:\rec\show.ts gives D:\rec\.
        context.IndexPath = IO.GetDirectoryName(context.GetFirstSourceFile) & IO.DirectorySeparatorChar

        'prepare the container
        Dim sc As New ServiceContainer
        ' The converter receives this container in Run and can look these services up by their
        ' interface types.
        sc.AddService(GetType(ElvaRia.Components.MediaEditor.IMessageService), New MessageService(Me))

        'by default video conversion progress occupies 95% of the progress.
        Dim processMonitor As New XPTableProcessMonitor(Me, tcqRow, timeSignal)
        ' Only the first part of the split monitor is registered as the progress service. With
        ' weights {0.95, 0.05}, the converter's task can fill at most 95% of the row's bar, and
        ' processMonitor also serves as the status bar.
        Dim multipleProcessMonitor As New MultiTasksProgressMonitor(processMonitor, New Double() {0.95, 0.05})
        sc.AddService(GetType(ElvaRia.Components.MediaEditor.IProgressMonitor), multipleProcessMonitor(0))
        sc.AddService(GetType(ElvaRia.Components.MediaEditor.IStatusBarService), processMonitor)

        'pass in context
        sc.AddService(GetType(ElvaRia.Components.MediaEditor.VideoConversion.ConversionContext), context)

        'create video converter
        Dim converter As ElvaRia.Components.MediaEditor.VideoConversion.IVideoConverter = ElvaRia.Components.MediaEditor.VideoConversion.VideoConverterFactory.CreateConverter(context)
        Try
            ' The row is marked Transcoding only after the converter has been created, so an
            ' exception from the factory never reaches the Catch below.
            UpdateTranscodeRowStatusToTranscoding(tag)
            converter.Run(sc)
            ' On success the expected names are replaced by the converter's real output names, and
            ' TranscodeVideo saves and names subtitles from these.
            tag.ImportingVideoFileList = converter.OutputFileNames.ToList
            Return True
        Catch ex As Exception
            ' A conversion error is turned into a False return carrying the message on the tag,
            ' rather than being thrown to TranscodeVideo.
            tag.ErrorMsg = ex.Message
            UpdateTranscodeRowStatusToTranscodingError(tag)
            Return False
        Finally
            ' The converter is disposed whether Run succeeded or not.
            CType(converter, IDisposable).Dispose()
        End Try
    End Function
#End Region
End Class
