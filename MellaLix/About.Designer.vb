<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class About
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents lblLicenseName As System.Windows.Forms.Label
    Friend WithEvents lblExpiryDate As System.Windows.Forms.Label
    Friend WithEvents lblLdapLicense As System.Windows.Forms.Label
    Friend WithEvents lblVersionNumber As System.Windows.Forms.Label
    Friend WithEvents lnkEula As System.Windows.Forms.LinkLabel
    Friend WithEvents lbl247Mgr As System.Windows.Forms.Label
    Friend WithEvents lblMediaStore As System.Windows.Forms.Label
    Friend WithEvents lblLicenseNameTitle As System.Windows.Forms.Label
    Friend WithEvents lblCopyrightInfo As System.Windows.Forms.Label
    Friend WithEvents btnClose As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents lblEula As System.Windows.Forms.Label
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(About))
        Me.lblLicenseName = New System.Windows.Forms.Label
        Me.lblExpiryDate = New System.Windows.Forms.Label
        Me.lblLdapLicense = New System.Windows.Forms.Label
        Me.lblVersionNumber = New System.Windows.Forms.Label
        Me.lnkEula = New System.Windows.Forms.LinkLabel
        Me.lblEula = New System.Windows.Forms.Label
        Me.lbl247Mgr = New System.Windows.Forms.Label
        Me.lblMediaStore = New System.Windows.Forms.Label
        Me.lblLicenseNameTitle = New System.Windows.Forms.Label
        Me.lblCopyrightInfo = New System.Windows.Forms.Label
        Me.btnClose = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'lblLicenseName
        '
        resources.ApplyResources(Me.lblLicenseName, "lblLicenseName")
        Me.lblLicenseName.BackColor = System.Drawing.Color.Transparent
        Me.lblLicenseName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblLicenseName.Name = "lblLicenseName"
        '
        'lblExpiryDate
        '
        resources.ApplyResources(Me.lblExpiryDate, "lblExpiryDate")
        Me.lblExpiryDate.BackColor = System.Drawing.Color.Transparent
        Me.lblExpiryDate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblExpiryDate.Name = "lblExpiryDate"
        '
        'lblLdapLicense
        '
        resources.ApplyResources(Me.lblLdapLicense, "lblLdapLicense")
        Me.lblLdapLicense.BackColor = System.Drawing.Color.Transparent
        Me.lblLdapLicense.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblLdapLicense.Name = "lblLdapLicense"
        '
        'lblVersionNumber
        '
        resources.ApplyResources(Me.lblVersionNumber, "lblVersionNumber")
        Me.lblVersionNumber.BackColor = System.Drawing.Color.Transparent
        Me.lblVersionNumber.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblVersionNumber.Name = "lblVersionNumber"
        '
        'lnkEula
        '
        resources.ApplyResources(Me.lnkEula, "lnkEula")
        Me.lnkEula.BackColor = System.Drawing.Color.Transparent
        Me.lnkEula.Name = "lnkEula"
        Me.lnkEula.TabStop = True
        '
        'lblEula
        '
        resources.ApplyResources(Me.lblEula, "lblEula")
        Me.lblEula.BackColor = System.Drawing.Color.Transparent
        Me.lblEula.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblEula.Name = "lblEula"
        '
        'lbl247Mgr
        '
        resources.ApplyResources(Me.lbl247Mgr, "lbl247Mgr")
        Me.lbl247Mgr.BackColor = System.Drawing.Color.Transparent
        Me.lbl247Mgr.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lbl247Mgr.Name = "lbl247Mgr"
        '
        'lblMediaStore
        '
        resources.ApplyResources(Me.lblMediaStore, "lblMediaStore")
        Me.lblMediaStore.BackColor = System.Drawing.Color.Transparent
        Me.lblMediaStore.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblMediaStore.Name = "lblMediaStore"
        '
        'lblLicenseNameTitle
        '
        resources.ApplyResources(Me.lblLicenseNameTitle, "lblLicenseNameTitle")
        Me.lblLicenseNameTitle.BackColor = System.Drawing.Color.Transparent
        Me.lblLicenseNameTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblLicenseNameTitle.Name = "lblLicenseNameTitle"
        '
        'lblCopyrightInfo
        '
        resources.ApplyResources(Me.lblCopyrightInfo, "lblCopyrightInfo")
        Me.lblCopyrightInfo.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyrightInfo.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblCopyrightInfo.Name = "lblCopyrightInfo"
        '
        'btnClose
        '
        resources.ApplyResources(Me.btnClose, "btnClose")
        Me.btnClose.Name = "btnClose"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'About
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.BackgroundImage = My.Resources.LibraryScreenImages.LS_about_background
        resources.ApplyResources(Me, "$this")
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.lblCopyrightInfo)
        Me.Controls.Add(Me.lblLicenseNameTitle)
        Me.Controls.Add(Me.lnkEula)
        Me.Controls.Add(Me.lblEula)
        Me.Controls.Add(Me.lblVersionNumber)
        Me.Controls.Add(Me.lblExpiryDate)
        Me.Controls.Add(Me.lblLicenseName)
        Me.Controls.Add(Me.lblMediaStore)
        Me.Controls.Add(Me.lbl247Mgr)
        Me.Controls.Add(Me.lblLdapLicense)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "About"
        Me.ShowInTaskbar = False
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
