<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class OnlineLoginForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(OnlineLoginForm))
		Me.wbrOnlineLogin = New System.Windows.Forms.WebBrowser()
		Me.SuspendLayout()
		'
		'wbrOnlineLogin
		'
		Me.wbrOnlineLogin.Dock = System.Windows.Forms.DockStyle.Fill
		Me.wbrOnlineLogin.Location = New System.Drawing.Point(0, 0)
		Me.wbrOnlineLogin.MinimumSize = New System.Drawing.Size(20, 20)
		Me.wbrOnlineLogin.Name = "wbrOnlineLogin"
		Me.wbrOnlineLogin.Size = New System.Drawing.Size(1110, 666)
		Me.wbrOnlineLogin.TabIndex = 0
		'
		'OnlineLoginForm
		'
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(1110, 666)
		Me.Controls.Add(Me.wbrOnlineLogin)
		Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
		Me.Name = "OnlineLoginForm"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
		Me.Text = "ElvaRia Exchange - Login"
		Me.ResumeLayout(false)

End Sub
	Friend WithEvents wbrOnlineLogin As System.Windows.Forms.WebBrowser
End Class
