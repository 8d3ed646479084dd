Partial Class TeacherAccessConfig
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents userRole As System.Windows.Forms.TextBox
    Friend WithEvents instructionLabel As System.Windows.Forms.Label
    Friend WithEvents exampleLabel As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents activeDirectory As System.Windows.Forms.TabPage
    Friend WithEvents staffPassword As System.Windows.Forms.TabPage
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents cancelButton As System.Windows.Forms.Button
    Friend WithEvents applyButton As System.Windows.Forms.Button
    Friend WithEvents staffPasswordInput As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TeacherAccessConfig))
        Me.userRole = New System.Windows.Forms.TextBox()
        Me.instructionLabel = New System.Windows.Forms.Label()
        Me.exampleLabel = New System.Windows.Forms.Label()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.activeDirectory = New System.Windows.Forms.TabPage()
        Me.staffPassword = New System.Windows.Forms.TabPage()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.staffPasswordInput = New System.Windows.Forms.TextBox()
        Me.okButton = New System.Windows.Forms.Button()
        Me.cancelButton = New System.Windows.Forms.Button()
        Me.applyButton = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.activeDirectory.SuspendLayout()
        Me.staffPassword.SuspendLayout()
        Me.SuspendLayout()
        '
        'userRole
        '
        Me.userRole.Location = New System.Drawing.Point(16, 80)
        Me.userRole.Name = "userRole"
        Me.userRole.Size = New System.Drawing.Size(256, 20)
        Me.userRole.TabIndex = 0
        '
        'instructionLabel
        '
        Me.instructionLabel.Location = New System.Drawing.Point(8, 8)
        Me.instructionLabel.Name = "instructionLabel"
        Me.instructionLabel.Size = New System.Drawing.Size(264, 40)
        Me.instructionLabel.TabIndex = 3
        Me.instructionLabel.Text = "Please enter the Active Directory user role which a ElvaRia user must belong t" & _
    "o before being granted access to the Lesson Management tools."
        '
        'exampleLabel
        '
        Me.exampleLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.exampleLabel.Location = New System.Drawing.Point(8, 56)
        Me.exampleLabel.Name = "exampleLabel"
        Me.exampleLabel.Size = New System.Drawing.Size(256, 16)
        Me.exampleLabel.TabIndex = 4
        Me.exampleLabel.Text = "Eg. SCHOOL\Staff"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.activeDirectory)
        Me.TabControl1.Controls.Add(Me.staffPassword)
        Me.TabControl1.Location = New System.Drawing.Point(8, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(296, 144)
        Me.TabControl1.TabIndex = 5
        '
        'activeDirectory
        '
        Me.activeDirectory.Controls.Add(Me.exampleLabel)
        Me.activeDirectory.Controls.Add(Me.userRole)
        Me.activeDirectory.Controls.Add(Me.instructionLabel)
        Me.activeDirectory.Location = New System.Drawing.Point(4, 22)
        Me.activeDirectory.Name = "activeDirectory"
        Me.activeDirectory.Size = New System.Drawing.Size(288, 118)
        Me.activeDirectory.TabIndex = 0
        Me.activeDirectory.Text = "Active Directory"
        '
        'staffPassword
        '
        Me.staffPassword.Controls.Add(Me.Label1)
        Me.staffPassword.Controls.Add(Me.Label2)
        Me.staffPassword.Controls.Add(Me.staffPasswordInput)
        Me.staffPassword.Location = New System.Drawing.Point(4, 22)
        Me.staffPassword.Name = "staffPassword"
        Me.staffPassword.Size = New System.Drawing.Size(288, 118)
        Me.staffPassword.TabIndex = 1
        Me.staffPassword.Text = "Staff Password"
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(8, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(280, 16)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "A blank password will disable password authentication."
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 8)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(264, 40)
        Me.Label2.TabIndex = 5
        Me.Label2.Text = "Please enter a staff authentication password which a ElvaRia user may enter to " & _
    "be granted access to the Lesson Management tools."
        '
        'staffPasswordInput
        '
        Me.staffPasswordInput.Location = New System.Drawing.Point(16, 80)
        Me.staffPasswordInput.MaxLength = 50
        Me.staffPasswordInput.Name = "staffPasswordInput"
        Me.staffPasswordInput.Size = New System.Drawing.Size(256, 20)
        Me.staffPasswordInput.TabIndex = 0
        '
        'okButton
        '
        Me.okButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.okButton.Location = New System.Drawing.Point(48, 160)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(80, 24)
        Me.okButton.TabIndex = 6
        Me.okButton.Text = "OK"
        '
        'cancelButton
        '
        Me.cancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cancelButton.Location = New System.Drawing.Point(136, 160)
        Me.cancelButton.Name = "cancelButton"
        Me.cancelButton.Size = New System.Drawing.Size(80, 24)
        Me.cancelButton.TabIndex = 7
        Me.cancelButton.Text = "Cancel"
        '
        'applyButton
        '
        Me.applyButton.Enabled = False
        Me.applyButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.applyButton.Location = New System.Drawing.Point(224, 160)
        Me.applyButton.Name = "applyButton"
        Me.applyButton.Size = New System.Drawing.Size(80, 24)
        Me.applyButton.TabIndex = 8
        Me.applyButton.Text = "Apply"
        '
        'TeacherAccessConfig
        '
        Me.AcceptButton = Me.okButton
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(314, 192)
        Me.Controls.Add(Me.applyButton)
        Me.Controls.Add(Me.cancelButton)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "TeacherAccessConfig"
        Me.Text = "Staff Access Configuration"
        Me.TabControl1.ResumeLayout(False)
        Me.activeDirectory.ResumeLayout(False)
        Me.activeDirectory.PerformLayout()
        Me.staffPassword.ResumeLayout(False)
        Me.staffPassword.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
