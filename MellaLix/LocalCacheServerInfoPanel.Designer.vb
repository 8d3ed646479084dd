<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LocalCacheServerInfoPanel
    Inherits ElvaRia.Options.OptionPanelTemplate

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            DisposeComponents()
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
        Me.lblTitle = New System.Windows.Forms.Label
        Me.txtLocalCacheServerAddress = New System.Windows.Forms.TextBox
        Me.btnSaveLocalCacheServerAddress = New System.Windows.Forms.Button
        Me.lblDescription = New System.Windows.Forms.Label
        Me.grpLocalCacheServer = New System.Windows.Forms.GroupBox
        Me.lblLocalCacheServerAddress = New System.Windows.Forms.Label
        Me.lblProcessStatus = New System.Windows.Forms.Label
        Me.pnlServiceLoginSetting = New Global.MellaLix.ServiceLoginSettingPanel
        Me.pnlSsoSetting = New Global.MellaLix.SsoSettingPanel
        Me.grpLocalCacheServer.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblTitle.Location = New System.Drawing.Point(3, 0)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(189, 25)
        Me.lblTitle.TabIndex = 14
        Me.lblTitle.Text = "ElvaRia Online"
        '
        'txtLocalCacheServerAddress
        '
        Me.txtLocalCacheServerAddress.Location = New System.Drawing.Point(109, 56)
        Me.txtLocalCacheServerAddress.Name = "txtLocalCacheServerAddress"
        Me.txtLocalCacheServerAddress.Size = New System.Drawing.Size(361, 20)
        Me.txtLocalCacheServerAddress.TabIndex = 15
        '
        'btnSaveLocalCacheServerAddress
        '
        Me.btnSaveLocalCacheServerAddress.Location = New System.Drawing.Point(393, 53)
        Me.btnSaveLocalCacheServerAddress.Name = "btnSaveLocalCacheServerAddress"
        Me.btnSaveLocalCacheServerAddress.Size = New System.Drawing.Size(75, 23)
        Me.btnSaveLocalCacheServerAddress.TabIndex = 17
        Me.btnSaveLocalCacheServerAddress.Text = "Apply"
        Me.btnSaveLocalCacheServerAddress.UseVisualStyleBackColor = True
        Me.btnSaveLocalCacheServerAddress.Visible = False
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(16, 22)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(454, 29)
        Me.lblDescription.TabIndex = 18
        Me.lblDescription.Text = "By default your ElvaRia will keep a copy of your ElvaRia Online video files a" & _
            "fter they are uploaded to ElvaRia Online."
        '
        'grpLocalCacheServer
        '
        Me.grpLocalCacheServer.Controls.Add(Me.lblLocalCacheServerAddress)
        Me.grpLocalCacheServer.Controls.Add(Me.txtLocalCacheServerAddress)
        Me.grpLocalCacheServer.Controls.Add(Me.lblDescription)
        Me.grpLocalCacheServer.Controls.Add(Me.btnSaveLocalCacheServerAddress)
        Me.grpLocalCacheServer.Location = New System.Drawing.Point(6, 32)
        Me.grpLocalCacheServer.Name = "grpLocalCacheServer"
        Me.grpLocalCacheServer.Size = New System.Drawing.Size(486, 83)
        Me.grpLocalCacheServer.TabIndex = 20
        Me.grpLocalCacheServer.TabStop = False
        Me.grpLocalCacheServer.Text = "Local Cache Server"
        '
        'lblLocalCacheServerAddress
        '
        Me.lblLocalCacheServerAddress.AutoSize = True
        Me.lblLocalCacheServerAddress.Location = New System.Drawing.Point(16, 59)
        Me.lblLocalCacheServerAddress.Name = "lblLocalCacheServerAddress"
        Me.lblLocalCacheServerAddress.Size = New System.Drawing.Size(87, 13)
        Me.lblLocalCacheServerAddress.TabIndex = 19
        Me.lblLocalCacheServerAddress.Text = "Server Name/IP:"
        '
        'lblProcessStatus
        '
        Me.lblProcessStatus.Location = New System.Drawing.Point(5, 310)
        Me.lblProcessStatus.Name = "lblProcessStatus"
        Me.lblProcessStatus.Size = New System.Drawing.Size(489, 25)
        Me.lblProcessStatus.TabIndex = 21
        '
        'pnlServiceLoginSetting
        '
        Me.pnlServiceLoginSetting.Location = New System.Drawing.Point(6, 170)
        Me.pnlServiceLoginSetting.Name = "pnlServiceLoginSetting"
        Me.pnlServiceLoginSetting.Size = New System.Drawing.Size(486, 128)
        Me.pnlServiceLoginSetting.TabIndex = 22
        '
        'pnlSsoSetting
        '
        Me.pnlSsoSetting.Location = New System.Drawing.Point(6, 118)
        Me.pnlSsoSetting.Name = "pnlSsoSetting"
        Me.pnlSsoSetting.Size = New System.Drawing.Size(486, 53)
        Me.pnlSsoSetting.TabIndex = 23
        '
        'LocalCacheServerInfoPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblProcessStatus)
        Me.Controls.Add(Me.pnlSsoSetting)
        Me.Controls.Add(Me.pnlServiceLoginSetting)
        Me.Controls.Add(Me.grpLocalCacheServer)
        Me.Controls.Add(Me.lblTitle)
        Me.Name = "LocalCacheServerInfoPanel"
        Me.grpLocalCacheServer.ResumeLayout(False)
        Me.grpLocalCacheServer.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents lblTitle As System.Windows.Forms.Label
    Private WithEvents txtLocalCacheServerAddress As System.Windows.Forms.TextBox
    Private WithEvents btnSaveLocalCacheServerAddress As System.Windows.Forms.Button
    Private WithEvents lblDescription As System.Windows.Forms.Label
    Private WithEvents grpLocalCacheServer As GroupBox
    Private WithEvents lblProcessStatus As System.Windows.Forms.Label
    Private WithEvents lblLocalCacheServerAddress As Label
    Private WithEvents pnlServiceLoginSetting As Global.MellaLix.ServiceLoginSettingPanel
    Private WithEvents pnlSsoSetting As Global.MellaLix.SsoSettingPanel
End Class
