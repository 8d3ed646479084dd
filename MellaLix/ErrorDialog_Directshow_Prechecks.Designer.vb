<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class errorDialog_Directshow_Prechecks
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

    Friend WithEvents lbErrorDescription As System.Windows.Forms.Label
    Friend WithEvents ok As System.Windows.Forms.Button
    Friend WithEvents chkDoNotDisplayAgain As System.Windows.Forms.CheckBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(errorDialog_Directshow_Prechecks))
        Me.lbErrorDescription = New System.Windows.Forms.Label
        Me.ok = New System.Windows.Forms.Button
        Me.chkDoNotDisplayAgain = New System.Windows.Forms.CheckBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.SuspendLayout()
        '
        'lbErrorDescription
        '
        Me.lbErrorDescription.Location = New System.Drawing.Point(64, 16)
        Me.lbErrorDescription.Name = "lbErrorDescription"
        Me.lbErrorDescription.Size = New System.Drawing.Size(328, 32)
        Me.lbErrorDescription.TabIndex = 0
        Me.lbErrorDescription.Text = "An error was encountered registering several components required for the Digital " & _
            "Video Recorder."
        '
        'ok
        '
        Me.ok.Location = New System.Drawing.Point(317, 120)
        Me.ok.Name = "ok"
        Me.ok.Size = New System.Drawing.Size(75, 23)
        Me.ok.TabIndex = 5
        Me.ok.Text = "Ok"
        '
        'chkDoNotDisplayAgain
        '
        Me.chkDoNotDisplayAgain.Location = New System.Drawing.Point(64, 120)
        Me.chkDoNotDisplayAgain.Name = "chkDoNotDisplayAgain"
        Me.chkDoNotDisplayAgain.Size = New System.Drawing.Size(248, 24)
        Me.chkDoNotDisplayAgain.TabIndex = 2
        Me.chkDoNotDisplayAgain.Text = "Do not display this warning again"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(64, 56)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(328, 48)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Please ensure you have adequate permissions to register system libraries and code" & _
            "cs."
        '
        'errorDialog_Directshow_Prechecks
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(402, 156)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ok)
        Me.Controls.Add(Me.chkDoNotDisplayAgain)
        Me.Controls.Add(Me.lbErrorDescription)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(408, 184)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(408, 184)
        Me.Name = "errorDialog_Directshow_Prechecks"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Error registering DVR components"
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub

End Class
