Partial Friend Class LicenseKeySubmit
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
    Friend WithEvents elvaRiaImageHeader As System.Windows.Forms.PictureBox
    Friend WithEvents licenseKeyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents activateButton As System.Windows.Forms.Button
    Friend WithEvents cancelButton As System.Windows.Forms.Button
    Friend WithEvents schoolNameLabel As System.Windows.Forms.Label
    Friend WithEvents licenseKeyLabel As System.Windows.Forms.Label
    Friend WithEvents schoolNameTextBox As System.Windows.Forms.TextBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(LicenseKeySubmit))
        Me.elvaRiaImageHeader = New System.Windows.Forms.PictureBox
        Me.schoolNameLabel = New System.Windows.Forms.Label
        Me.licenseKeyLabel = New System.Windows.Forms.Label
        Me.schoolNameTextBox = New System.Windows.Forms.TextBox
        Me.licenseKeyTextBox = New System.Windows.Forms.TextBox
        Me.activateButton = New System.Windows.Forms.Button
        Me.cancelButton = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'elvaRiaImageHeader
        '
        Me.elvaRiaImageHeader.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.elvaRiaImageHeader.Image = CType(resources.GetObject("elvaRiaImageHeader.Image"), System.Drawing.Image)
        Me.elvaRiaImageHeader.Location = New System.Drawing.Point(0, 0)
        Me.elvaRiaImageHeader.Name = "elvaRiaImageHeader"
        Me.elvaRiaImageHeader.Size = New System.Drawing.Size(504, 176)
        Me.elvaRiaImageHeader.TabIndex = 1
        Me.elvaRiaImageHeader.TabStop = False
        '
        'schoolNameLabel
        '
        Me.schoolNameLabel.BackColor = System.Drawing.Color.Transparent
        Me.schoolNameLabel.Location = New System.Drawing.Point(8, 80)
        Me.schoolNameLabel.Name = "schoolNameLabel"
        Me.schoolNameLabel.Size = New System.Drawing.Size(80, 20)
        Me.schoolNameLabel.TabIndex = 2
        Me.schoolNameLabel.Text = "School Name:"
        Me.schoolNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'licenseKeyLabel
        '
        Me.licenseKeyLabel.BackColor = System.Drawing.Color.Transparent
        Me.licenseKeyLabel.Location = New System.Drawing.Point(8, 104)
        Me.licenseKeyLabel.Name = "licenseKeyLabel"
        Me.licenseKeyLabel.Size = New System.Drawing.Size(80, 20)
        Me.licenseKeyLabel.TabIndex = 3
        Me.licenseKeyLabel.Text = "Licence Key:"
        Me.licenseKeyLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'schoolNameTextBox
        '
        Me.schoolNameTextBox.Location = New System.Drawing.Point(104, 80)
        Me.schoolNameTextBox.Name = "schoolNameTextBox"
        Me.schoolNameTextBox.Size = New System.Drawing.Size(240, 20)
        Me.schoolNameTextBox.TabIndex = 4
        Me.schoolNameTextBox.Text = ""
        '
        'licenseKeyTextBox
        '
        Me.licenseKeyTextBox.Location = New System.Drawing.Point(104, 104)
        Me.licenseKeyTextBox.Name = "licenseKeyTextBox"
        Me.licenseKeyTextBox.Size = New System.Drawing.Size(240, 20)
        Me.licenseKeyTextBox.TabIndex = 5
        Me.licenseKeyTextBox.Text = ""
        '
        'activateButton
        '
        Me.activateButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.activateButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.activateButton.Location = New System.Drawing.Point(104, 136)
        Me.activateButton.Name = "activateButton"
        Me.activateButton.Size = New System.Drawing.Size(112, 24)
        Me.activateButton.TabIndex = 6
        Me.activateButton.Text = "Activate"
        '
        'cancelButton
        '
        Me.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cancelButton.Location = New System.Drawing.Point(232, 136)
        Me.cancelButton.Name = "cancelButton"
        Me.cancelButton.Size = New System.Drawing.Size(112, 24)
        Me.cancelButton.TabIndex = 7
        Me.cancelButton.Text = "Cancel"
        '
        'LicenseKeySubmit
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(504, 176)
        Me.Controls.Add(Me.cancelButton)
        Me.Controls.Add(Me.activateButton)
        Me.Controls.Add(Me.licenseKeyTextBox)
        Me.Controls.Add(Me.schoolNameTextBox)
        Me.Controls.Add(Me.licenseKeyLabel)
        Me.Controls.Add(Me.schoolNameLabel)
        Me.Controls.Add(Me.elvaRiaImageHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "LicenseKeySubmit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Activate ElvaRia"
        Me.ResumeLayout(False)

    End Sub

End Class
