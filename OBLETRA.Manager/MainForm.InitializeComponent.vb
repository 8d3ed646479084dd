Imports System.Threading
Imports System.ComponentModel
Imports ElvaRia.Base
Imports ElvaRia.Res
Imports ElvaRia.Components
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.DVRUtility
Imports ElvaRia.Components.ProfileManager
Imports System.Windows.Forms.ToolBar
Imports CaptureAndConvert
Imports System.Timers
Imports System.Runtime.InteropServices
Imports XPTable.Models
Imports XPTable.Editors
Imports XPTable.Renderers
Imports OBLETRA.Manager.Utility
Imports OBLETRA.Manager.MediaItem
Imports OBLETRA.Manager.Templates
Imports OBLETRA.Manager.DigitalProgram
Imports OBLETRA.Manager.PPClient
Imports System.Security.Cryptography
Imports System.Drawing
Imports System.Windows.Forms
Imports OBLETRA.Manager.Database.CloudApi.StitchApi
Imports ElvaRia.PlayerComponent
Imports System.Linq
Imports ElvaRia.Components.CustomClass
Imports System.ServiceProcess
Imports ElvaRia.Upload.Components.CV247Upload
Imports OBLETRA.Lucene.Net.Util.Parameter
Imports ElvaRia.Components.RenameCategoriesWizard
Imports OBLETRA.Manager.Viewer
Imports OBLETRA.Manager.Upload
Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IServiceProvider

