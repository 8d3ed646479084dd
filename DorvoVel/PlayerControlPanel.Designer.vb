<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PlayerControlPanel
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
        Me.grbPlayerAndData = New System.Windows.Forms.GroupBox()
        Me.trkProgress = New System.Windows.Forms.TrackBar()
        Me.btnPlayOrPause = New System.Windows.Forms.Button()
        Me.lblPlaybackSpeedPercentageSign = New System.Windows.Forms.Label()
        Me.cmbPlaybackSpeed = New System.Windows.Forms.ComboBox()
        Me.lblPlaybackSpeedTitle = New System.Windows.Forms.Label()
        Me.pnlPlayer = New System.Windows.Forms.Panel()
        Me.lblCurrentTime = New System.Windows.Forms.Label()
        Me.txtSubtitlePreview = New System.Windows.Forms.RichTextBox()
        Me.GradientLabel1 = New ElvaRia.CvControls.GradientLabel()
        Me.txtCurrentTimeEdit = New DorvoVel.TimeSelectionBox()
        Me.grbPlayerAndData.SuspendLayout()
        CType(Me.trkProgress, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grbPlayerAndData
        '
        Me.grbPlayerAndData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grbPlayerAndData.BackColor = System.Drawing.Color.White
        Me.grbPlayerAndData.Controls.Add(Me.pnlPlayer)
        Me.grbPlayerAndData.Controls.Add(Me.trkProgress)
        Me.grbPlayerAndData.Controls.Add(Me.btnPlayOrPause)
        Me.grbPlayerAndData.Controls.Add(Me.lblPlaybackSpeedPercentageSign)
        Me.grbPlayerAndData.Controls.Add(Me.cmbPlaybackSpeed)
        Me.grbPlayerAndData.Controls.Add(Me.lblPlaybackSpeedTitle)
        Me.grbPlayerAndData.Controls.Add(Me.lblCurrentTime)
        Me.grbPlayerAndData.Controls.Add(Me.txtCurrentTimeEdit)
        Me.grbPlayerAndData.Controls.Add(Me.txtSubtitlePreview)
        Me.grbPlayerAndData.Location = New System.Drawing.Point(0, 49)
        Me.grbPlayerAndData.Name = "grbPlayerAndData"
        Me.grbPlayerAndData.Size = New System.Drawing.Size(651, 395)
        Me.grbPlayerAndData.TabIndex = 1
        Me.grbPlayerAndData.TabStop = False
        '
        'trkProgress
        '
        Me.trkProgress.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trkProgress.BackColor = System.Drawing.Color.Black
        Me.trkProgress.Location = New System.Drawing.Point(0, 317)
        Me.trkProgress.Name = "trkProgress"
        Me.trkProgress.Size = New System.Drawing.Size(651, 45)
        Me.trkProgress.TabIndex = 2
        Me.trkProgress.TickStyle = System.Windows.Forms.TickStyle.TopLeft
        '
        'btnPlayOrPause
        '
        Me.btnPlayOrPause.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPlayOrPause.Location = New System.Drawing.Point(570, 366)
        Me.btnPlayOrPause.Name = "btnPlayOrPause"
        Me.btnPlayOrPause.Size = New System.Drawing.Size(75, 23)
        Me.btnPlayOrPause.TabIndex = 7
        Me.btnPlayOrPause.Text = "Play"
        Me.btnPlayOrPause.UseVisualStyleBackColor = True
        '
        'lblPlaybackSpeedPercentageSign
        '
        Me.lblPlaybackSpeedPercentageSign.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblPlaybackSpeedPercentageSign.AutoSize = True
        Me.lblPlaybackSpeedPercentageSign.Location = New System.Drawing.Point(322, 371)
        Me.lblPlaybackSpeedPercentageSign.Name = "lblPlaybackSpeedPercentageSign"
        Me.lblPlaybackSpeedPercentageSign.Size = New System.Drawing.Size(15, 13)
        Me.lblPlaybackSpeedPercentageSign.TabIndex = 6
        Me.lblPlaybackSpeedPercentageSign.Text = "%"
        '
        'cmbPlaybackSpeed
        '
        Me.cmbPlaybackSpeed.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cmbPlaybackSpeed.FormattingEnabled = True
        Me.cmbPlaybackSpeed.Items.AddRange(New Object(){"100"})
        Me.cmbPlaybackSpeed.Location = New System.Drawing.Point(278, 368)
        Me.cmbPlaybackSpeed.Name = "cmbPlaybackSpeed"
        Me.cmbPlaybackSpeed.Size = New System.Drawing.Size(43, 21)
        Me.cmbPlaybackSpeed.TabIndex = 5
        Me.cmbPlaybackSpeed.Text = "100"
        '
        'lblPlaybackSpeedTitle
        '
        Me.lblPlaybackSpeedTitle.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblPlaybackSpeedTitle.AutoSize = True
        Me.lblPlaybackSpeedTitle.Location = New System.Drawing.Point(195, 371)
        Me.lblPlaybackSpeedTitle.Name = "lblPlaybackSpeedTitle"
        Me.lblPlaybackSpeedTitle.Size = New System.Drawing.Size(77, 13)
        Me.lblPlaybackSpeedTitle.TabIndex = 4
        Me.lblPlaybackSpeedTitle.Text = "Playback Rate"
        '
        'pnlPlayer
        '
        Me.pnlPlayer.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlPlayer.BackColor = System.Drawing.Color.Black
        Me.pnlPlayer.Location = New System.Drawing.Point(0, 0)
        Me.pnlPlayer.Name = "pnlPlayer"
        Me.pnlPlayer.Size = New System.Drawing.Size(651, 250)
        Me.pnlPlayer.TabIndex = 0
        '
        'lblCurrentTime
        '
        Me.lblCurrentTime.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblCurrentTime.Location = New System.Drawing.Point(6, 371)
        Me.lblCurrentTime.Name = "lblCurrentTime"
        Me.lblCurrentTime.Size = New System.Drawing.Size(111, 16)
        Me.lblCurrentTime.TabIndex = 3
        Me.lblCurrentTime.Text = "00:00:00.000"
        '
        'txtSubtitlePreview
        '
        Me.txtSubtitlePreview.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSubtitlePreview.BackColor = System.Drawing.Color.Black
        Me.txtSubtitlePreview.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.txtSubtitlePreview.Cursor = System.Windows.Forms.Cursors.Default
        Me.txtSubtitlePreview.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSubtitlePreview.ForeColor = System.Drawing.Color.White
        Me.txtSubtitlePreview.Location = New System.Drawing.Point(0, 249)
        Me.txtSubtitlePreview.Name = "txtSubtitlePreview"
        Me.txtSubtitlePreview.ReadOnly = True
        Me.txtSubtitlePreview.Size = New System.Drawing.Size(651, 69)
        Me.txtSubtitlePreview.TabIndex = 1
        Me.txtSubtitlePreview.Text = ""
        '
        'GradientLabel1
        '
        Me.GradientLabel1.BeginColor = System.Drawing.Color.DodgerBlue
        Me.GradientLabel1.CornerRadius = 0
        Me.GradientLabel1.EndColor = System.Drawing.Color.DarkBlue
        Me.GradientLabel1.FlatStyle = System.Windows.Forms.FlatStyle.Standard
        Me.GradientLabel1.LinearGradientMode = System.Drawing.Drawing2D.LinearGradientMode.Vertical
        Me.GradientLabel1.Location = New System.Drawing.Point(0, 0)
        Me.GradientLabel1.Name = "GradientLabel1"
        Me.GradientLabel1.Size = New System.Drawing.Size(150, 50)
        Me.GradientLabel1.TabIndex = 2
        Me.GradientLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'txtCurrentTimeEdit
        '
        Me.txtCurrentTimeEdit.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtCurrentTimeEdit.BackColor = System.Drawing.Color.Transparent
        Me.txtCurrentTimeEdit.Location = New System.Drawing.Point(6, 371)
        Me.txtCurrentTimeEdit.Name = "txtCurrentTimeEdit"
        Me.txtCurrentTimeEdit.Size = New System.Drawing.Size(111, 16)
        Me.txtCurrentTimeEdit.TabIndex = 6
        Me.txtCurrentTimeEdit.Time = System.TimeSpan.Parse("00:00:00")
        Me.txtCurrentTimeEdit.TimeTicks = 0L
        '
        'PlayerControlPanel
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.GradientLabel1)
        Me.Controls.Add(Me.grbPlayerAndData)
        Me.Name = "PlayerControlPanel"
        Me.Size = New System.Drawing.Size(651, 444)
        Me.grbPlayerAndData.ResumeLayout(False)
        Me.grbPlayerAndData.PerformLayout()
        CType(Me.trkProgress, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

End Sub

    Private WithEvents grbPlayerAndData As System.Windows.Forms.GroupBox
    Private WithEvents trkProgress As System.Windows.Forms.TrackBar
    Private WithEvents btnPlayOrPause As System.Windows.Forms.Button
    Private WithEvents lblPlaybackSpeedPercentageSign As System.Windows.Forms.Label
    Private WithEvents cmbPlaybackSpeed As System.Windows.Forms.ComboBox
    Private WithEvents lblPlaybackSpeedTitle As System.Windows.Forms.Label
    Private WithEvents pnlPlayer As System.Windows.Forms.Panel
    Private WithEvents lblCurrentTime As System.Windows.Forms.Label
    Private WithEvents txtCurrentTimeEdit As TimeSelectionBox
    Private WithEvents txtSubtitlePreview As System.Windows.Forms.RichTextBox
    Friend WithEvents GradientLabel1 As ElvaRia.CvControls.GradientLabel

End Class
