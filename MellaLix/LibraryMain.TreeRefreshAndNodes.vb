' Lays out the main form's three columns whenever it is resized, handles a few menu commands, and
' builds and maintains the library tree on the left. The tree's node kinds are told apart by
' ImageIndex: 2 root, 1 category, 0 video, 3 audio, 4 podcast, 5 image, 6 learning object.
' RefreshTreeView rebuilds everything from a DirectLibraryDataSource, while DVRRefreshTreeViewAt
' only appends missing videos to one category. contentNodeList caches nodes by string key
' ("Category_{id}" or a record key built from type and id), so the move and merge helpers find
' nodes by key rather than by walking the tree. Tree and cache must be cleared and filled
' together. Work that may run off the UI thread sends its tree changes through
' UiInvokeExtension.Dispatch or Control.Invoke.
Imports ElvaRia.PlayerComponent
Imports ElvaRia.Data.Local
Imports ElvaRia.Library.Components.DVRPackage
Imports ElvaRia.Upload.Forms
Imports ElvaRia.Upload
Imports ElvaRia.Upload.Forms.ViewModels
Imports ElvaRia.Options
Imports ElvaRia.Package.ProgressIndicator
Imports ElvaRia.Package.Watcher
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.VideoStitcher
Imports System.Threading
Imports ElvaRia.Library.DownloadService.Ui.Logic
Imports ElvaRia.Library.DownloadService.Client
Imports System.ServiceModel
Imports ElvaRia.Library.DownloadService
Imports ElvaRia.Workspace.Components
Imports ElvaRia.Library.DownloadService.Ui
Imports FenviNor
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.CvControls
Imports System.ComponentModel.Design
Imports ElvaRia.CvIO
Imports ElvaRia.Update
Imports System.ComponentModel
Imports MediaPlayer


Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form

    'libraryTreeView, On the left side of the main screen

    Private Sub LibraryMain_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' The three gaps (16 + 44 + 16 = 76) are subtracted before splitting the form width into
        ' three equal columns; for a 1000-pixel form, (1000 - 76) / 3 = 308, and CInt rounds the
        ' Double result to the nearest integer.
        Dim videoDetailsLeft As Integer
        Dim videoLibraryDistance As Integer = 16
        Dim videoDetailsDistance As Integer = 16
        Dim mediaPlayerDistance As Integer = 44
        Dim mainFormWidth As Integer = Me.Width
        Dim mainFormHeight As Integer = Me.Height
        Dim videoDetailsWidth As Integer = CInt(((mainFormWidth - videoLibraryDistance - mediaPlayerDistance - videoDetailsDistance) / 3))

        Try
            ' The second column starts after the form border (8), the first column and a 22-pixel
            ' gap; with a 308 column this gives 338.
            videoDetailsLeft = 8 + videoDetailsWidth + 22 '8 is form to borders distance
            pnlNotificationBar.Width = videoDetailsWidth + 6

            ' Every detail, chapter, resource and file group box gets the same column width, so
            ' whichever of them is visible for the selected node fits its column.
            videoLibraryGroupBox.Width = videoDetailsWidth
            videoDetailsGroupBox.Width = videoDetailsWidth
            audioDetailsGroupBox.Width = videoDetailsWidth
            podcastDetailsGroupBox.Width = videoDetailsWidth
            imageDetailsGroupBox.Width = videoDetailsWidth
            loDetailsGroupBox.Width = videoDetailsWidth
            chaptersGroupBox.Width = videoDetailsWidth
            resourcesGroupBox.Width = videoDetailsWidth
            audioResourcesGroupBox.Width = videoDetailsWidth
            podcastResourcesGroupBox.Width = videoDetailsWidth
            audioChaptersGroupBox.Width = videoDetailsWidth
            PodcastEpisodesGroupBox.Width = videoDetailsWidth
            imageFilesGroupBox.Width = videoDetailsWidth
            imageResourcesGroupBox.Width = videoDetailsWidth
            loResourcesGroupBox.Width = videoDetailsWidth

            ' The players are created later than the designer controls and may still be Nothing
            ' during early resize events.
            If embeddedMediaPlayer IsNot Nothing Then
                embeddedMediaPlayer.Width = videoDetailsWidth
            End If
            If audioPlayer IsNot Nothing Then
                audioPlayer.Width = videoDetailsWidth
            End If

            Try
                If previewImagePanel IsNot Nothing Then
                    previewImagePanel.Width = videoDetailsWidth
                End If
            Catch ex As Exception
                'ignore this, when form is loading, image panel isn't fully initialized.
            End Try
            ' The learning-object preview spans two columns plus a 24-pixel gap; with a 308 column
            ' it is 640 wide.
            previewLearningObjectPanel.Width = 24 + 2 * videoDetailsWidth

            ' The library box fills the height minus 130, and the lower-row boxes get the height
            ' minus 436 (112 + 324); a 700-pixel form gives 570 and 264.
            videoLibraryGroupBox.Height = mainFormHeight - 130
            chaptersGroupBox.Height = mainFormHeight - 112 - 324
            resourcesGroupBox.Height = mainFormHeight - 112 - 324
            audioChaptersGroupBox.Height = mainFormHeight - 112 - 324
            PodcastEpisodesGroupBox.Height = mainFormHeight - 112 - 324
            audioResourcesGroupBox.Height = mainFormHeight - 112 - 324
            podcastResourcesGroupBox.Height = mainFormHeight - 112 - 324
            imageFilesGroupBox.Height = mainFormHeight - 112 - 324
            imageResourcesGroupBox.Height = mainFormHeight - 112 - 324
            ' This box and the players copy videoDetailsGroupBox's height, which this method never
            ' changes, so they follow whatever height that box already has.
            loResourcesGroupBox.Height = videoDetailsGroupBox.Height

            If embeddedMediaPlayer IsNot Nothing Then
                embeddedMediaPlayer.Height = videoDetailsGroupBox.Height
            End If
            If audioPlayer IsNot Nothing Then
                audioPlayer.Height = videoDetailsGroupBox.Height
            End If
            Try
                If previewImagePanel IsNot Nothing Then
                    previewImagePanel.Height = videoDetailsGroupBox.Height
                End If
            Catch ex As Exception
                'ignore this, when form is loading, image panel isn't fully initialized.
            End Try
            previewLearningObjectPanel.Height = mainFormHeight - 112 - 324

            ' The top row of the second column sits at y 8, and the chapter and file boxes below
            ' it start at y 344.
            videoDetailsGroupBox.Location = New System.Drawing.Point(videoDetailsLeft, 8)
            audioDetailsGroupBox.Location = New System.Drawing.Point(videoDetailsLeft, 8)
            podcastDetailsGroupBox.Location = New System.Drawing.Point(videoDetailsLeft, 8)
            imageDetailsGroupBox.Location = New System.Drawing.Point(videoDetailsLeft, 8)
            loDetailsGroupBox.Location = New System.Drawing.Point(videoDetailsLeft, 8)
            chaptersGroupBox.Location = New System.Drawing.Point(videoDetailsLeft, 344)
            audioChaptersGroupBox.Location = New System.Drawing.Point(videoDetailsLeft, 344)
            PodcastEpisodesGroupBox.Location = New System.Drawing.Point(videoDetailsLeft, 344)
            imageFilesGroupBox.Location = New System.Drawing.Point(videoDetailsLeft, 344)
            ' The third column's x is 8 + 2 * width + 44; with a 308 column that is 668.
            If embeddedMediaPlayer IsNot Nothing Then
                embeddedMediaPlayer.Location = New System.Drawing.Point(8 + 2 * videoDetailsWidth + 44, 16)
            End If
            If audioPlayer IsNot Nothing Then
                audioPlayer.Location = New System.Drawing.Point(8 + 2 * videoDetailsWidth + 44, 16)
            End If
            Try
                If previewImagePanel IsNot Nothing Then
                    previewImagePanel.Location = New System.Drawing.Point(8 + 2 * videoDetailsWidth + 44, 16)
                End If
            Catch ex As Exception
                'ignore this, when form is loading, image panel isn't fully initialized.
            End Try
            previewLearningObjectPanel.Location = New System.Drawing.Point(videoDetailsLeft, 344)
            resourcesGroupBox.Location = New System.Drawing.Point(8 + 2 * videoDetailsWidth + 44, 344)
            audioResourcesGroupBox.Location = New System.Drawing.Point(8 + 2 * videoDetailsWidth + 44, 344)
            podcastResourcesGroupBox.Location = New System.Drawing.Point(8 + 2 * videoDetailsWidth + 44, 344)
            imageResourcesGroupBox.Location = New System.Drawing.Point(8 + 2 * videoDetailsWidth + 44, 344)
            ' Unlike the other resource boxes at y 344, the learning-object resources box is
            ' placed at the top of the third column.
            loResourcesGroupBox.Location = New System.Drawing.Point(8 + 2 * videoDetailsWidth + 44, 8)


            ' Repainting is forced after the preview panels move so they don't keep drawing at
            ' their old size.
            Try
                If previewImagePanel IsNot Nothing Then
                    previewImagePanel.Refresh()
                End If
            Catch ex As Exception
                'ignore this, when form is loading, image panel isn't fully initialized.
            End Try

            previewLearningObjectPanel.Refresh()

            ' The media store panel covers everything to the right of the library box, 25 pixels
            ' narrower than the form and 2 pixels shorter than the library box.
            Me.MediaStorePanel.Size = New System.Drawing.Size((Me.Width - Me.videoLibraryGroupBox.Width - 25), Me.videoLibraryGroupBox.Height - 2)
            Me.MediaStorePanel.Location = New System.Drawing.Point(Me.videoLibraryGroupBox.Location.X + Me.videoLibraryGroupBox.Width, Me.videoDetailsGroupBox.Location.Y + 2)

            Try
                ' The front page container's bounds come from GetFrontPagePanelContainerDimension.
                ' Its failure has its own catch and log message, so it is reported separately from
                ' the rest of the layout.
                Dim [dim] = Me.GetFrontPagePanelContainerDimension
                If Me.frontPageContainer IsNot Nothing Then
                    Me.frontPageContainer.Top = [dim].Y
                    Me.frontPageContainer.Left = [dim].X
                    Me.frontPageContainer.Width = [dim].Width
                    Me.frontPageContainer.Height = [dim].Height
                End If
            Catch ex As Exception
                Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while resize the front page panel.", "{2DDF17B2-D8FE-4CFC-B971-A77BF8E05431}")
            End Try
        Catch ex As Exception
            ' Any other layout error is logged and swallowed. Steps after the failing one are
            ' skipped until the next resize.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{3D37295D-FD8E-456D-9A8C-6A29A7CDC8E8}")
        End Try
    End Sub

    Private Sub AutoUpdateMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AutoUpdateMenuItem.Click
        ' The menu item only records a log message; it performs no update.
        Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "ElvaRia Publisher auto update feature is not implemented.", "{6CAB0F75-C20F-45B6-B70B-7B52F29DEBD1}")
    End Sub

    Private Sub bulkImportMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bulkImportMenuItem.Click
        BulkImportVideoModule()
    End Sub

    Private Sub cvManualMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cvManualMenuItem.Click
        Try
            ' Process.Start opens the PDF through the shell's file association for .pdf files.
            System.Diagnostics.Process.Start(Application.StartupPath & "\ElvaRiaUserManual.pdf")
        Catch ex As Exception
            ' After a failed start, the file's existence decides which message to show. If the
            ' file exists, no PDF viewer could open it; otherwise the manual is missing.
            If IO.File.Exists(Application.StartupPath & "\ElvaRiaUserManual.pdf") Then
                MsgBox("ElvaRia could not open the ElvaRia user manual." & vbCrLf & vbCrLf & _
                       "Please ensure that you have Adobe Acrobat installed on your PC." & _
                       vbCrLf & vbCrLf & "Contact your system administrator or visit www.adobe.com to download Adobe Reader", MsgBoxStyle.Exclamation, Me.Text)
            Else
                MsgBox("ElvaRia could not locate the ElvaRia user manual." & vbCrLf & vbCrLf & _
                        "Please visit " & ElvaRia.Resources.HelpSupport & " to download a copy of the ElvaRia user manual.", MsgBoxStyle.Exclamation, Me.Text)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Appends videos of one category that are not yet in the tree, without rebuilding it.
    ''' categoryID must be numeric text, because CInt throws on anything else.
    ''' </summary>
    Public Sub DVRRefreshTreeViewAt(ByVal categoryID As String)
        Dim DBC As New Database
        Dim Conn As OleDb.OleDbConnection
        Dim myDataAdapter As New OleDb.OleDbDataAdapter
        Dim myDataSet As New DataSet
        Dim sqlQuery As String

        Conn = DBC.GetConnection

        Dim rowIndex = 0
        'Add videos
        sqlQuery = "SELECT ID, CategoryID, VideoTitle,ObjectTypeID FROM CV_Videos WHERE ObjectTypeID=1 AND CategoryID=? ORDER BY VideoTitle;"
        Dim myDataCommand = New OleDb.OleDbCommand(sqlQuery, Conn)
        myDataCommand.Parameters.AddWithValue("@CategoryID", CInt(categoryID))
        myDataAdapter.SelectCommand = myDataCommand
        myDataAdapter.Fill(myDataSet, "Videos")
        ' The category node is searched from the first root node. It must already exist for the
        ' loop below to check and add its children.
        Dim currentCategoryNode = Me.FindItemInLibraryTree(libraryTreeView.Nodes(0), categoryID)
        ' Each row is checked against the category's current children; a match needs ImageIndex 0
        ' (video) and a Tag equal to the row's ID.
        While rowIndex < myDataSet.Tables(0).Rows.Count
            Dim contentNode As TreeNode
            'Get Node If exists
            Dim existsInLibraryTree = False
            For Each contentNode In currentCategoryNode.Nodes
                ' The row value and Tag are both Object, so this = is a late-bound comparison; an
                ' integer Tag 5 matches an ID of 5.
                If contentNode.ImageIndex = 0 AndAlso myDataSet.Tables(0).Rows(rowIndex).Item("ID") = contentNode.Tag Then
                    'Record Exists
                    existsInLibraryTree = True
                End If
            Next
            If Not existsInLibraryTree Then
                'Append Video at the end of nodes
                Dim videoID = CInt(myDataSet.Tables(0).Rows(rowIndex).Item("ID"))
                Dim videoTitle = CStr(myDataSet.Tables(0).Rows(rowIndex).Item("VideoTitle"))
                ' The node is created on the UI thread through Dispatch, because this method can
                ' run off the UI thread.
                UiInvokeExtension.Dispatch(Sub()
                                               Dim videoNode = Me.AddVideoNode(videoID, videoTitle, currentCategoryNode)
                                           End Sub)
            End If
            rowIndex = rowIndex + 1
        End While
    End Sub


    'load content in the libraryTreeView
    Public Sub RefreshTreeView(ByVal datasource As DirectLibraryDataSource)
        ' BeginUpdate stops the tree from redrawing while all nodes are removed and re-added, and
        ' EndUpdate below lets it repaint once.
        libraryTreeView.BeginUpdate()


        Try
            ' An active label edit is cancelled (EndEdit(True)) before the nodes are cleared, so
            ' the edit doesn't finish against a node that no longer exists.
            If Me.libraryTreeView.SelectedNode IsNot Nothing AndAlso Me.libraryTreeView.SelectedNode.IsEditing Then
                Me.libraryTreeView.SelectedNode.EndEdit(True)
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{2C8DA427-632E-43F7-BFF1-4C2216CCAC10}")
        End Try
        Try
            ' The cache is cleared along with the nodes. The Add helpers use Dictionary.Add, which
            ' throws on a key that is already present, so stale keys would break the rebuild.
            contentNodeList.Clear()
            Me.libraryTreeView.Nodes.Clear()

            ' DoEvents lets pending window messages run, so the empty tree can paint before the
            ' slower loading starts.
            Application.DoEvents()

            Dim categoryNodes As Dictionary(Of Integer, CvCategory) = datasource.GetLibraryCategoryList(Of CvCategory)
            Dim rootNodeName = Me.GetTreeRootName
            ' The root is tagged 0 and cached as Category_0, so top-level categories with parent
            ' id 0 are attached under it by AddSubCategories.
            Dim rootNode = New TreeNode() With {.ImageIndex = 2, .SelectedImageIndex = 2, .Text = rootNodeName, .Tag = 0}
            Me.libraryTreeView.Nodes.Add(rootNode)

            contentNodeList.Add(String.Format("Category_{0}", 0), rootNode)
            AddShareFolders(rootNode)

            AddSubCategories(rootNode, 0, datasource, categoryNodes)
            CountSyncAudioVideosAndUpdateStatusLabel(True)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{5BD5ED55-3A37-4040-AC19-92498A91A1A2}")
        End Try

        ' EndUpdate sits outside both Try blocks and is reached even when building fails and the
        ' error is logged, so the tree does not stay frozen.
        libraryTreeView.EndUpdate()

        ' Only the top node is expanded, so the first level of categories is visible after a
        ' refresh.
        If IsNothing(libraryTreeView.TopNode) = False Then
            libraryTreeView.TopNode.Expand()
        End If
    End Sub


    ''' <summary>
    ''' A staged variant of the tree load: data is read on the calling thread, and each visible
    ''' change is sent through Dispatch. Status text between stages shows progress.
    ''' </summary>
    Private Sub AddLibraryContentNodes(ByVal rootNode As TreeNode, ByVal datasource As DirectLibraryDataSource, ByVal displayer As SingleDataProcessDisplayer)
        UiInvokeExtension.Dispatch(Sub()
                                           MediaStorePanel.Visible = True

                                       End Sub)
        AddShareFolders(rootNode, displayer)
        UiInvokeExtension.Dispatch(Sub()
                                           Me.ShowStatusbarLabel("Loading Content...")
                                           system.Windows.Forms.Application.DoEvents()
                                       End Sub)
        ' Categories are fetched once into a dictionary keyed by id, and AddSubCategories builds
        ' the hierarchy from it, starting at parent id 0.
        Dim categoryNodes As Dictionary(Of Integer, CvCategory) = datasource.GetLibraryCategoryList(Of CvCategory)
        UiInvokeExtension.Dispatch(Sub()
                                           Me.ShowStatusbarLabel("Loading Categories...")
                                           system.Windows.Forms.Application.DoEvents()
                                       End Sub)
        AddSubCategories(rootNode, 0, datasource, categoryNodes, displayer)
        UiInvokeExtension.Dispatch(Sub()
                                           CountSyncAudioVideosAndUpdateStatusLabel(True)
                                       End Sub)
        ' The root's text is set last, after all content has been added under the existing root
        ' node.
        Dim rootNodeName = Me.GetTreeRootName
        UiInvokeExtension.Dispatch(Sub()
                                           rootNode.Text = rootNodeName
                                       End Sub)

    End Sub

    ''' <summary>
    ''' Clears every detail pane first so none keeps showing a record whose node is about to be
    ''' removed. It then cancels any label edit and empties both the tree and its key cache.
    ''' </summary>
    Private Sub ClearTreeNodes()
        Me.ClearVideoDetails()
        Me.ClearAudioDetails()
        Me.ClearImageDetails()
        Me.ClearPodcastDetails()
        Me.ClearLODetails()
        Dim selectedNode As TreeNode
        selectedNode = libraryTreeView.SelectedNode
        If Nothing IsNot selectedNode AndAlso selectedNode.IsEditing Then
            libraryTreeView.SelectedNode.EndEdit(True)
        End If
        libraryTreeView.Nodes.Clear()
        contentNodeList.Clear()
    End Sub

    Private Sub RefreshTreeViewInThread()
        ' The rebuild is queued on a thread-pool thread with the data source taken from the form's
        ' services, so the caller returns at once.
        Threading.ThreadPool.QueueUserWorkItem(Sub() RefreshTreeView(Me.GetService(Of DirectLibraryDataSource)()))
    End Sub

    Private Function GetTreeRootName() As String
        Dim treeRootText As String = Nothing

        ' The root text is the license name. CvLicense is disposed right after it is read.
        Using license = New CvLicense
            treeRootText = license.Name
        End Using

        ' With an empty license name, both branches fall back to DefaultApplicationTitle, so
        ' isLocalManager does not change the result.
        If String.IsNullOrEmpty(treeRootText) Then
            ' No license loaded. Set text to default
            If isLocalManager Then
                treeRootText = DefaultApplicationTitle
            Else
                treeRootText = DefaultApplicationTitle
            End If
        End If
        Return treeRootText
    End Function

    Private Sub MoveRecordInMoveForm(appName As String, libraryTree As TreeView, cachedNodeList As Dictionary(Of String, TreeNode), recordNode As TreeNode, recordNodeTypeId As Integer, recordId As Integer, title As String, recordType As ClkPackage.ObjectType)
        Dim destinationId As Integer
        Dim categoryNode As TreeNode
        ' -1 marks "no destination": it stays -1 when the dialog is cancelled, and no node is
        ' moved.
        destinationId = -1
        categoryNode = Nothing
        If recordNode IsNot Nothing Then
            ' The record's current parent is remembered before the move so it can be selected
            ' again afterwards.
            categoryNode = recordNode.Parent
        End If
        Using moveForm As MoveVideo = New MoveVideo(recordId, title, recordNodeTypeId, appName, Me)
            If moveForm.ShowDialog() = DialogResult.OK Then
                destinationId = moveForm.DestinationId
            End If
        End Using
        If destinationId >= 0 Then
            ' The tree is updated through the form's own contentNodeList. The node is found by its
            ' type and id key and moved under the destination category.
            MoveRecordNode(Me.contentNodeList, recordId, recordType, destinationId)
            Me.libraryTreeView.SelectedNode = categoryNode
        End If
    End Sub

    ''' <summary>
    ''' Moves a category under another one, or merges it into the destination, as chosen in the
    ''' MoveVideo dialog. Only the tree is updated here.
    ''' </summary>
    Private Sub MoveCategoryInMoveForm(appName As String, libraryTree As TreeView, cachedNodeList As Dictionary(Of String, TreeNode), categoryNode As TreeNode, categoryNodeTypeId As Integer, categoryId As Integer, title As String)
        Dim destinationId As Integer
        Dim mergedInDestination As Boolean
        destinationId = -1
        mergedInDestination = False
        Using moveForm As MoveVideo = New MoveVideo(categoryId, title, categoryNodeTypeId, appName, Me)
            If moveForm.ShowDialog() = DialogResult.OK Then
                destinationId = moveForm.DestinationId
                ' MergedInDestination is nullable; when it has no value, the category is moved
                ' rather than merged.
                If moveForm.MergedInDestination.HasValue Then
                    mergedInDestination = moveForm.MergedInDestination.Value
                End If
            End If
        End Using
        If destinationId >= 0 Then
            If mergedInDestination Then
                ' In a merge, the source category's children join the destination, and the
                ' destination is then shown and selected. It may be Nothing if either key is not
                ' cached.
                Dim destinationCategoryNode As TreeNode = MergeCategoryNode(cachedNodeList, categoryId, destinationId)
                If destinationCategoryNode IsNot Nothing Then
                    destinationCategoryNode.ShowAndSelect()
                End If

            Else
                MoveCategoryNode(cachedNodeList, categoryId, destinationId)
                ' The moved node object stays the same, so selecting it shows it at its new place
                ' under the destination.
                categoryNode.ShowAndSelect()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the node with the given tag and image index, then expands and selects it. The search
    ''' stops at the first root whose subtree holds a match.
    ''' </summary>
    Private Sub ExpandTreeViewObject(ByVal tag As Object, ByVal imageIndex As Object)
        libraryTreeView.BeginUpdate()
        For Each rootNode As TreeNode In libraryTreeView.Nodes
            If ExpandNode(rootNode, tag, imageIndex) Then
                Exit For
            End If
        Next
        libraryTreeView.EndUpdate()
    End Sub

    ''' <summary>
    ''' Depth-first search over the descendants of parentNode; parentNode itself is never compared.
    ''' A match needs an equal ImageIndex and an equal tag. Integer tags are compared by value, and
    ''' CLK tags by reference (Is), so an equal but separate CLK object does not match.
    ''' </summary>
    Private Function ExpandNode(parentNode As TreeNode, tag As Object, imageIndex As Object) As Boolean
        Dim exists As Boolean = False
        Dim node As TreeNode
        For Each chileNode As TreeNode In parentNode.Nodes
            node = chileNode
            If node.Tag IsNot Nothing Then
                If node.ImageIndex = imageIndex Then
                    If TypeOf tag Is Integer AndAlso TypeOf node.Tag Is Integer Then
                        If CInt(tag) = CInt(node.Tag) Then
                            node.Expand()
                            node.ShowAndSelect()
                            exists = True
                            Exit For
                        End If
                    Else
                        If TypeOf tag Is ElvaRia.Components.CommonFolder.CLK AndAlso TypeOf node.Tag Is ElvaRia.Components.CommonFolder.CLK Then
                            If tag Is node.Tag Then
                                node.Expand()
                                node.ShowAndSelect()
                                exists = True
                                Exit For
                            End If
                        End If
                    End If
                End If
            End If
            ' The subtree of a node that did not match is searched next. Its result decides
            ' whether this loop stops early.
            exists = ExpandNode(node, tag, imageIndex)
            If exists Then
                Exit For
            End If
        Next
        ' As the recursion unwinds after a match, each ancestor is expanded, so the selected
        ' node's whole path is opened.
        If exists AndAlso Not parentNode.IsExpanded Then
            parentNode.Expand()
        End If
        Return exists
    End Function

    Private Function GetLibraryTreeRecordNodeKey(objectType As ClkPackage.ObjectType, recordId As Integer) As String
        ' The object type name is part of the key, so a video and an audio record with the same id
        ' get different cache keys.
        Return String.Format(SharedConstantResources.LIBRARY_TREE_LEAF_NODE_KEY_FORMAT, objectType.ToString(), recordId)
    End Function

    Private Function GetLibraryTreeCategoryNodeKey(categoryId As Integer) As String
        ' This must match the "Category_{0}" format used for the root key in RefreshTreeView;
        ' otherwise the root could not be found as a move destination.
        Return String.Format("Category_{0}", categoryId)
    End Function

    ''' <summary>
    ''' Maps an object type to its tree icon index. Any type not listed returns -1.
    ''' </summary>
    Private Function GetLibraryTreeImageIndexByObjectType(objectType As ClkPackage.ObjectType) As Integer
        Dim imageIndex = -1
        Select Case objectType
            Case ClkPackage.ObjectType.Audio
                imageIndex = 3
            Case ClkPackage.ObjectType.Podcast
                imageIndex = 4
            Case ClkPackage.ObjectType.Image
                imageIndex = 5
            Case ClkPackage.ObjectType.LearningObject
                imageIndex = 6
            Case ClkPackage.ObjectType.Video
                imageIndex = 0
        End Select
        Return imageIndex
    End Function

    ''' <summary>
    ''' The inverse of the mapping above. An unlisted index returns Nothing, which for an enum is
    ''' its zero value.
    ''' </summary>
    Private Function GetObjectTypeByLibraryTreeImageIndex(imageIndex As Integer) As ClkPackage.ObjectType
        Dim objectType As ClkPackage.ObjectType = Nothing
        Select Case imageIndex
            Case 0
                objectType = ClkPackage.ObjectType.Video
            Case 3
                objectType = ClkPackage.ObjectType.Audio
            Case 4
                objectType = ClkPackage.ObjectType.Podcast
            Case 5
                objectType = ClkPackage.ObjectType.Image
            Case 6
                objectType = ClkPackage.ObjectType.LearningObject
        End Select
        Return objectType
    End Function

    ''' <summary>
    ''' Adds a top-level node using the root icon (2) and caches it under its category key. Adding
    ''' the same id twice throws when it is cached.
    ''' </summary>
    Private Function AddRootNode(cachedNodeList As Dictionary(Of String, TreeNode), libraryTree As TreeView, id As Integer, title As String) As TreeNode
        Dim node = New TreeNode() With {.Text = title, .ImageIndex = 2, .SelectedImageIndex = 2, .Tag = id}
        libraryTree.Nodes.Add(node)

        Dim key = GetLibraryTreeCategoryNodeKey(id)
        cachedNodeList.Add(key, node)
        Return node
    End Function

    ''' <summary>
    ''' Adds a child category node (icon 1) and caches it under "Category_{id}", so an id may appear
    ''' only once per build.
    ''' </summary>
    Private Function AddCategoryNode(cachedNodeList As Dictionary(Of String, TreeNode), parentNode As TreeNode, id As Integer, title As String) As TreeNode
        Dim node = New TreeNode() With {.Text = title, .ImageIndex = 1, .SelectedImageIndex = 1, .Tag = id}
        parentNode.Nodes.Add(node)

        Dim key = GetLibraryTreeCategoryNodeKey(id)
        cachedNodeList.Add(key, node)
        Return node
    End Function

    Private Function AddRecordNode(cachedNodeList As Dictionary(Of String, TreeNode), parentNode As TreeNode, id As Integer, title As String, objectType As ClkPackage.ObjectType) As TreeNode
        Dim imageIndex = GetLibraryTreeImageIndexByObjectType(objectType)
        Dim recordNode As TreeNode = New TreeNode() With {.Text = title, .ImageIndex = imageIndex, .SelectedImageIndex = imageIndex, .Tag = id}
        ' The node is added on the UI thread through a synchronous Invoke; the cache entry is
        ' added afterwards on the calling thread.
        libraryTreeView.Invoke(New Action(Sub() parentNode.Nodes.Add(recordNode)))


        Dim key = GetLibraryTreeRecordNodeKey(objectType, id)
        cachedNodeList.Add(key, recordNode)
        Return recordNode
    End Function

    ''' <summary>
    ''' Moves a record's node to another category's node and returns the destination node. It
    ''' returns Nothing, with nothing changed, when either the record key or the category key is not
    ''' cached.
    ''' </summary>
    Private Function MoveRecordNode(ByVal cachedNodeList As Dictionary(Of String, TreeNode), ByVal recordId As Integer, objectType As ClkPackage.ObjectType, categoryId As Integer) As TreeNode
        Dim key = GetLibraryTreeRecordNodeKey(objectType, recordId)
        If Not cachedNodeList.ContainsKey(key) Then
            Return Nothing
        End If

        Dim recordNode = cachedNodeList.Item(key)
        Dim sourceParentNode = recordNode.Parent

        Dim destinationKey = GetLibraryTreeCategoryNodeKey(categoryId)
        If Not cachedNodeList.ContainsKey(destinationKey) Then
            Return Nothing
        End If

        Dim destinationParentNode = cachedNodeList.Item(destinationKey)

        libraryTreeView.BeginUpdate()

        ' When the record is the parent's only child, the parent is collapsed first so it doesn't
        ' stay expanded with no children.
        If sourceParentNode IsNot Nothing AndAlso sourceParentNode.Nodes.Count = 1 Then
            sourceParentNode.Collapse()
        End If

        ' A TreeNode can belong to only one collection, so it is removed before being added. The
        ' cache key stays valid because type and id do not change.
        recordNode.Remove()
        destinationParentNode.Nodes.Add(recordNode)

        libraryTreeView.EndUpdate()
        Return destinationParentNode
    End Function

    ''' <summary>
    ''' Moves a whole category node, with its subtree, under the destination category. It returns
    ''' Nothing and changes nothing when either key is missing. Cached keys of the moved descendants
    ''' stay valid.
    ''' </summary>
    Private Function MoveCategoryNode(ByVal cachedNodeList As Dictionary(Of String, TreeNode), ByVal sourceId As Integer, destinationId As Integer) As TreeNode
        Dim sourceKey = GetLibraryTreeCategoryNodeKey(sourceId)
        If Not cachedNodeList.ContainsKey(sourceKey) Then
            Return Nothing
        End If
        Dim categoryNode = cachedNodeList.Item(sourceKey)

        Dim destinationKey = GetLibraryTreeCategoryNodeKey(destinationId)
        If Not cachedNodeList.ContainsKey(destinationKey) Then
            Return Nothing
        End If
        Dim destinationNode = cachedNodeList.Item(destinationKey)
        categoryNode.Remove()
        destinationNode.Nodes.Add(categoryNode)
        Return destinationNode
    End Function

    Private Function MergeCategoryNode(cachedNodeList As Dictionary(Of String, TreeNode), sourceId As Integer, destinationId As Integer) As TreeNode
        Dim sourceKey As String = GetLibraryTreeCategoryNodeKey(sourceId)
        If Not cachedNodeList.ContainsKey(sourceKey) Then
            Return Nothing
        End If
        Dim sourceCategoryNode As TreeNode = cachedNodeList.Item(sourceKey)
        Dim targetKeyCategoryNode As String = GetLibraryTreeCategoryNodeKey(destinationId)
        If Not cachedNodeList.ContainsKey(targetKeyCategoryNode) Then
            Return Nothing
        End If
        Dim destinationCategoryNode As TreeNode = cachedNodeList.Item(targetKeyCategoryNode)
        ' The children are copied to a list first, because removing nodes while enumerating
        ' sourceCategoryNode.Nodes would change the collection being looped over.
        Dim subNodes As New List(Of TreeNode)
        For Each subNode As TreeNode In sourceCategoryNode.Nodes
            subNodes.Add(subNode)
        Next

        For Each subNode As TreeNode In subNodes
            subNode.Remove()
            destinationCategoryNode.Nodes.Add(subNode)
        Next
        ' The emptied source category is removed from the tree once all its children are under the
        ' destination.
        sourceCategoryNode.Remove()
        Return destinationCategoryNode
    End Function
End Class
