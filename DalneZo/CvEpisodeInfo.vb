''' <summary>
''' A plain episode record implementing IEpisodeInfo with auto-implemented properties only.
''' ChannelInfo holds a reference to an IChannelInfo object, and PublishedDate is kept as unparsed
''' text.
''' </summary>
Friend Class CvEpisodeInfo
	Implements IEpisodeInfo

	Public Property ChannelInfo As IChannelInfo Implements IEpisodeInfo.ChannelInfo
	Public Property PublishedDate As String Implements IEpisodeInfo.PublishedDate
	Public Property Description As String Implements IEpisodeInfo.Description
	Public Property ID As Integer Implements IEpisodeInfo.ID
	Public Property Title As String Implements IEpisodeInfo.Title
       Public Property URL As String Implements IEpisodeInfo.URL
End Class
