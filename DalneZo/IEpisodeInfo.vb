''' <summary>
''' Podcast content for one episode, linked to its channel and carrying its publish date as text.
''' </summary>
Friend Interface IEpisodeInfo
    Inherits IPodcastContent

    Property ChannelInfo As IChannelInfo

#Region "PUBLISH DATE"

    Property PublishedDate As String

#Region "SEASON INFO"

#End Region

#Region "GUEST SPEAKERS, TAGS"

#End Region

#End Region

End Interface
