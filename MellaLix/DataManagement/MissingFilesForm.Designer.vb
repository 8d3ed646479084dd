Namespace DataManagement
Partial Class MissingFilesForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents pathLabel As System.Windows.Forms.Label
    Friend WithEvents closeButton As System.Windows.Forms.Button
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents missingFilesListView As System.Windows.Forms.ListView
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents restoreButton As System.Windows.Forms.Button

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MissingFilesForm))
        Me.Label1 = New System.Windows.Forms.Label
        Me.pathLabel = New System.Windows.Forms.Label
        Me.missingFilesListView = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.closeButton = New System.Windows.Forms.Button
        Me.restoreButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(192, 16)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "The following files are missing from:"
        '
        'pathLabel
        '
        Me.pathLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pathLabel.Location = New System.Drawing.Point(8, 24)
        Me.pathLabel.Name = "pathLabel"
        Me.pathLabel.Size = New System.Drawing.Size(312, 32)
        Me.pathLabel.TabIndex = 1
        '
        'missingFilesListView
        '
        Me.missingFilesListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2})
        Me.missingFilesListView.FullRowSelect = True
        Me.missingFilesListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.missingFilesListView.Location = New System.Drawing.Point(8, 56)
        Me.missingFilesListView.MultiSelect = False
        Me.missingFilesListView.Name = "missingFilesListView"
        Me.missingFilesListView.Size = New System.Drawing.Size(312, 384)
        Me.missingFilesListView.TabIndex = 2
        Me.missingFilesListView.UseCompatibleStateImageBehavior = False
        Me.missingFilesListView.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Width = 180
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Width = 120
        '
        'closeButton
        '
        Me.closeButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.closeButton.Location = New System.Drawing.Point(216, 448)
        Me.closeButton.Name = "closeButton"
        Me.closeButton.Size = New System.Drawing.Size(104, 24)
        Me.closeButton.TabIndex = 6
        Me.closeButton.Text = "Close"
        '
        'restoreButton
        '
        Me.restoreButton.Enabled = False
        Me.restoreButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.restoreButton.Location = New System.Drawing.Point(72, 448)
        Me.restoreButton.Name = "restoreButton"
        Me.restoreButton.Size = New System.Drawing.Size(136, 24)
        Me.restoreButton.TabIndex = 7
        Me.restoreButton.Text = "Restore Available Files"
        '
        'MissingFilesForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(330, 484)
        Me.Controls.Add(Me.restoreButton)
        Me.Controls.Add(Me.closeButton)
        Me.Controls.Add(Me.missingFilesListView)
        Me.Controls.Add(Me.pathLabel)
        Me.Controls.Add(Me.Label1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(336, 512)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(336, 512)
        Me.Name = "MissingFilesForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Missing Files"
        Me.ResumeLayout(False)

    End Sub
End Class
End Namespace
