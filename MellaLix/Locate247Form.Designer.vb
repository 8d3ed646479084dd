Partial Public Class Locate247Form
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
    Friend WithEvents StatusLabel As System.Windows.Forms.Label
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents Location247TxtBox As System.Windows.Forms.TextBox
    Friend WithEvents Locating247Label As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Locate247Form))
        Me.okButton = New System.Windows.Forms.Button()
        Me.StatusLabel = New System.Windows.Forms.Label()
        Me.Location247TxtBox = New System.Windows.Forms.TextBox()
        Me.Locating247Label = New System.Windows.Forms.Label()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'okButton
        '
        Me.okButton.Enabled = False
        Me.okButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.okButton.Location = New System.Drawing.Point(136, 88)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(75, 23)
        Me.okButton.TabIndex = 0
        Me.okButton.Text = "OK"
        '
        'StatusLabel
        '
        Me.StatusLabel.Location = New System.Drawing.Point(16, 16)
        Me.StatusLabel.Name = "StatusLabel"
        Me.StatusLabel.Size = New System.Drawing.Size(272, 40)
        Me.StatusLabel.TabIndex = 1
        '
        'Location247TxtBox
        '
        Me.Location247TxtBox.Location = New System.Drawing.Point(72, 56)
        Me.Location247TxtBox.Name = "Location247TxtBox"
        Me.Location247TxtBox.Size = New System.Drawing.Size(216, 20)
        Me.Location247TxtBox.TabIndex = 4
        '
        'Locating247Label
        '
        Me.Locating247Label.Location = New System.Drawing.Point(16, 56)
        Me.Locating247Label.Name = "Locating247Label"
        Me.Locating247Label.Size = New System.Drawing.Size(56, 16)
        Me.Locating247Label.TabIndex = 6
        Me.Locating247Label.Text = "Location :"
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(216, 88)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        '
        'Locate247Form
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(304, 116)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.Locating247Label)
        Me.Controls.Add(Me.Location247TxtBox)
        Me.Controls.Add(Me.StatusLabel)
        Me.Controls.Add(Me.okButton)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Locate247Form"
        Me.Text = "Locating ElvaRia 24-7"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
