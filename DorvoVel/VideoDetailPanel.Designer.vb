<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VideoDetailPanel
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
        Me.grpDetails = New System.Windows.Forms.GroupBox()
        Me.lblVideoChapterTitle = New System.Windows.Forms.Label()
        Me.lblVideoNameTitle = New System.Windows.Forms.Label()
        Me.lblVideoCateTitle = New System.Windows.Forms.Label()
        Me.lblVideoCate = New System.Windows.Forms.Label()
        Me.lblVideoName = New System.Windows.Forms.Label()
        Me.lblVideoChapter = New System.Windows.Forms.Label()
        Me.lblDetailTitle = New ElvaRia.CvControls.GradientLabel()
        Me.grpDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpDetails
        '
        Me.grpDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grpDetails.BackColor = System.Drawing.Color.White
        Me.grpDetails.Controls.Add(Me.lblVideoChapterTitle)
        Me.grpDetails.Controls.Add(Me.lblVideoNameTitle)
        Me.grpDetails.Controls.Add(Me.lblVideoCateTitle)
        Me.grpDetails.Controls.Add(Me.lblVideoCate)
        Me.grpDetails.Controls.Add(Me.lblVideoName)
        Me.grpDetails.Controls.Add(Me.lblVideoChapter)
        Me.grpDetails.Location = New System.Drawing.Point(0, 3)
        Me.grpDetails.Name = "grpDetails"
        Me.grpDetails.Size = New System.Drawing.Size(423, 87)
        Me.grpDetails.TabIndex = 0
        Me.grpDetails.TabStop = False
        '
        'lblVideoChapterTitle
        '
        Me.lblVideoChapterTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblVideoChapterTitle.AutoSize = True
        Me.lblVideoChapterTitle.Location = New System.Drawing.Point(7, 65)
        Me.lblVideoChapterTitle.Name = "lblVideoChapterTitle"
        Me.lblVideoChapterTitle.Size = New System.Drawing.Size(47, 13)
        Me.lblVideoChapterTitle.TabIndex = 2
        Me.lblVideoChapterTitle.Text = "Chapter:"
        '
        'lblVideoNameTitle
        '
        Me.lblVideoNameTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblVideoNameTitle.AutoSize = True
        Me.lblVideoNameTitle.Location = New System.Drawing.Point(7, 44)
        Me.lblVideoNameTitle.Name = "lblVideoNameTitle"
        Me.lblVideoNameTitle.Size = New System.Drawing.Size(37, 13)
        Me.lblVideoNameTitle.TabIndex = 1
        Me.lblVideoNameTitle.Text = "Video:"
        '
        'lblVideoCateTitle
        '
        Me.lblVideoCateTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblVideoCateTitle.AutoSize = True
        Me.lblVideoCateTitle.Location = New System.Drawing.Point(7, 24)
        Me.lblVideoCateTitle.Name = "lblVideoCateTitle"
        Me.lblVideoCateTitle.Size = New System.Drawing.Size(55, 13)
        Me.lblVideoCateTitle.TabIndex = 0
        Me.lblVideoCateTitle.Text = "Category: "
        '
        'lblVideoCate
        '
        Me.lblVideoCate.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVideoCate.AutoSize = True
        Me.lblVideoCate.Location = New System.Drawing.Point(63, 24)
        Me.lblVideoCate.MaximumSize = New System.Drawing.Size(360, 13)
        Me.lblVideoCate.Name = "lblVideoCate"
        Me.lblVideoCate.Size = New System.Drawing.Size(55, 13)
        Me.lblVideoCate.TabIndex = 3
        Me.lblVideoCate.Text = "[Category]"
        '
        'lblVideoName
        '
        Me.lblVideoName.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVideoName.AutoSize = True
        Me.lblVideoName.Location = New System.Drawing.Point(63, 44)
        Me.lblVideoName.MaximumSize = New System.Drawing.Size(360, 13)
        Me.lblVideoName.Name = "lblVideoName"
        Me.lblVideoName.Size = New System.Drawing.Size(41, 13)
        Me.lblVideoName.TabIndex = 4
        Me.lblVideoName.Text = "[Name]"
        '
        'lblVideoChapter
        '
        Me.lblVideoChapter.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblVideoChapter.AutoSize = True
        Me.lblVideoChapter.Location = New System.Drawing.Point(63, 65)
        Me.lblVideoChapter.MaximumSize = New System.Drawing.Size(360, 13)
        Me.lblVideoChapter.Name = "lblVideoChapter"
        Me.lblVideoChapter.Size = New System.Drawing.Size(50, 13)
        Me.lblVideoChapter.TabIndex = 5
        Me.lblVideoChapter.Text = "[Chapter]"
        '
        'lblDetailTitle
        '
        Me.lblDetailTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDetailTitle.BeginColor = System.Drawing.Color.DodgerBlue
        Me.lblDetailTitle.CornerRadius = 0
        Me.lblDetailTitle.EndColor = System.Drawing.Color.DarkBlue
        Me.lblDetailTitle.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.lblDetailTitle.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.lblDetailTitle.Location = New System.Drawing.Point(0, 0)
        Me.lblDetailTitle.Name = "lblDetailTitle"
        Me.lblDetailTitle.Size = New System.Drawing.Size(423, 20)
        Me.lblDetailTitle.TabIndex = 0
        Me.lblDetailTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'VideoDetailPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.White
        Me.Controls.Add(Me.lblDetailTitle)
        Me.Controls.Add(Me.grpDetails)
        Me.Name = "VideoDetailPanel"
        Me.Size = New System.Drawing.Size(423, 90)
        Me.grpDetails.ResumeLayout(False)
        Me.grpDetails.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents grpDetails As System.Windows.Forms.GroupBox
    Private WithEvents lblDetailTitle As ElvaRia.CvControls.GradientLabel
    Private WithEvents lblVideoCateTitle As System.Windows.Forms.Label
    Private WithEvents lblVideoNameTitle As System.Windows.Forms.Label
    Private WithEvents lblVideoChapterTitle As System.Windows.Forms.Label
    Private WithEvents lblVideoCate As System.Windows.Forms.Label
    Private WithEvents lblVideoName As System.Windows.Forms.Label
    Private WithEvents lblVideoChapter As System.Windows.Forms.Label

End Class
