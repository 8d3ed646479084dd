<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CV247LogonControl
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
        Me.components = New System.ComponentModel.Container()
        Me.ServersComboBox = New ElvaRia.Components.MediaEditor.Controls.ComboBoxEx()
        Me.saveLoginCheckBox = New System.Windows.Forms.CheckBox()
        Me.PasswordTextBox = New System.Windows.Forms.TextBox()
        Me.lblNetworkPassword = New System.Windows.Forms.Label()
        Me.lblServerName = New System.Windows.Forms.Label()
        Me.UserTextBox = New System.Windows.Forms.TextBox()
        Me.lblNetworkUser = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnRemoveDevice = New System.Windows.Forms.Button()
        Me.lblSeparator = New System.Windows.Forms.Label()
        Me.ErrorLabel = New WrapLabel()
        Me.SuspendLayout()
        '
        'ServersComboBox
        '
        Me.ServersComboBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.ServersComboBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ServersComboBox.Location = New System.Drawing.Point(112, 66)
        Me.ServersComboBox.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.ServersComboBox.Name = "ServersComboBox"
        Me.ServersComboBox.Size = New System.Drawing.Size(240, 21)
        Me.ServersComboBox.TabIndex = 1
        Me.ToolTip.SetToolTip(Me.ServersComboBox, "For example: Computer.Domain")
        '
        'saveLoginCheckBox
        '
        Me.saveLoginCheckBox.AutoSize = True
        Me.saveLoginCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.saveLoginCheckBox.Location = New System.Drawing.Point(112, 155)
        Me.saveLoginCheckBox.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.saveLoginCheckBox.Name = "saveLoginCheckBox"
        Me.saveLoginCheckBox.Size = New System.Drawing.Size(119, 18)
        Me.saveLoginCheckBox.TabIndex = 4
        Me.saveLoginCheckBox.Text = "&Save Login details"
        '
        'PasswordTextBox
        '
        Me.PasswordTextBox.Location = New System.Drawing.Point(112, 126)
        Me.PasswordTextBox.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.PasswordTextBox.Name = "PasswordTextBox"
        Me.PasswordTextBox.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.PasswordTextBox.Size = New System.Drawing.Size(240, 20)
        Me.PasswordTextBox.TabIndex = 3
        '
        'lblNetworkPassword
        '
        Me.lblNetworkPassword.AutoSize = True
        Me.lblNetworkPassword.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNetworkPassword.Location = New System.Drawing.Point(0, 131)
        Me.lblNetworkPassword.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblNetworkPassword.Name = "lblNetworkPassword"
        Me.lblNetworkPassword.Size = New System.Drawing.Size(96, 13)
        Me.lblNetworkPassword.TabIndex = 8
        Me.lblNetworkPassword.Text = "Network Password"
        Me.lblNetworkPassword.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblServerName
        '
        Me.lblServerName.AutoSize = True
        Me.lblServerName.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblServerName.Location = New System.Drawing.Point(0, 70)
        Me.lblServerName.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblServerName.Name = "lblServerName"
        Me.lblServerName.Size = New System.Drawing.Size(69, 13)
        Me.lblServerName.TabIndex = 5
        Me.lblServerName.Text = "Server Name"
        Me.lblServerName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip.SetToolTip(Me.lblServerName, "For example: Computer.Domain")
        '
        'UserTextBox
        '
        Me.UserTextBox.Location = New System.Drawing.Point(112, 95)
        Me.UserTextBox.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.UserTextBox.Name = "UserTextBox"
        Me.UserTextBox.Size = New System.Drawing.Size(240, 20)
        Me.UserTextBox.TabIndex = 2
        Me.ToolTip.SetToolTip(Me.UserTextBox, "For Example: DomainController\JohnSmith")
        '
        'lblNetworkUser
        '
        Me.lblNetworkUser.AutoSize = True
        Me.lblNetworkUser.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblNetworkUser.Location = New System.Drawing.Point(0, 98)
        Me.lblNetworkUser.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblNetworkUser.Name = "lblNetworkUser"
        Me.lblNetworkUser.Size = New System.Drawing.Size(103, 13)
        Me.lblNetworkUser.TabIndex = 10
        Me.lblNetworkUser.Text = "Network User Name"
        Me.lblNetworkUser.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        Me.ToolTip.SetToolTip(Me.lblNetworkUser, "For Example: DomainController\JohnSmith")
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(0, 17)
        Me.lblTitle.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(143, 13)
        Me.lblTitle.TabIndex = 11
        Me.lblTitle.Text = "ElvaRia 24-7 - Device"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnRemoveDevice
        '
        Me.btnRemoveDevice.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnRemoveDevice.Location = New System.Drawing.Point(257, 152)
        Me.btnRemoveDevice.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.btnRemoveDevice.Name = "btnRemoveDevice"
        Me.btnRemoveDevice.Size = New System.Drawing.Size(96, 22)
        Me.btnRemoveDevice.TabIndex = 14
        Me.btnRemoveDevice.Text = "Remove Device"
        Me.btnRemoveDevice.UseVisualStyleBackColor = True
        '
        'lblSeparator
        '
        Me.lblSeparator.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblSeparator.Location = New System.Drawing.Point(0, 191)
        Me.lblSeparator.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.Size = New System.Drawing.Size(355, 1)
        Me.lblSeparator.TabIndex = 15
        Me.lblSeparator.Visible = False
        '
        'ErrorLabel
        '
        Me.ErrorLabel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ErrorLabel.ForeColor = System.Drawing.Color.Red
        Me.ErrorLabel.Location = New System.Drawing.Point(0, 40)
        Me.ErrorLabel.Margin = New System.Windows.Forms.Padding(2, 0, 2, 0)
        Me.ErrorLabel.Name = "ErrorLabel"
        Me.ErrorLabel.Size = New System.Drawing.Size(352, 13)
        Me.ErrorLabel.TabIndex = 0
        Me.ErrorLabel.Text = "error message"
        Me.ErrorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CV247LogonControl
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblSeparator)
        Me.Controls.Add(Me.btnRemoveDevice)
        Me.Controls.Add(Me.ErrorLabel)
        Me.Controls.Add(Me.lblTitle)
        Me.Controls.Add(Me.lblNetworkUser)
        Me.Controls.Add(Me.UserTextBox)
        Me.Controls.Add(Me.ServersComboBox)
        Me.Controls.Add(Me.saveLoginCheckBox)
        Me.Controls.Add(Me.PasswordTextBox)
        Me.Controls.Add(Me.lblNetworkPassword)
        Me.Controls.Add(Me.lblServerName)
        Me.Margin = New System.Windows.Forms.Padding(2, 4, 2, 4)
        Me.Name = "CV247LogonControl"
        Me.Size = New System.Drawing.Size(355, 193)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents ServersComboBox As ElvaRia.Components.MediaEditor.Controls.ComboBoxEx
    Friend WithEvents saveLoginCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PasswordTextBox As System.Windows.Forms.TextBox
    Friend WithEvents lblNetworkPassword As System.Windows.Forms.Label
    Friend WithEvents lblServerName As System.Windows.Forms.Label
    Friend WithEvents UserTextBox As System.Windows.Forms.TextBox
    Friend WithEvents lblNetworkUser As System.Windows.Forms.Label
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents ErrorLabel As WrapLabel
    Private WithEvents ToolTip As System.Windows.Forms.ToolTip
    Friend WithEvents btnRemoveDevice As System.Windows.Forms.Button
    Friend WithEvents lblSeparator As System.Windows.Forms.Label

End Class
