' Behind the library form's structure-sync menu, item refresh, shutdown cleanup and layout sits a
' check-then-act flow. The sync handler asks ValidateCategoryNames to scan contentNodeList. It
' opens the link manager child form only when that check returns an empty list: Nothing means the
' check itself failed, and a non-empty list names offending folders. RefreshItem branches on the
' selected node's ImageIndex and reloads data through the form's DirectLibraryDataSource service,
' then always stops media playback. The Resize handlers recompute control sizes and positions from
' their container's current size using fixed pixel offsets or column percentages. The Enter/Leave
' pairs show the reorder buttons only while focus is inside their group box.
Imports System.Data, System.IO, System.Data.Common
Imports System.Threading
Imports ElvaRia
Imports ElvaRia.Base
Imports ElvaRia.CvControls
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Data.Local
Imports ElvaRia.Exchange.Components
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Library.Components
Imports ElvaRia.Library.DownloadService.Client
Imports ElvaRia.Library.DownloadService.Ui.Classic
Imports ElvaRia.License
Imports ElvaRia.Player.Ui.Windows
Imports FenviNor.ClkPackage
Imports FenviNor.CustomizedException
Imports FenviNor.Log
Imports ElvaRia.Update
Imports System.Linq

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ILibraryTreeView, IServiceProvider

#Region "Classic Web Launch Class Implementation"

#End Region

