<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LessonMGT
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

    Friend WithEvents addLessonButton As System.Windows.Forms.Button
    Friend WithEvents editLessonButton As System.Windows.Forms.Button
    Friend WithEvents removeLessonButton As System.Windows.Forms.Button
    Friend WithEvents closeButton As System.Windows.Forms.Button
    Friend WithEvents treeViewIcons32 As System.Windows.Forms.ImageList
    Friend WithEvents lessonsTreeView As System.Windows.Forms.TreeView
    Friend WithEvents addFolderButton As System.Windows.Forms.Button
    Friend WithEvents moveButton As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents LabelLessonTitle As System.Windows.Forms.Label
    Friend WithEvents LabelDateCreated As System.Windows.Forms.Label
    Friend WithEvents LabelLessonOwner As System.Windows.Forms.Label

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LessonMGT))
        Me.addLessonButton = New System.Windows.Forms.Button
        Me.editLessonButton = New System.Windows.Forms.Button
        Me.removeLessonButton = New System.Windows.Forms.Button
        Me.lessonsTreeView = New System.Windows.Forms.TreeView
        Me.treeViewIcons32 = New System.Windows.Forms.ImageList(Me.components)
        Me.closeButton = New System.Windows.Forms.Button
        Me.addFolderButton = New System.Windows.Forms.Button
        Me.moveButton = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.LabelLessonOwner = New System.Windows.Forms.Label
        Me.LabelDateCreated = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.LabelLessonTitle = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'addLessonButton
        '
        Me.addLessonButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.addLessonButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.addLessonButton.Location = New System.Drawing.Point(304, 192)
        Me.addLessonButton.Name = "addLessonButton"
        Me.addLessonButton.Size = New System.Drawing.Size(184, 28)
        Me.addLessonButton.TabIndex = 1
        Me.addLessonButton.Text = "Add Lesson"
        '
        'editLessonButton
        '
        Me.editLessonButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.editLessonButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.editLessonButton.Location = New System.Drawing.Point(304, 256)
        Me.editLessonButton.Name = "editLessonButton"
        Me.editLessonButton.Size = New System.Drawing.Size(184, 28)
        Me.editLessonButton.TabIndex = 3
        Me.editLessonButton.Text = "Edit"
        '
        'removeLessonButton
        '
        Me.removeLessonButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.removeLessonButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.removeLessonButton.Location = New System.Drawing.Point(304, 288)
        Me.removeLessonButton.Name = "removeLessonButton"
        Me.removeLessonButton.Size = New System.Drawing.Size(184, 28)
        Me.removeLessonButton.TabIndex = 4
        Me.removeLessonButton.Text = "Remove"
        '
        'lessonsTreeView
        '
        Me.lessonsTreeView.AllowDrop = True
        Me.lessonsTreeView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lessonsTreeView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lessonsTreeView.ImageIndex = 0
        Me.lessonsTreeView.ImageList = Me.treeViewIcons32
        Me.lessonsTreeView.ItemHeight = 32
        Me.lessonsTreeView.LabelEdit = True
        Me.lessonsTreeView.Location = New System.Drawing.Point(8, 8)
        Me.lessonsTreeView.Name = "lessonsTreeView"
        Me.lessonsTreeView.SelectedImageIndex = 0
        Me.lessonsTreeView.ShowRootLines = False
        Me.lessonsTreeView.Size = New System.Drawing.Size(288, 376)
        Me.lessonsTreeView.TabIndex = 0
        '
        'treeViewIcons32
        '
        Me.treeViewIcons32.ImageStream = CType(resources.GetObject("treeViewIcons32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.treeViewIcons32.TransparentColor = System.Drawing.Color.Transparent
        Me.treeViewIcons32.Images.SetKeyName(0, "library-icon32x32.png")
        Me.treeViewIcons32.Images.SetKeyName(1, "lesson-icon32x32.png")
        Me.treeViewIcons32.Images.SetKeyName(2, "closed-folder-icon32x32.png")
        Me.treeViewIcons32.Images.SetKeyName(3, "open-folder-icon32x32.png")
        '
        'closeButton
        '
        Me.closeButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.closeButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.closeButton.Location = New System.Drawing.Point(304, 352)
        Me.closeButton.Name = "closeButton"
        Me.closeButton.Size = New System.Drawing.Size(184, 28)
        Me.closeButton.TabIndex = 6
        Me.closeButton.Text = "Close"
        '
        'addFolderButton
        '
        Me.addFolderButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.addFolderButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.addFolderButton.Location = New System.Drawing.Point(304, 224)
        Me.addFolderButton.Name = "addFolderButton"
        Me.addFolderButton.Size = New System.Drawing.Size(184, 28)
        Me.addFolderButton.TabIndex = 2
        Me.addFolderButton.Text = "Add Folder"
        '
        'moveButton
        '
        Me.moveButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.moveButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.moveButton.Location = New System.Drawing.Point(304, 320)
        Me.moveButton.Name = "moveButton"
        Me.moveButton.Size = New System.Drawing.Size(184, 28)
        Me.moveButton.TabIndex = 5
        Me.moveButton.Text = "Move"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.LabelLessonOwner)
        Me.GroupBox1.Controls.Add(Me.LabelDateCreated)
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Controls.Add(Me.LabelLessonTitle)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(304, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(184, 176)
        Me.GroupBox1.TabIndex = 7
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Lesson Information"
        '
        'LabelLessonOwner
        '
        Me.LabelLessonOwner.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelLessonOwner.Location = New System.Drawing.Point(8, 96)
        Me.LabelLessonOwner.Name = "LabelLessonOwner"
        Me.LabelLessonOwner.Size = New System.Drawing.Size(168, 23)
        Me.LabelLessonOwner.TabIndex = 5
        '
        'LabelDateCreated
        '
        Me.LabelDateCreated.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelDateCreated.Location = New System.Drawing.Point(8, 144)
        Me.LabelDateCreated.Name = "LabelDateCreated"
        Me.LabelDateCreated.Size = New System.Drawing.Size(168, 23)
        Me.LabelDateCreated.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label4.Location = New System.Drawing.Point(8, 120)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(168, 23)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Date Last Modified:"
        '
        'Label3
        '
        Me.Label3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label3.Location = New System.Drawing.Point(8, 72)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(168, 23)
        Me.Label3.TabIndex = 2
        Me.Label3.Text = "Lesson Owner:"
        '
        'LabelLessonTitle
        '
        Me.LabelLessonTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelLessonTitle.Location = New System.Drawing.Point(8, 48)
        Me.LabelLessonTitle.Name = "LabelLessonTitle"
        Me.LabelLessonTitle.Size = New System.Drawing.Size(168, 23)
        Me.LabelLessonTitle.TabIndex = 1
        '
        'Label1
        '
        Me.Label1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label1.Location = New System.Drawing.Point(8, 24)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(168, 23)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Lesson Title:"
        '
        'LessonMGT
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(496, 390)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.lessonsTreeView)
        Me.Controls.Add(Me.editLessonButton)
        Me.Controls.Add(Me.moveButton)
        Me.Controls.Add(Me.closeButton)
        Me.Controls.Add(Me.addLessonButton)
        Me.Controls.Add(Me.addFolderButton)
        Me.Controls.Add(Me.removeLessonButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimumSize = New System.Drawing.Size(504, 424)
        Me.Name = "LessonMGT"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia Lesson Manager"
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
