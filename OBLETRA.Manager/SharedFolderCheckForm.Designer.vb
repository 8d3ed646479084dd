Partial Public Class SharedFolderCheckForm
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    '
    'Required by the Windows Form Designer
    '
    Private components As System.ComponentModel.IContainer
    '
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  Do not modify it
    'using the code editor.
    '
    Friend WithEvents statusRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents okBtn As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SharedFolderCheckForm))
        Me.statusRichTextBox = New System.Windows.Forms.RichTextBox
        Me.okBtn = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'statusRichTextBox
        '
        Me.statusRichTextBox.BackColor = System.Drawing.SystemColors.Window
        Me.statusRichTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.statusRichTextBox.Location = New System.Drawing.Point(8, 8)
        Me.statusRichTextBox.Name = "statusRichTextBox"
        Me.statusRichTextBox.ReadOnly = True
        Me.statusRichTextBox.Size = New System.Drawing.Size(312, 136)
        Me.statusRichTextBox.TabIndex = 0
        Me.statusRichTextBox.TabStop = False
        Me.statusRichTextBox.Text = ""
        '
        'okBtn
        '
        Me.okBtn.Location = New System.Drawing.Point(121, 152)
        Me.okBtn.Name = "okBtn"
        Me.okBtn.Size = New System.Drawing.Size(88, 24)
        Me.okBtn.TabIndex = 1
        Me.okBtn.Text = "OK"
        '
        'SharedFolderCheckForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(330, 184)
        Me.Controls.Add(Me.okBtn)
        Me.Controls.Add(Me.statusRichTextBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SharedFolderCheckForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Checking Shared Folder..."
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
End Class
