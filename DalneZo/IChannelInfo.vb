''' <summary>
''' Channels and episodes both inherit the IPodcastContent members.
''' </summary>
Friend Interface IChannelInfo
    Inherits IPodcastContent
#Region "COPYRIGHTNOTICE, CHANNEL LINK, DESCRIPTION"

    Property CopyrightNotice As String

#End Region

#Region "SOURCE (Or PUBLISHER) project"
    'The channel is owned by a partner; the publisher identifies that partner.
    Property Publisher As String

#End Region

End Interface
