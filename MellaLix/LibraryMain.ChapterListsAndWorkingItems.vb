Imports System.IO
Imports System.Threading
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Data.Local
Imports ElvaRia.PlayerComponent
Imports ElvaRia.Upload.Components
Imports ElvaRia.Library.DownloadService.Ui.Classic
Imports FenviNor
Imports FenviNor.Log

''' <summary>
''' Members the other pieces call: playing, adding and listing chapters, images and podcast
''' episodes, the status bar, and the working (shared folder) items.
''' </summary>
Partial Public Class LibraryMain

#Region "Status and notification bar"

    Private Sub ShowStatusbarLabel(ByVal message As String)
        centreStatusBarPanel.Text = message
    End Sub

    ''' <summary>
    ''' Creates the download-service UI: the record manager services, the notification page (shown in the
    ''' video details area) and the notification bar that toggles it. A failure leaves the bar empty.
    ''' </summary>
    Private Sub InitializeDownloadService()
        Try
            wpfUiServiceProvider = ElvaRia.Library.DownloadService.Ui.Logic.UiServiceProvider.CreateServices(Me)
            collectionSetViewController = New RecordItemCollectionSetViewController(wpfUiServiceProvider, videoDetailsGroupBox)
            collectionViewController = New RecordItemCollectionViewController(wpfUiServiceProvider, pnlNotificationBar, collectionSetViewController)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while initializing the download service.", "{3B9F5C21-7A44-4E0D-9C8B-1E6D2F4A7B30}")
        End Try
    End Sub

    ''' <summary>The download notification bar sits above the video details, as wide as they are.</summary>
    Private Sub ShowNotificationBar()
        pnlNotificationBar.Visible = True
        pnlNotificationBar.BringToFront()
    End Sub

#End Region

#Region "Library records"

    Private Function LoadClkPackageData(ByVal recordId As Integer) As ClkPackage
        Dim newPackage As ClkPackage = Nothing
        Try
            Dim ds As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
            newPackage = New ClkPackage()
            newPackage.ReadLibraryRecord(recordId, ds)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while loading the CLK package.", "{5C3A2E61-8E0B-4C52-9F1D-2B7A6E4D9C10}")
        End Try
        Return newPackage
    End Function

    ''' <summary>Appends a video node (image index 0) under the category node; the tag is the record ID.</summary>
    Private Function AddVideoNode(ByVal videoID As Integer, ByVal videoTitle As String, ByVal categoryNode As TreeNode) As TreeNode
        If categoryNode Is Nothing Then Return Nothing
        Dim videoNode As New TreeNode() With {.Text = videoTitle, .Tag = videoID, .ImageIndex = 0, .SelectedImageIndex = 0}
        categoryNode.Nodes.Add(videoNode)
        Return videoNode
    End Function

    ''' <summary>Shows the selected node's items again after a new item was added under it.</summary>
    Private Sub ReloadItems()
        Dim node As TreeNode = libraryTreeView.SelectedNode
        If node Is Nothing Then Return
        LibraryTreeView_AfterSelect(libraryTreeView, New TreeViewEventArgs(node, TreeViewAction.Unknown))
    End Sub

#End Region

#Region "Playing"

    ''' <summary>
    ''' Plays a chapter of the selected library record: the record's chapters are handed to the
    ''' player (LibraryVideoDataProvider) unless they are loaded already, then the clip whose
    ''' chapter has this ID is played.
    ''' </summary>
    Private Sub PlayVideo(ByVal chapterId As Integer)
        Dim videoview As IVideoView = Nothing
        Try
            If embeddedMediaPlayer Is Nothing Then Return
            embeddedMediaPlayer.Enabled = True
            embeddedMediaPlayer.Visible = True
            audioPlayer.Visible = False
            embeddedMediaPlayer.BringToFront()
            videoview = embeddedMediaPlayer
            If videoview.DataController Is Nothing Then Return

            Dim recordId As Integer
            If Not Integer.TryParse(txtSelectedRecordId.Text.Trim(), recordId) Then Return

            Cursor = Cursors.AppStarting
            Dim provider = TryCast(videoview.DataController.DataModel.DataProvider, LibraryVideoDataProvider)
            If provider Is Nothing OrElse provider.RecordInfo Is Nothing OrElse provider.RecordInfo.ID <> recordId Then
                StopVideoPlayer()
                provider = New LibraryVideoDataProvider(recordId, Me)
                videoview.DataController.LoadDataProvider(provider)
            End If

            For clipIndex As Integer = 0 To provider.DataList.Count - 1
                Dim entry = TryCast(provider.DataList(clipIndex), LibraryChapterDataEntry)
                If entry IsNot Nothing AndAlso entry.ChapterInfo.ID = chapterId Then
                    videoview.DataController.NavigateToClip(clipIndex)
                    videoview.DataController.Play()
                    Exit For
                End If
            Next
        Catch ex As Exception
            MsgBox(String.Format("ElvaRia Publisher cannot display the selected video chapter.{0}Error: {1}", vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Me.Text)
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{0E3F6A7B-2C1D-4A55-8F60-93B1D2C4E5A7}")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>The chapter list's Tag is a CLKChapter for working items, otherwise the chapter ID.</summary>
    Private Sub PlayChapter(ByVal sender As Object, ByVal e As EventArgs) Handles PlayChapterMenuItem.Click, chaptersListView.DoubleClick
        If chaptersListView.SelectedItems.Count = 0 Then Return
        Dim tag As Object = chaptersListView.SelectedItems(0).Tag
        If TypeOf tag Is CLKChapter Then
            PlayVideo(CType(tag, CLKChapter))
        ElseIf tag IsNot Nothing Then
            PlayVideo(CInt(tag))
        End If
    End Sub

    Private Sub AudioPlayChapter(ByVal sender As Object, ByVal e As EventArgs) Handles audioChaptersListView.DoubleClick
        If audioChaptersListView.SelectedItems.Count = 0 Then Return
        Dim tag As Object = audioChaptersListView.SelectedItems(0).Tag
        If TypeOf tag Is CLKChapter Then
            PlayAudio(CType(tag, CLKChapter))
        ElseIf tag IsNot Nothing Then
            PlayAudio(CStr(tag))
        End If
    End Sub

    Private Sub imageFilesListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles imageFilesListView.DoubleClick
        DisplayImagePreview()
    End Sub

    ''' <summary>The episode's Tag holds its ID first.</summary>
    Private Sub PlayPodcastClick(ByVal sender As Object, ByVal e As EventArgs)
        If podcastEpisodeListView.SelectedItems.Count > 0 Then
            PlayPodcast(CType(podcastEpisodeListView.SelectedItems(0).Tag(0), String))
        End If
    End Sub

#End Region

#Region "Adding chapters and files"

    Private Function AskForFiles(ByVal title As String, ByVal filter As String) As List(Of String)
        Using dialog As New OpenFileDialog With {.Title = title, .Filter = filter, .Multiselect = True, .RestoreDirectory = True}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return Nothing
            Return dialog.FileNames.ToList()
        End Using
    End Function

    Private Const VIDEO_FILE_FILTER As String = "Video Files (*.mp4; *.wmv; *.avi)|*.mp4;*.wmv;*.avi|All Files (*.*)|*.*"
    Private Const AUDIO_FILE_FILTER As String = "Audio Files (*.mp3; *.wma; *.wav)|*.mp3;*.wma;*.wav|All Files (*.*)|*.*"
    Private Const IMAGE_FILE_FILTER As String = "Image Files (all types)|*.gif;*.jpg;*.jpeg;*.bmp;*.png;*.tiff;*.tif|All Files (*.*)|*.*"

    Private Sub AddChapter()
        Dim recordId As Integer
        If Not Integer.TryParse(txtSelectedRecordId.Text.Trim(), recordId) Then Return
        Dim files = AskForFiles("Add Chapters", VIDEO_FILE_FILTER)
        If files Is Nothing OrElse files.Count = 0 Then Return
        AddFilesToVideoChapters(recordId, files)
    End Sub

    Private Sub AudioAddChapter()
        Dim recordId As Integer
        If Not Integer.TryParse(txtSelectedRecordId.Text.Trim(), recordId) Then Return
        Dim files = AskForFiles("Add Audio Chapters", AUDIO_FILE_FILTER)
        If files Is Nothing OrElse files.Count = 0 Then Return
        AddFilesToAudioChapters(recordId, files)
    End Sub

    Private Sub AddFilesToAudioChapters(ByVal recordId As Integer, ByVal files As List(Of String))
        Try
            Cursor = Cursors.WaitCursor
            Dim names = files.Select(Function(f) Path.GetFileNameWithoutExtension(f)).ToList()
            AddEditedAudioChapters(recordId, files, names, Nothing)
            RefreshAudioChapters(recordId)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>Audio files dropped on the audio chapter list (its DragOver accepts them) become chapters of the record.</summary>
    Private Sub audioChaptersListView_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles audioChaptersListView.DragDrop
        Dim recordId As Integer
        If TypeOf _browsingObject Is CLK OrElse Not e.Data.GetDataPresent(DataFormats.FileDrop) Then Return
        If Not Integer.TryParse(txtSelectedRecordId.Text.Trim(), recordId) Then Return
        AddFilesToAudioChapters(recordId, New List(Of String)(CType(e.Data.GetData(DataFormats.FileDrop), String())))
    End Sub

    Private Sub ImageAddFile()
        Dim recordId As Integer
        If Not Integer.TryParse(txtSelectedRecordId.Text.Trim(), recordId) Then Return
        Dim files = AskForFiles("Add Images", IMAGE_FILE_FILTER)
        If files Is Nothing OrElse files.Count = 0 Then Return
        AddImageFiles(recordId, New ArrayList(files))
    End Sub

    ''' <summary>Adds files as chapters of the working item being browsed, into the given list.</summary>
    Private Sub AddClkChapters(ByVal targetListView As ListView)
        Dim clk As CLK = TryCast(_browsingObject, CLK)
        If clk Is Nothing Then Return
        Dim isAudio As Boolean = targetListView Is audioChaptersListView
        Dim files = AskForFiles("Add Chapters", If(isAudio, AUDIO_FILE_FILTER, VIDEO_FILE_FILTER))
        If files Is Nothing OrElse files.Count = 0 Then Return
        If isAudio Then
            Dim updated As CLK = AddAudioVideoChaptersToCLK(clk, files)
            If updated Is Nothing Then Return
            updated.Save.Save(updated.BaseUrl, Xml.Linq.SaveOptions.None)
            libraryTreeView.SelectedNode.Tag = updated
            _browsingObject = updated
            RefreshCLKChapters(updated)
        Else
            AddVideoChaptersToCLK(clk, files)
        End If
    End Sub

#End Region

#Region "Refreshing lists from a package"

    Private Sub RefreshAudioChapters(ByVal clkPkg As ClkPackage)
        Try
            audioChaptersListView.Items.Clear()
            For Each audio In clkPkg.Audios
                Dim item As New ListViewItem() With {.Text = audio.Title, .Tag = CStr(audio.ID), .ImageIndex = 1}
                item.SubItems.Add(TimeNotation(audio.Time))
                audioChaptersListView.Items.Add(item)
            Next
            audioAddChapterLabel.Visible = (clkPkg.Audios.Count = 0)
            audioChaptersListView.Enabled = True
            audioAddChapterButton.Enabled = True
            audioRemoveChapterButton.Enabled = True
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "An error occurred while loading the audio chapters.", "{9A4B1C2D-3E5F-4061-8273-94A5B6C7D8E9}")
        End Try
    End Sub

    Private Sub RefreshImageFiles(ByVal clkPkg As ClkPackage)
        Try
            imageFilesListView.Items.Clear()
            For Each image In clkPkg.Images
                imageFilesListView.Items.Add(New ListViewItem(image.Title, ElvaRia.ResourceImageIndex.Txt) With {.Tag = image.ID})
            Next
            imageFilesListView.Enabled = True
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "An error occurred while loading the image files.", "{1B2C3D4E-5F60-4718-A9B0-C1D2E3F4A5B6}")
        End Try
    End Sub

    ''' <summary>Each episode's Tag is {ID, source URL}, its sub item the publish date.</summary>
    Private Sub RefreshPodcastChannelChapters(ByVal clkPkg As ClkPackage)
        Try
            podcastEpisodeListView.Items.Clear()
            For Each episode In clkPkg.PodcastEpisodes
                Dim item As New ListViewItem(episode.Title) With {.Tag = New String() {CStr(episode.ID), episode.SourceURL}}
                item.SubItems.Add(episode.PublishDate)
                podcastEpisodeListView.Items.Add(item)
            Next
            podcastAddEpisodeLabel.Visible = (podcastEpisodeListView.Items.Count = 0)
            podcastEpisodeListView.Enabled = True
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "An error occurred while loading the podcast episodes.", "{2C3D4E5F-6071-4829-B0C1-D2E3F4A5B6C7}")
        End Try
    End Sub

    Private Sub RefreshPodcastChannelChapters(ByVal channelId As Integer)
        Dim clkPkg As ClkPackage = LoadClkPackageData(channelId)
        If clkPkg IsNot Nothing Then RefreshPodcastChannelChapters(clkPkg)
    End Sub

#End Region

#Region "Working items"

    ''' <summary>The packages of every enabled shared folder, as the tree holds them.</summary>
    Public Function GetWorkingItems() As Dictionary(Of IFolder, CLK())
        Dim result As New Dictionary(Of IFolder, CLK())
        For Each folderNode As TreeNode In FlattenNodes(libraryTreeView.Nodes)
            Dim folder = TryCast(folderNode.Tag, IFolder)
            If folder Is Nothing OrElse result.ContainsKey(folder) Then Continue For
            result.Add(folder, folderNode.Nodes.Cast(Of TreeNode)().Select(Function(n) TryCast(n.Tag, CLK)).Where(Function(c) c IsNot Nothing).ToArray())
        Next
        Return result
    End Function

    Private Shared Function FlattenNodes(ByVal nodes As TreeNodeCollection) As IEnumerable(Of TreeNode)
        Dim result As New List(Of TreeNode)
        For Each node As TreeNode In nodes
            result.Add(node)
            result.AddRange(FlattenNodes(node.Nodes))
        Next
        Return result
    End Function

    ''' <summary>
    ''' Adds a package node (tag = the CLK) under its shared folder's node. 020's DVR calls it (late bound) for the package
    ''' it saved, which the watcher reports too: a package already shown from the same file is not added again.
    ''' </summary>
    Public Sub AddCLK(ByVal folder As IFolder, ByVal clk As CLK)
        Dim folderNode = FlattenNodes(libraryTreeView.Nodes).FirstOrDefault(Function(n) n.Tag Is folder)
        If folderNode Is Nothing OrElse clk Is Nothing Then Return
        If folderNode.Nodes.Cast(Of TreeNode)().Any(Function(n) TypeOf n.Tag Is CLK AndAlso String.Equals(CType(n.Tag, CLK).BaseUrl, clk.BaseUrl, StringComparison.OrdinalIgnoreCase)) Then Return
        Dim imageIndex As Integer = If(clk.ObjectTypeValue = CLK.ObjectTypeID.Audio, ElvaRia.CvImageList.ImageIndexes.Audio, ElvaRia.CvImageList.ImageIndexes.Video)
        folderNode.Nodes.Add(New TreeNode(clk.Title) With {.Tag = clk, .ImageIndex = imageIndex, .SelectedImageIndex = imageIndex})
    End Sub

#End Region

End Class
