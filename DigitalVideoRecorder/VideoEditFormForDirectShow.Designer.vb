Partial Class VideoEditFormForDirectShow
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VideoEditFormForDirectShow))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ButtonInput = New System.Windows.Forms.Button
        Me.TextBoxInput = New System.Windows.Forms.TextBox
        Me.ButtonInsertSplit = New System.Windows.Forms.Button
        Me.LabelChapterMarkerBar = New System.Windows.Forms.Label
        Me.SplitTimesContextMenu = New System.Windows.Forms.ContextMenu
        Me.RenameMenuItem = New System.Windows.Forms.MenuItem
        Me.AutoSegMenuItem = New System.Windows.Forms.MenuItem
        Me.MergeMenuItem = New System.Windows.Forms.MenuItem
        Me.ButtonDeleteSplit = New System.Windows.Forms.Button
        Me.ButtonSaveChapters = New System.Windows.Forms.Button
        Me.ButtonAutoSplit = New System.Windows.Forms.Button
        Me.GroupBoxVideoInfo = New System.Windows.Forms.GroupBox
        Me.LabelCurrentChapNameValue = New System.Windows.Forms.Label
        Me.LabelCurrentChapName = New System.Windows.Forms.Label
        Me.LabelTotalTimeValue = New System.Windows.Forms.Label
        Me.LabelTotalTime = New System.Windows.Forms.Label
        Me.LabelVideoCurFrameValue = New System.Windows.Forms.Label
        Me.LabelVideoCurTimeValue = New System.Windows.Forms.Label
        Me.LabelVideoCurFrame = New System.Windows.Forms.Label
        Me.LabelVideoCurTime = New System.Windows.Forms.Label
        Me.ButtonSwitch = New System.Windows.Forms.Button
        Me.TimerKeysPressed = New System.Windows.Forms.Timer(Me.components)
        Me.grpVideoPreview = New System.Windows.Forms.GroupBox
        Me.moveNumericUpDown = New System.Windows.Forms.NumericUpDown
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label12 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.totalSecondLabel = New System.Windows.Forms.Label
        Me.totalMinuteLabel = New System.Windows.Forms.Label
        Me.totalHourLabel = New System.Windows.Forms.Label
        Me.currentSecondLabel = New System.Windows.Forms.Label
        Me.currentMinuteLabel = New System.Windows.Forms.Label
        Me.currentHourLabel = New System.Windows.Forms.Label
        Me.stateToggleButton = New System.Windows.Forms.Button
        Me.ChapterLabelLastFrame = New System.Windows.Forms.Label
        Me.ChapterLabelFirstFrame = New System.Windows.Forms.Label
        Me.chapterCurrentPosButton = New System.Windows.Forms.Button
        Me.currentPosButton = New System.Windows.Forms.Button
        Me.PlayerPanel = New DigitalVideoRecorder.PreviewPanel
        Me.skipBack5Button = New System.Windows.Forms.Button
        Me.skipForward5Button = New System.Windows.Forms.Button
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.skipToButton = New System.Windows.Forms.Button
        Me.skipToSecondTextBox = New System.Windows.Forms.TextBox
        Me.skipToMinuteTextBox = New System.Windows.Forms.TextBox
        Me.skipToHourTextBox = New System.Windows.Forms.TextBox
        Me.LabelFirstFrame = New System.Windows.Forms.Label
        Me.LabelLastFrame = New System.Windows.Forms.Label
        Me.LabelCurrentFrameFill = New System.Windows.Forms.Label
        Me.ChapterLabelCurrentFrameFill = New System.Windows.Forms.Label
        Me.grpChapterSummary = New System.Windows.Forms.GroupBox
        Me.pnlListEdit = New System.Windows.Forms.FlowLayoutPanel
        Me.pnlAutoSegment = New System.Windows.Forms.Panel
        Me.autoInsertMinutesTextBox = New System.Windows.Forms.TextBox
        Me.autoInsertMinutesLabel = New System.Windows.Forms.Label
        Me.autoInsertSecondsTextBox = New System.Windows.Forms.TextBox
        Me.autoInsertSecondsLabel = New System.Windows.Forms.Label
        Me.pnlMerge = New System.Windows.Forms.Panel
        Me.ListViewChapterSplitTimes = New DigitalVideoRecorder.ChapterSplitTimesListView
        Me.chapterNameColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.startFrameColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.endFrameColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.startTimeColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.endTimeColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.subtitlesColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.updatePlayerPositionTimer = New System.Windows.Forms.Timer(Me.components)
        Me.txtTitle = New System.Windows.Forms.TextBox
        Me.lblTitle = New System.Windows.Forms.Label
        Me.btnCancel = New System.Windows.Forms.Button
        Me.updateSliderPositionTimer = New System.Windows.Forms.Timer(Me.components)
        Me.navigateIconImageList = New System.Windows.Forms.ImageList(Me.components)
        Me.fadeInTimer = New System.Windows.Forms.Timer(Me.components)
        Me.grpVideoSummary = New System.Windows.Forms.GroupBox
        Me.txtCreator = New System.Windows.Forms.TextBox
        Me.lblCreator = New System.Windows.Forms.Label
        Me.txtProductionYear = New System.Windows.Forms.TextBox
        Me.lblProductionYear = New System.Windows.Forms.Label
        Me.txtBroadcastDate = New System.Windows.Forms.TextBox
        Me.lblBroadcastDate = New System.Windows.Forms.Label
        Me.txtChannel = New System.Windows.Forms.TextBox
        Me.lblChannel = New System.Windows.Forms.Label
        Me.cmbRating = New System.Windows.Forms.ComboBox
        Me.lblRating = New System.Windows.Forms.Label
        Me.txtDescription = New System.Windows.Forms.TextBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.txtSeries = New System.Windows.Forms.TextBox
        Me.lblSeries = New System.Windows.Forms.Label
        Me.mncBroadcastDate = New System.Windows.Forms.MonthCalendar
        Me.GroupBox1.SuspendLayout()
        Me.GroupBoxVideoInfo.SuspendLayout()
        Me.grpVideoPreview.SuspendLayout()
        CType(Me.moveNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpChapterSummary.SuspendLayout()
        Me.pnlListEdit.SuspendLayout()
        Me.pnlAutoSegment.SuspendLayout()
        Me.pnlMerge.SuspendLayout()
        Me.grpVideoSummary.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.ButtonInput)
        Me.GroupBox1.Controls.Add(Me.TextBoxInput)
        Me.GroupBox1.Location = New System.Drawing.Point(8, -72)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(440, 72)
        Me.GroupBox1.TabIndex = 0
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Input Video File"
        Me.GroupBox1.Visible = False
        '
        'ButtonInput
        '
        Me.ButtonInput.Enabled = False
        Me.ButtonInput.Location = New System.Drawing.Point(336, 28)
        Me.ButtonInput.Name = "ButtonInput"
        Me.ButtonInput.Size = New System.Drawing.Size(96, 20)
        Me.ButtonInput.TabIndex = 1
        Me.ButtonInput.TabStop = False
        Me.ButtonInput.Text = "Load Movie..."
        '
        'TextBoxInput
        '
        Me.TextBoxInput.Enabled = False
        Me.TextBoxInput.Location = New System.Drawing.Point(16, 28)
        Me.TextBoxInput.Name = "TextBoxInput"
        Me.TextBoxInput.ReadOnly = True
        Me.TextBoxInput.Size = New System.Drawing.Size(312, 20)
        Me.TextBoxInput.TabIndex = 0
        Me.TextBoxInput.TabStop = False
        '
        'ButtonInsertSplit
        '
        Me.ButtonInsertSplit.Enabled = False
        Me.ButtonInsertSplit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonInsertSplit.Location = New System.Drawing.Point(320, 417)
        Me.ButtonInsertSplit.Name = "ButtonInsertSplit"
        Me.ButtonInsertSplit.Size = New System.Drawing.Size(120, 23)
        Me.ButtonInsertSplit.TabIndex = 4
        Me.ButtonInsertSplit.Text = "Insert a Chapter Break"
        '
        'LabelChapterMarkerBar
        '
        Me.LabelChapterMarkerBar.BackColor = System.Drawing.Color.Black
        Me.LabelChapterMarkerBar.Location = New System.Drawing.Point(200, 264)
        Me.LabelChapterMarkerBar.Name = "LabelChapterMarkerBar"
        Me.LabelChapterMarkerBar.Size = New System.Drawing.Size(100, 23)
        Me.LabelChapterMarkerBar.TabIndex = 19
        '
        'SplitTimesContextMenu
        '
        Me.SplitTimesContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.RenameMenuItem, Me.AutoSegMenuItem, Me.MergeMenuItem})
        '
        'RenameMenuItem
        '
        Me.RenameMenuItem.Index = 0
        Me.RenameMenuItem.Text = "&Rename"
        '
        'AutoSegMenuItem
        '
        Me.AutoSegMenuItem.Index = 1
        Me.AutoSegMenuItem.Text = "Auto &Segment Chapter"
        '
        'MergeMenuItem
        '
        Me.MergeMenuItem.Index = 2
        Me.MergeMenuItem.Text = "&Merge Chapters"
        '
        'ButtonDeleteSplit
        '
        Me.ButtonDeleteSplit.Enabled = False
        Me.ButtonDeleteSplit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonDeleteSplit.Location = New System.Drawing.Point(0, 0)
        Me.ButtonDeleteSplit.Name = "ButtonDeleteSplit"
        Me.ButtonDeleteSplit.Size = New System.Drawing.Size(104, 23)
        Me.ButtonDeleteSplit.TabIndex = 4
        Me.ButtonDeleteSplit.Text = "Merge Chapters"
        '
        'ButtonSaveChapters
        '
        Me.ButtonSaveChapters.Enabled = False
        Me.ButtonSaveChapters.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonSaveChapters.Location = New System.Drawing.Point(680, 518)
        Me.ButtonSaveChapters.Name = "ButtonSaveChapters"
        Me.ButtonSaveChapters.Size = New System.Drawing.Size(112, 23)
        Me.ButtonSaveChapters.TabIndex = 5
        Me.ButtonSaveChapters.Text = "OK"
        '
        'ButtonAutoSplit
        '
        Me.ButtonAutoSplit.Enabled = False
        Me.ButtonAutoSplit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAutoSplit.Location = New System.Drawing.Point(0, 0)
        Me.ButtonAutoSplit.Name = "ButtonAutoSplit"
        Me.ButtonAutoSplit.Size = New System.Drawing.Size(112, 23)
        Me.ButtonAutoSplit.TabIndex = 1
        Me.ButtonAutoSplit.Text = "Auto Segment Into:"
        '
        'GroupBoxVideoInfo
        '
        Me.GroupBoxVideoInfo.Controls.Add(Me.LabelCurrentChapNameValue)
        Me.GroupBoxVideoInfo.Controls.Add(Me.LabelCurrentChapName)
        Me.GroupBoxVideoInfo.Controls.Add(Me.LabelTotalTimeValue)
        Me.GroupBoxVideoInfo.Controls.Add(Me.LabelTotalTime)
        Me.GroupBoxVideoInfo.Controls.Add(Me.LabelVideoCurFrameValue)
        Me.GroupBoxVideoInfo.Controls.Add(Me.LabelVideoCurTimeValue)
        Me.GroupBoxVideoInfo.Controls.Add(Me.LabelVideoCurFrame)
        Me.GroupBoxVideoInfo.Controls.Add(Me.LabelVideoCurTime)
        Me.GroupBoxVideoInfo.Location = New System.Drawing.Point(456, -72)
        Me.GroupBoxVideoInfo.Name = "GroupBoxVideoInfo"
        Me.GroupBoxVideoInfo.Size = New System.Drawing.Size(200, 72)
        Me.GroupBoxVideoInfo.TabIndex = 14
        Me.GroupBoxVideoInfo.TabStop = False
        Me.GroupBoxVideoInfo.Text = "Video Information"
        Me.GroupBoxVideoInfo.Visible = False
        '
        'LabelCurrentChapNameValue
        '
        Me.LabelCurrentChapNameValue.BackColor = System.Drawing.SystemColors.Control
        Me.LabelCurrentChapNameValue.Location = New System.Drawing.Point(200, 38)
        Me.LabelCurrentChapNameValue.Name = "LabelCurrentChapNameValue"
        Me.LabelCurrentChapNameValue.Size = New System.Drawing.Size(160, 26)
        Me.LabelCurrentChapNameValue.TabIndex = 16
        Me.LabelCurrentChapNameValue.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelCurrentChapName
        '
        Me.LabelCurrentChapName.BackColor = System.Drawing.SystemColors.Control
        Me.LabelCurrentChapName.Location = New System.Drawing.Point(208, 16)
        Me.LabelCurrentChapName.Name = "LabelCurrentChapName"
        Me.LabelCurrentChapName.Size = New System.Drawing.Size(128, 16)
        Me.LabelCurrentChapName.TabIndex = 15
        Me.LabelCurrentChapName.Text = "Current Chapter Name:"
        Me.LabelCurrentChapName.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LabelTotalTimeValue
        '
        Me.LabelTotalTimeValue.BackColor = System.Drawing.SystemColors.Control
        Me.LabelTotalTimeValue.Location = New System.Drawing.Point(104, 48)
        Me.LabelTotalTimeValue.Name = "LabelTotalTimeValue"
        Me.LabelTotalTimeValue.Size = New System.Drawing.Size(88, 16)
        Me.LabelTotalTimeValue.TabIndex = 14
        '
        'LabelTotalTime
        '
        Me.LabelTotalTime.BackColor = System.Drawing.SystemColors.Control
        Me.LabelTotalTime.Location = New System.Drawing.Point(8, 48)
        Me.LabelTotalTime.Name = "LabelTotalTime"
        Me.LabelTotalTime.Size = New System.Drawing.Size(88, 16)
        Me.LabelTotalTime.TabIndex = 13
        Me.LabelTotalTime.Text = "Movie Duration:"
        Me.LabelTotalTime.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LabelVideoCurFrameValue
        '
        Me.LabelVideoCurFrameValue.BackColor = System.Drawing.SystemColors.Control
        Me.LabelVideoCurFrameValue.Location = New System.Drawing.Point(104, 32)
        Me.LabelVideoCurFrameValue.Name = "LabelVideoCurFrameValue"
        Me.LabelVideoCurFrameValue.Size = New System.Drawing.Size(88, 16)
        Me.LabelVideoCurFrameValue.TabIndex = 12
        '
        'LabelVideoCurTimeValue
        '
        Me.LabelVideoCurTimeValue.BackColor = System.Drawing.SystemColors.Control
        Me.LabelVideoCurTimeValue.Location = New System.Drawing.Point(104, 16)
        Me.LabelVideoCurTimeValue.Name = "LabelVideoCurTimeValue"
        Me.LabelVideoCurTimeValue.Size = New System.Drawing.Size(88, 16)
        Me.LabelVideoCurTimeValue.TabIndex = 11
        '
        'LabelVideoCurFrame
        '
        Me.LabelVideoCurFrame.BackColor = System.Drawing.SystemColors.Control
        Me.LabelVideoCurFrame.Location = New System.Drawing.Point(8, 32)
        Me.LabelVideoCurFrame.Name = "LabelVideoCurFrame"
        Me.LabelVideoCurFrame.Size = New System.Drawing.Size(88, 16)
        Me.LabelVideoCurFrame.TabIndex = 9
        Me.LabelVideoCurFrame.Text = "Current Frame:"
        Me.LabelVideoCurFrame.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'LabelVideoCurTime
        '
        Me.LabelVideoCurTime.BackColor = System.Drawing.SystemColors.Control
        Me.LabelVideoCurTime.Location = New System.Drawing.Point(8, 16)
        Me.LabelVideoCurTime.Name = "LabelVideoCurTime"
        Me.LabelVideoCurTime.Size = New System.Drawing.Size(88, 16)
        Me.LabelVideoCurTime.TabIndex = 8
        Me.LabelVideoCurTime.Text = "Current Time:"
        Me.LabelVideoCurTime.TextAlign = System.Drawing.ContentAlignment.TopRight
        '
        'ButtonSwitch
        '
        Me.ButtonSwitch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSwitch.Location = New System.Drawing.Point(760, -64)
        Me.ButtonSwitch.Name = "ButtonSwitch"
        Me.ButtonSwitch.Size = New System.Drawing.Size(152, 64)
        Me.ButtonSwitch.TabIndex = 2
        Me.ButtonSwitch.TabStop = False
        Me.ButtonSwitch.Text = "Switch To Basic Mode"
        Me.ButtonSwitch.Visible = False
        '
        'TimerKeysPressed
        '
        Me.TimerKeysPressed.Interval = 400
        '
        'grpVideoPreview
        '
        Me.grpVideoPreview.BackColor = System.Drawing.SystemColors.Control
        Me.grpVideoPreview.Controls.Add(Me.moveNumericUpDown)
        Me.grpVideoPreview.Controls.Add(Me.Label6)
        Me.grpVideoPreview.Controls.Add(Me.Label5)
        Me.grpVideoPreview.Controls.Add(Me.Label3)
        Me.grpVideoPreview.Controls.Add(Me.Label14)
        Me.grpVideoPreview.Controls.Add(Me.Label12)
        Me.grpVideoPreview.Controls.Add(Me.Label11)
        Me.grpVideoPreview.Controls.Add(Me.totalSecondLabel)
        Me.grpVideoPreview.Controls.Add(Me.totalMinuteLabel)
        Me.grpVideoPreview.Controls.Add(Me.totalHourLabel)
        Me.grpVideoPreview.Controls.Add(Me.currentSecondLabel)
        Me.grpVideoPreview.Controls.Add(Me.currentMinuteLabel)
        Me.grpVideoPreview.Controls.Add(Me.currentHourLabel)
        Me.grpVideoPreview.Controls.Add(Me.stateToggleButton)
        Me.grpVideoPreview.Controls.Add(Me.ChapterLabelLastFrame)
        Me.grpVideoPreview.Controls.Add(Me.ChapterLabelFirstFrame)
        Me.grpVideoPreview.Controls.Add(Me.chapterCurrentPosButton)
        Me.grpVideoPreview.Controls.Add(Me.currentPosButton)
        Me.grpVideoPreview.Controls.Add(Me.PlayerPanel)
        Me.grpVideoPreview.Controls.Add(Me.skipBack5Button)
        Me.grpVideoPreview.Controls.Add(Me.skipForward5Button)
        Me.grpVideoPreview.Controls.Add(Me.Label4)
        Me.grpVideoPreview.Controls.Add(Me.Label10)
        Me.grpVideoPreview.Controls.Add(Me.Label2)
        Me.grpVideoPreview.Controls.Add(Me.Label1)
        Me.grpVideoPreview.Controls.Add(Me.skipToButton)
        Me.grpVideoPreview.Controls.Add(Me.skipToSecondTextBox)
        Me.grpVideoPreview.Controls.Add(Me.skipToMinuteTextBox)
        Me.grpVideoPreview.Controls.Add(Me.skipToHourTextBox)
        Me.grpVideoPreview.Controls.Add(Me.LabelFirstFrame)
        Me.grpVideoPreview.Controls.Add(Me.LabelLastFrame)
        Me.grpVideoPreview.Controls.Add(Me.ButtonInsertSplit)
        Me.grpVideoPreview.Controls.Add(Me.LabelChapterMarkerBar)
        Me.grpVideoPreview.Controls.Add(Me.LabelCurrentFrameFill)
        Me.grpVideoPreview.Controls.Add(Me.ChapterLabelCurrentFrameFill)
        Me.grpVideoPreview.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpVideoPreview.Location = New System.Drawing.Point(456, 12)
        Me.grpVideoPreview.Name = "grpVideoPreview"
        Me.grpVideoPreview.Size = New System.Drawing.Size(456, 495)
        Me.grpVideoPreview.TabIndex = 1
        Me.grpVideoPreview.TabStop = False
        Me.grpVideoPreview.Text = "Video Preview"
        '
        'moveNumericUpDown
        '
        Me.moveNumericUpDown.Location = New System.Drawing.Point(208, 451)
        Me.moveNumericUpDown.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.moveNumericUpDown.Name = "moveNumericUpDown"
        Me.moveNumericUpDown.Size = New System.Drawing.Size(40, 20)
        Me.moveNumericUpDown.TabIndex = 6
        Me.moveNumericUpDown.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(120, 425)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(16, 16)
        Me.Label6.TabIndex = 41
        Me.Label6.Text = "m"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(152, 449)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(8, 16)
        Me.Label5.TabIndex = 40
        Me.Label5.Text = "s"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(152, 425)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(8, 16)
        Me.Label3.TabIndex = 39
        Me.Label3.Text = "s"
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(120, 449)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(16, 16)
        Me.Label14.TabIndex = 38
        Me.Label14.Text = "m"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(88, 449)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(16, 16)
        Me.Label12.TabIndex = 36
        Me.Label12.Text = "h"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(88, 425)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(16, 16)
        Me.Label11.TabIndex = 35
        Me.Label11.Text = "h"
        '
        'totalSecondLabel
        '
        Me.totalSecondLabel.Location = New System.Drawing.Point(136, 449)
        Me.totalSecondLabel.Name = "totalSecondLabel"
        Me.totalSecondLabel.Size = New System.Drawing.Size(24, 16)
        Me.totalSecondLabel.TabIndex = 32
        Me.totalSecondLabel.Text = "00"
        '
        'totalMinuteLabel
        '
        Me.totalMinuteLabel.Location = New System.Drawing.Point(104, 449)
        Me.totalMinuteLabel.Name = "totalMinuteLabel"
        Me.totalMinuteLabel.Size = New System.Drawing.Size(24, 16)
        Me.totalMinuteLabel.TabIndex = 31
        Me.totalMinuteLabel.Text = "00"
        '
        'totalHourLabel
        '
        Me.totalHourLabel.Location = New System.Drawing.Point(72, 449)
        Me.totalHourLabel.Name = "totalHourLabel"
        Me.totalHourLabel.Size = New System.Drawing.Size(24, 16)
        Me.totalHourLabel.TabIndex = 30
        Me.totalHourLabel.Text = "00"
        '
        'currentSecondLabel
        '
        Me.currentSecondLabel.Location = New System.Drawing.Point(136, 425)
        Me.currentSecondLabel.Name = "currentSecondLabel"
        Me.currentSecondLabel.Size = New System.Drawing.Size(24, 16)
        Me.currentSecondLabel.TabIndex = 29
        Me.currentSecondLabel.Text = "00"
        '
        'currentMinuteLabel
        '
        Me.currentMinuteLabel.Location = New System.Drawing.Point(104, 425)
        Me.currentMinuteLabel.Name = "currentMinuteLabel"
        Me.currentMinuteLabel.Size = New System.Drawing.Size(24, 16)
        Me.currentMinuteLabel.TabIndex = 28
        Me.currentMinuteLabel.Text = "00"
        '
        'currentHourLabel
        '
        Me.currentHourLabel.Location = New System.Drawing.Point(72, 425)
        Me.currentHourLabel.Name = "currentHourLabel"
        Me.currentHourLabel.Size = New System.Drawing.Size(24, 16)
        Me.currentHourLabel.TabIndex = 26
        Me.currentHourLabel.Text = "00"
        '
        'stateToggleButton
        '
        Me.stateToggleButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.stateToggleButton.Location = New System.Drawing.Point(228, 417)
        Me.stateToggleButton.Name = "stateToggleButton"
        Me.stateToggleButton.Size = New System.Drawing.Size(72, 23)
        Me.stateToggleButton.TabIndex = 3
        Me.stateToggleButton.Text = "Pause"
        '
        'ChapterLabelLastFrame
        '
        Me.ChapterLabelLastFrame.BackColor = System.Drawing.SystemColors.Window
        Me.ChapterLabelLastFrame.Image = CType(resources.GetObject("ChapterLabelLastFrame.Image"), System.Drawing.Image)
        Me.ChapterLabelLastFrame.Location = New System.Drawing.Point(436, 362)
        Me.ChapterLabelLastFrame.Name = "ChapterLabelLastFrame"
        Me.ChapterLabelLastFrame.Size = New System.Drawing.Size(1, 20)
        Me.ChapterLabelLastFrame.TabIndex = 50
        '
        'ChapterLabelFirstFrame
        '
        Me.ChapterLabelFirstFrame.BackColor = System.Drawing.SystemColors.Window
        Me.ChapterLabelFirstFrame.Image = CType(resources.GetObject("ChapterLabelFirstFrame.Image"), System.Drawing.Image)
        Me.ChapterLabelFirstFrame.Location = New System.Drawing.Point(20, 362)
        Me.ChapterLabelFirstFrame.Name = "ChapterLabelFirstFrame"
        Me.ChapterLabelFirstFrame.Size = New System.Drawing.Size(1, 20)
        Me.ChapterLabelFirstFrame.TabIndex = 49
        '
        'chapterCurrentPosButton
        '
        Me.chapterCurrentPosButton.Image = CType(resources.GetObject("chapterCurrentPosButton.Image"), System.Drawing.Image)
        Me.chapterCurrentPosButton.Location = New System.Drawing.Point(16, 360)
        Me.chapterCurrentPosButton.Name = "chapterCurrentPosButton"
        Me.chapterCurrentPosButton.Size = New System.Drawing.Size(8, 24)
        Me.chapterCurrentPosButton.TabIndex = 2
        '
        'currentPosButton
        '
        Me.currentPosButton.Image = CType(resources.GetObject("currentPosButton.Image"), System.Drawing.Image)
        Me.currentPosButton.Location = New System.Drawing.Point(16, 328)
        Me.currentPosButton.Name = "currentPosButton"
        Me.currentPosButton.Size = New System.Drawing.Size(8, 24)
        Me.currentPosButton.TabIndex = 1
        '
        'PlayerPanel
        '
        Me.PlayerPanel.BackColor = System.Drawing.Color.Transparent
        Me.PlayerPanel.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.PlayerPanel.Location = New System.Drawing.Point(16, 16)
        Me.PlayerPanel.Name = "PlayerPanel"
        Me.PlayerPanel.Size = New System.Drawing.Size(424, 296)
        Me.PlayerPanel.TabIndex = 45
        '
        'skipBack5Button
        '
        Me.skipBack5Button.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.skipBack5Button.Location = New System.Drawing.Point(184, 449)
        Me.skipBack5Button.Name = "skipBack5Button"
        Me.skipBack5Button.Size = New System.Drawing.Size(24, 23)
        Me.skipBack5Button.TabIndex = 5
        Me.skipBack5Button.Text = "-"
        '
        'skipForward5Button
        '
        Me.skipForward5Button.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.skipForward5Button.Location = New System.Drawing.Point(248, 449)
        Me.skipForward5Button.Name = "skipForward5Button"
        Me.skipForward5Button.Size = New System.Drawing.Size(24, 23)
        Me.skipForward5Button.TabIndex = 7
        Me.skipForward5Button.Text = "+"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 449)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 16)
        Me.Label4.TabIndex = 34
        Me.Label4.Text = "Duration:"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(16, 425)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(56, 16)
        Me.Label10.TabIndex = 33
        Me.Label10.Text = "Position:"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(408, 449)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(8, 20)
        Me.Label2.TabIndex = 25
        Me.Label2.Text = ":"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(376, 449)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(8, 20)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = ":"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'skipToButton
        '
        Me.skipToButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.skipToButton.Location = New System.Drawing.Point(288, 449)
        Me.skipToButton.Name = "skipToButton"
        Me.skipToButton.Size = New System.Drawing.Size(58, 23)
        Me.skipToButton.TabIndex = 8
        Me.skipToButton.Text = "Move To:"
        '
        'skipToSecondTextBox
        '
        Me.skipToSecondTextBox.Location = New System.Drawing.Point(416, 449)
        Me.skipToSecondTextBox.Name = "skipToSecondTextBox"
        Me.skipToSecondTextBox.Size = New System.Drawing.Size(24, 20)
        Me.skipToSecondTextBox.TabIndex = 11
        Me.skipToSecondTextBox.Text = "0"
        '
        'skipToMinuteTextBox
        '
        Me.skipToMinuteTextBox.Location = New System.Drawing.Point(384, 449)
        Me.skipToMinuteTextBox.Name = "skipToMinuteTextBox"
        Me.skipToMinuteTextBox.Size = New System.Drawing.Size(24, 20)
        Me.skipToMinuteTextBox.TabIndex = 10
        Me.skipToMinuteTextBox.Text = "0"
        '
        'skipToHourTextBox
        '
        Me.skipToHourTextBox.Location = New System.Drawing.Point(352, 449)
        Me.skipToHourTextBox.Name = "skipToHourTextBox"
        Me.skipToHourTextBox.Size = New System.Drawing.Size(24, 20)
        Me.skipToHourTextBox.TabIndex = 9
        Me.skipToHourTextBox.Text = "0"
        '
        'LabelFirstFrame
        '
        Me.LabelFirstFrame.BackColor = System.Drawing.SystemColors.Window
        Me.LabelFirstFrame.Image = CType(resources.GetObject("LabelFirstFrame.Image"), System.Drawing.Image)
        Me.LabelFirstFrame.Location = New System.Drawing.Point(20, 330)
        Me.LabelFirstFrame.Name = "LabelFirstFrame"
        Me.LabelFirstFrame.Size = New System.Drawing.Size(1, 20)
        Me.LabelFirstFrame.TabIndex = 15
        '
        'LabelLastFrame
        '
        Me.LabelLastFrame.BackColor = System.Drawing.SystemColors.Window
        Me.LabelLastFrame.Image = CType(resources.GetObject("LabelLastFrame.Image"), System.Drawing.Image)
        Me.LabelLastFrame.Location = New System.Drawing.Point(436, 330)
        Me.LabelLastFrame.Name = "LabelLastFrame"
        Me.LabelLastFrame.Size = New System.Drawing.Size(1, 20)
        Me.LabelLastFrame.TabIndex = 16
        '
        'LabelCurrentFrameFill
        '
        Me.LabelCurrentFrameFill.BackColor = System.Drawing.SystemColors.Window
        Me.LabelCurrentFrameFill.Image = CType(resources.GetObject("LabelCurrentFrameFill.Image"), System.Drawing.Image)
        Me.LabelCurrentFrameFill.Location = New System.Drawing.Point(20, 332)
        Me.LabelCurrentFrameFill.Name = "LabelCurrentFrameFill"
        Me.LabelCurrentFrameFill.Size = New System.Drawing.Size(416, 16)
        Me.LabelCurrentFrameFill.TabIndex = 51
        Me.LabelCurrentFrameFill.Text = "Entire Video"
        Me.LabelCurrentFrameFill.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ChapterLabelCurrentFrameFill
        '
        Me.ChapterLabelCurrentFrameFill.BackColor = System.Drawing.SystemColors.Window
        Me.ChapterLabelCurrentFrameFill.Image = CType(resources.GetObject("ChapterLabelCurrentFrameFill.Image"), System.Drawing.Image)
        Me.ChapterLabelCurrentFrameFill.Location = New System.Drawing.Point(20, 364)
        Me.ChapterLabelCurrentFrameFill.Name = "ChapterLabelCurrentFrameFill"
        Me.ChapterLabelCurrentFrameFill.Size = New System.Drawing.Size(416, 16)
        Me.ChapterLabelCurrentFrameFill.TabIndex = 52
        Me.ChapterLabelCurrentFrameFill.Text = "Current Chapter"
        Me.ChapterLabelCurrentFrameFill.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'grpChapterSummary
        '
        Me.grpChapterSummary.Controls.Add(Me.pnlListEdit)
        Me.grpChapterSummary.Controls.Add(Me.ListViewChapterSplitTimes)
        Me.grpChapterSummary.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.grpChapterSummary.Location = New System.Drawing.Point(10, 308)
        Me.grpChapterSummary.Name = "grpChapterSummary"
        Me.grpChapterSummary.Size = New System.Drawing.Size(440, 240)
        Me.grpChapterSummary.TabIndex = 2
        Me.grpChapterSummary.TabStop = False
        Me.grpChapterSummary.Text = "Video Chapter Details"
        '
        'pnlListEdit
        '
        Me.pnlListEdit.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlListEdit.Controls.Add(Me.pnlAutoSegment)
        Me.pnlListEdit.Controls.Add(Me.pnlMerge)
        Me.pnlListEdit.Location = New System.Drawing.Point(4, 204)
        Me.pnlListEdit.Name = "pnlListEdit"
        Me.pnlListEdit.Size = New System.Drawing.Size(424, 28)
        Me.pnlListEdit.TabIndex = 0
        '
        'pnlAutoSegment
        '
        Me.pnlAutoSegment.Controls.Add(Me.ButtonAutoSplit)
        Me.pnlAutoSegment.Controls.Add(Me.autoInsertMinutesTextBox)
        Me.pnlAutoSegment.Controls.Add(Me.autoInsertMinutesLabel)
        Me.pnlAutoSegment.Controls.Add(Me.autoInsertSecondsTextBox)
        Me.pnlAutoSegment.Controls.Add(Me.autoInsertSecondsLabel)
        Me.pnlAutoSegment.Location = New System.Drawing.Point(3, 3)
        Me.pnlAutoSegment.Name = "pnlAutoSegment"
        Me.pnlAutoSegment.Size = New System.Drawing.Size(200, 23)
        Me.pnlAutoSegment.TabIndex = 0
        '
        'autoInsertMinutesTextBox
        '
        Me.autoInsertMinutesTextBox.Location = New System.Drawing.Point(120, 0)
        Me.autoInsertMinutesTextBox.MaxLength = 2
        Me.autoInsertMinutesTextBox.Name = "autoInsertMinutesTextBox"
        Me.autoInsertMinutesTextBox.Size = New System.Drawing.Size(24, 20)
        Me.autoInsertMinutesTextBox.TabIndex = 2
        Me.autoInsertMinutesTextBox.Text = "5"
        Me.autoInsertMinutesTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'autoInsertMinutesLabel
        '
        Me.autoInsertMinutesLabel.Location = New System.Drawing.Point(144, 0)
        Me.autoInsertMinutesLabel.Name = "autoInsertMinutesLabel"
        Me.autoInsertMinutesLabel.Size = New System.Drawing.Size(16, 20)
        Me.autoInsertMinutesLabel.TabIndex = 12
        Me.autoInsertMinutesLabel.Text = "m"
        Me.autoInsertMinutesLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'autoInsertSecondsTextBox
        '
        Me.autoInsertSecondsTextBox.Location = New System.Drawing.Point(160, 0)
        Me.autoInsertSecondsTextBox.MaxLength = 2
        Me.autoInsertSecondsTextBox.Name = "autoInsertSecondsTextBox"
        Me.autoInsertSecondsTextBox.Size = New System.Drawing.Size(24, 20)
        Me.autoInsertSecondsTextBox.TabIndex = 3
        Me.autoInsertSecondsTextBox.Text = "00"
        '
        'autoInsertSecondsLabel
        '
        Me.autoInsertSecondsLabel.Location = New System.Drawing.Point(184, 0)
        Me.autoInsertSecondsLabel.Name = "autoInsertSecondsLabel"
        Me.autoInsertSecondsLabel.Size = New System.Drawing.Size(16, 20)
        Me.autoInsertSecondsLabel.TabIndex = 13
        Me.autoInsertSecondsLabel.Text = "s"
        Me.autoInsertSecondsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'pnlMerge
        '
        Me.pnlMerge.Controls.Add(Me.ButtonDeleteSplit)
        Me.pnlMerge.Location = New System.Drawing.Point(209, 3)
        Me.pnlMerge.Name = "pnlMerge"
        Me.pnlMerge.Size = New System.Drawing.Size(104, 23)
        Me.pnlMerge.TabIndex = 1
        '
        'ListViewChapterSplitTimes
        '
        Me.ListViewChapterSplitTimes.BackColor = System.Drawing.Color.White
        Me.ListViewChapterSplitTimes.CheckBoxes = True
        Me.ListViewChapterSplitTimes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chapterNameColumnHeader, Me.startFrameColumnHeader, Me.endFrameColumnHeader, Me.startTimeColumnHeader, Me.endTimeColumnHeader, Me.subtitlesColumnHeader})
        Me.ListViewChapterSplitTimes.ContextMenu = Me.SplitTimesContextMenu
        Me.ListViewChapterSplitTimes.FullRowSelect = True
        Me.ListViewChapterSplitTimes.GridLines = True
        Me.ListViewChapterSplitTimes.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListViewChapterSplitTimes.HideSelection = False
        Me.ListViewChapterSplitTimes.LabelEdit = True
        Me.ListViewChapterSplitTimes.Location = New System.Drawing.Point(8, 16)
        Me.ListViewChapterSplitTimes.Name = "ListViewChapterSplitTimes"
        Me.ListViewChapterSplitTimes.Size = New System.Drawing.Size(424, 185)
        Me.ListViewChapterSplitTimes.TabIndex = 0
        Me.ListViewChapterSplitTimes.UseCompatibleStateImageBehavior = False
        Me.ListViewChapterSplitTimes.View = System.Windows.Forms.View.Details
        '
        'chapterNameColumnHeader
        '
        Me.chapterNameColumnHeader.Text = "Chapter Name"
        Me.chapterNameColumnHeader.Width = 195
        '
        'startFrameColumnHeader
        '
        Me.startFrameColumnHeader.Text = "Start Frame"
        Me.startFrameColumnHeader.Width = 0
        '
        'endFrameColumnHeader
        '
        Me.endFrameColumnHeader.Text = "End Frame"
        Me.endFrameColumnHeader.Width = 0
        '
        'startTimeColumnHeader
        '
        Me.startTimeColumnHeader.Text = "Start Time"
        Me.startTimeColumnHeader.Width = 82
        '
        'endTimeColumnHeader
        '
        Me.endTimeColumnHeader.Text = "End Time"
        Me.endTimeColumnHeader.Width = 82
        '
        'subtitlesColumnHeader
        '
        Me.subtitlesColumnHeader.Text = "Subtitles"
        '
        'updatePlayerPositionTimer
        '
        Me.updatePlayerPositionTimer.Interval = 500
        '
        'txtTitle
        '
        Me.txtTitle.BackColor = System.Drawing.Color.White
        Me.txtTitle.Location = New System.Drawing.Point(96, 19)
        Me.txtTitle.MaxLength = 60
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(332, 20)
        Me.txtTitle.TabIndex = 0
        '
        'lblTitle
        '
        Me.lblTitle.Location = New System.Drawing.Point(6, 19)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(85, 20)
        Me.lblTitle.TabIndex = 24
        Me.lblTitle.Text = "Video Title:"
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'btnCancel
        '
        Me.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnCancel.Location = New System.Drawing.Point(800, 518)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(112, 23)
        Me.btnCancel.TabIndex = 6
        Me.btnCancel.Text = "Cancel"
        '
        'updateSliderPositionTimer
        '
        Me.updateSliderPositionTimer.Interval = 200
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
        'fadeInTimer
        '
        Me.fadeInTimer.Interval = 40
        '
        'grpVideoSummary
        '
        Me.grpVideoSummary.Controls.Add(Me.txtCreator)
        Me.grpVideoSummary.Controls.Add(Me.lblCreator)
        Me.grpVideoSummary.Controls.Add(Me.txtProductionYear)
        Me.grpVideoSummary.Controls.Add(Me.lblProductionYear)
        Me.grpVideoSummary.Controls.Add(Me.txtBroadcastDate)
        Me.grpVideoSummary.Controls.Add(Me.lblBroadcastDate)
        Me.grpVideoSummary.Controls.Add(Me.txtChannel)
        Me.grpVideoSummary.Controls.Add(Me.lblChannel)
        Me.grpVideoSummary.Controls.Add(Me.cmbRating)
        Me.grpVideoSummary.Controls.Add(Me.lblRating)
        Me.grpVideoSummary.Controls.Add(Me.txtDescription)
        Me.grpVideoSummary.Controls.Add(Me.lblDescription)
        Me.grpVideoSummary.Controls.Add(Me.txtSeries)
        Me.grpVideoSummary.Controls.Add(Me.lblSeries)
        Me.grpVideoSummary.Controls.Add(Me.txtTitle)
        Me.grpVideoSummary.Controls.Add(Me.lblTitle)
        Me.grpVideoSummary.Location = New System.Drawing.Point(12, 12)
        Me.grpVideoSummary.Name = "grpVideoSummary"
        Me.grpVideoSummary.Size = New System.Drawing.Size(436, 290)
        Me.grpVideoSummary.TabIndex = 25
        Me.grpVideoSummary.TabStop = False
        Me.grpVideoSummary.Text = "Video Summary"
        '
        'txtCreator
        '
        Me.txtCreator.BackColor = System.Drawing.Color.White
        Me.txtCreator.Location = New System.Drawing.Point(96, 258)
        Me.txtCreator.Name = "txtCreator"
        Me.txtCreator.Size = New System.Drawing.Size(150, 20)
        Me.txtCreator.TabIndex = 38
        '
        'lblCreator
        '
        Me.lblCreator.Location = New System.Drawing.Point(6, 258)
        Me.lblCreator.Name = "lblCreator"
        Me.lblCreator.Size = New System.Drawing.Size(85, 20)
        Me.lblCreator.TabIndex = 37
        Me.lblCreator.Text = "Creator:"
        Me.lblCreator.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtProductionYear
        '
        Me.txtProductionYear.BackColor = System.Drawing.Color.White
        Me.txtProductionYear.Location = New System.Drawing.Point(96, 232)
        Me.txtProductionYear.MaxLength = 4
        Me.txtProductionYear.Name = "txtProductionYear"
        Me.txtProductionYear.Size = New System.Drawing.Size(150, 20)
        Me.txtProductionYear.TabIndex = 36
        '
        'lblProductionYear
        '
        Me.lblProductionYear.Location = New System.Drawing.Point(6, 232)
        Me.lblProductionYear.Name = "lblProductionYear"
        Me.lblProductionYear.Size = New System.Drawing.Size(85, 20)
        Me.lblProductionYear.TabIndex = 35
        Me.lblProductionYear.Text = "Year:"
        Me.lblProductionYear.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtBroadcastDate
        '
        Me.txtBroadcastDate.BackColor = System.Drawing.Color.White
        Me.txtBroadcastDate.Location = New System.Drawing.Point(96, 206)
        Me.txtBroadcastDate.Name = "txtBroadcastDate"
        Me.txtBroadcastDate.Size = New System.Drawing.Size(150, 20)
        Me.txtBroadcastDate.TabIndex = 34
        '
        'lblBroadcastDate
        '
        Me.lblBroadcastDate.Location = New System.Drawing.Point(6, 206)
        Me.lblBroadcastDate.Name = "lblBroadcastDate"
        Me.lblBroadcastDate.Size = New System.Drawing.Size(85, 20)
        Me.lblBroadcastDate.TabIndex = 33
        Me.lblBroadcastDate.Text = "Broadcast Date:"
        Me.lblBroadcastDate.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtChannel
        '
        Me.txtChannel.BackColor = System.Drawing.Color.White
        Me.txtChannel.Location = New System.Drawing.Point(96, 180)
        Me.txtChannel.Name = "txtChannel"
        Me.txtChannel.Size = New System.Drawing.Size(150, 20)
        Me.txtChannel.TabIndex = 32
        '
        'lblChannel
        '
        Me.lblChannel.Location = New System.Drawing.Point(6, 180)
        Me.lblChannel.Name = "lblChannel"
        Me.lblChannel.Size = New System.Drawing.Size(85, 20)
        Me.lblChannel.TabIndex = 31
        Me.lblChannel.Text = "Channel:"
        Me.lblChannel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'cmbRating
        '
        Me.cmbRating.BackColor = System.Drawing.Color.White
        Me.cmbRating.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbRating.FormattingEnabled = True
        Me.cmbRating.Location = New System.Drawing.Point(96, 153)
        Me.cmbRating.Name = "cmbRating"
        Me.cmbRating.Size = New System.Drawing.Size(150, 21)
        Me.cmbRating.TabIndex = 30
        '
        'lblRating
        '
        Me.lblRating.Location = New System.Drawing.Point(6, 154)
        Me.lblRating.Name = "lblRating"
        Me.lblRating.Size = New System.Drawing.Size(85, 20)
        Me.lblRating.TabIndex = 29
        Me.lblRating.Text = "Rating:"
        Me.lblRating.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtDescription
        '
        Me.txtDescription.BackColor = System.Drawing.Color.White
        Me.txtDescription.Location = New System.Drawing.Point(96, 73)
        Me.txtDescription.Multiline = True
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtDescription.Size = New System.Drawing.Size(332, 74)
        Me.txtDescription.TabIndex = 28
        '
        'lblDescription
        '
        Me.lblDescription.Location = New System.Drawing.Point(6, 73)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(85, 20)
        Me.lblDescription.TabIndex = 27
        Me.lblDescription.Text = "Description:"
        Me.lblDescription.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSeries
        '
        Me.txtSeries.BackColor = System.Drawing.Color.White
        Me.txtSeries.Location = New System.Drawing.Point(96, 46)
        Me.txtSeries.Name = "txtSeries"
        Me.txtSeries.Size = New System.Drawing.Size(332, 20)
        Me.txtSeries.TabIndex = 26
        '
        'lblSeries
        '
        Me.lblSeries.Location = New System.Drawing.Point(6, 49)
        Me.lblSeries.Name = "lblSeries"
        Me.lblSeries.Size = New System.Drawing.Size(85, 20)
        Me.lblSeries.TabIndex = 25
        Me.lblSeries.Text = "Series:"
        Me.lblSeries.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'mncBroadcastDate
        '
        Me.mncBroadcastDate.Location = New System.Drawing.Point(411, 1)
        Me.mncBroadcastDate.Name = "mncBroadcastDate"
        Me.mncBroadcastDate.TabIndex = 39
        Me.mncBroadcastDate.Visible = False
        '
        'VideoEditFormForDirectShow
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(922, 553)
        Me.Controls.Add(Me.mncBroadcastDate)
        Me.Controls.Add(Me.grpVideoSummary)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.grpChapterSummary)
        Me.Controls.Add(Me.ButtonSwitch)
        Me.Controls.Add(Me.ButtonSaveChapters)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBoxVideoInfo)
        Me.Controls.Add(Me.grpVideoPreview)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "VideoEditFormForDirectShow"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia Video Editor"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBoxVideoInfo.ResumeLayout(False)
        Me.grpVideoPreview.ResumeLayout(False)
        Me.grpVideoPreview.PerformLayout()
        CType(Me.moveNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpChapterSummary.ResumeLayout(False)
        Me.pnlListEdit.ResumeLayout(False)
        Me.pnlAutoSegment.ResumeLayout(False)
        Me.pnlAutoSegment.PerformLayout()
        Me.pnlMerge.ResumeLayout(False)
        Me.grpVideoSummary.ResumeLayout(False)
        Me.grpVideoSummary.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
