Partial Class ElvaRiaSubtitleEditForm
    Inherits System.Windows.Forms.Form

    Private WithEvents pnlPlayer As SuibianPanel
    Private WithEvents dsSubtitle As DorvoVel.CvSubtitleSet
    Private WithEvents trkProgress As System.Windows.Forms.TrackBar
    Private WithEvents btnPlayOrPause As System.Windows.Forms.Button
    Private WithEvents btnStop As System.Windows.Forms.Button
    Private WithEvents cmsSubtitleItem As System.Windows.Forms.ContextMenuStrip
    Private WithEvents cmsSubtitleItemAdd As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents cmsSubtitleItemSplit As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents cmsSubtitleItemMerge As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents cmsSubtitleItemRemove As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents cmsSubtitleItemInsert As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents txtSubtitlePreview As System.Windows.Forms.RichTextBox
    Private WithEvents lblStatusInfo As System.Windows.Forms.ToolStripStatusLabel
    Private WithEvents barStatus As System.Windows.Forms.StatusStrip
    Private WithEvents msEditor As System.Windows.Forms.MenuStrip
    Private WithEvents miFileImport As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miFileSave As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miFileSaveAs As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miEditSelectAll As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miHelpAbout As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miFileExit As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miFile As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miEdit As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miHelp As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miEditCreateNewSubtitleItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miEditSaveCreatedItem As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miEditClearSelection As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miEditRemoveSelectedSubtitleItems As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents txtCurrentTimeEdit As TimeSelectionBox
    Private WithEvents lblStartTime As System.Windows.Forms.Label
    Private WithEvents lblEndTime As System.Windows.Forms.Label
    Private WithEvents txtStartTimeEdit As TimeSelectionBox
    Private WithEvents txtEndTimeEdit As TimeSelectionBox
    Private WithEvents miOption As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miFileExport As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miOptionAutoCreateNew As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents cmsSubtitleItemPlayFromHere As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents cmsSubtitleItemSepPlayback As System.Windows.Forms.ToolStripSeparator
    Private WithEvents cmsSubtitleItemPlayCurrentSectionOnly As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miFileOpenSubtitleFile As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents miFileSepOpen As System.Windows.Forms.ToolStripSeparator
    Private WithEvents miFileSepSave As System.Windows.Forms.ToolStripSeparator
    Private WithEvents miFileSepFileLibrary As System.Windows.Forms.ToolStripSeparator
    Private WithEvents miEditSelection As System.Windows.Forms.ToolStripSeparator
    Private WithEvents miEditSaveItem As System.Windows.Forms.ToolStripSeparator
    Private WithEvents miFileSepMovieOpen As System.Windows.Forms.ToolStripSeparator
    Private WithEvents miFileOpenMovieFile As System.Windows.Forms.ToolStripMenuItem
    Private WithEvents lblCurrentTime As System.Windows.Forms.Label
    Private WithEvents btnSaveEdit As System.Windows.Forms.Button
    Private WithEvents btnCancelEdit As System.Windows.Forms.Button
    Private WithEvents txtSubtitleText As System.Windows.Forms.RichTextBox

End Class
