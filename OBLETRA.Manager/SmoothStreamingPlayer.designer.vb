Imports CaptureAndConvert

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SmoothStreamingPlayer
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SmoothStreamingPlayer))
        Me.lblChannelValue = New System.Windows.Forms.Label()
        Me.lblChannelName = New System.Windows.Forms.Label()
        Me.lblStatusValue = New System.Windows.Forms.Label()
        Me.lblStatusName = New System.Windows.Forms.Label()
        Me.timerUpdatePlayerPosition = New System.Windows.Forms.Timer(Me.components)
        Me.PanelTimeConsole = New System.Windows.Forms.Panel()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cmboBoxAMPM = New CV247ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.lblStreamingCurrentTimeName = New System.Windows.Forms.Label()
        Me.lblStreamingCurrentTimeValue = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.NumericUpDownSS = New NumericUpDownUC()
        Me.NumericUpDownMM = New NumericUpDownUC()
        Me.NumericUpDownHH = New NumericUpDownUC()
        Me.TimerNoUserAction = New System.Windows.Forms.Timer(Me.components)
        Me.btnSetAnchorPoint = New CV247Button()
        Me.btnOK = New CV247Button()
        Me.PreviewPanel1 = New CV247Panel()
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.lblAnchorPoint = New System.Windows.Forms.Label()
        Me.shortStrokeTimer = New MyTimer()
        Me.pbLogo = New System.Windows.Forms.PictureBox()
        Me.PanelTimeConsole.SuspendLayout()
        CType(Me.NumericUpDownSS, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownMM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDownHH, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PreviewPanel1.SuspendLayout()
        CType(Me.shortStrokeTimer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lblChannelValue
        '
        Me.lblChannelValue.BackColor = System.Drawing.Color.Transparent
        Me.lblChannelValue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblChannelValue.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblChannelValue.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblChannelValue.Location = New System.Drawing.Point(70, 30)
        Me.lblChannelValue.Name = "lblChannelValue"
        Me.lblChannelValue.Size = New System.Drawing.Size(119, 13)
        Me.lblChannelValue.TabIndex = 95
        '
        'lblChannelName
        '
        Me.lblChannelName.BackColor = System.Drawing.Color.Transparent
        Me.lblChannelName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblChannelName.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblChannelName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblChannelName.Location = New System.Drawing.Point(15, 30)
        Me.lblChannelName.Name = "lblChannelName"
        Me.lblChannelName.Size = New System.Drawing.Size(56, 13)
        Me.lblChannelName.TabIndex = 94
        Me.lblChannelName.Text = "Channel:"
        '
        'lblStatusValue
        '
        Me.lblStatusValue.AutoSize = True
        Me.lblStatusValue.BackColor = System.Drawing.Color.Transparent
        Me.lblStatusValue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblStatusValue.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatusValue.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblStatusValue.Location = New System.Drawing.Point(70, 9)
        Me.lblStatusValue.Name = "lblStatusValue"
        Me.lblStatusValue.Size = New System.Drawing.Size(0, 15)
        Me.lblStatusValue.TabIndex = 93
        '
        'lblStatusName
        '
        Me.lblStatusName.BackColor = System.Drawing.Color.Transparent
        Me.lblStatusName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblStatusName.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblStatusName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.lblStatusName.Location = New System.Drawing.Point(15, 9)
        Me.lblStatusName.Name = "lblStatusName"
        Me.lblStatusName.Size = New System.Drawing.Size(45, 13)
        Me.lblStatusName.TabIndex = 92
        Me.lblStatusName.Text = "Status:"
        '
        'timerUpdatePlayerPosition
        '
        Me.timerUpdatePlayerPosition.Interval = 1000
        '
        'PanelTimeConsole
        '
        Me.PanelTimeConsole.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PanelTimeConsole.BackColor = System.Drawing.Color.Transparent
        Me.PanelTimeConsole.Controls.Add(Me.Label3)
        Me.PanelTimeConsole.Controls.Add(Me.cmboBoxAMPM)
        Me.PanelTimeConsole.Controls.Add(Me.Label4)
        Me.PanelTimeConsole.Controls.Add(Me.lblStreamingCurrentTimeName)
        Me.PanelTimeConsole.Controls.Add(Me.lblStreamingCurrentTimeValue)
        Me.PanelTimeConsole.Controls.Add(Me.Label2)
        Me.PanelTimeConsole.Controls.Add(Me.Label1)
        Me.PanelTimeConsole.Controls.Add(Me.NumericUpDownSS)
        Me.PanelTimeConsole.Controls.Add(Me.NumericUpDownMM)
        Me.PanelTimeConsole.Controls.Add(Me.NumericUpDownHH)
        Me.PanelTimeConsole.Location = New System.Drawing.Point(10, 448)
        Me.PanelTimeConsole.Margin = New System.Windows.Forms.Padding(10, 3, 3, 3)
        Me.PanelTimeConsole.Name = "PanelTimeConsole"
        Me.PanelTimeConsole.Size = New System.Drawing.Size(350, 32)
        Me.PanelTimeConsole.TabIndex = 134
        '
        'Label3
        '
        Me.Label3.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.Label3.BackColor = System.Drawing.Color.Transparent
        Me.Label3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label3.Location = New System.Drawing.Point(272, 5)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(17, 26)
        Me.Label3.TabIndex = 159
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'cmboBoxAMPM
        '
        Me.cmboBoxAMPM.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.cmboBoxAMPM.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.cmboBoxAMPM.BorderStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.cmboBoxAMPM.DropDownHeight = 56
        Me.cmboBoxAMPM.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmboBoxAMPM.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmboBoxAMPM.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.cmboBoxAMPM.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.cmboBoxAMPM.FormattingEnabled = True
        Me.cmboBoxAMPM.IntegralHeight = False
        Me.cmboBoxAMPM.Items.AddRange(New Object() {"AM", "PM"})
        Me.cmboBoxAMPM.Location = New System.Drawing.Point(297, 2)
        Me.cmboBoxAMPM.MaxDropDownItems = 2
        Me.cmboBoxAMPM.Name = "cmboBoxAMPM"
        Me.cmboBoxAMPM.Size = New System.Drawing.Size(48, 27)
        Me.cmboBoxAMPM.TabIndex = 158
        '
        'Label4
        '
        Me.Label4.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.Label4.BackColor = System.Drawing.Color.Transparent
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label4.Location = New System.Drawing.Point(162, 5)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(14, 12)
        Me.Label4.TabIndex = 157
        Me.Label4.Text = "-"
        '
        'lblStreamingCurrentTimeName
        '
        Me.lblStreamingCurrentTimeName.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.lblStreamingCurrentTimeName.BackColor = System.Drawing.Color.Transparent
        Me.lblStreamingCurrentTimeName.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblStreamingCurrentTimeName.Location = New System.Drawing.Point(0, 8)
        Me.lblStreamingCurrentTimeName.Margin = New System.Windows.Forms.Padding(0)
        Me.lblStreamingCurrentTimeName.Name = "lblStreamingCurrentTimeName"
        Me.lblStreamingCurrentTimeName.Size = New System.Drawing.Size(80, 16)
        Me.lblStreamingCurrentTimeName.TabIndex = 156
        Me.lblStreamingCurrentTimeName.Text = "Date/Time:"
        Me.lblStreamingCurrentTimeName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblStreamingCurrentTimeValue
        '
        Me.lblStreamingCurrentTimeValue.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.lblStreamingCurrentTimeValue.BackColor = System.Drawing.Color.Transparent
        Me.lblStreamingCurrentTimeValue.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblStreamingCurrentTimeValue.Location = New System.Drawing.Point(75, 8)
        Me.lblStreamingCurrentTimeValue.Name = "lblStreamingCurrentTimeValue"
        Me.lblStreamingCurrentTimeValue.Size = New System.Drawing.Size(86, 16)
        Me.lblStreamingCurrentTimeValue.TabIndex = 155
        Me.lblStreamingCurrentTimeValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.Label2.BackColor = System.Drawing.Color.Transparent
        Me.Label2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label2.Location = New System.Drawing.Point(237, 5)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(16, 26)
        Me.Label2.TabIndex = 153
        Me.Label2.Text = ":"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'Label1
        '
        Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.Label1.BackColor = System.Drawing.Color.Transparent
        Me.Label1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Label1.Location = New System.Drawing.Point(202, 5)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(16, 26)
        Me.Label1.TabIndex = 152
        Me.Label1.Text = ":"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'NumericUpDownSS
        '
        Me.NumericUpDownSS.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownSS.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.NumericUpDownSS.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.NumericUpDownSS.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.NumericUpDownSS.Location = New System.Drawing.Point(253, 6)
        Me.NumericUpDownSS.Margin = New System.Windows.Forms.Padding(4)
        Me.NumericUpDownSS.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.NumericUpDownSS.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        Me.NumericUpDownSS.Name = "NumericUpDownSS"
        Me.NumericUpDownSS.Size = New System.Drawing.Size(36, 22)
        Me.NumericUpDownSS.TabIndex = 151
        Me.NumericUpDownSS.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NumericUpDownMM
        '
        Me.NumericUpDownMM.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownMM.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.NumericUpDownMM.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.NumericUpDownMM.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.NumericUpDownMM.Location = New System.Drawing.Point(218, 6)
        Me.NumericUpDownMM.Margin = New System.Windows.Forms.Padding(4)
        Me.NumericUpDownMM.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.NumericUpDownMM.Minimum = New Decimal(New Integer() {1, 0, 0, -2147483648})
        Me.NumericUpDownMM.Name = "NumericUpDownMM"
        Me.NumericUpDownMM.Size = New System.Drawing.Size(36, 22)
        Me.NumericUpDownMM.TabIndex = 150
        Me.NumericUpDownMM.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'NumericUpDownHH
        '
        Me.NumericUpDownHH.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom), System.Windows.Forms.AnchorStyles)
        Me.NumericUpDownHH.BackColor = System.Drawing.Color.White
        Me.NumericUpDownHH.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.NumericUpDownHH.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.NumericUpDownHH.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.NumericUpDownHH.Location = New System.Drawing.Point(183, 6)
        Me.NumericUpDownHH.Margin = New System.Windows.Forms.Padding(4)
        Me.NumericUpDownHH.Maximum = New Decimal(New Integer() {13, 0, 0, 0})
        Me.NumericUpDownHH.Name = "NumericUpDownHH"
        Me.NumericUpDownHH.Size = New System.Drawing.Size(36, 22)
        Me.NumericUpDownHH.TabIndex = 149
        Me.NumericUpDownHH.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        Me.NumericUpDownHH.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'TimerNoUserAction
        '
        Me.TimerNoUserAction.Interval = 500
        '
        'btnSetAnchorPoint
        '
        Me.btnSetAnchorPoint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSetAnchorPoint.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(152, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.btnSetAnchorPoint.BorderColor = System.Drawing.Color.Empty
        Me.btnSetAnchorPoint.BorderStyle = System.Windows.Forms.ButtonBorderStyle.None
        Me.btnSetAnchorPoint.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnSetAnchorPoint.FlatAppearance.BorderSize = 0
        Me.btnSetAnchorPoint.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(135, Byte), Integer), CType(CType(7, Byte), Integer))
        Me.btnSetAnchorPoint.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSetAnchorPoint.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.btnSetAnchorPoint.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.btnSetAnchorPoint.ForeColor = System.Drawing.Color.White
        Me.btnSetAnchorPoint.Location = New System.Drawing.Point(372, 446)
        Me.btnSetAnchorPoint.Name = "btnSetAnchorPoint"
        Me.btnSetAnchorPoint.Size = New System.Drawing.Size(120, 32)
        Me.btnSetAnchorPoint.TabIndex = 138
        Me.btnSetAnchorPoint.Text = "Set Anchor Point"
        Me.btnSetAnchorPoint.UseVisualStyleBackColor = False
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(152, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.btnOK.BorderColor = System.Drawing.Color.Empty
        Me.btnOK.BorderStyle = System.Windows.Forms.ButtonBorderStyle.None
        Me.btnOK.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnOK.FlatAppearance.BorderSize = 0
        Me.btnOK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(135, Byte), Integer), CType(CType(7, Byte), Integer))
        Me.btnOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnOK.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.btnOK.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.btnOK.ForeColor = System.Drawing.Color.White
        Me.btnOK.Location = New System.Drawing.Point(505, 446)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(98, 32)
        Me.btnOK.TabIndex = 137
        Me.btnOK.Text = "Done"
        Me.btnOK.UseVisualStyleBackColor = False
        '
        'PreviewPanel1
        '
        Me.PreviewPanel1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PreviewPanel1.BackColor = System.Drawing.Color.White
        Me.PreviewPanel1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.PreviewPanel1.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.PreviewPanel1.Controls.Add(Me.WebBrowser1)
        Me.PreviewPanel1.Controls.Add(Me.lblAnchorPoint)
        Me.PreviewPanel1.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.PreviewPanel1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.PreviewPanel1.Location = New System.Drawing.Point(15, 54)
        Me.PreviewPanel1.MinimumSize = New System.Drawing.Size(588, 207)
        Me.PreviewPanel1.Name = "PreviewPanel1"
        Me.PreviewPanel1.Size = New System.Drawing.Size(588, 377)
        Me.PreviewPanel1.TabIndex = 135
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebBrowser1.Location = New System.Drawing.Point(15, 15)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(558, 177)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(558, 347)
        Me.WebBrowser1.TabIndex = 122
        Me.WebBrowser1.Url = New System.Uri("", System.UriKind.Relative)
        '
        'lblAnchorPoint
        '
        Me.lblAnchorPoint.BackColor = System.Drawing.SystemColors.WindowText
        Me.lblAnchorPoint.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.lblAnchorPoint.Font = New System.Drawing.Font("Segoe UI", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblAnchorPoint.ForeColor = System.Drawing.SystemColors.Window
        Me.lblAnchorPoint.Location = New System.Drawing.Point(175, 33)
        Me.lblAnchorPoint.Margin = New System.Windows.Forms.Padding(0)
        Me.lblAnchorPoint.Name = "lblAnchorPoint"
        Me.lblAnchorPoint.Size = New System.Drawing.Size(208, 14)
        Me.lblAnchorPoint.TabIndex = 123
        Me.lblAnchorPoint.Text = "Anchor point set at 10:22:22 23/06/2015"
        Me.lblAnchorPoint.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.lblAnchorPoint.UseMnemonic = False
        Me.lblAnchorPoint.Visible = False
        '
        'shortStrokeTimer
        '
        Me.shortStrokeTimer.Increment = 1
        Me.shortStrokeTimer.SynchronizingObject = Me
        '
        'pbLogo
        '
        Me.pbLogo.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pbLogo.BackColor = System.Drawing.Color.Transparent
        Me.pbLogo.Image = CType(resources.GetObject("pbLogo.Image"), System.Drawing.Image)
        Me.pbLogo.Location = New System.Drawing.Point(391, 12)
        Me.pbLogo.Name = "pbLogo"
        Me.pbLogo.Size = New System.Drawing.Size(215, 27)
        Me.pbLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbLogo.TabIndex = 91
        Me.pbLogo.TabStop = False
        '
        'SmoothStreamingPlayer
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(618, 493)
        Me.Controls.Add(Me.btnSetAnchorPoint)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.PreviewPanel1)
        Me.Controls.Add(Me.PanelTimeConsole)
        Me.Controls.Add(Me.lblChannelValue)
        Me.Controls.Add(Me.lblChannelName)
        Me.Controls.Add(Me.lblStatusValue)
        Me.Controls.Add(Me.lblStatusName)
        Me.Controls.Add(Me.pbLogo)
        Me.DoubleBuffered = True
        Me.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(634, 361)
        Me.Name = "SmoothStreamingPlayer"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia Live Preview"
        Me.TopMost = True
        Me.PanelTimeConsole.ResumeLayout(False)
        CType(Me.NumericUpDownSS, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownMM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDownHH, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PreviewPanel1.ResumeLayout(False)
        CType(Me.shortStrokeTimer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblChannelValue As System.Windows.Forms.Label
    Friend WithEvents lblChannelName As System.Windows.Forms.Label
    Friend WithEvents lblStatusValue As System.Windows.Forms.Label
    Friend WithEvents lblStatusName As System.Windows.Forms.Label
    Private WithEvents pbLogo As System.Windows.Forms.PictureBox
    Friend WithEvents lblAnchorPoint As System.Windows.Forms.Label
    Friend WithEvents shortStrokeTimer As MyTimer
    Friend WithEvents timerUpdatePlayerPosition As System.Windows.Forms.Timer
    Friend WithEvents PanelTimeConsole As System.Windows.Forms.Panel
    Friend WithEvents lblStreamingCurrentTimeValue As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDownSS As NumericUpDownUC
    Friend WithEvents NumericUpDownMM As NumericUpDownUC
    Friend WithEvents NumericUpDownHH As NumericUpDownUC
    Friend WithEvents lblStreamingCurrentTimeName As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TimerNoUserAction As System.Windows.Forms.Timer
    Friend WithEvents cmboBoxAMPM As CV247ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents PreviewPanel1 As CV247Panel
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents btnOK As CV247Button
    Friend WithEvents btnSetAnchorPoint As CV247Button
End Class
