<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class VideoEditFormForDrDivX
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonInput As System.Windows.Forms.Button
    Friend WithEvents TextBoxInput As System.Windows.Forms.TextBox
    Friend WithEvents ButtonNextFrame As System.Windows.Forms.Button
    Friend WithEvents chapterNameColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents startFrameColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents endFrameColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents ButtonPreviousFrame As System.Windows.Forms.Button
    Friend WithEvents ListViewChapterSplitTimes As System.Windows.Forms.ListView
    Friend WithEvents ButtonInsertSplit As System.Windows.Forms.Button
    Friend WithEvents ButtonDeleteSplit As System.Windows.Forms.Button
    Friend WithEvents ButtonSaveChapters As System.Windows.Forms.Button
    Friend WithEvents ButtonAutoSplit As System.Windows.Forms.Button
    Friend WithEvents ButtonClose As System.Windows.Forms.Button
    Friend WithEvents GroupBoxVideoInfo As System.Windows.Forms.GroupBox
    Friend WithEvents LabelVideoCurTime As System.Windows.Forms.Label
    Friend WithEvents LabelVideoCurFrame As System.Windows.Forms.Label
    Friend WithEvents LabelVideoCurFrameValue As System.Windows.Forms.Label
    Friend WithEvents LabelVideoCurTimeValue As System.Windows.Forms.Label
    Friend WithEvents LabelTotalTimeValue As System.Windows.Forms.Label
    Friend WithEvents LabelTotalTime As System.Windows.Forms.Label
    Friend WithEvents LabelFirstFrame As System.Windows.Forms.Label
    Friend WithEvents LabelLastFrame As System.Windows.Forms.Label
    Friend WithEvents LabelCurrentChapName As System.Windows.Forms.Label
    Friend WithEvents LabelChapterMarkerBar As System.Windows.Forms.Label
    Friend WithEvents LabelCurrentChapNameValue As System.Windows.Forms.Label
    Friend WithEvents ButtonSwitch As System.Windows.Forms.Button
    Friend WithEvents TimerKeysPressed As System.Windows.Forms.Timer
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents skipToHourTextBox As System.Windows.Forms.TextBox
    Friend WithEvents skipToSecondTextBox As System.Windows.Forms.TextBox
    Friend WithEvents skipToButton As System.Windows.Forms.Button
    Friend WithEvents skipToMinuteTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents currentHourLabel As System.Windows.Forms.Label
    Friend WithEvents currentMinuteLabel As System.Windows.Forms.Label
    Friend WithEvents currentSecondLabel As System.Windows.Forms.Label
    Friend WithEvents totalHourLabel As System.Windows.Forms.Label
    Friend WithEvents totalMinuteLabel As System.Windows.Forms.Label
    Friend WithEvents totalSecondLabel As System.Windows.Forms.Label
    Friend WithEvents updatePlayerPositionTimer As System.Windows.Forms.Timer
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents startTimeColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents endTimeColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents cancelButton As System.Windows.Forms.Button
    Friend WithEvents autoInsertMinutesTextBox As System.Windows.Forms.TextBox
    Friend WithEvents autoInsertSecondsTextBox As System.Windows.Forms.TextBox
    Friend WithEvents autoInsertSecondsLabel As System.Windows.Forms.Label
    Friend WithEvents autoInsertMinutesLabel As System.Windows.Forms.Label
    Friend WithEvents focusButton As System.Windows.Forms.Button
    Friend WithEvents skipForward5Button As System.Windows.Forms.Button
    Friend WithEvents skipBack5Button As System.Windows.Forms.Button
    Friend WithEvents PlayerPanel As System.Windows.Forms.Panel
    Friend WithEvents currentPosButton As System.Windows.Forms.Button
    Friend WithEvents updateSliderPositionTimer As System.Windows.Forms.Timer
    Friend WithEvents ChapterLabelFirstFrame As System.Windows.Forms.Label
    Friend WithEvents ChapterLabelLastFrame As System.Windows.Forms.Label
    Friend WithEvents LabelCurrentFrameFill As System.Windows.Forms.Label
    Friend WithEvents ChapterLabelCurrentFrameFill As System.Windows.Forms.Label
    Friend WithEvents chapterCurrentPosButton As System.Windows.Forms.Button
    Friend WithEvents stateToggleButton As System.Windows.Forms.Button
    Friend WithEvents moveNumericUpDown As System.Windows.Forms.NumericUpDown

    'Required by the Windows Form Designer
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(VideoEditFormForDrDivX))
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ButtonInput = New System.Windows.Forms.Button
        Me.TextBoxInput = New System.Windows.Forms.TextBox
        Me.ButtonNextFrame = New System.Windows.Forms.Button
        Me.ButtonInsertSplit = New System.Windows.Forms.Button
        Me.ButtonPreviousFrame = New System.Windows.Forms.Button
        Me.LabelChapterMarkerBar = New System.Windows.Forms.Label
        Me.ListViewChapterSplitTimes = New System.Windows.Forms.ListView
        Me.chapterNameColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.startFrameColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.endFrameColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.startTimeColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.endTimeColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.ButtonDeleteSplit = New System.Windows.Forms.Button
        Me.ButtonSaveChapters = New System.Windows.Forms.Button
        Me.ButtonAutoSplit = New System.Windows.Forms.Button
        Me.ButtonClose = New System.Windows.Forms.Button
        Me.GroupBoxVideoInfo = New System.Windows.Forms.GroupBox
        Me.LabelCurrentChapNameValue = New System.Windows.Forms.Label
        Me.LabelCurrentChapName = New System.Windows.Forms.Label
        Me.LabelTotalTimeValue = New System.Windows.Forms.Label
        Me.LabelTotalTime = New System.Windows.Forms.Label
        Me.LabelVideoCurFrameValue = New System.Windows.Forms.Label
        Me.LabelVideoCurTimeValue = New System.Windows.Forms.Label
        Me.LabelVideoCurFrame = New System.Windows.Forms.Label
        Me.LabelVideoCurTime = New System.Windows.Forms.Label
        Me.LabelFirstFrame = New System.Windows.Forms.Label
        Me.LabelLastFrame = New System.Windows.Forms.Label
        Me.ButtonSwitch = New System.Windows.Forms.Button
        Me.TimerKeysPressed = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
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
        Me.PlayerPanel = New System.Windows.Forms.Panel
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
        Me.LabelCurrentFrameFill = New System.Windows.Forms.Label
        Me.ChapterLabelCurrentFrameFill = New System.Windows.Forms.Label
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.autoInsertSecondsLabel = New System.Windows.Forms.Label
        Me.autoInsertMinutesLabel = New System.Windows.Forms.Label
        Me.autoInsertSecondsTextBox = New System.Windows.Forms.TextBox
        Me.autoInsertMinutesTextBox = New System.Windows.Forms.TextBox
        Me.updatePlayerPositionTimer = New System.Windows.Forms.Timer(Me.components)
        Me.cancelButton = New System.Windows.Forms.Button
        Me.focusButton = New System.Windows.Forms.Button
        Me.updateSliderPositionTimer = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox1.SuspendLayout()
        Me.GroupBoxVideoInfo.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.moveNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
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
        '
        'ButtonNextFrame
        '
        Me.ButtonNextFrame.Enabled = False
        Me.ButtonNextFrame.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonNextFrame.Location = New System.Drawing.Point(304, 392)
        Me.ButtonNextFrame.Name = "ButtonNextFrame"
        Me.ButtonNextFrame.Size = New System.Drawing.Size(10, 23)
        Me.ButtonNextFrame.TabIndex = 2
        Me.ButtonNextFrame.Text = "Next Frame"
        Me.ButtonNextFrame.Visible = False
        '
        'ButtonInsertSplit
        '
        Me.ButtonInsertSplit.Enabled = False
        Me.ButtonInsertSplit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonInsertSplit.Location = New System.Drawing.Point(320, 392)
        Me.ButtonInsertSplit.Name = "ButtonInsertSplit"
        Me.ButtonInsertSplit.Size = New System.Drawing.Size(120, 23)
        Me.ButtonInsertSplit.TabIndex = 3
        Me.ButtonInsertSplit.Text = "Insert a Chapter Break"
        '
        'ButtonPreviousFrame
        '
        Me.ButtonPreviousFrame.Enabled = False
        Me.ButtonPreviousFrame.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonPreviousFrame.Location = New System.Drawing.Point(296, 392)
        Me.ButtonPreviousFrame.Name = "ButtonPreviousFrame"
        Me.ButtonPreviousFrame.Size = New System.Drawing.Size(10, 23)
        Me.ButtonPreviousFrame.TabIndex = 1
        Me.ButtonPreviousFrame.Text = "Previous Frame"
        Me.ButtonPreviousFrame.Visible = False
        '
        'LabelChapterMarkerBar
        '
        Me.LabelChapterMarkerBar.BackColor = System.Drawing.Color.Black
        Me.LabelChapterMarkerBar.Location = New System.Drawing.Point(200, 264)
        Me.LabelChapterMarkerBar.Name = "LabelChapterMarkerBar"
        Me.LabelChapterMarkerBar.Size = New System.Drawing.Size(100, 23)
        Me.LabelChapterMarkerBar.TabIndex = 19
        '
        'ListViewChapterSplitTimes
        '
        Me.ListViewChapterSplitTimes.CheckBoxes = True
        Me.ListViewChapterSplitTimes.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chapterNameColumnHeader, Me.startFrameColumnHeader, Me.endFrameColumnHeader, Me.startTimeColumnHeader, Me.endTimeColumnHeader})
        Me.ListViewChapterSplitTimes.FullRowSelect = True
        Me.ListViewChapterSplitTimes.GridLines = True
        Me.ListViewChapterSplitTimes.HideSelection = False
        Me.ListViewChapterSplitTimes.Location = New System.Drawing.Point(8, 16)
        Me.ListViewChapterSplitTimes.Name = "ListViewChapterSplitTimes"
        Me.ListViewChapterSplitTimes.Size = New System.Drawing.Size(360, 400)
        Me.ListViewChapterSplitTimes.TabIndex = 12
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
        Me.endTimeColumnHeader.Width = 79
        '
        'ButtonDeleteSplit
        '
        Me.ButtonDeleteSplit.Enabled = False
        Me.ButtonDeleteSplit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonDeleteSplit.Location = New System.Drawing.Point(264, 424)
        Me.ButtonDeleteSplit.Name = "ButtonDeleteSplit"
        Me.ButtonDeleteSplit.Size = New System.Drawing.Size(104, 23)
        Me.ButtonDeleteSplit.TabIndex = 16
        Me.ButtonDeleteSplit.Text = "Merge Chapters"
        '
        'ButtonSaveChapters
        '
        Me.ButtonSaveChapters.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSaveChapters.Enabled = False
        Me.ButtonSaveChapters.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonSaveChapters.Location = New System.Drawing.Point(568, 472)
        Me.ButtonSaveChapters.Name = "ButtonSaveChapters"
        Me.ButtonSaveChapters.Size = New System.Drawing.Size(136, 23)
        Me.ButtonSaveChapters.TabIndex = 17
        Me.ButtonSaveChapters.Text = "OK"
        '
        'ButtonAutoSplit
        '
        Me.ButtonAutoSplit.Enabled = False
        Me.ButtonAutoSplit.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonAutoSplit.Location = New System.Drawing.Point(8, 424)
        Me.ButtonAutoSplit.Name = "ButtonAutoSplit"
        Me.ButtonAutoSplit.Size = New System.Drawing.Size(112, 23)
        Me.ButtonAutoSplit.TabIndex = 13
        Me.ButtonAutoSplit.Text = "Auto Segment Into:"
        '
        'ButtonClose
        '
        Me.ButtonClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonClose.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ButtonClose.Location = New System.Drawing.Point(496, 440)
        Me.ButtonClose.Name = "ButtonClose"
        Me.ButtonClose.Size = New System.Drawing.Size(0, 0)
        Me.ButtonClose.TabIndex = 11
        Me.ButtonClose.Text = "Cancel"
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
        'LabelFirstFrame
        '
        Me.LabelFirstFrame.BackColor = System.Drawing.Color.FromArgb(206, 205, 255)
        Me.LabelFirstFrame.Location = New System.Drawing.Point(24, 328)
        Me.LabelFirstFrame.Name = "LabelFirstFrame"
        Me.LabelFirstFrame.Size = New System.Drawing.Size(1, 20)
        Me.LabelFirstFrame.TabIndex = 15
        '
        'LabelLastFrame
        '
        Me.LabelLastFrame.BackColor = System.Drawing.Color.FromArgb(206, 205, 255)
        Me.LabelLastFrame.Location = New System.Drawing.Point(432, 328)
        Me.LabelLastFrame.Name = "LabelLastFrame"
        Me.LabelLastFrame.Size = New System.Drawing.Size(1, 20)
        Me.LabelLastFrame.TabIndex = 16
        '
        'ButtonSwitch
        '
        Me.ButtonSwitch.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSwitch.Location = New System.Drawing.Point(696, -64)
        Me.ButtonSwitch.Name = "ButtonSwitch"
        Me.ButtonSwitch.Size = New System.Drawing.Size(152, 64)
        Me.ButtonSwitch.TabIndex = 2
        Me.ButtonSwitch.Text = "Switch To Basic Mode"
        Me.ButtonSwitch.Visible = False
        '
        'TimerKeysPressed
        '
        Me.TimerKeysPressed.Interval = 400
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.moveNumericUpDown)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label3)
        Me.GroupBox2.Controls.Add(Me.Label14)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.Label11)
        Me.GroupBox2.Controls.Add(Me.totalSecondLabel)
        Me.GroupBox2.Controls.Add(Me.totalMinuteLabel)
        Me.GroupBox2.Controls.Add(Me.totalHourLabel)
        Me.GroupBox2.Controls.Add(Me.currentSecondLabel)
        Me.GroupBox2.Controls.Add(Me.currentMinuteLabel)
        Me.GroupBox2.Controls.Add(Me.currentHourLabel)
        Me.GroupBox2.Controls.Add(Me.stateToggleButton)
        Me.GroupBox2.Controls.Add(Me.ChapterLabelLastFrame)
        Me.GroupBox2.Controls.Add(Me.ChapterLabelFirstFrame)
        Me.GroupBox2.Controls.Add(Me.chapterCurrentPosButton)
        Me.GroupBox2.Controls.Add(Me.currentPosButton)
        Me.GroupBox2.Controls.Add(Me.PlayerPanel)
        Me.GroupBox2.Controls.Add(Me.skipBack5Button)
        Me.GroupBox2.Controls.Add(Me.skipForward5Button)
        Me.GroupBox2.Controls.Add(Me.Label4)
        Me.GroupBox2.Controls.Add(Me.Label10)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.skipToButton)
        Me.GroupBox2.Controls.Add(Me.skipToSecondTextBox)
        Me.GroupBox2.Controls.Add(Me.skipToMinuteTextBox)
        Me.GroupBox2.Controls.Add(Me.skipToHourTextBox)
        Me.GroupBox2.Controls.Add(Me.LabelFirstFrame)
        Me.GroupBox2.Controls.Add(Me.LabelLastFrame)
        Me.GroupBox2.Controls.Add(Me.ButtonInsertSplit)
        Me.GroupBox2.Controls.Add(Me.ButtonPreviousFrame)
        Me.GroupBox2.Controls.Add(Me.ButtonNextFrame)
        Me.GroupBox2.Controls.Add(Me.LabelChapterMarkerBar)
        Me.GroupBox2.Controls.Add(Me.LabelCurrentFrameFill)
        Me.GroupBox2.Controls.Add(Me.ChapterLabelCurrentFrameFill)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(456, 456)
        Me.GroupBox2.TabIndex = 1
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Video Preview"
        '
        'moveNumericUpDown
        '
        Me.moveNumericUpDown.Location = New System.Drawing.Point(208, 426)
        Me.moveNumericUpDown.Maximum = New Decimal(New Integer() {60, 0, 0, 0})
        Me.moveNumericUpDown.Name = "moveNumericUpDown"
        Me.moveNumericUpDown.Size = New System.Drawing.Size(40, 20)
        Me.moveNumericUpDown.TabIndex = 5
        Me.moveNumericUpDown.Value = New Decimal(New Integer() {5, 0, 0, 0})
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(120, 400)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(16, 16)
        Me.Label6.TabIndex = 41
        Me.Label6.Text = "m"
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(152, 424)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(8, 16)
        Me.Label5.TabIndex = 40
        Me.Label5.Text = "s"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(152, 400)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(8, 16)
        Me.Label3.TabIndex = 39
        Me.Label3.Text = "s"
        '
        'Label14
        '
        Me.Label14.Location = New System.Drawing.Point(120, 424)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(16, 16)
        Me.Label14.TabIndex = 38
        Me.Label14.Text = "m"
        '
        'Label12
        '
        Me.Label12.Location = New System.Drawing.Point(88, 424)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(16, 16)
        Me.Label12.TabIndex = 36
        Me.Label12.Text = "h"
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(88, 400)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(16, 16)
        Me.Label11.TabIndex = 35
        Me.Label11.Text = "h"
        '
        'totalSecondLabel
        '
        Me.totalSecondLabel.Location = New System.Drawing.Point(136, 424)
        Me.totalSecondLabel.Name = "totalSecondLabel"
        Me.totalSecondLabel.Size = New System.Drawing.Size(24, 16)
        Me.totalSecondLabel.TabIndex = 32
        Me.totalSecondLabel.Text = "00"
        '
        'totalMinuteLabel
        '
        Me.totalMinuteLabel.Location = New System.Drawing.Point(104, 424)
        Me.totalMinuteLabel.Name = "totalMinuteLabel"
        Me.totalMinuteLabel.Size = New System.Drawing.Size(24, 16)
        Me.totalMinuteLabel.TabIndex = 31
        Me.totalMinuteLabel.Text = "00"
        '
        'totalHourLabel
        '
        Me.totalHourLabel.Location = New System.Drawing.Point(72, 424)
        Me.totalHourLabel.Name = "totalHourLabel"
        Me.totalHourLabel.Size = New System.Drawing.Size(24, 16)
        Me.totalHourLabel.TabIndex = 30
        Me.totalHourLabel.Text = "00"
        '
        'currentSecondLabel
        '
        Me.currentSecondLabel.Location = New System.Drawing.Point(136, 400)
        Me.currentSecondLabel.Name = "currentSecondLabel"
        Me.currentSecondLabel.Size = New System.Drawing.Size(24, 16)
        Me.currentSecondLabel.TabIndex = 29
        Me.currentSecondLabel.Text = "00"
        '
        'currentMinuteLabel
        '
        Me.currentMinuteLabel.Location = New System.Drawing.Point(104, 400)
        Me.currentMinuteLabel.Name = "currentMinuteLabel"
        Me.currentMinuteLabel.Size = New System.Drawing.Size(24, 16)
        Me.currentMinuteLabel.TabIndex = 28
        Me.currentMinuteLabel.Text = "00"
        '
        'currentHourLabel
        '
        Me.currentHourLabel.Location = New System.Drawing.Point(72, 400)
        Me.currentHourLabel.Name = "currentHourLabel"
        Me.currentHourLabel.Size = New System.Drawing.Size(24, 16)
        Me.currentHourLabel.TabIndex = 26
        Me.currentHourLabel.Text = "00"
        '
        'stateToggleButton
        '
        Me.stateToggleButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.stateToggleButton.Location = New System.Drawing.Point(232, 392)
        Me.stateToggleButton.Name = "stateToggleButton"
        Me.stateToggleButton.Size = New System.Drawing.Size(72, 23)
        Me.stateToggleButton.TabIndex = 2
        Me.stateToggleButton.Text = "Pause"
        '
        'ChapterLabelLastFrame
        '
        Me.ChapterLabelLastFrame.BackColor = System.Drawing.Color.FromArgb(206, 205, 255)
        Me.ChapterLabelLastFrame.Location = New System.Drawing.Point(432, 360)
        Me.ChapterLabelLastFrame.Name = "ChapterLabelLastFrame"
        Me.ChapterLabelLastFrame.Size = New System.Drawing.Size(1, 20)
        Me.ChapterLabelLastFrame.TabIndex = 50
        '
        'ChapterLabelFirstFrame
        '
        Me.ChapterLabelFirstFrame.BackColor = System.Drawing.Color.FromArgb(206, 205, 255)
        Me.ChapterLabelFirstFrame.Location = New System.Drawing.Point(24, 360)
        Me.ChapterLabelFirstFrame.Name = "ChapterLabelFirstFrame"
        Me.ChapterLabelFirstFrame.Size = New System.Drawing.Size(1, 20)
        Me.ChapterLabelFirstFrame.TabIndex = 49
        '
        'chapterCurrentPosButton
        '
        Me.chapterCurrentPosButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chapterCurrentPosButton.Location = New System.Drawing.Point(16, 358)
        Me.chapterCurrentPosButton.Name = "chapterCurrentPosButton"
        Me.chapterCurrentPosButton.Size = New System.Drawing.Size(8, 24)
        Me.chapterCurrentPosButton.TabIndex = 48
        Me.chapterCurrentPosButton.TabStop = False
        '
        'currentPosButton
        '
        Me.currentPosButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.currentPosButton.Location = New System.Drawing.Point(16, 326)
        Me.currentPosButton.Name = "currentPosButton"
        Me.currentPosButton.Size = New System.Drawing.Size(8, 24)
        Me.currentPosButton.TabIndex = 46
        Me.currentPosButton.TabStop = False
        '
        'PlayerPanel
        '
        Me.PlayerPanel.Location = New System.Drawing.Point(16, 16)
        Me.PlayerPanel.Name = "PlayerPanel"
        Me.PlayerPanel.Size = New System.Drawing.Size(424, 296)
        Me.PlayerPanel.TabIndex = 45
        '
        'skipBack5Button
        '
        Me.skipBack5Button.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.skipBack5Button.Location = New System.Drawing.Point(184, 424)
        Me.skipBack5Button.Name = "skipBack5Button"
        Me.skipBack5Button.Size = New System.Drawing.Size(24, 23)
        Me.skipBack5Button.TabIndex = 4
        Me.skipBack5Button.Text = "-"
        '
        'skipForward5Button
        '
        Me.skipForward5Button.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.skipForward5Button.Location = New System.Drawing.Point(248, 424)
        Me.skipForward5Button.Name = "skipForward5Button"
        Me.skipForward5Button.Size = New System.Drawing.Size(24, 23)
        Me.skipForward5Button.TabIndex = 6
        Me.skipForward5Button.Text = "+"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(16, 424)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(56, 16)
        Me.Label4.TabIndex = 34
        Me.Label4.Text = "Duration:"
        '
        'Label10
        '
        Me.Label10.Location = New System.Drawing.Point(16, 400)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(56, 16)
        Me.Label10.TabIndex = 33
        Me.Label10.Text = "Position:"
        '
        'Label2
        '
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(408, 424)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(8, 20)
        Me.Label2.TabIndex = 25
        Me.Label2.Text = ":"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(376, 424)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(8, 20)
        Me.Label1.TabIndex = 24
        Me.Label1.Text = ":"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'skipToButton
        '
        Me.skipToButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.skipToButton.Location = New System.Drawing.Point(288, 424)
        Me.skipToButton.Name = "skipToButton"
        Me.skipToButton.Size = New System.Drawing.Size(58, 23)
        Me.skipToButton.TabIndex = 7
        Me.skipToButton.Text = "Move To:"
        '
        'skipToSecondTextBox
        '
        Me.skipToSecondTextBox.Location = New System.Drawing.Point(416, 424)
        Me.skipToSecondTextBox.Name = "skipToSecondTextBox"
        Me.skipToSecondTextBox.Size = New System.Drawing.Size(24, 20)
        Me.skipToSecondTextBox.TabIndex = 10
        Me.skipToSecondTextBox.Text = "0"
        '
        'skipToMinuteTextBox
        '
        Me.skipToMinuteTextBox.Location = New System.Drawing.Point(384, 424)
        Me.skipToMinuteTextBox.Name = "skipToMinuteTextBox"
        Me.skipToMinuteTextBox.Size = New System.Drawing.Size(24, 20)
        Me.skipToMinuteTextBox.TabIndex = 9
        Me.skipToMinuteTextBox.Text = "0"
        '
        'skipToHourTextBox
        '
        Me.skipToHourTextBox.Location = New System.Drawing.Point(352, 424)
        Me.skipToHourTextBox.Name = "skipToHourTextBox"
        Me.skipToHourTextBox.Size = New System.Drawing.Size(24, 20)
        Me.skipToHourTextBox.TabIndex = 8
        Me.skipToHourTextBox.Text = "0"
        '
        'LabelCurrentFrameFill
        '
        Me.LabelCurrentFrameFill.BackColor = System.Drawing.Color.FromArgb(206, 205, 255)
        Me.LabelCurrentFrameFill.Location = New System.Drawing.Point(24, 332)
        Me.LabelCurrentFrameFill.Name = "LabelCurrentFrameFill"
        Me.LabelCurrentFrameFill.Size = New System.Drawing.Size(408, 14)
        Me.LabelCurrentFrameFill.TabIndex = 51
        Me.LabelCurrentFrameFill.Text = "Entire Video"
        Me.LabelCurrentFrameFill.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ChapterLabelCurrentFrameFill
        '
        Me.ChapterLabelCurrentFrameFill.BackColor = System.Drawing.Color.FromArgb(206, 205, 255)
        Me.ChapterLabelCurrentFrameFill.Location = New System.Drawing.Point(24, 364)
        Me.ChapterLabelCurrentFrameFill.Name = "ChapterLabelCurrentFrameFill"
        Me.ChapterLabelCurrentFrameFill.Size = New System.Drawing.Size(408, 14)
        Me.ChapterLabelCurrentFrameFill.TabIndex = 52
        Me.ChapterLabelCurrentFrameFill.Text = "Current Chapter"
        Me.ChapterLabelCurrentFrameFill.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.autoInsertSecondsLabel)
        Me.GroupBox3.Controls.Add(Me.autoInsertMinutesLabel)
        Me.GroupBox3.Controls.Add(Me.autoInsertSecondsTextBox)
        Me.GroupBox3.Controls.Add(Me.autoInsertMinutesTextBox)
        Me.GroupBox3.Controls.Add(Me.ListViewChapterSplitTimes)
        Me.GroupBox3.Controls.Add(Me.ButtonDeleteSplit)
        Me.GroupBox3.Controls.Add(Me.ButtonAutoSplit)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox3.Location = New System.Drawing.Point(472, 8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(376, 456)
        Me.GroupBox3.TabIndex = 11
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Video Chapter Details"
        '
        'autoInsertSecondsLabel
        '
        Me.autoInsertSecondsLabel.Location = New System.Drawing.Point(192, 424)
        Me.autoInsertSecondsLabel.Name = "autoInsertSecondsLabel"
        Me.autoInsertSecondsLabel.Size = New System.Drawing.Size(16, 20)
        Me.autoInsertSecondsLabel.TabIndex = 13
        Me.autoInsertSecondsLabel.Text = "s"
        Me.autoInsertSecondsLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'autoInsertMinutesLabel
        '
        Me.autoInsertMinutesLabel.Location = New System.Drawing.Point(152, 424)
        Me.autoInsertMinutesLabel.Name = "autoInsertMinutesLabel"
        Me.autoInsertMinutesLabel.Size = New System.Drawing.Size(16, 20)
        Me.autoInsertMinutesLabel.TabIndex = 12
        Me.autoInsertMinutesLabel.Text = "m"
        Me.autoInsertMinutesLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'autoInsertSecondsTextBox
        '
        Me.autoInsertSecondsTextBox.Location = New System.Drawing.Point(168, 424)
        Me.autoInsertSecondsTextBox.MaxLength = 2
        Me.autoInsertSecondsTextBox.Name = "autoInsertSecondsTextBox"
        Me.autoInsertSecondsTextBox.Size = New System.Drawing.Size(24, 20)
        Me.autoInsertSecondsTextBox.TabIndex = 15
        Me.autoInsertSecondsTextBox.Text = "00"
        '
        'autoInsertMinutesTextBox
        '
        Me.autoInsertMinutesTextBox.Location = New System.Drawing.Point(128, 424)
        Me.autoInsertMinutesTextBox.MaxLength = 2
        Me.autoInsertMinutesTextBox.Name = "autoInsertMinutesTextBox"
        Me.autoInsertMinutesTextBox.Size = New System.Drawing.Size(24, 20)
        Me.autoInsertMinutesTextBox.TabIndex = 14
        Me.autoInsertMinutesTextBox.Text = "5"
        Me.autoInsertMinutesTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'updatePlayerPositionTimer
        '
        Me.updatePlayerPositionTimer.Interval = 500
        '
        'cancelButton
        '
        Me.cancelButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cancelButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.cancelButton.Location = New System.Drawing.Point(712, 472)
        Me.cancelButton.Name = "cancelButton"
        Me.cancelButton.Size = New System.Drawing.Size(136, 23)
        Me.cancelButton.TabIndex = 18
        Me.cancelButton.Text = "Cancel"
        '
        'focusButton
        '
        Me.focusButton.Location = New System.Drawing.Point(512, 496)
        Me.focusButton.Name = "focusButton"
        Me.focusButton.Size = New System.Drawing.Size(0, 0)
        Me.focusButton.TabIndex = 25
        Me.focusButton.Text = "Button1"
        '
        'updateSliderPositionTimer
        '
        Me.updateSliderPositionTimer.Interval = 200
        '
        'VideoEditFormForDrDivX
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(858, 504)
        Me.Controls.Add(Me.focusButton)
        Me.Controls.Add(Me.cancelButton)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.ButtonSwitch)
        Me.Controls.Add(Me.ButtonClose)
        Me.Controls.Add(Me.ButtonSaveChapters)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBoxVideoInfo)
        Me.Controls.Add(Me.GroupBox2)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Name = "VideoEditFormForDrDivX"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia Video Editor"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBoxVideoInfo.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.moveNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
