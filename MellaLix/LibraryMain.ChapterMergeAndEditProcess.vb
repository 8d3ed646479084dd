Imports System.IO
Imports System.Threading.Tasks
Imports DigitalVideoRecorder
Imports FenviNor
Imports FenviNor.Log

''' <summary>
''' Chapter merging (the chapter list's Merge Chapters item) and the chapter loading that video
''' editing and merging share: chapters are checked (ValidateVideoChapters), copied out of the
''' library or the local cache, joined by the DES converter (019) into one file and added back as
''' a new record (CreateNewVideoWithMergedChapter).
''' </summary>
Partial Public Class LibraryMain

    Private mergeProgressForm As MergeChaptersProgressForm
    Private mergeConverterFinder As DESConverter.VideoConverterFind

#Region "Chapter checks"

    ''' <summary>
    ''' 0 = every chapter's file is in the library (fileNames gets "ID.ext"), 4 = every chapter's
    ''' file was removed and is found by checksum (fileNames gets the checksums), 1 = a format that
    ''' can't be edited, 2 = mixed formats, 3 = no package, 5 = a removed chapter without checksum,
    ''' 6 = removed and present chapters mixed, -1 = error.
    ''' </summary>
    Private Function ValidateVideoChapters(ByVal clkPkg As ClkPackage, ByVal videoChapterIds As List(Of Integer), ByRef fileNames As List(Of String)) As Integer
        Dim validationFlag As Integer = 0
        Dim beginningVideoExtension As String = Nothing
        Dim firstChapterIsDeleted As Boolean? = Nothing
        Try
            If clkPkg Is Nothing Then Return 3
            For Each chapterId As Integer In videoChapterIds
                Dim chapterExtension As String = GetChapterVideoExtension(clkPkg, chapterId)
                If Not (String.Compare(chapterExtension, ".wmv", True) = 0 OrElse String.Compare(chapterExtension, ".avi", True) = 0 OrElse
                        String.Compare(chapterExtension, ".mp4", True) = 0 OrElse (videoChapterIds.Count = 1 AndAlso PlaybackInfo.IsValidCVVideo(chapterExtension))) Then
                    validationFlag = 1
                    Exit For
                End If
                If beginningVideoExtension Is Nothing Then beginningVideoExtension = chapterExtension
                If String.Compare(chapterExtension, beginningVideoExtension, True) <> 0 Then
                    validationFlag = 2
                    Exit For
                End If

                Dim chapterChecksum As String = Nothing
                Dim chapterIsDeleted As Boolean = IsChapterFileDeleted(clkPkg, chapterId, chapterChecksum)
                If Not firstChapterIsDeleted.HasValue Then firstChapterIsDeleted = chapterIsDeleted
                If chapterIsDeleted <> firstChapterIsDeleted.Value Then
                    validationFlag = 6
                    Exit For
                End If
                If chapterIsDeleted Then
                    If String.IsNullOrEmpty(chapterChecksum) Then
                        validationFlag = 5
                        Exit For
                    End If
                    validationFlag = 4
                    If fileNames IsNot Nothing Then fileNames.Add(chapterChecksum)
                ElseIf fileNames IsNot Nothing Then
                    fileNames.Add(String.Format("{0}{1}", chapterId, chapterExtension))
                End If
            Next
        Catch ex As Exception
            validationFlag = -1
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while validating the video chapters.", "{3E4F5061-7283-4945-A6B7-C8D9E0F1A2B3}")
        End Try
        Return validationFlag
    End Function

    ''' <summary>A chapter whose file was removed from the library (FileStatus bit 0x10 or 0x1); its checksum names the cached copy.</summary>
    Private Function IsChapterFileDeleted(ByVal clkPkg As ClkPackage, ByVal chapterId As Integer, ByRef chapterChecksum As String) As Boolean
        chapterChecksum = Nothing
        Try
            Dim foundChapter = clkPkg?.Chapters?.FirstOrDefault(Function(chapter) chapter.ID = chapterId)
            If foundChapter IsNot Nothing AndAlso ((foundChapter.FileStatus And &H10) > 0 OrElse (foundChapter.FileStatus And 1) > 0) Then
                chapterChecksum = foundChapter.Checksum
                Return True
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{4F506172-8394-4A56-B7C8-D9E0F1A2B3C4}")
        End Try
        Return False
    End Function

    Private Function GetChapterVideoExtension(ByVal clkPkg As ClkPackage, ByVal chapterId As Integer) As String
        Dim chapter = clkPkg?.Chapters?.FirstOrDefault(Function(c) c.ID = chapterId)
        Return If(chapter Is Nothing, Nothing, chapter.Extension)
    End Function

#End Region

#Region "Loading chapter files"

    ''' <summary>Copies the chapters' library files (named "ID.ext") out for editing; Nothing when one fails.</summary>
    Private Function InsertSMCFsToClkPackage(ByVal clkPkg As ClkPackage, ByVal chapterIds As List(Of Integer), ByVal fileNames As List(Of String)) As List(Of String)
        Return LoadSelectedChapters(fileNames, Nothing)
    End Function

    ''' <summary>Copies the removed chapters' local cache files (found by checksum) out for editing.</summary>
    Private Function PopulateRequiredVideoChaptersInCache(ByVal clkPkg As ClkPackage, ByVal chapterChecksums As List(Of String)) As List(Of String)
        Dim targetDirPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ElvaRia\VideoEditor")
        Return LoadSelectedChaptersFromLocalCache(targetDirPath, GetChapterLocalCacheFiles(chapterChecksums), Nothing)
    End Function

    Private Sub OnVideoChaptersInCacheReady(ByVal loadTask As Task(Of List(Of String)))
        Dim files As List(Of String) = If(loadTask.IsFaulted, Nothing, loadTask.Result)
        Dim recordId As Integer
        If files Is Nothing OrElse files.Count = 0 OrElse Not Integer.TryParse(txtSelectedRecordId.Text, recordId) Then
            Log.LoggerManager(Of GeneralLogger).RecordMessage(loadTask.Exception, "The chapter files could not be loaded from the local cache.", "{50617283-94A5-4B67-C8D9-E0F1A2B3C4D5}")
            Return
        End If
        Dim clkPkg As ClkPackage = LoadClkPackageData(recordId)
        OpenVideoInEditor(files, clkPkg.Chapters.OrderBy(Function(c) c.Number).Select(Function(c) c.ID).ToList())
    End Sub

#End Region

#Region "Editing and merging"

    ''' <summary>
    ''' Edits the selected record's video: one chapter file goes to the editor directly, several
    ''' are merged into one file first.
    ''' </summary>
    Private Sub OpenVideoInEditor(ByVal loadedFilePaths As List(Of String), ByVal chapterIds As List(Of Integer))
        Dim recordId As Integer
        If Not Integer.TryParse(txtSelectedRecordId.Text, recordId) Then Return
        Dim clkPkg As ClkPackage = LoadClkPackageData(recordId)
        If clkPkg Is Nothing Then Return
        UiInvokeExtension.Dispatch(Sub()
                                       Dim progressForm As New frmDVRVideoTranscodingProgress(clkPkg.Title, True)
                                       progressForm.ResetUIControls(False)
                                       progressForm.Show()
                                       ExecuteVideoEditingProcess(clkPkg, loadedFilePaths, chapterIds, progressForm)
                                   End Sub)
    End Sub

    Private Sub ExecuteVideoEditingProcess(ByVal sourceClkPkg As ClkPackage, ByVal loadedFilePaths As List(Of String), ByVal chapterIdList As List(Of Integer), ByVal progressForm As frmDVRVideoTranscodingProgress)
        If loadedFilePaths Is Nothing OrElse loadedFilePaths.Count = 0 Then
            If progressForm IsNot Nothing Then progressForm.UpdateMessage("Chapter files cannot be loaded successfully.")
            Return
        End If
        If loadedFilePaths.Count = 1 Then
            PerformVideoEditing(loadedFilePaths(0), sourceClkPkg, Nothing, progressForm)
        Else
            MergeLoadedChapters(sourceClkPkg, loadedFilePaths, chapterIdList, progressForm,
                                Sub(mergedFilePath) PerformVideoEditing(mergedFilePath, sourceClkPkg, Nothing, progressForm))
        End If
    End Sub

    ''' <summary>
    ''' Merges the selected chapters of the selected record into a new record "(Merged)": checks
    ''' them, copies their files out of the library (or the local cache, downloading what is
    ''' missing) and joins them.
    ''' </summary>
    Private Sub MergeChaptersClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim recordId As Integer
            If Not Integer.TryParse(txtSelectedRecordId.Text.Trim(), recordId) Then Return
            Dim clkPkg As ClkPackage = LoadClkPackageData(recordId)
            If clkPkg Is Nothing Then
                MessageBox.Show(Me, "Unable to load the video details. Please ensure ElvaRia database is accessible and then try again.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If

            Dim chapterIds As List(Of Integer) = GetSelectedChapterIds(chaptersListView.SelectedItems)
            If chapterIds Is Nothing OrElse chapterIds.Count < 2 Then
                MessageBox.Show(Me, "Please select at least two chapters to merge.", Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
                Return
            End If

            Dim fileNames As New List(Of String)
            Select Case ValidateVideoChapters(clkPkg, chapterIds, fileNames)
                Case 0
                    Dim progressForm As New frmDVRVideoTranscodingProgress(clkPkg.Title, True)
                    progressForm.ResetUIControls(False)
                    progressForm.Show()
                    progressForm.UpdateMessage("Loading video(s) from video data repository...")
                    ExecuteVideoMergingProcess(clkPkg, LoadSelectedChapters(fileNames, progressForm), chapterIds, progressForm)
                Case 4
                    Dim localCacheFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ElvaRia\VideoEditor")
                    Dim cacheFiles As List(Of String) = GetChapterLocalCacheFiles(fileNames)
                    Dim progressForm As New frmDVRVideoTranscodingProgress(clkPkg.Title, True)
                    progressForm.ResetUIControls(False)
                    progressForm.Show()
                    If cacheFiles IsNot Nothing AndAlso cacheFiles.Count = fileNames.Count Then
                        progressForm.UpdateMessage("Loading video(s) from local cache repository...")
                        ExecuteVideoMergingProcess(clkPkg, LoadSelectedChaptersFromLocalCache(localCacheFolder, cacheFiles, progressForm), chapterIds, progressForm)
                    Else
                        Dim links As List(Of String) = GetChapterFileDownloadLinks(clkPkg, fileNames)
                        If links Is Nothing OrElse links.Count <> fileNames.Count Then
                            progressForm.Close()
                            MessageBox.Show(Me, "There is a chapter missing online link. The chapters can not be merged.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return
                        End If
                        Dim downloader As New AsyncVideoDownloader(clkPkg, links, chapterIds, CurrentProxy, progressForm)
                        AddHandler downloader.DownloadError, AddressOf HandleVideoDownloadError
                        AddHandler downloader.DownloadCompleted, AddressOf HandleVideoDownloadCompleteForVideoMerging
                        downloader.StartDownloading(localCacheFolder)
                    End If
                Case 1
                    MessageBox.Show(Me, "Only .wmv, .avi and .mp4 videos are supported for chapter merging.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Case 2
                    MessageBox.Show(Me, "Unable to merge chapters due to a mixture of .wmv, .avi and .mp4 files in this video.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Case 5
                    MessageBox.Show(Me, "Missing chapter checksum. The chapters can not be merged.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Case 6
                    MessageBox.Show(Me, "The selected chapter(s) do not have consistent file status. The chapters can not be merged.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Case Else
                    MessageBox.Show(Me, "Unable to retrieve the video information. The chapters can not be merged.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End Select
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{61728394-A5B6-4C78-D9E0-F1A2B3C4D5E6}")
        End Try
    End Sub

    Private Sub ExecuteVideoMergingProcess(ByVal sourceClkPkg As ClkPackage, ByVal loadedFilePaths As List(Of String), ByVal chapterIdList As List(Of Integer), ByVal progressForm As frmDVRVideoTranscodingProgress)
        Dim selectedChapters As List(Of ClkPackage.Chapter) = GetSelectedChapterDetails(sourceClkPkg, chapterIdList)
        If loadedFilePaths Is Nothing OrElse loadedFilePaths.Count < 2 Then
            If progressForm IsNot Nothing Then progressForm.UpdateMessage("Chapter files cannot be loaded successfully.")
            Return
        End If
        MergeLoadedChapters(sourceClkPkg, loadedFilePaths, chapterIdList, progressForm,
                            Sub(mergedFilePath) FinalizeVideoMergingProcess(sourceClkPkg, mergedFilePath, selectedChapters, Nothing, progressForm))
    End Sub

    ''' <summary>
    ''' Joins the chapter files, in order, into one file of the same format with the DES converter
    ''' (019) while MergeChaptersProgressForm shows its progress; onMerged gets the joined file.
    ''' The copied chapter files are deleted afterwards.
    ''' </summary>
    Private Sub MergeLoadedChapters(ByVal sourceClkPkg As ClkPackage, ByVal loadedFilePaths As List(Of String), ByVal chapterIdList As List(Of Integer),
                                    ByVal progressForm As frmDVRVideoTranscodingProgress, ByVal onMerged As Action(Of String))
        Dim extension As String = Path.GetExtension(loadedFilePaths(0)).ToLowerInvariant()
        Dim targetFilePath As String = DVRVideoTranscoder.GenerateOutputFilePath(extension)
        Dim compressor As DESConverter.SupportedCompressors = If(extension = ".mp4", DESConverter.SupportedCompressors.MP4, DESConverter.SupportedCompressors.DivX)
        Dim message As String = Nothing

        mergeConverterFinder = New DESConverter.VideoConverterFind(loadedFilePaths.ToArray(), targetFilePath, compressor)
        If Not mergeConverterFinder.FindConvertPath(message) Then
            mergeConverterFinder.Dispose()
            mergeConverterFinder = Nothing
            loadedFilePaths.ForEach(AddressOf DeleteFile)
            If progressForm IsNot Nothing Then progressForm.UpdateMessage(message)
            MessageBox.Show(Me, String.Format("The chapters can not be merged.{0}{1}", vbCrLf, message), Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return
        End If

        vidconvert = New DESConverter.VideoConverter(mergeConverterFinder.GetSrcClipEntries(), targetFilePath, compressor, mergeConverterFinder.GetConvertPath())
        mergeProgressForm = New MergeChaptersProgressForm()
        mergeProgressForm.setVideoConverter(vidconvert)
        For Each chapterId In chapterIdList
            mergeProgressForm.addChapterID(CStr(chapterId))
        Next

        Dim finish As Action(Of Boolean, String) =
            Sub(succeeded As Boolean, failure As String)
                UiInvokeExtension.Dispatch(Sub()
                                               If mergeProgressForm IsNot Nothing Then mergeProgressForm.Close()
                                               mergeProgressForm = Nothing
                                               If vidconvert IsNot Nothing Then vidconvert.Dispose()
                                               vidconvert = Nothing
                                               If mergeConverterFinder IsNot Nothing Then mergeConverterFinder.Dispose()
                                               mergeConverterFinder = Nothing
                                               loadedFilePaths.ForEach(AddressOf DeleteFile)
                                               If succeeded Then
                                                   onMerged(targetFilePath)
                                               Else
                                                   DeleteFile(targetFilePath)
                                                   If progressForm IsNot Nothing Then progressForm.UpdateMessage(failure)
                                                   MsgBox("ElvaRia Publisher encountered an error while merging the chapters  " & vbCrLf & vbCrLf & failure, MsgBoxStyle.Exclamation, Text)
                                               End If
                                           End Sub)
            End Sub
        AddHandler vidconvert.OnConvertCompleteEvent, Sub() finish(True, Nothing)
        AddHandler vidconvert.OnFailure, Sub(ae As ApplicationException) finish(False, ae.Message)

        If progressForm IsNot Nothing Then progressForm.UpdateMessage("Merging chapters...")
        mergeProgressForm.Show(Me)
        vidconvert.StartConvert()
    End Sub

    ''' <summary>
    ''' Adds the merged file as the new record's chapter (CreateNewVideoWithMergedChapter) under the
    ''' source's category node, then removes the merged temporary files.
    ''' </summary>
    Private Sub FinalizeVideoMergingProcess(ByVal sourceClkPkg As ClkPackage, ByVal mergedVideoFilePath As String, ByVal selectedChapters As List(Of ClkPackage.Chapter),
                                            ByVal mergedSubtitlePath As String, ByVal progressForm As frmDVRVideoTranscodingProgress)
        Try
            If progressForm IsNot Nothing Then progressForm.UpdateMessage("Finalising video merging...")
            Dim mergedFile As New FileInfo(mergedVideoFilePath)
            Dim mergedVideo As New ExternalVideoFile With {
                .FullFilePath = mergedFile.FullName,
                .FileExtension = mergedFile.Extension,
                .FileSize = mergedFile.Length}
            Using calculator As New CvCalculator()
                mergedVideo.VideoDuration = CInt(calculator.CalculateVideoDuration(mergedFile.FullName))
            End Using
            If mergedVideo.VideoDuration <= 0 Then
                If progressForm IsNot Nothing Then progressForm.UpdateMessage("Unable to retrieve the video duration of the merged video.")
                Return
            End If

            Dim categoryNode As TreeNode = Nothing
            contentNodeList.TryGetValue(String.Format("Category_{0}", sourceClkPkg.CategoryID), categoryNode)
            Dim newVideoId As Integer = CreateNewVideoWithMergedChapter(sourceClkPkg, mergedVideo, selectedChapters, categoryNode)
            If progressForm IsNot Nothing Then
                progressForm.UpdateMessage(If(newVideoId > 0, "The merged video has been added to the library.", "The merged video could not be added to the library."))
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{728394A5-B6C7-4D89-E0F1-A2B3C4D5E6F7}")
        Finally
            DeleteFile(mergedVideoFilePath)
            If Not String.IsNullOrEmpty(mergedSubtitlePath) Then DeleteFile(mergedSubtitlePath)
        End Try
    End Sub

#End Region

End Class
