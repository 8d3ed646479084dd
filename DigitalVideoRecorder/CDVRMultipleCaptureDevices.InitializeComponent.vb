Partial Public Class CDVRMultipleCaptureDevices
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CDVRMultipleCaptureDevices))
        Me.Label4 = New System.Windows.Forms.Label
        Me.optimiseProgressBar = New System.Windows.Forms.ProgressBar
        Me.noCaptureDevicesLabel = New System.Windows.Forms.Label
        Me.lowHDSpaceDetectTimer = New System.Windows.Forms.Timer(Me.components)
        Me.encodingTimeRemainingValueLabel = New System.Windows.Forms.Label
        Me.safeModeCheckBox = New System.Windows.Forms.CheckBox
        Me.editContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.RebuildIndexToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator
        Me.EditRecordingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.DeleteToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator
        Me.PreviewRecordingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.SaveVideoAsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator
        Me.AddAnExistingDigitalRecordingToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.RefreshToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
        Me.encodingTimeRemainingLabel = New System.Windows.Forms.Label
        Me.localDiskSpaceLabel = New System.Windows.Forms.LinkLabel
        Me.device6InActivePictureBox = New System.Windows.Forms.PictureBox
        Me.device5InActivePictureBox = New System.Windows.Forms.PictureBox
        Me.device4InActivePictureBox = New System.Windows.Forms.PictureBox
        Me.device3InActivePictureBox = New System.Windows.Forms.PictureBox
        Me.device2InActivePictureBox = New System.Windows.Forms.PictureBox
        Me.device1InActivePictureBox = New System.Windows.Forms.PictureBox
        Me.device6ActivePictureBox = New System.Windows.Forms.PictureBox
        Me.device5ActivePictureBox = New System.Windows.Forms.PictureBox
        Me.device4ActivePictureBox = New System.Windows.Forms.PictureBox
        Me.device3ActivePictureBox = New System.Windows.Forms.PictureBox
        Me.device2ActivePictureBox = New System.Windows.Forms.PictureBox
        Me.device1ActivePictureBox = New System.Windows.Forms.PictureBox
        Me.serverDiskSpaceLabel = New System.Windows.Forms.Label
        Me.VideoSettingsLinkLabel = New System.Windows.Forms.LinkLabel
        Me.step3Label = New System.Windows.Forms.Label
        Me.step1Label = New System.Windows.Forms.Label
        Me.step2Label = New System.Windows.Forms.Label
        Me.optimisationStatusLabel = New System.Windows.Forms.LinkLabel
        Me.step2ListView = New DigitalVideoRecorder.DVRListView
        Me.editQueueItemColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.startOptimiseButton = New DigitalVideoRecorder.DVRButton
        Me.startEditButton = New DigitalVideoRecorder.DVRButton
        Me.step3ListView = New DigitalVideoRecorder.DVRListView
        Me.optimiseQueueColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.errorColumnHeader = New System.Windows.Forms.ColumnHeader
        Me.editContextMenu.SuspendLayout()
        CType(Me.device6InActivePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.device5InActivePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.device4InActivePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.device3InActivePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.device2InActivePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.device1InActivePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.device6ActivePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.device5ActivePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.device4ActivePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.device3ActivePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.device2ActivePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.device1ActivePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label4
        '
        Me.Label4.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Name = "Label4"
        '
        'optimiseProgressBar
        '
        resources.ApplyResources(Me.optimiseProgressBar, "optimiseProgressBar")
        Me.optimiseProgressBar.Name = "optimiseProgressBar"
        '
        'noCaptureDevicesLabel
        '
        Me.noCaptureDevicesLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        resources.ApplyResources(Me.noCaptureDevicesLabel, "noCaptureDevicesLabel")
        Me.noCaptureDevicesLabel.Name = "noCaptureDevicesLabel"
        '
        'lowHDSpaceDetectTimer
        '
        Me.lowHDSpaceDetectTimer.Interval = 300000
        '
        'encodingTimeRemainingValueLabel
        '
        Me.encodingTimeRemainingValueLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        resources.ApplyResources(Me.encodingTimeRemainingValueLabel, "encodingTimeRemainingValueLabel")
        Me.encodingTimeRemainingValueLabel.Name = "encodingTimeRemainingValueLabel"
        '
        'safeModeCheckBox
        '
        resources.ApplyResources(Me.safeModeCheckBox, "safeModeCheckBox")
        Me.safeModeCheckBox.ForeColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.safeModeCheckBox.Name = "safeModeCheckBox"
        Me.safeModeCheckBox.UseVisualStyleBackColor = True
        '
        'editContextMenu
        '
        Me.editContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.RebuildIndexToolStripMenuItem, Me.ToolStripMenuItem1, Me.EditRecordingToolStripMenuItem, Me.DeleteToolStripMenuItem, Me.ToolStripMenuItem3, Me.PreviewRecordingToolStripMenuItem, Me.SaveVideoAsToolStripMenuItem, Me.ToolStripMenuItem2, Me.AddAnExistingDigitalRecordingToolStripMenuItem, Me.RefreshToolStripMenuItem})
        Me.editContextMenu.Name = "EditListContextMenu"
        resources.ApplyResources(Me.editContextMenu, "editContextMenu")
        '
        'RebuildIndexToolStripMenuItem
        '
        Me.RebuildIndexToolStripMenuItem.Name = "RebuildIndexToolStripMenuItem"
        resources.ApplyResources(Me.RebuildIndexToolStripMenuItem, "RebuildIndexToolStripMenuItem")
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        resources.ApplyResources(Me.ToolStripMenuItem1, "ToolStripMenuItem1")
        '
        'EditRecordingToolStripMenuItem
        '
        Me.EditRecordingToolStripMenuItem.Name = "EditRecordingToolStripMenuItem"
        resources.ApplyResources(Me.EditRecordingToolStripMenuItem, "EditRecordingToolStripMenuItem")
        '
        'DeleteToolStripMenuItem
        '
        Me.DeleteToolStripMenuItem.Name = "DeleteToolStripMenuItem"
        resources.ApplyResources(Me.DeleteToolStripMenuItem, "DeleteToolStripMenuItem")
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        resources.ApplyResources(Me.ToolStripMenuItem3, "ToolStripMenuItem3")
        '
        'PreviewRecordingToolStripMenuItem
        '
        Me.PreviewRecordingToolStripMenuItem.Name = "PreviewRecordingToolStripMenuItem"
        resources.ApplyResources(Me.PreviewRecordingToolStripMenuItem, "PreviewRecordingToolStripMenuItem")
        '
        'SaveVideoAsToolStripMenuItem
        '
        Me.SaveVideoAsToolStripMenuItem.Name = "SaveVideoAsToolStripMenuItem"
        resources.ApplyResources(Me.SaveVideoAsToolStripMenuItem, "SaveVideoAsToolStripMenuItem")
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        resources.ApplyResources(Me.ToolStripMenuItem2, "ToolStripMenuItem2")
        '
        'AddAnExistingDigitalRecordingToolStripMenuItem
        '
        Me.AddAnExistingDigitalRecordingToolStripMenuItem.Name = "AddAnExistingDigitalRecordingToolStripMenuItem"
        resources.ApplyResources(Me.AddAnExistingDigitalRecordingToolStripMenuItem, "AddAnExistingDigitalRecordingToolStripMenuItem")
        '
        'RefreshToolStripMenuItem
        '
        Me.RefreshToolStripMenuItem.Name = "RefreshToolStripMenuItem"
        resources.ApplyResources(Me.RefreshToolStripMenuItem, "RefreshToolStripMenuItem")
        '
        'encodingTimeRemainingLabel
        '
        Me.encodingTimeRemainingLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        resources.ApplyResources(Me.encodingTimeRemainingLabel, "encodingTimeRemainingLabel")
        Me.encodingTimeRemainingLabel.Name = "encodingTimeRemainingLabel"
        '
        'localDiskSpaceLabel
        '
        Me.localDiskSpaceLabel.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.localDiskSpaceLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.localDiskSpaceLabel.Image = My.Resources.Resources.gray_bar32bitV3
        resources.ApplyResources(Me.localDiskSpaceLabel, "localDiskSpaceLabel")
        Me.localDiskSpaceLabel.LinkBehavior = System.Windows.Forms.LinkBehavior.NeverUnderline
        Me.localDiskSpaceLabel.LinkColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.localDiskSpaceLabel.Name = "localDiskSpaceLabel"
        Me.localDiskSpaceLabel.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        '
        'device6InActivePictureBox
        '
        Me.device6InActivePictureBox.Image = My.Resources.Resources.T6__default
        resources.ApplyResources(Me.device6InActivePictureBox, "device6InActivePictureBox")
        Me.device6InActivePictureBox.Name = "device6InActivePictureBox"
        Me.device6InActivePictureBox.TabStop = False
        '
        'device5InActivePictureBox
        '
        Me.device5InActivePictureBox.Image = My.Resources.Resources.T5__default
        resources.ApplyResources(Me.device5InActivePictureBox, "device5InActivePictureBox")
        Me.device5InActivePictureBox.Name = "device5InActivePictureBox"
        Me.device5InActivePictureBox.TabStop = False
        '
        'device4InActivePictureBox
        '
        Me.device4InActivePictureBox.Image = My.Resources.Resources.T4__default
        resources.ApplyResources(Me.device4InActivePictureBox, "device4InActivePictureBox")
        Me.device4InActivePictureBox.Name = "device4InActivePictureBox"
        Me.device4InActivePictureBox.TabStop = False
        '
        'device3InActivePictureBox
        '
        Me.device3InActivePictureBox.Image = My.Resources.Resources.T3__default
        resources.ApplyResources(Me.device3InActivePictureBox, "device3InActivePictureBox")
        Me.device3InActivePictureBox.Name = "device3InActivePictureBox"
        Me.device3InActivePictureBox.TabStop = False
        '
        'device2InActivePictureBox
        '
        Me.device2InActivePictureBox.Image = My.Resources.Resources.T2__default
        resources.ApplyResources(Me.device2InActivePictureBox, "device2InActivePictureBox")
        Me.device2InActivePictureBox.Name = "device2InActivePictureBox"
        Me.device2InActivePictureBox.TabStop = False
        '
        'device1InActivePictureBox
        '
        Me.device1InActivePictureBox.Image = My.Resources.Resources.T1__default
        resources.ApplyResources(Me.device1InActivePictureBox, "device1InActivePictureBox")
        Me.device1InActivePictureBox.Name = "device1InActivePictureBox"
        Me.device1InActivePictureBox.TabStop = False
        '
        'device6ActivePictureBox
        '
        Me.device6ActivePictureBox.Image = My.Resources.Resources.T6__enabled
        resources.ApplyResources(Me.device6ActivePictureBox, "device6ActivePictureBox")
        Me.device6ActivePictureBox.Name = "device6ActivePictureBox"
        Me.device6ActivePictureBox.TabStop = False
        '
        'device5ActivePictureBox
        '
        Me.device5ActivePictureBox.Image = My.Resources.Resources.T5__enabled
        resources.ApplyResources(Me.device5ActivePictureBox, "device5ActivePictureBox")
        Me.device5ActivePictureBox.Name = "device5ActivePictureBox"
        Me.device5ActivePictureBox.TabStop = False
        '
        'device4ActivePictureBox
        '
        Me.device4ActivePictureBox.Image = My.Resources.Resources.T4__enabled
        resources.ApplyResources(Me.device4ActivePictureBox, "device4ActivePictureBox")
        Me.device4ActivePictureBox.Name = "device4ActivePictureBox"
        Me.device4ActivePictureBox.TabStop = False
        '
        'device3ActivePictureBox
        '
        Me.device3ActivePictureBox.Image = My.Resources.Resources.T3__enabled
        resources.ApplyResources(Me.device3ActivePictureBox, "device3ActivePictureBox")
        Me.device3ActivePictureBox.Name = "device3ActivePictureBox"
        Me.device3ActivePictureBox.TabStop = False
        '
        'device2ActivePictureBox
        '
        Me.device2ActivePictureBox.Image = My.Resources.Resources.T2__enabled
        resources.ApplyResources(Me.device2ActivePictureBox, "device2ActivePictureBox")
        Me.device2ActivePictureBox.Name = "device2ActivePictureBox"
        Me.device2ActivePictureBox.TabStop = False
        '
        'device1ActivePictureBox
        '
        Me.device1ActivePictureBox.Image = My.Resources.Resources.T1__enabled
        resources.ApplyResources(Me.device1ActivePictureBox, "device1ActivePictureBox")
        Me.device1ActivePictureBox.Name = "device1ActivePictureBox"
        Me.device1ActivePictureBox.TabStop = False
        '
        'serverDiskSpaceLabel
        '
        Me.serverDiskSpaceLabel.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.serverDiskSpaceLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.serverDiskSpaceLabel.Image = My.Resources.Resources.gray_bar32bitV3
        resources.ApplyResources(Me.serverDiskSpaceLabel, "serverDiskSpaceLabel")
        Me.serverDiskSpaceLabel.Name = "serverDiskSpaceLabel"
        '
        'VideoSettingsLinkLabel
        '
        Me.VideoSettingsLinkLabel.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.VideoSettingsLinkLabel.Image = My.Resources.Resources.gray_bar32bitV3
        resources.ApplyResources(Me.VideoSettingsLinkLabel, "VideoSettingsLinkLabel")
        Me.VideoSettingsLinkLabel.LinkBehavior = System.Windows.Forms.LinkBehavior.AlwaysUnderline
        Me.VideoSettingsLinkLabel.LinkColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.VideoSettingsLinkLabel.Name = "VideoSettingsLinkLabel"
        Me.VideoSettingsLinkLabel.TabStop = True
        Me.VideoSettingsLinkLabel.VisitedLinkColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        '
        'step3Label
        '
        Me.step3Label.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        resources.ApplyResources(Me.step3Label, "step3Label")
        Me.step3Label.Image = My.Resources.Resources.gray_bar32bitV3
        Me.step3Label.Name = "step3Label"
        '
        'step1Label
        '
        Me.step1Label.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        resources.ApplyResources(Me.step1Label, "step1Label")
        Me.step1Label.Image = My.Resources.Resources.gray_bar32bitV3
        Me.step1Label.Name = "step1Label"
        '
        'step2Label
        '
        Me.step2Label.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        resources.ApplyResources(Me.step2Label, "step2Label")
        Me.step2Label.Image = My.Resources.Resources.gray_bar32bitV3
        Me.step2Label.Name = "step2Label"
        '
        'optimisationStatusLabel
        '
        resources.ApplyResources(Me.optimisationStatusLabel, "optimisationStatusLabel")
        Me.optimisationStatusLabel.Name = "optimisationStatusLabel"
        '
        'step2ListView
        '
        Me.step2ListView.AllowDrop = True
        Me.step2ListView.BackColor = System.Drawing.Color.White
        Me.step2ListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.editQueueItemColumnHeader})
        Me.step2ListView.ForeColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.step2ListView.FullRowSelect = True
        Me.step2ListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        resources.ApplyResources(Me.step2ListView, "step2ListView")
        Me.step2ListView.Name = "step2ListView"
        Me.step2ListView.UseCompatibleStateImageBehavior = False
        Me.step2ListView.View = System.Windows.Forms.View.Details
        '
        'editQueueItemColumnHeader
        '
        resources.ApplyResources(Me.editQueueItemColumnHeader, "editQueueItemColumnHeader")
        '
        'startOptimiseButton
        '
        Me.startOptimiseButton.BackgroundImage = My.Resources.Resources.button_168x64
        Me.startOptimiseButton.BackgroundImageDisabled = Nothing
        Me.startOptimiseButton.BackgroundImageEnabled = Nothing
        resources.ApplyResources(Me.startOptimiseButton, "startOptimiseButton")
        Me.startOptimiseButton.FlatAppearance.BorderSize = 0
        Me.startOptimiseButton.Name = "startOptimiseButton"
        Me.startOptimiseButton.TextToDraw = ""
        '
        'startEditButton
        '
        Me.startEditButton.BackgroundImage = My.Resources.Resources.button_168x64
        Me.startEditButton.BackgroundImageDisabled = Nothing
        Me.startEditButton.BackgroundImageEnabled = Nothing
        resources.ApplyResources(Me.startEditButton, "startEditButton")
        Me.startEditButton.FlatAppearance.BorderSize = 0
        Me.startEditButton.Name = "startEditButton"
        Me.startEditButton.TextToDraw = ""
        '
        'step3ListView
        '
        Me.step3ListView.BackColor = System.Drawing.Color.White
        Me.step3ListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.optimiseQueueColumnHeader, Me.errorColumnHeader})
        Me.step3ListView.ForeColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.step3ListView.FullRowSelect = True
        Me.step3ListView.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.step3ListView.HideSelection = False
        resources.ApplyResources(Me.step3ListView, "step3ListView")
        Me.step3ListView.Name = "step3ListView"
        Me.step3ListView.UseCompatibleStateImageBehavior = False
        Me.step3ListView.View = System.Windows.Forms.View.Details
        '
        'optimiseQueueColumnHeader
        '
        resources.ApplyResources(Me.optimiseQueueColumnHeader, "optimiseQueueColumnHeader")
        '
        'errorColumnHeader
        '
        resources.ApplyResources(Me.errorColumnHeader, "errorColumnHeader")
        '
        'CDVRMultipleCaptureDevices
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer), CType(CType(248, Byte), Integer))
        Me.Controls.Add(Me.optimisationStatusLabel)
        Me.Controls.Add(Me.encodingTimeRemainingLabel)
        Me.Controls.Add(Me.localDiskSpaceLabel)
        Me.Controls.Add(Me.step2ListView)
        Me.Controls.Add(Me.device6InActivePictureBox)
        Me.Controls.Add(Me.safeModeCheckBox)
        Me.Controls.Add(Me.noCaptureDevicesLabel)
        Me.Controls.Add(Me.device5InActivePictureBox)
        Me.Controls.Add(Me.encodingTimeRemainingValueLabel)
        Me.Controls.Add(Me.device4InActivePictureBox)
        Me.Controls.Add(Me.device3InActivePictureBox)
        Me.Controls.Add(Me.device2InActivePictureBox)
        Me.Controls.Add(Me.device1InActivePictureBox)
        Me.Controls.Add(Me.device6ActivePictureBox)
        Me.Controls.Add(Me.device5ActivePictureBox)
        Me.Controls.Add(Me.device4ActivePictureBox)
        Me.Controls.Add(Me.device3ActivePictureBox)
        Me.Controls.Add(Me.device2ActivePictureBox)
        Me.Controls.Add(Me.device1ActivePictureBox)
        Me.Controls.Add(Me.serverDiskSpaceLabel)
        Me.Controls.Add(Me.startOptimiseButton)
        Me.Controls.Add(Me.VideoSettingsLinkLabel)
        Me.Controls.Add(Me.step3Label)
        Me.Controls.Add(Me.step1Label)
        Me.Controls.Add(Me.step2Label)
        Me.Controls.Add(Me.startEditButton)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.optimiseProgressBar)
        Me.Controls.Add(Me.step3ListView)
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer), CType(CType(40, Byte), Integer))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.Name = "CDVRMultipleCaptureDevices"
        Me.editContextMenu.ResumeLayout(False)
        CType(Me.device6InActivePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.device5InActivePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.device4InActivePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.device3InActivePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.device2InActivePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.device1InActivePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.device6ActivePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.device5ActivePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.device4ActivePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.device3ActivePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.device2ActivePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.device1ActivePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    ''' <summary>
    ''' The closing message is logged before the listener is closed and removed, so it is written
    ''' while the listener is still attached.
    ''' </summary>
    Private Sub CDVRMultipleCaptureDevices_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Runs from the form's Disposed event, so this entry is written as teardown finishes;
        ' vbCrLf ends it with a carriage return and line feed.
        Log("DVR is cleaned up and ready to exit." & vbCrLf)
        ' Keep this as the handler's last step, since any later Log call would come after
        ' _logWriter is closed and removed.
        CaptureAndConvert.Utilities.Logger.CloseLogFileAndRemoveFromTraceListener(_logWriter)
    End Sub

End Class