#Region "Import Structure Methods"

    ''' <summary>
    ''' Does nothing unless a node is selected and its ImageIndex marks it as a category container;
    ''' ImageIndex serves as the node-type marker throughout this form. Any other selection makes
    ''' the menu click a silent no-op.
    ''' </summary>
    Private Sub menuSyncStructure_OnClick(sender As Object, e As EventArgs)
        Try
            Dim categoryNode As TreeNode = Nothing, structureLinkForm As ElvaRia.Upload.Forms.frmLinkManager = Nothing
            categoryNode = libraryTreeView.SelectedNode
            If categoryNode IsNot Nothing Then
                If categoryNode.ImageIndex = ClbTvItemType.CategoryContainer Then
                    ' The result has three meanings: Nothing when the scan threw (already logged),
                    ' an empty list when every category name is filled in, and a non-empty list of
                    ' the nodes whose text is empty.
                    Dim dirtyCategoryNames = ValidateCategoryNames()
                    ' Nothing is checked first because the Count test below would otherwise throw
                    ' on it; the user gets a generic message and no form opens.
                    If dirtyCategoryNames Is Nothing Then
                        Dim errorMessage = String.Format("Error occurred while validating the category folders. Please try again later.{0}You may check the log file for more details.", Environment.NewLine)
                        MessageBox.Show(Me, errorMessage, Text, MessageBoxButtons.OK, MessageBoxIcon.[Error])
                        Exit Sub
                    End If
                    ' Any empty-named category blocks the sync entirely; the user must rename and
                    ' retry.
                    If dirtyCategoryNames.Count > 0 Then
                        Dim categoryNodesText As String = String.Empty
                        ' Each offending node is reported by its parent's text, since the node
                        ' itself has no text to show. For dirty nodes under "Science" and "Math"
                        ' the message ends "* Science", newline, "* Math"; two dirty nodes under
                        ' one parent list that parent twice.
                        For Each node In dirtyCategoryNames
                            ' The first entry is written without a leading newline, and every
                            ' later one prepends Environment.NewLine, so the list has no blank
                            ' first line.
                            If Not String.IsNullOrEmpty(categoryNodesText) Then
                                categoryNodesText = String.Format("{0}{1}* {2}", categoryNodesText, Environment.NewLine, node.Parent.Text)
                            Else
                                categoryNodesText = String.Format("* {0}", node.Parent.Text)
                            End If
                        Next
                        Dim upperErrorMessage = String.Format("The following folders containing subfolder that has invalid or empty folder name. Please enter appropriate folder name and try again.{0}{1}{2}", Environment.NewLine, Environment.NewLine, categoryNodesText)
                        MessageBox.Show(Me, upperErrorMessage, Text, MessageBoxButtons.OK, MessageBoxIcon.[Error])
                        Exit Sub
                    End If
                    ' The form is looked up or created by title; String.Format with no arguments
                    ' just returns the "Structure Sync" text unchanged.
                    structureLinkForm = GetLibraryChildForm(Of ElvaRia.Upload.Forms.frmLinkManager)(String.Format("Structure Sync"))
                    If structureLinkForm IsNot Nothing Then
                        ' The link type is assigned before ShowChildForm, so the value is already
                        ' in place when the form is displayed.
                        structureLinkForm.MainLinkType = ElvaRia.Upload.Components.Data.LinkType.ElvariaStructureBlog
                    End If
                    ShowChildForm(structureLinkForm, False)
                End If
            End If
        Catch ex As ThreadAbortException
            ' Caught separately so a thread abort is passed on instead of being logged and
            ' absorbed by the general handler below.
            Throw ex
        Catch ex As Exception
            ' All other failures are only logged under a fixed GUID that marks this call site; the
            ' user sees no message.
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{1B8CBE2F-B061-4536-B06F-2148F114D6AD}")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the category nodes whose display text is Nothing or empty, or Nothing if reading
    ''' contentNodeList fails; the caller depends on that distinction.
    ''' </summary>
    Private Function ValidateCategoryNames() As List(Of TreeNode)
        Dim dirtyNodes As List(Of TreeNode) = Nothing
        Try
            dirtyNodes = New List(Of TreeNode)
            ' Selects entries whose key contains "Category_" anywhere, not only as a prefix. The
            ' query is deferred, so it actually runs in the For Each below, inside the Try, where
            ' its errors are caught.
            Dim categoryNodes = (From oneNode In contentNodeList
                     Where oneNode.Key.Contains("Category_")
                     Select oneNode.Value)
            For Each node As TreeNode In categoryNodes
                ' Only Nothing or "" counts as dirty; a name of spaces such as " " passes this
                ' check.
                If String.IsNullOrEmpty(node.Text) Then
                    dirtyNodes.Add(node)
                End If
            Next
        Catch ex As Exception
            ' Partial results are discarded so the caller sees Nothing and reports a failure
            ' rather than an incomplete list.
            dirtyNodes = Nothing
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{2912FB6B-A94F-49BE-9E5B-30A59EAB99E3}")
        End Try
        Return dirtyNodes
    End Function

#End Region

#Region "Item Refresh Methods"

    ''' <summary>
    ''' Reloads only what the selected node needs: a single record for video or audio, the whole
    ''' library for folders and podcasts, and a tree refresh for anything else. Playback is shut
    ''' down at the end of every successful branch.
    ''' </summary>
    Private Sub RefreshItem(ByVal sender As Object, ByVal e As EventArgs)
        ' If no node is selected, the first ImageIndex access throws; the Catch logs it and the
        ' playback shutdown below is skipped.
        Dim selectedTreeNode As TreeNode = libraryTreeView.SelectedNode
        ' BeginUpdate suspends tree repainting during the reload; the matching EndUpdate sits
        ' after the Try so it runs even when an exception is caught.
        libraryTreeView.BeginUpdate()
        Try
            ' The form implements IServiceProvider, and the data source is resolved through it on
            ' every refresh rather than held in a field.
            Dim dataSource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
            If selectedTreeNode.ImageIndex = ClbTvItemType.Video Then
                ' For video and audio nodes the Tag holds the record ID; a Tag that does not
                ' convert to Integer throws and is logged.
                Dim videoID As Integer = CType(selectedTreeNode.Tag, Integer)
                dataSource.LoadRecordContent(videoID, ObjectType.Video)
                ' Refresh Video Details
                RefreshVideoDetails(videoID, dataSource)
                ' The extract entry is created once and re-added only when it is missing from
                ' foldermenu. This stops repeated refreshes from stacking duplicate items and
                ' Click handlers. A separator is added each time the item is re-added.
                If menuExtractObject Is Nothing OrElse Not foldermenu.MenuItems.Contains(menuExtractObject) Then
                    foldermenu.MenuItems.Add(New MenuItem("-"))
                    menuExtractObject = New MenuItem
                    menuExtractObject.Text = "&Extract Video from ElvaRia"
                    foldermenu.MenuItems.Add(menuExtractObject)
                    AddHandler menuExtractObject.Click, AddressOf ExtractVideoFromLibraryServer
                End If
            ElseIf selectedTreeNode.ImageIndex = ClbTvItemType.Audio Then
                Dim audioID As Integer = CType(selectedTreeNode.Tag, Integer)
                dataSource.LoadRecordContent(audioID, ObjectType.Audio)
                RefreshAudioDetails(audioID, dataSource)
            ElseIf selectedTreeNode.ImageIndex = ClbTvItemType.Folder Or selectedTreeNode.ImageIndex = ClbTvItemType.Podcast Then
                ' The tag is saved before the full reload so that it, rather than the old node
                ' object, is what ExpandTreeViewObject uses to find the item again after
                ' RefreshTreeView.
                Dim currentTag As Object = selectedTreeNode.Tag
                dataSource.LoadAllLibraryContent()
                RefreshTreeView(dataSource)
                ClearVideoDetails()
                ExpandTreeViewObject(currentTag, ObjectType.Video)
            Else
                ' Every other node type, including category containers, goes to
                ' RefreshTreeViewInThread instead of a targeted reload.
                RefreshTreeViewInThread()
            End If

            ' Runs after every branch, so whichever player was active no longer shows media for a
            ' record that has just been reloaded.
            Me.embeddedMediaPlayer.Enabled = False
            StopVideoPlayer()
            Me.audioPlayer.Enabled = False
            Me.audioPlayer.Visible = False
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, "An error occurred while refreshing an item.", "{375D9835-7136-4151-A136-34947269742D}")
        End Try
        ' Paired with the BeginUpdate above and placed outside the Try so the tree always resumes
        ' drawing.
        libraryTreeView.EndUpdate()
    End Sub

