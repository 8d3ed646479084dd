<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SelectFolder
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

    Friend WithEvents folderTreeView As System.Windows.Forms.TreeView
    Friend WithEvents descriptionLabel As System.Windows.Forms.Label
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancelButton As System.Windows.Forms.Button
    Friend WithEvents libraryTreeViewIcons32 As System.Windows.Forms.ImageList

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SelectFolder))
        Me.folderTreeView = New System.Windows.Forms.TreeView()
        Me.libraryTreeViewIcons32 = New System.Windows.Forms.ImageList(Me.components)
        Me.descriptionLabel = New System.Windows.Forms.Label()
        Me.okButton = New System.Windows.Forms.Button()
        Me.cancelButton = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'folderTreeView
        '
        Me.folderTreeView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.folderTreeView.ImageIndex = 0
        Me.folderTreeView.ImageList = Me.libraryTreeViewIcons32
        Me.folderTreeView.ItemHeight = 32
        Me.folderTreeView.Location = New System.Drawing.Point(8, 40)
        Me.folderTreeView.Name = "folderTreeView"
        Me.folderTreeView.SelectedImageIndex = 0
        Me.folderTreeView.ShowRootLines = False
        Me.folderTreeView.Size = New System.Drawing.Size(272, 456)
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
        Me.descriptionLabel.Location = New System.Drawing.Point(8, 8)
        Me.descriptionLabel.Name = "descriptionLabel"
        Me.descriptionLabel.Size = New System.Drawing.Size(272, 24)
        Me.descriptionLabel.TabIndex = 1
        Me.descriptionLabel.Text = "Please select a target folder for new videos:"
        Me.descriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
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
        Me.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cancelButton.Location = New System.Drawing.Point(200, 506)
        Me.cancelButton.Name = "cancelButton"
        Me.cancelButton.Size = New System.Drawing.Size(80, 24)
        Me.cancelButton.TabIndex = 3
        Me.cancelButton.Text = "Cancel"
        '
        'SelectFolder
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(288, 536)
        Me.Controls.Add(Me.cancelButton)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.descriptionLabel)
        Me.Controls.Add(Me.folderTreeView)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SelectFolder"
        Me.ShowInTaskbar = False
        Me.Text = "ElvaRia Digital Video Recorder"
        Me.ResumeLayout(False)

    End Sub

End Class
