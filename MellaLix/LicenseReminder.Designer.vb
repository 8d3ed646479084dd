Partial Class LicenseReminder
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LicenseReminder))
        Me.elvaRiaHeaderImage = New System.Windows.Forms.PictureBox()
        Me.lblMessage = New System.Windows.Forms.Label()
        Me.btnActivateNow = New System.Windows.Forms.Button()
        Me.btnActivateLater = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        CType(Me.elvaRiaHeaderImage, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'elvaRiaHeaderImage
        '
        Me.elvaRiaHeaderImage.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.elvaRiaHeaderImage.Image = CType(resources.GetObject("elvaRiaHeaderImage.Image"), System.Drawing.Image)
        Me.elvaRiaHeaderImage.Location = New System.Drawing.Point(0, 0)
        Me.elvaRiaHeaderImage.Name = "elvaRiaHeaderImage"
        Me.elvaRiaHeaderImage.Size = New System.Drawing.Size(506, 206)
        Me.elvaRiaHeaderImage.TabIndex = 2
        Me.elvaRiaHeaderImage.TabStop = False
        '
        'lblMessage
        '
        Me.lblMessage.BackColor = System.Drawing.Color.Transparent
        Me.lblMessage.Location = New System.Drawing.Point(16, 64)
        Me.lblMessage.Name = "lblMessage"
        Me.lblMessage.Size = New System.Drawing.Size(360, 80)
        Me.lblMessage.TabIndex = 3
        Me.lblMessage.Text = "ElvaRia requires a school to register. You have 30 days of use before activatio" & _
            "n is required, otherwise ElvaRia will no longer serve ElvaRia Player request" & _
            "s."
        '
        'btnActivateNow
        '
        Me.btnActivateNow.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnActivateNow.Location = New System.Drawing.Point(130, 168)
        Me.btnActivateNow.Name = "btnActivateNow"
        Me.btnActivateNow.Size = New System.Drawing.Size(112, 24)
        Me.btnActivateNow.TabIndex = 4
        Me.btnActivateNow.Text = "Activate Now"
        Me.btnActivateNow.Visible = False
        '
        'btnActivateLater
        '
        Me.btnActivateLater.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnActivateLater.Location = New System.Drawing.Point(250, 168)
        Me.btnActivateLater.Name = "btnActivateLater"
        Me.btnActivateLater.Size = New System.Drawing.Size(112, 24)
        Me.btnActivateLater.TabIndex = 5
        Me.btnActivateLater.Text = "Activate Later"
        Me.btnActivateLater.Visible = False
        '
        'btnOK
        '
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(382, 168)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(112, 24)
        Me.btnOK.TabIndex = 7
        Me.btnOK.Text = "OK"
        Me.btnOK.Visible = False
        '
        'LicenseReminder
        '
        Me.AcceptButton = Me.btnActivateNow
        Me.AllowDrop = True
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(506, 206)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnActivateLater)
        Me.Controls.Add(Me.btnActivateNow)
        Me.Controls.Add(Me.lblMessage)
        Me.Controls.Add(Me.elvaRiaHeaderImage)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "LicenseReminder"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia Licence Reminder"
        CType(Me.elvaRiaHeaderImage, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents lblMessage As System.Windows.Forms.Label
    Private WithEvents btnActivateNow As System.Windows.Forms.Button
    Private WithEvents elvaRiaHeaderImage As System.Windows.Forms.PictureBox
    Private WithEvents btnActivateLater As System.Windows.Forms.Button
    Private WithEvents btnOK As System.Windows.Forms.Button
End Class
