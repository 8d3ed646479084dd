<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SsoSettingPanel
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
        Me.grpLogin = New System.Windows.Forms.GroupBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.txtLoginUrl = New System.Windows.Forms.TextBox()
        Me.lblLoginUrl = New System.Windows.Forms.Label()
        Me.grpLogin.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpLogin
        '
        Me.grpLogin.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grpLogin.Controls.Add(Me.txtLoginUrl)
        Me.grpLogin.Controls.Add(Me.lblLoginUrl)
        Me.grpLogin.Controls.Add(Me.lblMessage)
        Me.grpLogin.Location = New System.Drawing.Point(3, 3)
        Me.grpLogin.Name = "grpLogin"
        Me.grpLogin.Size = New System.Drawing.Size(480, 46)
        Me.grpLogin.TabIndex = 0
        Me.grpLogin.TabStop = False
        Me.grpLogin.Text = "SSO Login Details"
        '
        'lblMessage
        '
        Me.lblMessage.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblMessage.Location = New System.Drawing.Point(9, 42)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(465, 23)
        Me.lblMessage.TabIndex = 2
        Me.lblMessage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.lblMessage.Visible = False
        '
        'txtLoginUrl
        '
        Me.txtLoginUrl.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtLoginUrl.Location = New System.Drawing.Point(104, 19)
        Me.txtLoginUrl.Name = "txtLoginUrl"
        Me.txtLoginUrl.ReadOnly = True
        Me.txtLoginUrl.Size = New System.Drawing.Size(370, 20)
        Me.txtLoginUrl.TabIndex = 1
        '
        'lblLoginUrl
        '
        Me.lblLoginUrl.AutoSize = True
        Me.lblLoginUrl.Location = New System.Drawing.Point(6, 22)
        Me.lblLoginUrl.Name = "lblLoginUrl"
        Me.lblLoginUrl.Size = New System.Drawing.Size(92, 13)
        Me.lblLoginUrl.TabIndex = 0
        Me.lblLoginUrl.Text = "Login Page URL: "
        '
        'SsoSettingPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpLogin)
        Me.Name = "SsoSettingPanel"
        Me.Size = New System.Drawing.Size(486, 53)
        Me.grpLogin.ResumeLayout(False)
        Me.grpLogin.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents grpLogin As System.Windows.Forms.GroupBox
    Private WithEvents lblLoginUrl As System.Windows.Forms.Label
    Private WithEvents txtLoginUrl As System.Windows.Forms.TextBox
    Private WithEvents lblMessage As System.Windows.Forms.Label

End Class
