''' <summary>
''' Tree node for a channel assigned to a library category (a CV_Videos row of ObjectTypeID 6);
''' its episodes hang below it as AssignedPodcastEpisodeNode.
''' </summary>
Friend Class AssignedPodcastChannelNode
    Inherits System.Windows.Forms.TreeNode
    Implements IChannelInfo

    Public Property ID As Integer Implements IChannelInfo.ID
    ''' <summary>
    ''' Setting Title does not change the node's displayed Text.
    ''' </summary>
    Public Property Title As String Implements IChannelInfo.Title
    Public Property URL As String Implements IChannelInfo.URL
    Public Property Description As String Implements IChannelInfo.Description
    Public Property CopyrightNotice As String Implements IChannelInfo.CopyrightNotice
    Public Property Publisher As String Implements IChannelInfo.Publisher
    Public Property PermissionValue As Integer
End Class
