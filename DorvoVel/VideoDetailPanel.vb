''' <summary>
''' Shows a video's category, name and chapter by reading and writing the text of three labels
''' directly, so the labels hold the only copy of these values. On load it sets the title label's
''' text and rebuilds its font at size 8.25, keeping the current family, style and unit. Any
''' exception during that setup goes to CvLog.RecordMessage with a fixed identifier string instead
''' of being thrown.
''' </summary>
Class VideoDetailPanel

    Friend Property VideoCategory() As String
        Get
            Return lblVideoCate.Text
        End Get
        Set(ByVal value As String)
            lblVideoCate.Text = value
        End Set
    End Property
    Friend Property VideoName() As String
        Get
            Return lblVideoName.Text
        End Get
        Set(ByVal value As String)
            lblVideoName.Text = value
        End Set
    End Property
    Friend Property VideoChapter() As String
        Get
            Return lblVideoChapter.Text
        End Get
        Set(ByVal value As String)
            lblVideoChapter.Text = value
        End Set
    End Property

    Private Sub VideoDetailPanel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles MyBase.Load
        Try
            lblDetailTitle.Text = "Video Details"
            lblDetailTitle.Font = New Drawing.Font(lblDetailTitle.Font.FontFamily.Name, 8.25, _
                                                   lblDetailTitle.Font.Style, lblDetailTitle.Font.Unit)
        Catch ex As Exception
            CvLog.RecordMessage(ex, Nothing, "{603770A4-1823-4de6-81A8-879D16FDD38F}")
        End Try
    End Sub


End Class
