''' <summary>
''' A plain channel record implementing IChannelInfo with auto-implemented properties only. It holds
''' the same fields as PodcastChannelNode but does not inherit from TreeNode.
''' </summary>
Friend Class CvChannelInfo
	Implements IChannelInfo

	Public Property CopyrightNotice As String Implements IChannelInfo.CopyrightNotice
	Public Property Publisher As String Implements IChannelInfo.Publisher
       Public Property Description As String Implements IChannelInfo.Description
       Public Property ID As Integer Implements IChannelInfo.ID
       Public Property Title As String Implements IChannelInfo.Title
       Public Property URL As String Implements IChannelInfo.URL

End Class