#Region "Windows Form Designer generated code "

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MainForm))
        Me.TranscodeForAShowContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EditShowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RemoveShowToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.convertDropDownMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miImport = New System.Windows.Forms.ToolStripMenuItem()
        Me.miExportMPEG4_Standalone = New System.Windows.Forms.ToolStripMenuItem()
        Me.miExportMPEG4_240 = New System.Windows.Forms.ToolStripMenuItem()
        Me.miExportMPEG4_720 = New System.Windows.Forms.ToolStripMenuItem()
        Me.miExportMP3_32k = New System.Windows.Forms.ToolStripMenuItem()
        Me.miExportMP3_128k = New System.Windows.Forms.ToolStripMenuItem()
        Me.miExportWMV = New System.Windows.Forms.ToolStripMenuItem()
        Me.transcodeQueueForShowsPanelAnimationTimer = New System.Windows.Forms.Timer(Me.components)
        Me.conMenuSearch = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.ToolStripMenuItemBroadcastDate = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemChannel = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItemTitle = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuASC = New System.Windows.Forms.ToolStripMenuItem()
        Me.toolStripMenuDES = New System.Windows.Forms.ToolStripMenuItem()
        Me.outputFileSaveDialog = New System.Windows.Forms.SaveFileDialog()
        Me.ToolTip = New System.Windows.Forms.ToolTip(Me.components)
        Me.pbLiveStream = New System.Windows.Forms.PictureBox()
        Me.picBoxFootPedalSettings = New System.Windows.Forms.Button()
        Me.videoSettingsButton = New System.Windows.Forms.Button()
        Me.transcodeQueueForShowsButton = New System.Windows.Forms.Button()
        Me.PB247Logo = New System.Windows.Forms.PictureBox()
        Me.transcodeQueueForAShowColumnModel = New XPTable.Models.ColumnModel()
        Me.colTrsQueueSubmitShow = New XPTable.Models.ImageColumn()
        Me.colTrsQueueTitle = New XPTable.Models.TextColumn()
        Me.colTrsQueueCustomer = New XPTable.Models.TextColumn()
        Me.colTrsQueueStatus = New XPTable.Models.TextColumn()
        Me.colTrsQueueProgress = New XPTable.Models.ProgressBarColumn()
        Me.colTrsQueueAction = New XPTable.Models.ButtonColumn()
        Me.colError = New XPTable.Models.ImageColumn()
        Me.transcodeQueueForAShowQueueTableModel = New XPTable.Models.TableModel()
        Me.editingQueueColumnModel = New XPTable.Models.ColumnModel()
        Me.editQueueDay = New XPTable.Models.TextColumn()
        Me.editQueueDate = New XPTable.Models.TextColumn()
        Me.editQueueTime = New XPTable.Models.TextColumn()
        Me.editQueueFindShow = New XPTable.Models.ButtonColumn()
        Me.editQueueRecordStatusIcon = New XPTable.Models.ImageColumn()
        Me.editingQueueTableModel = New XPTable.Models.TableModel()
        Me.transcodeQueueForShowsTableColumnModel = New XPTable.Models.ColumnModel()
        Me.colCnvQueueSubmitShow = New XPTable.Models.ImageColumn()
        Me.colCnvQueueTitle = New XPTable.Models.TextColumn()
        Me.colCnvQueueLocation = New XPTable.Models.TextColumn()
        Me.colCnvQueueStatus = New XPTable.Models.TextColumn()
        Me.colCnvQueueProgress = New XPTable.Models.ProgressBarColumn()
        Me.colCnvQueueAction = New XPTable.Models.ButtonColumn()
        Me.transcodeQueueForShowsTableModel = New XPTable.Models.TableModel()
        Me.BackgroundPanel = New CV247Panel()
        Me.labelVersion = New System.Windows.Forms.Label()
        Me.TVRecordingsPanel = New System.Windows.Forms.Panel()
        Me.txtSearch1 = New CV247TextBox()
        Me.txtSearch2 = New CV247TextBox()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblDiskSpace = New System.Windows.Forms.Label()
        Me.lblSelectedChannel = New System.Windows.Forms.Label()
        Me.btnSearch1 = New System.Windows.Forms.Button()
        Me.edqRefreshLabel = New System.Windows.Forms.Label()
        Me.PBLine2 = New System.Windows.Forms.PictureBox()
        Me.LabelAvailPrograms = New System.Windows.Forms.Label()
        Me.PBLine = New System.Windows.Forms.PictureBox()
        Me.tcqRefreshLabel = New System.Windows.Forms.Label()
        Me.transcodeQueueForAShowTable = New XPTable.Models.Table()
        Me.LabelAvailTVRec = New System.Windows.Forms.Label()
        Me.editingQueueTable = New XPTable.Models.Table()
        Me.pnlSearchResults = New System.Windows.Forms.Panel()
        Me.pictureBoxOrderBy = New System.Windows.Forms.PictureBox()
        Me.btnSearch2 = New System.Windows.Forms.Button()
        Me.lblSearchResults = New System.Windows.Forms.Label()
        Me.PictureBox2 = New System.Windows.Forms.PictureBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.transcodeQueueForShowsPanel = New System.Windows.Forms.Panel()
        Me.transcodeQueueForShowsTable = New XPTable.Models.Table()
        Me.LabelConversionQueue = New System.Windows.Forms.Label()
        Me.channelLabelsPanel = New CV247Panel()
        Me.TranscodeForAShowContextMenu.SuspendLayout()
        Me.convertDropDownMenu.SuspendLayout()
        Me.conMenuSearch.SuspendLayout()
        CType(Me.pbLiveStream, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PB247Logo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.BackgroundPanel.SuspendLayout()
        Me.TVRecordingsPanel.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.PBLine2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PBLine, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.transcodeQueueForAShowTable, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.editingQueueTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSearchResults.SuspendLayout()
        CType(Me.pictureBoxOrderBy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.transcodeQueueForShowsPanel.SuspendLayout()
        CType(Me.transcodeQueueForShowsTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TranscodeForAShowContextMenu
        '
        Me.TranscodeForAShowContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditShowToolStripMenuItem, Me.RemoveShowToolStripMenuItem})
        Me.TranscodeForAShowContextMenu.Name = "TranscodeForAShowContextMenu"
        Me.TranscodeForAShowContextMenu.Size = New System.Drawing.Size(150, 48)
        '
        'EditShowToolStripMenuItem
        '
        Me.EditShowToolStripMenuItem.Name = "EditShowToolStripMenuItem"
        Me.EditShowToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.EditShowToolStripMenuItem.Text = "Edit Show"
        '
        'RemoveShowToolStripMenuItem
        '
        Me.RemoveShowToolStripMenuItem.Name = "RemoveShowToolStripMenuItem"
        Me.RemoveShowToolStripMenuItem.Size = New System.Drawing.Size(149, 22)
        Me.RemoveShowToolStripMenuItem.Text = "Remove Show"
        '
        'convertDropDownMenu
        '
        Me.convertDropDownMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miImport, Me.miExportMPEG4_Standalone, Me.miExportMPEG4_240, Me.miExportMPEG4_720, Me.miExportMP3_32k, Me.miExportMP3_128k, Me.miExportWMV})
        Me.convertDropDownMenu.Name = "ImportContextMenuStrip"
        Me.convertDropDownMenu.Size = New System.Drawing.Size(206, 172)
        '
        'miImport
        '
        Me.miImport.Name = "miImport"
        Me.miImport.Size = New System.Drawing.Size(205, 24)
        Me.miImport.Text = "Import to Library"
        '
        'miExportMPEG4_Standalone
        '
        Me.miExportMPEG4_Standalone.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.miExportMPEG4_Standalone.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.miExportMPEG4_Standalone.Name = "miExportMPEG4_Standalone"
        Me.miExportMPEG4_Standalone.Size = New System.Drawing.Size(205, 24)
        Me.miExportMPEG4_Standalone.Text = "Export to MPEG-4"
        '
        'miExportMPEG4_240
        '
        Me.miExportMPEG4_240.Name = "miExportMPEG4_240"
        Me.miExportMPEG4_240.Size = New System.Drawing.Size(205, 24)
        Me.miExportMPEG4_240.Text = "Export to MPEG-4 (240p)"
        '
        'miExportMPEG4_720
        '
        Me.miExportMPEG4_720.Name = "miExportMPEG4_720"
        Me.miExportMPEG4_720.Size = New System.Drawing.Size(205, 24)
        Me.miExportMPEG4_720.Text = "Export to MPEG-4 (720p)"
        '
        'miExportMP3_32k
        '
        Me.miExportMP3_32k.Name = "miExportMP3_32k"
        Me.miExportMP3_32k.Size = New System.Drawing.Size(205, 24)
        Me.miExportMP3_32k.Text = "Export to MP3 (32 kbps)"
        '
        'miExportMP3_128k
        '
        Me.miExportMP3_128k.Name = "miExportMP3_128k"
        Me.miExportMP3_128k.Size = New System.Drawing.Size(205, 24)
        Me.miExportMP3_128k.Text = "Export to MP3 (128 kbps)"
        '
        'miExportWMV
        '
        Me.miExportWMV.Name = "miExportWMV"
        Me.miExportWMV.Size = New System.Drawing.Size(205, 24)
        Me.miExportWMV.Text = "Export to WMV"
        '
        'transcodeQueueForShowsPanelAnimationTimer
        '
        Me.transcodeQueueForShowsPanelAnimationTimer.Interval = 20
        '
        'conMenuSearch
        '
        Me.conMenuSearch.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripMenuItemBroadcastDate, Me.ToolStripMenuItemChannel, Me.ToolStripMenuItemTitle})
        Me.conMenuSearch.Name = "conMenuSearch"
        Me.conMenuSearch.Size = New System.Drawing.Size(154, 70)
        '
        'ToolStripMenuItemBroadcastDate
        '
        Me.ToolStripMenuItemBroadcastDate.Name = "ToolStripMenuItemBroadcastDate"
        Me.ToolStripMenuItemBroadcastDate.Size = New System.Drawing.Size(153, 22)
        Me.ToolStripMenuItemBroadcastDate.Text = "Broadcast Date"
        '
        'ToolStripMenuItemChannel
        '
        Me.ToolStripMenuItemChannel.Name = "ToolStripMenuItemChannel"
        Me.ToolStripMenuItemChannel.Size = New System.Drawing.Size(153, 22)
        Me.ToolStripMenuItemChannel.Text = "Channel "
        '
        'ToolStripMenuItemTitle
        '
        Me.ToolStripMenuItemTitle.Name = "ToolStripMenuItemTitle"
        Me.ToolStripMenuItemTitle.Size = New System.Drawing.Size(153, 22)
        Me.ToolStripMenuItemTitle.Text = "Title "
        '
        'toolStripMenuASC
        '
        Me.toolStripMenuASC.Name = "toolStripMenuASC"
        Me.toolStripMenuASC.Size = New System.Drawing.Size(32, 19)
        '
        'toolStripMenuDES
        '
        Me.toolStripMenuDES.Name = "toolStripMenuDES"
        Me.toolStripMenuDES.Size = New System.Drawing.Size(32, 19)
        '
        'outputFileSaveDialog
        '
        Me.outputFileSaveDialog.DefaultExt = "mov"
        Me.outputFileSaveDialog.SupportMultiDottedExtensions = True
        '
        'pbLiveStream
        '
        Me.pbLiveStream.BackColor = System.Drawing.Color.Transparent
        Me.pbLiveStream.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.pbLiveStream.Cursor = System.Windows.Forms.Cursors.Hand
        Me.pbLiveStream.Image = Global.OBLETRA.Manager.My.Resources.Resources.live_preview_icon
        Me.pbLiveStream.Location = New System.Drawing.Point(45, 9)
        Me.pbLiveStream.Name = "pbLiveStream"
        Me.pbLiveStream.Size = New System.Drawing.Size(19, 18)
        Me.pbLiveStream.TabIndex = 108
        Me.pbLiveStream.TabStop = False
        Me.ToolTip.SetToolTip(Me.pbLiveStream, "Live Preview")
        Me.pbLiveStream.Visible = False
        '
        'picBoxFootPedalSettings
        '
        Me.picBoxFootPedalSettings.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picBoxFootPedalSettings.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(152, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.picBoxFootPedalSettings.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.picBoxFootPedalSettings.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picBoxFootPedalSettings.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.picBoxFootPedalSettings.ForeColor = System.Drawing.Color.White
        Me.picBoxFootPedalSettings.Location = New System.Drawing.Point(15, 571)
        Me.picBoxFootPedalSettings.Name = "picBoxFootPedalSettings"
        Me.picBoxFootPedalSettings.Size = New System.Drawing.Size(185, 32)
        Me.picBoxFootPedalSettings.TabIndex = 47
        Me.picBoxFootPedalSettings.TabStop = False
        Me.picBoxFootPedalSettings.Text = "Foot Pedal Settings"
        Me.picBoxFootPedalSettings.UseVisualStyleBackColor = False
        Me.picBoxFootPedalSettings.Visible = False
        '
        'videoSettingsButton
        '
        Me.videoSettingsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.videoSettingsButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(152, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.videoSettingsButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.videoSettingsButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.videoSettingsButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.videoSettingsButton.ForeColor = System.Drawing.Color.White
        Me.videoSettingsButton.Location = New System.Drawing.Point(15, 527)
        Me.videoSettingsButton.Name = "videoSettingsButton"
        Me.videoSettingsButton.Size = New System.Drawing.Size(185, 32)
        Me.videoSettingsButton.TabIndex = 46
        Me.videoSettingsButton.TabStop = False
        Me.videoSettingsButton.Text = "Video Settings"
        Me.videoSettingsButton.UseVisualStyleBackColor = False
        Me.videoSettingsButton.Visible = False
        '
        'transcodeQueueForShowsButton
        '
        Me.transcodeQueueForShowsButton.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.transcodeQueueForShowsButton.BackColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(152, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.transcodeQueueForShowsButton.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.transcodeQueueForShowsButton.Cursor = System.Windows.Forms.Cursors.Hand
        Me.transcodeQueueForShowsButton.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.transcodeQueueForShowsButton.ForeColor = System.Drawing.Color.White
        Me.transcodeQueueForShowsButton.Location = New System.Drawing.Point(15, 618)
        Me.transcodeQueueForShowsButton.Name = "transcodeQueueForShowsButton"
        Me.transcodeQueueForShowsButton.Size = New System.Drawing.Size(185, 32)
        Me.transcodeQueueForShowsButton.TabIndex = 45
        Me.transcodeQueueForShowsButton.TabStop = False
        Me.transcodeQueueForShowsButton.Text = "Conversion Queue"
        Me.transcodeQueueForShowsButton.UseVisualStyleBackColor = False
        '
        'PB247Logo
        '
        Me.PB247Logo.Image = Global.OBLETRA.Manager.My.Resources.Resources.elvaria_247_logo
        Me.PB247Logo.Location = New System.Drawing.Point(701, 19)
        Me.PB247Logo.Name = "PB247Logo"
        Me.PB247Logo.Size = New System.Drawing.Size(215, 27)
        Me.PB247Logo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PB247Logo.TabIndex = 44
        Me.PB247Logo.TabStop = False
        '
        'transcodeQueueForAShowColumnModel
        '
        Me.transcodeQueueForAShowColumnModel.Columns.AddRange(New XPTable.Models.Column() {Me.colTrsQueueSubmitShow, Me.colTrsQueueTitle, Me.colTrsQueueCustomer, Me.colTrsQueueStatus, Me.colTrsQueueProgress, Me.colTrsQueueAction, Me.colError})
        Me.transcodeQueueForAShowColumnModel.HeaderHeight = 24
        '
        'colTrsQueueSubmitShow
        '
        Me.colTrsQueueSubmitShow.DrawText = False
        Me.colTrsQueueSubmitShow.Width = 16
        '
        'colTrsQueueTitle
        '
        Me.colTrsQueueTitle.Editable = False
        Me.colTrsQueueTitle.NoWrap = True
        Me.colTrsQueueTitle.Width = 200
        '
        'colTrsQueueCustomer
        '
        Me.colTrsQueueCustomer.Editable = False
        Me.colTrsQueueCustomer.NoWrap = True
        Me.colTrsQueueCustomer.Width = 70
        '
        'colTrsQueueStatus
        '
        Me.colTrsQueueStatus.Editable = False
        Me.colTrsQueueStatus.Width = 129
        '
        'colTrsQueueProgress
        '
        Me.colTrsQueueProgress.Sortable = False
        Me.colTrsQueueProgress.Width = 89
        '
        'colTrsQueueAction
        '
        Me.colTrsQueueAction.Selectable = True
        Me.colTrsQueueAction.Text = "Import"
        Me.colTrsQueueAction.Width = 96
        '
        'colError
        '
        Me.colError.DrawText = False
        Me.colError.ImageOnRight = True
        Me.colError.Width = 22
        '
        'transcodeQueueForAShowQueueTableModel
        '
        Me.transcodeQueueForAShowQueueTableModel.RowHeight = 21
        '
        'editingQueueColumnModel
        '
        Me.editingQueueColumnModel.Columns.AddRange(New XPTable.Models.Column() {Me.editQueueDay, Me.editQueueDate, Me.editQueueTime, Me.editQueueFindShow, Me.editQueueRecordStatusIcon})
        Me.editingQueueColumnModel.HeaderHeight = 24
        '
        'editQueueDay
        '
        Me.editQueueDay.Editable = False
        Me.editQueueDay.Width = 120
        '
        'editQueueDate
        '
        Me.editQueueDate.Editable = False
        Me.editQueueDate.Width = 140
        '
        'editQueueTime
        '
        Me.editQueueTime.Editable = False
        Me.editQueueTime.Width = 180
        '
        'editQueueFindShow
        '
        Me.editQueueFindShow.Selectable = True
        Me.editQueueFindShow.Width = 85
        '
        'editQueueRecordStatusIcon
        '
        Me.editQueueRecordStatusIcon.DrawText = False
        Me.editQueueRecordStatusIcon.Width = 60
        '
        'editingQueueTableModel
        '
        Me.editingQueueTableModel.RowHeight = 21
        '
        'transcodeQueueForShowsTableColumnModel
        '
        Me.transcodeQueueForShowsTableColumnModel.Columns.AddRange(New XPTable.Models.Column() {Me.colCnvQueueSubmitShow, Me.colCnvQueueTitle, Me.colCnvQueueLocation, Me.colCnvQueueStatus, Me.colCnvQueueProgress, Me.colCnvQueueAction})
        Me.transcodeQueueForShowsTableColumnModel.HeaderHeight = 24
        '
        'colCnvQueueSubmitShow
        '
        Me.colCnvQueueSubmitShow.Width = 30
        '
        'colCnvQueueTitle
        '
        Me.colCnvQueueTitle.Editable = False
        Me.colCnvQueueTitle.Width = 210
        '
        'colCnvQueueLocation
        '
        Me.colCnvQueueLocation.Editable = False
        Me.colCnvQueueLocation.NoWrap = True
        Me.colCnvQueueLocation.Width = 96
        '
        'colCnvQueueStatus
        '
        Me.colCnvQueueStatus.Editable = False
        Me.colCnvQueueStatus.Width = 98
        '
        'colCnvQueueProgress
        '
        Me.colCnvQueueProgress.Width = 108
        '
        'colCnvQueueAction
        '
        Me.colCnvQueueAction.Selectable = True
        Me.colCnvQueueAction.Width = 98
        '
        'transcodeQueueForShowsTableModel
        '
        Me.transcodeQueueForShowsTableModel.RowHeight = 21
        '
        'BackgroundPanel
        '
        Me.BackgroundPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.BackgroundPanel.BackColor = System.Drawing.Color.White
        Me.BackgroundPanel.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.BackgroundPanel.BorderStyle2 = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.BackgroundPanel.Controls.Add(Me.labelVersion)
        Me.BackgroundPanel.Controls.Add(Me.TVRecordingsPanel)
        Me.BackgroundPanel.Controls.Add(Me.pnlSearchResults)
        Me.BackgroundPanel.Controls.Add(Me.transcodeQueueForShowsPanel)
        Me.BackgroundPanel.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.BackgroundPanel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.BackgroundPanel.Location = New System.Drawing.Point(215, 60)
        Me.BackgroundPanel.Name = "BackgroundPanel"
        Me.BackgroundPanel.Size = New System.Drawing.Size(702, 590)
        Me.BackgroundPanel.TabIndex = 42
        '
        'labelVersion
        '
        Me.labelVersion.BackColor = System.Drawing.Color.Transparent
        Me.labelVersion.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.labelVersion.Location = New System.Drawing.Point(310, 566)
        Me.labelVersion.Name = "labelVersion"
        Me.labelVersion.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labelVersion.Size = New System.Drawing.Size(374, 16)
        Me.labelVersion.TabIndex = 28
        Me.labelVersion.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TVRecordingsPanel
        '
        Me.TVRecordingsPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TVRecordingsPanel.BackColor = System.Drawing.Color.Transparent
        Me.TVRecordingsPanel.Controls.Add(Me.txtSearch1)
        Me.TVRecordingsPanel.Controls.Add(Me.txtSearch2)
        Me.TVRecordingsPanel.Controls.Add(Me.Panel1)
        Me.TVRecordingsPanel.Controls.Add(Me.btnSearch1)
        Me.TVRecordingsPanel.Controls.Add(Me.edqRefreshLabel)
        Me.TVRecordingsPanel.Controls.Add(Me.PBLine2)
        Me.TVRecordingsPanel.Controls.Add(Me.LabelAvailPrograms)
        Me.TVRecordingsPanel.Controls.Add(Me.PBLine)
        Me.TVRecordingsPanel.Controls.Add(Me.tcqRefreshLabel)
        Me.TVRecordingsPanel.Controls.Add(Me.transcodeQueueForAShowTable)
        Me.TVRecordingsPanel.Controls.Add(Me.LabelAvailTVRec)
        Me.TVRecordingsPanel.Controls.Add(Me.editingQueueTable)
        Me.TVRecordingsPanel.Location = New System.Drawing.Point(1, 18)
        Me.TVRecordingsPanel.Name = "TVRecordingsPanel"
        Me.TVRecordingsPanel.Size = New System.Drawing.Size(686, 545)
        Me.TVRecordingsPanel.TabIndex = 17
        '
        'txtSearch1
        '
        Me.txtSearch1.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtSearch1.BackColor = System.Drawing.Color.White
        Me.txtSearch1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.txtSearch1.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.txtSearch1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.txtSearch1.Location = New System.Drawing.Point(421, 0)
        Me.txtSearch1.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.txtSearch1.Name = "txtSearch1"
        Me.txtSearch1.Size = New System.Drawing.Size(164, 26)
        Me.txtSearch1.TabIndex = 28
        Me.txtSearch1.Visible = False
        '
        'txtSearch2
        '
        Me.txtSearch2.BackColor = System.Drawing.Color.White
        Me.txtSearch2.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.txtSearch2.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.txtSearch2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.txtSearch2.Location = New System.Drawing.Point(421, 0)
        Me.txtSearch2.Margin = New System.Windows.Forms.Padding(3, 5, 3, 5)
        Me.txtSearch2.Name = "txtSearch2"
        Me.txtSearch2.Size = New System.Drawing.Size(164, 26)
        Me.txtSearch2.TabIndex = 23
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.lblDiskSpace)
        Me.Panel1.Controls.Add(Me.pbLiveStream)
        Me.Panel1.Controls.Add(Me.lblSelectedChannel)
        Me.Panel1.Location = New System.Drawing.Point(15, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(377, 34)
        Me.Panel1.TabIndex = 27
        '
        'lblDiskSpace
        '
        Me.lblDiskSpace.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblDiskSpace.AutoSize = True
        Me.lblDiskSpace.ForeColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.lblDiskSpace.Location = New System.Drawing.Point(276, 8)
        Me.lblDiskSpace.Name = "lblDiskSpace"
        Me.lblDiskSpace.Size = New System.Drawing.Size(0, 19)
        Me.lblDiskSpace.TabIndex = 105
        Me.lblDiskSpace.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSelectedChannel
        '
        Me.lblSelectedChannel.AutoSize = True
        Me.lblSelectedChannel.BackColor = System.Drawing.Color.White
        Me.lblSelectedChannel.Dock = System.Windows.Forms.DockStyle.Left
        Me.lblSelectedChannel.Font = New System.Drawing.Font("Segoe UI", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.lblSelectedChannel.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lblSelectedChannel.Location = New System.Drawing.Point(0, 0)
        Me.lblSelectedChannel.Name = "lblSelectedChannel"
        Me.lblSelectedChannel.Size = New System.Drawing.Size(50, 32)
        Me.lblSelectedChannel.TabIndex = 21
        Me.lblSelectedChannel.Text = "     "
        Me.lblSelectedChannel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'btnSearch1
        '
        Me.btnSearch1.BackColor = System.Drawing.Color.Transparent
        Me.btnSearch1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnSearch1.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSearch1.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnSearch1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSearch1.Location = New System.Drawing.Point(584, 0)
        Me.btnSearch1.Name = "btnSearch1"
        Me.btnSearch1.Size = New System.Drawing.Size(86, 26)
        Me.btnSearch1.TabIndex = 26
        Me.btnSearch1.Text = "Search"
        Me.btnSearch1.UseVisualStyleBackColor = False
        Me.btnSearch1.Visible = False
        '
        'edqRefreshLabel
        '
        Me.edqRefreshLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.edqRefreshLabel.BackColor = System.Drawing.Color.Transparent
        Me.edqRefreshLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.edqRefreshLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(152, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.edqRefreshLabel.Location = New System.Drawing.Point(626, 40)
        Me.edqRefreshLabel.Name = "edqRefreshLabel"
        Me.edqRefreshLabel.Size = New System.Drawing.Size(54, 18)
        Me.edqRefreshLabel.TabIndex = 22
        Me.edqRefreshLabel.Text = "Refresh"
        Me.edqRefreshLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'PBLine2
        '
        Me.PBLine2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PBLine2.BackColor = System.Drawing.Color.FromArgb(CType(CType(207, Byte), Integer), CType(CType(207, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.PBLine2.Location = New System.Drawing.Point(156, 343)
        Me.PBLine2.Name = "PBLine2"
        Me.PBLine2.Size = New System.Drawing.Size(460, 1)
        Me.PBLine2.TabIndex = 20
        Me.PBLine2.TabStop = False
        '
        'LabelAvailPrograms
        '
        Me.LabelAvailPrograms.BackColor = System.Drawing.Color.Transparent
        Me.LabelAvailPrograms.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LabelAvailPrograms.ForeColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.LabelAvailPrograms.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.LabelAvailPrograms.Location = New System.Drawing.Point(15, 331)
        Me.LabelAvailPrograms.Name = "LabelAvailPrograms"
        Me.LabelAvailPrograms.Size = New System.Drawing.Size(131, 24)
        Me.LabelAvailPrograms.TabIndex = 19
        Me.LabelAvailPrograms.Text = "Available Programs"
        Me.LabelAvailPrograms.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PBLine
        '
        Me.PBLine.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PBLine.BackColor = System.Drawing.Color.FromArgb(CType(CType(207, Byte), Integer), CType(CType(207, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.PBLine.Location = New System.Drawing.Point(225, 49)
        Me.PBLine.Name = "PBLine"
        Me.PBLine.Size = New System.Drawing.Size(390, 1)
        Me.PBLine.TabIndex = 13
        Me.PBLine.TabStop = False
        '
        'tcqRefreshLabel
        '
        Me.tcqRefreshLabel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcqRefreshLabel.BackColor = System.Drawing.Color.Transparent
        Me.tcqRefreshLabel.Cursor = System.Windows.Forms.Cursors.Hand
        Me.tcqRefreshLabel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(248, Byte), Integer), CType(CType(152, Byte), Integer), CType(CType(29, Byte), Integer))
        Me.tcqRefreshLabel.Location = New System.Drawing.Point(628, 334)
        Me.tcqRefreshLabel.Name = "tcqRefreshLabel"
        Me.tcqRefreshLabel.Size = New System.Drawing.Size(54, 18)
        Me.tcqRefreshLabel.TabIndex = 18
        Me.tcqRefreshLabel.Text = "Refresh"
        Me.tcqRefreshLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'transcodeQueueForAShowTable
        '
        Me.transcodeQueueForAShowTable.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.transcodeQueueForAShowTable.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.transcodeQueueForAShowTable.ColumnModel = Me.transcodeQueueForAShowColumnModel
        Me.transcodeQueueForAShowTable.ContextMenuStrip = Me.TranscodeForAShowContextMenu
        Me.transcodeQueueForAShowTable.EnableToolTips = True
        Me.transcodeQueueForAShowTable.FullRowSelect = True
        Me.transcodeQueueForAShowTable.HeaderFont = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.transcodeQueueForAShowTable.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.transcodeQueueForAShowTable.Location = New System.Drawing.Point(30, 357)
        Me.transcodeQueueForAShowTable.Name = "transcodeQueueForAShowTable"
        Me.transcodeQueueForAShowTable.NoItemsText = "Please select a recording from the table above"
        Me.transcodeQueueForAShowTable.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.transcodeQueueForAShowTable.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.transcodeQueueForAShowTable.SelectionStyle = XPTable.Models.SelectionStyle.Grid
        Me.transcodeQueueForAShowTable.Size = New System.Drawing.Size(646, 182)
        Me.transcodeQueueForAShowTable.TabIndex = 16
        Me.transcodeQueueForAShowTable.TableModel = Me.transcodeQueueForAShowQueueTableModel
        Me.transcodeQueueForAShowTable.ToolTipAutomaticDelay = 10
        Me.transcodeQueueForAShowTable.ToolTipAutoPopDelay = 30000
        Me.transcodeQueueForAShowTable.ToolTipInitialDelay = 10
        Me.transcodeQueueForAShowTable.UnfocusedSelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.transcodeQueueForAShowTable.UnfocusedSelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        '
        'LabelAvailTVRec
        '
        Me.LabelAvailTVRec.BackColor = System.Drawing.Color.Transparent
        Me.LabelAvailTVRec.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.LabelAvailTVRec.ForeColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.LabelAvailTVRec.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.LabelAvailTVRec.Location = New System.Drawing.Point(15, 37)
        Me.LabelAvailTVRec.Name = "LabelAvailTVRec"
        Me.LabelAvailTVRec.Size = New System.Drawing.Size(204, 24)
        Me.LabelAvailTVRec.TabIndex = 12
        Me.LabelAvailTVRec.Text = "Available Digital TV Recordings"
        Me.LabelAvailTVRec.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'editingQueueTable
        '
        Me.editingQueueTable.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.editingQueueTable.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.editingQueueTable.ColumnModel = Me.editingQueueColumnModel
        Me.editingQueueTable.EnableToolTips = True
        Me.editingQueueTable.FullRowSelect = True
        Me.editingQueueTable.HeaderFont = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.editingQueueTable.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.editingQueueTable.Location = New System.Drawing.Point(30, 73)
        Me.editingQueueTable.Name = "editingQueueTable"
        Me.editingQueueTable.NoItemsText = "Please select a channel on the left"
        Me.editingQueueTable.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.editingQueueTable.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.editingQueueTable.Size = New System.Drawing.Size(646, 251)
        Me.editingQueueTable.TabIndex = 11
        Me.editingQueueTable.TableModel = Me.editingQueueTableModel
        Me.editingQueueTable.Text = "0"
        Me.editingQueueTable.ToolTipAutomaticDelay = 10
        Me.editingQueueTable.ToolTipAutoPopDelay = 30000
        Me.editingQueueTable.ToolTipInitialDelay = 10
        Me.editingQueueTable.UnfocusedSelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.editingQueueTable.UnfocusedSelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        '
        'pnlSearchResults
        '
        Me.pnlSearchResults.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.pnlSearchResults.Controls.Add(Me.pictureBoxOrderBy)
        Me.pnlSearchResults.Controls.Add(Me.btnSearch2)
        Me.pnlSearchResults.Controls.Add(Me.lblSearchResults)
        Me.pnlSearchResults.Controls.Add(Me.PictureBox2)
        Me.pnlSearchResults.Controls.Add(Me.Label5)
        Me.pnlSearchResults.Location = New System.Drawing.Point(1, 18)
        Me.pnlSearchResults.Name = "pnlSearchResults"
        Me.pnlSearchResults.Size = New System.Drawing.Size(698, 569)
        Me.pnlSearchResults.TabIndex = 104
        Me.pnlSearchResults.Visible = False
        '
        'pictureBoxOrderBy
        '
        Me.pictureBoxOrderBy.Image = CType(resources.GetObject("pictureBoxOrderBy.Image"), System.Drawing.Image)
        Me.pictureBoxOrderBy.Location = New System.Drawing.Point(674, 4)
        Me.pictureBoxOrderBy.Name = "pictureBoxOrderBy"
        Me.pictureBoxOrderBy.Size = New System.Drawing.Size(16, 16)
        Me.pictureBoxOrderBy.TabIndex = 104
        Me.pictureBoxOrderBy.TabStop = False
        '
        'btnSearch2
        '
        Me.btnSearch2.BackColor = System.Drawing.Color.Transparent
        Me.btnSearch2.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.btnSearch2.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnSearch2.FlatAppearance.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.btnSearch2.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.btnSearch2.Location = New System.Drawing.Point(584, 0)
        Me.btnSearch2.Name = "btnSearch2"
        Me.btnSearch2.Size = New System.Drawing.Size(86, 26)
        Me.btnSearch2.TabIndex = 24
        Me.btnSearch2.Text = "Search"
        Me.btnSearch2.UseVisualStyleBackColor = False
        '
        'lblSearchResults
        '
        Me.lblSearchResults.BackColor = System.Drawing.Color.Transparent
        Me.lblSearchResults.Font = New System.Drawing.Font("Segoe UI", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.lblSearchResults.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.lblSearchResults.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.lblSearchResults.Location = New System.Drawing.Point(8, 0)
        Me.lblSearchResults.Name = "lblSearchResults"
        Me.lblSearchResults.Size = New System.Drawing.Size(312, 24)
        Me.lblSearchResults.TabIndex = 21
        Me.lblSearchResults.Text = "Search Results"
        Me.lblSearchResults.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'PictureBox2
        '
        Me.PictureBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.PictureBox2.BackColor = System.Drawing.Color.FromArgb(CType(CType(207, Byte), Integer), CType(CType(207, Byte), Integer), CType(CType(207, Byte), Integer))
        Me.PictureBox2.Location = New System.Drawing.Point(202, 49)
        Me.PictureBox2.Name = "PictureBox2"
        Me.PictureBox2.Size = New System.Drawing.Size(486, 1)
        Me.PictureBox2.TabIndex = 13
        Me.PictureBox2.TabStop = False
        '
        'Label5
        '
        Me.Label5.BackColor = System.Drawing.Color.White
        Me.Label5.ForeColor = System.Drawing.Color.FromArgb(CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer), CType(CType(151, Byte), Integer))
        Me.Label5.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.Label5.Location = New System.Drawing.Point(8, 37)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(216, 24)
        Me.Label5.TabIndex = 12
        Me.Label5.Text = "Available Digital TV Recordings"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'transcodeQueueForShowsPanel
        '
        Me.transcodeQueueForShowsPanel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.transcodeQueueForShowsPanel.Controls.Add(Me.transcodeQueueForShowsTable)
        Me.transcodeQueueForShowsPanel.Controls.Add(Me.LabelConversionQueue)
        Me.transcodeQueueForShowsPanel.Location = New System.Drawing.Point(1, 18)
        Me.transcodeQueueForShowsPanel.Name = "transcodeQueueForShowsPanel"
        Me.transcodeQueueForShowsPanel.Size = New System.Drawing.Size(698, 536)
        Me.transcodeQueueForShowsPanel.TabIndex = 18
        Me.transcodeQueueForShowsPanel.Visible = False
        '
        'transcodeQueueForShowsTable
        '
        Me.transcodeQueueForShowsTable.BorderStyle = System.Windows.Forms.BorderStyle.None
        Me.transcodeQueueForShowsTable.ColumnModel = Me.transcodeQueueForShowsTableColumnModel
        Me.transcodeQueueForShowsTable.EnableToolTips = True
        Me.transcodeQueueForShowsTable.FullRowSelect = True
        Me.transcodeQueueForShowsTable.HeaderFont = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.transcodeQueueForShowsTable.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.transcodeQueueForShowsTable.Location = New System.Drawing.Point(16, 48)
        Me.transcodeQueueForShowsTable.Name = "transcodeQueueForShowsTable"
        Me.transcodeQueueForShowsTable.NoItemsText = "There are no items in the conversion queue."
        Me.transcodeQueueForShowsTable.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.transcodeQueueForShowsTable.SelectionForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.transcodeQueueForShowsTable.SelectionStyle = XPTable.Models.SelectionStyle.Grid
        Me.transcodeQueueForShowsTable.Size = New System.Drawing.Size(656, 456)
        Me.transcodeQueueForShowsTable.TabIndex = 17
        Me.transcodeQueueForShowsTable.TableModel = Me.transcodeQueueForShowsTableModel
        Me.transcodeQueueForShowsTable.ToolTipAutomaticDelay = 10
        Me.transcodeQueueForShowsTable.ToolTipAutoPopDelay = 30000
        Me.transcodeQueueForShowsTable.ToolTipInitialDelay = 10
        '
        'LabelConversionQueue
        '
        Me.LabelConversionQueue.BackColor = System.Drawing.Color.Transparent
        Me.LabelConversionQueue.Font = New System.Drawing.Font("Segoe UI", 24.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.LabelConversionQueue.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.LabelConversionQueue.ImageAlign = System.Drawing.ContentAlignment.TopLeft
        Me.LabelConversionQueue.Location = New System.Drawing.Point(15, 15)
        Me.LabelConversionQueue.Name = "LabelConversionQueue"
        Me.LabelConversionQueue.Size = New System.Drawing.Size(312, 24)
        Me.LabelConversionQueue.TabIndex = 22
        Me.LabelConversionQueue.Text = "Conversion Queue"
        Me.LabelConversionQueue.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'channelLabelsPanel
        '
        Me.channelLabelsPanel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.channelLabelsPanel.BackColor = System.Drawing.Color.White
        Me.channelLabelsPanel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.channelLabelsPanel.BorderColor = System.Drawing.Color.FromArgb(CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer), CType(CType(215, Byte), Integer))
        Me.channelLabelsPanel.BorderStyle2 = System.Windows.Forms.ButtonBorderStyle.Solid
        Me.channelLabelsPanel.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.channelLabelsPanel.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.channelLabelsPanel.Location = New System.Drawing.Point(15, 60)
        Me.channelLabelsPanel.Name = "channelLabelsPanel"
        Me.channelLabelsPanel.Size = New System.Drawing.Size(185, 459)
        Me.channelLabelsPanel.TabIndex = 10
        '
        'MainForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(7, 19)
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer), CType(CType(241, Byte), Integer))
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(930, 666)
        Me.Controls.Add(Me.picBoxFootPedalSettings)
        Me.Controls.Add(Me.videoSettingsButton)
        Me.Controls.Add(Me.transcodeQueueForShowsButton)
        Me.Controls.Add(Me.BackgroundPanel)
        Me.Controls.Add(Me.channelLabelsPanel)
        Me.Controls.Add(Me.PB247Logo)
        Me.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer))
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(946, 740)
        Me.MinimumSize = New System.Drawing.Size(946, 600)
        Me.Name = "MainForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ElvaRia 24-7 Manager"
        Me.TranscodeForAShowContextMenu.ResumeLayout(False)
        Me.convertDropDownMenu.ResumeLayout(False)
        Me.conMenuSearch.ResumeLayout(False)
        CType(Me.pbLiveStream, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PB247Logo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.BackgroundPanel.ResumeLayout(False)
        Me.TVRecordingsPanel.ResumeLayout(False)
        Me.TVRecordingsPanel.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PBLine2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PBLine, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.transcodeQueueForAShowTable, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.editingQueueTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSearchResults.ResumeLayout(False)
        CType(Me.pictureBoxOrderBy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox2, System.ComponentModel.ISupportInitialize).EndInit()
        Me.transcodeQueueForShowsPanel.ResumeLayout(False)
        CType(Me.transcodeQueueForShowsTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
#End Region


End Class
