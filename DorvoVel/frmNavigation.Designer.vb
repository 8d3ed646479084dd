<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmNavigation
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmNavigation))
        Me.grbNavigationSpeed = New System.Windows.Forms.GroupBox()
        Me.grbNaviBasicSpeed = New System.Windows.Forms.GroupBox()
        Me.trkNavigationSpeed = New System.Windows.Forms.TrackBar()
        Me.lblNaviAccuracyMeasurement = New System.Windows.Forms.Label()
        Me.lblNaviSpeedAccuracy = New System.Windows.Forms.Label()
        Me.cmbNaviAccuracy = New System.Windows.Forms.ComboBox()
        Me.grbNaviDetails = New System.Windows.Forms.GroupBox()
        Me.lblNaviSpeed = New System.Windows.Forms.Label()
        Me.txtNavigationSpeedDescription = New System.Windows.Forms.TextBox()
        Me.lblNaviSpeedScaleMeasurement = New System.Windows.Forms.Label()
        Me.cmbNaviSpeed = New System.Windows.Forms.ComboBox()
        Me.lblNaviSpeedScale = New System.Windows.Forms.Label()
        Me.cmbNaviSpeedScale = New System.Windows.Forms.ComboBox()
        Me.lblNaviSpeedMeasurement = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.TrackBar1 = New System.Windows.Forms.TrackBar()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ComboBox2 = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.ComboBox3 = New System.Windows.Forms.ComboBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.btnPlayOrPause = New System.Windows.Forms.Button()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnClose = New System.Windows.Forms.Button()
        Me.grbNavigationSpeed.SuspendLayout()
        Me.grbNaviBasicSpeed.SuspendLayout()
        CType(Me.trkNavigationSpeed, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grbNaviDetails.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'grbNavigationSpeed
        '
        Me.grbNavigationSpeed.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grbNavigationSpeed.Controls.Add(Me.grbNaviBasicSpeed)
        Me.grbNavigationSpeed.Controls.Add(Me.grbNaviDetails)
        Me.grbNavigationSpeed.Controls.Add(Me.GroupBox1)
        Me.grbNavigationSpeed.Location = New System.Drawing.Point(12, 12)
        Me.grbNavigationSpeed.Name = "grbNavigationSpeed"
        Me.grbNavigationSpeed.Size = New System.Drawing.Size(401, 331)
        Me.grbNavigationSpeed.TabIndex = 0
        Me.grbNavigationSpeed.TabStop = False
        Me.grbNavigationSpeed.Text = "Navigation Speed"
        '
        'grbNaviBasicSpeed
        '
        Me.grbNaviBasicSpeed.Controls.Add(Me.trkNavigationSpeed)
        Me.grbNaviBasicSpeed.Controls.Add(Me.lblNaviAccuracyMeasurement)
        Me.grbNaviBasicSpeed.Controls.Add(Me.lblNaviSpeedAccuracy)
        Me.grbNaviBasicSpeed.Controls.Add(Me.cmbNaviAccuracy)
        Me.grbNaviBasicSpeed.Location = New System.Drawing.Point(6, 19)
        Me.grbNaviBasicSpeed.Name = "grbNaviBasicSpeed"
        Me.grbNaviBasicSpeed.Size = New System.Drawing.Size(389, 96)
        Me.grbNaviBasicSpeed.TabIndex = 13
        Me.grbNaviBasicSpeed.TabStop = False
        Me.grbNaviBasicSpeed.Text = "Basic Speed"
        '
        'trkNavigationSpeed
        '
        Me.trkNavigationSpeed.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.trkNavigationSpeed.Location = New System.Drawing.Point(6, 19)
        Me.trkNavigationSpeed.Name = "trkNavigationSpeed"
        Me.trkNavigationSpeed.Size = New System.Drawing.Size(377, 45)
        Me.trkNavigationSpeed.TabIndex = 0
        '
        'lblNaviAccuracyMeasurement
        '
        Me.lblNaviAccuracyMeasurement.AutoSize = True
        Me.lblNaviAccuracyMeasurement.Location = New System.Drawing.Point(231, 67)
        Me.lblNaviAccuracyMeasurement.Name = "lblNaviAccuracyMeasurement"
        Me.lblNaviAccuracyMeasurement.Size = New System.Drawing.Size(80, 13)
        Me.lblNaviAccuracyMeasurement.TabIndex = 12
        Me.lblNaviAccuracyMeasurement.Text = "(1/100 second)"
        '
        'lblNaviSpeedAccuracy
        '
        Me.lblNaviSpeedAccuracy.AutoSize = True
        Me.lblNaviSpeedAccuracy.Location = New System.Drawing.Point(46, 67)
        Me.lblNaviSpeedAccuracy.Name = "lblNaviSpeedAccuracy"
        Me.lblNaviSpeedAccuracy.Size = New System.Drawing.Size(52, 13)
        Me.lblNaviSpeedAccuracy.TabIndex = 10
        Me.lblNaviSpeedAccuracy.Text = "Accuracy"
        '
        'cmbNaviAccuracy
        '
        Me.cmbNaviAccuracy.FormattingEnabled = True
        Me.cmbNaviAccuracy.Location = New System.Drawing.Point(104, 64)
        Me.cmbNaviAccuracy.Name = "cmbNaviAccuracy"
        Me.cmbNaviAccuracy.Size = New System.Drawing.Size(121, 21)
        Me.cmbNaviAccuracy.TabIndex = 11
        '
        'grbNaviDetails
        '
        Me.grbNaviDetails.Controls.Add(Me.lblNaviSpeed)
        Me.grbNaviDetails.Controls.Add(Me.txtNavigationSpeedDescription)
        Me.grbNaviDetails.Controls.Add(Me.lblNaviSpeedScaleMeasurement)
        Me.grbNaviDetails.Controls.Add(Me.cmbNaviSpeed)
        Me.grbNaviDetails.Controls.Add(Me.lblNaviSpeedScale)
        Me.grbNaviDetails.Controls.Add(Me.cmbNaviSpeedScale)
        Me.grbNaviDetails.Controls.Add(Me.lblNaviSpeedMeasurement)
        Me.grbNaviDetails.Location = New System.Drawing.Point(6, 121)
        Me.grbNaviDetails.Name = "grbNaviDetails"
        Me.grbNaviDetails.Size = New System.Drawing.Size(389, 204)
        Me.grbNaviDetails.TabIndex = 14
        Me.grbNaviDetails.TabStop = False
        Me.grbNaviDetails.Text = "Details"
        '
        'lblNaviSpeed
        '
        Me.lblNaviSpeed.AutoSize = True
        Me.lblNaviSpeed.Location = New System.Drawing.Point(6, 22)
        Me.lblNaviSpeed.Name = "lblNaviSpeed"
        Me.lblNaviSpeed.Size = New System.Drawing.Size(92, 13)
        Me.lblNaviSpeed.TabIndex = 1
        Me.lblNaviSpeed.Text = "Navigation Speed"
        '
        'txtNavigationSpeedDescription
        '
        Me.txtNavigationSpeedDescription.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtNavigationSpeedDescription.BackColor = System.Drawing.SystemColors.Control
        Me.txtNavigationSpeedDescription.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtNavigationSpeedDescription.Location = New System.Drawing.Point(9, 73)
        Me.txtNavigationSpeedDescription.Multiline = True
        Me.txtNavigationSpeedDescription.Name = "txtNavigationSpeedDescription"
        Me.txtNavigationSpeedDescription.ReadOnly = True
        Me.txtNavigationSpeedDescription.Size = New System.Drawing.Size(374, 125)
        Me.txtNavigationSpeedDescription.TabIndex = 6
        '
        'lblNaviSpeedScaleMeasurement
        '
        Me.lblNaviSpeedScaleMeasurement.AutoSize = True
        Me.lblNaviSpeedScaleMeasurement.Location = New System.Drawing.Point(230, 49)
        Me.lblNaviSpeedScaleMeasurement.Name = "lblNaviSpeedScaleMeasurement"
        Me.lblNaviSpeedScaleMeasurement.Size = New System.Drawing.Size(31, 13)
        Me.lblNaviSpeedScaleMeasurement.TabIndex = 9
        Me.lblNaviSpeedScaleMeasurement.Text = "times"
        '
        'cmbNaviSpeed
        '
        Me.cmbNaviSpeed.FormattingEnabled = True
        Me.cmbNaviSpeed.Location = New System.Drawing.Point(104, 19)
        Me.cmbNaviSpeed.Name = "cmbNaviSpeed"
        Me.cmbNaviSpeed.Size = New System.Drawing.Size(120, 21)
        Me.cmbNaviSpeed.TabIndex = 5
        Me.cmbNaviSpeed.Text = "5"
        '
        'lblNaviSpeedScale
        '
        Me.lblNaviSpeedScale.AutoSize = True
        Me.lblNaviSpeedScale.Location = New System.Drawing.Point(6, 49)
        Me.lblNaviSpeedScale.Name = "lblNaviSpeedScale"
        Me.lblNaviSpeedScale.Size = New System.Drawing.Size(93, 13)
        Me.lblNaviSpeedScale.TabIndex = 7
        Me.lblNaviSpeedScale.Text = "Acceleration Fator"
        '
        'cmbNaviSpeedScale
        '
        Me.cmbNaviSpeedScale.FormattingEnabled = True
        Me.cmbNaviSpeedScale.Location = New System.Drawing.Point(103, 46)
        Me.cmbNaviSpeedScale.Name = "cmbNaviSpeedScale"
        Me.cmbNaviSpeedScale.Size = New System.Drawing.Size(121, 21)
        Me.cmbNaviSpeedScale.TabIndex = 8
        '
        'lblNaviSpeedMeasurement
        '
        Me.lblNaviSpeedMeasurement.AutoSize = True
        Me.lblNaviSpeedMeasurement.Location = New System.Drawing.Point(230, 22)
        Me.lblNaviSpeedMeasurement.Name = "lblNaviSpeedMeasurement"
        Me.lblNaviSpeedMeasurement.Size = New System.Drawing.Size(47, 13)
        Me.lblNaviSpeedMeasurement.TabIndex = 4
        Me.lblNaviSpeedMeasurement.Text = "seconds"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.GroupBox2)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Location = New System.Drawing.Point(0, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(401, 331)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Navigation Speed"
        Me.GroupBox1.Visible = False
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.TrackBar1)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.ComboBox1)
        Me.GroupBox2.Location = New System.Drawing.Point(6, 19)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(389, 96)
        Me.GroupBox2.TabIndex = 13
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Basic Speed"
        '
        'TrackBar1
        '
        Me.TrackBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TrackBar1.Location = New System.Drawing.Point(6, 19)
        Me.TrackBar1.Name = "TrackBar1"
        Me.TrackBar1.Size = New System.Drawing.Size(377, 45)
        Me.TrackBar1.TabIndex = 0
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(231, 67)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(80, 13)
        Me.Label1.TabIndex = 12
        Me.Label1.Text = "(1/100 second)"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(46, 67)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(52, 13)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Accuracy"
        '
        'ComboBox1
        '
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(104, 64)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(121, 21)
        Me.ComboBox1.TabIndex = 11
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.TextBox1)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.ComboBox2)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.ComboBox3)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Location = New System.Drawing.Point(6, 121)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(389, 204)
        Me.GroupBox3.TabIndex = 14
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Details"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 22)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(92, 13)
        Me.Label3.TabIndex = 1
        Me.Label3.Text = "Navigation Speed"
        '
        'TextBox1
        '
        Me.TextBox1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBox1.BackColor = System.Drawing.SystemColors.Control
        Me.TextBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TextBox1.Location = New System.Drawing.Point(9, 73)
        Me.TextBox1.Multiline = True
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.ReadOnly = True
        Me.TextBox1.Size = New System.Drawing.Size(374, 125)
        Me.TextBox1.TabIndex = 6
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(230, 49)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(31, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "times"
        '
        'ComboBox2
        '
        Me.ComboBox2.FormattingEnabled = True
        Me.ComboBox2.Location = New System.Drawing.Point(104, 19)
        Me.ComboBox2.Name = "ComboBox2"
        Me.ComboBox2.Size = New System.Drawing.Size(120, 21)
        Me.ComboBox2.TabIndex = 5
        Me.ComboBox2.Text = "5"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(6, 49)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(93, 13)
        Me.Label5.TabIndex = 7
        Me.Label5.Text = "Acceleration Fator"
        '
        'ComboBox3
        '
        Me.ComboBox3.FormattingEnabled = True
        Me.ComboBox3.Location = New System.Drawing.Point(103, 46)
        Me.ComboBox3.Name = "ComboBox3"
        Me.ComboBox3.Size = New System.Drawing.Size(121, 21)
        Me.ComboBox3.TabIndex = 8
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(230, 22)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(47, 13)
        Me.Label6.TabIndex = 4
        Me.Label6.Text = "seconds"
        '
        'btnPlayOrPause
        '
        Me.btnPlayOrPause.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnPlayOrPause.Location = New System.Drawing.Point(176, 358)
        Me.btnPlayOrPause.Name = "btnPlayOrPause"
        Me.btnPlayOrPause.Size = New System.Drawing.Size(75, 23)
        Me.btnPlayOrPause.TabIndex = 1
        Me.btnPlayOrPause.Text = "Play"
        Me.btnPlayOrPause.UseVisualStyleBackColor = True
        '
        'btnReset
        '
        Me.btnReset.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnReset.Location = New System.Drawing.Point(257, 358)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(75, 23)
        Me.btnReset.TabIndex = 2
        Me.btnReset.Text = "Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'btnClose
        '
        Me.btnClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnClose.Location = New System.Drawing.Point(338, 358)
        Me.btnClose.Name = "btnClose"
        Me.btnClose.Size = New System.Drawing.Size(75, 23)
        Me.btnClose.TabIndex = 3
        Me.btnClose.Text = "Close"
        Me.btnClose.UseVisualStyleBackColor = True
        '
        'frmNavigation
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnClose
        Me.ClientSize = New System.Drawing.Size(425, 393)
        Me.ControlBox = False
        Me.Controls.Add(Me.btnClose)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.btnPlayOrPause)
        Me.Controls.Add(Me.grbNavigationSpeed)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Name = "frmNavigation"
        Me.Text = "Adjust Navigation Speed"
        Me.grbNavigationSpeed.ResumeLayout(False)
        Me.grbNaviBasicSpeed.ResumeLayout(False)
        Me.grbNaviBasicSpeed.PerformLayout()
        CType(Me.trkNavigationSpeed, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grbNaviDetails.ResumeLayout(False)
        Me.grbNaviDetails.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.TrackBar1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnPlayOrPause As System.Windows.Forms.Button
    Private WithEvents grbNavigationSpeed As System.Windows.Forms.GroupBox
    Private WithEvents trkNavigationSpeed As System.Windows.Forms.TrackBar
    Private WithEvents lblNaviSpeed As System.Windows.Forms.Label
    Private WithEvents lblNaviSpeedMeasurement As System.Windows.Forms.Label
    Private WithEvents btnReset As System.Windows.Forms.Button
    Private WithEvents btnClose As System.Windows.Forms.Button
    Private WithEvents cmbNaviSpeed As System.Windows.Forms.ComboBox
    Private WithEvents txtNavigationSpeedDescription As System.Windows.Forms.TextBox
    Private WithEvents lblNaviSpeedScale As System.Windows.Forms.Label
    Private WithEvents cmbNaviSpeedScale As System.Windows.Forms.ComboBox
    Private WithEvents lblNaviSpeedScaleMeasurement As System.Windows.Forms.Label
    Private WithEvents lblNaviSpeedAccuracy As System.Windows.Forms.Label
    Private WithEvents grbNaviBasicSpeed As System.Windows.Forms.GroupBox
    Private WithEvents lblNaviAccuracyMeasurement As System.Windows.Forms.Label
    Private WithEvents cmbNaviAccuracy As System.Windows.Forms.ComboBox
    Private WithEvents grbNaviDetails As System.Windows.Forms.GroupBox
    Private WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Private WithEvents TrackBar1 As System.Windows.Forms.TrackBar
    Private WithEvents Label1 As System.Windows.Forms.Label
    Private WithEvents Label2 As System.Windows.Forms.Label
    Private WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Private WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Private WithEvents Label3 As System.Windows.Forms.Label
    Private WithEvents TextBox1 As System.Windows.Forms.TextBox
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents ComboBox2 As System.Windows.Forms.ComboBox
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Private WithEvents Label6 As System.Windows.Forms.Label
End Class
