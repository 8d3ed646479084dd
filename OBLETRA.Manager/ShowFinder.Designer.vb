Partial Class ShowFinder
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ShowFinder))
        Me.imgLstHandle = New System.Windows.Forms.ImageList(Me.components)
        Me.navigateIconImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.ListViewContextMenu = New System.Windows.Forms.ContextMenu()
        Me.ToolTipSource = New System.Windows.Forms.ToolTip(Me.components)
        Me.greenbarTimer = New System.Timers.Timer()
        Me.orangebarTimer = New System.Timers.Timer()
        Me.fadeInTimer = New System.Timers.Timer()
        Me.lblAudioPlaybackRate = New System.Windows.Forms.Label()
        Me.txtBoxTimePoint = New System.Windows.Forms.TextBox()
        Me.miRename = New System.Windows.Forms.MenuItem()
        Me.miMerge = New System.Windows.Forms.MenuItem()
        Me.miAutoSegment = New System.Windows.Forms.MenuItem()
        Me.pbLogo = New System.Windows.Forms.PictureBox()
        Me.pbGoToTime = New OBLETRA.CV247Button()
        Me.pbInsertBreakPoint = New OBLETRA.CV247Button()
        Me.pbCancel = New OBLETRA.CV247Button()
        Me.pbOK = New OBLETRA.CV247Button()
        Me.pnlBackground = New OBLETRA.Manager.CV247Panel()
        Me.pnlVideoDetails = New System.Windows.Forms.Panel()
        Me.DetailsTab = New OBLETRA.Manager.CV247TabControl()
        Me.VideoDetailsPage = New System.Windows.Forms.TabPage()
        Me.plShowDetails = New OBLETRA.Manager.CV247Panel()
        Me.subtitlesLabel = New System.Windows.Forms.Label()
        Me.cmbTitle = New OBLETRA.Manager.CV247ComboBox()
        Me.txtProductionYear = New OBLETRA.Manager.CV247TextBox()
        Me.lblProductionYear = New System.Windows.Forms.Label()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.cmbRating = New OBLETRA.Manager.CV247ComboBox()
        Me.txtSource = New OBLETRA.Manager.CV247TextBox()
        Me.txtDescription = New OBLETRA.Manager.CV247TextBox()
        Me.lblSource = New System.Windows.Forms.Label()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.lblRating = New System.Windows.Forms.Label()
        Me.ChaptersTabPage = New System.Windows.Forms.TabPage()
        Me.pnlListEdit = New System.Windows.Forms.Panel()
        Me.CV247Button1 = New OBLETRA.CV247Button()
        Me.btnMergeChapters = New OBLETRA.CV247Button()
        Me.btnAutoSegment = New OBLETRA.CV247Button()
        Me.autoInsertSecondsLabel = New System.Windows.Forms.Label()
        Me.autoInsertMinutesTextBox = New OBLETRA.Manager.CV247TextBox()
        Me.autoInsertMinutesLabel = New System.Windows.Forms.Label()
        Me.autoInsertSecondsTextBox = New OBLETRA.Manager.CV247TextBox()
        Me.ChaptersListView1 = New ElvaRia.Components.MediaEditor.ChaptersListView()
        Me.showBarCurrentTimeLabel = New System.Windows.Forms.Label()
        Me.showBarBtn = New OBLETRA.CV247Button()
        Me.showBarRightPictureBox = New System.Windows.Forms.PictureBox()
        Me.showBarLeftPictureBox = New System.Windows.Forms.PictureBox()
        Me.lblSeparator = New System.Windows.Forms.Label()
        Me.btnLeftPosition = New OBLETRA.CV247Button()
        Me.btnRightPosition = New OBLETRA.CV247Button()
        Me.lblLeftCon4 = New System.Windows.Forms.Label()
        Me.orangebarPictureBox = New System.Windows.Forms.PictureBox()
        Me.lblRightCon2 = New System.Windows.Forms.Label()
        Me.lblLeftCon2 = New System.Windows.Forms.Label()
        Me.showBarEndTimeLabel = New System.Windows.Forms.Label()
        Me.showBarStartTimeLabel = New System.Windows.Forms.Label()
        Me.lblOrangeBarStartTime = New System.Windows.Forms.Label()
        Me.lblRightCon1 = New System.Windows.Forms.Label()
        Me.lblLeftCon1 = New System.Windows.Forms.Label()
        Me.lblRightCon3 = New System.Windows.Forms.Label()
        Me.lblLeftCon3 = New System.Windows.Forms.Label()
        Me.lblOrangeBarEndTimeLabel = New System.Windows.Forms.Label()
        Me.pbDuration = New System.Windows.Forms.PictureBox()
        Me.pbEditCaption = New System.Windows.Forms.PictureBox()
        Me.pnlPlayer = New OBLETRA.Manager.CV247Panel()
        Me.plPlayer = New System.Windows.Forms.Panel()
        Me.cmbAudoPlaybackRate = New OBLETRA.Manager.CV247ComboBox()
        Me.shortStrokeTimer = New OBLETRA.Manager.MyTimer()
        CType(Me.greenbarTimer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.orangebarTimer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.fadeInTimer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlBackground.SuspendLayout()
        Me.pnlVideoDetails.SuspendLayout()
        Me.DetailsTab.SuspendLayout()
        Me.VideoDetailsPage.SuspendLayout()
        Me.plShowDetails.SuspendLayout()
        Me.ChaptersTabPage.SuspendLayout()
        Me.pnlListEdit.SuspendLayout()
        CType(Me.showBarRightPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.showBarLeftPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.orangebarPictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbDuration, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pbEditCaption, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlPlayer.SuspendLayout()
        CType(Me.shortStrokeTimer, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'imgLstHandle
        '
        Me.imgLstHandle.ImageStream = CType(resources.GetObject("imgLstHandle.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.imgLstHandle.TransparentColor = System.Drawing.Color.Transparent
        Me.imgLstHandle.Images.SetKeyName(0, "")
        Me.imgLstHandle.Images.SetKeyName(1, "")
        Me.imgLstHandle.Images.SetKeyName(2, "")
        '
        'navigateIconImageList
        '
        Me.navigateIconImageList.ImageStream = CType(resources.GetObject("navigateIconImageList.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.navigateIconImageList.TransparentColor = System.Drawing.Color.Transparent
        Me.navigateIconImageList.Images.SetKeyName(0, "")
        Me.navigateIconImageList.Images.SetKeyName(1, "")
        Me.navigateIconImageList.Images.SetKeyName(2, "")
        Me.navigateIconImageList.Images.SetKeyName(3, "")
        Me.navigateIconImageList.Images.SetKeyName(4, "")
        Me.navigateIconImageList.Images.SetKeyName(5, "")
        Me.navigateIconImageList.Images.SetKeyName(6, "")
        Me.navigateIconImageList.Images.SetKeyName(7, "")
        Me.navigateIconImageList.Images.SetKeyName(8, "")
        Me.navigateIconImageList.Images.SetKeyName(9, "")
        '
        'ToolTipSource
        '
        Me.ToolTipSource.AutomaticDelay = 200
        Me.ToolTipSource.AutoPopDelay = 1000
        Me.ToolTipSource.InitialDelay = 200
        Me.ToolTipSource.ReshowDelay = 40
        '
        'greenbarTimer
        '
        Me.greenbarTimer.SynchronizingObject = Me
        '
        'orangebarTimer
        '
        Me.orangebarTimer.SynchronizingObject = Me
        '
        'fadeInTimer
        '
        Me.fadeInTimer.Interval = 40.0R
        Me.fadeInTimer.SynchronizingObject = Me
        '
        'lblAudioPlaybackRate
        '
        Me.lblAudioPlaybackRate.AutoSize = True
        Me.lblAudioPlaybackRate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblAudioPlaybackRate.Location = New System.Drawing.Point(156, 617)
        Me.lblAudioPlaybackRate.Name = "lblAudioPlaybackRate"
        Me.lblAudioPlaybackRate.Size = New System.Drawing.Size(108, 19)
        Me.lblAudioPlaybackRate.TabIndex = 112
        Me.lblAudioPlaybackRate.Text = "Audio speed (%)"
        Me.lblAudioPlaybackRate.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.lblAudioPlaybackRate.Visible = False
        '
        'txtBoxTimePoint
        '
        Me.txtBoxTimePoint.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtBoxTimePoint.Location = New System.Drawing.Point(334, 613)
        Me.txtBoxTimePoint.Name = "txtBoxTimePoint"
        Me.txtBoxTimePoint.Size = New System.Drawing.Size(171, 26)
        Me.txtBoxTimePoint.TabIndex = 11
        Me.txtBoxTimePoint.Visible = False
        '
        'miRename
        '
        Me.miRename.Index = -1
        Me.miRename.Text = "&Rename"
        '
        'miMerge
        '
        Me.miMerge.Index = -1
        Me.miMerge.Text = "&Merge Chapters"
        '
        'miAutoSegment
        '
        Me.miAutoSegment.Index = -1
        Me.miAutoSegment.Text = "Auto &Segment"
        '
        'pbLogo
        '
        Me.pbLogo.Image = My.Resources.Resources.elvaria_247_logo
        Me.pbLogo.Location = New System.Drawing.Point(676, 12)
        Me.pbLogo.Name = "pbLogo"
        Me.pbLogo.Size = New System.Drawing.Size(215, 27)
        Me.pbLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.pbLogo.TabIndex = 85
        Me.pbLogo.TabStop = False
        '
        'pbGoToTime
        '
        Me.pbGoToTime.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(152, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.pbGoToTime.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.pbGoToTime.BorderStyle = System.Windows.Forms.ButtonBorderStyle.None
        Me.pbGoToTime.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.pbGoToTime.FlatAppearance.BorderSize = 0
        Me.pbGoToTime.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(135, Byte), Integer), CType(CType(7, Byte), Integer))
        Me.pbGoToTime.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.pbGoToTime.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.pbGoToTime.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.pbGoToTime.ForeColor = System.Drawing.Color.White
        Me.pbGoToTime.Location = New System.Drawing.Point(508, 610)
        Me.pbGoToTime.Name = "pbGoToTime"
        Me.pbGoToTime.Size = New System.Drawing.Size(52, 32)
        Me.pbGoToTime.TabIndex = 12
        Me.pbGoToTime.Text = "Go to"
        Me.pbGoToTime.UseVisualStyleBackColor = False
        Me.pbGoToTime.Visible = False
        '
        'pbInsertBreakPoint
        '
        Me.pbInsertBreakPoint.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(152, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.pbInsertBreakPoint.BorderColor = System.Drawing.Color.Empty
        Me.pbInsertBreakPoint.BorderStyle = System.Windows.Forms.ButtonBorderStyle.None
        Me.pbInsertBreakPoint.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.pbInsertBreakPoint.FlatAppearance.BorderSize = 0
        Me.pbInsertBreakPoint.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(135, Byte), Integer), CType(CType(7, Byte), Integer))
        Me.pbInsertBreakPoint.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.pbInsertBreakPoint.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.pbInsertBreakPoint.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.pbInsertBreakPoint.ForeColor = System.Drawing.Color.White
        Me.pbInsertBreakPoint.Location = New System.Drawing.Point(13, 610)
        Me.pbInsertBreakPoint.Name = "pbInsertBreakPoint"
        Me.pbInsertBreakPoint.Size = New System.Drawing.Size(133, 32)
        Me.pbInsertBreakPoint.TabIndex = 9
        Me.pbInsertBreakPoint.Text = "Insert Break Point"
        Me.pbInsertBreakPoint.UseVisualStyleBackColor = False
        '
        'pbCancel
        '
        Me.pbCancel.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pbCancel.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.pbCancel.BorderStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.pbCancel.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.pbCancel.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.pbCancel.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pbCancel.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.pbCancel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.pbCancel.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.pbCancel.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.pbCancel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.pbCancel.Location = New System.Drawing.Point(573, 610)
        Me.pbCancel.Name = "pbCancel"
        Me.pbCancel.Size = New System.Drawing.Size(152, 32)
        Me.pbCancel.TabIndex = 13
        Me.pbCancel.Text = "Cancel"
        Me.pbCancel.UseVisualStyleBackColor = False
        '
        'pbOK
        '
        Me.pbOK.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(152, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.pbOK.BorderColor = System.Drawing.Color.Empty
        Me.pbOK.BorderStyle = System.Windows.Forms.ButtonBorderStyle.None
        Me.pbOK.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.pbOK.FlatAppearance.BorderSize = 0
        Me.pbOK.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(234, Byte), Integer), CType(CType(135, Byte), Integer), CType(CType(7, Byte), Integer))
        Me.pbOK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.pbOK.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.pbOK.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.pbOK.ForeColor = System.Drawing.Color.White
        Me.pbOK.Location = New System.Drawing.Point(740, 610)
        Me.pbOK.Name = "pbOK"
        Me.pbOK.Size = New System.Drawing.Size(152, 32)
        Me.pbOK.TabIndex = 14
        Me.pbOK.Text = "OK"
        Me.pbOK.UseVisualStyleBackColor = False
        '
        'pnlBackground
        '
        Me.pnlBackground.BackColor = System.Drawing.Color.White
        Me.pnlBackground.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.pnlBackground.BorderStyle2 = System.Windows.Forms.ButtonBorderStyle.Dotted
        Me.pnlBackground.Controls.Add(Me.pnlVideoDetails)
        Me.pnlBackground.Controls.Add(Me.showBarCurrentTimeLabel)
        Me.pnlBackground.Controls.Add(Me.showBarBtn)
        Me.pnlBackground.Controls.Add(Me.showBarRightPictureBox)
        Me.pnlBackground.Controls.Add(Me.showBarLeftPictureBox)
        Me.pnlBackground.Controls.Add(Me.lblSeparator)
        Me.pnlBackground.Controls.Add(Me.btnLeftPosition)
        Me.pnlBackground.Controls.Add(Me.btnRightPosition)
        Me.pnlBackground.Controls.Add(Me.lblLeftCon4)
        Me.pnlBackground.Controls.Add(Me.orangebarPictureBox)
        Me.pnlBackground.Controls.Add(Me.lblRightCon2)
        Me.pnlBackground.Controls.Add(Me.lblLeftCon2)
        Me.pnlBackground.Controls.Add(Me.showBarEndTimeLabel)
        Me.pnlBackground.Controls.Add(Me.showBarStartTimeLabel)
        Me.pnlBackground.Controls.Add(Me.lblOrangeBarStartTime)
        Me.pnlBackground.Controls.Add(Me.lblRightCon1)
        Me.pnlBackground.Controls.Add(Me.lblLeftCon1)
        Me.pnlBackground.Controls.Add(Me.lblRightCon3)
        Me.pnlBackground.Controls.Add(Me.lblLeftCon3)
        Me.pnlBackground.Controls.Add(Me.lblOrangeBarEndTimeLabel)
        Me.pnlBackground.Controls.Add(Me.pbDuration)
        Me.pnlBackground.Controls.Add(Me.pbEditCaption)
        Me.pnlBackground.Controls.Add(Me.pnlPlayer)
        Me.pnlBackground.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.pnlBackground.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.pnlBackground.Location = New System.Drawing.Point(13, 65)
        Me.pnlBackground.Name = "pnlBackground"
        Me.pnlBackground.Size = New System.Drawing.Size(879, 530)
        Me.pnlBackground.TabIndex = 140
        '
        'pnlVideoDetails
        '
        Me.pnlVideoDetails.BackColor = System.Drawing.Color.White
        Me.pnlVideoDetails.Controls.Add(Me.DetailsTab)
        Me.pnlVideoDetails.Location = New System.Drawing.Point(562, 15)
        Me.pnlVideoDetails.Name = "pnlVideoDetails"
        Me.pnlVideoDetails.Size = New System.Drawing.Size(304, 500)
        Me.pnlVideoDetails.TabIndex = 125
        '
        'DetailsTab
        '
        Me.DetailsTab.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.DetailsTab.BorderStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.DetailsTab.Controls.Add(Me.VideoDetailsPage)
        Me.DetailsTab.Controls.Add(Me.ChaptersTabPage)
        Me.DetailsTab.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DetailsTab.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.DetailsTab.HotTrack = True
        Me.DetailsTab.ItemSize = New System.Drawing.Size(150, 24)
        Me.DetailsTab.Location = New System.Drawing.Point(0, 0)
        Me.DetailsTab.Margin = New System.Windows.Forms.Padding(20, 0, 20, 0)
        Me.DetailsTab.Name = "DetailsTab"
        Me.DetailsTab.SelectedIndex = 0
        Me.DetailsTab.Size = New System.Drawing.Size(304, 500)
        Me.DetailsTab.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.DetailsTab.TabIndex = 96
        '
        'VideoDetailsPage
        '
        Me.VideoDetailsPage.Controls.Add(Me.plShowDetails)
        Me.VideoDetailsPage.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.VideoDetailsPage.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.VideoDetailsPage.Location = New System.Drawing.Point(4, 28)
        Me.VideoDetailsPage.Margin = New System.Windows.Forms.Padding(0)
        Me.VideoDetailsPage.Name = "VideoDetailsPage"
        Me.VideoDetailsPage.Size = New System.Drawing.Size(296, 468)
        Me.VideoDetailsPage.TabIndex = 0
        Me.VideoDetailsPage.Text = "Summary"
        '
        'plShowDetails
        '
        Me.plShowDetails.BackColor = System.Drawing.Color.White
        Me.plShowDetails.BorderColor = System.Drawing.Color.Empty
        Me.plShowDetails.BorderStyle2 = System.Windows.Forms.ButtonBorderStyle.Dotted
        Me.plShowDetails.Controls.Add(Me.subtitlesLabel)
        Me.plShowDetails.Controls.Add(Me.cmbTitle)
        Me.plShowDetails.Controls.Add(Me.txtProductionYear)
        Me.plShowDetails.Controls.Add(Me.lblProductionYear)
        Me.plShowDetails.Controls.Add(Me.lblTitle)
        Me.plShowDetails.Controls.Add(Me.cmbRating)
        Me.plShowDetails.Controls.Add(Me.txtSource)
        Me.plShowDetails.Controls.Add(Me.txtDescription)
        Me.plShowDetails.Controls.Add(Me.lblSource)
        Me.plShowDetails.Controls.Add(Me.lblDescription)
        Me.plShowDetails.Controls.Add(Me.lblRating)
        Me.plShowDetails.Dock = System.Windows.Forms.DockStyle.Fill
        Me.plShowDetails.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.plShowDetails.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.plShowDetails.Location = New System.Drawing.Point(0, 0)
        Me.plShowDetails.Name = "plShowDetails"
        Me.plShowDetails.Size = New System.Drawing.Size(296, 468)
        Me.plShowDetails.TabIndex = 5
        '
        'subtitlesLabel
        '
        Me.subtitlesLabel.AutoSize = True
        Me.subtitlesLabel.Location = New System.Drawing.Point(15, 432)
        Me.subtitlesLabel.Name = "subtitlesLabel"
        Me.subtitlesLabel.Size = New System.Drawing.Size(101, 19)
        Me.subtitlesLabel.TabIndex = 21
        Me.subtitlesLabel.Text = "Subtitles: None"
        '
        'cmbTitle
        '
        Me.cmbTitle.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.cmbTitle.BorderStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.cmbTitle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.cmbTitle.Location = New System.Drawing.Point(15, 32)
        Me.cmbTitle.Name = "cmbTitle"
        Me.cmbTitle.Size = New System.Drawing.Size(266, 27)
        Me.cmbTitle.TabIndex = 3
        '
        'txtProductionYear
        '
        Me.txtProductionYear.BackColor = System.Drawing.Color.White
        Me.txtProductionYear.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.txtProductionYear.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.txtProductionYear.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.txtProductionYear.Location = New System.Drawing.Point(15, 87)
        Me.txtProductionYear.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.txtProductionYear.Name = "txtProductionYear"
        Me.txtProductionYear.Size = New System.Drawing.Size(266, 26)
        Me.txtProductionYear.TabIndex = 4
        '
        'lblProductionYear
        '
        Me.lblProductionYear.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblProductionYear.Location = New System.Drawing.Point(11, 68)
        Me.lblProductionYear.Name = "lblProductionYear"
        Me.lblProductionYear.Size = New System.Drawing.Size(118, 16)
        Me.lblProductionYear.TabIndex = 12
        Me.lblProductionYear.Text = "Production Year:"
        Me.lblProductionYear.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblTitle
        '
        Me.lblTitle.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblTitle.Location = New System.Drawing.Point(11, 13)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(88, 16)
        Me.lblTitle.TabIndex = 10
        Me.lblTitle.Text = "Title:"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cmbRating
        '
        Me.cmbRating.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.cmbRating.BorderStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.cmbRating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRating.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.cmbRating.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.cmbRating.Location = New System.Drawing.Point(15, 141)
        Me.cmbRating.Name = "cmbRating"
        Me.cmbRating.Size = New System.Drawing.Size(266, 27)
        Me.cmbRating.TabIndex = 5
        '
        'txtSource
        '
        Me.txtSource.BackColor = System.Drawing.Color.White
        Me.txtSource.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.txtSource.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.txtSource.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.txtSource.Location = New System.Drawing.Point(15, 196)
        Me.txtSource.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.txtSource.Name = "txtSource"
        Me.txtSource.Size = New System.Drawing.Size(266, 26)
        Me.txtSource.TabIndex = 6
        Me.ToolTipSource.SetToolTip(Me.txtSource, "Source field is readonly")
        '
        'txtDescription
        '
        Me.txtDescription.BackColor = System.Drawing.Color.White
        Me.txtDescription.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.txtDescription.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.txtDescription.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.txtDescription.Location = New System.Drawing.Point(15, 250)
        Me.txtDescription.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescription.Size = New System.Drawing.Size(266, 172)
        Me.txtDescription.TabIndex = 7
        '
        'lblSource
        '
        Me.lblSource.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblSource.Location = New System.Drawing.Point(11, 177)
        Me.lblSource.Name = "lblSource"
        Me.lblSource.Size = New System.Drawing.Size(88, 16)
        Me.lblSource.TabIndex = 18
        Me.lblSource.Text = "Source:"
        Me.lblSource.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblDescription
        '
        Me.lblDescription.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblDescription.Location = New System.Drawing.Point(11, 231)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(88, 16)
        Me.lblDescription.TabIndex = 16
        Me.lblDescription.Text = "Description:"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'lblRating
        '
        Me.lblRating.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblRating.Location = New System.Drawing.Point(11, 122)
        Me.lblRating.Name = "lblRating"
        Me.lblRating.Size = New System.Drawing.Size(88, 16)
        Me.lblRating.TabIndex = 14
        Me.lblRating.Text = "Rating:"
        Me.lblRating.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'ChaptersTabPage
        '
        Me.ChaptersTabPage.Controls.Add(Me.pnlListEdit)
        Me.ChaptersTabPage.Controls.Add(Me.ChaptersListView1)
        Me.ChaptersTabPage.Location = New System.Drawing.Point(4, 28)
        Me.ChaptersTabPage.Margin = New System.Windows.Forms.Padding(0)
        Me.ChaptersTabPage.Name = "ChaptersTabPage"
        Me.ChaptersTabPage.Size = New System.Drawing.Size(296, 468)
        Me.ChaptersTabPage.TabIndex = 1
        Me.ChaptersTabPage.Text = "Chapters"
        '
        'pnlListEdit
        '
        Me.pnlListEdit.BackColor = System.Drawing.Color.White
        Me.pnlListEdit.Controls.Add(Me.CV247Button1)
        Me.pnlListEdit.Controls.Add(Me.btnMergeChapters)
        Me.pnlListEdit.Controls.Add(Me.btnAutoSegment)
        Me.pnlListEdit.Controls.Add(Me.autoInsertSecondsLabel)
        Me.pnlListEdit.Controls.Add(Me.autoInsertMinutesTextBox)
        Me.pnlListEdit.Controls.Add(Me.autoInsertMinutesLabel)
        Me.pnlListEdit.Controls.Add(Me.autoInsertSecondsTextBox)
        Me.pnlListEdit.Location = New System.Drawing.Point(0, 369)
        Me.pnlListEdit.Name = "pnlListEdit"
        Me.pnlListEdit.Size = New System.Drawing.Size(296, 90)
        Me.pnlListEdit.TabIndex = 0
        '
        'CV247Button1
        '
        Me.CV247Button1.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CV247Button1.BorderColor = System.Drawing.Color.Empty
        Me.CV247Button1.BorderStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.CV247Button1.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CV247Button1.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.CV247Button1.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CV247Button1.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.CV247Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.CV247Button1.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.CV247Button1.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.CV247Button1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.CV247Button1.Location = New System.Drawing.Point(178, 50)
        Me.CV247Button1.Name = "CV247Button1"
        Me.CV247Button1.Size = New System.Drawing.Size(25, 28)
        Me.CV247Button1.TabIndex = 102
        Me.CV247Button1.Text = "Merge Chapters"
        Me.CV247Button1.UseVisualStyleBackColor = False
        Me.CV247Button1.Visible = False
        '
        'btnMergeChapters
        '
        Me.btnMergeChapters.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnMergeChapters.BorderColor = System.Drawing.Color.Empty
        Me.btnMergeChapters.BorderStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.btnMergeChapters.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnMergeChapters.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnMergeChapters.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnMergeChapters.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnMergeChapters.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnMergeChapters.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.btnMergeChapters.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.btnMergeChapters.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.btnMergeChapters.Location = New System.Drawing.Point(0, 50)
        Me.btnMergeChapters.Name = "btnMergeChapters"
        Me.btnMergeChapters.Size = New System.Drawing.Size(144, 28)
        Me.btnMergeChapters.TabIndex = 101
        Me.btnMergeChapters.Text = "Merge Chapters"
        Me.btnMergeChapters.UseVisualStyleBackColor = False
        Me.btnMergeChapters.Visible = False
        '
        'btnAutoSegment
        '
        Me.btnAutoSegment.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnAutoSegment.BorderColor = System.Drawing.Color.Empty
        Me.btnAutoSegment.BorderStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.btnAutoSegment.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnAutoSegment.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnAutoSegment.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnAutoSegment.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(15, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.btnAutoSegment.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnAutoSegment.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.btnAutoSegment.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.btnAutoSegment.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.btnAutoSegment.Location = New System.Drawing.Point(0, 8)
        Me.btnAutoSegment.Name = "btnAutoSegment"
        Me.btnAutoSegment.Size = New System.Drawing.Size(144, 28)
        Me.btnAutoSegment.TabIndex = 99
        Me.btnAutoSegment.Text = "Auto Segment Into:"
        Me.btnAutoSegment.UseVisualStyleBackColor = False
        '
        'autoInsertSecondsLabel
        '
        Me.autoInsertSecondsLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.autoInsertSecondsLabel.Location = New System.Drawing.Point(240, 8)
        Me.autoInsertSecondsLabel.Name = "autoInsertSecondsLabel"
        Me.autoInsertSecondsLabel.Size = New System.Drawing.Size(25, 26)
        Me.autoInsertSecondsLabel.TabIndex = 99
        Me.autoInsertSecondsLabel.Text = "ss"
        Me.autoInsertSecondsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'autoInsertMinutesTextBox
        '
        Me.autoInsertMinutesTextBox.BackColor = System.Drawing.Color.White
        Me.autoInsertMinutesTextBox.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.autoInsertMinutesTextBox.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.autoInsertMinutesTextBox.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.autoInsertMinutesTextBox.Location = New System.Drawing.Point(150, 8)
        Me.autoInsertMinutesTextBox.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.autoInsertMinutesTextBox.MaxLength = 2
        Me.autoInsertMinutesTextBox.Name = "autoInsertMinutesTextBox"
        Me.autoInsertMinutesTextBox.Size = New System.Drawing.Size(24, 26)
        Me.autoInsertMinutesTextBox.TabIndex = 100
        '
        'autoInsertMinutesLabel
        '
        Me.autoInsertMinutesLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.autoInsertMinutesLabel.Location = New System.Drawing.Point(174, 8)
        Me.autoInsertMinutesLabel.Name = "autoInsertMinutesLabel"
        Me.autoInsertMinutesLabel.Size = New System.Drawing.Size(42, 26)
        Me.autoInsertMinutesLabel.TabIndex = 98
        Me.autoInsertMinutesLabel.Text = "mm"
        Me.autoInsertMinutesLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'autoInsertSecondsTextBox
        '
        Me.autoInsertSecondsTextBox.BackColor = System.Drawing.Color.White
        Me.autoInsertSecondsTextBox.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.autoInsertSecondsTextBox.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.autoInsertSecondsTextBox.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.autoInsertSecondsTextBox.Location = New System.Drawing.Point(216, 8)
        Me.autoInsertSecondsTextBox.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.autoInsertSecondsTextBox.MaxLength = 2
        Me.autoInsertSecondsTextBox.Name = "autoInsertSecondsTextBox"
        Me.autoInsertSecondsTextBox.Size = New System.Drawing.Size(24, 26)
        Me.autoInsertSecondsTextBox.TabIndex = 101
        '
        'ChaptersListView1
        '
        Me.ChaptersListView1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ChaptersListView1.Controller = Nothing
        Me.ChaptersListView1.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.ChaptersListView1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.ChaptersListView1.ListView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ChaptersListView1.ListView.CheckBoxes = True
        Me.ChaptersListView1.ListView.Dock = System.Windows.Forms.DockStyle.Fill
        Me.ChaptersListView1.ListView.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.ChaptersListView1.ListView.FullRowSelect = True
        Me.ChaptersListView1.ListView.GridLines = True
        Me.ChaptersListView1.ListView.LabelEdit = True
        Me.ChaptersListView1.ListView.Location = New System.Drawing.Point(0, 0)
        Me.ChaptersListView1.ListView.Name = "_listView"
        Me.ChaptersListView1.ListView.Size = New System.Drawing.Size(298, 371)
        Me.ChaptersListView1.ListView.TabIndex = 0
        Me.ChaptersListView1.ListView.UseCompatibleStateImageBehavior = False
        Me.ChaptersListView1.ListView.View = System.Windows.Forms.View.Details
        Me.ChaptersListView1.Location = New System.Drawing.Point(-1, -1)
        Me.ChaptersListView1.Name = "ChaptersListView1"
        Me.ChaptersListView1.Size = New System.Drawing.Size(298, 371)
        Me.ChaptersListView1.TabIndex = 1
        '
        'showBarCurrentTimeLabel
        '
        Me.showBarCurrentTimeLabel.AutoSize = True
        Me.showBarCurrentTimeLabel.BackColor = System.Drawing.Color.Transparent
        Me.showBarCurrentTimeLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.showBarCurrentTimeLabel.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.showBarCurrentTimeLabel.Location = New System.Drawing.Point(14, 493)
        Me.showBarCurrentTimeLabel.Name = "showBarCurrentTimeLabel"
        Me.showBarCurrentTimeLabel.Size = New System.Drawing.Size(0, 15)
        Me.showBarCurrentTimeLabel.TabIndex = 100
        Me.showBarCurrentTimeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'showBarBtn
        '
        Me.showBarBtn.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.showBarBtn.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.showBarBtn.BorderStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.showBarBtn.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.showBarBtn.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.showBarBtn.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.showBarBtn.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.showBarBtn.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.showBarBtn.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.showBarBtn.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.showBarBtn.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.showBarBtn.Location = New System.Drawing.Point(14, 461)
        Me.showBarBtn.Name = "showBarBtn"
        Me.showBarBtn.Size = New System.Drawing.Size(MINIMUM_BTN_DISTANCE, 32)
        Me.showBarBtn.TabIndex = 2
        Me.showBarBtn.UseVisualStyleBackColor = False
        '
        'showBarRightPictureBox
        '
        Me.showBarRightPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.showBarRightPictureBox.BackgroundImage = My.Resources.Resources.bluebar_right
        Me.showBarRightPictureBox.Location = New System.Drawing.Point(chapter_selection_RIGHT, showBar_TOP)
        Me.showBarRightPictureBox.Name = "showBarRightPictureBox"
        Me.showBarRightPictureBox.Size = New System.Drawing.Size(3, BAR_HEIGHT)
        Me.showBarRightPictureBox.TabIndex = 123
        Me.showBarRightPictureBox.TabStop = False
        '
        'showBarLeftPictureBox
        '
        Me.showBarLeftPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.showBarLeftPictureBox.BackgroundImage = My.Resources.Resources.bluebar_left
        Me.showBarLeftPictureBox.Location = New System.Drawing.Point(20, showBar_TOP)
        Me.showBarLeftPictureBox.Name = "showBarLeftPictureBox"
        Me.showBarLeftPictureBox.Size = New System.Drawing.Size(3, BAR_HEIGHT)
        Me.showBarLeftPictureBox.TabIndex = 122
        Me.showBarLeftPictureBox.TabStop = False
        '
        'lblSeparator
        '
        Me.lblSeparator.BackColor = System.Drawing.Color.Transparent
        Me.lblSeparator.Location = New System.Drawing.Point(11, 439)
        Me.lblSeparator.Name = "lblSeparator"
        Me.lblSeparator.Size = New System.Drawing.Size(535, 1)
        Me.lblSeparator.TabIndex = 121
        '
        'btnLeftPosition
        '
        Me.btnLeftPosition.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.btnLeftPosition.BorderColor = System.Drawing.Color.Empty
        Me.btnLeftPosition.BorderStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.btnLeftPosition.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnLeftPosition.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnLeftPosition.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.btnLeftPosition.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.btnLeftPosition.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnLeftPosition.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.btnLeftPosition.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.btnLeftPosition.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.btnLeftPosition.Location = New System.Drawing.Point(14, 365)
        Me.btnLeftPosition.Name = "btnLeftPosition"
        Me.btnLeftPosition.Size = New System.Drawing.Size(MINIMUM_BTN_DISTANCE, 32)
        Me.btnLeftPosition.TabIndex = 0
        Me.btnLeftPosition.UseVisualStyleBackColor = False
        '
        'btnRightPosition
        '
        Me.btnRightPosition.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.btnRightPosition.BorderColor = System.Drawing.Color.Empty
        Me.btnRightPosition.BorderStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.btnRightPosition.DefaultBorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnRightPosition.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnRightPosition.FlatAppearance.MouseDownBackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.btnRightPosition.FlatAppearance.MouseOverBackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.btnRightPosition.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnRightPosition.FocusedBorderColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.btnRightPosition.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.btnRightPosition.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.btnRightPosition.Location = New System.Drawing.Point(530, 365)
        Me.btnRightPosition.Name = "btnRightPosition"
        Me.btnRightPosition.Size = New System.Drawing.Size(MINIMUM_BTN_DISTANCE, 32)
        Me.btnRightPosition.TabIndex = 1
        Me.btnRightPosition.UseVisualStyleBackColor = False
        '
        'lblLeftCon4
        '
        Me.lblLeftCon4.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.lblLeftCon4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblLeftCon4.Location = New System.Drawing.Point(8, 514)
        Me.lblLeftCon4.Name = "lblLeftCon4"
        Me.lblLeftCon4.Size = New System.Drawing.Size(539, 1)
        Me.lblLeftCon4.TabIndex = 120
        '
        'orangebarPictureBox
        '
        Me.orangebarPictureBox.BackColor = System.Drawing.Color.Transparent
        Me.orangebarPictureBox.BackgroundImage = My.Resources.Resources.selection_strand
        Me.orangebarPictureBox.Location = New System.Drawing.Point(20, 365)
        Me.orangebarPictureBox.Name = "orangebarPictureBox"
        Me.orangebarPictureBox.Size = New System.Drawing.Size(515, 32)
        Me.orangebarPictureBox.TabIndex = 105
        Me.orangebarPictureBox.TabStop = False
        '
        'lblRightCon2
        '
        Me.lblRightCon2.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.lblRightCon2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblRightCon2.Location = New System.Drawing.Point(547, 436)
        Me.lblRightCon2.Name = "lblRightCon2"
        Me.lblRightCon2.Size = New System.Drawing.Size(1, 79)
        Me.lblRightCon2.TabIndex = 117
        '
        'lblLeftCon2
        '
        Me.lblLeftCon2.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.lblLeftCon2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblLeftCon2.Location = New System.Drawing.Point(8, 436)
        Me.lblLeftCon2.Name = "lblLeftCon2"
        Me.lblLeftCon2.Size = New System.Drawing.Size(1, 78)
        Me.lblLeftCon2.TabIndex = 115
        '
        'showBarEndTimeLabel
        '
        Me.showBarEndTimeLabel.AutoSize = True
        Me.showBarEndTimeLabel.BackColor = System.Drawing.Color.Transparent
        Me.showBarEndTimeLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.showBarEndTimeLabel.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.showBarEndTimeLabel.Location = New System.Drawing.Point(467, 443)
        Me.showBarEndTimeLabel.Name = "showBarEndTimeLabel"
        Me.showBarEndTimeLabel.Size = New System.Drawing.Size(0, 15)
        Me.showBarEndTimeLabel.TabIndex = 110
        Me.showBarEndTimeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'showBarStartTimeLabel
        '
        Me.showBarStartTimeLabel.AutoSize = True
        Me.showBarStartTimeLabel.BackColor = System.Drawing.Color.Transparent
        Me.showBarStartTimeLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.showBarStartTimeLabel.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.showBarStartTimeLabel.Location = New System.Drawing.Point(14, 443)
        Me.showBarStartTimeLabel.Name = "showBarStartTimeLabel"
        Me.showBarStartTimeLabel.Size = New System.Drawing.Size(0, 15)
        Me.showBarStartTimeLabel.TabIndex = 109
        Me.showBarStartTimeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblOrangeBarStartTime
        '
        Me.lblOrangeBarStartTime.AutoSize = True
        Me.lblOrangeBarStartTime.BackColor = System.Drawing.Color.Transparent
        Me.lblOrangeBarStartTime.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblOrangeBarStartTime.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.lblOrangeBarStartTime.ForeColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.lblOrangeBarStartTime.Location = New System.Drawing.Point(14, 400)
        Me.lblOrangeBarStartTime.Name = "lblOrangeBarStartTime"
        Me.lblOrangeBarStartTime.Size = New System.Drawing.Size(0, 15)
        Me.lblOrangeBarStartTime.TabIndex = 107
        Me.lblOrangeBarStartTime.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblRightCon1
        '
        Me.lblRightCon1.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.lblRightCon1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblRightCon1.Location = New System.Drawing.Point(535, 436)
        Me.lblRightCon1.Name = "lblRightCon1"
        Me.lblRightCon1.Size = New System.Drawing.Size(MINIMUM_BTN_DISTANCE, 1)
        Me.lblRightCon1.TabIndex = 116
        '
        'lblLeftCon1
        '
        Me.lblLeftCon1.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.lblLeftCon1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblLeftCon1.Location = New System.Drawing.Point(8, 436)
        Me.lblLeftCon1.Name = "lblLeftCon1"
        Me.lblLeftCon1.Size = New System.Drawing.Size(MINIMUM_BTN_DISTANCE, 1)
        Me.lblLeftCon1.TabIndex = 114
        '
        'lblRightCon3
        '
        Me.lblRightCon3.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.lblRightCon3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblRightCon3.Location = New System.Drawing.Point(535, 401)
        Me.lblRightCon3.Name = "lblRightCon3"
        Me.lblRightCon3.Size = New System.Drawing.Size(1, 35)
        Me.lblRightCon3.TabIndex = 119
        '
        'lblLeftCon3
        '
        Me.lblLeftCon3.BackColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.lblLeftCon3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.lblLeftCon3.Location = New System.Drawing.Point(20, 390)
        Me.lblLeftCon3.Name = "lblLeftCon3"
        Me.lblLeftCon3.Size = New System.Drawing.Size(1, 47)
        Me.lblLeftCon3.TabIndex = 118
        '
        'lblOrangeBarEndTimeLabel
        '
        Me.lblOrangeBarEndTimeLabel.AutoSize = True
        Me.lblOrangeBarEndTimeLabel.BackColor = System.Drawing.Color.Transparent
        Me.lblOrangeBarEndTimeLabel.Font = New System.Drawing.Font("Segoe UI", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.lblOrangeBarEndTimeLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.lblOrangeBarEndTimeLabel.Location = New System.Drawing.Point(467, 343)
        Me.lblOrangeBarEndTimeLabel.Name = "lblOrangeBarEndTimeLabel"
        Me.lblOrangeBarEndTimeLabel.Size = New System.Drawing.Size(0, 15)
        Me.lblOrangeBarEndTimeLabel.TabIndex = 106
        Me.lblOrangeBarEndTimeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pbDuration
        '
        Me.pbDuration.BackColor = System.Drawing.Color.White
        Me.pbDuration.BackgroundImage = My.Resources.Resources.two_timelines
        Me.pbDuration.Location = New System.Drawing.Point(0, 334)
        Me.pbDuration.Name = "pbDuration"
        Me.pbDuration.Size = New System.Drawing.Size(555, 181)
        Me.pbDuration.TabIndex = 103
        Me.pbDuration.TabStop = False
        '
        'pbEditCaption
        '
        Me.pbEditCaption.BackColor = System.Drawing.Color.Transparent
        Me.pbEditCaption.Location = New System.Drawing.Point(179, 350)
        Me.pbEditCaption.Name = "pbEditCaption"
        Me.pbEditCaption.Size = New System.Drawing.Size(163, 41)
        Me.pbEditCaption.TabIndex = 124
        Me.pbEditCaption.TabStop = False
        Me.pbEditCaption.Visible = False
        '
        'pnlPlayer
        '
        Me.pnlPlayer.BackColor = System.Drawing.Color.Transparent
        Me.pnlPlayer.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.pnlPlayer.BorderStyle2 = System.Windows.Forms.ButtonBorderStyle.Dotted
        Me.pnlPlayer.Controls.Add(Me.plPlayer)
        Me.pnlPlayer.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.pnlPlayer.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.pnlPlayer.Location = New System.Drawing.Point(15, 15)
        Me.pnlPlayer.Name = "pnlPlayer"
        Me.pnlPlayer.Size = New System.Drawing.Size(532, 313)
        Me.pnlPlayer.TabIndex = 96
        '
        'plPlayer
        '
        Me.plPlayer.BackColor = System.Drawing.SystemColors.Control
        Me.plPlayer.Location = New System.Drawing.Point(15, 15)
        Me.plPlayer.Name = "plPlayer"
        Me.plPlayer.Size = New System.Drawing.Size(502, 283)
        Me.plPlayer.TabIndex = 95
        '
        'cmbAudoPlaybackRate
        '
        Me.cmbAudoPlaybackRate.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.cmbAudoPlaybackRate.BorderStyle = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.cmbAudoPlaybackRate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.cmbAudoPlaybackRate.Items.AddRange(New Object() {"Minimum", "75", "85", "100", "125", "150", "Maximum"})
        Me.cmbAudoPlaybackRate.Location = New System.Drawing.Point(270, 613)
        Me.cmbAudoPlaybackRate.Name = "cmbAudoPlaybackRate"
        Me.cmbAudoPlaybackRate.Size = New System.Drawing.Size(49, 27)
        Me.cmbAudoPlaybackRate.TabIndex = 10
        Me.cmbAudoPlaybackRate.Text = "100"
        Me.cmbAudoPlaybackRate.Visible = False
        '
        'shortStrokeTimer
        '
        Me.shortStrokeTimer.Increment = 1
        Me.shortStrokeTimer.SynchronizingObject = Me
        '
        'ShowFinder
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 19)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(904, 648)
        Me.Controls.Add(Me.pnlBackground)
        Me.Controls.Add(Me.pbGoToTime)
        Me.Controls.Add(Me.pbInsertBreakPoint)
        Me.Controls.Add(Me.pbCancel)
        Me.Controls.Add(Me.pbOK)
        Me.Controls.Add(Me.txtBoxTimePoint)
        Me.Controls.Add(Me.lblAudioPlaybackRate)
        Me.Controls.Add(Me.cmbAudoPlaybackRate)
        Me.Controls.Add(Me.pbLogo)
        Me.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "ShowFinder"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia 24-7 Show Finder"
        CType(Me.greenbarTimer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.orangebarTimer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.fadeInTimer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlBackground.ResumeLayout(False)
        Me.pnlBackground.PerformLayout()
        Me.pnlVideoDetails.ResumeLayout(False)
        Me.DetailsTab.ResumeLayout(False)
        Me.VideoDetailsPage.ResumeLayout(False)
        Me.plShowDetails.ResumeLayout(False)
        Me.plShowDetails.PerformLayout()
        Me.ChaptersTabPage.ResumeLayout(False)
        Me.pnlListEdit.ResumeLayout(False)
        Me.pnlListEdit.PerformLayout()
        CType(Me.showBarRightPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.showBarLeftPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.orangebarPictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbDuration, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pbEditCaption, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlPlayer.ResumeLayout(False)
        CType(Me.shortStrokeTimer, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
