<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPlayback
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPlayback))
        Me.trkPlaybackRate = New System.Windows.Forms.TrackBar
        Me.btnResetPlaybackRate = New System.Windows.Forms.Button
        Me.btnClose = New System.Windows.Forms.Button
        Me.lblRateSlow = New System.Windows.Forms.Label
        Me.lblRateFast = New System.Windows.Forms.Label
        Me.lblRateTitle = New System.Windows.Forms.Label
        Me.numRate = New System.Windows.Forms.NumericUpDown
        Me.lblRateDescription = New System.Windows.Forms.Label
        Me.lblRateSymbol = New System.Windows.Forms.Label
        Me.btnPlayOrPause = New System.Windows.Forms.Button
        Me.trkPlaybackPitch = New System.Windows.Forms.TrackBar
        Me.btnResetPlaybackPitch = New System.Windows.Forms.Button
        Me.btnResetAll = New System.Windows.Forms.Button
        Me.grbRate = New System.Windows.Forms.GroupBox
        Me.grbPitch = New System.Windows.Forms.GroupBox
        Me.lblPitchPct = New System.Windows.Forms.Label
        Me.lblPitchHigh = New System.Windows.Forms.Label
        Me.lblPitchLow = New System.Windows.Forms.Label
        CType(Me.trkPlaybackRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.numRate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.trkPlaybackPitch, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grbRate.SuspendLayout()
        Me.grbPitch.SuspendLayout()
        Me.SuspendLayout()
        '
        'trkPlaybackRate
        '
        Me.trkPlaybackRate.Location = New System.Drawing.Point(6, 32)
        Me.trkPlaybackRate.Name = "trkPlaybackRate"
        Me.trkPlaybackRate.Size = New System.Drawing.Size(390, 45)
        Me.trkPlaybackRate.TabIndex = 2
        Me.trkPlaybackRate.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'btnResetPlaybackRate
        '
        Me.btnResetPlaybackRate.Location = New System.Drawing.Point(6, 83)
        Me.btnResetPlaybackRate.Name = "btnResetPlaybackRate"
        Me.btnResetPlaybackRate.Size = New System.Drawing.Size(75, 23)
        Me.btnResetPlaybackRate.TabIndex = 3
        Me.btnResetPlaybackRate.Text = "Reset"
        Me.btnResetPlaybackRate.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(340, 269)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 4
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'lblRateSlow
        '
        Me.lblRateSlow.AutoSize = True
        Me.lblRateSlow.Location = New System.Drawing.Point(6, 16)
        Me.lblRateSlow.Name = "lblRateSlow"
        Me.lblRateSlow.Size = New System.Drawing.Size(30, 13)
        Me.lblRateSlow.TabIndex = 0
        Me.lblRateSlow.Text = "Slow"
        '
        'lblRateFast
        '
        Me.lblRateFast.AutoSize = True
        Me.lblRateFast.Location = New System.Drawing.Point(369, 16)
        Me.lblRateFast.Name = "lblRateFast"
        Me.lblRateFast.Size = New System.Drawing.Size(27, 13)
        Me.lblRateFast.TabIndex = 1
        Me.lblRateFast.Text = "Fast"
        '
        'lblRateTitle
        '
        Me.lblRateTitle.AutoSize = True
        Me.lblRateTitle.Location = New System.Drawing.Point(87, 88)
        Me.lblRateTitle.Name = "lblRateTitle"
        Me.lblRateTitle.Size = New System.Drawing.Size(33, 13)
        Me.lblRateTitle.TabIndex = 4
        Me.lblRateTitle.Text = "Rate:"
        '
        'numRate
        '
        Me.numRate.Location = New System.Drawing.Point(126, 86)
        Me.numRate.Name = "numRate"
        Me.numRate.Size = New System.Drawing.Size(44, 20)
        Me.numRate.TabIndex = 5
        Me.numRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblRateDescription
        '
        Me.lblRateDescription.AutoSize = True
        Me.lblRateDescription.Location = New System.Drawing.Point(188, 88)
        Me.lblRateDescription.Name = "lblRateDescription"
        Me.lblRateDescription.Size = New System.Drawing.Size(196, 13)
        Me.lblRateDescription.TabIndex = 0
        Me.lblRateDescription.Text = "(38-162, 100 is normal speed) (Dynamic)"
        '
        'lblRateSymbol
        '
        Me.lblRateSymbol.AutoSize = True
        Me.lblRateSymbol.Location = New System.Drawing.Point(167, 88)
        Me.lblRateSymbol.Name = "lblRateSymbol"
        Me.lblRateSymbol.Size = New System.Drawing.Size(15, 13)
        Me.lblRateSymbol.TabIndex = 6
        Me.lblRateSymbol.Text = "%"
        '
        'btnPlayOrPause
        '
        Me.btnPlayOrPause.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPlayOrPause.Location = New System.Drawing.Point(178, 269)
        Me.btnPlayOrPause.Name = "btnPlayOrPause"
        Me.btnPlayOrPause.Size = New System.Drawing.Size(75, 23)
        Me.btnPlayOrPause.TabIndex = 2
        Me.btnPlayOrPause.Text = "Play"
        Me.btnPlayOrPause.UseVisualStyleBackColor = True
        '
        'trkPlaybackPitch
        '
        Me.trkPlaybackPitch.Location = New System.Drawing.Point(6, 32)
        Me.trkPlaybackPitch.Name = "trkPlaybackPitch"
        Me.trkPlaybackPitch.Size = New System.Drawing.Size(390, 45)
        Me.trkPlaybackPitch.TabIndex = 2
        '
        'btnResetPlaybackPitch
        '
        Me.btnResetPlaybackPitch.Location = New System.Drawing.Point(6, 83)
        Me.btnResetPlaybackPitch.Name = "btnResetPlaybackPitch"
        Me.btnResetPlaybackPitch.Size = New System.Drawing.Size(75, 23)
        Me.btnResetPlaybackPitch.TabIndex = 3
        Me.btnResetPlaybackPitch.Text = "Reset"
        Me.btnResetPlaybackPitch.UseVisualStyleBackColor = True
        '
        'btnResetAll
        '
        Me.btnResetAll.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnResetAll.Location = New System.Drawing.Point(259, 269)
        Me.btnResetAll.Name = "btnResetAll"
        Me.btnResetAll.Size = New System.Drawing.Size(75, 23)
        Me.btnResetAll.TabIndex = 3
        Me.btnResetAll.Text = "Reset All"
        Me.btnResetAll.UseVisualStyleBackColor = True
        '
        'grbRate
        '
        Me.grbRate.Controls.Add(Me.trkPlaybackRate)
        Me.grbRate.Controls.Add(Me.btnResetPlaybackRate)
        Me.grbRate.Controls.Add(Me.lblRateTitle)
        Me.grbRate.Controls.Add(Me.numRate)
        Me.grbRate.Controls.Add(Me.lblRateFast)
        Me.grbRate.Controls.Add(Me.lblRateDescription)
        Me.grbRate.Controls.Add(Me.lblRateSlow)
        Me.grbRate.Controls.Add(Me.lblRateSymbol)
        Me.grbRate.Location = New System.Drawing.Point(12, 12)
        Me.grbRate.Name = "grbRate"
        Me.grbRate.Size = New System.Drawing.Size(402, 122)
        Me.grbRate.TabIndex = 0
        Me.grbRate.TabStop = False
        Me.grbRate.Text = "Speed"
        '
        'grbPitch
        '
        Me.grbPitch.Controls.Add(Me.lblPitchPct)
        Me.grbPitch.Controls.Add(Me.lblPitchHigh)
        Me.grbPitch.Controls.Add(Me.lblPitchLow)
        Me.grbPitch.Controls.Add(Me.trkPlaybackPitch)
        Me.grbPitch.Controls.Add(Me.btnResetPlaybackPitch)
        Me.grbPitch.Location = New System.Drawing.Point(12, 140)
        Me.grbPitch.Name = "grbPitch"
        Me.grbPitch.Size = New System.Drawing.Size(402, 118)
        Me.grbPitch.TabIndex = 1
        Me.grbPitch.TabStop = False
        Me.grbPitch.Text = "Pitch"
        Me.grbPitch.Visible = False
        '
        'lblPitchPct
        '
        Me.lblPitchPct.AutoSize = True
        Me.lblPitchPct.Location = New System.Drawing.Point(357, 88)
        Me.lblPitchPct.Name = "lblPitchPct"
        Me.lblPitchPct.Size = New System.Drawing.Size(33, 13)
        Me.lblPitchPct.TabIndex = 4
        Me.lblPitchPct.Text = "100%"
        '
        'lblPitchHigh
        '
        Me.lblPitchHigh.AutoSize = True
        Me.lblPitchHigh.Location = New System.Drawing.Point(367, 16)
        Me.lblPitchHigh.Name = "lblPitchHigh"
        Me.lblPitchHigh.Size = New System.Drawing.Size(29, 13)
        Me.lblPitchHigh.TabIndex = 1
        Me.lblPitchHigh.Text = "High"
        '
        'lblPitchLow
        '
        Me.lblPitchLow.AutoSize = True
        Me.lblPitchLow.Location = New System.Drawing.Point(6, 16)
        Me.lblPitchLow.Name = "lblPitchLow"
        Me.lblPitchLow.Size = New System.Drawing.Size(27, 13)
        Me.lblPitchLow.TabIndex = 0
        Me.lblPitchLow.Text = "Low"
        '
        'frmPlayback
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(427, 304)
        Me.ControlBox = False
        Me.Controls.Add(Me.grbPitch)
        Me.Controls.Add(Me.grbRate)
        Me.Controls.Add(Me.btnResetAll)
        Me.Controls.Add(Me.btnPlayOrPause)
        Me.Controls.Add(Me.btnClose)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPlayback"
        Me.Text = "Adjust Playback Speed"
        CType(Me.trkPlaybackRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.numRate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.trkPlaybackPitch, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grbRate.ResumeLayout(False)
        Me.grbRate.PerformLayout()
        Me.grbPitch.ResumeLayout(False)
        Me.grbPitch.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Private WithEvents trkPlaybackRate As System.Windows.Forms.TrackBar
    Private WithEvents btnResetPlaybackRate As System.Windows.Forms.Button
    Private WithEvents lblRateFast As System.Windows.Forms.Label
    Private WithEvents lblRateTitle As System.Windows.Forms.Label
    Private WithEvents lblRateSymbol As System.Windows.Forms.Label
    Private WithEvents numRate As System.Windows.Forms.NumericUpDown
    Private WithEvents lblRateDescription As System.Windows.Forms.Label
    Private WithEvents btnClose As System.Windows.Forms.Button
    Private WithEvents lblRateSlow As System.Windows.Forms.Label
    Private WithEvents btnPlayOrPause As System.Windows.Forms.Button
    Private WithEvents btnResetPlaybackPitch As System.Windows.Forms.Button
    Private WithEvents btnResetAll As System.Windows.Forms.Button
    Private WithEvents trkPlaybackPitch As System.Windows.Forms.TrackBar
    Private WithEvents grbRate As System.Windows.Forms.GroupBox
    Private WithEvents grbPitch As System.Windows.Forms.GroupBox
    Private WithEvents lblPitchHigh As System.Windows.Forms.Label
    Private WithEvents lblPitchLow As System.Windows.Forms.Label
    Private WithEvents lblPitchPct As System.Windows.Forms.Label
End Class
