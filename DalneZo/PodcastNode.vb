''' <summary>
''' Tree node for one podcast episode that stores its title, file size, link and channel URL, and
''' labels itself with the title.
''' </summary>
Friend Class PodcastNode
    Inherits System.Windows.Forms.TreeNode

    Public podcastTitle As String
    Public podcastFileSize As Double
    Public podcastLink As String
    Public podcastChannelURL As String

    ''' <summary>
    ''' The title is copied into the node text once, so later changes to the podcastTitle field do
    ''' not change the shown label.
    ''' </summary>
    Sub New(ByVal podcastTitle As String, ByVal podcastFileSize As Double, ByVal podcastLink As String, ByVal podcastChannelURL As String)
        Me.podcastTitle = podcastTitle
        Me.podcastFileSize = podcastFileSize
        Me.podcastLink = podcastLink
        Me.podcastChannelURL = podcastChannelURL
        MyBase.Text = podcastTitle
    End Sub
End Class
