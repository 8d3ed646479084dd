Partial Class PodCastForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
            downloadQueueThread.Interrupt()
            downloadQueueThread.Join()

        Catch ex As Exception
            Log.al("dispose : " + ex.ToString)
        End Try
    End Sub

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PodCastForm))
        Me.txtFeedUrl = New System.Windows.Forms.TextBox
        Me.URLLabel = New System.Windows.Forms.Label
        Me.channelView = New System.Windows.Forms.ListView
        Me.episodeView = New System.Windows.Forms.ListView
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.podCastPage = New System.Windows.Forms.TabPage
        Me.lblAvailableEpisodes = New ElvaRia.CvControls.GradientLabel
        Me.lblChannelList = New ElvaRia.CvControls.GradientLabel
        Me.downloadManagement = New System.Windows.Forms.TabPage
        Me.lblDownloadedEpisodes = New ElvaRia.CvControls.GradientLabel
        Me.lblTransferQueue = New ElvaRia.CvControls.GradientLabel
        Me.downloadedEpisodeView = New System.Windows.Forms.ListView
        Me.queueView = New DalneZo.ListViewDoubleBuffered
        Me.podcastManagement = New System.Windows.Forms.TabPage
        Me.lblLibraryCategoryTree = New ElvaRia.CvControls.GradientLabel
        Me.lblDownloadedEpisodesTree = New ElvaRia.CvControls.GradientLabel
        Me.AssignButton = New System.Windows.Forms.Button
        Me.elvariaCategoriesView = New System.Windows.Forms.TreeView
        Me.treeviewIconList = New System.Windows.Forms.ImageList(Me.components)
        Me.channelTreeView = New TreeViewMS.TreeViewMS
        Me.addFeedButton = New System.Windows.Forms.Button
        Me.TabControl1.SuspendLayout()
        Me.podCastPage.SuspendLayout()
        Me.downloadManagement.SuspendLayout()
        Me.podcastManagement.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtFeedUrl
        '
        Me.txtFeedUrl.Location = New System.Drawing.Point(48, 8)
        Me.txtFeedUrl.Name = "txtFeedUrl"
        Me.txtFeedUrl.Size = New System.Drawing.Size(392, 20)
        Me.txtFeedUrl.TabIndex = 1
        '
        'URLLabel
        '
        Me.URLLabel.Location = New System.Drawing.Point(8, 12)
        Me.URLLabel.Name = "URLLabel"
        Me.URLLabel.Size = New System.Drawing.Size(32, 20)
        Me.URLLabel.TabIndex = 2
        Me.URLLabel.Text = "URL:"
        '
        'channelView
        '
        Me.channelView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.channelView.BackColor = System.Drawing.Color.White
        Me.channelView.FullRowSelect = True
        Me.channelView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.channelView.HideSelection = False
        Me.channelView.Location = New System.Drawing.Point(0, 24)
        Me.channelView.MultiSelect = False
        Me.channelView.Name = "channelView"
        Me.channelView.Size = New System.Drawing.Size(944, 240)
        Me.channelView.TabIndex = 3
        Me.channelView.Tag = ""
        Me.channelView.UseCompatibleStateImageBehavior = False
        Me.channelView.View = System.Windows.Forms.View.Details
        '
        'episodeView
        '
        Me.episodeView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.episodeView.BackColor = System.Drawing.Color.White
        Me.episodeView.FullRowSelect = True
        Me.episodeView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.episodeView.HideSelection = False
        Me.episodeView.Location = New System.Drawing.Point(0, 288)
        Me.episodeView.Name = "episodeView"
        Me.episodeView.Size = New System.Drawing.Size(944, 272)
        Me.episodeView.TabIndex = 4
        Me.episodeView.UseCompatibleStateImageBehavior = False
        Me.episodeView.View = System.Windows.Forms.View.Details
        '
        'TabControl1
        '
        Me.TabControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControl1.Controls.Add(Me.podCastPage)
        Me.TabControl1.Controls.Add(Me.downloadManagement)
        Me.TabControl1.Controls.Add(Me.podcastManagement)
        Me.TabControl1.Location = New System.Drawing.Point(0, 40)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(952, 583)
        Me.TabControl1.TabIndex = 7
        '
        'podCastPage
        '
        Me.podCastPage.BackColor = System.Drawing.SystemColors.Control
        Me.podCastPage.Controls.Add(Me.lblAvailableEpisodes)
        Me.podCastPage.Controls.Add(Me.channelView)
        Me.podCastPage.Controls.Add(Me.episodeView)
        Me.podCastPage.Controls.Add(Me.lblChannelList)
        Me.podCastPage.Location = New System.Drawing.Point(4, 22)
        Me.podCastPage.Name = "podCastPage"
        Me.podCastPage.Size = New System.Drawing.Size(944, 557)
        Me.podCastPage.TabIndex = 1
        Me.podCastPage.Text = "Podcast List"
        '
        'lblAvailableEpisodes
        '
        Me.lblAvailableEpisodes.BackColor = System.Drawing.Color.Transparent
        Me.lblAvailableEpisodes.BeginColor = System.Drawing.Color.DodgerBlue
        Me.lblAvailableEpisodes.CornerRadius = 0
        Me.lblAvailableEpisodes.EndColor = System.Drawing.Color.DarkBlue
        Me.lblAvailableEpisodes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblAvailableEpisodes.ForeColor = System.Drawing.SystemColors.Control
        Me.lblAvailableEpisodes.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblAvailableEpisodes.Location = New System.Drawing.Point(0, 264)
        Me.lblAvailableEpisodes.Name = "lblAvailableEpisodes"
        Me.lblAvailableEpisodes.Size = New System.Drawing.Size(944, 24)
        Me.lblAvailableEpisodes.TabIndex = 9
        Me.lblAvailableEpisodes.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblChannelList
        '
        Me.lblChannelList.BackColor = System.Drawing.Color.Transparent
        Me.lblChannelList.BeginColor = System.Drawing.Color.DodgerBlue
        Me.lblChannelList.CornerRadius = 0
        Me.lblChannelList.EndColor = System.Drawing.Color.DarkBlue
        Me.lblChannelList.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblChannelList.ForeColor = System.Drawing.SystemColors.Control
        Me.lblChannelList.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblChannelList.Location = New System.Drawing.Point(0, 0)
        Me.lblChannelList.Name = "lblChannelList"
        Me.lblChannelList.Size = New System.Drawing.Size(944, 24)
        Me.lblChannelList.TabIndex = 8
        Me.lblChannelList.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'downloadManagement
        '
        Me.downloadManagement.Controls.Add(Me.lblDownloadedEpisodes)
        Me.downloadManagement.Controls.Add(Me.lblTransferQueue)
        Me.downloadManagement.Controls.Add(Me.downloadedEpisodeView)
        Me.downloadManagement.Controls.Add(Me.queueView)
        Me.downloadManagement.Location = New System.Drawing.Point(4, 22)
        Me.downloadManagement.Name = "downloadManagement"
        Me.downloadManagement.Size = New System.Drawing.Size(944, 557)
        Me.downloadManagement.TabIndex = 0
        Me.downloadManagement.Text = "Download Management"
        '
        'lblDownloadedEpisodes
        '
        Me.lblDownloadedEpisodes.BackColor = System.Drawing.Color.Transparent
        Me.lblDownloadedEpisodes.BeginColor = System.Drawing.Color.DodgerBlue
        Me.lblDownloadedEpisodes.CornerRadius = 0
        Me.lblDownloadedEpisodes.EndColor = System.Drawing.Color.DarkBlue
        Me.lblDownloadedEpisodes.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblDownloadedEpisodes.ForeColor = System.Drawing.SystemColors.Control
        Me.lblDownloadedEpisodes.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblDownloadedEpisodes.Location = New System.Drawing.Point(0, 264)
        Me.lblDownloadedEpisodes.Name = "lblDownloadedEpisodes"
        Me.lblDownloadedEpisodes.Size = New System.Drawing.Size(944, 24)
        Me.lblDownloadedEpisodes.TabIndex = 10
        Me.lblDownloadedEpisodes.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTransferQueue
        '
        Me.lblTransferQueue.BackColor = System.Drawing.Color.Transparent
        Me.lblTransferQueue.BeginColor = System.Drawing.Color.DodgerBlue
        Me.lblTransferQueue.CornerRadius = 0
        Me.lblTransferQueue.EndColor = System.Drawing.Color.DarkBlue
        Me.lblTransferQueue.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblTransferQueue.ForeColor = System.Drawing.SystemColors.Control
        Me.lblTransferQueue.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblTransferQueue.Location = New System.Drawing.Point(0, 0)
        Me.lblTransferQueue.Name = "lblTransferQueue"
        Me.lblTransferQueue.Size = New System.Drawing.Size(944, 24)
        Me.lblTransferQueue.TabIndex = 9
        Me.lblTransferQueue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'downloadedEpisodeView
        '
        Me.downloadedEpisodeView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.downloadedEpisodeView.BackColor = System.Drawing.Color.White
        Me.downloadedEpisodeView.FullRowSelect = True
        Me.downloadedEpisodeView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.downloadedEpisodeView.Location = New System.Drawing.Point(0, 288)
        Me.downloadedEpisodeView.Name = "downloadedEpisodeView"
        Me.downloadedEpisodeView.Size = New System.Drawing.Size(944, 272)
        Me.downloadedEpisodeView.TabIndex = 1
        Me.downloadedEpisodeView.UseCompatibleStateImageBehavior = False
        Me.downloadedEpisodeView.View = System.Windows.Forms.View.Details
        '
        'queueView
        '
        Me.queueView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.queueView.BackColor = System.Drawing.Color.White
        Me.queueView.FullRowSelect = True
        Me.queueView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.queueView.HideSelection = False
        Me.queueView.Location = New System.Drawing.Point(0, 24)
        Me.queueView.Name = "queueView"
        Me.queueView.Size = New System.Drawing.Size(944, 240)
        Me.queueView.TabIndex = 0
        Me.queueView.UseCompatibleStateImageBehavior = False
        Me.queueView.View = System.Windows.Forms.View.Details
        '
        'podcastManagement
        '
        Me.podcastManagement.Controls.Add(Me.lblLibraryCategoryTree)
        Me.podcastManagement.Controls.Add(Me.lblDownloadedEpisodesTree)
        Me.podcastManagement.Controls.Add(Me.AssignButton)
        Me.podcastManagement.Controls.Add(Me.elvariaCategoriesView)
        Me.podcastManagement.Controls.Add(Me.channelTreeView)
        Me.podcastManagement.Location = New System.Drawing.Point(4, 22)
        Me.podcastManagement.Name = "podcastManagement"
        Me.podcastManagement.Size = New System.Drawing.Size(944, 557)
        Me.podcastManagement.TabIndex = 2
        Me.podcastManagement.Text = "Podcast Management"
        '
        'lblLibraryCategoryTree
        '
        Me.lblLibraryCategoryTree.BackColor = System.Drawing.Color.Transparent
        Me.lblLibraryCategoryTree.BeginColor = System.Drawing.Color.DodgerBlue
        Me.lblLibraryCategoryTree.CornerRadius = 0
        Me.lblLibraryCategoryTree.EndColor = System.Drawing.Color.DarkBlue
        Me.lblLibraryCategoryTree.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblLibraryCategoryTree.ForeColor = System.Drawing.SystemColors.Control
        Me.lblLibraryCategoryTree.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblLibraryCategoryTree.Location = New System.Drawing.Point(496, 0)
        Me.lblLibraryCategoryTree.Name = "lblLibraryCategoryTree"
        Me.lblLibraryCategoryTree.Size = New System.Drawing.Size(448, 24)
        Me.lblLibraryCategoryTree.TabIndex = 11
        Me.lblLibraryCategoryTree.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDownloadedEpisodesTree
        '
        Me.lblDownloadedEpisodesTree.BackColor = System.Drawing.Color.Transparent
        Me.lblDownloadedEpisodesTree.BeginColor = System.Drawing.Color.DodgerBlue
        Me.lblDownloadedEpisodesTree.CornerRadius = 0
        Me.lblDownloadedEpisodesTree.EndColor = System.Drawing.Color.DarkBlue
        Me.lblDownloadedEpisodesTree.FlatStyle = System.Windows.Forms.FlatStyle.Popup
        Me.lblDownloadedEpisodesTree.ForeColor = System.Drawing.SystemColors.Control
        Me.lblDownloadedEpisodesTree.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblDownloadedEpisodesTree.Location = New System.Drawing.Point(0, 0)
        Me.lblDownloadedEpisodesTree.Name = "lblDownloadedEpisodesTree"
        Me.lblDownloadedEpisodesTree.Size = New System.Drawing.Size(448, 24)
        Me.lblDownloadedEpisodesTree.TabIndex = 10
        Me.lblDownloadedEpisodesTree.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'AssignButton
        '
        Me.AssignButton.Anchor = System.Windows.Forms.AnchorStyles.None
        Me.AssignButton.Enabled = False
        Me.AssignButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.AssignButton.Location = New System.Drawing.Point(448, 216)
        Me.AssignButton.Name = "AssignButton"
        Me.AssignButton.Size = New System.Drawing.Size(48, 40)
        Me.AssignButton.TabIndex = 2
        Me.AssignButton.Text = "Import -->"
        '
        'elvariaCategoriesView
        '
        Me.elvariaCategoriesView.AllowDrop = True
        Me.elvariaCategoriesView.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.elvariaCategoriesView.HideSelection = False
        Me.elvariaCategoriesView.ImageIndex = 0
        Me.elvariaCategoriesView.ImageList = Me.treeviewIconList
        Me.elvariaCategoriesView.Location = New System.Drawing.Point(496, 24)
        Me.elvariaCategoriesView.Name = "elvariaCategoriesView"
        Me.elvariaCategoriesView.SelectedImageIndex = 0
        Me.elvariaCategoriesView.ShowRootLines = False
        Me.elvariaCategoriesView.Size = New System.Drawing.Size(448, 528)
        Me.elvariaCategoriesView.TabIndex = 1
        '
        'treeviewIconList
        '
        Me.treeviewIconList.ImageStream = CType(resources.GetObject("treeviewIconList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.treeviewIconList.TransparentColor = System.Drawing.Color.Transparent
        Me.treeviewIconList.Images.SetKeyName(0, "library-icon32x32.png")
        Me.treeviewIconList.Images.SetKeyName(1, "closed-folder-icon32x32.png")
        Me.treeviewIconList.Images.SetKeyName(2, "audio-icon32x32.png")
        Me.treeviewIconList.Images.SetKeyName(3, "open-folder-icon32x32.png")
        '
        'channelTreeView
        '
        Me.channelTreeView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                        Or System.Windows.Forms.AnchorStyles.Left) _
                        Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.channelTreeView.HideSelection = False
        Me.channelTreeView.ImageIndex = 0
        Me.channelTreeView.ImageList = Me.treeviewIconList
        Me.channelTreeView.Location = New System.Drawing.Point(0, 24)
        Me.channelTreeView.Name = "channelTreeView"
        Me.channelTreeView.SelectedImageIndex = 0
        Me.channelTreeView.SelectedNodes = CType(resources.GetObject("channelTreeView.SelectedNodes"), System.Collections.ArrayList)
        Me.channelTreeView.Size = New System.Drawing.Size(448, 528)
        Me.channelTreeView.TabIndex = 0
        '
        'addFeedButton
        '
        Me.addFeedButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.addFeedButton.Location = New System.Drawing.Point(448, 8)
        Me.addFeedButton.Name = "addFeedButton"
        Me.addFeedButton.Size = New System.Drawing.Size(88, 20)
        Me.addFeedButton.TabIndex = 0
        Me.addFeedButton.Text = "Add Channel"
        '
        'PodCastForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(952, 626)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.URLLabel)
        Me.Controls.Add(Me.txtFeedUrl)
        Me.Controls.Add(Me.addFeedButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(960, 660)
        Me.Name = "PodCastForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia Podcast Download Manager"
        Me.TabControl1.ResumeLayout(False)
        Me.podCastPage.ResumeLayout(False)
        Me.downloadManagement.ResumeLayout(False)
        Me.podcastManagement.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

    Private WithEvents channelView As System.Windows.Forms.ListView
    Private WithEvents episodeView As System.Windows.Forms.ListView
    Private WithEvents txtFeedUrl As System.Windows.Forms.TextBox
    Private WithEvents URLLabel As System.Windows.Forms.Label
    Private WithEvents TabControl1 As System.Windows.Forms.TabControl
    Private WithEvents podCastPage As System.Windows.Forms.TabPage
    Private WithEvents queueView As ListViewDoubleBuffered
    Private WithEvents podcastManagement As System.Windows.Forms.TabPage
    Private WithEvents downloadedEpisodeView As System.Windows.Forms.ListView
    Private WithEvents channelTreeView As TreeViewMS.TreeViewMS
    Private WithEvents elvariaCategoriesView As System.Windows.Forms.TreeView
    Private WithEvents AssignButton As System.Windows.Forms.Button
    Private WithEvents addFeedButton As System.Windows.Forms.Button
    Private WithEvents downloadManagement As System.Windows.Forms.TabPage
    Private WithEvents lblChannelList As ElvaRia.CvControls.GradientLabel
    Private WithEvents lblAvailableEpisodes As ElvaRia.CvControls.GradientLabel
    Private WithEvents lblTransferQueue As ElvaRia.CvControls.GradientLabel
    Private WithEvents lblDownloadedEpisodes As ElvaRia.CvControls.GradientLabel
    Private WithEvents lblDownloadedEpisodesTree As ElvaRia.CvControls.GradientLabel
    Private WithEvents lblLibraryCategoryTree As ElvaRia.CvControls.GradientLabel
    Friend WithEvents treeviewIconList As System.Windows.Forms.ImageList
End Class
