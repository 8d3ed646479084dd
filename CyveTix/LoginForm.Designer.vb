Partial Class LoginForm
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer
    Private WithEvents lblUserName As System.Windows.Forms.Label
    Private WithEvents lblPassword As System.Windows.Forms.Label
    Private WithEvents lblMessage As System.Windows.Forms.Label
    Private WithEvents txtUserName As System.Windows.Forms.TextBox
    Private WithEvents txtPassword As System.Windows.Forms.TextBox
    Private WithEvents btnLogin As System.Windows.Forms.Button
    Private WithEvents btnClose As System.Windows.Forms.Button
    Private WithEvents chkTermsOfUse As System.Windows.Forms.CheckBox
    Friend WithEvents lblStatusMessage As System.Windows.Forms.Label
    Private WithEvents lblViewTermsOfUseLink As System.Windows.Forms.LinkLabel

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LoginForm))
        Me.btnLogin = New System.Windows.Forms.Button()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.chkTermsOfUse = New System.Windows.Forms.CheckBox()
        Me.lblViewTermsOfUseLink = New System.Windows.Forms.LinkLabel()
        Me.lblStatusMessage = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        ' 
        ' btnLogin
        ' 
        Me.btnLogin.Enabled = False
        Me.btnLogin.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnLogin.Location = New System.Drawing.Point(192, 160)
        Me.btnLogin.Name = "btnLogin"
        Me.btnLogin.Size = New System.Drawing.Size(75, 23)
        Me.btnLogin.TabIndex = 9
        Me.btnLogin.Text = "Sign in"
        ' 
        ' lblUserName
        ' 
        Me.lblUserName.Location = New System.Drawing.Point(16, 59)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(72, 23)
        Me.lblUserName.TabIndex = 1
        Me.lblUserName.Text = "Username: "
        Me.lblUserName.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        ' 
        ' lblPassword
        ' 
        Me.lblPassword.Location = New System.Drawing.Point(16, 83)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(72, 24)
        Me.lblPassword.TabIndex = 3
        Me.lblPassword.Text = "Password: "
        Me.lblPassword.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        ' 
        ' txtUserName
        ' 
        Me.txtUserName.BackColor = System.Drawing.Color.White
        Me.txtUserName.Location = New System.Drawing.Point(104, 59)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(240, 20)
        Me.txtUserName.TabIndex = 2
        ' 
        ' txtPassword
        ' 
        Me.txtPassword.BackColor = System.Drawing.Color.White
        Me.txtPassword.Location = New System.Drawing.Point(104, 83)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(240, 20)
        Me.txtPassword.TabIndex = 4
        ' 
        ' btnClose
        ' 
        Me.btnClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnClose.Location = New System.Drawing.Point(272, 160)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 10
        Me.btnClose.Text = "Cancel"
        ' 
        ' lblMessage
        ' 
        Me.lblMessage.Location = New System.Drawing.Point(57, 8)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(266, 39)
        Me.lblMessage.TabIndex = 0
        Me.lblMessage.Text = "Please enter your ElvaRia Online username and password to access the ElvaRia " &
    "Exchange Online"
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        ' 
        ' chkTermsOfUse
        ' 
        Me.chkTermsOfUse.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkTermsOfUse.Location = New System.Drawing.Point(24, 128)
        Me.chkTermsOfUse.Name = "chkTermsOfUse"
        Me.chkTermsOfUse.Size = New System.Drawing.Size(320, 24)
        Me.chkTermsOfUse.TabIndex = 7
        Me.chkTermsOfUse.Text = "I agree to the TERMS OF USE for the ElvaRia Exchange"
        ' 
        ' lblViewTermsOfUseLink
        ' 
        Me.lblViewTermsOfUseLink.Location = New System.Drawing.Point(40, 160)
        Me.lblViewTermsOfUseLink.Name = "lblViewTermsOfUseLink"
        Me.lblViewTermsOfUseLink.Size = New System.Drawing.Size(136, 16)
        Me.lblViewTermsOfUseLink.TabIndex = 8
        Me.lblViewTermsOfUseLink.TabStop = True
        Me.lblViewTermsOfUseLink.Text = "View TERMS OF USE"
        ' 
        ' lblStatusMessage
        ' 
        Me.lblStatusMessage.BackColor = System.Drawing.SystemColors.Control
        Me.lblStatusMessage.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(82, Byte), Integer), CType(CType(155, Byte), Integer))
        Me.lblStatusMessage.Location = New System.Drawing.Point(104, 111)
        Me.lblStatusMessage.Name = "lblStatusMessage"
        Me.lblStatusMessage.Size = New System.Drawing.Size(240, 23)
        Me.lblStatusMessage.TabIndex = 11
        Me.lblStatusMessage.Text = "Validating proxy"
        ' 
        ' LoginForm
        ' 
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(362, 192)
        Me.Controls.Add(Me.lblStatusMessage)
        Me.Controls.Add(Me.lblViewTermsOfUseLink)
        Me.Controls.Add(Me.chkTermsOfUse)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.btnLogin)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = DirectCast(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LoginForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia Exchange - Login"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
