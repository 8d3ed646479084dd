<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PodcastChannelManager
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
            Try
                If Not podcastMgr Is Nothing Then
                    podcastMgr.Dispose()
                End If
            Catch
            End Try
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents URLLabel As System.Windows.Forms.Label
    Friend WithEvents txtFeedUrl As System.Windows.Forms.TextBox
    Friend WithEvents addFeedButton As System.Windows.Forms.Button
    Friend WithEvents renvoVelLabel As ElvaRia.CvControls.GradientLabel
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Friend WithEvents elvariaCategoriesView As System.Windows.Forms.TreeView
    Friend WithEvents podcastLibraryLabel As ElvaRia.CvControls.GradientLabel
    Friend WithEvents AssignButton As System.Windows.Forms.Button
    Friend WithEvents channelTreeView As TreeViewMS.TreeViewMS
    Friend WithEvents iconList As System.Windows.Forms.ImageList

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PodcastChannelManager))
        Me.URLLabel = New System.Windows.Forms.Label
        Me.txtFeedUrl = New System.Windows.Forms.TextBox
        Me.addFeedButton = New System.Windows.Forms.Button
        Me.elvariaCategoriesView = New System.Windows.Forms.TreeView
        Me.iconList = New System.Windows.Forms.ImageList(Me.components)
        Me.AssignButton = New System.Windows.Forms.Button
        Me.channelTreeView = New TreeViewMS.TreeViewMS
        Me.renvoVelLabel = New ElvaRia.CvControls.GradientLabel
        Me.podcastLibraryLabel = New ElvaRia.CvControls.GradientLabel
        Me.refreshChannelButton = New GradientLinkLabel
        Me.SuspendLayout()
        '
        'URLLabel
        '
        Me.URLLabel.Location = New System.Drawing.Point(16, 12)
        Me.URLLabel.Name = "URLLabel"
        Me.URLLabel.Size = New System.Drawing.Size(80, 16)
        Me.URLLabel.TabIndex = 26
        Me.URLLabel.Text = "Podcast URL:"
        '
        'txtFeedUrl
        '
        Me.txtFeedUrl.Location = New System.Drawing.Point(96, 8)
        Me.txtFeedUrl.Name = "txtFeedUrl"
        Me.txtFeedUrl.Size = New System.Drawing.Size(392, 20)
        Me.txtFeedUrl.TabIndex = 1
        '
        'addFeedButton
        '
        Me.addFeedButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.addFeedButton.Location = New System.Drawing.Point(504, 8)
        Me.addFeedButton.Name = "addFeedButton"
        Me.addFeedButton.Size = New System.Drawing.Size(88, 20)
        Me.addFeedButton.TabIndex = 2
        Me.addFeedButton.Text = "Add Channel"
        '
        'elvariaCategoriesView
        '
        Me.elvariaCategoriesView.AllowDrop = True
        Me.elvariaCategoriesView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.elvariaCategoriesView.HideSelection = False
        Me.elvariaCategoriesView.ImageIndex = 0
        Me.elvariaCategoriesView.ImageList = Me.iconList
        Me.elvariaCategoriesView.Location = New System.Drawing.Point(504, 64)
        Me.elvariaCategoriesView.Name = "elvariaCategoriesView"
        Me.elvariaCategoriesView.SelectedImageIndex = 0
        Me.elvariaCategoriesView.ShowRootLines = False
        Me.elvariaCategoriesView.Size = New System.Drawing.Size(448, 552)
        Me.elvariaCategoriesView.TabIndex = 6
        '
        'iconList
        '
        Me.iconList.ImageStream = CType(resources.GetObject("iconList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.iconList.TransparentColor = System.Drawing.Color.Transparent
        Me.iconList.Images.SetKeyName(0, "library-icon32x32.png")
        Me.iconList.Images.SetKeyName(1, "closed-folder-icon32x32.png")
        Me.iconList.Images.SetKeyName(2, "audio-icon32x32.png")
        Me.iconList.Images.SetKeyName(3, "podcast-icon32x32.png")
        Me.iconList.Images.SetKeyName(4, "open-folder-icon32x32.png")
        '
        'AssignButton
        '
        Me.AssignButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.AssignButton.Enabled = False
        Me.AssignButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.AssignButton.Location = New System.Drawing.Point(456, 314)
        Me.AssignButton.Name = "AssignButton"
        Me.AssignButton.Size = New System.Drawing.Size(48, 40)
        Me.AssignButton.TabIndex = 5
        Me.AssignButton.Text = "Import -->"
        '
        'channelTreeView
        '
        Me.channelTreeView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.channelTreeView.HideSelection = False
        Me.channelTreeView.ImageIndex = 0
        Me.channelTreeView.ImageList = Me.iconList
        Me.channelTreeView.Location = New System.Drawing.Point(0, 64)
        Me.channelTreeView.Name = "channelTreeView"
        Me.channelTreeView.SelectedImageIndex = 0
        Me.channelTreeView.SelectedNodes = CType(resources.GetObject("channelTreeView.SelectedNodes"), System.Collections.ArrayList)
        Me.channelTreeView.Size = New System.Drawing.Size(456, 552)
        Me.channelTreeView.TabIndex = 3
        '
        'renvoVelLabel
        '
        Me.renvoVelLabel.BackColor = System.Drawing.Color.Transparent
        Me.renvoVelLabel.BeginColor = System.Drawing.Color.DodgerBlue
        Me.renvoVelLabel.CornerRadius = 0
        Me.renvoVelLabel.EndColor = System.Drawing.Color.DarkBlue
        Me.renvoVelLabel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.renvoVelLabel.ForeColor = System.Drawing.SystemColors.Control
        Me.renvoVelLabel.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.renvoVelLabel.Location = New System.Drawing.Point(504, 40)
        Me.renvoVelLabel.Name = "renvoVelLabel"
        Me.renvoVelLabel.Size = New System.Drawing.Size(456, 24)
        Me.renvoVelLabel.TabIndex = 23
        Me.renvoVelLabel.Text = "ElvaRia Publisher"
        Me.renvoVelLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'podcastLibraryLabel
        '
        Me.podcastLibraryLabel.BackColor = System.Drawing.Color.Black
        Me.podcastLibraryLabel.BeginColor = System.Drawing.Color.DodgerBlue
        Me.podcastLibraryLabel.CornerRadius = 0
        Me.podcastLibraryLabel.EndColor = System.Drawing.Color.DarkBlue
        Me.podcastLibraryLabel.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.podcastLibraryLabel.ForeColor = System.Drawing.SystemColors.Control
        Me.podcastLibraryLabel.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.podcastLibraryLabel.Location = New System.Drawing.Point(0, 40)
        Me.podcastLibraryLabel.Name = "podcastLibraryLabel"
        Me.podcastLibraryLabel.Size = New System.Drawing.Size(444, 24)
        Me.podcastLibraryLabel.TabIndex = 21
        Me.podcastLibraryLabel.Text = "Podcast Channel List"
        Me.podcastLibraryLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'refreshChannelButton
        '
        Me.refreshChannelButton.BackColor = System.Drawing.Color.Transparent
        Me.refreshChannelButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.refreshChannelButton.LinkColor = System.Drawing.Color.White
        Me.refreshChannelButton.Location = New System.Drawing.Point(404, 40)
        Me.refreshChannelButton.Name = "refreshChannelButton"
        Me.refreshChannelButton.Size = New System.Drawing.Size(52, 24)
        Me.refreshChannelButton.TabIndex = 4
        Me.refreshChannelButton.TabStop = True
        Me.refreshChannelButton.Text = "Refresh    "
        Me.refreshChannelButton.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PodcastChannelManager
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(952, 626)
        Me.Controls.Add(Me.refreshChannelButton)
        Me.Controls.Add(Me.URLLabel)
        Me.Controls.Add(Me.txtFeedUrl)
        Me.Controls.Add(Me.addFeedButton)
        Me.Controls.Add(Me.renvoVelLabel)
        Me.Controls.Add(Me.elvariaCategoriesView)
        Me.Controls.Add(Me.podcastLibraryLabel)
        Me.Controls.Add(Me.AssignButton)
        Me.Controls.Add(Me.channelTreeView)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(960, 660)
        Me.Name = "PodcastChannelManager"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia Podcast Manager"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents refreshChannelButton As GradientLinkLabel
End Class
