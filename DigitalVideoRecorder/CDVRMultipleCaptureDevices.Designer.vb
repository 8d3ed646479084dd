Partial Public Class CDVRMultipleCaptureDevices
    Inherits System.Windows.Forms.Form

    Friend WithEvents optimiseQueueColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents startOptimiseButton As DVRButton
    Friend WithEvents optimiseProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents step1Label As System.Windows.Forms.Label
    Friend WithEvents step2Label As System.Windows.Forms.Label
    Friend WithEvents step3Label As System.Windows.Forms.Label
    Friend WithEvents VideoSettingsLinkLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents serverDiskSpaceLabel As System.Windows.Forms.Label
    Friend WithEvents device1ActivePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents device2ActivePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents device3ActivePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents device4ActivePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents device5ActivePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents device6ActivePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents device1InActivePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents device2InActivePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents device3InActivePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents device4InActivePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents device5InActivePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents device6InActivePictureBox As System.Windows.Forms.PictureBox
    Friend WithEvents noCaptureDevicesLabel As System.Windows.Forms.Label
    Friend WithEvents lowHDSpaceDetectTimer As System.Windows.Forms.Timer
    Friend WithEvents encodingTimeRemainingValueLabel As System.Windows.Forms.Label
    Friend WithEvents safeModeCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents editContextMenu As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents RebuildIndexToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents EditRecordingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DeleteToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem3 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents PreviewRecordingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents SaveVideoAsToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripMenuItem2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents AddAnExistingDigitalRecordingToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents RefreshToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents localDiskSpaceLabel As System.Windows.Forms.LinkLabel
    Friend WithEvents errorColumnHeader As System.Windows.Forms.ColumnHeader
    Friend WithEvents encodingTimeRemainingLabel As System.Windows.Forms.Label
End Class
