' Turns downloaded library videos into edited, merged or subtitle-edited results for the library
' form. The download-complete handlers pass the downloaded paths to the editing or merging
' routines, or rename the file and start the subtitle editor. PerformVideoEditing creates a
' transcoder, attaches this form's error and completion handlers, starts the edit and then
' optimization. On completion, a new package is built from the source metadata plus the transcoded
' output and written to the library database, followed by its chapters, subtitles and resources.
' The same progress form is passed through each step, and each handler logs exceptions instead of
' letting them escape.
Imports System.IO
Imports System.Linq
Imports System.Management
Imports System.Data.Sql

Imports ElvaRia
Imports ElvaRia.Options
Imports ElvaRia.Base
Imports UsageReport
Imports FenviNor
Imports ElvaRia.Upload.Manager
Imports FenviNor.Log
Imports ElvaRia.Cache.Manager
Imports ElvaRia.Library.DownloadService.Client
Imports ElvaRia.Upload.Components
Imports ElvaRia.Publisher.LiteDataStore
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.VideoStitcher
Imports ElvaRia.DesktopClient.Identity
Imports ElvaRia.DesktopClient.Common
Imports ElvaRia.DesktopClient.Services
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Library.Components.Client
Imports ElvaRia.Library.Components
Imports ElvaRia.Data.Local
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Components.ProfileManager
Imports ElvaRia.CvIO
Imports ElvaRia.CvCommon
Imports ElvaRia.Library.DownloadService.Ui.Logic
Imports ElvaRia.Components.OS
Imports ElvaRia.CvControls.Interfaces
Imports DigitalVideoRecorder
Imports ElvaRia.Library.DownloadService.Entities
Imports ElvaRia.DesktopClient.Core
Imports ElvaRia.Components.MediaEditor.Classes
Imports ElvaRia.Library.DownloadService.Ui.Classic
Imports ElvaRia.Components.MediaEditor.Interop

