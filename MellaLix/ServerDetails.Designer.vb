Partial Class ServerDetails
    Inherits System.Windows.Forms.Form

    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

            StopProcess(False)
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Windows Forms Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents btnBrowseLocalCachePath As System.Windows.Forms.Button
    Private WithEvents picLocalCachePathError As System.Windows.Forms.PictureBox
    Private WithEvents lblLocalCachePath As System.Windows.Forms.Label
    Private WithEvents txtLocalCacheLocation As System.Windows.Forms.TextBox
    Private WithEvents serverNameTextBox As TextBox
    Private WithEvents serverIPAddressTextBox As TextBox
    Private WithEvents serverNameLabel As Label
    Private WithEvents serverIPAddressLabel As Label
    Private WithEvents btnOK As Button
    Private WithEvents btnCancel As Button
    Private WithEvents applyButton As Button
    Private WithEvents addressGroupBox As GroupBox
    Private WithEvents statusGroupBox As GroupBox
    Private WithEvents statusLabel As Label
    Private WithEvents updateStatusButton As Button
    Private WithEvents libraryStatusLabel As Label
    Private WithEvents Label1 As Label
    Private WithEvents Label2 As Label
    Private WithEvents databaseLocationTextBox As TextBox
    Private WithEvents dataLocationTextBox As TextBox
    Private WithEvents allowRemoteAdminCheckBox As CheckBox
    Private WithEvents networkPathInstructionsLabel As Label
    Private WithEvents databaseErrorPictureBox As PictureBox
    Private WithEvents dataPathErrorPictureBox As PictureBox
    Private WithEvents networkPathGroupBox As GroupBox
    Private WithEvents serverNameErrorPictureBox As PictureBox
    Private WithEvents ipAddressErrorPictureBox As PictureBox
    Private WithEvents browseBinaryDataPathButton As Button
    Private WithEvents browseDatabaseButton As Button

    'Do not modify the following procedure
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ServerDetails))
        Me.serverNameTextBox = New System.Windows.Forms.TextBox
        Me.serverIPAddressTextBox = New System.Windows.Forms.TextBox
        Me.serverNameLabel = New System.Windows.Forms.Label
        Me.serverIPAddressLabel = New System.Windows.Forms.Label
        Me.btnOK = New System.Windows.Forms.Button
        Me.btnCancel = New System.Windows.Forms.Button
        Me.applyButton = New System.Windows.Forms.Button
        Me.addressGroupBox = New System.Windows.Forms.GroupBox
        Me.ipAddressErrorPictureBox = New System.Windows.Forms.PictureBox
        Me.serverNameErrorPictureBox = New System.Windows.Forms.PictureBox
        Me.statusGroupBox = New System.Windows.Forms.GroupBox
        Me.libraryStatusLabel = New System.Windows.Forms.Label
        Me.statusLabel = New System.Windows.Forms.Label
        Me.updateStatusButton = New System.Windows.Forms.Button
        Me.networkPathGroupBox = New System.Windows.Forms.GroupBox
        Me.btnBrowseLocalCachePath = New System.Windows.Forms.Button
        Me.picLocalCachePathError = New System.Windows.Forms.PictureBox
        Me.lblLocalCachePath = New System.Windows.Forms.Label
        Me.txtLocalCacheLocation = New System.Windows.Forms.TextBox
        Me.browseBinaryDataPathButton = New System.Windows.Forms.Button
        Me.browseDatabaseButton = New System.Windows.Forms.Button
        Me.dataPathErrorPictureBox = New System.Windows.Forms.PictureBox
        Me.databaseErrorPictureBox = New System.Windows.Forms.PictureBox
        Me.networkPathInstructionsLabel = New System.Windows.Forms.Label
        Me.allowRemoteAdminCheckBox = New System.Windows.Forms.CheckBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.dataLocationTextBox = New System.Windows.Forms.TextBox
        Me.databaseLocationTextBox = New System.Windows.Forms.TextBox
        Me.addressGroupBox.SuspendLayout()
        CType(Me.ipAddressErrorPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.serverNameErrorPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.statusGroupBox.SuspendLayout()
        Me.networkPathGroupBox.SuspendLayout()
        CType(Me.picLocalCachePathError, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dataPathErrorPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.databaseErrorPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'serverNameTextBox
        '
        Me.serverNameTextBox.Location = New System.Drawing.Point(136, 24)
        Me.serverNameTextBox.Name = "serverNameTextBox"
        Me.serverNameTextBox.Size = New System.Drawing.Size(248, 20)
        Me.serverNameTextBox.TabIndex = 0
        '
        'serverIPAddressTextBox
        '
        Me.serverIPAddressTextBox.Location = New System.Drawing.Point(136, 56)
        Me.serverIPAddressTextBox.Name = "serverIPAddressTextBox"
        Me.serverIPAddressTextBox.Size = New System.Drawing.Size(248, 20)
        Me.serverIPAddressTextBox.TabIndex = 1
        '
        'serverNameLabel
        '
        Me.serverNameLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.serverNameLabel.Location = New System.Drawing.Point(24, 24)
        Me.serverNameLabel.Name = "serverNameLabel"
        Me.serverNameLabel.Size = New System.Drawing.Size(104, 20)
        Me.serverNameLabel.TabIndex = 3
        Me.serverNameLabel.Text = "Server Name:"
        Me.serverNameLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'serverIPAddressLabel
        '
        Me.serverIPAddressLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.serverIPAddressLabel.Location = New System.Drawing.Point(24, 56)
        Me.serverIPAddressLabel.Name = "serverIPAddressLabel"
        Me.serverIPAddressLabel.Size = New System.Drawing.Size(104, 20)
        Me.serverIPAddressLabel.TabIndex = 4
        Me.serverIPAddressLabel.Text = "Server IP Address:"
        Me.serverIPAddressLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnOK.Location = New System.Drawing.Point(144, 380)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(88, 24)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.btnCancel.Location = New System.Drawing.Point(240, 380)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(88, 24)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        '
        'applyButton
        '
        Me.applyButton.Enabled = False
        Me.applyButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.applyButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.applyButton.Location = New System.Drawing.Point(336, 380)
        Me.applyButton.Name = "applyButton"
        Me.applyButton.Size = New System.Drawing.Size(88, 24)
        Me.applyButton.TabIndex = 8
        Me.applyButton.Text = "Apply"
        '
        'addressGroupBox
        '
        Me.addressGroupBox.Controls.Add(Me.ipAddressErrorPictureBox)
        Me.addressGroupBox.Controls.Add(Me.serverNameErrorPictureBox)
        Me.addressGroupBox.Controls.Add(Me.serverIPAddressTextBox)
        Me.addressGroupBox.Controls.Add(Me.serverNameLabel)
        Me.addressGroupBox.Controls.Add(Me.serverIPAddressLabel)
        Me.addressGroupBox.Controls.Add(Me.serverNameTextBox)
        Me.addressGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.addressGroupBox.Location = New System.Drawing.Point(8, 8)
        Me.addressGroupBox.Name = "addressGroupBox"
        Me.addressGroupBox.Size = New System.Drawing.Size(416, 88)
        Me.addressGroupBox.TabIndex = 0
        Me.addressGroupBox.TabStop = False
        Me.addressGroupBox.Text = "ElvaRia Publisher Service Address"
        '
        'ipAddressErrorPictureBox
        '
        Me.ipAddressErrorPictureBox.BackgroundImage = CType(resources.GetObject("ipAddressErrorPictureBox.BackgroundImage"), System.Drawing.Image)
        Me.ipAddressErrorPictureBox.Location = New System.Drawing.Point(392, 60)
        Me.ipAddressErrorPictureBox.Name = "ipAddressErrorPictureBox"
        Me.ipAddressErrorPictureBox.Size = New System.Drawing.Size(12, 12)
        Me.ipAddressErrorPictureBox.TabIndex = 11
        Me.ipAddressErrorPictureBox.TabStop = False
        Me.ipAddressErrorPictureBox.Visible = False
        '
        'serverNameErrorPictureBox
        '
        Me.serverNameErrorPictureBox.BackgroundImage = CType(resources.GetObject("serverNameErrorPictureBox.BackgroundImage"), System.Drawing.Image)
        Me.serverNameErrorPictureBox.Location = New System.Drawing.Point(392, 28)
        Me.serverNameErrorPictureBox.Name = "serverNameErrorPictureBox"
        Me.serverNameErrorPictureBox.Size = New System.Drawing.Size(12, 12)
        Me.serverNameErrorPictureBox.TabIndex = 10
        Me.serverNameErrorPictureBox.TabStop = False
        Me.serverNameErrorPictureBox.Visible = False
        '
        'statusGroupBox
        '
        Me.statusGroupBox.Controls.Add(Me.libraryStatusLabel)
        Me.statusGroupBox.Controls.Add(Me.statusLabel)
        Me.statusGroupBox.Controls.Add(Me.updateStatusButton)
        Me.statusGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.statusGroupBox.Location = New System.Drawing.Point(8, 104)
        Me.statusGroupBox.Name = "statusGroupBox"
        Me.statusGroupBox.Size = New System.Drawing.Size(416, 88)
        Me.statusGroupBox.TabIndex = 2
        Me.statusGroupBox.TabStop = False
        Me.statusGroupBox.Text = "ElvaRia Publisher Service Status"
        '
        'libraryStatusLabel
        '
        Me.libraryStatusLabel.Location = New System.Drawing.Point(16, 48)
        Me.libraryStatusLabel.Name = "libraryStatusLabel"
        Me.libraryStatusLabel.Size = New System.Drawing.Size(256, 24)
        Me.libraryStatusLabel.TabIndex = 2
        Me.libraryStatusLabel.Text = "ElvaRia Publisher Service: Offline"
        Me.libraryStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'statusLabel
        '
        Me.statusLabel.Location = New System.Drawing.Point(16, 24)
        Me.statusLabel.Name = "statusLabel"
        Me.statusLabel.Size = New System.Drawing.Size(256, 24)
        Me.statusLabel.TabIndex = 1
        Me.statusLabel.Text = "Server Status: Offline"
        Me.statusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'updateStatusButton
        '
        Me.updateStatusButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.updateStatusButton.Location = New System.Drawing.Point(288, 32)
        Me.updateStatusButton.Name = "updateStatusButton"
        Me.updateStatusButton.Size = New System.Drawing.Size(112, 32)
        Me.updateStatusButton.TabIndex = 2
        Me.updateStatusButton.Text = "Refresh"
        '
        'networkPathGroupBox
        '
        Me.networkPathGroupBox.Controls.Add(Me.btnBrowseLocalCachePath)
        Me.networkPathGroupBox.Controls.Add(Me.picLocalCachePathError)
        Me.networkPathGroupBox.Controls.Add(Me.lblLocalCachePath)
        Me.networkPathGroupBox.Controls.Add(Me.txtLocalCacheLocation)
        Me.networkPathGroupBox.Controls.Add(Me.browseBinaryDataPathButton)
        Me.networkPathGroupBox.Controls.Add(Me.browseDatabaseButton)
        Me.networkPathGroupBox.Controls.Add(Me.dataPathErrorPictureBox)
        Me.networkPathGroupBox.Controls.Add(Me.databaseErrorPictureBox)
        Me.networkPathGroupBox.Controls.Add(Me.networkPathInstructionsLabel)
        Me.networkPathGroupBox.Controls.Add(Me.allowRemoteAdminCheckBox)
        Me.networkPathGroupBox.Controls.Add(Me.Label2)
        Me.networkPathGroupBox.Controls.Add(Me.Label1)
        Me.networkPathGroupBox.Controls.Add(Me.dataLocationTextBox)
        Me.networkPathGroupBox.Controls.Add(Me.databaseLocationTextBox)
        Me.networkPathGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.networkPathGroupBox.Location = New System.Drawing.Point(8, 200)
        Me.networkPathGroupBox.Name = "networkPathGroupBox"
        Me.networkPathGroupBox.Size = New System.Drawing.Size(416, 172)
        Me.networkPathGroupBox.TabIndex = 3
        Me.networkPathGroupBox.TabStop = False
        Me.networkPathGroupBox.Text = "ElvaRia Publisher Service - Network Path"
        '
        'btnBrowseLocalCachePath
        '
        Me.btnBrowseLocalCachePath.Enabled = False
        Me.btnBrowseLocalCachePath.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnBrowseLocalCachePath.Location = New System.Drawing.Point(360, 144)
        Me.btnBrowseLocalCachePath.Name = "btnBrowseLocalCachePath"
        Me.btnBrowseLocalCachePath.Size = New System.Drawing.Size(20, 20)
        Me.btnBrowseLocalCachePath.TabIndex = 13
        Me.btnBrowseLocalCachePath.Text = ".."
        '
        'picLocalCachePathError
        '
        Me.picLocalCachePathError.BackgroundImage = CType(resources.GetObject("picLocalCachePathError.BackgroundImage"), System.Drawing.Image)
        Me.picLocalCachePathError.Location = New System.Drawing.Point(392, 148)
        Me.picLocalCachePathError.Name = "picLocalCachePathError"
        Me.picLocalCachePathError.Size = New System.Drawing.Size(12, 12)
        Me.picLocalCachePathError.TabIndex = 14
        Me.picLocalCachePathError.TabStop = False
        Me.picLocalCachePathError.Visible = False
        '
        'lblLocalCachePath
        '
        Me.lblLocalCachePath.Enabled = False
        Me.lblLocalCachePath.Location = New System.Drawing.Point(8, 144)
        Me.lblLocalCachePath.Name = "lblLocalCachePath"
        Me.lblLocalCachePath.Size = New System.Drawing.Size(128, 20)
        Me.lblLocalCachePath.TabIndex = 11
        Me.lblLocalCachePath.Text = "Local Cache UNC Path: "
        Me.lblLocalCachePath.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtLocalCacheLocation
        '
        Me.txtLocalCacheLocation.Enabled = False
        Me.txtLocalCacheLocation.Location = New System.Drawing.Point(136, 144)
        Me.txtLocalCacheLocation.Name = "txtLocalCacheLocation"
        Me.txtLocalCacheLocation.Size = New System.Drawing.Size(216, 20)
        Me.txtLocalCacheLocation.TabIndex = 12
        '
        'browseBinaryDataPathButton
        '
        Me.browseBinaryDataPathButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.browseBinaryDataPathButton.Location = New System.Drawing.Point(360, 112)
        Me.browseBinaryDataPathButton.Name = "browseBinaryDataPathButton"
        Me.browseBinaryDataPathButton.Size = New System.Drawing.Size(20, 20)
        Me.browseBinaryDataPathButton.TabIndex = 7
        Me.browseBinaryDataPathButton.Text = ".."
        '
        'browseDatabaseButton
        '
        Me.browseDatabaseButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.browseDatabaseButton.Location = New System.Drawing.Point(360, 80)
        Me.browseDatabaseButton.Name = "browseDatabaseButton"
        Me.browseDatabaseButton.Size = New System.Drawing.Size(20, 20)
        Me.browseDatabaseButton.TabIndex = 5
        Me.browseDatabaseButton.Text = ".."
        '
        'dataPathErrorPictureBox
        '
        Me.dataPathErrorPictureBox.BackgroundImage = CType(resources.GetObject("dataPathErrorPictureBox.BackgroundImage"), System.Drawing.Image)
        Me.dataPathErrorPictureBox.Location = New System.Drawing.Point(392, 116)
        Me.dataPathErrorPictureBox.Name = "dataPathErrorPictureBox"
        Me.dataPathErrorPictureBox.Size = New System.Drawing.Size(12, 12)
        Me.dataPathErrorPictureBox.TabIndex = 10
        Me.dataPathErrorPictureBox.TabStop = False
        Me.dataPathErrorPictureBox.Visible = False
        '
        'databaseErrorPictureBox
        '
        Me.databaseErrorPictureBox.BackgroundImage = CType(resources.GetObject("databaseErrorPictureBox.BackgroundImage"), System.Drawing.Image)
        Me.databaseErrorPictureBox.Location = New System.Drawing.Point(392, 84)
        Me.databaseErrorPictureBox.Name = "databaseErrorPictureBox"
        Me.databaseErrorPictureBox.Size = New System.Drawing.Size(12, 12)
        Me.databaseErrorPictureBox.TabIndex = 9
        Me.databaseErrorPictureBox.TabStop = False
        Me.databaseErrorPictureBox.Visible = False
        '
        'networkPathInstructionsLabel
        '
        Me.networkPathInstructionsLabel.Location = New System.Drawing.Point(8, 20)
        Me.networkPathInstructionsLabel.Name = "networkPathInstructionsLabel"
        Me.networkPathInstructionsLabel.Size = New System.Drawing.Size(400, 50)
        Me.networkPathInstructionsLabel.TabIndex = 8
        Me.networkPathInstructionsLabel.Text = "Please enter the allocated network path for ElvaRia Publisher Service. Path mus" & _
            "t provide read and write access"
        '
        'allowRemoteAdminCheckBox
        '
        Me.allowRemoteAdminCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.allowRemoteAdminCheckBox.Location = New System.Drawing.Point(8, 30)
        Me.allowRemoteAdminCheckBox.Name = "allowRemoteAdminCheckBox"
        Me.allowRemoteAdminCheckBox.Size = New System.Drawing.Size(358, 16)
        Me.allowRemoteAdminCheckBox.TabIndex = 3
        Me.allowRemoteAdminCheckBox.Text = "Allow remote administration of ElvaRia Publisher Service"
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(8, 112)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(120, 20)
        Me.Label2.TabIndex = 3
        Me.Label2.Text = "Binary Data UNC Path: "
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 80)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 20)
        Me.Label1.TabIndex = 2
        Me.Label1.Text = "Database UNC Path:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'dataLocationTextBox
        '
        Me.dataLocationTextBox.Location = New System.Drawing.Point(136, 112)
        Me.dataLocationTextBox.Name = "dataLocationTextBox"
        Me.dataLocationTextBox.Size = New System.Drawing.Size(216, 20)
        Me.dataLocationTextBox.TabIndex = 6
        '
        'databaseLocationTextBox
        '
        Me.databaseLocationTextBox.Location = New System.Drawing.Point(136, 80)
        Me.databaseLocationTextBox.Name = "databaseLocationTextBox"
        Me.databaseLocationTextBox.Size = New System.Drawing.Size(216, 20)
        Me.databaseLocationTextBox.TabIndex = 4
        '
        'ServerDetails
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(434, 412)
        Me.Controls.Add(Me.networkPathGroupBox)
        Me.Controls.Add(Me.statusGroupBox)
        Me.Controls.Add(Me.addressGroupBox)
        Me.Controls.Add(Me.applyButton)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "ServerDetails"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia Publisher Service Details"
        Me.addressGroupBox.ResumeLayout(False)
        Me.addressGroupBox.PerformLayout()
        CType(Me.ipAddressErrorPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.serverNameErrorPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.statusGroupBox.ResumeLayout(False)
        Me.networkPathGroupBox.ResumeLayout(False)
        Me.networkPathGroupBox.PerformLayout()
        CType(Me.picLocalCachePathError, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dataPathErrorPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.databaseErrorPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

#End Region

End Class
