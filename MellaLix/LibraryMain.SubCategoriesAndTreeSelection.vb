' Builds the library tree from categories and records and responds to selection and mouse clicks
' in it. AddSubCategories walks the category hierarchy depth-first, adding each category node and
' then the parent's record nodes for each media type allowed by the support flags. A second
' overload does the same work off the UI thread by passing every tree or menu change through
' UiInvokeExtension.Dispatch. Selecting a node stops both players, keeps the node's Tag as the
' browsing object, picks the visible player from the Tag type or the node's ImageIndex, clears
' every details pane and then refreshes the matching one. MouseDown selects the right-clicked node
' and builds its context menu, and MouseUp stores the chosen node in the node field.
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports System.Threading

Imports ElvaRia.ServerApplicationCodeConstants
Imports ElvaRia.Library
Imports ElvaRia.Library.Client
Imports ElvaRia.Debug
Imports ElvaRia.Package
Imports ElvaRia.Package.XDoc.Utility

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form

#Region "Member Fields"

    ' Embedded window media player for video

    ' Audio Player

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Fills parentNode with the subtree for parentID on the calling thread. Under each parent,
    ''' child category nodes come first, then videos, audios, image collections, learning objects
    ''' and podcasts, in that order. parentID is converted with CType, so a non-numeric string
    ''' throws an InvalidCastException. Recursion stops when GetChildCategories yields no children
    ''' for a category.
    ''' </summary>
    Private Sub AddSubCategories(ByVal parentNode As TreeNode, ByVal parentID As String, ByVal datasource As ElvaRia.Data.Local.ILibraryDataSource, ByVal categoryList As Dictionary(Of Integer, FenviNor.CvCategory))
        Dim recordList As List(Of FenviNor.CvdbRecord)

        ' the category related information 
        For Each category As FenviNor.CvCategory In datasource.GetChildCategories(categoryList, CType(parentID, Integer))
            ' The new node becomes the parent for the recursive call, so a category's whole
            ' subtree is built before its next sibling is added.
            Dim categoryNode = AddCategoryNode(Me.contentNodeList, parentNode, category.ID, category.Title)

            ' category.ID is passed where a String is expected, and the next level converts it
            ' back to Integer.
            AddSubCategories(categoryNode, category.ID, datasource, categoryList)
        Next

        ' Add video records
        recordList = datasource.GetRecordList(CType(parentID, Integer), FenviNor.ClkPackage.ObjectType.dtVideos)
        ' loop for each record
        For Each record As FenviNor.CvdbRecord In recordList
            ' Videos are always added, because no support flag guards this type.
            AddRecordNode(Me.contentNodeList, parentNode, record.ID, record.Title, FenviNor.ClkPackage.ObjectType.dtVideos)
        Next

        ' Add audio records
        If supportAudio = True Then
            recordList = datasource.GetRecordList(CType(parentID, Integer), FenviNor.ClkPackage.ObjectType.dtAudios)
            ' loop for each record
            For Each record As FenviNor.CvdbRecord In recordList
                AddRecordNode(Me.contentNodeList, parentNode, record.ID, record.Title, FenviNor.ClkPackage.ObjectType.dtAudios)
            Next
        Else
            ' Nothing in this method sets this item back to True, and it is hidden again when
            ' podcasts are unsupported. It can stay visible only when audio and podcasts are both
            ' supported. These assignments repeat at every recursion level, with the same result
            ' each time.
            podcastDLMenuItem.Visible = False
        End If

        ' Add image collection
        If supportImageCollections = True Then
            recordList = datasource.GetRecordList(CType(parentID, Integer), FenviNor.ClkPackage.ObjectType.dtImageCollections)
            ' loop for each record
            For Each record As FenviNor.CvdbRecord In recordList
                AddRecordNode(Me.contentNodeList, parentNode, record.ID, record.Title, FenviNor.ClkPackage.ObjectType.dtImageCollections)
            Next
        End If

        ' Add learning objects
        If supportLearningObjects = True Then
            recordList = datasource.GetRecordList(CType(parentID, Integer), FenviNor.ClkPackage.ObjectType.dtLearningObjects)
            ' loop for each record
            For Each record As FenviNor.CvdbRecord In recordList
                AddRecordNode(Me.contentNodeList, parentNode, record.ID, record.Title, FenviNor.ClkPackage.ObjectType.dtLearningObjects)
            Next
        Else
            ' The learning object menu item is hidden whenever learning objects are unsupported,
            ' and the node list for that type is skipped.
            lomMenuItem.Visible = False
        End If

        If supportPodcasts = True Then
            recordList = datasource.GetRecordList(CType(parentID, Integer), FenviNor.ClkPackage.ObjectType.dtPodcasts)
            ' loop for each record
            For Each record As FenviNor.CvdbRecord In recordList
                AddRecordNode(Me.contentNodeList, parentNode, record.ID, record.Title, FenviNor.ClkPackage.ObjectType.dtPodcasts)
            Next
        Else
            podcastDLMenuItem.Visible = False
            podcastChnlMenuItem.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the same subtree as the overload above but is meant for a non-UI thread. Data-source
    ''' calls run on the calling thread, and only node insertion and menu changes go through
    ''' Dispatch. displayer is passed unchanged down the recursion.
    ''' </summary>
    Private Sub AddSubCategories(ByVal parentNode As TreeNode, ByVal parentID As String, ByVal datasource As ElvaRia.Data.Local.ILibraryDataSource, ByVal categoryList As Dictionary(Of Integer, FenviNor.CvCategory), ByVal displayer As ElvaRia.Upload.Forms.ViewModels.SingleDataProcessDisplayer)
        Dim recordList As List(Of FenviNor.CvdbRecord)

        ' the category related information 
        For Each category As FenviNor.CvCategory In datasource.GetChildCategories(categoryList, CType(parentID, Integer))
            ' categoryNode is assigned inside the delegate and read on the recursion line after
            ' Dispatch. This code therefore depends on Dispatch finishing the delegate before it
            ' returns; otherwise the children would be attached to Nothing.
            Dim categoryNode As TreeNode = Nothing
            ' The ID and title are copied into locals so the delegate captures fixed values rather
            ' than the loop variable.
            Dim categoryID = category.ID
            Dim categoryTitle = category.Title
            UiInvokeExtension.Dispatch(
                Sub()
                    categoryNode = AddCategoryNode(Me.contentNodeList, parentNode, categoryID, categoryTitle)
                End Sub)

            AddSubCategories(categoryNode, category.ID, datasource, categoryList, displayer)
        Next

        ' Add video records
        recordList = datasource.GetRecordList(CType(parentID, Integer), FenviNor.ClkPackage.ObjectType.dtVideos)
        ' The delegate captures the recordList variable, which is reassigned for each later media
        ' type. Each list is therefore correct only if this delegate runs before the next
        ' GetRecordList assignment.
        UiInvokeExtension.Dispatch(
            Sub()
                ' loop for each record
                For Each record As FenviNor.CvdbRecord In recordList
                    AddRecordNode(Me.contentNodeList, parentNode, record.ID, record.Title, FenviNor.ClkPackage.ObjectType.dtVideos)
                Next
            End Sub)

        ' Add audio records
        If supportAudio = True Then
            recordList = datasource.GetRecordList(CType(parentID, Integer), FenviNor.ClkPackage.ObjectType.dtAudios)
            UiInvokeExtension.Dispatch(
                Sub()
                    ' loop for each record
                    For Each record As FenviNor.CvdbRecord In recordList
                        AddRecordNode(Me.contentNodeList, parentNode, record.ID, record.Title, FenviNor.ClkPackage.ObjectType.dtAudios)
                    Next
                End Sub)
        End If

        ' Add image collection
        If supportImageCollections = True Then
            recordList = datasource.GetRecordList(CType(parentID, Integer), FenviNor.ClkPackage.ObjectType.dtImageCollections)
            UiInvokeExtension.Dispatch(
                Sub()
                    ' loop for each record
                    For Each record As FenviNor.CvdbRecord In recordList
                        AddRecordNode(Me.contentNodeList, parentNode, record.ID, record.Title, FenviNor.ClkPackage.ObjectType.dtImageCollections)
                    Next
                End Sub)
        End If

        ' Add learning objects
        If supportLearningObjects = True Then
            recordList = datasource.GetRecordList(CType(parentID, Integer), FenviNor.ClkPackage.ObjectType.dtLearningObjects)
            UiInvokeExtension.Dispatch(
                Sub()
                    ' loop for each record
                    For Each record As FenviNor.CvdbRecord In recordList
                        AddRecordNode(Me.contentNodeList, parentNode, record.ID, record.Title, FenviNor.ClkPackage.ObjectType.dtLearningObjects)
                    Next
                End Sub)
        Else
            UiInvokeExtension.Dispatch(
                Sub()
                    lomMenuItem.Visible = False
                End Sub)
        End If

        If supportPodcasts = True Then
            recordList = datasource.GetRecordList(CType(parentID, Integer), FenviNor.ClkPackage.ObjectType.dtPodcasts)
            UiInvokeExtension.Dispatch(
                Sub()
                    ' loop for each record
                    For Each record As FenviNor.CvdbRecord In recordList
                        AddRecordNode(Me.contentNodeList, parentNode, record.ID, record.Title, FenviNor.ClkPackage.ObjectType.dtPodcasts)
                    Next
                End Sub)
        End If
    End Sub

    ''' <summary>
    ''' Stops the audio player only when a file name is set, loading is complete and playback is
    ''' neither closed nor stopped. Any exception is logged rather than thrown, so a selection
    ''' change can continue after a player error.
    ''' </summary>
    Private Sub StopAudioPlayer()
        Try
            If Me.audioPlayer IsNot Nothing Then
                If String.IsNullOrEmpty(audioPlayer.FileName) = False Then
                    If audioPlayer.FileName.Length > 0 Then
                        If audioPlayer.ReadyState = MediaPlayer.MPReadyStateConstants.mpReadyStateComplete Then
                            If audioPlayer.PlayState <> MediaPlayer.MPPlayStateConstants.mpClosed AndAlso audioPlayer.PlayState <> MediaPlayer.MPPlayStateConstants.mpStopped Then
                                audioPlayer.Stop()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            GeneralLog.RecordMessage(ex, , "{BFE57590-E12B-4906-8855-3D7C16D16EBB}")
        End Try
    End Sub

    ''' <summary>
    ''' Detaches and disposes the video player's current data provider while holding
    ''' hdlMuteDataProviderUnload. If the mutex is not acquired within 10000 ms, the method returns
    ''' with nothing unloaded. videoView comes from embeddedMediaPlayer and is dereferenced without
    ''' a null check.
    ''' </summary>
    Private Sub StopVideoPlayer()
        Dim videoView As ElvaRia.PlayerComponent.IVideoView = Me.embeddedMediaPlayer
        Dim existingDataProvider As ElvaRia.PlayerComponent.IDataSourceProvider = Nothing

        If videoView.DataController IsNot Nothing Then
            Dim hasMutex As Boolean

            ' WaitOne sits outside the Try. If another owner abandoned the mutex, the
            ' AbandonedMutexException from WaitOne goes to the caller.
            hasMutex = hdlMuteDataProviderUnload.WaitOne(10000, False)
            If hasMutex = True Then
                Try
                    ' backup and clear the existing data provider first before release the mutex
                    ' Then randomly release cause deadlock on the mutex
                    If videoView.DataController.DataModel IsNot Nothing AndAlso _
                        videoView.DataController.DataModel.DataProvider IsNot Nothing Then
                        ' The provider is captured before LoadDataProvider(Nothing) clears it from
                        ' the controller. The controller therefore no longer refers to the
                        ' provider by the time it is disposed.
                        existingDataProvider = videoView.DataController.DataModel.DataProvider
                    End If
                    videoView.DataController.LoadDataProvider(Nothing)

                    ' Dispose the existing data provider
                    If existingDataProvider IsNot Nothing Then
                        existingDataProvider.Dispose()
                    End If
                Catch ex As Exception
                    GeneralLog.RecordMessage(ex, , "{38901E70-B504-45D1-841F-28B6F9BA50C4}")
                Finally
                    ' ReleaseMutex runs only on the path where WaitOne returned True, because only
                    ' the owning thread may release a mutex.
                    hdlMuteDataProviderUnload.ReleaseMutex()
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Change the information display in the details box, when selected on CLK object
    ''' </summary>
    ''' <param name="sender">Sender of the method call</param>
    ''' <param name="e">Event Arguments</param>
    ''' <remarks> </remarks>
    Private Sub LibraryTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles libraryTreeView.AfterSelect
        ' Handles selection in two steps. A CLK tag is tested first, whatever its ImageIndex.
        ' Otherwise ImageIndex picks the branch: 0 video, 3 audio, 4 image collection, 5 learning
        ' object, 6 podcast channel. In those numeric branches the Tag must convert to Integer,
        ' and a failed conversion is logged by the Catch. The cursor is reset in Finally on every
        ' path.
        Try
            Me.Cursor = Cursors.AppStarting

            ' Clear all player, otherwise the menu item will be incorrect
            Me.StopVideoPlayer()
            Me.StopAudioPlayer()

            ' Update the object which need to be used in the context menu
            Me._browsingObject = e.Node.Tag

            ' The data source is only used in the numeric branches. The CLK branch and the
            ' fallback branch do not touch it.
            Dim publisherDatasource As ElvaRia.Data.Local.DirectLibraryDataSource = Me.GetService(Of ElvaRia.Data.Local.DirectLibraryDataSource)()

            If TypeOf e.Node.Tag Is ElvaRia.Components.CommonFolder.CLK Then
                ' For a CLK node, the audio player is shown only when its object type is audios.
                ' Every other CLK object type shows the embedded video player.
                If CType(e.Node.Tag, ElvaRia.Components.CommonFolder.CLK).ObjectTypeValue = FenviNor.ClkPackage.ObjectType.dtAudios Then
                    ' Position and video to front and video the display
                    Me.embeddedMediaPlayer.Visible = False
                    Me.embeddedMediaPlayer.Enabled = False

                    Me.audioPlayer.Visible = True
                    Me.audioPlayer.Enabled = True

                    Me.audioPlayer.BringToFront()
                Else
                    Me.audioPlayer.Visible = False
                    Me.audioPlayer.Enabled = False

                    Me.embeddedMediaPlayer.Visible = True
                    Me.embeddedMediaPlayer.Enabled = True

                    Me.embeddedMediaPlayer.BringToFront()
                End If

                ' Change the information of the object
                ClearVideoDetails()
                ClearAudioDetails()
                ClearImageDetails()
                ClearPodcastDetails()
                ClearLODetails()
                RefreshCLKDetails(CType(e.Node.Tag, ElvaRia.Components.CommonFolder.CLK))
            ElseIf e.Node.ImageIndex = 0 Then
                ' For example, a node with ImageIndex 0 and Tag 42 leads to
                ' LoadRecordBriefContent(42, dtVideos) and then RefreshVideoDetails(42,
                ' publisherDatasource).
                Dim videoID As Integer = CType(e.Node.Tag, Integer)

                publisherDatasource.LoadRecordBriefContent(videoID, FenviNor.ClkPackage.ObjectType.dtVideos)

                ' Position and video to front and video the display
                Me.audioPlayer.Visible = False
                Me.audioPlayer.Enabled = False

                Me.embeddedMediaPlayer.Visible = True
                Me.embeddedMediaPlayer.Enabled = True

                Me.embeddedMediaPlayer.BringToFront()

                ' Change the information of the object
                ClearVideoDetails()
                ClearAudioDetails()
                ClearImageDetails()
                ClearPodcastDetails()
                ClearLODetails()
                RefreshVideoDetails(videoID, publisherDatasource)
            ElseIf e.Node.ImageIndex = 3 Then
                ' This branch shows the audio player and brings it to the front without hiding the
                ' embedded video player.
                Dim audioID As Integer = CType(e.Node.Tag, Integer)
                publisherDatasource.LoadRecordBriefContent(audioID, FenviNor.ClkPackage.ObjectType.dtAudios)

                ' Position and video to front and video the display
                Me.audioPlayer.Visible = True
                Me.audioPlayer.Enabled = True
                Me.audioPlayer.BringToFront()

                ' Change the information of the object
                ClearVideoDetails()
                ClearAudioDetails()
                ClearImageDetails()
                ClearPodcastDetails()
                ClearLODetails()
                RefreshAudioDetails(audioID, publisherDatasource)
            ElseIf e.Node.ImageIndex = 4 Then
                Dim imageID As Integer = CType(e.Node.Tag, Integer)
                publisherDatasource.LoadRecordBriefContent(imageID, FenviNor.ClkPackage.ObjectType.dtImageCollections)

                ' Position and video to front and video the display
                Me.audioPlayer.Visible = False
                Me.audioPlayer.Enabled = False
                ' Image collections hide both players, so only the details panes change.
                Me.embeddedMediaPlayer.Visible = False
                Me.embeddedMediaPlayer.Enabled = False

                ' Change the information of the object
                ClearVideoDetails()
                ClearAudioDetails()
                ClearImageDetails()
                ClearPodcastDetails()
                ClearLODetails()
                RefreshImageDetails(imageID, publisherDatasource)
            ElseIf e.Node.ImageIndex = 5 Then
                ' Learning objects leave both players visible or hidden as the previous selection
                ' left them.
                Dim loID As Integer = CType(e.Node.Tag, Integer)
                publisherDatasource.LoadRecordBriefContent(loID, FenviNor.ClkPackage.ObjectType.dtLearningObjects)

                ' Change the information of the object
                ClearVideoDetails()
                ClearAudioDetails()
                ClearImageDetails()
                ClearPodcastDetails()
                ClearLODetails()
                RefreshLearningObjectDetails(loID, publisherDatasource)
            ElseIf e.Node.ImageIndex = 6 Then
                ' Podcast channels reuse the audio player, in the same way as the audio branch.
                Dim podcastChannelID As Integer = CType(e.Node.Tag, Integer)
                publisherDatasource.LoadRecordBriefContent(podcastChannelID, FenviNor.ClkPackage.ObjectType.dtPodcasts)

                ' Position and video to front and video the display
                Me.audioPlayer.Visible = True
                Me.audioPlayer.BringToFront()
                Me.audioPlayer.Enabled = True

                ' Change the information of the object
                ClearVideoDetails()
                ClearAudioDetails()
                ClearImageDetails()
                ClearPodcastDetails()
                ClearLODetails()
                RefreshPodcastChannelDetails(podcastChannelID, publisherDatasource)
            Else
                ' Only a node with ImageIndex 2 and a Nothing Tag skips this branch and keeps its
                ' current details. For example, ImageIndex 2 with a Tag clears the details, and so
                ' does ImageIndex 1 with no Tag.
                If e.Node.ImageIndex <> 2 OrElse e.Node.Tag IsNot Nothing Then
                    ClearAudioDetails()
                    ClearVideoDetails()
                    ClearImageDetails()
                    ClearPodcastDetails()
                    ClearLODetails()

                    ' Update the Player as well
                    Me.embeddedMediaPlayer.Visible = True
                    Me.embeddedMediaPlayer.Enabled = True
                End If
            End If

            ' The status label update and front-page hiding run after every branch, unless an
            ' earlier step threw.
            CountSyncAudioVideosAndUpdateStatusLabel(True)

            TryToHideFrontPagePanel()
        Catch ex As Exception
            GeneralLog.RecordMessage(ex, , "{7B83A2B5-02D6-4E20-8720-F9EDDADEC771}")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Selected the node when user right click the mouse
    ''' </summary>
    ''' <param name="sender">Sender of the method call</param>
    ''' <param name="e">Event Arguments</param>
    ''' <remarks></remarks>

    Private Sub libraryTreeView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles libraryTreeView.MouseDown
        ' Any mouse press on the tree starts mediaStoreCloseTimer while the media store panel is
        ' showing.
        If Me.MediaStorePanel.Visible Then
            Me.mediaStoreCloseTimer.Start()
        End If

        If e.Button = MouseButtons.Right Then
            ' Try to retrieve the node at the GUI click point and warn if false
            Dim treeNode As TreeNode
            ' GetNodeAt uses client coordinates from the event, so a press on empty tree space
            ' returns Nothing.
            treeNode = Me.libraryTreeView.GetNodeAt(e.X, e.Y)

            If treeNode Is Nothing Then
                ' The menu is cleared on empty space so that a menu built for an earlier node does
                ' not appear.
                Me.libraryTreeView.ContextMenu = Nothing
            Else

                ' Assigning SelectedNode raises AfterSelect when the node changes, so the
                ' right-clicked node's details load before its menu is built.
                Try
                    'Set the selected node which is the selected record in library tree.
                    Me.libraryTreeView.SelectedNode = treeNode

                    'Creates Context menu for shared fils and folders
                    If TypeOf treeNode.Tag Is ElvaRia.Components.CommonFolder.CLK OrElse _
                        TypeOf treeNode.Tag Is ElvaRia.Components.CommonFolder.IFolder OrElse _
                        treeNode.Tag Is ElvaRia.Components.CommonFolder.RootFolder.Instance Then
                        ' Shared-folder objects get their own menu, and RootFolder.Instance is
                        ' matched by reference. All other nodes get a menu chosen from their
                        ' ImageIndex and Tag.
                        CreateSharedFolderContextMenu(treeNode)
                    Else
                        'Creates Context menu for library tree
                        CreateLibraryTreeViewContextMenu(treeNode.ImageIndex, treeNode.Tag)
                    End If

                Catch ex As Exception
                    GeneralLog.RecordMessage(ex, , "{D8376927-C2A9-4C79-9725-2423D6DF3153}")
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Keeps the node field in step with the node the user acted on. For the right button it keeps
    ''' the node MouseDown selected, even if the pointer has moved since then. For other buttons it
    ''' selects whatever lies under the pointer.
    ''' </summary>
    Private Sub LibraryTreeView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles libraryTreeView.MouseUp
        Try
            If e.Button = MouseButtons.Right Then

                'Retrieve the selected node which is selected from above method, not the node locates next mouse posision
                Me.node = Me.libraryTreeView.SelectedNode
            Else
                ' On empty space this is Nothing, so SelectedNode, the node field and the video
                ' details are all cleared.
                Dim treeNode As TreeNode = Me.libraryTreeView.GetNodeAt(e.X, e.Y)

                ' Update the Selected node before the RestartVideoMenuItem_Click
                Me.libraryTreeView.SelectedNode = treeNode

                If treeNode Is Nothing Then ClearVideoDetails()

                Me.node = treeNode
            End If
        Catch ex As Exception
            GeneralLog.RecordMessage(ex, , "{D378C82F-B8C5-4068-8F40-B44866F39654}")
        End Try
    End Sub

#End Region

End Class