Partial Public Class LibraryMain
    Inherits Form
    Implements ILibraryTreeView, IServiceProvider


    ''' <summary>
    ''' Does nothing when the package is null or the downloaded file is missing. BeginEditVideo
    ''' returns a byte code: nonzero means failure, which closes the progress form and deletes the
    ''' editing temp files and both downloaded files. Zero leads to a title update on the progress
    ''' form and then optimization.
    ''' </summary>
    Private Sub PerformVideoEditing(ByVal sourceVideoFilePath As String, ByVal sourceClkPkg As ClkPackage, _
                       ByVal sourceVideoSubtitleFilePath As String, ByVal progressForm As frmDVRVideoTranscodingProgress)

        Try

            If (sourceClkPkg Is Nothing) Then Return

            If (File.Exists(sourceVideoFilePath)) Then

                Dim videoTrans As New DigitalVideoRecorder.DVRVideoTranscoder(sourceClkPkg, DataPath, sourceVideoFilePath, sourceVideoSubtitleFilePath)

                If (videoTrans Is Nothing) Then Return

                Dim strNewTitle As String
                Dim completedCode As Byte

                videoTrans.VideoProgressForm = progressForm

                'Add handlers for the error and completion events

                AddHandler videoTrans.TranscodingError, AddressOf HandleVideoTranscodeError
                ' The handlers are attached before any work starts, so events the transcoder
                ' raises during editing or optimization reach this form.
                AddHandler videoTrans.TranscodingCompleted, AddressOf HandleVideoTranscodeComplete

                ' Lets pending window messages, such as the progress form painting, run before the
                ' long edit call blocks the UI.
                Application.DoEvents()

                Me.Cursor = Cursors.AppStarting

                ' For example, a source titled "Lesson 4" yields "Lesson 4 (Edited)", which is
                ' also shown on the progress form on success.
                strNewTitle = String.Format("{0} (Edited)", sourceClkPkg.Title)

                completedCode = videoTrans.BeginEditVideo(strNewTitle, 1, True, False, False, ClkPackage.ObjectType.Video)

                ' Failure path: everything created for this run is discarded so no downloaded or
                ' temporary files are left behind, and optimization is never started.
                If (completedCode <> 0) Then

                    Me.Cursor = Cursors.Default

                    If (Not progressForm Is Nothing) Then
                        progressForm.Close()
                        progressForm = Nothing
                    End If

                    If (Not videoTrans Is Nothing) Then
                        videoTrans = Nothing
                    End If

                    DigitalVideoRecorder.DVRVideoTranscoder.DeleteVideoEditingTempFiles(sourceVideoFilePath, Nothing)

                    'Delete the downloaded source video file
                    DeleteFile(sourceVideoFilePath)

                    'Delete the downloaded source subtitle file
                    DeleteFile(sourceVideoSubtitleFilePath)

                    Return
                Else
                    If Not progressForm Is Nothing Then
                        progressForm.UpdateVideoTitle(strNewTitle)
                        ' InitializeVideoTitleForVideoEditing runs through Invoke so that it
                        ' executes on the progress form's UI thread.
                        Dim ui = New Action(AddressOf progressForm.InitializeVideoTitleForVideoEditing)
                        progressForm.Invoke(ui)
                    End If
                    ' Reached only when BeginEditVideo returned 0.
                    videoTrans.BeginOptimizeVideo(True, ClkPackage.ObjectType.Video)
                End If

            End If

        Catch ex As Exception
            ' The exception is logged under a fixed identifier and not rethrown, so the caller
            ' continues normally.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{1732D8B6-C580-4815-B8F1-065FFC9A7B75}")
        Finally

            ' Runs on every path, including the early returns, so the busy cursor set above never
            ' sticks.
            Me.Cursor = Cursors.Default

        End Try

    End Sub


    ''' <summary>
    ''' Builds the key "Category_" plus the source category ID, e.g. ID 12 gives "Category_12", and
    ''' looks up the tree node in contentNodeList. When no node matches, TryGetValue leaves
    ''' treeNodeItem as Nothing. CreateNewVideoWithEditedChapters then still writes the database
    ''' record but skips the list view updates and the tree reload. The Finally block marks the
    ''' progress form complete and brings it forward whether or not creation succeeded.
    ''' </summary>
    Private Sub HandleVideoTranscodeComplete(ByVal sourceClkPkg As ClkPackage, ByVal tempVideoAndChapterData As ClkPackage, ByVal progressForm As frmDVRVideoTranscodingProgress)
        Dim treeNodeItem As TreeNode
        Dim nodeIndex As String

        treeNodeItem = Nothing

        Try

            nodeIndex = String.Format("Category_{0}", sourceClkPkg.CategoryID.ToString)

            Me.contentNodeList.TryGetValue(nodeIndex, treeNodeItem)

            Me.CreateNewVideoWithEditedChapters(sourceClkPkg, tempVideoAndChapterData, treeNodeItem, progressForm)


        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{ECB2398C-A518-463A-8A3B-B2BC100EFC2F}")
        Finally
            ' Done in Finally so the progress form leaves its running state even when creating the
            ' new record threw.
            If (Not progressForm Is Nothing) Then
                progressForm.HasImportCompleted = True
                progressForm.TopLevel = True
                progressForm.UpdateUIControls()
                progressForm.Activate()
                Application.DoEvents()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Treats the first chapter of the transcoded output as the merged video and uses its subtitle
    ''' path when present. It hands both to FinalizeVideoMergingProcess together with the source's
    ''' original chapter list. If the output has no chapters, FirstOrDefault returns Nothing and
    ''' reading Path throws; that exception is caught and logged.
    ''' </summary>
    Private Sub HandleVideoTranscodeCompleteForAllChaptersVideoMerging(ByVal sourceClkPkg As ClkPackage, ByVal tempVideoAndChapterData As ClkPackage, ByVal progressForm As frmDVRVideoTranscodingProgress)
        Dim subtitleFilePath As String = Nothing
        Dim videoPath As String = Nothing
        Try
            Dim objChapter As ClkPackage.Chapter = tempVideoAndChapterData.Chapters.FirstOrDefault
            videoPath = objChapter.Path
            If (Not objChapter.SubtitleFile Is Nothing) Then
                subtitleFilePath = objChapter.SubtitleFile.Path
            End If
            FinalizeVideoMergingProcess(sourceClkPkg, videoPath, sourceClkPkg.Chapters, subtitleFilePath, progressForm)

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{317FE6FB-7453-40D1-8705-4D77EC56942D}")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the download failure with the exception message and a pointer to the log in a modal
    ''' box captioned with the form title, then logs the full exception.
    ''' </summary>
    Private Sub HandleVideoDownloadError(ByVal videoDownloadErr As Exception)
        Dim errMsg As String = String.Format("Failed to download the video. The video merging/editing operation failed.{0}" & vbCrLf & "Error: {1}{2}{3}" & vbCrLf & "Please refer to the log file for more details.", vbCr, videoDownloadErr.Message, vbCr, vbCr)

        MsgBox(errMsg, MsgBoxStyle.Exclamation, Me.Text)

        Log.LoggerManager(Of GeneralLogger).RecordMessage(videoDownloadErr, "Video download failed during video merging/editing operation.", "{EA273A4D-0361-4CCE-86EC-21784CD7101C}")
    End Sub

    ''' <summary>
    ''' Same message-and-log sequence as HandleVideoDownloadError, worded for the subtitle editor.
    ''' </summary>
    Private Sub HandleVideoDownloadErrorForSubtitleEditor(ByVal videoDownloadErr As Exception)
        Dim errMsg As String = String.Format("Failed to download the video. The subtitle editor failed.{0}" & vbCrLf & "Error: {1}{2}{3}" & vbCrLf & "Please refer to the log file for more details.", vbCr, videoDownloadErr.Message, vbCr, vbCr)

        MsgBox(errMsg, MsgBoxStyle.Exclamation, Me.Text)

        Log.LoggerManager(Of GeneralLogger).RecordMessage(videoDownloadErr, "Video download failed during subtitle editor operation.", "{EC5C7671-71F5-4615-AC88-C87DA919BF89}")
    End Sub
    ''' <summary>
    ''' Any exception from the editing process is logged here and not propagated to whoever raised
    ''' the download-complete notification.
    ''' </summary>
    Private Sub HandleVideoDownloadCompleteForVideoEditing(ByVal sourceClkPkg As ClkPackage, ByVal loadedFilePaths As List(Of String), ByVal chapterIdList As List(Of Integer), ByVal progressForm As frmDVRVideoTranscodingProgress)
        Try

            ExecuteVideoEditingProcess(sourceClkPkg, loadedFilePaths, chapterIdList, progressForm)

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{059F8D35-E2BC-4FE0-8A0B-D5073A5E9258}")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the editing wrapper above, but for merging.
    ''' </summary>
    Private Sub HandleVideoDownloadCompleteForVideoMerging(ByVal sourceClkPkg As ClkPackage, ByVal loadedFilePaths As List(Of String), ByVal chapterIdList As List(Of Integer), ByVal progressForm As frmDVRVideoTranscodingProgress)
        Try

            ExecuteVideoMergingProcess(sourceClkPkg, loadedFilePaths, chapterIdList, progressForm)

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{81901CA0-9D9E-49AA-8C3F-72A7EB11FDB7}")
        End Try
    End Sub

    ''' <summary>
    ''' The progress form is closed first because the subtitle editor takes over from here. Only the
    ''' first downloaded path and the first chapter ID are used. For example, "dir\download.mp4"
    ''' with chapter ID 42 becomes "dir\42.mp4" before the editor starts.
    ''' </summary>
    Private Sub HandleVideoDownloadCompleteForSubtitleEditor(ByVal sourceClkPkg As ClkPackage, ByVal loadedFilePaths As List(Of String), ByVal chapterIdList As List(Of Integer), ByVal progressForm As frmDVRVideoTranscodingProgress)
        Try

            If (Not progressForm Is Nothing) Then
                progressForm.Close()
                progressForm = Nothing
            End If

            If (loadedFilePaths Is Nothing) Then
                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "The downloaded video file path is unknown.", "{6E8B6C94-65E1-40F5-ADED-D52C9AE640B0}")
                Return
            End If

            'Video file must be renamed to match the chapter ID so that it can be associated with the correct chapter
            'if the user only chooses to edit a subset of chapter via subtitle editor
            Dim newFilePath = Path.Combine(Path.GetDirectoryName(loadedFilePaths(0)), String.Format("{0}.mp4", chapterIdList(0)))
            ' File.Move throws if the target name already exists. The catch below then logs the
            ' error and the subtitle editor is not started.
            File.Move(loadedFilePaths(0), newFilePath)

            ctrlSubtitleEditor.StartProcess(chapterIdList(0), newFilePath)

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{C8420F96-E59C-4B7C-847F-40A528ECA5B9}")
        End Try
    End Sub

    ''' <summary>
    ''' Displays the transcoder's message as given; no cleanup happens here.
    ''' </summary>
    Private Sub HandleVideoTranscodeError(ByVal videoTranscodeErr As String)
        'Notify the error to user

        MsgBox(videoTranscodeErr, MsgBoxStyle.Exclamation, Me.Text)
    End Sub

    ''' <summary>
    ''' Returns the new record's ID, despite the variable name resCategoryID. It returns 0 when the
    ''' temp data is null, when the insert leaves a non-positive ID, or when an exception occurs.
    ''' The record is inserted first and then filled according to the source type. Video gets
    ''' chapters, subtitles and resources; audio gets chapters only. For any other type, only the
    ''' bare record is written.
    ''' </summary>
    Private Function CreateNewVideoWithEditedChapters(ByVal sourceClkPkg As ClkPackage, ByVal tempVideoAndChapterData As ClkPackage, ByVal parentNode As TreeNode, ByVal progressForm As frmDVRVideoTranscodingProgress) As Integer
        Dim resCategoryID As Integer = 0
        Dim newClkPkg As ClkPackage = Nothing
        Dim chapterList As List(Of ListViewItem)
        Dim resList As List(Of ClkPackage.Resource)
        Dim directLibraryDataSource As DirectLibraryDataSource = Nothing
        Dim isSourceRecordNodeSelected As Boolean = False

        Try

            If (tempVideoAndChapterData Is Nothing) Then Return resCategoryID

            'Create a new clk pkg according to the temp video data and assign the appropriate category ID to it
            newClkPkg = CreateNewClkPkg(sourceClkPkg, tempVideoAndChapterData)

            directLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()

            'Insert this new video into the database
            Using dbWriter As New CvdbWriter(LibraryDatabasePath)
                dbWriter.BinaryDataPath = DataPath
                dbWriter.AddRecordToLibrary(newClkPkg, directLibraryDataSource.RawData)
            End Using

            ' An ID of 0 or less is treated as a failed insert: nothing further is added and 0 is
            ' returned.
            If (newClkPkg.ID > 0) Then

                resCategoryID = newClkPkg.ID

                'Duplicate video chapters (if any)
                Dim chapterDataFilePaths As New List(Of String)
                Dim chapterTitles As New List(Of String)
                Dim statusMsg As String = String.Empty
                If (sourceClkPkg.Package_Type = ClkPackage.ObjectType.Video) Then
                    Dim hasVideoSubtitle As Boolean = False
                    ' Sized to the chapter count and indexed by chapter Number - 1, so numbers are
                    ' expected to run from 1 to Count. With 3 chapters the slots are 0 to 2, and
                    ' chapter 2's subtitle lands in slot 1. Slots for chapters without subtitles
                    ' stay Nothing. A number outside that range throws and ends the method through
                    ' the outer catch.
                    Dim chapterSubtitleFilePaths(tempVideoAndChapterData.Chapters.Count - 1) As String

                    For Each tempChapter In tempVideoAndChapterData.Chapters
                        chapterDataFilePaths.Add(tempChapter.Path)
                        chapterTitles.Add(tempChapter.Title)
                        If (Not tempChapter.SubtitleFile Is Nothing) Then
                            If (Not String.IsNullOrEmpty(tempChapter.SubtitleFile.Path)) Then
                                chapterSubtitleFilePaths(tempChapter.Number - 1) = tempChapter.SubtitleFile.Path
                                hasVideoSubtitle = True
                            End If
                        End If
                    Next

                    'Add video chapters into the database
                    chapterList = AddEditedVideoChapters(newClkPkg.ID, chapterDataFilePaths, chapterTitles, progressForm)
                    ' The visible lists are updated only if the category node exists and the
                    ' currently selected tree node is the source record. This keeps items from
                    ' being added to lists that show some other record.
                    isSourceRecordNodeSelected = HasSourceRecordNodeSelected(sourceClkPkg.ID, libraryTreeView.SelectedNode)

                    If (Not chapterList Is Nothing) _
                        AndAlso (Not parentNode Is Nothing) _
                        AndAlso isSourceRecordNodeSelected Then

                        ' Each added chapter clears the selection and repaints the form
                        ' immediately, so items appear one by one.
                        For Each addedItem In chapterList
                            chaptersListView.Items.Add(addedItem)
                            chaptersListView.SelectedItems.Clear()
                            lblAddChapter.Visible = False
                            Me.Refresh()
                        Next
                    End If

                    'Update subtitle file for each chapter item (if any)
                    If (hasVideoSubtitle) Then
                        ' The array keeps its chapter-position alignment, so each subtitle path
                        ' pairs with the chapter at the same position.
                        UpdateChapterSubtitle(newClkPkg.ID, chapterSubtitleFilePaths, False)
                    End If

                    'Copy the resource files (presentations, attachment files, manual documents) to the video clk pkg
                    resList = DuplicateVideoResourceFiles(newClkPkg, sourceClkPkg, directLibraryDataSource)

                    'Add duplicated resource files (if any)
                    If (Not resList Is Nothing) _
                        AndAlso (Not parentNode Is Nothing) _
                        AndAlso isSourceRecordNodeSelected Then

                        For Each resItem In resList
                            AddResourceToListView(videoResourcesListView, resItem.ID, resItem.Title, resItem.Extension)
                        Next
                    End If

                    statusMsg = "The video has been successfully imported into library."
                ElseIf (sourceClkPkg.Package_Type = ClkPackage.ObjectType.Audio) Then
                    'Collect audio data
                    For Each tempAudio In tempVideoAndChapterData.Audios
                        chapterDataFilePaths.Add(tempAudio.Path)
                        chapterTitles.Add(tempAudio.Title)
                    Next

                    'Add audio chapters into the database
                    Dim audioList As List(Of ListViewItem) = AddEditedAudioChapters(newClkPkg.ID, chapterDataFilePaths, chapterTitles, progressForm)
                    ' Same selection check as the video branch, evaluated after the audio chapters
                    ' are stored.
                    isSourceRecordNodeSelected = HasSourceRecordNodeSelected(sourceClkPkg.ID, libraryTreeView.SelectedNode)

                    If (Not audioList Is Nothing) _
                      AndAlso (Not parentNode Is Nothing) _
                      AndAlso (isSourceRecordNodeSelected) Then

                        Me.audioAddChapterLabel.Visible = False
                        For Each addedItem In audioList
                            audioChaptersListView.Items.Add(addedItem)
                            audioChaptersListView.SelectedItems.Clear()
                            Me.Refresh()
                        Next

                    End If

                    statusMsg = "The audio has been successfully imported into library."
                End If

                ' The message is sent even when the package type was neither video nor audio.
                If Not progressForm Is Nothing Then
                    progressForm.UpdateMessage(statusMsg)
                End If

                ' ReloadItems is queued through UiInvokeExtension.Dispatch instead of being called
                ' inline, and only when the category node was found.
                If (Not parentNode Is Nothing) Then
                    Me.libraryTreeView.Focus()
                    Dim ui = New Action(AddressOf Me.ReloadItems)
                    UiInvokeExtension.Dispatch(ui)
                End If
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{4E9D6BFD-FF0B-4113-ABC8-D63C15CCBB1C}")
        End Try

        Return resCategoryID
    End Function

    ''' <summary>
    ''' The title and duration come from the transcoded output; all other metadata, including tags
    ''' and protection values, comes from the source. The direct and HTML links are cleared, and
    ''' HomeStatus becomes 1 for a synchronized source, otherwise 0. On an exception, the partly
    ''' filled package is still returned.
    ''' </summary>
    Private Function CreateNewClkPkg(ByVal sourceClkPkg As ClkPackage, ByVal tempVideoAndChapterData As ClkPackage) As ClkPackage
        Dim clkPkg As ClkPackage = Nothing

        Try

            clkPkg = New ClkPackage

            clkPkg.Title = tempVideoAndChapterData.Title

            clkPkg.SeriesID = sourceClkPkg.SeriesID
            clkPkg.Series = sourceClkPkg.Series
            ' Appends the source tags to the new package's own Tags list rather than assigning the
            ' source list.
            clkPkg.Tags.AddRange(sourceClkPkg.Tags)

            clkPkg.CategoryID = sourceClkPkg.CategoryID
            clkPkg.Category = sourceClkPkg.Category

            clkPkg.HomeDirectLink = String.Empty
            clkPkg.HomeHtmlLink = String.Empty
            If (sourceClkPkg.Synchronized) Then
                clkPkg.HomeStatus = 1
            Else
                clkPkg.HomeStatus = 0
            End If

            clkPkg.Package_Type = sourceClkPkg.Package_Type
            clkPkg.Duration = tempVideoAndChapterData.Duration

            clkPkg.Year = sourceClkPkg.Year
            clkPkg.Producer = sourceClkPkg.Producer
            clkPkg.Identifier = sourceClkPkg.Identifier
            clkPkg.Distributor = sourceClkPkg.Distributor
            clkPkg.Description = sourceClkPkg.Description

            clkPkg.IntendedAudienceValue = sourceClkPkg.IntendedAudienceValue
            clkPkg.AudienceRatingID = sourceClkPkg.AudienceRatingID
            clkPkg.Publisher = sourceClkPkg.Publisher
            clkPkg.Source = sourceClkPkg.Source
            clkPkg.GradeLevel = sourceClkPkg.GradeLevel

            clkPkg.PermissionValue = sourceClkPkg.PermissionValue
            clkPkg.Attributes = sourceClkPkg.Attributes
            clkPkg.ProtectedKey = sourceClkPkg.ProtectedKey
            clkPkg.ProtectedValue = sourceClkPkg.ProtectedValue
            clkPkg.IsExportable = sourceClkPkg.IsExportable

            'Copy the cover image from the source clk pkg to the new one if it still exists
            If (Not sourceClkPkg.CoverImage Is Nothing) _
                AndAlso (Not String.IsNullOrEmpty(sourceClkPkg.CoverImage.Path)) Then

                Try
                    If (File.Exists(sourceClkPkg.CoverImage.Path)) Then

                        If (clkPkg.CoverImage Is Nothing) Then
                            clkPkg.CoverImage = New ClkPackage.AttachedFile
                        End If

                        clkPkg.CoverImage.Path = sourceClkPkg.CoverImage.Path
                    End If

                Catch ex As Exception
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{5724DA72-BA5D-44E1-AF4B-593EA337BFA8}")
                End Try

            End If

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{590BFCFC-EA40-476A-AA3E-78D85570C6A0}")
        End Try

        Return clkPkg
    End Function
End Class
