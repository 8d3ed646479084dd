<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SplashPage
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        Try
            If closeScreenTimer IsNot Nothing Then
                closeScreenTimer.Dispose()
                closeScreenTimer = Nothing
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try

        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private WithEvents lblCopyright As System.Windows.Forms.Label
    Private WithEvents lblProductVersion As System.Windows.Forms.Label
    Private WithEvents lblStartup As System.Windows.Forms.Label
    Private WithEvents lblSchoolName As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SplashPage))
        Me.lblCopyright = New System.Windows.Forms.Label
        Me.lblProductVersion = New System.Windows.Forms.Label
        Me.lblSchoolName = New System.Windows.Forms.Label
        Me.lblStartup = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lblCopyright
        '
        Me.lblCopyright.AutoSize = True
        Me.lblCopyright.BackColor = System.Drawing.Color.Transparent
        Me.lblCopyright.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCopyright.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblCopyright.Location = New System.Drawing.Point(110, 275)
        Me.lblCopyright.Name = "lblCopyright"
        Me.lblCopyright.Size = New System.Drawing.Size(260, 13)
        Me.lblCopyright.TabIndex = 11
        Me.lblCopyright.Text = "?Copyright 2003-2011 ElvaRia Pty Limited"
        Me.lblCopyright.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblProductVersion
        '
        Me.lblProductVersion.AutoSize = True
        Me.lblProductVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblProductVersion.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblProductVersion.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblProductVersion.Location = New System.Drawing.Point(188, 260)
        Me.lblProductVersion.Name = "lblProductVersion"
        Me.lblProductVersion.Size = New System.Drawing.Size(153, 13)
        Me.lblProductVersion.TabIndex = 10
        Me.lblProductVersion.Text = "ElvaRia Publisher Version"
        Me.lblProductVersion.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblSchoolName
        '
        Me.lblSchoolName.AutoSize = True
        Me.lblSchoolName.BackColor = System.Drawing.Color.Transparent
        Me.lblSchoolName.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSchoolName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblSchoolName.Location = New System.Drawing.Point(118, 245)
        Me.lblSchoolName.Name = "lblSchoolName"
        Me.lblSchoolName.Size = New System.Drawing.Size(160, 13)
        Me.lblSchoolName.TabIndex = 14
        Me.lblSchoolName.Text = "This product is licensed to:"
        Me.lblSchoolName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblStartup
        '
        Me.lblStartup.BackColor = System.Drawing.Color.Transparent
        Me.lblStartup.Font = New System.Drawing.Font("Verdana", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStartup.ForeColor = System.Drawing.Color.FromArgb(CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer), CType(CType(64, Byte), Integer))
        Me.lblStartup.Location = New System.Drawing.Point(2, 173)
        Me.lblStartup.Name = "lblStartup"
        Me.lblStartup.Size = New System.Drawing.Size(495, 16)
        Me.lblStartup.TabIndex = 15
        Me.lblStartup.Text = "Starting up..."
        Me.lblStartup.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'SplashPage
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImage = My.Resources.LibraryScreenImages.LS_splash_background
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.ClientSize = New System.Drawing.Size(499, 319)
        Me.ControlBox = False
        Me.Controls.Add(Me.lblSchoolName)
        Me.Controls.Add(Me.lblStartup)
        Me.Controls.Add(Me.lblCopyright)
        Me.Controls.Add(Me.lblProductVersion)
        Me.Cursor = System.Windows.Forms.Cursors.AppStarting
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(535, 351)
        Me.MinimumSize = New System.Drawing.Size(499, 319)
        Me.Name = "SplashPage"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "CVSSplashPage"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
