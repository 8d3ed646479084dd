''' <summary>
''' A tree node that doubles as episode data through IEpisodeInfo, so one object can sit in a
''' TreeView and also be read as an episode record. Each interface property reads and writes its own
''' private field, while ID is auto-implemented. PermissionValue is stored alongside but is not part
''' of IEpisodeInfo. Nothing here copies Title into the node's Text, so the displayed label is
''' whatever the caller assigns and can differ from Title.
''' </summary>
Friend Class AssignedPodcastEpisodeNode
	Inherits System.Windows.Forms.TreeNode
	Implements IEpisodeInfo

	Private _EpisodeTitle As String
       Private _EpisodeLink As String
       Private _EpisodeDescription As String
	Private _PermissionValue As Integer
       Private _ChannelInfo As IChannelInfo
	Private _PublishedDate As String

	Public Property Title As String Implements IEpisodeInfo.Title
		Set
			_EpisodeTitle = Value
		End Set
		Get
			Return _EpisodeTitle
		End Get
	End Property

	Public Property URL As String Implements IEpisodeInfo.URL
		Set
			_EpisodeLink = Value
		End Set
		Get
			Return _EpisodeLink
		End Get
	End Property

       Public Property Description As String Implements IEpisodeInfo.Description
           Set
               _EpisodeDescription = Value
           End Set
           Get
               Return _EpisodeDescription
           End Get
       End Property

	Public Property PermissionValue As Integer
		Get
			Return _PermissionValue
		End Get
		Set(value As Integer)
			_PermissionValue = value
		End Set
	End Property

	Public Property ChannelInfo As IChannelInfo Implements IEpisodeInfo.ChannelInfo
		Get
			Return _ChannelInfo
		End Get
		Set(value As IChannelInfo)
			_ChannelInfo = value
		End Set
	End Property

	Public Property PublishedDate As String Implements IEpisodeInfo.PublishedDate
		Get
			Return _PublishedDate
		End Get
		Set(value As String)
			_PublishedDate = value
		End Set
	End Property

	Public Property ID As Integer Implements IEpisodeInfo.ID
End Class
