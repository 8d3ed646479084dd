''' <summary>
''' A tree node that doubles as episode data through IEpisodeInfo. Title, URL, ID, PublishedDate and
''' ChannelInfo use private fields, while Description is auto-implemented. The parameterless
''' constructor only calls the base TreeNode constructor, so Text is not derived from Title and
''' callers must set the label themselves. PublishedDate is stored as a string, so no date parsing
''' or validation happens on this node.
''' </summary>
Friend Class PodcastEpisodeNode
    Inherits System.Windows.Forms.TreeNode
    Implements IEpisodeInfo

    Private _ChannelInfo As IChannelInfo
    Private _EpisodeID As Integer
    Private _EpisodeTitle As String
    Private _EpisodeLink As String
    Public Property Description As String Implements IEpisodeInfo.Description
    Private _PublishedDate As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Property ChannelInfo As IChannelInfo Implements IEpisodeInfo.ChannelInfo
        Set(value As IChannelInfo)
            _ChannelInfo = value
        End Set
        Get
            Return _ChannelInfo
        End Get
    End Property

    Public Property ID As Integer Implements IEpisodeInfo.ID
        Set(value As Integer)
            _EpisodeID = value
        End Set
        Get
            Return _EpisodeID
        End Get
    End Property

    Public Property Title As String Implements IEpisodeInfo.Title
        Set(value As String)
            _EpisodeTitle = value
        End Set
        Get
            Return _EpisodeTitle
        End Get
    End Property

    Public Property URL As String Implements IEpisodeInfo.URL
        Set(value As String)
            _EpisodeLink = value
        End Set
        Get
            Return _EpisodeLink
        End Get
    End Property

    Public Property PublishedDate As String Implements IEpisodeInfo.PublishedDate
        Set(value As String)
            _PublishedDate = value
        End Set
        Get
            Return _PublishedDate
        End Get
    End Property

End Class
