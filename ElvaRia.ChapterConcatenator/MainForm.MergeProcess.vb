' Merges two or more selected chapters of a library video into one video file, one queued grid
' item at a time. A control thread picks the first selected row whose binding is ready for merge
' and hands it to a pooled worker running StartMergeNewVideo. It then blocks on _queueEvent until
' a worker, the failure handling or FinalizeVideoMergingProcess signals it. StartMergeNewVideo
' validates the package and finds the chapter files, in central storage, the local cache or
' online. ExecuteVideoMergingProcess transcodes them if needed and merges them, and
' FinalizeVideoMergingProcess writes the result back to the library with any merged subtitle.
Imports System.IO
Imports System.Threading
Imports CaptureAndConvert
Imports ElvaRia.Data.Local
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Data
Imports FenviNor
Imports FenviNor.Log
Imports OBLETRA
Imports CalbeVex

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IServiceProvider, Global.ElvaRia.Components.MediaEditor.IProgressMonitor
    ''' <summary>
    ''' Root folder for library binary data; also the cache root when LocalCachePath is empty, and
    ''' the parent of the Subtitles folder.
    ''' </summary>
    Public Shared DataPath As String
    ''' <summary>
    ''' Database file opened by CvdbWriter when a merged package's sync status is saved.
    ''' </summary>
    Public Shared LibraryDatabasePath As String
    ''' <summary>
    ''' Category tree nodes keyed as "Category_{CategoryID}"; used to find the parent node when the
    ''' merge is saved as a new video.
    ''' </summary>
    Private contentNodeList As Dictionary(Of String, TreeNode)
    ''' <summary>
    ''' Manual-reset event the control thread waits on; setting it makes the controller look for the
    ''' next ReadyForMerge row.
    ''' </summary>
    Protected _queueEvent As ManualResetEvent
    ''' <summary>
    ''' When True, the controller dispatches no new merges, and the failure handling neither flags
    ''' the item nor wakes the controller.
    ''' </summary>
    Protected isStopped As Boolean
    ''' <summary>
    ''' Chooses between replacing the package's chapters with the merged video (False) and creating
    ''' a separate new video (True).
    ''' </summary>
    Protected saveAsNew As Boolean
    ''' <summary>
    ''' Runs for the life of the control thread: one pass per signal, at most one item dispatched
    ''' per pass. Any exception escapes the While loop, so the controller stops until it is started
    ''' again.
    ''' </summary>
    Protected Overridable Sub ControlThreadStart()
        Try
            RecordMessage(Nothing, "ControlThreadStart...")
            While True
                Thread.Sleep(100) ' Allow a time gap for the control thread to be aborted when disposing
                ' A row qualifies only if it is bound to a CVVideoBinding that is Selected and has
                ' MergeStatus ReadyForMerge; the first match in grid order wins.
                Dim itemToMerge As CVVideoBinding = Nothing
                ' Retrieve the next video whose status is "merge pending" from the queue

                Dim rowAdded As DataGridViewRow = dgvVideos.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(row) TypeOf row.DataBoundItem Is CVVideoBinding AndAlso DirectCast(row.DataBoundItem, CVVideoBinding).Selected AndAlso DirectCast(row.DataBoundItem, CVVideoBinding).MergeStatus = MergeStates.ReadyForMerge)

                Dim i As Integer = -1

                ' A qualifying row is ignored while stopped, so the start control is shown and the
                ' thread waits again.
                If Not IsNothing(rowAdded) AndAlso Not isStopped Then
                    itemToMerge = rowAdded.DataBoundItem
                    i += 1
                    If Not IsNothing(itemToMerge) Then
                        ' The merge runs off the control thread; the event is set after it returns
                        ' so the controller rescans even on paths where StartMergeNewVideo itself
                        ' does not set it.
                        ThreadFactory.QueueUserWorkItem(New WaitCallback(Sub()
                                                                             StartMergeNewVideo(itemToMerge)
                                                                             _queueEvent.Set()
                                                                         End Sub), Nothing)
                    End If
                End If
                ' Nothing left to merge, so the UI is switched back to its start state.
                If IsNothing(rowAdded) OrElse IsNothing(itemToMerge) Then
                    ShowStartMergeControl()
                End If
                RecordMessage(Nothing, "Wait for next video...")

                ' Blocking call to wait for the queue event
                _queueEvent.Reset()
                ' The event is reset first so that only a Set made after this point releases the
                ' wait.
                _queueEvent.WaitOne()
                RecordMessage(Nothing, "Controller signalled.")
            End While

        Catch ex As Exception
            ' Logging is the only handling; the control thread ends here.
            RecordMessage(ex, "")
        End Try
    End Sub
    ''' <summary>
    ''' Each early exit leaves errorOccurred False, and the Finally block treats False as a failed
    ''' merge. It is True only when ExecuteVideoMergingProcess reports success.
    ''' </summary>
    Public Sub StartMergeNewVideo(ByRef item As CVVideoBinding)
        Dim errorOccurred As Boolean = False
        Try
            RecordMessage(Nothing, "StartMergeNewVideo...")
            ' The stop control is shown for the whole merge; ShowStartMergeControl in the
            ' controller restores the start state.
            ShowStopMergeControl()
            If IsNothing(item) Then
                ' Logs the exception object without throwing it. The Finally block still runs;
                ' with no item it skips the failure marking but still wakes the controller when
                ' not stopped.
                RecordMessage(New NullReferenceException(), "Video to merge has null reference")
                errorOccurred = False
                Exit Sub
            End If

            RecordMessage(Nothing, item.ToString())

            ' Define the required variables ahead so that the Finally block can determine if the operation is success or not
            Dim clkPkg As ClkPackage = Nothing
            Dim videoFileValidationError As Integer
            Dim selectedChapterDetails As List(Of ClkPackage.Chapter)
            Dim selectedChapterIDs As List(Of Integer)
            Dim selectedChapterFilePaths As List(Of String) = Nothing
            selectedChapterIDs = Nothing
            Dim selectedChaptersSrt As Queue(Of Global.ElvaRia.Components.MediaEditor.Srt.ChapterSrtInfo) = Nothing
            Dim hasCheckedSubtitle As Boolean = False
            selectedChapterDetails = Nothing
            clkPkg = LoadClkPackageData(item.VideoObj.ID)

            ' Licensed packages are refused before any progress bar or file work starts.
            If clkPkg IsNot Nothing AndAlso clkPkg.LicensedByElvaRia Then
                UpdateMessage("Merging chapters is not permitted for the licenced videos.", Nothing)
                errorOccurred = False
                Exit Sub
            End If

            ' Show the progress bar
            InitProgressbar(clkPkg.Title)
            selectedChapterIDs = GetSelectedChapterIds(clkPkg)

            ' Fewer than two selected chapter IDs cannot be merged; column 2 of the row with the
            ' same VideoObj.ID gets the exclamation icon. A Nothing list is not stopped here and
            ' is left to the path-count check below.
            If selectedChapterIDs IsNot Nothing AndAlso selectedChapterIDs.Count < 2 Then
                Dim videoItem As CVVideoBinding = item
                videoItem.errorIcon = My.Resources.Exclamation
                Utility.CalbeVex.Instance().UpdateDataGridViewCellItem(dgvVideos.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(Function(row) DirectCast(row.DataBoundItem, CVVideoBinding).VideoObj.ID = videoItem.VideoObj.ID).Cells(2), My.Resources.Exclamation)
                Thread.Sleep(1000)
                RecordMessage(Nothing, String.Format("'{0}' has one chapter. Return.", clkPkg.Title))
                errorOccurred = False
                Exit Sub
            End If
            RecordMessage(Nothing, "Start merge.")
            ' Check if the all the selected chapters are .wmv or all .mp4 files
            selectedChapterFilePaths = New List(Of String)()
            ' ValidateVideoChapters fills selectedChapterFilePaths and returns a status code; only
            ' 0 and 4 lead on to a merge.
            videoFileValidationError = ValidateVideoChapters(clkPkg, selectedChapterIDs, selectedChapterFilePaths)

            ' VB cases do not fall through, so Case 4 does nothing here and carries on to the
            ' second Select. Codes not listed also carry on, but the second Select ignores them,
            ' so they end as failures.
            Select Case videoFileValidationError
                Case 0
                    ' The files are ready to merge

                Case -1
                    UpdateMessage("Exception occurs while validating the video type of selected chapters", Nothing)
                    errorOccurred = False
                    Exit Sub
                Case 1
                    UpdateMessage("Only .wmv, .avi and .mp4 videos are supported for chapter merging.", Nothing)
                    errorOccurred = False
                    Exit Sub
                Case 2
                    UpdateMessage("Failed to merge chapters due to a mixture of .wmv, .avi and .mp4 files in this video.", Nothing)
                    errorOccurred = False
                    Exit Sub
                Case 3
                    UpdateMessage("Unable to retrieve the video information.", Nothing)
                    errorOccurred = False
                    Exit Sub
                Case 4
                Case 5
                    UpdateMessage("Missing chapter checksum. Video chapters merging operation is aborted.", Nothing)
                    errorOccurred = False
                    Exit Sub
                Case 6
                    'The video has invalid chpaters
                    UpdateMessage("The selected chapter(s) do not have consistent file status.", Nothing)
                    errorOccurred = False
                    Exit Sub
            End Select
            ' Merging needs at least two chapter entries even after validation succeeded.
            If selectedChapterFilePaths Is Nothing OrElse selectedChapterFilePaths.Count < 2 Then
                RecordMessage(Nothing, "Warning: Chpater merging operation requires at least two adjacent chapters.", "{55A267F1-652B-448F-BEDD-1EC6FBE799C7}")
                errorOccurred = False
                Exit Sub
            End If

            ' Code 0 means the files are available in central storage; code 4 means they must come
            ' from the local cache or be downloaded.
            Select Case videoFileValidationError
                Case 0
                    ' All the files are tagged with the "Available" status; Load the required video from the central storage
                    UpdateMessage("Loading video(s) from video data repository...", Nothing)
                    ' Load the selected chapter video files from the central storage
                    errorOccurred = ExecuteVideoMergingProcess(item, clkPkg, LoadSelectedChapters(selectedChapterFilePaths), selectedChapterIDs)
                Case 4
                    ' Check if the local cache file is already downloaded in the repository
                    Dim selectedChapterLocalCacheFilePaths As List(Of String) = Nothing

                    Dim localCacheFolder As String = Nothing
                    ' Downloaded chapters are stored under the common application data folder, in
                    ' ElvaRia\VideoEditor.
                    localCacheFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ElvaRia\VideoEditor")
                    ' In this branch the entries of selectedChapterFilePaths are treated as
                    ' chapter checksums by both lookups.
                    selectedChapterLocalCacheFilePaths = GetChapterLocalCacheFiles(selectedChapterFilePaths)

                    ' GetChapterLocalCacheFiles stops at the first checksum with no cached file.
                    ' For example, with three checksums and the second missing, it returns one
                    ' path, the counts differ, and all chapters are downloaded.
                    If selectedChapterLocalCacheFilePaths Is Nothing OrElse selectedChapterLocalCacheFilePaths.Count <> selectedChapterFilePaths.Count Then
                        ' . If does not exist, check if the preview video can be downloaded from online
                        UpdateMessage("One of chapters has missing cache file in local repository. Download from ElvaRia Online...", Nothing)
                        ' Despite its name, this list holds download URLs, one per checksum that
                        ' matched an online chapter.
                        Dim selectedChapterChecksums As List(Of String) = GetChapterFileDownloadLinks(clkPkg, selectedChapterFilePaths)
                        If selectedChapterChecksums Is Nothing OrElse selectedChapterChecksums.Count <> selectedChapterFilePaths.Count Then
                            Dim msgDiffCount As String = Nothing
                            If selectedChapterChecksums Is Nothing Then
                                msgDiffCount = String.Format("There are {0} chapters missing online download link. The video merging operation is aborted.", selectedChapterFilePaths.Count)
                            Else
                                ' Example: four chapters and two links give counts = 2 and the
                                ' plural message; a difference of 1 uses the singular form.
                                Dim counts As Integer = selectedChapterFilePaths.Count - selectedChapterChecksums.Count
                                If counts > 1 Then
                                    msgDiffCount = String.Format("There are {0} chapters missing online download link. The video merging operation is aborted.", counts)
                                Else
                                    msgDiffCount = String.Format("There is {0} chapter missing online download link. The video merging operation is aborted.", counts)
                                End If
                            End If

                            UpdateMessage(msgDiffCount, Nothing)
                            errorOccurred = False
                            Exit Sub
                        End If

                        ' Download video chapters from ElvaRia Online if the local cache files do not exist
                        Dim asyncDownloader As AsyncVideoDownloader
                        ' The form is passed to the downloader along with the links and chapter
                        ' IDs. The merge for this branch is left to the DownloadCompleted handler,
                        ' and failures go to DownloadError.
                        asyncDownloader = New AsyncVideoDownloader(item, clkPkg, selectedChapterChecksums, selectedChapterIDs, CurrentProxy, Me)
                        AddHandler asyncDownloader.DownloadError, AddressOf HandleVideoDownloadError
                        AddHandler asyncDownloader.DownloadCompleted, AddressOf HandleVideoDownloadCompleteForVideoMerging

                        UpdateMessage("Downloading video(s) from cloud...", Nothing)
                        ' errorOccurred is never set on this branch, so once StartDownloading
                        ' returns the Finally block still takes its failure path.
                        asyncDownloader.StartDownloading(localCacheFolder)

                    Else
                        UpdateMessage("Loading video(s) from local cache repository...", Nothing)
                        errorOccurred = ExecuteVideoMergingProcess(item, clkPkg, LoadSelectedChaptersFromLocalCache(localCacheFolder, selectedChapterLocalCacheFilePaths), selectedChapterIDs)
                    End If
            End Select
        Catch ex As Exception
            ' An exception leaves errorOccurred False, so it is handled as a failed merge below.
            RecordMessage(ex, Nothing, "{4A6F5E89-B0B8-4C30-B8B9-EA23B9D6282B}")
        Finally
            If Not errorOccurred Then
                Try

                    'Update the Mergestatus to failure
                    If Not isStopped AndAlso Not IsNothing(item) Then
                        item.NumberOfFailures += 1
                        item.MergeStatus = MergeStates.MergeFailure
                        Dim failedItem As CVVideoBinding = item
                        failedItem.errorIcon = My.Resources.Exclamation
                        Dim iconCell As DataGridViewCell =
                            dgvVideos.Rows.Cast(Of DataGridViewRow)().FirstOrDefault(
                                Function(row) DirectCast(row.DataBoundItem, CVVideoBinding).VideoObj.ID = failedItem.VideoObj.ID).Cells(2)
                        If Not IsNothing(iconCell) Then
                            Utility.CalbeVex.Instance().UpdateDataGridViewCellItem(iconCell,
                                                                                My.Resources.Exclamation)
                            Utility.CalbeVex.Instance().UpdateDataGridViewCellItemTooltip(iconCell,
                                "Click to open the conversion log file.")
                        End If
                    End If

                    ' Wakes the controller for the next queued row; when stopped, the controller
                    ' is left waiting and the user is told the merge was aborted.
                    If Not isStopped Then
                        ' Set the event to start processing the video conversion queue
                        _queueEvent.Set()
                    Else
                        UpdateMessage("Video chapter merging process is aborted.", Nothing)
                    End If
                Catch ex As Exception
                    LogException(ex)
                End Try
            End If
        End Try
    End Sub
    ''' <summary>
    ''' Returns one URL per checksum that matches an online chapter, in input order, choosing the
    ''' highest resolution whose flag is set and URL is non-empty (1080p, then 720p down to 240p).
    ''' Empty, unmatched or URL-less checksums add nothing, so a shorter list tells the caller some
    ''' chapters cannot be downloaded. Returns Nothing for a missing package, an online lookup that
    ''' fails, or an exception.
    ''' </summary>
    Private Function GetChapterFileDownloadLinks(ByVal clkPkg As ClkPackage, ByVal chapterChecksums As List(Of String)) As List(Of String)
        Dim chapterDllinks As New List(Of String)
        Dim video As Video = Nothing
        Try
            If clkPkg Is Nothing Then
                RecordMessage(Nothing, "Invalid video info.", "{9F2BFDDA-BA18-4BA3-841B-20E00913B1BB}")
                Return Nothing
            End If
            For Each cs As String In chapterChecksums
                If String.IsNullOrEmpty(cs) Then
                    Continue For
                End If

                ' The online video is fetched lazily, only once, on the first non-empty checksum;
                ' it then serves every later checksum.
                If video Is Nothing Then
                    Dim apiClient As IWebplayerApiClient = Nothing
                    apiClient = DirectCast(Me, IServiceProvider).GetService(Of IWebplayerApiClient)()

                    video = OnlineUtility.GetOnlineVideo(clkPkg.HomeDirectLink, apiClient, CurrentProxy)
                    If video Is Nothing Then
                        RecordMessage(Nothing, String.Format("Unable to retrieve the online video info with the provided home link: {0}", clkPkg.HomeDirectLink), "{BF3A7CF2-18B5-46DA-BF62-53D2DEBAAB64}")
                        Return Nothing
                    End If
                End If

                If video.Chapters IsNot Nothing Then
                    ' Chapters are matched on exact checksum equality; if several match, the first
                    ' is used.
                    Dim selChp As VideoChapter = (From cpt As VideoChapter In video.Chapters
                                             Where cpt.Checksum = cs).FirstOrDefault
                    If selChp IsNot Nothing Then
                        If selChp.Has1080p AndAlso Not String.IsNullOrEmpty(selChp.Url1080p) Then
                            chapterDllinks.Add(selChp.Url1080p)
                        ElseIf selChp.Has720p AndAlso Not String.IsNullOrEmpty(selChp.Url720p) Then
                            chapterDllinks.Add(selChp.Url720p)
                        ElseIf selChp.Has480p AndAlso Not String.IsNullOrEmpty(selChp.Url480p) Then
                            chapterDllinks.Add(selChp.Url480p)
                        ElseIf selChp.Has360p AndAlso Not String.IsNullOrEmpty(selChp.Url360p) Then
                            chapterDllinks.Add(selChp.Url360p)
                        ElseIf selChp.Has240p AndAlso Not String.IsNullOrEmpty(selChp.Url240p) Then
                            chapterDllinks.Add(selChp.Url240p)
                        End If
                    End If
                End If
            Next

        Catch ex As Exception
            chapterDllinks = Nothing
            RecordMessage(ex, Nothing, "{AD7D08D5-8815-40C5-94EB-82F0C3B9D3F4}")

        End Try
        Return chapterDllinks
    End Function
    ''' <summary>
    ''' Returns the first cached file for each checksum, in order, looking in LocalCachePath or,
    ''' when that is empty, in DataPath. The loop ends at the first checksum with no file, so the
    ''' result is a prefix of the input. Empty checksums are skipped without ending it, and an
    ''' exception is logged and returns whatever was collected so far.
    ''' </summary>
    Private Function GetChapterLocalCacheFiles(ByVal chapterChecksums As List(Of String)) As List(Of String)
        Dim chapterLocalCachesFilePath As New List(Of String)
        Try

            For Each cs As String In chapterChecksums
                If String.IsNullOrEmpty(cs) Then
                    Continue For
                End If

                ' Load the local cache files

                Dim selectedLocalCacheFiles As IEnumerable(Of String) = Nothing
                If String.IsNullOrEmpty(LocalCachePath) Then
                    selectedLocalCacheFiles = CacheFileUtility.EnumerateLocalCacheVideoFiles(DataPath, cs)
                Else
                    selectedLocalCacheFiles = CacheFileUtility.EnumerateLocalCacheVideoFiles(LocalCachePath, cs)
                End If
                If selectedLocalCacheFiles Is Nothing Then
                    Exit For
                End If

                If Not selectedLocalCacheFiles.Any() Then
                    Exit For
                End If

                chapterLocalCachesFilePath.Add(selectedLocalCacheFiles.FirstOrDefault)

            Next
        Catch ex As Exception
            RecordMessage(ex, Nothing, "{8F4569F6-398C-4ECF-AAC4-9F8CCB954F60}")
        End Try
        Return chapterLocalCachesFilePath
    End Function
    ''' <summary>
    ''' Returns True only when the merge and FinalizeVideoMergingProcess both succeed; every failure
    ''' path first removes the temporary chapter files it owns.
    ''' </summary>
    Private Function ExecuteVideoMergingProcess(ByRef item As CVVideoBinding, ByVal clkPkg As ClkPackage, ByVal loadedFilePaths As List(Of String), ByVal chapterIdList As List(Of Integer)) As Boolean
        Dim selectedChapters As List(Of ClkPackage.Chapter) = Nothing
        Dim chapterTranscodedVideoFiles As List(Of String) = Nothing
        Dim mergedFileFullPath As String = Nothing
        Dim fileOfChapterIDs As String = Nothing
        Dim success As Boolean = False
        Try

            If loadedFilePaths Is Nothing Then
                UpdateMessage("Chapter files cannot be loaded successfully.", Nothing)
                Return success
            End If
            selectedChapters = GetSelectedChapterDetails(clkPkg, chapterIdList)

            ' Transcoding happens only when every chapter of the package was loaded and at least
            ' one path does not end in ".avi", ".wmv" or ".mp4" (case-sensitive). For example,
            ' three chapters with three loaded files, one ending ".tmp", transcode all three; two
            ' of three chapters never transcode.
            If clkPkg.Chapters.Count = loadedFilePaths.Count AndAlso (From path As String In loadedFilePaths
                                                                      Where Not path.EndsWith(".avi") AndAlso
                                                                                Not path.EndsWith(".wmv") AndAlso
                                                                                Not path.EndsWith(".mp4")).Select(Function(path) path).Count > 0 Then

                ' Check if the file extension is ".avi"
                chapterTranscodedVideoFiles = New List(Of String)
                Dim transcoder As VideoTranscoder = New VideoTranscoder(Me)
                Dim mergedError2 As Boolean = False
                Dim n As Integer = loadedFilePaths.Count
                Dim i As Integer = 0
                For Each chapter As String In loadedFilePaths
                    Dim chapterTranscodedVideoFilePath As String = Nothing
                    Dim chapterTranscodeErrorFilePath As String = Nothing

                    ' Shows a one-based position, e.g. "(2/3)" for the second of three files.
                    UpdateMessage(String.Format("Transcoding video in preparation for merging... ({0}/{1})", i + 1, n), Nothing)
                    Value = 0

                    ' Every chapter of a package writes to the same log file, named after the
                    ' package title in the general logger's folder.
                    Dim chapterTranscodedLogFilePath As String = IO.Path.Combine(LoggerManager(Of GeneralLogger).Logger.DirectoryPath, "transcode_log_" & clkPkg.Title & ".txt")
                    ' The last two arguments are read after the call as the transcoded file path
                    ' and the error text to show.
                    If transcoder.TranscodeVideo(chapter, chapterTranscodedLogFilePath, chapterTranscodedVideoFilePath, chapterTranscodeErrorFilePath) Then
                        chapterTranscodedVideoFiles.Add(chapterTranscodedVideoFilePath)

                        ' Each source file is deleted once its transcoded copy exists; only
                        ' transcoded files are kept for the merge.
                        DeleteFile(chapter)
                    Else
                        ' The first failed chapter stops the loop, and the item keeps the log path
                        ' for its failure tooltip.
                        mergedError2 = True
                        item.FullPathToTranscodeLog = chapterTranscodedLogFilePath
                        DeleteFile(chapter)
                        If chapterTranscodeErrorFilePath IsNot Nothing Then
                            UpdateMessage(chapterTranscodeErrorFilePath, Nothing)
                        End If
                        Exit For
                    End If
                    i += 1

                Next

                ' Removes every source and every transcoded file produced so far, each in its own
                ' Try so one failed delete does not keep the rest. File.Exists skips sources
                ' already deleted in the loop.
                If mergedError2 Then
                    For Each sc As String In loadedFilePaths
                        Try
                            If File.Exists(sc) Then
                                DeleteFile(sc)
                            End If

                        Catch ex As Exception
                            RecordMessage(ex, "An error occurred while cleaning up the source video files.", "{1B9A945B-7938-4E3E-9802-106B4A65C8AF}")
                        End Try
                    Next

                    For Each sc As String In chapterTranscodedVideoFiles
                        Try
                            If File.Exists(sc) Then
                                DeleteFile(sc)
                            End If

                        Catch ex As Exception
                            RecordMessage(ex, "An error occurred while cleaning up the transcoded videos.", "{30E44D51-7FF0-410D-80E9-832D9A0EC3E3}")
                        End Try
                    Next

                    Return success
                End If
                ' Stopping is disabled once transcoding is finished, for the merge and
                ' finalisation that follow.
                EnableStopMergeControl(False)
            Else
                ' No transcoding is needed, so the loaded files go to the merge as they are, in a
                ' copy of the list.
                chapterTranscodedVideoFiles = New List(Of String)(loadedFilePaths)
            End If
            ' PerformVideoMerging reports the merged video path and a second path through its last
            ' two arguments; that second path is passed on as the merged subtitle file.
            If Not PerformVideoMerging(chapterTranscodedVideoFiles, selectedChapters, mergedFileFullPath, fileOfChapterIDs) Then
                RecordMessage(Nothing, "Failed to merge chapters.", "{9B690EBC-1FC6-4617-A805-020B90244ADD}")

                chapterTranscodedVideoFiles.ForEach(AddressOf DeleteFile)

                Return success
            End If

            success = FinalizeVideoMergingProcess(clkPkg, mergedFileFullPath, selectedChapters, fileOfChapterIDs)
            Return success
        Catch ex As Exception
            RecordMessage(ex, Nothing, "{1F84AA58-3100-4450-9F54-08B34A6B40FB}")
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Registers the merged file in the library, either in place of all the package's chapters or
    ''' as a new video, then attaches the merged subtitle. The temporary merged video and subtitle
    ''' are deleted in the Finally block whether or not this succeeds.
    ''' </summary>
    Private Function FinalizeVideoMergingProcess(ByVal clkPkg As ClkPackage, ByVal mergedVideoFilePath As String, ByVal selectedChaptersDetailList As List(Of ClkPackage.Chapter), ByVal mergedSubtitlePath As String) As Boolean
        Dim newVideoID As Integer = 0
        Dim extVideo As ExternalVideoFile = Nothing

        Try
            UpdateMessage("Finalising video merging...", Nothing)
            Dim mergedVideoFileInfo As New IO.FileInfo(mergedVideoFilePath)

            Dim extVideFile As New ExternalVideoFile
            extVideFile.FullFilePath = mergedVideoFilePath
            ' The duration is converted to Integer; a result of 0 or less rejects the merge below.
            extVideFile.VideoDuration = CInt(VideoUtility.GetVideoDuration(mergedVideoFileInfo.FullName, True))
            extVideFile.FileExtension = mergedVideoFileInfo.Extension
            extVideFile.FileSize = mergedVideoFileInfo.Length

            extVideo = extVideFile

            If extVideo IsNot Nothing AndAlso extVideo.VideoDuration <= 0 Then
                UpdateMessage("Unable to retrieve the video duration of the merged video.", Nothing)
                Return False
            End If
            If Not saveAsNew Then
                ' Collects the ID of every chapter in the package, selected or not, so that all of
                ' them are removed before the merged video is added.
                Dim selectedChapterIDs As List(Of Integer) = New List(Of Integer)(clkPkg.Chapters.Count)
                clkPkg.Chapters.ForEach(
                    Sub(chapter As ClkPackage.Chapter)
                        selectedChapterIDs.Add(chapter.ID)
                    End Sub)

                RemoveChapters(clkPkg.ID, selectedChapterIDs.ToArray, True)
                AddVideoChapters(clkPkg.ID, clkPkg, extVideo, selectedChaptersDetailList, False)
                ' The package keeps Synchronized status only if it was already synchronized;
                ' otherwise it becomes CacheOnly.
                If clkPkg.Synchronized Then
                    clkPkg.HomeStatus = ClkPackage.HomeStatuses.Synchronized
                Else
                    clkPkg.HomeStatus = ClkPackage.HomeStatuses.CacheOnly
                End If

                Dim vidDS As DirectLibraryDataSource = Nothing
                vidDS = DirectCast(Me, IServiceProvider).GetService(Of DirectLibraryDataSource)()

                ' The writer is disposed by Using once the sync status has been saved against the
                ' data source's raw data.
                Using cvdbWriter As New CvdbWriter(LibraryDatabasePath)
                    cvdbWriter.AcceptConcurrencyIssue = True
                    cvdbWriter.BinaryDataPath = DataPath
                    cvdbWriter.UpdateVideoSyncStatus(clkPkg, vidDS.RawData)
                End Using
                newVideoID = clkPkg.ID
            Else
                Dim node As TreeNode = Nothing
                Dim nodeKey As String = String.Format("Category_{0}", clkPkg.CategoryID.ToString)
                ' TryGetValue leaves node as Nothing when no category node has this key.
                contentNodeList.TryGetValue(nodeKey, node)

                newVideoID = CreateNewVideoWithMergedChapter(clkPkg, extVideo, selectedChaptersDetailList, node)
            End If

            If Not String.IsNullOrEmpty(mergedSubtitlePath) AndAlso selectedChaptersDetailList IsNot Nothing Then
                ' Example: a package with 5 chapters and 3 selected gives chapterStartId = 3 and a
                ' three-slot array (0 to 2). A first selected chapter with Number 2 puts the
                ' subtitle in files(1). The index must fall within the array, or the exception is
                ' logged by the Catch below.
                Dim chapterStartId As Integer = clkPkg.Chapters.Count - selectedChaptersDetailList.Count + 1
                Dim files(chapterStartId - 1) As String
                files(selectedChaptersDetailList.First.Number - 1) = mergedSubtitlePath
                UpdateChapterSubtitle(newVideoID, files, True)

            End If

            ' Start queueing the merging request
            _queueEvent.Set()
            Return True

        Catch ex As Exception
            RecordMessage(ex, Nothing, "{8FE57EC3-22D5-414C-9712-C61ADDF419B3}")
            Return False

        Finally
            If mergedVideoFilePath IsNot Nothing Then
                DeleteFile(mergedVideoFilePath)
            End If
            If Not String.IsNullOrEmpty(mergedSubtitlePath) Then
                DeleteFile(mergedSubtitlePath)
            End If

        End Try

    End Function

    ''' <summary>
    ''' subtitleTempFiles is indexed by chapter Number - 1. For each chapter of the re-read record
    ''' with a non-empty, existing, non-empty file, the chapter is flagged as having a subtitle and
    ''' the file is copied to Subtitles\{chapterID}.srt under DataPath, overwriting any existing
    ''' copy. If no data source is available, nothing is done.
    ''' </summary>
    Private Sub UpdateChapterSubtitle(ByVal recordId As Integer, ByVal subtitleTempFiles() As String, Optional ByVal isMergeOperation As Boolean = False)
        Dim clkPkg As ClkPackage = New ClkPackage
        Dim vidDS As DirectLibraryDataSource = Nothing
        Dim attachId As Integer = 0

        Try
            vidDS = DirectCast(Me, IServiceProvider).GetService(Of DirectLibraryDataSource)()
            If vidDS IsNot Nothing Then

                ' Chapters are re-read from the library by record ID so they carry the IDs written
                ' during finalisation.
                clkPkg.ReadLibraryRecord(recordId, vidDS)

                If clkPkg.Chapters Is Nothing Then
                    Exit Sub
                End If

                For Each ch As ClkPackage.Chapter In clkPkg.Chapters

                    If ch Is Nothing Then
                        RecordMessage(Nothing, "Could not load the video chapter information!", "{7E955529-E515-449A-834F-B3C14BF4B43E}")
                        Continue For
                    End If

                    ' Chapter numbers must fit the array; in a merge most slots are empty by
                    ' design, so the "not available" message is only logged outside merges.
                    If String.IsNullOrEmpty(subtitleTempFiles(CInt(ch.Number - 1))) Then
                        If Not isMergeOperation Then
                            RecordMessage(Nothing, "Subtitle file is not available!", "{B592F496-CF0E-47AA-8190-C78FD4656D7C}")
                        End If
                        Continue For
                    Else
                        If File.Exists(subtitleTempFiles(CInt(ch.Number - 1))) Then
                            Dim subtitleFileInfo As IO.FileInfo = New IO.FileInfo(subtitleTempFiles(CInt(ch.Number - 1)))
                            If subtitleFileInfo.Length <= 0 Then
                                Continue For
                            End If
                        Else
                            ' A missing subtitle file is skipped too, so its chapter is not
                            ' flagged and the copy cannot end the loop.
                            Continue For
                        End If

                    End If

                    attachId = ch.ID
                    ' The database flag is set before the copy; if the copy throws, the flag stays
                    ' set and the Catch ends the loop.
                    vidDS.UpdateVideoChapterSubtitle(attachId, True)

                    Dim subtitlesDirPath As String = IO.Path.Combine(DataPath, "Subtitles\")
                    Dim subtilePath As String = String.Format("{0}.srt", attachId.ToString)
                    Dim subtitleFullPath As String = IO.Path.Combine(subtitlesDirPath, subtilePath)

                    File.Copy(subtitleTempFiles(CInt(ch.Number - 1)), subtitleFullPath, True)

                Next

            End If

        Catch ex As Exception
            RecordMessage(ex, Nothing, "{5813D3F0-8E91-4FA5-9282-37AB166FFC1B}")
        End Try

    End Sub

End Class
