<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents primarySplitter As System.Windows.Forms.Splitter
    Friend WithEvents rightPanel As System.Windows.Forms.Panel
    Friend WithEvents treeviewImageList As System.Windows.Forms.ImageList
    Friend WithEvents listviewImageList As System.Windows.Forms.ImageList
    Friend WithEvents LeftSplitter3 As System.Windows.Forms.Splitter
   Friend WithEvents localVideoListView As System.Windows.Forms.ListView
   Friend WithEvents titleColumn2Header As System.Windows.Forms.ColumnHeader
    Friend WithEvents iconColumn2Header As System.Windows.Forms.ColumnHeader

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Me.components = New System.ComponentModel.Container()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
      Me.treeviewImageList = New System.Windows.Forms.ImageList(Me.components)
      Me.primarySplitter = New System.Windows.Forms.Splitter()
      Me.rightPanel = New System.Windows.Forms.Panel()
      Me.wbrLandingPage = New System.Windows.Forms.WebBrowser()
      Me.localVideoListView = New System.Windows.Forms.ListView()
      Me.iconColumn2Header = New System.Windows.Forms.ColumnHeader()
      Me.titleColumn2Header = New System.Windows.Forms.ColumnHeader()
      Me.listviewImageList = New System.Windows.Forms.ImageList(Me.components)
      Me.lblContributeTo = New System.Windows.Forms.Label()
      Me.localServerTreeView = New System.Windows.Forms.TreeView()
      Me.leftPanel = New System.Windows.Forms.Panel()
      Me.pnlUpperLeft = New System.Windows.Forms.Panel()
      Me.lblSignOut = New System.Windows.Forms.Label()
      Me.rightPanel.SuspendLayout()
      Me.leftPanel.SuspendLayout()
      Me.pnlUpperLeft.SuspendLayout()
      Me.SuspendLayout()
      '
      'treeviewImageList
      '
      Me.treeviewImageList.ImageStream = CType(resources.GetObject("treeviewImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
      Me.treeviewImageList.TransparentColor = System.Drawing.Color.Transparent
      Me.treeviewImageList.Images.SetKeyName(0, "library-icon32x32.png")
      Me.treeviewImageList.Images.SetKeyName(1, "closed-folder-icon32x32.png")
      Me.treeviewImageList.Images.SetKeyName(2, "open-folder-icon32x32.png")
      '
      'primarySplitter
      '
      Me.primarySplitter.BackColor = System.Drawing.SystemColors.ActiveCaption
      Me.primarySplitter.Location = New System.Drawing.Point(302, 24)
      Me.primarySplitter.MinExtra = 400
      Me.primarySplitter.MinSize = 240
      Me.primarySplitter.Name = "primarySplitter"
      Me.primarySplitter.Size = New System.Drawing.Size(4, 642)
      Me.primarySplitter.TabIndex = 1
      Me.primarySplitter.TabStop = False
      '
      'rightPanel
      '
      Me.rightPanel.BackColor = System.Drawing.Color.White
      Me.rightPanel.Controls.Add(Me.wbrLandingPage)
      Me.rightPanel.Controls.Add(Me.localVideoListView)
      Me.rightPanel.Dock = System.Windows.Forms.DockStyle.Fill
      Me.rightPanel.Location = New System.Drawing.Point(306, 24)
      Me.rightPanel.Name = "rightPanel"
      Me.rightPanel.Size = New System.Drawing.Size(804, 642)
      Me.rightPanel.TabIndex = 2
      '
      'wbrLandingPage
      '
      Me.wbrLandingPage.Dock = System.Windows.Forms.DockStyle.Fill
      Me.wbrLandingPage.Location = New System.Drawing.Point(0, 0)
      Me.wbrLandingPage.MinimumSize = New System.Drawing.Size(20, 20)
      Me.wbrLandingPage.Name = "wbrLandingPage"
      Me.wbrLandingPage.Size = New System.Drawing.Size(804, 642)
      Me.wbrLandingPage.TabIndex = 3
      Me.wbrLandingPage.Url = New System.Uri("https://static.videoportal.example/pages/au/ExchangeLink.html", System.UriKind.Absolute)
      '
      'localVideoListView
      '
      Me.localVideoListView.BackColor = System.Drawing.Color.White
      Me.localVideoListView.BorderStyle = System.Windows.Forms.BorderStyle.None
      Me.localVideoListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.iconColumn2Header, Me.titleColumn2Header})
      Me.localVideoListView.Dock = System.Windows.Forms.DockStyle.Fill
      Me.localVideoListView.FullRowSelect = True
      Me.localVideoListView.Location = New System.Drawing.Point(0, 0)
      Me.localVideoListView.MultiSelect = False
      Me.localVideoListView.Name = "localVideoListView"
      Me.localVideoListView.Size = New System.Drawing.Size(804, 642)
      Me.localVideoListView.SmallImageList = Me.listviewImageList
      Me.localVideoListView.Sorting = System.Windows.Forms.SortOrder.Ascending
      Me.localVideoListView.TabIndex = 2
      Me.localVideoListView.UseCompatibleStateImageBehavior = False
      Me.localVideoListView.View = System.Windows.Forms.View.Details
      Me.localVideoListView.Visible = False
      '
      'iconColumn2Header
      '
      Me.iconColumn2Header.Text = ""
      Me.iconColumn2Header.Width = 36
      '
      'titleColumn2Header
      '
      Me.titleColumn2Header.Text = "Video Title"
      Me.titleColumn2Header.Width = 765
      '
      'listviewImageList
      '
      Me.listviewImageList.ImageStream = CType(resources.GetObject("listviewImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
      Me.listviewImageList.TransparentColor = System.Drawing.Color.Transparent
      Me.listviewImageList.Images.SetKeyName(0, "video-icon32x32.png")
      '
      'lblContributeTo
      '
      Me.lblContributeTo.BackColor = System.Drawing.SystemColors.ActiveCaption
      Me.lblContributeTo.Dock = System.Windows.Forms.DockStyle.Left
      Me.lblContributeTo.ForeColor = System.Drawing.Color.White
      Me.lblContributeTo.Location = New System.Drawing.Point(0, 0)
      Me.lblContributeTo.Name = "lblContributeTo"
      Me.lblContributeTo.Size = New System.Drawing.Size(220, 24)
      Me.lblContributeTo.TabIndex = 1
      Me.lblContributeTo.Text = " Contribute to the ElvaRia Exchange >>"
      Me.lblContributeTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'localServerTreeView
      '
      Me.localServerTreeView.BackColor = System.Drawing.Color.White
      Me.localServerTreeView.BorderStyle = System.Windows.Forms.BorderStyle.None
      Me.localServerTreeView.Dock = System.Windows.Forms.DockStyle.Fill
      Me.localServerTreeView.ImageIndex = 0
      Me.localServerTreeView.ImageList = Me.treeviewImageList
      Me.localServerTreeView.Location = New System.Drawing.Point(0, 0)
      Me.localServerTreeView.Name = "localServerTreeView"
      Me.localServerTreeView.SelectedImageIndex = 0
      Me.localServerTreeView.ShowRootLines = False
      Me.localServerTreeView.Size = New System.Drawing.Size(302, 642)
      Me.localServerTreeView.TabIndex = 2
      '
      'leftPanel
      '
      Me.leftPanel.BackColor = System.Drawing.SystemColors.Control
      Me.leftPanel.Controls.Add(Me.localServerTreeView)
      Me.leftPanel.Dock = System.Windows.Forms.DockStyle.Left
      Me.leftPanel.Location = New System.Drawing.Point(0, 24)
      Me.leftPanel.Name = "leftPanel"
      Me.leftPanel.Size = New System.Drawing.Size(302, 642)
      Me.leftPanel.TabIndex = 0
      '
      'pnlUpperLeft
      '
      Me.pnlUpperLeft.BackColor = System.Drawing.SystemColors.ActiveCaption
      Me.pnlUpperLeft.Controls.Add(Me.lblSignOut)
      Me.pnlUpperLeft.Controls.Add(Me.lblContributeTo)
      Me.pnlUpperLeft.Dock = System.Windows.Forms.DockStyle.Top
      Me.pnlUpperLeft.Location = New System.Drawing.Point(0, 0)
      Me.pnlUpperLeft.Name = "pnlUpperLeft"
      Me.pnlUpperLeft.Size = New System.Drawing.Size(1110, 24)
      Me.pnlUpperLeft.TabIndex = 3
      '
      'lblSignOut
      '
      Me.lblSignOut.BackColor = System.Drawing.SystemColors.ActiveCaption
      Me.lblSignOut.Cursor = System.Windows.Forms.Cursors.Hand
      Me.lblSignOut.Dock = System.Windows.Forms.DockStyle.Right
      Me.lblSignOut.ForeColor = System.Drawing.Color.White
      Me.lblSignOut.Location = New System.Drawing.Point(1034, 0)
      Me.lblSignOut.Name = "lblSignOut"
      Me.lblSignOut.Size = New System.Drawing.Size(76, 24)
      Me.lblSignOut.TabIndex = 2
      Me.lblSignOut.Text = "Sign Out"
      Me.lblSignOut.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
      '
      'MainForm
      '
      Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
      Me.ClientSize = New System.Drawing.Size(1110, 666)
      Me.Controls.Add(Me.rightPanel)
      Me.Controls.Add(Me.primarySplitter)
      Me.Controls.Add(Me.leftPanel)
      Me.Controls.Add(Me.pnlUpperLeft)
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.MinimumSize = New System.Drawing.Size(900, 700)
      Me.Name = "MainForm"
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "ElvaRia Exchange"
      Me.rightPanel.ResumeLayout(False)
      Me.leftPanel.ResumeLayout(False)
      Me.pnlUpperLeft.ResumeLayout(False)
      Me.ResumeLayout(False)

   End Sub
   Friend WithEvents localServerTreeView As System.Windows.Forms.TreeView
   Friend WithEvents lblContributeTo As System.Windows.Forms.Label
   Friend WithEvents leftPanel As System.Windows.Forms.Panel
   Friend WithEvents wbrLandingPage As System.Windows.Forms.WebBrowser
    Friend WithEvents pnlUpperLeft As System.Windows.Forms.Panel
    Friend WithEvents lblSignOut As System.Windows.Forms.Label
End Class
