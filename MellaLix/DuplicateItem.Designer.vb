<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DuplicateItem
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If

        ReleaseResources()

        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents folderTreeView As System.Windows.Forms.TreeView
    Friend WithEvents descriptionLabel As System.Windows.Forms.Label
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents libraryTreeViewIcons32 As System.Windows.Forms.ImageList
    Friend WithEvents objectIcon As System.Windows.Forms.PictureBox
    Friend WithEvents objectName As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents videoIcon As System.Windows.Forms.PictureBox
    Friend WithEvents ObjectIcon3 As System.Windows.Forms.PictureBox
    Friend WithEvents imageIcon As System.Windows.Forms.PictureBox
    Friend WithEvents podcastIcon As System.Windows.Forms.PictureBox
    Friend WithEvents audioIcon As System.Windows.Forms.PictureBox
    Friend WithEvents loIcon As System.Windows.Forms.PictureBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents duplicationProgressBar As System.Windows.Forms.ProgressBar

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DuplicateItem))
        Me.folderTreeView = New System.Windows.Forms.TreeView
        Me.libraryTreeViewIcons32 = New System.Windows.Forms.ImageList(Me.components)
        Me.descriptionLabel = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.objectIcon = New System.Windows.Forms.PictureBox
        Me.objectName = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.videoIcon = New System.Windows.Forms.PictureBox
        Me.ObjectIcon3 = New System.Windows.Forms.PictureBox
        Me.imageIcon = New System.Windows.Forms.PictureBox
        Me.podcastIcon = New System.Windows.Forms.PictureBox
        Me.audioIcon = New System.Windows.Forms.PictureBox
        Me.loIcon = New System.Windows.Forms.PictureBox
        Me.duplicationProgressBar = New System.Windows.Forms.ProgressBar
        Me.Label1 = New System.Windows.Forms.Label
        CType(Me.objectIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.videoIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ObjectIcon3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imageIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.podcastIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.audioIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.loIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'folderTreeView
        '
        Me.folderTreeView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.folderTreeView.ImageIndex = 0
        Me.folderTreeView.ImageList = Me.libraryTreeViewIcons32
        Me.folderTreeView.ItemHeight = 32
        Me.folderTreeView.Location = New System.Drawing.Point(8, 82)
        Me.folderTreeView.Name = "folderTreeView"
        Me.folderTreeView.SelectedImageIndex = 0
        Me.folderTreeView.ShowRootLines = False
        Me.folderTreeView.Size = New System.Drawing.Size(408, 382)
        Me.folderTreeView.TabIndex = 0
        '
        'libraryTreeViewIcons32
        '
        Me.libraryTreeViewIcons32.ImageStream = CType(resources.GetObject("libraryTreeViewIcons32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.libraryTreeViewIcons32.TransparentColor = System.Drawing.Color.Transparent
        Me.libraryTreeViewIcons32.Images.SetKeyName(0, "video-icon32x32.png")
        Me.libraryTreeViewIcons32.Images.SetKeyName(1, "closed-folder-icon32x32.png")
        Me.libraryTreeViewIcons32.Images.SetKeyName(2, "library-icon32x32.png")
        Me.libraryTreeViewIcons32.Images.SetKeyName(3, "open-folder-icon32x32.png")
        '
        'descriptionLabel
        '
        Me.descriptionLabel.Location = New System.Drawing.Point(8, 16)
        Me.descriptionLabel.Name = "descriptionLabel"
        Me.descriptionLabel.Size = New System.Drawing.Size(408, 16)
        Me.descriptionLabel.TabIndex = 1
        Me.descriptionLabel.Text = "Select a folder to move the following video to:"
        Me.descriptionLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(240, 520)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(88, 24)
        Me.btnOK.TabIndex = 2
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(336, 520)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(80, 24)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        '
        'objectIcon
        '
        Me.objectIcon.BackColor = System.Drawing.Color.Transparent
        Me.objectIcon.Image = CType(resources.GetObject("objectIcon.Image"), System.Drawing.Image)
        Me.objectIcon.Location = New System.Drawing.Point(69, 40)
        Me.objectIcon.Name = "objectIcon"
        Me.objectIcon.Size = New System.Drawing.Size(32, 32)
        Me.objectIcon.TabIndex = 4
        Me.objectIcon.TabStop = False
        Me.objectIcon.Visible = False
        '
        'objectName
        '
        Me.objectName.BackColor = System.Drawing.Color.White
        Me.objectName.Location = New System.Drawing.Point(109, 49)
        Me.objectName.Name = "objectName"
        Me.objectName.Size = New System.Drawing.Size(243, 15)
        Me.objectName.TabIndex = 5
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(69, 37)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(288, 38)
        Me.PictureBox1.TabIndex = 6
        Me.PictureBox1.TabStop = False
        '
        'videoIcon
        '
        Me.videoIcon.BackColor = System.Drawing.Color.Transparent
        Me.videoIcon.Image = CType(resources.GetObject("videoIcon.Image"), System.Drawing.Image)
        Me.videoIcon.Location = New System.Drawing.Point(71, 40)
        Me.videoIcon.Name = "videoIcon"
        Me.videoIcon.Size = New System.Drawing.Size(32, 32)
        Me.videoIcon.TabIndex = 7
        Me.videoIcon.TabStop = False
        Me.videoIcon.Visible = False
        '
        'ObjectIcon3
        '
        Me.ObjectIcon3.BackColor = System.Drawing.Color.Transparent
        Me.ObjectIcon3.Image = CType(resources.GetObject("ObjectIcon3.Image"), System.Drawing.Image)
        Me.ObjectIcon3.Location = New System.Drawing.Point(71, 40)
        Me.ObjectIcon3.Name = "ObjectIcon3"
        Me.ObjectIcon3.Size = New System.Drawing.Size(32, 32)
        Me.ObjectIcon3.TabIndex = 9
        Me.ObjectIcon3.TabStop = False
        Me.ObjectIcon3.Visible = False
        '
        'imageIcon
        '
        Me.imageIcon.BackColor = System.Drawing.Color.Transparent
        Me.imageIcon.Image = CType(resources.GetObject("imageIcon.Image"), System.Drawing.Image)
        Me.imageIcon.Location = New System.Drawing.Point(72, 40)
        Me.imageIcon.Name = "imageIcon"
        Me.imageIcon.Size = New System.Drawing.Size(32, 32)
        Me.imageIcon.TabIndex = 10
        Me.imageIcon.TabStop = False
        Me.imageIcon.Visible = False
        '
        'podcastIcon
        '
        Me.podcastIcon.BackColor = System.Drawing.Color.Transparent
        Me.podcastIcon.Image = CType(resources.GetObject("podcastIcon.Image"), System.Drawing.Image)
        Me.podcastIcon.Location = New System.Drawing.Point(72, 40)
        Me.podcastIcon.Name = "podcastIcon"
        Me.podcastIcon.Size = New System.Drawing.Size(32, 32)
        Me.podcastIcon.TabIndex = 11
        Me.podcastIcon.TabStop = False
        Me.podcastIcon.Visible = False
        '
        'audioIcon
        '
        Me.audioIcon.BackColor = System.Drawing.Color.Transparent
        Me.audioIcon.Image = CType(resources.GetObject("audioIcon.Image"), System.Drawing.Image)
        Me.audioIcon.Location = New System.Drawing.Point(72, 40)
        Me.audioIcon.Name = "audioIcon"
        Me.audioIcon.Size = New System.Drawing.Size(32, 32)
        Me.audioIcon.TabIndex = 12
        Me.audioIcon.TabStop = False
        Me.audioIcon.Visible = False
        '
        'loIcon
        '
        Me.loIcon.BackColor = System.Drawing.Color.Transparent
        Me.loIcon.Image = CType(resources.GetObject("loIcon.Image"), System.Drawing.Image)
        Me.loIcon.Location = New System.Drawing.Point(72, 40)
        Me.loIcon.Name = "loIcon"
        Me.loIcon.Size = New System.Drawing.Size(32, 32)
        Me.loIcon.TabIndex = 13
        Me.loIcon.TabStop = False
        Me.loIcon.Visible = False
        '
        'duplicationProgressBar
        '
        Me.duplicationProgressBar.Location = New System.Drawing.Point(8, 488)
        Me.duplicationProgressBar.Name = "duplicationProgressBar"
        Me.duplicationProgressBar.Size = New System.Drawing.Size(408, 23)
        Me.duplicationProgressBar.TabIndex = 14
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 472)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(408, 16)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Duplication Progress"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'DuplicateItem
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(426, 552)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.duplicationProgressBar)
        Me.Controls.Add(Me.loIcon)
        Me.Controls.Add(Me.audioIcon)
        Me.Controls.Add(Me.podcastIcon)
        Me.Controls.Add(Me.imageIcon)
        Me.Controls.Add(Me.videoIcon)
        Me.Controls.Add(Me.objectName)
        Me.Controls.Add(Me.objectIcon)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.descriptionLabel)
        Me.Controls.Add(Me.folderTreeView)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.ObjectIcon3)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "DuplicateItem"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Duplicate Video"
        CType(Me.objectIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.videoIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ObjectIcon3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imageIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.podcastIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.audioIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.loIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
