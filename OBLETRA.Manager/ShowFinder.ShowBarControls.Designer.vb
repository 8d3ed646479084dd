Partial Class ShowFinder
	Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    Private WithEvents ToolTipSource As System.Windows.Forms.ToolTip
    Private WithEvents greenbarTimer As System.Timers.Timer
    Private WithEvents orangebarTimer As System.Timers.Timer
    Private WithEvents fadeInTimer As System.Timers.Timer
    Private WithEvents navigateIconImageList As System.Windows.Forms.ImageList
    Private WithEvents ListViewContextMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents lblAudioPlaybackRate As System.Windows.Forms.Label
    Friend WithEvents cmbAudoPlaybackRate As CV247ComboBox
    Friend WithEvents shortStrokeTimer As MyTimer
    Friend WithEvents txtBoxTimePoint As System.Windows.Forms.TextBox
    Friend WithEvents pbOK As CV247Button
    Friend WithEvents pbCancel As CV247Button
    Friend WithEvents pbInsertBreakPoint As CV247Button
    Friend WithEvents pbGoToTime As CV247Button
    Private WithEvents plPlayer As System.Windows.Forms.Panel
    Private WithEvents miRename As System.Windows.Forms.MenuItem
    Private WithEvents miMerge As System.Windows.Forms.MenuItem
    Private WithEvents miAutoSegment As System.Windows.Forms.MenuItem
    Friend WithEvents pnlBackground As OBLETRA.Manager.CV247Panel
    Friend WithEvents pnlPlayer As OBLETRA.Manager.CV247Panel
    Private WithEvents showBarCurrentTimeLabel As System.Windows.Forms.Label
    Private WithEvents showBarBtn As OBLETRA.CV247Button
    Private WithEvents showBarRightPictureBox As System.Windows.Forms.PictureBox
    Private WithEvents showBarLeftPictureBox As System.Windows.Forms.PictureBox
    Private WithEvents lblSeparator As System.Windows.Forms.Label
    Private WithEvents btnLeftPosition As OBLETRA.CV247Button
    Private WithEvents btnRightPosition As OBLETRA.CV247Button
    Private WithEvents lblLeftCon4 As System.Windows.Forms.Label
    Private WithEvents orangebarPictureBox As System.Windows.Forms.PictureBox
    Private WithEvents lblRightCon2 As System.Windows.Forms.Label
    Private WithEvents lblLeftCon2 As System.Windows.Forms.Label
    Private WithEvents showBarEndTimeLabel As System.Windows.Forms.Label
    Private WithEvents showBarStartTimeLabel As System.Windows.Forms.Label
    Private WithEvents lblOrangeBarStartTime As System.Windows.Forms.Label
    Private WithEvents lblRightCon1 As System.Windows.Forms.Label
    Private WithEvents lblLeftCon1 As System.Windows.Forms.Label
    Private WithEvents lblRightCon3 As System.Windows.Forms.Label
    Private WithEvents lblLeftCon3 As System.Windows.Forms.Label
    Private WithEvents lblOrangeBarEndTimeLabel As System.Windows.Forms.Label
    Private WithEvents pbDuration As System.Windows.Forms.PictureBox

#End Region

End Class
