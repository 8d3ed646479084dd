<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LDAPLicenseKeySubmit
	Inherits System.Windows.Forms.Form

	'Form overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

	Friend WithEvents elvaRiaImageHeader As System.Windows.Forms.PictureBox
	Friend WithEvents activateButton As System.Windows.Forms.Button
	Friend WithEvents cancelButton As System.Windows.Forms.Button
 
	Friend WithEvents licenseKeyLabel As System.Windows.Forms.Label
	Friend WithEvents schoolNameLabel As System.Windows.Forms.Label

	Friend WithEvents schoolNameTextBox As System.Windows.Forms.TextBox
	Friend WithEvents licenseKey1TextBox As System.Windows.Forms.TextBox
	Friend WithEvents licenseKey2TextBox As System.Windows.Forms.TextBox
	Friend WithEvents licenseKey3TextBox As System.Windows.Forms.TextBox
    Friend WithEvents licenseKey4TextBox As System.Windows.Forms.TextBox
    Friend WithEvents licenseKey5TextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(LDAPLicenseKeySubmit))
        Me.elvaRiaImageHeader = New System.Windows.Forms.PictureBox
        Me.licenseKeyLabel = New System.Windows.Forms.Label
        Me.activateButton = New System.Windows.Forms.Button
        Me.cancelButton = New System.Windows.Forms.Button
        Me.schoolNameLabel = New System.Windows.Forms.Label
        Me.schoolNameTextBox = New System.Windows.Forms.TextBox
        Me.licenseKey1TextBox = New System.Windows.Forms.TextBox
        Me.licenseKey2TextBox = New System.Windows.Forms.TextBox
        Me.licenseKey3TextBox = New System.Windows.Forms.TextBox
        Me.licenseKey4TextBox = New System.Windows.Forms.TextBox
        Me.licenseKey5TextBox = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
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
        'licenseKeyLabel
        '
        Me.licenseKeyLabel.BackColor = System.Drawing.Color.Transparent
        Me.licenseKeyLabel.Location = New System.Drawing.Point(16, 104)
        Me.licenseKeyLabel.Name = "licenseKeyLabel"
        Me.licenseKeyLabel.Size = New System.Drawing.Size(72, 20)
        Me.licenseKeyLabel.TabIndex = 3
        Me.licenseKeyLabel.Text = "Licence Key:"
        Me.licenseKeyLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'activateButton
        '
        Me.activateButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.activateButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.activateButton.Location = New System.Drawing.Point(168, 136)
        Me.activateButton.Name = "activateButton"
        Me.activateButton.Size = New System.Drawing.Size(96, 24)
        Me.activateButton.TabIndex = 7
        Me.activateButton.Text = "Activate"
        '
        'cancelButton
        '
        Me.cancelButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cancelButton.Location = New System.Drawing.Point(272, 136)
        Me.cancelButton.Name = "cancelButton"
        Me.cancelButton.Size = New System.Drawing.Size(96, 24)
        Me.cancelButton.TabIndex = 8
        Me.cancelButton.Text = "Cancel"
        '
        'schoolNameLabel
        '
        Me.schoolNameLabel.BackColor = System.Drawing.Color.Transparent
        Me.schoolNameLabel.Location = New System.Drawing.Point(8, 80)
        Me.schoolNameLabel.Name = "schoolNameLabel"
        Me.schoolNameLabel.Size = New System.Drawing.Size(80, 20)
        Me.schoolNameLabel.TabIndex = 8
        Me.schoolNameLabel.Text = "School Name:"
        Me.schoolNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'schoolNameTextBox
        '
        Me.schoolNameTextBox.BackColor = System.Drawing.Color.White
        Me.schoolNameTextBox.Location = New System.Drawing.Point(104, 80)
        Me.schoolNameTextBox.Name = "schoolNameTextBox"
        Me.schoolNameTextBox.ReadOnly = True
        Me.schoolNameTextBox.Size = New System.Drawing.Size(264, 20)
        Me.schoolNameTextBox.TabIndex = 1
        Me.schoolNameTextBox.TabStop = False
        Me.schoolNameTextBox.Text = ""
        '
        'licenseKey1TextBox
        '
        Me.licenseKey1TextBox.Location = New System.Drawing.Point(104, 104)
        Me.licenseKey1TextBox.MaxLength = 4
        Me.licenseKey1TextBox.Name = "licenseKey1TextBox"
        Me.licenseKey1TextBox.Size = New System.Drawing.Size(40, 20)
        Me.licenseKey1TextBox.TabIndex = 2
        Me.licenseKey1TextBox.Text = ""
        '
        'licenseKey2TextBox
        '
        Me.licenseKey2TextBox.Location = New System.Drawing.Point(160, 104)
        Me.licenseKey2TextBox.MaxLength = 4
        Me.licenseKey2TextBox.Name = "licenseKey2TextBox"
        Me.licenseKey2TextBox.Size = New System.Drawing.Size(40, 20)
        Me.licenseKey2TextBox.TabIndex = 3
        Me.licenseKey2TextBox.Text = ""
        '
        'licenseKey3TextBox
        '
        Me.licenseKey3TextBox.Location = New System.Drawing.Point(216, 104)
        Me.licenseKey3TextBox.MaxLength = 4
        Me.licenseKey3TextBox.Name = "licenseKey3TextBox"
        Me.licenseKey3TextBox.Size = New System.Drawing.Size(40, 20)
        Me.licenseKey3TextBox.TabIndex = 4
        Me.licenseKey3TextBox.Text = ""
        '
        'licenseKey4TextBox
        '
        Me.licenseKey4TextBox.Location = New System.Drawing.Point(272, 104)
        Me.licenseKey4TextBox.MaxLength = 4
        Me.licenseKey4TextBox.Name = "licenseKey4TextBox"
        Me.licenseKey4TextBox.Size = New System.Drawing.Size(40, 20)
        Me.licenseKey4TextBox.TabIndex = 5
        Me.licenseKey4TextBox.Text = ""
        '
        'licenseKey5TextBox
        '
        Me.licenseKey5TextBox.Location = New System.Drawing.Point(328, 104)
        Me.licenseKey5TextBox.MaxLength = 4
        Me.licenseKey5TextBox.Name = "licenseKey5TextBox"
        Me.licenseKey5TextBox.Size = New System.Drawing.Size(40, 20)
        Me.licenseKey5TextBox.TabIndex = 6
        Me.licenseKey5TextBox.Text = ""
        '
        'Label1
        '
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.Location = New System.Drawing.Point(144, 104)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(16, 20)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "-"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.Location = New System.Drawing.Point(200, 104)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(16, 20)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "-"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label3
        '
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.Location = New System.Drawing.Point(256, 104)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(16, 20)
        Me.Label3.TabIndex = 11
        Me.Label3.Text = "-"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label4
        '
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.Location = New System.Drawing.Point(312, 104)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(16, 20)
        Me.Label4.TabIndex = 12
        Me.Label4.Text = "-"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LDAPLicenseKeySubmit
        '
        Me.AcceptButton = Me.activateButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(504, 176)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.licenseKey5TextBox)
        Me.Controls.Add(Me.licenseKey4TextBox)
        Me.Controls.Add(Me.licenseKey3TextBox)
        Me.Controls.Add(Me.licenseKey2TextBox)
        Me.Controls.Add(Me.licenseKey1TextBox)
        Me.Controls.Add(Me.schoolNameTextBox)
        Me.Controls.Add(Me.schoolNameLabel)
        Me.Controls.Add(Me.cancelButton)
        Me.Controls.Add(Me.activateButton)
        Me.Controls.Add(Me.licenseKeyLabel)
        Me.Controls.Add(Me.elvaRiaImageHeader)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "LDAPLicenseKeySubmit"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Activate ElvaRia Access Manager"
        Me.ResumeLayout(False)

    End Sub
End Class
