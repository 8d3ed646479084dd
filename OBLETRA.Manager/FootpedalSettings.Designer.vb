<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FootpedalSettings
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FootpedalSettings))
        Me.TextBoxPlayPeriod = New System.Windows.Forms.TextBox
        Me.lblPlayPeriod = New System.Windows.Forms.Label
        Me.lblQuickJumpFreq = New System.Windows.Forms.Label
        Me.TextBoxRewindPausePeriod = New System.Windows.Forms.TextBox
        Me.TextBoxQuickJumpPeriod = New System.Windows.Forms.TextBox
        Me.lblRewindPauseFreq = New System.Windows.Forms.Label
        Me.lblLeftPedalFwd = New System.Windows.Forms.Label
        Me.rbRightPedalFwd = New System.Windows.Forms.RadioButton
        Me.rbLeftPedalFwd = New System.Windows.Forms.RadioButton
        Me.lblRightPedalFwd = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.btnOK = New System.Windows.Forms.Button
        Me.SuspendLayout()
        '
        'TextBoxPlayPeriod
        '
        Me.TextBoxPlayPeriod.Location = New System.Drawing.Point(124, 83)
        Me.TextBoxPlayPeriod.Name = "TextBoxPlayPeriod"
        Me.TextBoxPlayPeriod.Size = New System.Drawing.Size(158, 20)
        Me.TextBoxPlayPeriod.TabIndex = 3
        '
        'lblPlayPeriod
        '
        Me.lblPlayPeriod.AutoSize = True
        Me.lblPlayPeriod.BackColor = System.Drawing.Color.Transparent
        Me.lblPlayPeriod.Location = New System.Drawing.Point(7, 87)
        Me.lblPlayPeriod.Name = "lblPlayPeriod"
        Me.lblPlayPeriod.Size = New System.Drawing.Size(27, 13)
        Me.lblPlayPeriod.TabIndex = 113
        Me.lblPlayPeriod.Text = "Play"
        '
        'lblQuickJumpFreq
        '
        Me.lblQuickJumpFreq.AutoSize = True
        Me.lblQuickJumpFreq.BackColor = System.Drawing.Color.Transparent
        Me.lblQuickJumpFreq.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblQuickJumpFreq.Location = New System.Drawing.Point(7, 23)
        Me.lblQuickJumpFreq.Name = "lblQuickJumpFreq"
        Me.lblQuickJumpFreq.Size = New System.Drawing.Size(63, 13)
        Me.lblQuickJumpFreq.TabIndex = 110
        Me.lblQuickJumpFreq.Text = "Quick Jump"
        '
        'TextBoxRewindPausePeriod
        '
        Me.TextBoxRewindPausePeriod.Location = New System.Drawing.Point(124, 51)
        Me.TextBoxRewindPausePeriod.Name = "TextBoxRewindPausePeriod"
        Me.TextBoxRewindPausePeriod.Size = New System.Drawing.Size(158, 20)
        Me.TextBoxRewindPausePeriod.TabIndex = 2
        '
        'TextBoxQuickJumpPeriod
        '
        Me.TextBoxQuickJumpPeriod.Location = New System.Drawing.Point(124, 19)
        Me.TextBoxQuickJumpPeriod.Name = "TextBoxQuickJumpPeriod"
        Me.TextBoxQuickJumpPeriod.Size = New System.Drawing.Size(158, 20)
        Me.TextBoxQuickJumpPeriod.TabIndex = 1
        '
        'lblRewindPauseFreq
        '
        Me.lblRewindPauseFreq.AutoSize = True
        Me.lblRewindPauseFreq.BackColor = System.Drawing.Color.Transparent
        Me.lblRewindPauseFreq.Location = New System.Drawing.Point(7, 55)
        Me.lblRewindPauseFreq.Name = "lblRewindPauseFreq"
        Me.lblRewindPauseFreq.Size = New System.Drawing.Size(85, 13)
        Me.lblRewindPauseFreq.TabIndex = 111
        Me.lblRewindPauseFreq.Text = "Rewind && Pause"
        '
        'lblLeftPedalFwd
        '
        Me.lblLeftPedalFwd.AutoSize = True
        Me.lblLeftPedalFwd.BackColor = System.Drawing.Color.Transparent
        Me.lblLeftPedalFwd.Location = New System.Drawing.Point(7, 157)
        Me.lblLeftPedalFwd.Name = "lblLeftPedalFwd"
        Me.lblLeftPedalFwd.Size = New System.Drawing.Size(92, 13)
        Me.lblLeftPedalFwd.TabIndex = 116
        Me.lblLeftPedalFwd.Text = "Left pedal forward"
        '
        'rbRightPedalFwd
        '
        Me.rbRightPedalFwd.AutoSize = True
        Me.rbRightPedalFwd.Checked = True
        Me.rbRightPedalFwd.Location = New System.Drawing.Point(124, 130)
        Me.rbRightPedalFwd.Name = "rbRightPedalFwd"
        Me.rbRightPedalFwd.Size = New System.Drawing.Size(14, 13)
        Me.rbRightPedalFwd.TabIndex = 4
        Me.rbRightPedalFwd.TabStop = True
        Me.rbRightPedalFwd.UseVisualStyleBackColor = True
        '
        'rbLeftPedalFwd
        '
        Me.rbLeftPedalFwd.AutoSize = True
        Me.rbLeftPedalFwd.Location = New System.Drawing.Point(124, 157)
        Me.rbLeftPedalFwd.Name = "rbLeftPedalFwd"
        Me.rbLeftPedalFwd.Size = New System.Drawing.Size(14, 13)
        Me.rbLeftPedalFwd.TabIndex = 5
        Me.rbLeftPedalFwd.UseVisualStyleBackColor = True
        '
        'lblRightPedalFwd
        '
        Me.lblRightPedalFwd.AutoSize = True
        Me.lblRightPedalFwd.BackColor = System.Drawing.Color.Transparent
        Me.lblRightPedalFwd.Location = New System.Drawing.Point(7, 130)
        Me.lblRightPedalFwd.Name = "lblRightPedalFwd"
        Me.lblRightPedalFwd.Size = New System.Drawing.Size(99, 13)
        Me.lblRightPedalFwd.TabIndex = 115
        Me.lblRightPedalFwd.Text = "Right pedal forward"
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(212, 198)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(70, 23)
        Me.btnCancel.TabIndex = 7
        Me.btnCancel.Text = "Cancel"
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnOK.Location = New System.Drawing.Point(135, 198)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(70, 23)
        Me.btnOK.TabIndex = 6
        Me.btnOK.Text = "OK"
        '
        'FootpedalSettings
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.White
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(295, 227)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.rbLeftPedalFwd)
        Me.Controls.Add(Me.rbRightPedalFwd)
        Me.Controls.Add(Me.lblLeftPedalFwd)
        Me.Controls.Add(Me.lblRightPedalFwd)
        Me.Controls.Add(Me.TextBoxPlayPeriod)
        Me.Controls.Add(Me.lblPlayPeriod)
        Me.Controls.Add(Me.lblQuickJumpFreq)
        Me.Controls.Add(Me.TextBoxRewindPausePeriod)
        Me.Controls.Add(Me.TextBoxQuickJumpPeriod)
        Me.Controls.Add(Me.lblRewindPauseFreq)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FootpedalSettings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia 24-7 Foot pedal Settings"
        Me.TopMost = True
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TextBoxPlayPeriod As System.Windows.Forms.TextBox
    Friend WithEvents lblPlayPeriod As System.Windows.Forms.Label
    Friend WithEvents lblQuickJumpFreq As System.Windows.Forms.Label
    Friend WithEvents TextBoxRewindPausePeriod As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxQuickJumpPeriod As System.Windows.Forms.TextBox
    Friend WithEvents lblRewindPauseFreq As System.Windows.Forms.Label
    Friend WithEvents lblLeftPedalFwd As System.Windows.Forms.Label
    Friend WithEvents rbRightPedalFwd As System.Windows.Forms.RadioButton
    Friend WithEvents rbLeftPedalFwd As System.Windows.Forms.RadioButton
    Friend WithEvents lblRightPedalFwd As System.Windows.Forms.Label
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
