' Part of the library's main form: it builds the embedded video player and a hidden audio player,
' and it approves or blocks each clip change in the player depending on whether the next clip's
' file can be played. It also keeps the chapter list in step with the player. It starts the
' subtitle editor for the selected chapter, looking for a video in this order: a temp copy in the
' shared application-data folder, the library chapter file, the local cache, and finally an online
' download. The rest shows and closes the splash page, sets menu visibility and enablement when
' menus open, limits edited labels to 255 characters, and imports a shared package into the
' library tree. Most handlers catch and log their exceptions, so UI events do not pass failures
' on.
#Region " Imports "

Imports System.IO
Imports System.Threading

Imports ElvaRia
Imports ElvaRia.Exceptions
Imports ElvaRia.AccessManager
Imports ElvaRia.VideoStitcher
Imports ElvaRia.XmlSerialize
Imports ElvaRia.Upload.Manager
Imports ElvaRia.Library.Components
Imports ElvaRia.Publisher.LiteDataStore
Imports ElvaRia.ErrorDialogs
Imports ElvaRia.Components.CommonFolder

Imports FenviNor.Log

#End Region

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form

#Region " Methods "

#Region " Initialization Method "

    ''' <summary>
    ''' Builds the embedded player at (680,16), size 328x320, and hooks SelectedClipChanging so that
    ''' every clip switch goes through OnEmbeddedMediaPlayerSelectedChipChanging. It then creates
    ''' the ActiveX audio player with the same bounds and TabIndex 24, but disabled and hidden, so
    ''' the embedded player is the one that shows.
    ''' </summary>
    Public Sub InitializeMediaPlayer()

        Me.embeddedMediaPlayer = New PlayerComponent.SeamlessPlayerWithController()
        Me.embeddedMediaPlayer.PlayerRenderPanel.BackColor = Color.Black
        Me.embeddedMediaPlayer.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.embeddedMediaPlayer.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.embeddedMediaPlayer.Location = New System.Drawing.Point(680, 16)
        Me.embeddedMediaPlayer.Name = "embeddedMediaPlayer"
        Me.embeddedMediaPlayer.Size = New System.Drawing.Size(328, 320)
        Me.embeddedMediaPlayer.TabIndex = 24
        ' The cast to IVideoView reaches the data model, whose SelectedClipChanging event lets the
        ' handler set ContinueChanging on the event args.
        AddHandler CType(embeddedMediaPlayer, PlayerComponent.IVideoView).DataController.DataModel.SelectedClipChanging, AddressOf OnEmbeddedMediaPlayerSelectedChipChanging
        Me.Controls.Add(CType(Me.embeddedMediaPlayer, System.Windows.Forms.Control))

        Me.audioPlayer = New AxMediaPlayer.AxMediaPlayer()
        ' BeginInit starts ActiveX initialization, which EndInit completes after the control has
        ' been added to Controls; ContainingControl and the other properties are set inside this
        ' block.
        CType(Me.audioPlayer, System.ComponentModel.ISupportInitialize).BeginInit()

        ' SuspendLayout pairs with the ResumeLayout at the end, so adding the audio player does
        ' not trigger layout passes part way through setup.
        Me.SuspendLayout()
        Me.audioPlayer.ContainingControl = Me
        Me.audioPlayer.Name = "audioPlayer"
        Me.audioPlayer.Location = New System.Drawing.Point(680, 16)
        Me.audioPlayer.Size = New System.Drawing.Size(328, 320)
        Me.audioPlayer.TabIndex = 24
        Me.audioPlayer.Enabled = False
        Me.audioPlayer.Visible = False
        Me.Controls.Add(CType(Me.audioPlayer, System.Windows.Forms.Control))

        '********************************************************************
        '       The mediaplayer component Control object should be
        'created and added to the forms control collection just after
        'InitializeComponent call and before form.Render call in order
        'to ensure it has been created when the form is drawn.
        '********************************************************************

        CType(Me.audioPlayer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout()

    End Sub

    ''' <summary>
    ''' Decides whether the player may move to e.NextClipIndex. ContinueChanging becomes True only
    ''' when the sender is a VideoModel with an IDataSourceProvider, the index is in range and the
    ''' target file is ready; every other path that reaches the end sets it False. An exception is
    ''' logged and leaves ContinueChanging unchanged.
    ''' </summary>
    Private Sub OnEmbeddedMediaPlayerSelectedChipChanging _
          (ByVal sender As Object, ByVal e As PlayerComponent.SelectedClipChangingEventArgs)

        Try
            ' Returning here does not set ContinueChanging, so the value already in the event args
            ' stands.
            If sender Is Nothing Or e Is Nothing Then Return

            If TypeOf sender Is PlayerComponent.Model.VideoModel Then
                Dim videoModel As PlayerComponent.Model.VideoModel = CType(sender, PlayerComponent.Model.VideoModel)
                Dim sourceProvider As PlayerComponent.IDataSourceProvider

                ' The provider is used only when it implements IDataSourceProvider; otherwise
                ' control falls through to the denial at the end.
                If videoModel.DataProvider IsNot Nothing AndAlso TypeOf (videoModel.DataProvider) Is PlayerComponent.IDataSourceProvider Then
                    sourceProvider = videoModel.DataProvider

                    ' Range check: with 3 entries, only indices 0 to 2 proceed; -1 or 3 go to the
                    ' denial at the end.
                    If e.NextClipIndex >= 0 AndAlso e.NextClipIndex < sourceProvider.DataList.Count Then
                        Dim canPlay As Boolean = False
                        Dim fileDataPath As String = Nothing

                        ' Chapter entries can have their file prepared on demand. PrepareFile runs
                        ' only when FileReady is False, and FileReady is read again afterwards, so
                        ' a failed preparation gives canPlay False. The assignment inside the If
                        ' is replaced by the one after it.
                        If TypeOf (sourceProvider.DataList(e.NextClipIndex)) Is ChapterDataEntry Then
                            Dim chapEntry As ChapterDataEntry = CType(sourceProvider.DataList(e.NextClipIndex), ChapterDataEntry)

                            If Not chapEntry.FileReady Then
                                chapEntry.PrepareFile()
                                canPlay = chapEntry.FileReady
                            End If

                            canPlay = chapEntry.FileReady
                            fileDataPath = chapEntry.DataPath
                        Else
                            ' Other entries can play only when DataPath is not empty and the file
                            ' exists on disk.
                            Dim entry As PlayerComponent.Model.DataEntry = sourceProvider.DataList(e.NextClipIndex)

                            If Not String.IsNullOrEmpty(entry.DataPath) AndAlso System.IO.File.Exists(entry.DataPath) Then
                                canPlay = True
                                fileDataPath = entry.DataPath
                            End If

                        End If

                        ' The prerequisite check runs only for playable clips. If it throws,
                        ' StopChecking is set to True and canPlay is left as it was, so a failed
                        ' check does not block the change.
                        If canPlay Then
                            ' Check whether the prerequisite software/driver for MP4 streaming is installed.
                            ' This needs to be checked on selected Chapter change event,
                            ' otherwise, if either of theses components not in place, the player will show Yellow screen only.
                            Try
                                PlayerMp4PrerequisiteChecker.Check(fileDataPath)
                            Catch ex As Exception
                                PlayerMp4PrerequisiteChecker.StopChecking = True
                            End Try
                        End If

                        ' We are in side a model's event. This will invoke player's rendering when we intend to change.
                        ' Instead of applying set on rendering being done with much dependency, we reading directly here.
                        Try
                            ' This block runs before the decision is written, so the list
                            ' selection moves to NextClipIndex even when canPlay is False. The
                            ' Count check guards the index. BeginUpdate and EndUpdate batch the
                            ' clear and the add into one repaint. Errors here are logged and do
                            ' not change the outcome.
                            If chaptersListView IsNot Nothing Then
                                If chaptersListView.Items.Count > e.NextClipIndex Then
                                    chaptersListView.BeginUpdate()
                                    chaptersListView.SelectedIndices.Clear()
                                    chaptersListView.SelectedIndices.Add(e.NextClipIndex)
                                    chaptersListView.Items(e.NextClipIndex).EnsureVisible()
                                    chaptersListView.EndUpdate()
                                    chaptersListView.Invalidate()
                                End If
                            End If
                        Catch ex As Exception
                            GeneralLog.RecordMessage(ex, Nothing, "{1194A513-A4B9-4077-BA9E-D5C078431B02}")
                        End Try

                        ' This is the final decision for an in-range index; the Return skips the
                        ' default denial below.
                        e.ContinueChanging = canPlay
                        Return

                    End If

                End If

            End If

            ' Reached when the sender is not a VideoModel, the provider is missing or of the wrong
            ' type, or the index is out of range.
            e.ContinueChanging = False

        Catch ex As Exception
            GeneralLog.RecordMessage(ex, Nothing, "{AED64023-E6D9-4282-A127-0E0A54C6E151}")
        End Try

    End Sub

    ''' <summary>
    ''' If construction fails, the error is logged and ctrlSubtitleEditor stays Nothing, which
    ''' OnStartEditSubtitle treats as the editor being unavailable. ThreadAbortException is rethrown
    ''' so that a thread abort is not logged and swallowed.
    ''' </summary>
    Private Sub InitializeSubtitleEditorComponents()
        Try
            Me.ctrlSubtitleEditor = New SubtitleManagerController()
        Catch tae As ThreadAbortException
            Throw tae
        Catch ex As Exception
            GeneralLog.RecordMessage(ex, "Error occurred while InitializeSubtitleEditorComponents.", "{6A672D81-C94C-40D6-911B-F76AE1386888}")
        End Try
    End Sub

    ''' <summary>
    ''' Needs a selected tree node and at least one selected chapter; without them, SelectedNode or
    ''' SelectedItems(0) throws and the outer Catch logs it. A CLK tag starts the editor from the
    ''' package. Numeric tags try, in order, the temp copy, the library chapter file, the local
    ''' cache, and finally an online download.
    ''' </summary>
    Private Sub OnStartEditSubtitle(ByVal sender As Object, ByVal e As EventArgs) Handles EditSubtitlesMenuItem.Click
        Dim currentChapterId As Integer = 0
        Dim currentItemId As Integer = 0
        Dim currentItemClk As FenviNor.ClkPackage = Nothing
        Dim chapterTempVideoFiles As IEnumerable(Of String) = Nothing

        Try

            ' Does nothing at all when the controller is missing or reports EnvironmentSuitable as
            ' False.
            If Not (Me.ctrlSubtitleEditor Is Nothing OrElse Not Me.ctrlSubtitleEditor.EnvironmentSuitable) Then
                ' A CLK tag marks a shared package, so the editor opens from the package BaseUrl
                ' and the chapter Checksum instead of numeric IDs.
                If TypeOf libraryTreeView.SelectedNode.Tag Is CLK Then
                    Dim baseUrl As String = CType(libraryTreeView.SelectedNode.Tag, CLK).BaseUrl
                    Dim chapterChecksum As String = CType(chaptersListView.SelectedItems(0).Tag, CLKChapter).Checksum
                    Me.ctrlSubtitleEditor.StartProcess(baseUrl, chapterChecksum)
                Else
                    ' Library nodes hold the numeric record ID in Tag. A non-numeric tag makes
                    ' CInt throw, which the outer Catch logs; IDs of zero or below are rejected
                    ' with a message.
                    currentItemId = CInt(libraryTreeView.SelectedNode.Tag)

                    If currentItemId <= 0 Then
                        MessageBox.Show(Me, "Unable to edit the subtitle due to invalid video ID. " _
                                            & "Please select a video and try again.", Me.DefaultApplicationTitle, MessageBoxButtons.OK)

                        Return
                    End If

                    currentChapterId = CInt(chaptersListView.SelectedItems(0).Tag)

                    If currentChapterId <= 0 Then
                        MessageBox.Show(Me, "Unable to edit the subtitle due to invalid chapter ID. Please select a video and try again.", Me.DefaultApplicationTitle, MessageBoxButtons.OK)
                        Return
                    End If

                    Dim videoTempFile As String = Nothing
                    ' The same folder is cleared by CleanUpSubtitleEditorTempVideos and is the
                    ' download destination below, so downloaded or moved chapter videos end up
                    ' where this lookup searches next time.
                    Dim videoTempFolder As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), SUBTITLE_EDITOR_VIDEO_TEMP_DIR_PATH)

                    If System.IO.Directory.Exists(videoTempFolder) Then
                        ' The pattern is the chapter ID followed by any extension: chapter 42
                        ' matches "42.mp4" but not "142.mp4". FirstOrDefault takes the first file
                        ' the enumeration returns.
                        Dim searchPattern As String = String.Format("{0}.*", currentChapterId)
                        chapterTempVideoFiles = System.IO.Directory.EnumerateFiles(videoTempFolder, searchPattern, System.IO.SearchOption.TopDirectoryOnly)

                        If chapterTempVideoFiles IsNot Nothing AndAlso chapterTempVideoFiles.Any() Then
                            videoTempFile = chapterTempVideoFiles.FirstOrDefault()
                        End If

                    End If

                    If Not String.IsNullOrEmpty(videoTempFile) Then ' We found a temp video file for the chapter, load the local copy
                        Me.ctrlSubtitleEditor.StartProcess(currentChapterId, videoTempFile)
                    Else ' We didn't find any video files for the chapter copy
                        ' No temp copy exists, so the package details for the record are loaded;
                        ' Nothing means they could not be loaded.
                        currentItemClk = LoadClkPackageData(currentItemId)

                        If currentItemClk Is Nothing Then
                            MessageBox.Show(Me, "Unable to edit the subtitle due to failure of loading video details. Please select a video and try again.", Me.DefaultApplicationTitle, MessageBoxButtons.OK)
                            Return
                        End If

                        'check if the chapter file is correct. Usually, the chapter file is deleted accidentally.
                        Dim existingChapterFilePath As String = Nothing
                        ' existingChapterFilePath is passed in here and then used below as the
                        ' chapter's path, so this call is relied on to fill it. When the file is
                        ' present, the editor is started with just the chapter ID.
                        If Not IsChapterFileDeleted(currentItemClk, currentChapterId, existingChapterFilePath) Then
                            Me.ctrlSubtitleEditor.StartProcess(currentChapterId)
                        Else
                            'No video file is loaded. So download it from online.
                            Dim downloadForm As DigitalVideoRecorder.frmDVRVideoTranscodingProgress = Nothing
                            Dim chapterFilePaths As New List(Of String)
                            chapterFilePaths.Add(existingChapterFilePath)
                            ' A result of Nothing, or a count different from the one-element path
                            ' list, means the chapter is not in the local cache and leads to the
                            ' download prompt; otherwise the cache branch runs.
                            Dim selectedChapterIds As List(Of String) = GetChapterLocalCacheFiles(chapterFilePaths)
                            If (selectedChapterIds Is Nothing OrElse selectedChapterIds.Count <> chapterFilePaths.Count) Then
                                Dim message As String = String.Format("The selection chapter is missing from your local repository.{0}{0}Would you like to download it from ElvaRia Online in order to proceed with subtitle editing?", Environment.NewLine)
                                ' The default button is No (Button2), so pressing Enter declines
                                ' the download.
                                If MessageBox.Show(Me, message, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                                    Dim downloadlinks As List(Of String) = Nothing
                                    downloadlinks = GetChapterFileDownloadLinks(currentItemClk, chapterFilePaths)
                                    ' There must be exactly one download link per chapter path,
                                    ' which here means one.
                                    If downloadlinks Is Nothing OrElse downloadlinks.Count <> chapterFilePaths.Count Then
                                        MessageBox.Show(Me, "The selected chapter has missing online download link. The subtitle editor failed.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                        Return
                                    Else
                                        ' The progress form is shown modelessly and handed to the
                                        ' downloader. StartDownloading writes into the temp
                                        ' folder, and the two handlers deal with completion or
                                        ' error, so this method does not start the editor on this
                                        ' path.
                                        downloadForm = New DigitalVideoRecorder.frmDVRVideoTranscodingProgress(currentItemClk.Title, True)
                                        downloadForm.ResetUIControls(False)
                                        downloadForm.Show()

                                        Dim downloader As AsyncVideoDownloader
                                        Dim tobeDownloadChapterIds As New List(Of Integer)
                                        tobeDownloadChapterIds.Add(currentChapterId)
                                        downloader = New AsyncVideoDownloader(currentItemClk, downloadlinks, tobeDownloadChapterIds, Me.CurrentProxy, downloadForm)
                                        AddHandler downloader.DownloadError, AddressOf Me.HandleVideoDownloadErrorForSubtitleEditor
                                        AddHandler downloader.DownloadCompleted, AddressOf Me.HandleVideoDownloadCompleteForSubtitleEditor
                                        downloader.StartDownloading(videoTempFolder)
                                    End If
                                Else
                                    MessageBox.Show(Me, "No video file is loaded. The subtitle editor failed to load video.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                    Return
                                End If
                            Else
                                'Chapter file is deleted accidentally. So use the chapter file in the local cache.
                                Dim selectedChapterFiles As List(Of String) = LoadSelectedChaptersFromLocalCache(videoTempFolder, selectedChapterIds, Nothing)
                                ' If no cached files come back, nothing happens and no message is
                                ' shown. The first cached file is moved, not copied, into the temp
                                ' folder as the chapter ID plus ".mp4" (chapter 42 becomes
                                ' "42.mp4"), so the next click finds it through the temp-folder
                                ' search.
                                If selectedChapterFiles IsNot Nothing Then
                                    videoTempFile = System.IO.Path.Combine(videoTempFolder, String.Format("{0}.mp4", currentChapterId))
                                    System.IO.File.Move(selectedChapterFiles(0), videoTempFile)
                                    If downloadForm IsNot Nothing Then
                                        downloadForm.Close()
                                        downloadForm = Nothing
                                    End If
                                    Me.ctrlSubtitleEditor.StartProcess(currentChapterId, videoTempFile)
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Catch tae As ThreadAbortException
            Throw tae
        Catch ex As Exception
            GeneralLog.RecordMessage(ex, "Error occurred while starting to edit subtitles.", "{F35B95BC-7695-4753-8FC0-B814285F67FF}")
        End Try

    End Sub

    ''' <summary>
    ''' Deletes every top-level file in the subtitle temp folder and leaves subfolders alone. Each
    ''' delete has its own Try, so a locked file is skipped silently and the rest are still removed.
    ''' </summary>
    Private Sub CleanUpSubtitleEditorTempVideos()

        Try
            Dim videoTempFolder As String = System.IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), SUBTITLE_EDITOR_VIDEO_TEMP_DIR_PATH)

            If System.IO.Directory.Exists(videoTempFolder) Then

                For Each curFilePath As String In System.IO.Directory.GetFiles(videoTempFolder)

                    Try
                        System.IO.File.Delete(curFilePath)
                    Catch ex As Exception

                    End Try

                Next

            End If

        Catch ex As Exception
            GeneralLog.RecordMessage(ex, "Error occurred while cleaning up the temp video files for subtitle editor.", "{19113035-08F7-463F-A36C-1C0A5DCD4A2E}")
        End Try

    End Sub

    ''' <summary>
    ''' Runs each time the Tools menu opens, so the 24/7 manager and home manager items follow the
    ''' current settings rather than the values at startup.
    ''' </summary>
    Private Sub SetConversionProfileVisibility(ByVal sender As Object, ByVal e As System.EventArgs) Handles toolsMenuItem.Popup
        Manager247MenuItem.Visible = ElvaRia.Settings.Default.Enable247Manager
        Me.ShowOrHideHomeManagerMenuItem()
    End Sub

    ''' <summary>
    ''' Gets the options form through GetLibraryChildForm, passing isLocalManager, and shows it with
    ''' ShowChildForm.
    ''' </summary>
    Private Sub miOptionsV2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles miOptionsV2.Click
        Dim optionsForm As Options.ConfigurationOptionForm = GetLibraryChildForm(Of Options.ConfigurationOptionForm)(Nothing, isLocalManager)
        ShowChildForm(optionsForm, True)
    End Sub

    ''' <summary>
    ''' Hides the start and stop server items and their separator when this is not a local manager;
    ''' this handler never shows them again.
    ''' </summary>
    Private Sub fileMenuItem_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles fileMenuItem.Popup
        If Not isLocalManager Then
            startServerMenuItem.Visible = False
            stopServerMenuItem.Visible = False
            separator3MenuItem.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' MakeTransparent works on a clone, which is then assigned back, so white pixels in the
    ''' subtitle icon become transparent. The PictureBox must already hold an image, or Clone
    ''' throws.
    ''' </summary>
    Private Sub SetupSubtitlePictureBox()
        formTooltip.SetToolTip(subtitlePictureBox, "Subtitles Available")
        Dim bmp As Bitmap = CType(subtitlePictureBox.Image.Clone(), Bitmap)
        bmp.MakeTransparent(Color.White)
        subtitlePictureBox.Image = bmp
    End Sub

#End Region

#Region " Splash Page Method "

    ''' <summary>
    ''' The splash page is always constructed, so CloseSplashScreen has something to close, but it
    ''' is shown only when the "-nosplash" argument is absent. Refresh paints it at once instead of
    ''' waiting for the message loop.
    ''' </summary>
    Private Sub CreateSplashScreen()
        Try
            iSplashPage = New SplashPage(isLocalManager)
            If Not CommandArgsHelper.HasArgument("-nosplash", True) Then
                iSplashPage.Show()
                iSplashPage.Refresh()
            End If

        Catch ex As Exception
            GeneralLog.RecordMessage(ex, Nothing, "{B367D7EF-0E60-4DE8-9342-2A3DB100BE6A}")
        End Try
    End Sub

    ''' <summary>
    ''' Closes, disposes and clears the reference; the Nothing check makes repeated calls do
    ''' nothing.
    ''' </summary>
    Private Sub CloseSplashScreen()
        Try
            If Me.iSplashPage IsNot Nothing Then
                Me.iSplashPage.Close()
                Me.iSplashPage.Dispose()
                Me.iSplashPage = Nothing
            End If

        Catch ex As Exception
            GeneralLog.RecordMessage(ex, Nothing, "{B401EFE7-697F-4ADB-863A-FFC2D9F6C039}")
        End Try
    End Sub

#End Region

#Region " Initialization Wizard "

    ''' <summary>
    ''' Starts the wizard executable from the application's own directory, and only if the file
    ''' exists. Any failure, including a failed process start, is ignored without a message.
    ''' </summary>
    Private Sub InitializeWizardMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles InitializeWizardMenuItem.Click
        Try
            Dim initializeWizard As String = "ElvaRia.Library.InitializeWizard.exe"
            initializeWizard = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath), initializeWizard)
            If System.IO.File.Exists(initializeWizard) Then
                System.Diagnostics.Process.Start(initializeWizard)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The setup wizard item is visible only on a local manager, checked each time the Help menu
    ''' opens.
    ''' </summary>
    Private Sub SetSetupWizardVisibility(ByVal sender As Object, ByVal e As System.EventArgs) Handles helpMenuItem.Popup
        InitializeWizardMenuItem.Visible = isLocalManager
    End Sub

#End Region

    ''' <summary>
    ''' The LDAP access manager item is visible only when both supportLDAP and the
    ''' EnableAccessManager setting are True.
    ''' </summary>
    Private Sub ShowOrHideAccessManagerMenuItem()
        If supportLDAP AndAlso ElvaRia.Settings.Default.EnableAccessManager Then
            ldapAccessManagerMenuItem.Visible = True
        Else
            ldapAccessManagerMenuItem.Visible = False
        End If
    End Sub

    Private Sub ShowOrHideHomeManagerMenuItem()
        homeMenuItem.Visible = ElvaRia.Settings.Default.EnableHomeManager
    End Sub

#Region " Legacy Config Audience Group Handling "

    ''' <summary>
    ''' Starts from GradeLevel and replaces it with the AudienceLevelUtils string when
    ''' IntendedAudienceValue is above zero; if that lookup throws, GradeLevel is kept. record must
    ''' not be Nothing, because GradeLevel is read outside the Try.
    ''' </summary>
    Public Shared Function GetAudienceGroupName(ByVal record As FenviNor.ICvdbRecord) As String
        Dim groupName As String = record.GradeLevel

        Try
            If record.IntendedAudienceValue > 0 Then
                groupName = AudienceLevelUtils.AudienceStringByIntended(record.IntendedAudienceValue)
            End If

        Catch ex As Exception
        End Try

        Return groupName
    End Function

#End Region

    ''' <summary>
    ''' Returns 0 when the box is missing, empty or not numeric, because TryParse sets its output to
    ''' 0 on failure: "17" gives 17, "abc" gives 0.
    ''' </summary>
    Private Function GetSelectedRecordId() As Integer
        Dim recordId As Integer = 0
        Try
            If txtSelectedRecordId IsNot Nothing AndAlso Not String.IsNullOrEmpty(txtSelectedRecordId.Text) Then
                Integer.TryParse(txtSelectedRecordId.Text, recordId)
            End If
        Catch ex As Exception
        End Try
        Return recordId
    End Function

    ''' <summary>
    ''' Parses the Tag of the first selected item as an integer. No selection, a Nothing tag,
    ''' non-numeric text, or a tag that CStr cannot convert (the exception is swallowed) all give 0.
    ''' </summary>
    Private Function GetFirstSelectedItemId(ByVal listViewControl As ListView) As Integer
        Dim recordId As Integer = 0
        Try
            If listViewControl IsNot Nothing AndAlso listViewControl.SelectedItems IsNot Nothing AndAlso listViewControl.SelectedItems.Count > 0 Then
                Dim firstSelectedItem As ListViewItem = listViewControl.SelectedItems(0)
                If firstSelectedItem.Tag IsNot Nothing Then
                    Integer.TryParse(CStr(firstSelectedItem.Tag), recordId)
                End If
            End If
        Catch ex As Exception
        End Try
        Return recordId
    End Function

    ''' <summary>
    ''' Returns Nothing when there is no event or e.Label is Nothing, which is how a cancelled or
    ''' unchanged edit is reported. Longer labels are cut to 255 characters: a 300-character label
    ''' becomes Remove(255, 45), leaving the first 255.
    ''' </summary>
    Private Function GetLabelContent(ByVal e As LabelEditEventArgs) As String
        If e Is Nothing OrElse e.Label Is Nothing Then
            Return Nothing
        Else
            Dim text As String = e.Label
            Try
                If text.Length > 255 Then
                    text = text.Remove(255, text.Length - 255)
                End If
            Catch ex As Exception
            End Try
            Return text
        End If
    End Function

    ''' <summary>
    ''' Same 255-character limit and Nothing handling as the list-view overload, applied to tree
    ''' node label edits.
    ''' </summary>
    Private Function GetLabelContent(ByVal e As NodeLabelEditEventArgs) As String
        If e Is Nothing OrElse e.Label Is Nothing Then
            Return Nothing
        Else
            Dim text As String = e.Label
            Try
                If text.Length > 255 Then
                    text = text.Remove(255, text.Length - 255)
                End If
            Catch ex As Exception
            End Try
            Return text
        End If
    End Function

#End Region

#Region " ListView Handling "

    ''' <summary>
    ''' Play, rename and subtitle editing need exactly one selected chapter, delete needs at least
    ''' one, and add is always enabled. Merging is disabled while browsing a CLK package and
    ''' otherwise needs two or more selected chapters.
    ''' </summary>
    Private Sub chaptersListViewContextMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles chaptersListViewContextMenu.Opening
        If chaptersListView.SelectedItems.Count = 1 Then
            PlayChapterMenuItem.Enabled = True
        Else
            PlayChapterMenuItem.Enabled = False
        End If

        AddChapterMenuItem.Enabled = True
        DeleteChapterMenuItem.Enabled = chaptersListView.SelectedItems.Count > 0
        RenameChapterMenuItem.Enabled = chaptersListView.SelectedItems.Count = 1

        EditSubtitlesMenuItem.Enabled = chaptersListView.SelectedItems.Count = 1

        If TypeOf Me._browsingObject Is CLK Then
            MergeChaptersMenuItem.Enabled = False
        Else
            Dim selectedItems As ListView.SelectedListViewItemCollection = chaptersListView.SelectedItems
            If selectedItems IsNot Nothing AndAlso selectedItems.Count < 2 Then
                MergeChaptersMenuItem.Enabled = False
            Else
                MergeChaptersMenuItem.Enabled = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Open, save and rename need exactly one selected resource, delete needs one or more, and add
    ''' is always enabled.
    ''' </summary>
    Private Sub ResourceListViewContextMenu_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles ResourceListViewContextMenu.Opening
        OpenResourceMenuItem.Enabled = videoResourcesListView.SelectedItems.Count = 1
        SaveResourceMenuItem.Enabled = videoResourcesListView.SelectedItems.Count = 1
        AddResourceMenuItem.Enabled = True
        DeleteResourceMenuItem.Enabled = videoResourcesListView.SelectedItems.Count > 0
        RenameResurceMenuItem.Enabled = videoResourcesListView.SelectedItems.Count = 1
    End Sub

#End Region

#Region " TreeView Handling "

    ''' <summary>
    ''' Exports the CLK on srcNode into the container whose ID is on destNode, loads the new
    ''' record's content and main info, adds its node, records the import on the source, and then
    ''' removes the source node. Returns True on success. It returns False if the CLK is Nothing or
    ''' after any exception, once the matching error dialog has been shown. The cursor is restored
    ''' in Finally.
    ''' </summary>
    Private Function ImportCLKToLibrary(ByVal srcNode As TreeNode, ByVal destNode As TreeNode, ByVal datasource As ElvaRia.Data.Local.DirectLibraryDataSource) As Boolean
        Dim objType As FenviNor.ClkPackage.ObjectType = FenviNor.ClkPackage.ObjectType.Video
        Dim srcClk As CLK = Nothing
        Dim destContainerId As Integer = 0
        Dim newRecordId As Integer = 0

        Try
            Cursor.Current = Cursors.WaitCursor
            srcClk = CType(srcNode.Tag, CLK)

            ' destNode.Tag must hold an integer container ID; otherwise CType throws and the
            ' generic error dialog is shown.
            destContainerId = CType(destNode.Tag, Integer)

            If srcClk Is Nothing Then Return False
            ' objType defaults to Video and changes only for audio. It chooses the content type to
            ' load, the type of node added, and the error caption.
            If srcClk.ObjectTypeValue = CLK.ObjectTypeID.Audio Then
                objType = FenviNor.ClkPackage.ObjectType.Audio
            End If

            ' Using disposes the exporter even when ExportToLibrary throws.
            Using exporter As New Controllers.ShareDataExporter(Nothing)
                newRecordId = exporter.ExportToLibrary(srcClk, destContainerId, datasource)
            End Using

            datasource.LoadRecordContent(newRecordId, objType)

            Dim newRecord As New FenviNor.CvdbRecord()
            datasource.LoadRecordMainInfo(newRecordId, newRecord)

            ' Add record into library
            Dim newContentNode As TreeNode = AddRecordNode(Me.contentNodeList, destNode, newRecordId, newRecord.Title, objType)
            ' By this point the record exists in the library, so a failure to update the import
            ' info is logged but does not fail the import.
            Try
                UpdateClkImportInfo(srcNode, srcClk, newRecordId)
            Catch ex As Exception
                GeneralLog.RecordMessage(ex, Nothing, "{A03436EF-C127-4258-A79D-209627434A6F}")
            End Try

            ' The source node is removed only when AddRecordNode returned a node. Its parent is
            ' collapsed first if this node was its only child, so the parent is not left expanded
            ' with nothing under it.
            If newContentNode IsNot Nothing Then
                If srcNode.Parent IsNot Nothing AndAlso srcNode.Parent.Nodes.Count = 1 Then
                    srcNode.Parent.Collapse()
                End If
                srcNode.Remove()
            End If

            Return True

        Catch unauthAccessException As UnauthorizedAccessException
            Dim message As String = String.Format("{1}{0}{0}Please ensure current user account has the required permission to perform this action.", Environment.NewLine, unauthAccessException.Message)
            Dim view As New ErrorDialogs.ErrorDialogForm(ErrorConfigs.IOErrorConfig.Code, ErrorConfigs.IOErrorConfig.Title, message, ErrorDialogs.ErrorDialogFormTypes.Critical, ErrorConfigs.IOErrorConfig.KnowledgeBaseURL, Me.DefaultApplicationTitle)
            view.ShowDialog()

        Catch ioException As System.IO.IOException

            Dim message As String = String.Format("{1}{0}{0}Please ensure the data path at '{2}' is accessible and the file is closed properly if it is being opened in another program and then try again.", Environment.NewLine, ioException.Message, DataPath)
            Dim view As New ErrorDialogs.ErrorDialogForm(ErrorConfigs.IOErrorConfig.Code, ErrorConfigs.IOErrorConfig.Title, message, ErrorDialogs.ErrorDialogFormTypes.Critical, ErrorConfigs.IOErrorConfig.KnowledgeBaseURL, Me.DefaultApplicationTitle)
            view.ShowDialog()

        Catch ex As Exception
            ' Only Audio and Video get a detailed caption; any other type shows "Unknown".
            Dim caption As String = "Unknown"
            Select Case objType
                Case FenviNor.ClkPackage.ObjectType.Audio
                    caption = String.Format("Failed to import audio into ElvaRia library. Details: {0}", ex.Message)

                Case FenviNor.ClkPackage.ObjectType.Image

                Case FenviNor.ClkPackage.ObjectType.PowerPointSlides

                Case FenviNor.ClkPackage.ObjectType.RelatedDocument

                Case FenviNor.ClkPackage.ObjectType.Video
                    caption = String.Format("Failed to import video into ElvaRia library. Details: {0}", ex.Message)

            End Select

            Dim view As New ErrorDialogs.ErrorDialogForm(ErrorConfigs.GenericErrorConfig.Code, ErrorConfigs.GenericErrorConfig.Title, caption, ErrorDialogs.ErrorDialogFormTypes.Snag, ErrorConfigs.GenericErrorConfig.KnowledgeBaseURL, Me.DefaultApplicationTitle)
            view.ShowDialog()

        Finally
            Cursor.Current = Cursors.Default

        End Try

        ' Reached only after one of the Catch blocks, since success returns True and a Nothing CLK
        ' returns False earlier.
        Return False
    End Function

    ''' <summary>
    ''' Takes an asset ID from the base URL. When the ID is above zero, it opens the CvLiteDataStore
    ''' in the URL's folder and deletes that asset; an ID of 0 does nothing. Errors are logged.
    ''' </summary>
    Private Sub DeleteAssetSubjectFromLocalStore(ByVal srcItemBaseUrl As String)
        Try
            Dim assetId As ULong = ParseTermUpdateAssetId(srcItemBaseUrl)

            If assetId > 0 Then
                Dim folderPath As String = Path.GetDirectoryName(srcItemBaseUrl)
                Dim prevLiteDataStore As New CvLiteDataStore(folderPath)
                prevLiteDataStore.DeleteAsset(assetId)
            End If
        Catch ex As Exception
            GeneralLog.RecordMessage(ex, Nothing, "{F0F56785-1661-497E-9E53-2E96B8749C8E}")
        End Try
    End Sub

    ''' <summary>
    ''' Clears the classic ContextMenu and assigns CLKContextMenuStrip to the tree, whichever node
    ''' is passed in.
    ''' </summary>
    Private Sub CreateSharedFolderContextMenu(ByVal snode As TreeNode)
        libraryTreeView.ContextMenu = Nothing
        libraryTreeView.ContextMenuStrip = CLKContextMenuStrip
    End Sub

#End Region

End Class
