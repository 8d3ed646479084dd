<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class InformationPanel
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
        Me.grpInformation = New System.Windows.Forms.GroupBox()
        Me.lblInformation = New System.Windows.Forms.Label()
        Me.picLogo = New System.Windows.Forms.PictureBox()
        Me.grpInformation.SuspendLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grpInformation
        '
        Me.grpInformation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grpInformation.BackgroundImage = My.Resources.InfoPanelImages.background
        Me.grpInformation.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.grpInformation.Controls.Add(Me.lblInformation)
        Me.grpInformation.Controls.Add(Me.picLogo)
        Me.grpInformation.Location = New System.Drawing.Point(0, -6)
        Me.grpInformation.Name = "grpInformation"
        Me.grpInformation.Size = New System.Drawing.Size(423, 66)
        Me.grpInformation.TabIndex = 0
        Me.grpInformation.TabStop = False
        '
        'lblInformation
        '
        Me.lblInformation.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lblInformation.BackColor = System.Drawing.Color.Transparent
        Me.lblInformation.Location = New System.Drawing.Point(66, 10)
        Me.lblInformation.Name = "lblInformation"
        Me.lblInformation.Size = New System.Drawing.Size(326, 50)
        Me.lblInformation.TabIndex = 1
        Me.lblInformation.Text = "[text here]"
        Me.lblInformation.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'picLogo
        '
        Me.picLogo.Image = My.Resources.InfoPanelImages.information_small
        Me.picLogo.InitialImage = Nothing
        Me.picLogo.Location = New System.Drawing.Point(26, 10)
        Me.picLogo.Name = "picLogo"
        Me.picLogo.Size = New System.Drawing.Size(34, 50)
        Me.picLogo.TabIndex = 0
        Me.picLogo.TabStop = False
        '
        'InformationPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.grpInformation)
        Me.Name = "InformationPanel"
        Me.Size = New System.Drawing.Size(423, 63)
        Me.grpInformation.ResumeLayout(False)
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents grpInformation As System.Windows.Forms.GroupBox
    Private WithEvents picLogo As System.Windows.Forms.PictureBox
    Private WithEvents lblInformation As System.Windows.Forms.Label

End Class
