Imports FenviNor.ElvaRiaVideo

''' <summary>
''' Fills the library category tree of the podcast channel manager.
''' </summary>
Friend Class CvUiUtil

    ''' <summary>
    ''' Rebuilds the tree from the library: "My Library" with its categories, the podcast channels
    ''' assigned to each category and their episodes.
    ''' </summary>
    Public Shared Sub RefreshCategoryTree(ByVal tree As TreeView, ByVal podcastMgr As PodcastInfoManager)
        Dim dsLib As FenviNor.ElvaRiaVideo = podcastMgr.GetPodcastLibraryInfo()

        tree.BeginUpdate()
        Try
            tree.Nodes.Clear()
            Dim rootNode As New CvCategoryNode(0, "My Library")
            rootNode.ImageIndex = 0
            rootNode.SelectedImageIndex = 0
            AddCategoryNodes(rootNode, dsLib)
            tree.Nodes.Add(rootNode)
            rootNode.Expand()
        Finally
            tree.EndUpdate()
        End Try
    End Sub

    Private Shared Sub AddCategoryNodes(ByVal parentNode As CvCategoryNode, ByVal dsLib As FenviNor.ElvaRiaVideo)
        For Each categoryRow As CV_CategoriesRow In dsLib.CV_Categories.Where(Function(r) r.ParentID = parentNode.ID).OrderBy(Function(r) r.CategoryTitle)
            Dim categoryNode As New CvCategoryNode(categoryRow.ID, categoryRow.CategoryTitle)
            categoryNode.PermissionValue = categoryRow.PermissionValue
            categoryNode.ImageIndex = 1
            categoryNode.SelectedImageIndex = 1
            AddCategoryNodes(categoryNode, dsLib)
            parentNode.Nodes.Add(categoryNode)
        Next

        For Each recordRow As CV_VideosRow In dsLib.CV_Videos.Where(Function(r) r.CategoryID = parentNode.ID)
            Dim channelNode As AssignedPodcastChannelNode = PodcastInfoManager.GetChannelInfo(Of AssignedPodcastChannelNode)(recordRow)
            channelNode.PermissionValue = recordRow.PermissionValue
            channelNode.Text = channelNode.Title
            channelNode.ImageIndex = 3
            channelNode.SelectedImageIndex = 3
            For Each episodeRow As CV_PodcastEpisodesRow In dsLib.CV_PodcastEpisodes.Where(Function(r) r.VideoID = recordRow.ID)
                Dim episodeNode As AssignedPodcastEpisodeNode = PodcastInfoManager.GetEpisodeInfo(Of AssignedPodcastEpisodeNode)(episodeRow)
                episodeNode.ChannelInfo = channelNode
                episodeNode.PermissionValue = episodeRow.PermissionValue
                episodeNode.Text = episodeNode.Title
                episodeNode.ImageIndex = 2
                episodeNode.SelectedImageIndex = 2
                channelNode.Nodes.Add(episodeNode)
            Next
            parentNode.Nodes.Add(channelNode)
        Next
    End Sub

    ''' <summary>
    ''' Expands, below node, every assigned channel whose ID is in channelIDs and shows it.
    ''' </summary>
    Public Shared Sub ExpandChannelNodes(ByVal node As TreeNode, ByVal channelIDs As List(Of Integer))
        If channelIDs Is Nothing Then Return
        For Each childNode As TreeNode In node.Nodes
            If TypeOf childNode Is AssignedPodcastChannelNode AndAlso channelIDs.Contains(CType(childNode, AssignedPodcastChannelNode).ID) Then
                childNode.Expand()
                childNode.EnsureVisible()
            Else
                ExpandChannelNodes(childNode, channelIDs)
            End If
        Next
    End Sub

End Class
