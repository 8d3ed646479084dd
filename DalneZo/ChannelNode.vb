''' <summary>
''' Tree node for a channel that keeps the channel's title and link and shows the title as its
''' label.
''' </summary>
Friend Class ChannelNode
    Inherits System.Windows.Forms.TreeNode

    Public channelTitle As String
    Public channelLink As String

    Sub New(ByVal channelTitle As String, ByVal channelLink As String)
        Me.channelTitle = channelTitle
        Me.channelLink = channelLink
        MyBase.Text = channelTitle
    End Sub
End Class
