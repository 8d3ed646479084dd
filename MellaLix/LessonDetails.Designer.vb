Partial Class LessonDetails
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents cancelButton As System.Windows.Forms.Button
    Friend WithEvents topPanel As System.Windows.Forms.Panel
    Friend WithEvents lessonMessageLabel As System.Windows.Forms.Label
    Friend WithEvents lessonTitleLabel As System.Windows.Forms.Label
    Friend WithEvents lessonOwnerLabel As System.Windows.Forms.Label
    Friend WithEvents saveLessonButton As System.Windows.Forms.Button
    Friend WithEvents lessonPasswordLabel As System.Windows.Forms.Label
    Friend WithEvents lessonContentsTreeView As System.Windows.Forms.TreeView
    Friend WithEvents libraryTreeView As System.Windows.Forms.TreeView
    Friend WithEvents videoContentsListView As System.Windows.Forms.ListView
    Friend WithEvents videoLibraryTreeViewIcons32 As System.Windows.Forms.ImageList
    Friend WithEvents removeButtonImageList As System.Windows.Forms.ImageList
    Friend WithEvents lessonTitleTextBox As System.Windows.Forms.TextBox
    Friend WithEvents videoContentsLabel As System.Windows.Forms.Label
    Friend WithEvents videoLibraryLabel As System.Windows.Forms.Label
    Friend WithEvents lessonContentsLabel As System.Windows.Forms.Label
    Friend WithEvents lessonOwnerTextBox As System.Windows.Forms.TextBox
    Friend WithEvents lessonPasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents lessonMessageTextBox As System.Windows.Forms.TextBox
    Friend WithEvents splitter1 As System.Windows.Forms.Splitter
    Friend WithEvents splitter3 As System.Windows.Forms.Splitter
    Friend WithEvents removeContentButton As System.Windows.Forms.PictureBox
    Friend WithEvents largeLessonContentIcons As System.Windows.Forms.ImageList
    Friend WithEvents videoContentsBar1 As System.Windows.Forms.PictureBox
    Friend WithEvents videoLibraryBar As System.Windows.Forms.PictureBox
    Friend WithEvents lessonContentsBar1 As System.Windows.Forms.PictureBox
    Friend WithEvents panel4 As System.Windows.Forms.Panel
    Friend WithEvents panel2 As System.Windows.Forms.Panel
    Friend WithEvents panel3 As System.Windows.Forms.Panel
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents videoContentsBar2 As System.Windows.Forms.PictureBox
    Friend WithEvents lessonContentsBar2 As System.Windows.Forms.PictureBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LessonDetails))
        Me.topPanel = New System.Windows.Forms.Panel
        Me.lessonMessageLabel = New System.Windows.Forms.Label
        Me.videoContentsLabel = New System.Windows.Forms.Label
        Me.videoContentsBar1 = New System.Windows.Forms.PictureBox
        Me.videoContentsBar2 = New System.Windows.Forms.PictureBox
        Me.videoLibraryLabel = New System.Windows.Forms.Label
        Me.videoLibraryBar = New System.Windows.Forms.PictureBox
        Me.cancelButton = New System.Windows.Forms.Button
        Me.lessonTitleLabel = New System.Windows.Forms.Label
        Me.lessonMessageTextBox = New System.Windows.Forms.TextBox
        Me.lessonOwnerLabel = New System.Windows.Forms.Label
        Me.lessonOwnerTextBox = New System.Windows.Forms.TextBox
        Me.lessonPasswordTextBox = New System.Windows.Forms.TextBox
        Me.lessonTitleTextBox = New System.Windows.Forms.TextBox
        Me.saveLessonButton = New System.Windows.Forms.Button
        Me.lessonPasswordLabel = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.splitter1 = New System.Windows.Forms.Splitter
        Me.panel2 = New System.Windows.Forms.Panel
        Me.panel3 = New System.Windows.Forms.Panel
        Me.panel4 = New System.Windows.Forms.Panel
        Me.removeContentButton = New System.Windows.Forms.PictureBox
        Me.lessonContentsLabel = New System.Windows.Forms.Label
        Me.lessonContentsBar1 = New System.Windows.Forms.PictureBox
        Me.lessonContentsBar2 = New System.Windows.Forms.PictureBox
        Me.lessonContentsTreeView = New System.Windows.Forms.TreeView
        Me.largeLessonContentIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.videoContentsListView = New System.Windows.Forms.ListView
        Me.splitter3 = New System.Windows.Forms.Splitter
        Me.libraryTreeView = New System.Windows.Forms.TreeView
        Me.videoLibraryTreeViewIcons32 = New System.Windows.Forms.ImageList(Me.components)
        Me.removeButtonImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.topPanel.SuspendLayout()
        CType(Me.videoContentsBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.videoContentsBar2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.videoLibraryBar, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.panel2.SuspendLayout()
        Me.panel3.SuspendLayout()
        Me.panel4.SuspendLayout()
        CType(Me.removeContentButton, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lessonContentsBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lessonContentsBar2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'topPanel
        '
        Me.topPanel.Controls.Add(Me.lessonMessageLabel)
        Me.topPanel.Controls.Add(Me.videoContentsLabel)
        Me.topPanel.Controls.Add(Me.videoContentsBar1)
        Me.topPanel.Controls.Add(Me.videoContentsBar2)
        Me.topPanel.Controls.Add(Me.videoLibraryLabel)
        Me.topPanel.Controls.Add(Me.videoLibraryBar)
        Me.topPanel.Controls.Add(Me.cancelButton)
        Me.topPanel.Controls.Add(Me.lessonTitleLabel)
        Me.topPanel.Controls.Add(Me.lessonMessageTextBox)
        Me.topPanel.Controls.Add(Me.lessonOwnerLabel)
        Me.topPanel.Controls.Add(Me.lessonOwnerTextBox)
        Me.topPanel.Controls.Add(Me.lessonPasswordTextBox)
        Me.topPanel.Controls.Add(Me.lessonTitleTextBox)
        Me.topPanel.Controls.Add(Me.saveLessonButton)
        Me.topPanel.Controls.Add(Me.lessonPasswordLabel)
        Me.topPanel.Controls.Add(Me.PictureBox1)
        Me.topPanel.Dock = System.Windows.Forms.DockStyle.Top
        Me.topPanel.Location = New System.Drawing.Point(0, 0)
        Me.topPanel.Name = "topPanel"
        Me.topPanel.Size = New System.Drawing.Size(794, 152)
        Me.topPanel.TabIndex = 0
        '
        'lessonMessageLabel
        '
        Me.lessonMessageLabel.Location = New System.Drawing.Point(328, 24)
        Me.lessonMessageLabel.Name = "lessonMessageLabel"
        Me.lessonMessageLabel.Size = New System.Drawing.Size(152, 16)
        Me.lessonMessageLabel.TabIndex = 51
        Me.lessonMessageLabel.Text = "Lesson Message:"
        Me.lessonMessageLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'videoContentsLabel
        '
        Me.videoContentsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.videoContentsLabel.ForeColor = System.Drawing.Color.White
        Me.videoContentsLabel.Image = CType(resources.GetObject("videoContentsLabel.Image"), System.Drawing.Image)
        Me.videoContentsLabel.Location = New System.Drawing.Point(276, 132)
        Me.videoContentsLabel.Name = "videoContentsLabel"
        Me.videoContentsLabel.Size = New System.Drawing.Size(184, 16)
        Me.videoContentsLabel.TabIndex = 48
        Me.videoContentsLabel.Text = "Video Contents"
        '
        'videoContentsBar1
        '
        Me.videoContentsBar1.Image = CType(resources.GetObject("videoContentsBar1.Image"), System.Drawing.Image)
        Me.videoContentsBar1.Location = New System.Drawing.Point(258, 125)
        Me.videoContentsBar1.Name = "videoContentsBar1"
        Me.videoContentsBar1.Size = New System.Drawing.Size(415, 30)
        Me.videoContentsBar1.TabIndex = 50
        Me.videoContentsBar1.TabStop = False
        '
        'videoContentsBar2
        '
        Me.videoContentsBar2.Image = CType(resources.GetObject("videoContentsBar2.Image"), System.Drawing.Image)
        Me.videoContentsBar2.Location = New System.Drawing.Point(617, 125)
        Me.videoContentsBar2.Name = "videoContentsBar2"
        Me.videoContentsBar2.Size = New System.Drawing.Size(176, 30)
        Me.videoContentsBar2.TabIndex = 49
        Me.videoContentsBar2.TabStop = False
        '
        'videoLibraryLabel
        '
        Me.videoLibraryLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.videoLibraryLabel.ForeColor = System.Drawing.Color.White
        Me.videoLibraryLabel.Image = CType(resources.GetObject("videoLibraryLabel.Image"), System.Drawing.Image)
        Me.videoLibraryLabel.Location = New System.Drawing.Point(20, 132)
        Me.videoLibraryLabel.Name = "videoLibraryLabel"
        Me.videoLibraryLabel.Size = New System.Drawing.Size(184, 16)
        Me.videoLibraryLabel.TabIndex = 46
        Me.videoLibraryLabel.Text = "My Library"
        '
        'videoLibraryBar
        '
        Me.videoLibraryBar.Image = CType(resources.GetObject("videoLibraryBar.Image"), System.Drawing.Image)
        Me.videoLibraryBar.Location = New System.Drawing.Point(0, 125)
        Me.videoLibraryBar.Name = "videoLibraryBar"
        Me.videoLibraryBar.Size = New System.Drawing.Size(208, 30)
        Me.videoLibraryBar.TabIndex = 47
        Me.videoLibraryBar.TabStop = False
        '
        'cancelButton
        '
        Me.cancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cancelButton.Location = New System.Drawing.Point(648, 80)
        Me.cancelButton.Name = "cancelButton"
        Me.cancelButton.Size = New System.Drawing.Size(120, 32)
        Me.cancelButton.TabIndex = 37
        Me.cancelButton.Text = "Cancel"
        '
        'lessonTitleLabel
        '
        Me.lessonTitleLabel.Location = New System.Drawing.Point(24, 24)
        Me.lessonTitleLabel.Name = "lessonTitleLabel"
        Me.lessonTitleLabel.Size = New System.Drawing.Size(88, 20)
        Me.lessonTitleLabel.TabIndex = 30
        Me.lessonTitleLabel.Text = "Lesson Title:"
        Me.lessonTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lessonMessageTextBox
        '
        Me.lessonMessageTextBox.BackColor = System.Drawing.Color.White
        Me.lessonMessageTextBox.Location = New System.Drawing.Point(328, 40)
        Me.lessonMessageTextBox.MaxLength = 4096
        Me.lessonMessageTextBox.Multiline = True
        Me.lessonMessageTextBox.Name = "lessonMessageTextBox"
        Me.lessonMessageTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.lessonMessageTextBox.Size = New System.Drawing.Size(304, 72)
        Me.lessonMessageTextBox.TabIndex = 35
        '
        'lessonOwnerLabel
        '
        Me.lessonOwnerLabel.Location = New System.Drawing.Point(24, 56)
        Me.lessonOwnerLabel.Name = "lessonOwnerLabel"
        Me.lessonOwnerLabel.Size = New System.Drawing.Size(88, 20)
        Me.lessonOwnerLabel.TabIndex = 32
        Me.lessonOwnerLabel.Text = "Lesson Owner:"
        Me.lessonOwnerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lessonOwnerTextBox
        '
        Me.lessonOwnerTextBox.Location = New System.Drawing.Point(120, 56)
        Me.lessonOwnerTextBox.MaxLength = 50
        Me.lessonOwnerTextBox.Name = "lessonOwnerTextBox"
        Me.lessonOwnerTextBox.Size = New System.Drawing.Size(184, 20)
        Me.lessonOwnerTextBox.TabIndex = 31
        '
        'lessonPasswordTextBox
        '
        Me.lessonPasswordTextBox.Location = New System.Drawing.Point(120, 88)
        Me.lessonPasswordTextBox.MaxLength = 20
        Me.lessonPasswordTextBox.Name = "lessonPasswordTextBox"
        Me.lessonPasswordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.lessonPasswordTextBox.Size = New System.Drawing.Size(184, 20)
        Me.lessonPasswordTextBox.TabIndex = 33
        '
        'lessonTitleTextBox
        '
        Me.lessonTitleTextBox.Location = New System.Drawing.Point(120, 24)
        Me.lessonTitleTextBox.MaxLength = 50
        Me.lessonTitleTextBox.Name = "lessonTitleTextBox"
        Me.lessonTitleTextBox.Size = New System.Drawing.Size(184, 20)
        Me.lessonTitleTextBox.TabIndex = 29
        '
        'saveLessonButton
        '
        Me.saveLessonButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.saveLessonButton.Location = New System.Drawing.Point(648, 40)
        Me.saveLessonButton.Name = "saveLessonButton"
        Me.saveLessonButton.Size = New System.Drawing.Size(120, 32)
        Me.saveLessonButton.TabIndex = 36
        Me.saveLessonButton.Text = "Save Lesson"
        '
        'lessonPasswordLabel
        '
        Me.lessonPasswordLabel.Location = New System.Drawing.Point(24, 88)
        Me.lessonPasswordLabel.Name = "lessonPasswordLabel"
        Me.lessonPasswordLabel.Size = New System.Drawing.Size(88, 20)
        Me.lessonPasswordLabel.TabIndex = 34
        Me.lessonPasswordLabel.Text = "Password:"
        Me.lessonPasswordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(80, 125)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(176, 30)
        Me.PictureBox1.TabIndex = 52
        Me.PictureBox1.TabStop = False
        '
        'splitter1
        '
        Me.splitter1.Dock = System.Windows.Forms.DockStyle.Top
        Me.splitter1.Location = New System.Drawing.Point(0, 152)
        Me.splitter1.Name = "splitter1"
        Me.splitter1.Size = New System.Drawing.Size(794, 3)
        Me.splitter1.TabIndex = 1
        Me.splitter1.TabStop = False
        Me.splitter1.Visible = False
        '
        'panel2
        '
        Me.panel2.Controls.Add(Me.panel3)
        Me.panel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel2.Location = New System.Drawing.Point(0, 155)
        Me.panel2.Name = "panel2"
        Me.panel2.Size = New System.Drawing.Size(794, 475)
        Me.panel2.TabIndex = 2
        '
        'panel3
        '
        Me.panel3.Controls.Add(Me.panel4)
        Me.panel3.Controls.Add(Me.splitter3)
        Me.panel3.Controls.Add(Me.libraryTreeView)
        Me.panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel3.Location = New System.Drawing.Point(0, 0)
        Me.panel3.Name = "panel3"
        Me.panel3.Size = New System.Drawing.Size(794, 475)
        Me.panel3.TabIndex = 10
        '
        'panel4
        '
        Me.panel4.Controls.Add(Me.removeContentButton)
        Me.panel4.Controls.Add(Me.lessonContentsLabel)
        Me.panel4.Controls.Add(Me.lessonContentsBar1)
        Me.panel4.Controls.Add(Me.lessonContentsBar2)
        Me.panel4.Controls.Add(Me.lessonContentsTreeView)
        Me.panel4.Controls.Add(Me.videoContentsListView)
        Me.panel4.Dock = System.Windows.Forms.DockStyle.Fill
        Me.panel4.Location = New System.Drawing.Point(258, 0)
        Me.panel4.Name = "panel4"
        Me.panel4.Size = New System.Drawing.Size(536, 475)
        Me.panel4.TabIndex = 2
        '
        'removeContentButton
        '
        Me.removeContentButton.Image = CType(resources.GetObject("removeContentButton.Image"), System.Drawing.Image)
        Me.removeContentButton.Location = New System.Drawing.Point(407, 230)
        Me.removeContentButton.Name = "removeContentButton"
        Me.removeContentButton.Size = New System.Drawing.Size(105, 30)
        Me.removeContentButton.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.removeContentButton.TabIndex = 48
        Me.removeContentButton.TabStop = False
        '
        'lessonContentsLabel
        '
        Me.lessonContentsLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lessonContentsLabel.ForeColor = System.Drawing.Color.White
        Me.lessonContentsLabel.Image = CType(resources.GetObject("lessonContentsLabel.Image"), System.Drawing.Image)
        Me.lessonContentsLabel.Location = New System.Drawing.Point(20, 208)
        Me.lessonContentsLabel.Name = "lessonContentsLabel"
        Me.lessonContentsLabel.Size = New System.Drawing.Size(184, 16)
        Me.lessonContentsLabel.TabIndex = 45
        Me.lessonContentsLabel.Text = "Lesson Contents"
        '
        'lessonContentsBar1
        '
        Me.lessonContentsBar1.Image = CType(resources.GetObject("lessonContentsBar1.Image"), System.Drawing.Image)
        Me.lessonContentsBar1.Location = New System.Drawing.Point(0, 200)
        Me.lessonContentsBar1.Name = "lessonContentsBar1"
        Me.lessonContentsBar1.Size = New System.Drawing.Size(415, 30)
        Me.lessonContentsBar1.TabIndex = 46
        Me.lessonContentsBar1.TabStop = False
        '
        'lessonContentsBar2
        '
        Me.lessonContentsBar2.Image = CType(resources.GetObject("lessonContentsBar2.Image"), System.Drawing.Image)
        Me.lessonContentsBar2.Location = New System.Drawing.Point(359, 200)
        Me.lessonContentsBar2.Name = "lessonContentsBar2"
        Me.lessonContentsBar2.Size = New System.Drawing.Size(178, 30)
        Me.lessonContentsBar2.TabIndex = 47
        Me.lessonContentsBar2.TabStop = False
        '
        'lessonContentsTreeView
        '
        Me.lessonContentsTreeView.AllowDrop = True
        Me.lessonContentsTreeView.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.lessonContentsTreeView.ImageIndex = 0
        Me.lessonContentsTreeView.ImageList = Me.largeLessonContentIcons
        Me.lessonContentsTreeView.Indent = 35
        Me.lessonContentsTreeView.ItemHeight = 32
        Me.lessonContentsTreeView.Location = New System.Drawing.Point(0, 227)
        Me.lessonContentsTreeView.Name = "lessonContentsTreeView"
        Me.lessonContentsTreeView.SelectedImageIndex = 0
        Me.lessonContentsTreeView.ShowRootLines = False
        Me.lessonContentsTreeView.Size = New System.Drawing.Size(536, 248)
        Me.lessonContentsTreeView.TabIndex = 2
        '
        'largeLessonContentIcons
        '
        Me.largeLessonContentIcons.ImageStream = CType(resources.GetObject("largeLessonContentIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.largeLessonContentIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.largeLessonContentIcons.Images.SetKeyName(0, "lesson-icon32x32.png")
        Me.largeLessonContentIcons.Images.SetKeyName(1, "video-icon32x32.png")
        Me.largeLessonContentIcons.Images.SetKeyName(2, "chapter-icon32x32.png")
        Me.largeLessonContentIcons.Images.SetKeyName(3, "pdf-icon.png")
        Me.largeLessonContentIcons.Images.SetKeyName(4, "word-icon.png")
        Me.largeLessonContentIcons.Images.SetKeyName(5, "exel-icon.png")
        Me.largeLessonContentIcons.Images.SetKeyName(6, "powerpoint-icon.png")
        Me.largeLessonContentIcons.Images.SetKeyName(7, "exe-icon.png")
        Me.largeLessonContentIcons.Images.SetKeyName(8, "swf-icon.png")
        Me.largeLessonContentIcons.Images.SetKeyName(9, "txt-icon.png")
        Me.largeLessonContentIcons.Images.SetKeyName(10, "default-resource-icon.png")
        Me.largeLessonContentIcons.Images.SetKeyName(11, "audio-icon32x32.png")
        Me.largeLessonContentIcons.Images.SetKeyName(12, "image-icon32x32.png")
        Me.largeLessonContentIcons.Images.SetKeyName(13, "learning-object-icon32x32.png")
        Me.largeLessonContentIcons.Images.SetKeyName(14, "podcast-icon32x32.png")
        '
        'videoContentsListView
        '
        Me.videoContentsListView.AllowDrop = True
        Me.videoContentsListView.BackColor = System.Drawing.Color.White
        Me.videoContentsListView.Dock = System.Windows.Forms.DockStyle.Top
        Me.videoContentsListView.LargeImageList = Me.largeLessonContentIcons
        Me.videoContentsListView.Location = New System.Drawing.Point(0, 0)
        Me.videoContentsListView.Name = "videoContentsListView"
        Me.videoContentsListView.Size = New System.Drawing.Size(536, 200)
        Me.videoContentsListView.TabIndex = 0
        Me.videoContentsListView.UseCompatibleStateImageBehavior = False
        '
        'splitter3
        '
        Me.splitter3.Enabled = False
        Me.splitter3.Location = New System.Drawing.Point(254, 0)
        Me.splitter3.Name = "splitter3"
        Me.splitter3.Size = New System.Drawing.Size(4, 475)
        Me.splitter3.TabIndex = 1
        Me.splitter3.TabStop = False
        '
        'libraryTreeView
        '
        Me.libraryTreeView.Dock = System.Windows.Forms.DockStyle.Left
        Me.libraryTreeView.ImageIndex = 0
        Me.libraryTreeView.ImageList = Me.videoLibraryTreeViewIcons32
        Me.libraryTreeView.Indent = 19
        Me.libraryTreeView.ItemHeight = 32
        Me.libraryTreeView.Location = New System.Drawing.Point(0, 0)
        Me.libraryTreeView.Name = "libraryTreeView"
        Me.libraryTreeView.SelectedImageIndex = 0
        Me.libraryTreeView.ShowRootLines = False
        Me.libraryTreeView.Size = New System.Drawing.Size(254, 475)
        Me.libraryTreeView.TabIndex = 0
        '
        'videoLibraryTreeViewIcons32
        '
        Me.videoLibraryTreeViewIcons32.ImageStream = CType(resources.GetObject("videoLibraryTreeViewIcons32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.videoLibraryTreeViewIcons32.TransparentColor = System.Drawing.Color.Transparent
        Me.videoLibraryTreeViewIcons32.Images.SetKeyName(0, "closed-folder-icon32x32.png")
        Me.videoLibraryTreeViewIcons32.Images.SetKeyName(1, "video-icon32x32.png")
        Me.videoLibraryTreeViewIcons32.Images.SetKeyName(2, "library-icon32x32.png")
        Me.videoLibraryTreeViewIcons32.Images.SetKeyName(3, "audio-icon32x32.png")
        Me.videoLibraryTreeViewIcons32.Images.SetKeyName(4, "image-icon32x32.png")
        Me.videoLibraryTreeViewIcons32.Images.SetKeyName(5, "learning-object-icon32x32.png")
        Me.videoLibraryTreeViewIcons32.Images.SetKeyName(6, "podcast-icon32x32.png")
        Me.videoLibraryTreeViewIcons32.Images.SetKeyName(7, "open-folder-icon32x32.png")
        '
        'removeButtonImageList
        '
        Me.removeButtonImageList.ImageStream = CType(resources.GetObject("removeButtonImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.removeButtonImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.removeButtonImageList.Images.SetKeyName(0, "remove-button-default.png")
        Me.removeButtonImageList.Images.SetKeyName(1, "remove-button-hover.png")
        '
        'LessonDetails
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(794, 630)
        Me.Controls.Add(Me.panel2)
        Me.Controls.Add(Me.splitter1)
        Me.Controls.Add(Me.topPanel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(800, 600)
        Me.Name = "LessonDetails"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia - Add Lesson"
        Me.topPanel.ResumeLayout(False)
        Me.topPanel.PerformLayout()
        CType(Me.videoContentsBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.videoContentsBar2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.videoLibraryBar, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.panel2.ResumeLayout(False)
        Me.panel3.ResumeLayout(False)
        Me.panel4.ResumeLayout(False)
        CType(Me.removeContentButton, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lessonContentsBar1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lessonContentsBar2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
