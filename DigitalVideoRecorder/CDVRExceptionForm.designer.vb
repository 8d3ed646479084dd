<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class CDVRExceptionForm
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

    Friend WithEvents errMsgLabel As System.Windows.Forms.Label
    Friend WithEvents kbLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents iconPictureBox As System.Windows.Forms.PictureBox

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CDVRExceptionForm))
        Me.errMsgLabel = New System.Windows.Forms.Label
        Me.kbLinkLabel = New System.Windows.Forms.LinkLabel
        Me.okButton = New System.Windows.Forms.Button
        Me.iconPictureBox = New System.Windows.Forms.PictureBox
        CType(Me.iconPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'errMsgLabel
        '
        Me.errMsgLabel.Location = New System.Drawing.Point(96, 24)
        Me.errMsgLabel.Name = "errMsgLabel"
        Me.errMsgLabel.Size = New System.Drawing.Size(416, 72)
        Me.errMsgLabel.TabIndex = 0
        '
        'kbLinkLabel
        '
        Me.kbLinkLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.kbLinkLabel.Location = New System.Drawing.Point(96, 104)
        Me.kbLinkLabel.Name = "kbLinkLabel"
        Me.kbLinkLabel.Size = New System.Drawing.Size(416, 70)
        Me.kbLinkLabel.TabIndex = 1
        Me.kbLinkLabel.TabStop = True
        Me.kbLinkLabel.Text = "LinkLabel1"
        '
        'okButton
        '
        Me.okButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.okButton.Location = New System.Drawing.Point(176, 182)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(112, 24)
        Me.okButton.TabIndex = 2
        Me.okButton.Text = "OK"
        '
        'iconPictureBox
        '
        Me.iconPictureBox.Location = New System.Drawing.Point(24, 63)
        Me.iconPictureBox.Name = "iconPictureBox"
        Me.iconPictureBox.Size = New System.Drawing.Size(64, 40)
        Me.iconPictureBox.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        Me.iconPictureBox.TabIndex = 3
        Me.iconPictureBox.TabStop = False
        '
        'CDVRExceptionForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(7.0!, 15.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(520, 209)
        Me.Controls.Add(Me.iconPictureBox)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.kbLinkLabel)
        Me.Controls.Add(Me.errMsgLabel)
        Me.Font = New System.Drawing.Font("Segoe UI", 9.0!)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(528, 236)
        Me.Name = "CDVRExceptionForm"
        Me.Text = "CDVRExceptionForm"
        CType(Me.iconPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
