<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ServiceLoginSettingPanel
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.gbServiceCredential = New System.Windows.Forms.GroupBox()
        Me.rdoDefinedAccount = New System.Windows.Forms.RadioButton()
        Me.rdoLocalSystemAccount = New System.Windows.Forms.RadioButton()
        Me.pnlCrendetials = New System.Windows.Forms.Panel()
        Me.txtAccountName = New System.Windows.Forms.TextBox()
        Me.btnApplyDefinedAccount = New ElvaRia.CvControls.UAC.CvUACButton()
        Me.lblAccountName = New System.Windows.Forms.Label()
        Me.lblPasswordConfirm = New System.Windows.Forms.Label()
        Me.txtPasswordConfirm = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.gbServiceCredential.SuspendLayout()
        Me.pnlCrendetials.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbServiceCredential
        '
        Me.gbServiceCredential.Controls.Add(Me.rdoDefinedAccount)
        Me.gbServiceCredential.Controls.Add(Me.rdoLocalSystemAccount)
        Me.gbServiceCredential.Controls.Add(Me.pnlCrendetials)
        Me.gbServiceCredential.Location = New System.Drawing.Point(0, 0)
        Me.gbServiceCredential.Name = "gbServiceCredential"
        Me.gbServiceCredential.Size = New System.Drawing.Size(486, 126)
        Me.gbServiceCredential.TabIndex = 1
        Me.gbServiceCredential.TabStop = False
        Me.gbServiceCredential.Text = "{0} logs on as"
        '
        'rdoDefinedAccount
        '
        Me.rdoDefinedAccount.AutoSize = True
        Me.rdoDefinedAccount.Location = New System.Drawing.Point(15, 46)
        Me.rdoDefinedAccount.Name = "rdoDefinedAccount"
        Me.rdoDefinedAccount.Size = New System.Drawing.Size(90, 17)
        Me.rdoDefinedAccount.TabIndex = 8
        Me.rdoDefinedAccount.TabStop = True
        Me.rdoDefinedAccount.Text = "This account:"
        Me.rdoDefinedAccount.UseVisualStyleBackColor = True
        '
        'rdoLocalSystemAccount
        '
        Me.rdoLocalSystemAccount.AutoSize = True
        Me.rdoLocalSystemAccount.Location = New System.Drawing.Point(15, 19)
        Me.rdoLocalSystemAccount.Name = "rdoLocalSystemAccount"
        Me.rdoLocalSystemAccount.Size = New System.Drawing.Size(130, 17)
        Me.rdoLocalSystemAccount.TabIndex = 7
        Me.rdoLocalSystemAccount.TabStop = True
        Me.rdoLocalSystemAccount.Text = "Local System account"
        Me.rdoLocalSystemAccount.UseVisualStyleBackColor = True
        '
        'pnlCrendetials
        '
        Me.pnlCrendetials.Controls.Add(Me.txtAccountName)
        Me.pnlCrendetials.Controls.Add(Me.btnApplyDefinedAccount)
        Me.pnlCrendetials.Controls.Add(Me.lblAccountName)
        Me.pnlCrendetials.Controls.Add(Me.lblPasswordConfirm)
        Me.pnlCrendetials.Controls.Add(Me.txtPasswordConfirm)
        Me.pnlCrendetials.Controls.Add(Me.lblPassword)
        Me.pnlCrendetials.Controls.Add(Me.txtPassword)
        Me.pnlCrendetials.Location = New System.Drawing.Point(6, 40)
        Me.pnlCrendetials.Name = "pnlCrendetials"
        Me.pnlCrendetials.Size = New System.Drawing.Size(474, 80)
        Me.pnlCrendetials.TabIndex = 6
        '
        'txtAccountName
        '
        Me.txtAccountName.Location = New System.Drawing.Point(127, 6)
        Me.txtAccountName.Name = "txtAccountName"
        Me.txtAccountName.Size = New System.Drawing.Size(335, 20)
        Me.txtAccountName.TabIndex = 1
        '
        'btnApplyDefinedAccount
        '
        Me.btnApplyDefinedAccount.Enabled = False
        Me.btnApplyDefinedAccount.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnApplyDefinedAccount.Location = New System.Drawing.Point(396, 4)
        Me.btnApplyDefinedAccount.Name = "btnApplyDefinedAccount"
        Me.btnApplyDefinedAccount.Size = New System.Drawing.Size(75, 23)
        Me.btnApplyDefinedAccount.TabIndex = 9
        Me.btnApplyDefinedAccount.Text = "Apply"
        Me.btnApplyDefinedAccount.UseVisualStyleBackColor = True
        Me.btnApplyDefinedAccount.Visible = False
        '
        'lblAccountName
        '
        Me.lblAccountName.AutoSize = True
        Me.lblAccountName.Location = New System.Drawing.Point(6, 9)
        Me.lblAccountName.Name = "lblAccountName"
        Me.lblAccountName.Size = New System.Drawing.Size(81, 13)
        Me.lblAccountName.TabIndex = 0
        Me.lblAccountName.Text = "Account Name:"
        Me.lblAccountName.Visible = False
        '
        'lblPasswordConfirm
        '
        Me.lblPasswordConfirm.AutoSize = True
        Me.lblPasswordConfirm.Location = New System.Drawing.Point(27, 61)
        Me.lblPasswordConfirm.Name = "lblPasswordConfirm"
        Me.lblPasswordConfirm.Size = New System.Drawing.Size(94, 13)
        Me.lblPasswordConfirm.TabIndex = 5
        Me.lblPasswordConfirm.Text = "Confirm Password:"
        '
        'txtPasswordConfirm
        '
        Me.txtPasswordConfirm.Location = New System.Drawing.Point(127, 58)
        Me.txtPasswordConfirm.Name = "txtPasswordConfirm"
        Me.txtPasswordConfirm.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPasswordConfirm.Size = New System.Drawing.Size(335, 20)
        Me.txtPasswordConfirm.TabIndex = 4
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(27, 35)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(56, 13)
        Me.lblPassword.TabIndex = 2
        Me.lblPassword.Text = "Password:"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(127, 32)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(335, 20)
        Me.txtPassword.TabIndex = 3
        '
        'ServiceLoginSettingPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbServiceCredential)
        Me.Name = "ServiceLoginSettingPanel"
        Me.Size = New System.Drawing.Size(486, 127)
        Me.gbServiceCredential.ResumeLayout(False)
        Me.gbServiceCredential.PerformLayout()
        Me.pnlCrendetials.ResumeLayout(False)
        Me.pnlCrendetials.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents gbServiceCredential As System.Windows.Forms.GroupBox
    Private WithEvents rdoDefinedAccount As System.Windows.Forms.RadioButton
    Private WithEvents rdoLocalSystemAccount As System.Windows.Forms.RadioButton
    Private WithEvents pnlCrendetials As System.Windows.Forms.Panel
    Private WithEvents btnApplyDefinedAccount As ElvaRia.CvControls.UAC.CvUACButton
    Private WithEvents lblAccountName As System.Windows.Forms.Label
    Private WithEvents lblPasswordConfirm As System.Windows.Forms.Label
    Private WithEvents txtAccountName As System.Windows.Forms.TextBox
    Private WithEvents txtPasswordConfirm As System.Windows.Forms.TextBox
    Private WithEvents lblPassword As System.Windows.Forms.Label
    Private WithEvents txtPassword As System.Windows.Forms.TextBox

End Class
