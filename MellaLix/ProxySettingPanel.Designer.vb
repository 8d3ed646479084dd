<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ProxySettingPanel
    Inherits ElvaRia.Options.OptionPanelTemplate

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.txtManualProxyAddress = New System.Windows.Forms.TextBox()
        Me.lblDesUrl = New System.Windows.Forms.Label()
        Me.lblManualProxyPort = New System.Windows.Forms.Label()
        Me.lblAutoProxyConfigureFilePath = New System.Windows.Forms.Label()
        Me.txtManualProxyPort = New System.Windows.Forms.TextBox()
        Me.rdoManualProxyConfigure = New System.Windows.Forms.RadioButton()
        Me.txtDesUrl = New System.Windows.Forms.TextBox()
        Me.chkBypassLocal = New System.Windows.Forms.CheckBox()
        Me.chkRequireAuthenticate = New System.Windows.Forms.CheckBox()
        Me.lblManualProxyAddress = New System.Windows.Forms.Label()
        Me.rdoAutoProxyConfigure = New System.Windows.Forms.RadioButton()
        Me.pnlManualProxyUrl = New System.Windows.Forms.Panel()
        Me.lblAuthenticateUserName = New System.Windows.Forms.Label()
        Me.txtlAutoProxyConfigureFilePath = New System.Windows.Forms.TextBox()
        Me.grpAuthentication = New System.Windows.Forms.GroupBox()
        Me.lblAuthenticatePassword = New System.Windows.Forms.Label()
        Me.txtAuthenticateUserName = New System.Windows.Forms.TextBox()
        Me.txtAuthenticatePassword = New System.Windows.Forms.TextBox()
        Me.pnlProxyOption = New System.Windows.Forms.Panel()
        Me.grpProxyType = New System.Windows.Forms.GroupBox()
        Me.pnlAutoProxyUrl = New System.Windows.Forms.Panel()
        Me.chkRequireProxy = New System.Windows.Forms.CheckBox()
        Me.btnTest = New System.Windows.Forms.Button()
        Me.msOptions = New System.Windows.Forms.MenuStrip()
        Me.miAdvanceDiagnostic = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlManualProxyUrl.SuspendLayout
        Me.grpAuthentication.SuspendLayout
        Me.pnlProxyOption.SuspendLayout
        Me.grpProxyType.SuspendLayout
        Me.pnlAutoProxyUrl.SuspendLayout
        Me.msOptions.SuspendLayout
        Me.SuspendLayout
        '
        'txtManualProxyAddress
        '
        Me.txtManualProxyAddress.Location = New System.Drawing.Point(65, 3)
        Me.txtManualProxyAddress.Name = "txtManualProxyAddress"
        Me.txtManualProxyAddress.Size = New System.Drawing.Size(124, 20)
        Me.txtManualProxyAddress.TabIndex = 1
        Me.txtManualProxyAddress.Text = "http://"
        '
        'lblDesUrl
        '
        Me.lblDesUrl.AutoSize = true
        Me.lblDesUrl.Location = New System.Drawing.Point(3, 0)
        Me.lblDesUrl.Name = "lblDesUrl"
        Me.lblDesUrl.Size = New System.Drawing.Size(53, 13)
        Me.lblDesUrl.TabIndex = 5
        Me.lblDesUrl.Text = "Test URL"
        '
        'lblManualProxyPort
        '
        Me.lblManualProxyPort.Location = New System.Drawing.Point(195, 2)
        Me.lblManualProxyPort.Name = "lblManualProxyPort"
        Me.lblManualProxyPort.Size = New System.Drawing.Size(40, 20)
        Me.lblManualProxyPort.TabIndex = 2
        Me.lblManualProxyPort.Text = "Port:"
        Me.lblManualProxyPort.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblAutoProxyConfigureFilePath
        '
        Me.lblAutoProxyConfigureFilePath.Location = New System.Drawing.Point(5, 6)
        Me.lblAutoProxyConfigureFilePath.Name = "lblAutoProxyConfigureFilePath"
        Me.lblAutoProxyConfigureFilePath.Size = New System.Drawing.Size(50, 16)
        Me.lblAutoProxyConfigureFilePath.TabIndex = 0
        Me.lblAutoProxyConfigureFilePath.Text = "Address:"
        '
        'txtManualProxyPort
        '
        Me.txtManualProxyPort.Location = New System.Drawing.Point(241, 3)
        Me.txtManualProxyPort.Name = "txtManualProxyPort"
        Me.txtManualProxyPort.Size = New System.Drawing.Size(56, 20)
        Me.txtManualProxyPort.TabIndex = 3
        Me.txtManualProxyPort.Text = "0"
        '
        'rdoManualProxyConfigure
        '
        Me.rdoManualProxyConfigure.Checked = true
        Me.rdoManualProxyConfigure.Location = New System.Drawing.Point(6, 42)
        Me.rdoManualProxyConfigure.Name = "rdoManualProxyConfigure"
        Me.rdoManualProxyConfigure.Size = New System.Drawing.Size(168, 18)
        Me.rdoManualProxyConfigure.TabIndex = 1
        Me.rdoManualProxyConfigure.TabStop = true
        Me.rdoManualProxyConfigure.Text = "Manual Proxy configuration"
        '
        'txtDesUrl
        '
        Me.txtDesUrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtDesUrl.Location = New System.Drawing.Point(3, 16)
        Me.txtDesUrl.Name = "txtDesUrl"
        Me.txtDesUrl.Size = New System.Drawing.Size(407, 20)
        Me.txtDesUrl.TabIndex = 6
        Me.txtDesUrl.Text = "http://www.medialibrary.example/"
        '
        'chkBypassLocal
        '
        Me.chkBypassLocal.AutoSize = true
        Me.chkBypassLocal.Checked = true
        Me.chkBypassLocal.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBypassLocal.Location = New System.Drawing.Point(6, 19)
        Me.chkBypassLocal.Name = "chkBypassLocal"
        Me.chkBypassLocal.Size = New System.Drawing.Size(89, 17)
        Me.chkBypassLocal.TabIndex = 0
        Me.chkBypassLocal.Text = "Bypass Local"
        Me.chkBypassLocal.UseVisualStyleBackColor = true
        '
        'chkRequireAuthenticate
        '
        Me.chkRequireAuthenticate.Checked = true
        Me.chkRequireAuthenticate.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRequireAuthenticate.Location = New System.Drawing.Point(9, 184)
        Me.chkRequireAuthenticate.Name = "chkRequireAuthenticate"
        Me.chkRequireAuthenticate.Size = New System.Drawing.Size(240, 16)
        Me.chkRequireAuthenticate.TabIndex = 1
        Me.chkRequireAuthenticate.Text = "Proxy Requires User Authentication"
        '
        'lblManualProxyAddress
        '
        Me.lblManualProxyAddress.Location = New System.Drawing.Point(5, 2)
        Me.lblManualProxyAddress.Name = "lblManualProxyAddress"
        Me.lblManualProxyAddress.Size = New System.Drawing.Size(56, 20)
        Me.lblManualProxyAddress.TabIndex = 0
        Me.lblManualProxyAddress.Text = "Address:"
        Me.lblManualProxyAddress.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'rdoAutoProxyConfigure
        '
        Me.rdoAutoProxyConfigure.Location = New System.Drawing.Point(6, 100)
        Me.rdoAutoProxyConfigure.Name = "rdoAutoProxyConfigure"
        Me.rdoAutoProxyConfigure.Size = New System.Drawing.Size(184, 24)
        Me.rdoAutoProxyConfigure.TabIndex = 2
        Me.rdoAutoProxyConfigure.Text = "Automatic script configuration"
        '
        'pnlManualProxyUrl
        '
        Me.pnlManualProxyUrl.Controls.Add(Me.lblManualProxyAddress)
        Me.pnlManualProxyUrl.Controls.Add(Me.txtManualProxyAddress)
        Me.pnlManualProxyUrl.Controls.Add(Me.lblManualProxyPort)
        Me.pnlManualProxyUrl.Controls.Add(Me.txtManualProxyPort)
        Me.pnlManualProxyUrl.Location = New System.Drawing.Point(6, 66)
        Me.pnlManualProxyUrl.Name = "pnlManualProxyUrl"
        Me.pnlManualProxyUrl.Size = New System.Drawing.Size(305, 28)
        Me.pnlManualProxyUrl.TabIndex = 19
        '
        'lblAuthenticateUserName
        '
        Me.lblAuthenticateUserName.AutoSize = true
        Me.lblAuthenticateUserName.Location = New System.Drawing.Point(6, 18)
        Me.lblAuthenticateUserName.Name = "lblAuthenticateUserName"
        Me.lblAuthenticateUserName.Size = New System.Drawing.Size(58, 13)
        Me.lblAuthenticateUserName.TabIndex = 0
        Me.lblAuthenticateUserName.Text = "Username:"
        '
        'txtlAutoProxyConfigureFilePath
        '
        Me.txtlAutoProxyConfigureFilePath.Location = New System.Drawing.Point(61, 3)
        Me.txtlAutoProxyConfigureFilePath.Name = "txtlAutoProxyConfigureFilePath"
        Me.txtlAutoProxyConfigureFilePath.Size = New System.Drawing.Size(236, 20)
        Me.txtlAutoProxyConfigureFilePath.TabIndex = 1
        '
        'grpAuthentication
        '
        Me.grpAuthentication.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.grpAuthentication.Controls.Add(Me.lblAuthenticateUserName)
        Me.grpAuthentication.Controls.Add(Me.lblAuthenticatePassword)
        Me.grpAuthentication.Controls.Add(Me.txtAuthenticateUserName)
        Me.grpAuthentication.Controls.Add(Me.txtAuthenticatePassword)
        Me.grpAuthentication.Location = New System.Drawing.Point(3, 198)
        Me.grpAuthentication.Name = "grpAuthentication"
        Me.grpAuthentication.Size = New System.Drawing.Size(482, 70)
        Me.grpAuthentication.TabIndex = 2
        Me.grpAuthentication.TabStop = false
        '
        'lblAuthenticatePassword
        '
        Me.lblAuthenticatePassword.AutoSize = true
        Me.lblAuthenticatePassword.Location = New System.Drawing.Point(5, 44)
        Me.lblAuthenticatePassword.Name = "lblAuthenticatePassword"
        Me.lblAuthenticatePassword.Size = New System.Drawing.Size(56, 13)
        Me.lblAuthenticatePassword.TabIndex = 2
        Me.lblAuthenticatePassword.Text = "Password:"
        '
        'txtAuthenticateUserName
        '
        Me.txtAuthenticateUserName.Location = New System.Drawing.Point(70, 15)
        Me.txtAuthenticateUserName.Name = "txtAuthenticateUserName"
        Me.txtAuthenticateUserName.Size = New System.Drawing.Size(236, 20)
        Me.txtAuthenticateUserName.TabIndex = 1
        '
        'txtAuthenticatePassword
        '
        Me.txtAuthenticatePassword.Location = New System.Drawing.Point(70, 41)
        Me.txtAuthenticatePassword.Name = "txtAuthenticatePassword"
        Me.txtAuthenticatePassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtAuthenticatePassword.Size = New System.Drawing.Size(236, 20)
        Me.txtAuthenticatePassword.TabIndex = 3
        '
        'pnlProxyOption
        '
        Me.pnlProxyOption.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.pnlProxyOption.Controls.Add(Me.grpAuthentication)
        Me.pnlProxyOption.Controls.Add(Me.grpProxyType)
        Me.pnlProxyOption.Controls.Add(Me.chkRequireAuthenticate)
        Me.pnlProxyOption.Location = New System.Drawing.Point(6, 64)
        Me.pnlProxyOption.Name = "pnlProxyOption"
        Me.pnlProxyOption.Size = New System.Drawing.Size(488, 271)
        Me.pnlProxyOption.TabIndex = 8
        '
        'grpProxyType
        '
        Me.grpProxyType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.grpProxyType.Controls.Add(Me.pnlAutoProxyUrl)
        Me.grpProxyType.Controls.Add(Me.pnlManualProxyUrl)
        Me.grpProxyType.Controls.Add(Me.rdoManualProxyConfigure)
        Me.grpProxyType.Controls.Add(Me.chkBypassLocal)
        Me.grpProxyType.Controls.Add(Me.rdoAutoProxyConfigure)
        Me.grpProxyType.Location = New System.Drawing.Point(3, 3)
        Me.grpProxyType.Name = "grpProxyType"
        Me.grpProxyType.Size = New System.Drawing.Size(482, 167)
        Me.grpProxyType.TabIndex = 0
        Me.grpProxyType.TabStop = false
        Me.grpProxyType.Text = "Proxy Types"
        '
        'pnlAutoProxyUrl
        '
        Me.pnlAutoProxyUrl.Controls.Add(Me.lblAutoProxyConfigureFilePath)
        Me.pnlAutoProxyUrl.Controls.Add(Me.txtlAutoProxyConfigureFilePath)
        Me.pnlAutoProxyUrl.Enabled = false
        Me.pnlAutoProxyUrl.Location = New System.Drawing.Point(6, 130)
        Me.pnlAutoProxyUrl.Name = "pnlAutoProxyUrl"
        Me.pnlAutoProxyUrl.Size = New System.Drawing.Size(305, 28)
        Me.pnlAutoProxyUrl.TabIndex = 4
        '
        'chkRequireProxy
        '
        Me.chkRequireProxy.Checked = true
        Me.chkRequireProxy.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkRequireProxy.Location = New System.Drawing.Point(3, 42)
        Me.chkRequireProxy.Name = "chkRequireProxy"
        Me.chkRequireProxy.Size = New System.Drawing.Size(288, 16)
        Me.chkRequireProxy.TabIndex = 7
        Me.chkRequireProxy.Text = "Access the internet using an HTTP proxy server "
        '
        'btnTest
        '
        Me.btnTest.Location = New System.Drawing.Point(416, 14)
        Me.btnTest.Name = "btnTest"
        Me.btnTest.Size = New System.Drawing.Size(75, 23)
        Me.btnTest.TabIndex = 9
        Me.btnTest.Text = "Test"
        Me.btnTest.UseVisualStyleBackColor = true
        '
        'msOptions
        '
        Me.msOptions.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miAdvanceDiagnostic})
        Me.msOptions.Location = New System.Drawing.Point(0, 0)
        Me.msOptions.Name = "msOptions"
        Me.msOptions.Size = New System.Drawing.Size(497, 24)
        Me.msOptions.TabIndex = 10
        Me.msOptions.Visible = false
        '
        'miAdvanceDiagnostic
        '
        Me.miAdvanceDiagnostic.Name = "miAdvanceDiagnostic"
        Me.miAdvanceDiagnostic.ShortcutKeys = CType(((System.Windows.Forms.Keys.Control Or System.Windows.Forms.Keys.Shift) _
            Or System.Windows.Forms.Keys.D),System.Windows.Forms.Keys)
        Me.miAdvanceDiagnostic.Size = New System.Drawing.Size(124, 20)
        Me.miAdvanceDiagnostic.Text = "Advance Diagnostic"
        '
        'ProxySettingPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.Controls.Add(Me.txtDesUrl)
        Me.Controls.Add(Me.btnTest)
        Me.Controls.Add(Me.lblDesUrl)
        Me.Controls.Add(Me.pnlProxyOption)
        Me.Controls.Add(Me.chkRequireProxy)
        Me.Controls.Add(Me.msOptions)
        Me.Name = "ProxySettingPanel"
        Me.pnlManualProxyUrl.ResumeLayout(false)
        Me.pnlManualProxyUrl.PerformLayout
        Me.grpAuthentication.ResumeLayout(false)
        Me.grpAuthentication.PerformLayout
        Me.pnlProxyOption.ResumeLayout(false)
        Me.grpProxyType.ResumeLayout(false)
        Me.grpProxyType.PerformLayout
        Me.pnlAutoProxyUrl.ResumeLayout(false)
        Me.pnlAutoProxyUrl.PerformLayout
        Me.msOptions.ResumeLayout(false)
        Me.msOptions.PerformLayout
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub

    Private WithEvents txtManualProxyAddress As System.Windows.Forms.TextBox
    Private WithEvents lblDesUrl As System.Windows.Forms.Label
    Private WithEvents lblManualProxyPort As System.Windows.Forms.Label
    Private WithEvents lblAutoProxyConfigureFilePath As System.Windows.Forms.Label
    Private WithEvents txtManualProxyPort As System.Windows.Forms.TextBox
    Private WithEvents rdoManualProxyConfigure As System.Windows.Forms.RadioButton
    Private WithEvents txtDesUrl As System.Windows.Forms.TextBox
    Private WithEvents chkBypassLocal As System.Windows.Forms.CheckBox
    Private WithEvents chkRequireAuthenticate As System.Windows.Forms.CheckBox
    Private WithEvents lblManualProxyAddress As System.Windows.Forms.Label
    Private WithEvents rdoAutoProxyConfigure As System.Windows.Forms.RadioButton
    Private WithEvents pnlManualProxyUrl As System.Windows.Forms.Panel
    Private WithEvents lblAuthenticateUserName As System.Windows.Forms.Label
    Private WithEvents txtlAutoProxyConfigureFilePath As System.Windows.Forms.TextBox
    Private WithEvents grpAuthentication As System.Windows.Forms.GroupBox
    Private WithEvents lblAuthenticatePassword As System.Windows.Forms.Label
    Private WithEvents txtAuthenticateUserName As System.Windows.Forms.TextBox
    Private WithEvents txtAuthenticatePassword As System.Windows.Forms.TextBox
    Private WithEvents pnlProxyOption As System.Windows.Forms.Panel
    Private WithEvents grpProxyType As System.Windows.Forms.GroupBox
    Private WithEvents pnlAutoProxyUrl As System.Windows.Forms.Panel
    Private WithEvents chkRequireProxy As System.Windows.Forms.CheckBox
    Private WithEvents btnTest As System.Windows.Forms.Button
    Private WithEvents msOptions As System.Windows.Forms.MenuStrip
    Private WithEvents miAdvanceDiagnostic As System.Windows.Forms.ToolStripMenuItem
End Class
