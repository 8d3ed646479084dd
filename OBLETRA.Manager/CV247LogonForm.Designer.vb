Partial Class CV247LogonForm
    Inherits CV247ManagerFormBase

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents nameLabel As System.Windows.Forms.Label
    Friend WithEvents passwordLabel As System.Windows.Forms.Label
    Friend WithEvents ErrorLabel As WrapLabel
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents savePasswordCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents ServersComboBox As ElvaRia.Components.MediaEditor.Controls.ComboBoxEx
    Friend WithEvents UserTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PasswordTextBox As System.Windows.Forms.TextBox
    Private WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents ReqAuthCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CV247LogonForm))
        Me.Label1 = New System.Windows.Forms.Label
        Me.nameLabel = New System.Windows.Forms.Label
        Me.passwordLabel = New System.Windows.Forms.Label
        Me.UserTextBox = New System.Windows.Forms.TextBox
        Me.PasswordTextBox = New System.Windows.Forms.TextBox
        Me.ErrorLabel = New WrapLabel
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.savePasswordCheckBox = New System.Windows.Forms.CheckBox
        Me.ServersComboBox = New ElvaRia.Components.MediaEditor.Controls.ComboBoxEx
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.ReqAuthCheckBox = New System.Windows.Forms.CheckBox
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Label1.Location = New System.Drawing.Point(12, 125)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(72, 13)
        Me.Label1.TabIndex = 1
        Me.Label1.Text = "Server Name:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip.SetToolTip(Me.Label1, "For example: Computer.Domain")
        '
        'nameLabel
        '
        Me.nameLabel.AutoSize = True
        Me.nameLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.nameLabel.Location = New System.Drawing.Point(12, 151)
        Me.nameLabel.Name = "nameLabel"
        Me.nameLabel.Size = New System.Drawing.Size(106, 13)
        Me.nameLabel.TabIndex = 2
        Me.nameLabel.Text = "Network User Name:"
        Me.nameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip.SetToolTip(Me.nameLabel, "For Example: DomainController/JohnSmith")
        Me.nameLabel.Visible = False
        '
        'passwordLabel
        '
        Me.passwordLabel.AutoSize = True
        Me.passwordLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.passwordLabel.Location = New System.Drawing.Point(12, 178)
        Me.passwordLabel.Name = "passwordLabel"
        Me.passwordLabel.Size = New System.Drawing.Size(99, 13)
        Me.passwordLabel.TabIndex = 3
        Me.passwordLabel.Text = "Network Password:"
        Me.passwordLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.passwordLabel.Visible = False
        '
        'UserTextBox
        '
        Me.UserTextBox.Location = New System.Drawing.Point(124, 148)
        Me.UserTextBox.Name = "UserTextBox"
        Me.UserTextBox.Size = New System.Drawing.Size(260, 20)
        Me.UserTextBox.TabIndex = 1
        Me.ToolTip.SetToolTip(Me.UserTextBox, "For Example: DomainController\JohnSmith")
        Me.UserTextBox.Visible = False
        '
        'PasswordTextBox
        '
        Me.PasswordTextBox.Location = New System.Drawing.Point(124, 174)
        Me.PasswordTextBox.Name = "PasswordTextBox"
        Me.PasswordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextBox.Size = New System.Drawing.Size(260, 20)
        Me.PasswordTextBox.TabIndex = 2
        Me.PasswordTextBox.Visible = False
        '
        'ErrorLabel
        '
        Me.ErrorLabel.ForeColor = System.Drawing.Color.Red
        Me.ErrorLabel.Location = New System.Drawing.Point(9, 96)
        Me.ErrorLabel.Name = "ErrorLabel"
        Me.ErrorLabel.Size = New System.Drawing.Size(366, 13)
        Me.ErrorLabel.TabIndex = 6
        Me.ErrorLabel.Text = "error message"
        Me.ErrorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Button1
        '
        Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button1.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button1.Location = New System.Drawing.Point(226, 173)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(76, 23)
        Me.Button1.TabIndex = 5
        Me.Button1.Text = "OK"
        '
        'Button2
        '
        Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Button2.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Button2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button2.Location = New System.Drawing.Point(308, 173)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(76, 23)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Cancel"
        '
        'savePasswordCheckBox
        '
        Me.savePasswordCheckBox.AutoSize = True
        Me.savePasswordCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.savePasswordCheckBox.Location = New System.Drawing.Point(124, 200)
        Me.savePasswordCheckBox.Name = "savePasswordCheckBox"
        Me.savePasswordCheckBox.Size = New System.Drawing.Size(109, 18)
        Me.savePasswordCheckBox.TabIndex = 3
        Me.savePasswordCheckBox.Text = "&Save Password "
        Me.savePasswordCheckBox.Visible = False
        '
        'ServersComboBox
        '
        Me.ServersComboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ServersComboBox.Location = New System.Drawing.Point(124, 121)
        Me.ServersComboBox.Name = "ServersComboBox"
        Me.ServersComboBox.Size = New System.Drawing.Size(260, 21)
        Me.ServersComboBox.TabIndex = 0
        Me.ToolTip.SetToolTip(Me.ServersComboBox, "For example: Computer.Domain")
        '
        'ReqAuthCheckBox
        '
        Me.ReqAuthCheckBox.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ReqAuthCheckBox.AutoSize = True
        Me.ReqAuthCheckBox.Location = New System.Drawing.Point(12, 151)
        Me.ReqAuthCheckBox.Name = "ReqAuthCheckBox"
        Me.ReqAuthCheckBox.Size = New System.Drawing.Size(206, 17)
        Me.ReqAuthCheckBox.TabIndex = 4
        Me.ReqAuthCheckBox.Text = "ElvaRia 24-7 requires authentication"
        Me.ReqAuthCheckBox.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(8, 8)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(368, 72)
        Me.PictureBox1.TabIndex = 7
        Me.PictureBox1.TabStop = False
        '
        'CV247LogonForm
        '
        Me.AcceptButton = Me.Button1
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.Button2
        Me.ClientSize = New System.Drawing.Size(394, 208)
        Me.Controls.Add(Me.ReqAuthCheckBox)
        Me.Controls.Add(Me.ErrorLabel)
        Me.Controls.Add(Me.ServersComboBox)
        Me.Controls.Add(Me.savePasswordCheckBox)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.PasswordTextBox)
        Me.Controls.Add(Me.UserTextBox)
        Me.Controls.Add(Me.passwordLabel)
        Me.Controls.Add(Me.nameLabel)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.PictureBox1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "CV247LogonForm"
        Me.Text = "ElvaRia 24-7"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
