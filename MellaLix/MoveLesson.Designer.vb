Partial Class MoveLesson
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancelButton As System.Windows.Forms.Button
    Friend WithEvents lessonTreeView As System.Windows.Forms.TreeView
    Friend WithEvents objectIcon2 As System.Windows.Forms.PictureBox
    Friend WithEvents objectName As System.Windows.Forms.Label
    Friend WithEvents objectIcon As System.Windows.Forms.PictureBox
    Friend WithEvents descriptionLabel As System.Windows.Forms.Label
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lessonTreeViewIcons As System.Windows.Forms.ImageList
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MoveLesson))
        Me.okButton = New System.Windows.Forms.Button
        Me.cancelButton = New System.Windows.Forms.Button
        Me.lessonTreeView = New System.Windows.Forms.TreeView
        Me.lessonTreeViewIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.objectIcon2 = New System.Windows.Forms.PictureBox
        Me.objectName = New System.Windows.Forms.Label
        Me.objectIcon = New System.Windows.Forms.PictureBox
        Me.descriptionLabel = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        CType(Me.objectIcon2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.objectIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'okButton
        '
        Me.okButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.okButton.Location = New System.Drawing.Point(104, 506)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(88, 24)
        Me.okButton.TabIndex = 2
        Me.okButton.Text = "OK"
        '
        'cancelButton
        '
        Me.cancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cancelButton.Location = New System.Drawing.Point(200, 506)
        Me.cancelButton.Name = "cancelButton"
        Me.cancelButton.Size = New System.Drawing.Size(80, 24)
        Me.cancelButton.TabIndex = 3
        Me.cancelButton.Text = "Cancel"
        '
        'lessonTreeView
        '
        Me.lessonTreeView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lessonTreeView.ImageIndex = 0
        Me.lessonTreeView.ImageList = Me.lessonTreeViewIcons
        Me.lessonTreeView.ItemHeight = 32
        Me.lessonTreeView.Location = New System.Drawing.Point(8, 82)
        Me.lessonTreeView.Name = "lessonTreeView"
        Me.lessonTreeView.SelectedImageIndex = 0
        Me.lessonTreeView.ShowRootLines = False
        Me.lessonTreeView.Size = New System.Drawing.Size(272, 416)
        Me.lessonTreeView.TabIndex = 0
        '
        'lessonTreeViewIcons
        '
        Me.lessonTreeViewIcons.ImageStream = CType(resources.GetObject("lessonTreeViewIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.lessonTreeViewIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.lessonTreeViewIcons.Images.SetKeyName(0, "library-icon32x32.png")
        Me.lessonTreeViewIcons.Images.SetKeyName(1, "lesson-icon32x32.png")
        Me.lessonTreeViewIcons.Images.SetKeyName(2, "closed-folder-icon32x32.png")
        Me.lessonTreeViewIcons.Images.SetKeyName(3, "open-folder-icon32x32.png")
        '
        'objectIcon2
        '
        Me.objectIcon2.BackColor = System.Drawing.Color.Transparent
        Me.objectIcon2.Image = CType(resources.GetObject("objectIcon2.Image"), System.Drawing.Image)
        Me.objectIcon2.Location = New System.Drawing.Point(42, 40)
        Me.objectIcon2.Name = "objectIcon2"
        Me.objectIcon2.Size = New System.Drawing.Size(32, 32)
        Me.objectIcon2.TabIndex = 12
        Me.objectIcon2.TabStop = False
        Me.objectIcon2.Visible = False
        '
        'objectName
        '
        Me.objectName.BackColor = System.Drawing.Color.White
        Me.objectName.Location = New System.Drawing.Point(80, 49)
        Me.objectName.Name = "objectName"
        Me.objectName.Size = New System.Drawing.Size(152, 15)
        Me.objectName.TabIndex = 10
        '
        'objectIcon
        '
        Me.objectIcon.BackColor = System.Drawing.Color.Transparent
        Me.objectIcon.Image = CType(resources.GetObject("objectIcon.Image"), System.Drawing.Image)
        Me.objectIcon.Location = New System.Drawing.Point(42, 40)
        Me.objectIcon.Name = "objectIcon"
        Me.objectIcon.Size = New System.Drawing.Size(32, 32)
        Me.objectIcon.TabIndex = 9
        Me.objectIcon.TabStop = False
        Me.objectIcon.Visible = False
        '
        'descriptionLabel
        '
        Me.descriptionLabel.Location = New System.Drawing.Point(8, 16)
        Me.descriptionLabel.Name = "descriptionLabel"
        Me.descriptionLabel.Size = New System.Drawing.Size(272, 16)
        Me.descriptionLabel.TabIndex = 8
        Me.descriptionLabel.Text = "Select a folder to move the following lesson to:"
        Me.descriptionLabel.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'PictureBox1
        '
        Me.PictureBox1.BackColor = System.Drawing.Color.White
        Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.PictureBox1.Location = New System.Drawing.Point(40, 37)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(200, 38)
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'MoveLesson
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(288, 536)
        Me.Controls.Add(Me.objectIcon2)
        Me.Controls.Add(Me.objectName)
        Me.Controls.Add(Me.objectIcon)
        Me.Controls.Add(Me.descriptionLabel)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.lessonTreeView)
        Me.Controls.Add(Me.cancelButton)
        Me.Controls.Add(Me.okButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "MoveLesson"
        Me.Text = "ElvaRia Publisher"
        CType(Me.objectIcon2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.objectIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