#End Region

#Region "Error Log Methods"

#Region "Extract Methods"

#End Region

#Region "My Methods"
    ' Delete Temp folder after exit
    Private Sub LibraryMain_Closed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Closed
        ' Runs on form close and works under the user temp path: the Files and LearningObjects
        ' subfolders are handled before their ElvaRia parent. The parent call passes False where
        ' the two subfolder calls pass True.
        Dim temp_path As String = Path.GetTempPath()
        FenviNor.CvTempFileController.DeleteDirectory(Path.Combine(temp_path, "ElvaRia\Files\"), True, Nothing)
        FenviNor.CvTempFileController.DeleteDirectory(Path.Combine(temp_path, "ElvaRia\LearningObjects\"), True, Nothing)
        FenviNor.CvTempFileController.DeleteDirectory(Path.Combine(temp_path, "ElvaRia\"), False, Nothing)
    End Sub

#End Region

#End Region

#Region "Resize Tree Items"

    Private Sub videoLibraryGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles videoLibraryGroupBox.Resize
        ' The tree fills the group box, with 6 pixels taken off the height only.
        libraryTreeView.Height = videoLibraryGroupBox.Height - 6
        libraryTreeView.Width = videoLibraryGroupBox.Width
    End Sub

    Private Sub chaptersGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chaptersGroupBox.Resize
        ' The list keeps a 62-pixel margin in height and 18 in width. The buttons are fixed
        ' offsets from the right edge, on a row 32 pixels above the bottom. For a 400x300 box the
        ' list is 382x238, and the subtitle, up, down, add and remove buttons sit at x 130, 144,
        ' 176, 208 and 304, all at y 268.
        chaptersListView.Height = chaptersGroupBox.Height - 62
        chaptersListView.Width = chaptersGroupBox.Width - 18
        ShiftChapterUpButton.Location = New Point(chaptersGroupBox.Width - 256, chaptersGroupBox.Height - 32)
        ShiftChapterDownButton.Location = New Point(chaptersGroupBox.Width - 224, chaptersGroupBox.Height - 32)
        addChapterButton.Location = New Point(chaptersGroupBox.Width - 192, chaptersGroupBox.Height - 32)
        removeChapterButton.Location = New Point(chaptersGroupBox.Width - 96, chaptersGroupBox.Height - 32)
        SubtitleButton.Location = New Point(chaptersGroupBox.Width - 270, chaptersGroupBox.Height - 32)
    End Sub
    Private Sub PodcastEpisodesGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PodcastEpisodesGroupBox.Resize
        ' Same layout as the chapters box, plus the channel update button 116 pixels from the
        ' right edge, 20 pixels left of the delete button.
        podcastEpisodeListView.Height = PodcastEpisodesGroupBox.Height - 62
        podcastEpisodeListView.Width = PodcastEpisodesGroupBox.Width - 18
        BtnShiftPodcastEpUp.Location = New Point(PodcastEpisodesGroupBox.Width - 256, PodcastEpisodesGroupBox.Height - 32)
        BtnShiftPodcastEpDown.Location = New Point(PodcastEpisodesGroupBox.Width - 224, PodcastEpisodesGroupBox.Height - 32)
        BtnPodcastAdd.Location = New Point(PodcastEpisodesGroupBox.Width - 192, PodcastEpisodesGroupBox.Height - 32)
        BtnPodcastDelete.Location = New Point(PodcastEpisodesGroupBox.Width - 96, PodcastEpisodesGroupBox.Height - 32)
        updateChannelBtn.Location = New Point(PodcastEpisodesGroupBox.Width - 116, PodcastEpisodesGroupBox.Height - 32)
    End Sub
    Private Sub audioChaptersGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles audioChaptersGroupBox.Resize
        ' Same offsets as the video chapters layout, without a subtitle button.
        audioChaptersListView.Height = audioChaptersGroupBox.Height - 62
        audioChaptersListView.Width = audioChaptersGroupBox.Width - 18
        audioShiftChapterUpButton.Location = New Point(audioChaptersGroupBox.Width - 256, audioChaptersGroupBox.Height - 32)
        audioShiftChapterDownButton.Location = New Point(audioChaptersGroupBox.Width - 224, audioChaptersGroupBox.Height - 32)
        audioAddChapterButton.Location = New Point(audioChaptersGroupBox.Width - 192, audioChaptersGroupBox.Height - 32)
        audioRemoveChapterButton.Location = New Point(audioChaptersGroupBox.Width - 96, audioChaptersGroupBox.Height - 32)
    End Sub
    Private Sub imageFilesGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imageFilesGroupBox.Resize
        ' The image files box uses the same 62/18 list margins and button offsets as the chapter
        ' boxes.
        imageFilesListView.Height = imageFilesGroupBox.Height - 62
        imageFilesListView.Width = imageFilesGroupBox.Width - 18
        imageShiftFileUpButton.Location = New Point(imageFilesGroupBox.Width - 256, imageFilesGroupBox.Height - 32)
        imageShiftFileDownButton.Location = New Point(imageFilesGroupBox.Width - 224, imageFilesGroupBox.Height - 32)
        imageAddFileButton.Location = New Point(imageFilesGroupBox.Width - 192, imageFilesGroupBox.Height - 32)
        imageRemoveFileButton.Location = New Point(imageFilesGroupBox.Width - 96, imageFilesGroupBox.Height - 32)
    End Sub


    Private Sub resourcesGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles resourcesGroupBox.Resize
        ' The resource boxes below repeat the chapter-box geometry, so changing one offset means
        ' changing it in every handler to keep the panels aligned.
        videoResourcesListView.Height = resourcesGroupBox.Height - 62
        videoResourcesListView.Width = resourcesGroupBox.Width - 18
        ShiftResourceUpButton.Location = New Point(resourcesGroupBox.Width - 256, resourcesGroupBox.Height - 32)
        ShiftResourceDownButton.Location = New Point(resourcesGroupBox.Width - 224, resourcesGroupBox.Height - 32)
        addResourceButton.Location = New Point(resourcesGroupBox.Width - 192, resourcesGroupBox.Height - 32)
        removeResourceButton.Location = New Point(resourcesGroupBox.Width - 96, resourcesGroupBox.Height - 32)
    End Sub
    Private Sub podcastResourcesGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles podcastResourcesGroupBox.Resize
        podcastResourceListView.Height = podcastResourcesGroupBox.Height - 62
        podcastResourceListView.Width = podcastResourcesGroupBox.Width - 18
        BtnShiftPodcastResUp.Location = New Point(podcastResourcesGroupBox.Width - 256, podcastResourcesGroupBox.Height - 32)
        BtnShiftPodcastResDown.Location = New Point(podcastResourcesGroupBox.Width - 224, podcastResourcesGroupBox.Height - 32)
        BtnPodcastResourceAdd.Location = New Point(podcastResourcesGroupBox.Width - 192, podcastResourcesGroupBox.Height - 32)
        BtnPodcastResourceDelete.Location = New Point(podcastResourcesGroupBox.Width - 96, podcastResourcesGroupBox.Height - 32)
    End Sub
    Private Sub audioResourcesGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles audioResourcesGroupBox.Resize
        audioResourcesListView.Height = audioResourcesGroupBox.Height - 62
        audioResourcesListView.Width = audioResourcesGroupBox.Width - 18
        audioShiftResourceUpButton.Location = New Point(audioResourcesGroupBox.Width - 256, audioResourcesGroupBox.Height - 32)
        audioShiftResourceDownButton.Location = New Point(audioResourcesGroupBox.Width - 224, audioResourcesGroupBox.Height - 32)
        audioAddResourceButton.Location = New Point(audioResourcesGroupBox.Width - 192, audioResourcesGroupBox.Height - 32)
        audioRemoveResourceButton.Location = New Point(audioResourcesGroupBox.Width - 96, audioResourcesGroupBox.Height - 32)
    End Sub

    Private Sub imageResourcesGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imageResourcesGroupBox.Resize
        imageResourcesListView.Height = imageResourcesGroupBox.Height - 62
        imageResourcesListView.Width = imageResourcesGroupBox.Width - 18
        imageShiftResourceUpButton.Location = New Point(imageResourcesGroupBox.Width - 256, imageResourcesGroupBox.Height - 32)
        imageShiftResourceDownButton.Location = New Point(imageResourcesGroupBox.Width - 224, imageResourcesGroupBox.Height - 32)
        imageAddResourceButton.Location = New Point(imageResourcesGroupBox.Width - 192, imageResourcesGroupBox.Height - 32)
        imageRemoveResourceButton.Location = New Point(imageResourcesGroupBox.Width - 96, imageResourcesGroupBox.Height - 32)
    End Sub
    Private Sub loResourcesGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles loResourcesGroupBox.Resize
        loResourcesListView.Height = loResourcesGroupBox.Height - 62
        loResourcesListView.Width = loResourcesGroupBox.Width - 18
        loShiftResourceUpButton.Location = New Point(loResourcesGroupBox.Width - 256, loResourcesGroupBox.Height - 32)
        loShiftResourceDownButton.Location = New Point(loResourcesGroupBox.Width - 224, loResourcesGroupBox.Height - 32)
        loAddResourceButton.Location = New Point(loResourcesGroupBox.Width - 192, loResourcesGroupBox.Height - 32)
        loRemoveResourceButton.Location = New Point(loResourcesGroupBox.Width - 96, loResourcesGroupBox.Height - 32)
    End Sub

    Private Sub videoDetailsGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles videoDetailsGroupBox.Resize
        ' Every details text box is as wide as the group box minus a fixed 98 pixels; for a
        ' 500-pixel box each becomes 402 wide.
        videoTitleTextBox.Width = videoDetailsGroupBox.Width - 98
        txtSeriesName.Width = videoDetailsGroupBox.Width - 98
        durationTextBox.Width = videoDetailsGroupBox.Width - 98
        yearTextBox.Width = videoDetailsGroupBox.Width - 98
        producerTextBox.Width = videoDetailsGroupBox.Width - 98
        itemCodeTextBox.Width = videoDetailsGroupBox.Width - 98
        ratingTextBox.Width = videoDetailsGroupBox.Width - 98
        ageGroupTextBox.Width = videoDetailsGroupBox.Width - 98
        descriptionTextBox.Width = videoDetailsGroupBox.Width - 98
    End Sub
    Private Sub podcastDetailsGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles podcastDetailsGroupBox.Resize
        ' Same 98-pixel rule applied to the podcast fields.
        podcastTitleTextBox.Width = podcastDetailsGroupBox.Width - 98
        podcastPublisherTextBox.Width = podcastDetailsGroupBox.Width - 98
        podcastProducerTextBox.Width = podcastDetailsGroupBox.Width - 98
        podcastItemCodeTextBox.Width = podcastDetailsGroupBox.Width - 98
        podcastSourceTextBox.Width = podcastDetailsGroupBox.Width - 98
        podcastAgeGroupTextBox.Width = podcastDetailsGroupBox.Width - 98
        podcastDescriptionTextBox.Width = podcastDetailsGroupBox.Width - 98
    End Sub
    Private Sub audioDetailsGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles audioDetailsGroupBox.Resize
        ' Same 98-pixel rule for the audio fields.
        audioTitleTextBox.Width = audioDetailsGroupBox.Width - 98
        audioDurationTextBox.Width = audioDetailsGroupBox.Width - 98
        audioYearTextBox.Width = audioDetailsGroupBox.Width - 98
        audioProducerTextBox.Width = audioDetailsGroupBox.Width - 98
        audioItemCodeTextBox.Width = audioDetailsGroupBox.Width - 98
        audioSourceTextBox.Width = audioDetailsGroupBox.Width - 98
        audioAgeGroupTextBox.Width = audioDetailsGroupBox.Width - 98
        audioDescriptionTextBox.Width = audioDetailsGroupBox.Width - 98
    End Sub
    Private Sub imageDetailsGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imageDetailsGroupBox.Resize
        ' Same 98-pixel rule for the image fields.
        imageTitleTextBox.Width = imageDetailsGroupBox.Width - 98
        imageYearTextBox.Width = imageDetailsGroupBox.Width - 98
        imageProducerTextBox.Width = imageDetailsGroupBox.Width - 98
        imageItemCodeTextBox.Width = imageDetailsGroupBox.Width - 98
        imageSourceTextBox.Width = imageDetailsGroupBox.Width - 98
        imageAgeGroupTextBox.Width = imageDetailsGroupBox.Width - 98
        imageDescriptionTextBox.Width = imageDetailsGroupBox.Width - 98
    End Sub
    Private Sub loDetailsGroupBox_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles loDetailsGroupBox.Resize
        ' Same 98-pixel rule for the fields in the lo details box.
        loTitleTextBox.Width = loDetailsGroupBox.Width - 98
        loYearTextBox.Width = loDetailsGroupBox.Width - 98
        loProducerTextBox.Width = loDetailsGroupBox.Width - 98
        loItemCodeTextBox.Width = loDetailsGroupBox.Width - 98
        loSourceTextBox.Width = loDetailsGroupBox.Width - 98
        loAgeGroupTextBox.Width = loDetailsGroupBox.Width - 98
        loDescriptionTextBox.Width = loDetailsGroupBox.Width - 98
    End Sub
#End Region

#Region "Resize Listview Columns"
    Private Sub chaptersListView_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chaptersListView.Resize
        ' The title takes 80% minus 18 pixels and the time takes 20%, so the columns total the
        ' list width minus 18. The Double results are narrowed to Integer with round-half-to-even.
        ' For a width of 402, the title is CInt(321.6) - 18 = 304 and the time is 80.4, rounded to
        ' 80, a total of 384.
        chapterTitleColumnHeader.Width = CInt(chaptersListView.Width * 0.8) - 18
        chapterTimeColumnHeader.Width = chaptersListView.Width * 0.2
    End Sub

    Private Sub videoResourcesListView_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles videoResourcesListView.Resize
        ' A 70/30 split with no margin subtracted, so the columns fill the list apart from
        ' rounding. For a width of 401, 280.7 rounds to 281 and 120.3 to 120, a total of 401.
        resourceTitleColumnHeader.Width = videoResourcesListView.Width * 0.7
        filenameColumnHeader.Width = videoResourcesListView.Width * 0.3
    End Sub

    Private Sub audioChaptersListView_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles audioChaptersListView.Resize
        ' Same 80%-minus-18 and 20% split as the video chapters list.
        audioTitleColumnHeader.Width = CInt(audioChaptersListView.Width * 0.8) - 18
        audioChapterTimeColumnHeader.Width = audioChaptersListView.Width * 0.2
    End Sub
    Private Sub audioResourcesListView_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles audioResourcesListView.Resize
        audioResourceTitleColumnHeader.Width = audioResourcesListView.Width * 0.7
        audioResourceFiletypeColumnHeader.Width = audioResourcesListView.Width * 0.3
    End Sub

    Private Sub imageChaptersListView_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imageFilesListView.Resize
        ' The image files list uses the chapter split, with the format column in the 20% slot.
        imageTitleColumnHeader.Width = CInt(imageFilesListView.Width * 0.8) - 18
        imageFormatColumnHeader.Width = imageFilesListView.Width * 0.2
    End Sub

    Private Sub imageResourcesListView_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imageResourcesListView.Resize
        ' Same 70/30 split as the other resource lists.
        imageResourceTitleColumnHeader.Width = imageResourcesListView.Width * 0.7
        imageResourceFiletypeColumnHeader.Width = imageResourcesListView.Width * 0.3
    End Sub

    Private Sub loResourcesListView_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles loResourcesListView.Resize
        ' Same 70/30 split for the lo resources list.
        loResourceTitleColumnHeader.Width = loResourcesListView.Width * 0.7
        loResourceFiletypeColumnHeader.Width = loResourcesListView.Width * 0.3
    End Sub

    Private Sub podcastEpisodesListView_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles podcastEpisodeListView.Resize
        ' 70% plus 25% leaves 5% of the width unassigned; for a width of 400 the columns are 280
        ' and 100.
        podcastEpisodeTitleColumnHeader.Width = podcastEpisodeListView.Width * 0.7
        podcastEpisodeDateColumnHeader.Width = podcastEpisodeListView.Width * 0.25
    End Sub
    Private Sub podcastResourceListView_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles podcastResourceListView.Resize
        ' Same 70/30 split as the other resource lists.
        podcastResourceTitleColumnHeader.Width = podcastResourceListView.Width * 0.7
        podcastResourceFiletypeColumnHeader.Width = podcastResourceListView.Width * 0.3
    End Sub

#End Region

#Region "Show/Hide Order Buttons"
    ''' <summary>
    ''' Hooked to the group box's Enter event, despite the list-view name, so focus moving onto any
    ''' control inside the box reveals the shift buttons. Buttons are made visible before they are
    ''' enabled.
    ''' </summary>
    Private Sub chaptersListView_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chaptersGroupBox.Enter
        ShiftChapterUpButton.Visible = True
        ShiftChapterDownButton.Visible = True
        ShiftChapterUpButton.Enabled = True
        ShiftChapterDownButton.Enabled = True
    End Sub

    ''' <summary>
    ''' The reverse order: buttons are disabled before they are hidden, so they are usable only
    ''' while focus stays inside the chapters box. The add and remove buttons are not affected.
    ''' </summary>
    Private Sub chaptersListView_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chaptersGroupBox.Leave
        ShiftChapterUpButton.Enabled = False
        ShiftChapterDownButton.Enabled = False
        ShiftChapterUpButton.Visible = False
        ShiftChapterDownButton.Visible = False
    End Sub
    Private Sub audioChaptersListView_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles audioChaptersGroupBox.Enter
        ' Same show-then-enable pattern for the audio chapter shift buttons, driven by the audio
        ' chapters group box.
        audioShiftChapterUpButton.Visible = True
        audioShiftChapterDownButton.Visible = True
        audioShiftChapterUpButton.Enabled = True
        audioShiftChapterDownButton.Enabled = True
    End Sub

    Private Sub audioChaptersListView_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles audioChaptersGroupBox.Leave
        ' Same disable-then-hide pattern, which keeps the audio shift buttons usable only while
        ' that box has focus.
        audioShiftChapterUpButton.Enabled = False
        audioShiftChapterDownButton.Enabled = False
        audioShiftChapterUpButton.Visible = False
        audioShiftChapterDownButton.Visible = False
    End Sub

    Private Sub imageChaptersListView_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imageFilesGroupBox.Enter
        ' Wired to the image files group box; the shift buttons are revealed for as long as focus
        ' is inside it.
        imageShiftFileUpButton.Visible = True
        imageShiftFileDownButton.Visible = True
        imageShiftFileUpButton.Enabled = True
        imageShiftFileDownButton.Enabled = True
    End Sub

    Private Sub imageChaptersListView_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imageFilesGroupBox.Leave
        ' Hides the image file shift buttons once focus leaves the image files box.
        imageShiftFileUpButton.Enabled = False
        imageShiftFileDownButton.Enabled = False
        imageShiftFileUpButton.Visible = False
        imageShiftFileDownButton.Visible = False
    End Sub
    'Resource Order Buttons
    Private Sub videoResourcesListView_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles resourcesGroupBox.Enter
        ' Wired to the video resources group box, so these buttons follow focus in that box rather
        ' than in the chapters box.
        ShiftResourceUpButton.Visible = True
        ShiftResourceDownButton.Visible = True
        ShiftResourceUpButton.Enabled = True
        ShiftResourceDownButton.Enabled = True
    End Sub

    Private Sub videoResourcesListView_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles resourcesGroupBox.Leave
        ' Disables and then hides the video resource shift buttons when focus leaves their box.
        ShiftResourceUpButton.Enabled = False
        ShiftResourceDownButton.Enabled = False
        ShiftResourceUpButton.Visible = False
        ShiftResourceDownButton.Visible = False
    End Sub
    Private Sub audioResourcesListView_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles audioResourcesGroupBox.Enter
        ' Same pattern for the audio resources group box.
        audioShiftResourceUpButton.Visible = True
        audioShiftResourceDownButton.Visible = True
        audioShiftResourceUpButton.Enabled = True
        audioShiftResourceDownButton.Enabled = True
    End Sub

    Private Sub audioResourcesListView_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles audioResourcesGroupBox.Leave
        ' Hides the audio resource shift buttons once focus leaves that box.
        audioShiftResourceUpButton.Enabled = False
        audioShiftResourceDownButton.Enabled = False
        audioShiftResourceUpButton.Visible = False
        audioShiftResourceDownButton.Visible = False
    End Sub

    Private Sub imageResourcesListView_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imageResourcesGroupBox.Enter
        ' Same pattern for the image resources group box.
        imageShiftResourceUpButton.Visible = True
        imageShiftResourceDownButton.Visible = True
        imageShiftResourceUpButton.Enabled = True
        imageShiftResourceDownButton.Enabled = True
    End Sub

    Private Sub imageResourcesListView_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imageResourcesGroupBox.Leave
        ' Hides the image resource shift buttons once focus leaves that box.
        imageShiftResourceUpButton.Enabled = False
        imageShiftResourceDownButton.Enabled = False
        imageShiftResourceUpButton.Visible = False
        imageShiftResourceDownButton.Visible = False
    End Sub

    Private Sub loResourcesListView_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles loResourcesGroupBox.Enter
        ' Same pattern for the lo resources group box, the last pair of its kind here.
        loShiftResourceUpButton.Visible = True
        loShiftResourceDownButton.Visible = True
        loShiftResourceUpButton.Enabled = True
        loShiftResourceDownButton.Enabled = True
    End Sub

    Private Sub loResourcesListView_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles loResourcesGroupBox.Leave
        ' Hides the lo resource shift buttons once focus leaves that box, matching every other
        ' Leave handler.
        loShiftResourceUpButton.Enabled = False
        loShiftResourceDownButton.Enabled = False
        loShiftResourceUpButton.Visible = False
        loShiftResourceDownButton.Visible = False
    End Sub

#End Region

End Class
