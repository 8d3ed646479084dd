Partial Class LibraryMain
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LibraryMain))
        Me.libraryMainMenu = New System.Windows.Forms.MainMenu(Me.components)
        Me.fileMenuItem = New System.Windows.Forms.MenuItem()
        Me.startServerMenuItem = New System.Windows.Forms.MenuItem()
        Me.stopServerMenuItem = New System.Windows.Forms.MenuItem()
        Me.separator3MenuItem = New System.Windows.Forms.MenuItem()
        Me.connectToLibraryMenuItem = New System.Windows.Forms.MenuItem()
        Me.serverDetailsMenuItem = New System.Windows.Forms.MenuItem()
        Me.separator1MenuItem = New System.Windows.Forms.MenuItem()
        Me.exitMenuItem = New System.Windows.Forms.MenuItem()
        Me.viewMenuItem = New System.Windows.Forms.MenuItem()
        Me.normalViewMenuItem = New System.Windows.Forms.MenuItem()
        Me.hiddenViewMenuItem = New System.Windows.Forms.MenuItem()
        Me.refreshMenuItem = New System.Windows.Forms.MenuItem()
        Me.toolsMenuItem = New System.Windows.Forms.MenuItem()
        Me.cdvrMenuItem = New System.Windows.Forms.MenuItem()
        Me.Manager247MenuItem = New System.Windows.Forms.MenuItem()
        Me.exchangeMenuItem = New System.Windows.Forms.MenuItem()
        Me.homeMenuItem = New System.Windows.Forms.MenuItem()
        Me.wirelessMenuItem = New System.Windows.Forms.MenuItem()
        Me.lomMenuItem = New System.Windows.Forms.MenuItem()
        Me.podcastChnlMenuItem = New System.Windows.Forms.MenuItem()
        Me.podcastDLMenuItem = New System.Windows.Forms.MenuItem()
        Me.mnuLocalCacheManager = New System.Windows.Forms.MenuItem()
        Me.MenuItem4 = New System.Windows.Forms.MenuItem()
        Me.findMenuItem = New System.Windows.Forms.MenuItem()
        Me.MenuItem2 = New System.Windows.Forms.MenuItem()
        Me.lessonManagerMenuItem = New System.Windows.Forms.MenuItem()
        Me.usageMonitorMenuItem = New System.Windows.Forms.MenuItem()
        Me.miCreatePdfContent = New System.Windows.Forms.MenuItem()
        Me.MenuItem3 = New System.Windows.Forms.MenuItem()
        Me.databaseRepairMenuItem = New System.Windows.Forms.MenuItem()
        Me.ldapAccessManagerMenuItem = New System.Windows.Forms.MenuItem()
        Me.staffAccessMenuItem = New System.Windows.Forms.MenuItem()
        Me.dataManagementMenuItem = New System.Windows.Forms.MenuItem()
        Me.binaryContentDeletionMenuItem = New System.Windows.Forms.MenuItem()
        Me.mitExtractRecords = New System.Windows.Forms.MenuItem()
        Me.backupUtilityMenuItem = New System.Windows.Forms.MenuItem()
        Me.DataExporterMenuItem = New System.Windows.Forms.MenuItem()
        Me.bulkImportMenuItem = New System.Windows.Forms.MenuItem()
        Me.miOptionsV2 = New System.Windows.Forms.MenuItem()
        Me.mnuBatchUploader = New System.Windows.Forms.MenuItem()
        Me.helpMenuItem = New System.Windows.Forms.MenuItem()
        Me.cvManualMenuItem = New System.Windows.Forms.MenuItem()
        Me.InitializeWizardMenuItem = New System.Windows.Forms.MenuItem()
        Me.libraryHelpMenuItem = New System.Windows.Forms.MenuItem()
        Me.MenuItem1 = New System.Windows.Forms.MenuItem()
        Me.AutoUpdateMenuItem = New System.Windows.Forms.MenuItem()
        Me.separator4MenuItem = New System.Windows.Forms.MenuItem()
        Me.localSystemInfoMenuItem = New System.Windows.Forms.MenuItem()
        Me.registerElvaRiaMenuItem = New System.Windows.Forms.MenuItem()
        Me.mitRecordUpdate = New System.Windows.Forms.MenuItem()
        Me.SecretMaximizeMenuItem = New System.Windows.Forms.MenuItem()
        Me.MenuItem5 = New System.Windows.Forms.MenuItem()
        Me.updateCheckerMenuItem = New System.Windows.Forms.MenuItem()
        Me.aboutElvaRiaMenuItem = New System.Windows.Forms.MenuItem()
        Me.libraryStatusBar = New System.Windows.Forms.StatusBar()
        Me.serverStatusBarPanel = New System.Windows.Forms.StatusBarPanel()
        Me.centreStatusBarPanel = New System.Windows.Forms.StatusBarPanel()
        Me.availableVideosStatusBarPanel = New System.Windows.Forms.StatusBarPanel()
        Me.closeTimer = New System.Windows.Forms.Timer(Me.components)
        Me.videoLibraryGroupBox = New System.Windows.Forms.GroupBox()
        Me.libraryTreeView = New System.Windows.Forms.TreeView()
        Me.libraryTreeViewIcons32 = New System.Windows.Forms.ImageList(Me.components)
        Me.moveItemButton = New System.Windows.Forms.Button()
        Me.addFolderButton = New System.Windows.Forms.Button()
        Me.removeItemButton = New System.Windows.Forms.Button()
        Me.addVideoButton = New System.Windows.Forms.Button()
        Me.resourcesListViewIcons32 = New System.Windows.Forms.ImageList(Me.components)
        Me.videoDetailsGroupBox = New System.Windows.Forms.GroupBox()
        Me.lblSeries = New System.Windows.Forms.Label()
        Me.txtSeriesName = New System.Windows.Forms.TextBox()
        Me.itemCodeLabel = New System.Windows.Forms.Label()
        Me.subtitlePictureBox = New System.Windows.Forms.PictureBox()
        Me.videoTitleLabel = New System.Windows.Forms.Label()
        Me.descriptionTextBox = New System.Windows.Forms.TextBox()
        Me.ratingTextBox = New System.Windows.Forms.TextBox()
        Me.itemCodeTextBox = New System.Windows.Forms.TextBox()
        Me.producerTextBox = New System.Windows.Forms.TextBox()
        Me.yearTextBox = New System.Windows.Forms.TextBox()
        Me.durationTextBox = New System.Windows.Forms.TextBox()
        Me.videoTitleTextBox = New System.Windows.Forms.TextBox()
        Me.ageGroupTextBox = New System.Windows.Forms.TextBox()
        Me.descriptionLabel = New System.Windows.Forms.Label()
        Me.ageGroupLabel = New System.Windows.Forms.Label()
        Me.txtSelectedRecordId = New System.Windows.Forms.TextBox()
        Me.ratingLabel = New System.Windows.Forms.Label()
        Me.producerLabel = New System.Windows.Forms.Label()
        Me.yearLabel = New System.Windows.Forms.Label()
        Me.durationLabel = New System.Windows.Forms.Label()
        Me.chaptersGroupBox = New System.Windows.Forms.GroupBox()
        Me.SubtitleButton = New System.Windows.Forms.Button()
        Me.ShiftChapterUpButton = New System.Windows.Forms.Button()
        Me.ShiftChapterDownButton = New System.Windows.Forms.Button()
        Me.lblAddChapter = New System.Windows.Forms.Label()
        Me.chaptersListView = New System.Windows.Forms.ListView()
        Me.chapterTitleColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.chapterTimeColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.chaptersListViewContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.PlayChapterMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.MergeChaptersMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AddChapterMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteChapterMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem2 = New System.Windows.Forms.ToolStripSeparator()
        Me.RenameChapterMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem3 = New System.Windows.Forms.ToolStripSeparator()
        Me.EditSubtitlesMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.chaptersIcons32 = New System.Windows.Forms.ImageList(Me.components)
        Me.removeChapterButton = New System.Windows.Forms.Button()
        Me.addChapterButton = New System.Windows.Forms.Button()
        Me.resourcesGroupBox = New System.Windows.Forms.GroupBox()
        Me.ShiftResourceUpButton = New System.Windows.Forms.Button()
        Me.ShiftResourceDownButton = New System.Windows.Forms.Button()
        Me.addResourceLabel = New System.Windows.Forms.Label()
        Me.addResourceButton = New System.Windows.Forms.Button()
        Me.removeResourceButton = New System.Windows.Forms.Button()
        Me.videoResourcesListView = New System.Windows.Forms.ListView()
        Me.resourceTitleColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.filenameColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.ResourceListViewContextMenu = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.OpenResourceMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.SaveResourceMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem4 = New System.Windows.Forms.ToolStripSeparator()
        Me.AddResourceMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteResourceMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem5 = New System.Windows.Forms.ToolStripSeparator()
        Me.RenameResurceMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.statusCheckTimer = New System.Windows.Forms.Timer(Me.components)
        Me.expiredVideoCheckTimer = New System.Windows.Forms.Timer(Me.components)
        Me.audioDetailsGroupBox = New System.Windows.Forms.GroupBox()
        Me.audioDescriptionTextBox = New System.Windows.Forms.TextBox()
        Me.audioSourceTextBox = New System.Windows.Forms.TextBox()
        Me.audioItemCodeTextBox = New System.Windows.Forms.TextBox()
        Me.audioProducerTextBox = New System.Windows.Forms.TextBox()
        Me.audioYearTextBox = New System.Windows.Forms.TextBox()
        Me.audioDurationTextBox = New System.Windows.Forms.TextBox()
        Me.audioTitleTextBox = New System.Windows.Forms.TextBox()
        Me.audioAgeGroupTextBox = New System.Windows.Forms.TextBox()
        Me.audioDescriptionLabel = New System.Windows.Forms.Label()
        Me.audioAgeGroupLabel = New System.Windows.Forms.Label()
        Me.audioSourceLabel = New System.Windows.Forms.Label()
        Me.audioItemCodeLabel = New System.Windows.Forms.Label()
        Me.audioProducerLabel = New System.Windows.Forms.Label()
        Me.audioYearLabel = New System.Windows.Forms.Label()
        Me.audioDurationLabel = New System.Windows.Forms.Label()
        Me.AudioTitleLabel = New System.Windows.Forms.Label()
        Me.audioChaptersGroupBox = New System.Windows.Forms.GroupBox()
        Me.audioShiftChapterUpButton = New System.Windows.Forms.Button()
        Me.audioShiftChapterDownButton = New System.Windows.Forms.Button()
        Me.audioAddChapterLabel = New System.Windows.Forms.Label()
        Me.audioChaptersListView = New System.Windows.Forms.ListView()
        Me.audioTitleColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.audioChapterTimeColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.audioRemoveChapterButton = New System.Windows.Forms.Button()
        Me.audioAddChapterButton = New System.Windows.Forms.Button()
        Me.audioResourcesGroupBox = New System.Windows.Forms.GroupBox()
        Me.audioShiftResourceUpButton = New System.Windows.Forms.Button()
        Me.audioShiftResourceDownButton = New System.Windows.Forms.Button()
        Me.audioAddResourceLabel = New System.Windows.Forms.Label()
        Me.audioAddResourceButton = New System.Windows.Forms.Button()
        Me.audioRemoveResourceButton = New System.Windows.Forms.Button()
        Me.audioResourcesListView = New System.Windows.Forms.ListView()
        Me.audioResourceTitleColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.audioResourceFiletypeColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.imageDetailsGroupBox = New System.Windows.Forms.GroupBox()
        Me.imageDescriptionTextBox = New System.Windows.Forms.TextBox()
        Me.imageSourceTextBox = New System.Windows.Forms.TextBox()
        Me.imageItemCodeTextBox = New System.Windows.Forms.TextBox()
        Me.imageProducerTextBox = New System.Windows.Forms.TextBox()
        Me.imageYearTextBox = New System.Windows.Forms.TextBox()
        Me.imageTitleTextBox = New System.Windows.Forms.TextBox()
        Me.imageAgeGroupTextBox = New System.Windows.Forms.TextBox()
        Me.imageDescriptionLabel = New System.Windows.Forms.Label()
        Me.imageAgeGroupLabel = New System.Windows.Forms.Label()
        Me.imageSourceLabel = New System.Windows.Forms.Label()
        Me.imageItemCodeLabel = New System.Windows.Forms.Label()
        Me.imageProducerLabel = New System.Windows.Forms.Label()
        Me.imageYearLabel = New System.Windows.Forms.Label()
        Me.imageTitleLabel = New System.Windows.Forms.Label()
        Me.imageFilesGroupBox = New System.Windows.Forms.GroupBox()
        Me.imageShiftFileUpButton = New System.Windows.Forms.Button()
        Me.imageShiftFileDownButton = New System.Windows.Forms.Button()
        Me.lblAddImageFile = New System.Windows.Forms.Label()
        Me.imageRemoveFileButton = New System.Windows.Forms.Button()
        Me.imageAddFileButton = New System.Windows.Forms.Button()
        Me.imageFilesListView = New System.Windows.Forms.ListView()
        Me.imageTitleColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.imageFormatColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.imageResourcesGroupBox = New System.Windows.Forms.GroupBox()
        Me.imageShiftResourceUpButton = New System.Windows.Forms.Button()
        Me.imageShiftResourceDownButton = New System.Windows.Forms.Button()
        Me.imageAddResourceLabel = New System.Windows.Forms.Label()
        Me.imageAddResourceButton = New System.Windows.Forms.Button()
        Me.imageRemoveResourceButton = New System.Windows.Forms.Button()
        Me.imageResourcesListView = New System.Windows.Forms.ListView()
        Me.imageResourceTitleColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.imageResourceFiletypeColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.previewLearningObjectPanel = New System.Windows.Forms.GroupBox()
        Me.previewObjectLinkLabel = New System.Windows.Forms.LinkLabel()
        Me.LOPreviewAxWebBrowser = New AxSHDocVw.AxWebBrowser()
        Me.loDetailsGroupBox = New System.Windows.Forms.GroupBox()
        Me.loDescriptionTextBox = New System.Windows.Forms.TextBox()
        Me.loSourceTextBox = New System.Windows.Forms.TextBox()
        Me.loItemCodeTextBox = New System.Windows.Forms.TextBox()
        Me.loProducerTextBox = New System.Windows.Forms.TextBox()
        Me.loYearTextBox = New System.Windows.Forms.TextBox()
        Me.loTitleTextBox = New System.Windows.Forms.TextBox()
        Me.loAgeGroupTextBox = New System.Windows.Forms.TextBox()
        Me.loDescriptionLabel = New System.Windows.Forms.Label()
        Me.loAgeGroupLabel = New System.Windows.Forms.Label()
        Me.loSourceLabel = New System.Windows.Forms.Label()
        Me.loItemCodeLabel = New System.Windows.Forms.Label()
        Me.loProducerLabel = New System.Windows.Forms.Label()
        Me.loYearLabel = New System.Windows.Forms.Label()
        Me.loTitleLabel = New System.Windows.Forms.Label()
        Me.loResourcesGroupBox = New System.Windows.Forms.GroupBox()
        Me.loShiftResourceUpButton = New System.Windows.Forms.Button()
        Me.loShiftResourceDownButton = New System.Windows.Forms.Button()
        Me.loAddResourceLabel = New System.Windows.Forms.Label()
        Me.loAddResourceButton = New System.Windows.Forms.Button()
        Me.loRemoveResourceButton = New System.Windows.Forms.Button()
        Me.loResourcesListView = New System.Windows.Forms.ListView()
        Me.loResourceTitleColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.loResourceFiletypeColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.podcastEpisodeListView = New System.Windows.Forms.ListView()
        Me.podcastEpisodeTitleColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.podcastEpisodeDateColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.PodcastEpisodesGroupBox = New System.Windows.Forms.GroupBox()
        Me.updateChannelBtn = New System.Windows.Forms.Button()
        Me.BtnShiftPodcastEpUp = New System.Windows.Forms.Button()
        Me.BtnShiftPodcastEpDown = New System.Windows.Forms.Button()
        Me.podcastAddEpisodeLabel = New System.Windows.Forms.Label()
        Me.BtnPodcastDelete = New System.Windows.Forms.Button()
        Me.BtnPodcastAdd = New System.Windows.Forms.Button()
        Me.podcastDetailsGroupBox = New System.Windows.Forms.GroupBox()
        Me.podcastPublisherTextBox = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.podcastSourceTextBox = New System.Windows.Forms.TextBox()
        Me.podcastSourceLabel = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.podcastDescriptionTextBox = New System.Windows.Forms.TextBox()
        Me.podcastItemCodeTextBox = New System.Windows.Forms.TextBox()
        Me.podcastProducerTextBox = New System.Windows.Forms.TextBox()
        Me.podcastTitleTextBox = New System.Windows.Forms.TextBox()
        Me.podcastAgeGroupTextBox = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBox9 = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.podcastResourcesGroupBox = New System.Windows.Forms.GroupBox()
        Me.BtnShiftPodcastResUp = New System.Windows.Forms.Button()
        Me.BtnShiftPodcastResDown = New System.Windows.Forms.Button()
        Me.podcastAddResourceLabel = New System.Windows.Forms.Label()
        Me.BtnPodcastResourceAdd = New System.Windows.Forms.Button()
        Me.BtnPodcastResourceDelete = New System.Windows.Forms.Button()
        Me.podcastResourceListView = New System.Windows.Forms.ListView()
        Me.podcastResourceTitleColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.podcastResourceFiletypeColumnHeader = New System.Windows.Forms.ColumnHeader()
        Me.MediaStorePanel = New System.Windows.Forms.Panel()
        Me.mediaStoreOpenTimer = New System.Windows.Forms.Timer(Me.components)
        Me.mediaStoreCloseTimer = New System.Windows.Forms.Timer(Me.components)
        Me.spacingPanel = New System.Windows.Forms.Panel()
        Me.formTooltip = New System.Windows.Forms.ToolTip(Me.components)
        Me.CLKContextMenuStrip = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.EditCLKToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RenameCLKToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MoveCLKToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MergeCLKToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.DeleteCLKToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.RefreshCLKToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.pnlNotificationBar = New System.Windows.Forms.Panel()
        CType(Me.serverStatusBarPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.centreStatusBarPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.availableVideosStatusBarPanel, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.videoLibraryGroupBox.SuspendLayout()
        Me.videoDetailsGroupBox.SuspendLayout()
        CType(Me.subtitlePictureBox, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.chaptersGroupBox.SuspendLayout()
        Me.chaptersListViewContextMenu.SuspendLayout()
        Me.resourcesGroupBox.SuspendLayout()
        Me.ResourceListViewContextMenu.SuspendLayout()
        Me.audioDetailsGroupBox.SuspendLayout()
        Me.audioChaptersGroupBox.SuspendLayout()
        Me.audioResourcesGroupBox.SuspendLayout()
        Me.imageDetailsGroupBox.SuspendLayout()
        Me.imageFilesGroupBox.SuspendLayout()
        Me.imageResourcesGroupBox.SuspendLayout()
        Me.previewLearningObjectPanel.SuspendLayout()
        CType(Me.LOPreviewAxWebBrowser, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.loDetailsGroupBox.SuspendLayout()
        Me.loResourcesGroupBox.SuspendLayout()
        Me.PodcastEpisodesGroupBox.SuspendLayout()
        Me.podcastDetailsGroupBox.SuspendLayout()
        Me.podcastResourcesGroupBox.SuspendLayout()
        Me.CLKContextMenuStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'libraryMainMenu
        '
        Me.libraryMainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.fileMenuItem, Me.viewMenuItem, Me.toolsMenuItem, Me.helpMenuItem})
        '
        'fileMenuItem
        '
        Me.fileMenuItem.Index = 0
        Me.fileMenuItem.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.startServerMenuItem, Me.stopServerMenuItem, Me.separator3MenuItem, Me.connectToLibraryMenuItem, Me.serverDetailsMenuItem, Me.separator1MenuItem, Me.exitMenuItem})
        Me.fileMenuItem.Text = "&File"
        '
        'startServerMenuItem
        '
        Me.startServerMenuItem.Index = 0
        Me.startServerMenuItem.Text = "Start ElvaRia Publisher Service"
        '
        'stopServerMenuItem
        '
        Me.stopServerMenuItem.Index = 1
        Me.stopServerMenuItem.Text = "Stop ElvaRia Publisher Service"
        '
        'separator3MenuItem
        '
        Me.separator3MenuItem.Index = 2
        Me.separator3MenuItem.Text = "-"
        '
        'connectToLibraryMenuItem
        '
        Me.connectToLibraryMenuItem.Index = 3
        Me.connectToLibraryMenuItem.Text = "Connect to ElvaRia Publisher Service"
        '
        'serverDetailsMenuItem
        '
        Me.serverDetailsMenuItem.Index = 4
        Me.serverDetailsMenuItem.Shortcut = System.Windows.Forms.Shortcut.CtrlD
        Me.serverDetailsMenuItem.Text = "&ElvaRia Publisher Service Details..."
        '
        'separator1MenuItem
        '
        Me.separator1MenuItem.Index = 5
        Me.separator1MenuItem.Text = "-"
        '
        'exitMenuItem
        '
        Me.exitMenuItem.Index = 6
        Me.exitMenuItem.Text = "E&xit"
        '
        'viewMenuItem
        '
        Me.viewMenuItem.Index = 1
        Me.viewMenuItem.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.normalViewMenuItem, Me.hiddenViewMenuItem, Me.refreshMenuItem})
        Me.viewMenuItem.Text = "&View"
        '
        'normalViewMenuItem
        '
        Me.normalViewMenuItem.Checked = True
        Me.normalViewMenuItem.Index = 0
        Me.normalViewMenuItem.Text = "Normal View"
        Me.normalViewMenuItem.Visible = False
        '
        'hiddenViewMenuItem
        '
        Me.hiddenViewMenuItem.Index = 1
        Me.hiddenViewMenuItem.Text = "Hidden View"
        Me.hiddenViewMenuItem.Visible = False
        '
        'refreshMenuItem
        '
        Me.refreshMenuItem.Index = 2
        Me.refreshMenuItem.Shortcut = System.Windows.Forms.Shortcut.F5
        Me.refreshMenuItem.Text = "Refresh"
        '
        'toolsMenuItem
        '
        Me.toolsMenuItem.Index = 2
        Me.toolsMenuItem.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cdvrMenuItem, Me.Manager247MenuItem, Me.exchangeMenuItem, Me.homeMenuItem, Me.wirelessMenuItem, Me.lomMenuItem, Me.podcastChnlMenuItem, Me.podcastDLMenuItem, Me.mnuLocalCacheManager, Me.MenuItem4, Me.findMenuItem, Me.MenuItem2, Me.lessonManagerMenuItem, Me.usageMonitorMenuItem, Me.miCreatePdfContent, Me.MenuItem3, Me.databaseRepairMenuItem, Me.ldapAccessManagerMenuItem, Me.staffAccessMenuItem, Me.dataManagementMenuItem, Me.binaryContentDeletionMenuItem, Me.mitExtractRecords, Me.backupUtilityMenuItem, Me.DataExporterMenuItem, Me.bulkImportMenuItem, Me.miOptionsV2, Me.mnuBatchUploader})
        Me.toolsMenuItem.Text = "&Tools"
        '
        'cdvrMenuItem
        '
        Me.cdvrMenuItem.Index = 0
        Me.cdvrMenuItem.Shortcut = System.Windows.Forms.Shortcut.CtrlR
        Me.cdvrMenuItem.ShowShortcut = False
        Me.cdvrMenuItem.Text = "ElvaRia Digital Video Recorder"
        '
        'Manager247MenuItem
        '
        Me.Manager247MenuItem.Index = 1
        Me.Manager247MenuItem.Text = "ElvaRia 24-7 Manager"
        '
        'exchangeMenuItem
        '
        Me.exchangeMenuItem.Index = 2
        Me.exchangeMenuItem.Text = "ElvaRia Exchange"
        Me.exchangeMenuItem.Visible = False
        '
        'homeMenuItem
        '
        Me.homeMenuItem.Index = 3
        Me.homeMenuItem.ShowShortcut = False
        Me.homeMenuItem.Text = "Sync Manager"
        Me.homeMenuItem.Visible = False
        '
        'wirelessMenuItem
        '
        Me.wirelessMenuItem.Index = 4
        Me.wirelessMenuItem.ShowShortcut = False
        Me.wirelessMenuItem.Text = "ElvaRia Wireless..."
        Me.wirelessMenuItem.Visible = False
        '
        'lomMenuItem
        '
        Me.lomMenuItem.Index = 5
        Me.lomMenuItem.Text = "Learning Object Manager..."
        Me.lomMenuItem.Visible = False
        '
        'podcastChnlMenuItem
        '
        Me.podcastChnlMenuItem.Enabled = False
        Me.podcastChnlMenuItem.Index = 6
        Me.podcastChnlMenuItem.Text = "Podcast Manager..."
        Me.podcastChnlMenuItem.Visible = False
        '
        'podcastDLMenuItem
        '
        Me.podcastDLMenuItem.Index = 7
        Me.podcastDLMenuItem.Text = "Podcast Download Manager..."
        Me.podcastDLMenuItem.Visible = False
        '
        'mnuLocalCacheManager
        '
        Me.mnuLocalCacheManager.Index = 8
        Me.mnuLocalCacheManager.Text = "Manage Local Cache"
        Me.mnuLocalCacheManager.Visible = False
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 9
        Me.MenuItem4.Text = "-"
        '
        'findMenuItem
        '
        Me.findMenuItem.Index = 10
        Me.findMenuItem.Shortcut = System.Windows.Forms.Shortcut.CtrlF
        Me.findMenuItem.ShowShortcut = False
        Me.findMenuItem.Text = "Search"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 11
        Me.MenuItem2.Text = "-"
        '
        'lessonManagerMenuItem
        '
        Me.lessonManagerMenuItem.Index = 12
        Me.lessonManagerMenuItem.Shortcut = System.Windows.Forms.Shortcut.CtrlL
        Me.lessonManagerMenuItem.ShowShortcut = False
        Me.lessonManagerMenuItem.Text = "Lesson Manager..."
        Me.lessonManagerMenuItem.Visible = False
        '
        'usageMonitorMenuItem
        '
        Me.usageMonitorMenuItem.Index = 13
        Me.usageMonitorMenuItem.Text = "Usage Report..."
        Me.usageMonitorMenuItem.Visible = False
        '
        'miCreatePdfContent
        '
        Me.miCreatePdfContent.Enabled = False
        Me.miCreatePdfContent.Index = 14
        Me.miCreatePdfContent.Text = "Create PDF of Video Content..."
        Me.miCreatePdfContent.Visible = False
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 15
        Me.MenuItem3.Text = "-"
        Me.MenuItem3.Visible = False
        '
        'databaseRepairMenuItem
        '
        Me.databaseRepairMenuItem.Enabled = False
        Me.databaseRepairMenuItem.Index = 16
        Me.databaseRepairMenuItem.Text = "Database Repair/Backup"
        Me.databaseRepairMenuItem.Visible = False
        '
        'ldapAccessManagerMenuItem
        '
        Me.ldapAccessManagerMenuItem.Index = 17
        Me.ldapAccessManagerMenuItem.Text = "Access Manager..."
        Me.ldapAccessManagerMenuItem.Visible = False
        '
        'staffAccessMenuItem
        '
        Me.staffAccessMenuItem.Index = 18
        Me.staffAccessMenuItem.Text = "Staff Access Configuration..."
        Me.staffAccessMenuItem.Visible = False
        '
        'dataManagementMenuItem
        '
        Me.dataManagementMenuItem.Index = 19
        Me.dataManagementMenuItem.Text = "Data Management..."
        Me.dataManagementMenuItem.Visible = False
        '
        'binaryContentDeletionMenuItem
        '
        Me.binaryContentDeletionMenuItem.Index = 20
        Me.binaryContentDeletionMenuItem.Text = "Binary Content Removal..."
        Me.binaryContentDeletionMenuItem.Visible = False
        '
        'mitExtractRecords
        '
        Me.mitExtractRecords.Index = 21
        Me.mitExtractRecords.Text = "Extract Videos..."
        Me.mitExtractRecords.Visible = False
        '
        'backupUtilityMenuItem
        '
        Me.backupUtilityMenuItem.Index = 22
        Me.backupUtilityMenuItem.Text = "Backup Utility..."
        Me.backupUtilityMenuItem.Visible = False
        '
        'DataExporterMenuItem
        '
        Me.DataExporterMenuItem.Index = 23
        Me.DataExporterMenuItem.Text = "Data Feeder Options..."
        Me.DataExporterMenuItem.Visible = False
        '
        'bulkImportMenuItem
        '
        Me.bulkImportMenuItem.Index = 24
        Me.bulkImportMenuItem.Text = "Bulk Import"
        Me.bulkImportMenuItem.Visible = False
        '
        'miOptionsV2
        '
        Me.miOptionsV2.Index = 25
        Me.miOptionsV2.Text = "Options..."
        '
        'mnuBatchUploader
        '
        Me.mnuBatchUploader.Index = 26
        Me.mnuBatchUploader.Text = "Batch Uploader"
        '
        'helpMenuItem
        '
        Me.helpMenuItem.Index = 3
        Me.helpMenuItem.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.cvManualMenuItem, Me.InitializeWizardMenuItem, Me.libraryHelpMenuItem, Me.MenuItem1, Me.AutoUpdateMenuItem, Me.separator4MenuItem, Me.localSystemInfoMenuItem, Me.registerElvaRiaMenuItem, Me.mitRecordUpdate, Me.SecretMaximizeMenuItem, Me.MenuItem5, Me.updateCheckerMenuItem, Me.aboutElvaRiaMenuItem})
        Me.helpMenuItem.Text = "&Help"
        '
        'cvManualMenuItem
        '
        Me.cvManualMenuItem.Index = 0
        Me.cvManualMenuItem.ShowShortcut = False
        Me.cvManualMenuItem.Text = "ElvaRia User Manual"
        Me.cvManualMenuItem.Visible = False
        '
        'InitializeWizardMenuItem
        '
        Me.InitializeWizardMenuItem.Index = 1
        Me.InitializeWizardMenuItem.Text = "Activation Wizard"
        '
        'libraryHelpMenuItem
        '
        Me.libraryHelpMenuItem.Enabled = False
        Me.libraryHelpMenuItem.Index = 2
        Me.libraryHelpMenuItem.Text = "ElvaRia Support"
        Me.libraryHelpMenuItem.Visible = False
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 3
        Me.MenuItem1.Text = "-"
        Me.MenuItem1.Visible = False
        '
        'AutoUpdateMenuItem
        '
        Me.AutoUpdateMenuItem.Index = 4
        Me.AutoUpdateMenuItem.Text = "ElvaRia Update"
        Me.AutoUpdateMenuItem.Visible = False
        '
        'separator4MenuItem
        '
        Me.separator4MenuItem.Index = 5
        Me.separator4MenuItem.Text = "-"
        '
        'localSystemInfoMenuItem
        '
        Me.localSystemInfoMenuItem.Enabled = False
        Me.localSystemInfoMenuItem.Index = 6
        Me.localSystemInfoMenuItem.Text = "System Information"
        Me.localSystemInfoMenuItem.Visible = False
        '
        'registerElvaRiaMenuItem
        '
        Me.registerElvaRiaMenuItem.Index = 7
        Me.registerElvaRiaMenuItem.Text = "Register ElvaRia..."
        '
        'mitRecordUpdate
        '
        Me.mitRecordUpdate.Index = 8
        Me.mitRecordUpdate.Text = "ElvaRia Subscription..."
        Me.mitRecordUpdate.Visible = False
        '
        'SecretMaximizeMenuItem
        '
        Me.SecretMaximizeMenuItem.Index = 9
        Me.SecretMaximizeMenuItem.Shortcut = System.Windows.Forms.Shortcut.CtrlShiftM
        Me.SecretMaximizeMenuItem.ShowShortcut = False
        Me.SecretMaximizeMenuItem.Text = "SecretMaximizeMenuItem"
        Me.SecretMaximizeMenuItem.Visible = False
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 10
        Me.MenuItem5.Shortcut = System.Windows.Forms.Shortcut.CtrlM
        Me.MenuItem5.ShowShortcut = False
        Me.MenuItem5.Text = "SecretMerge"
        Me.MenuItem5.Visible = False
        '
        'updateCheckerMenuItem
        '
        Me.updateCheckerMenuItem.Index = 11
        Me.updateCheckerMenuItem.Text = "Check for Updates"
        '
        'aboutElvaRiaMenuItem
        '
        Me.aboutElvaRiaMenuItem.Index = 12
        Me.aboutElvaRiaMenuItem.Text = "About ElvaRia Publisher..."
        '
        'libraryStatusBar
        '
        Me.libraryStatusBar.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.libraryStatusBar.Location = New System.Drawing.Point(0, 646)
        Me.libraryStatusBar.Name = "libraryStatusBar"
        Me.libraryStatusBar.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.serverStatusBarPanel, Me.centreStatusBarPanel, Me.availableVideosStatusBarPanel})
        Me.libraryStatusBar.ShowPanels = True
        Me.libraryStatusBar.Size = New System.Drawing.Size(1016, 25)
        Me.libraryStatusBar.SizingGrip = False
        Me.libraryStatusBar.TabIndex = 0
        Me.libraryStatusBar.Text = "ElvaRia Publisher Service Status: Offline"
        '
        'serverStatusBarPanel
        '
        Me.serverStatusBarPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.serverStatusBarPanel.Icon = CType(resources.GetObject("serverStatusBarPanel.Icon"), System.Drawing.Icon)
        Me.serverStatusBarPanel.Name = "serverStatusBarPanel"
        Me.serverStatusBarPanel.Text = "ElvaRia Publisher Service Status: Offline"
        Me.serverStatusBarPanel.Width = 260
        '
        'centreStatusBarPanel
        '
        Me.centreStatusBarPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Spring
        Me.centreStatusBarPanel.Name = "centreStatusBarPanel"
        Me.centreStatusBarPanel.Width = 655
        '
        'availableVideosStatusBarPanel
        '
        Me.availableVideosStatusBarPanel.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.availableVideosStatusBarPanel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.availableVideosStatusBarPanel.Name = "availableVideosStatusBarPanel"
        Me.availableVideosStatusBarPanel.Text = "Available Videos: 0"
        Me.availableVideosStatusBarPanel.Width = 111
        '
        'closeTimer
        '
        Me.closeTimer.Enabled = True
        Me.closeTimer.Interval = 2000
        '
        'videoLibraryGroupBox
        '
        Me.videoLibraryGroupBox.Controls.Add(Me.libraryTreeView)
        Me.videoLibraryGroupBox.Controls.Add(Me.moveItemButton)
        Me.videoLibraryGroupBox.Controls.Add(Me.addFolderButton)
        Me.videoLibraryGroupBox.Controls.Add(Me.removeItemButton)
        Me.videoLibraryGroupBox.Controls.Add(Me.addVideoButton)
        Me.videoLibraryGroupBox.Location = New System.Drawing.Point(8, 38)
        Me.videoLibraryGroupBox.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.videoLibraryGroupBox.Name = "videoLibraryGroupBox"
        Me.videoLibraryGroupBox.Size = New System.Drawing.Size(282, 600)
        Me.videoLibraryGroupBox.TabIndex = 1
        Me.videoLibraryGroupBox.TabStop = False
        '
        'libraryTreeView
        '
        Me.libraryTreeView.AllowDrop = True
        Me.libraryTreeView.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.libraryTreeView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.libraryTreeView.ImageIndex = 0
        Me.libraryTreeView.ImageList = Me.libraryTreeViewIcons32
        Me.libraryTreeView.Indent = 19
        Me.libraryTreeView.ItemHeight = 32
        Me.libraryTreeView.LabelEdit = True
        Me.libraryTreeView.Location = New System.Drawing.Point(0, 0)
        Me.libraryTreeView.Name = "libraryTreeView"
        Me.libraryTreeView.SelectedImageIndex = 0
        Me.libraryTreeView.ShowNodeToolTips = True
        Me.libraryTreeView.ShowRootLines = False
        Me.libraryTreeView.Size = New System.Drawing.Size(282, 600)
        Me.libraryTreeView.TabIndex = 3
        '
        'libraryTreeViewIcons32
        '
        Me.libraryTreeViewIcons32.ImageStream = CType(resources.GetObject("libraryTreeViewIcons32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.libraryTreeViewIcons32.TransparentColor = System.Drawing.Color.Transparent
        Me.libraryTreeViewIcons32.Images.SetKeyName(0, "video-icon32x32.png")
        Me.libraryTreeViewIcons32.Images.SetKeyName(1, "closed-folder-icon32x32.png")
        Me.libraryTreeViewIcons32.Images.SetKeyName(2, "library-icon32x32.png")
        Me.libraryTreeViewIcons32.Images.SetKeyName(3, "audio-icon32x32.png")
        Me.libraryTreeViewIcons32.Images.SetKeyName(4, "image-icon32x32.png")
        Me.libraryTreeViewIcons32.Images.SetKeyName(5, "learning-object-icon32x32.png")
        Me.libraryTreeViewIcons32.Images.SetKeyName(6, "podcast-icon32x32.png")
        Me.libraryTreeViewIcons32.Images.SetKeyName(7, "working-folder-icon-closed32x32.png")
        Me.libraryTreeViewIcons32.Images.SetKeyName(8, "open-folder-icon32x32.png")
        Me.libraryTreeViewIcons32.Images.SetKeyName(9, "working-folder-icon-opened32x32.png")
        '
        'moveItemButton
        '
        Me.moveItemButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.moveItemButton.Location = New System.Drawing.Point(112, 184)
        Me.moveItemButton.Name = "moveItemButton"
        Me.moveItemButton.Size = New System.Drawing.Size(16, 16)
        Me.moveItemButton.TabIndex = 4
        Me.moveItemButton.Visible = False
        '
        'addFolderButton
        '
        Me.addFolderButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.addFolderButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.addFolderButton.Location = New System.Drawing.Point(64, 144)
        Me.addFolderButton.Name = "addFolderButton"
        Me.addFolderButton.Size = New System.Drawing.Size(80, 24)
        Me.addFolderButton.TabIndex = 1
        Me.addFolderButton.Text = "Add Folder"
        '
        'removeItemButton
        '
        Me.removeItemButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.removeItemButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.removeItemButton.Location = New System.Drawing.Point(64, 176)
        Me.removeItemButton.Name = "removeItemButton"
        Me.removeItemButton.Size = New System.Drawing.Size(40, 24)
        Me.removeItemButton.TabIndex = 2
        Me.removeItemButton.Text = "Delete"
        '
        'addVideoButton
        '
        Me.addVideoButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.addVideoButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.addVideoButton.Location = New System.Drawing.Point(64, 112)
        Me.addVideoButton.Name = "addVideoButton"
        Me.addVideoButton.Size = New System.Drawing.Size(80, 24)
        Me.addVideoButton.TabIndex = 0
        Me.addVideoButton.Text = "Add Video"
        '
        'resourcesListViewIcons32
        '
        Me.resourcesListViewIcons32.ImageStream = CType(resources.GetObject("resourcesListViewIcons32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.resourcesListViewIcons32.TransparentColor = System.Drawing.Color.Transparent
        Me.resourcesListViewIcons32.Images.SetKeyName(0, "pdf-icon.png")
        Me.resourcesListViewIcons32.Images.SetKeyName(1, "word-icon.png")
        Me.resourcesListViewIcons32.Images.SetKeyName(2, "exel-icon.png")
        Me.resourcesListViewIcons32.Images.SetKeyName(3, "powerpoint-icon.png")
        Me.resourcesListViewIcons32.Images.SetKeyName(4, "exe-icon.png")
        Me.resourcesListViewIcons32.Images.SetKeyName(5, "swf-icon.png")
        Me.resourcesListViewIcons32.Images.SetKeyName(6, "txt-icon.png")
        Me.resourcesListViewIcons32.Images.SetKeyName(7, "default-resource-icon.png")
        '
        'videoDetailsGroupBox
        '
        Me.videoDetailsGroupBox.Controls.Add(Me.lblSeries)
        Me.videoDetailsGroupBox.Controls.Add(Me.txtSeriesName)
        Me.videoDetailsGroupBox.Controls.Add(Me.itemCodeLabel)
        Me.videoDetailsGroupBox.Controls.Add(Me.subtitlePictureBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.videoTitleLabel)
        Me.videoDetailsGroupBox.Controls.Add(Me.descriptionTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.ratingTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.itemCodeTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.producerTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.yearTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.durationTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.videoTitleTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.ageGroupTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.descriptionLabel)
        Me.videoDetailsGroupBox.Controls.Add(Me.ageGroupLabel)
        Me.videoDetailsGroupBox.Controls.Add(Me.txtSelectedRecordId)
        Me.videoDetailsGroupBox.Controls.Add(Me.ratingLabel)
        Me.videoDetailsGroupBox.Controls.Add(Me.producerLabel)
        Me.videoDetailsGroupBox.Controls.Add(Me.yearLabel)
        Me.videoDetailsGroupBox.Controls.Add(Me.durationLabel)
        Me.videoDetailsGroupBox.Location = New System.Drawing.Point(312, 8)
        Me.videoDetailsGroupBox.Name = "videoDetailsGroupBox"
        Me.videoDetailsGroupBox.Size = New System.Drawing.Size(344, 320)
        Me.videoDetailsGroupBox.TabIndex = 2
        Me.videoDetailsGroupBox.TabStop = False
        Me.videoDetailsGroupBox.Text = "Video Details"
        '
        'lblSeries
        '
        Me.lblSeries.Location = New System.Drawing.Point(10, 37)
        Me.lblSeries.Name = "lblSeries"
        Me.lblSeries.Size = New System.Drawing.Size(71, 20)
        Me.lblSeries.TabIndex = 40
        Me.lblSeries.Text = "Series:"
        Me.lblSeries.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSeriesName
        '
        Me.txtSeriesName.BackColor = System.Drawing.SystemColors.HighlightText
        Me.txtSeriesName.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.txtSeriesName.Cursor = System.Windows.Forms.Cursors.Default
        Me.txtSeriesName.Enabled = False
        Me.txtSeriesName.Location = New System.Drawing.Point(88, 38)
        Me.txtSeriesName.Name = "txtSeriesName"
        Me.txtSeriesName.ReadOnly = True
        Me.txtSeriesName.Size = New System.Drawing.Size(246, 20)
        Me.txtSeriesName.TabIndex = 39
        Me.txtSeriesName.TabStop = False
        '
        'itemCodeLabel
        '
        Me.itemCodeLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.itemCodeLabel.Location = New System.Drawing.Point(10, 181)
        Me.itemCodeLabel.Name = "itemCodeLabel"
        Me.itemCodeLabel.Size = New System.Drawing.Size(71, 20)
        Me.itemCodeLabel.TabIndex = 15
        Me.itemCodeLabel.Text = "Identifier:"
        Me.itemCodeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'subtitlePictureBox
        '
        Me.subtitlePictureBox.BackColor = System.Drawing.Color.Transparent
        Me.subtitlePictureBox.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.subtitlePictureBox.Image = My.Resources.Resources.CC_small
        Me.subtitlePictureBox.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.subtitlePictureBox.Location = New System.Drawing.Point(19, 240)
        Me.subtitlePictureBox.Name = "subtitlePictureBox"
        Me.subtitlePictureBox.Size = New System.Drawing.Size(53, 46)
        Me.subtitlePictureBox.TabIndex = 38
        Me.subtitlePictureBox.TabStop = False
        Me.subtitlePictureBox.Visible = False
        '
        'videoTitleLabel
        '
        Me.videoTitleLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.videoTitleLabel.Location = New System.Drawing.Point(10, 13)
        Me.videoTitleLabel.Name = "videoTitleLabel"
        Me.videoTitleLabel.Size = New System.Drawing.Size(71, 20)
        Me.videoTitleLabel.TabIndex = 10
        Me.videoTitleLabel.Text = "Title:"
        Me.videoTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'descriptionTextBox
        '
        Me.descriptionTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.descriptionTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.descriptionTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.descriptionTextBox.Enabled = False
        Me.descriptionTextBox.Location = New System.Drawing.Point(88, 206)
        Me.descriptionTextBox.Multiline = True
        Me.descriptionTextBox.Name = "descriptionTextBox"
        Me.descriptionTextBox.ReadOnly = True
        Me.descriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.descriptionTextBox.Size = New System.Drawing.Size(246, 104)
        Me.descriptionTextBox.TabIndex = 37
        Me.descriptionTextBox.TabStop = False
        '
        'ratingTextBox
        '
        Me.ratingTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.ratingTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ratingTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.ratingTextBox.Enabled = False
        Me.ratingTextBox.Location = New System.Drawing.Point(88, 134)
        Me.ratingTextBox.Name = "ratingTextBox"
        Me.ratingTextBox.ReadOnly = True
        Me.ratingTextBox.Size = New System.Drawing.Size(246, 20)
        Me.ratingTextBox.TabIndex = 35
        Me.ratingTextBox.TabStop = False
        '
        'itemCodeTextBox
        '
        Me.itemCodeTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.itemCodeTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.itemCodeTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.itemCodeTextBox.Enabled = False
        Me.itemCodeTextBox.Location = New System.Drawing.Point(88, 182)
        Me.itemCodeTextBox.Name = "itemCodeTextBox"
        Me.itemCodeTextBox.ReadOnly = True
        Me.itemCodeTextBox.Size = New System.Drawing.Size(246, 20)
        Me.itemCodeTextBox.TabIndex = 34
        Me.itemCodeTextBox.TabStop = False
        '
        'producerTextBox
        '
        Me.producerTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.producerTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.producerTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.producerTextBox.Enabled = False
        Me.producerTextBox.Location = New System.Drawing.Point(88, 158)
        Me.producerTextBox.Name = "producerTextBox"
        Me.producerTextBox.ReadOnly = True
        Me.producerTextBox.Size = New System.Drawing.Size(246, 20)
        Me.producerTextBox.TabIndex = 33
        Me.producerTextBox.TabStop = False
        '
        'yearTextBox
        '
        Me.yearTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.yearTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.yearTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.yearTextBox.Enabled = False
        Me.yearTextBox.Location = New System.Drawing.Point(88, 86)
        Me.yearTextBox.Name = "yearTextBox"
        Me.yearTextBox.ReadOnly = True
        Me.yearTextBox.Size = New System.Drawing.Size(246, 20)
        Me.yearTextBox.TabIndex = 32
        Me.yearTextBox.TabStop = False
        '
        'durationTextBox
        '
        Me.durationTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.durationTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.durationTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.durationTextBox.Enabled = False
        Me.durationTextBox.Location = New System.Drawing.Point(88, 62)
        Me.durationTextBox.Name = "durationTextBox"
        Me.durationTextBox.ReadOnly = True
        Me.durationTextBox.Size = New System.Drawing.Size(246, 20)
        Me.durationTextBox.TabIndex = 31
        Me.durationTextBox.TabStop = False
        '
        'videoTitleTextBox
        '
        Me.videoTitleTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.videoTitleTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.videoTitleTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.videoTitleTextBox.Enabled = False
        Me.videoTitleTextBox.Location = New System.Drawing.Point(88, 14)
        Me.videoTitleTextBox.Name = "videoTitleTextBox"
        Me.videoTitleTextBox.ReadOnly = True
        Me.videoTitleTextBox.Size = New System.Drawing.Size(246, 20)
        Me.videoTitleTextBox.TabIndex = 30
        Me.videoTitleTextBox.TabStop = False
        '
        'ageGroupTextBox
        '
        Me.ageGroupTextBox.BackColor = System.Drawing.Color.White
        Me.ageGroupTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ageGroupTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.ageGroupTextBox.Enabled = False
        Me.ageGroupTextBox.Location = New System.Drawing.Point(88, 110)
        Me.ageGroupTextBox.Name = "ageGroupTextBox"
        Me.ageGroupTextBox.ReadOnly = True
        Me.ageGroupTextBox.Size = New System.Drawing.Size(246, 20)
        Me.ageGroupTextBox.TabIndex = 29
        Me.ageGroupTextBox.TabStop = False
        '
        'descriptionLabel
        '
        Me.descriptionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.descriptionLabel.Location = New System.Drawing.Point(10, 205)
        Me.descriptionLabel.Name = "descriptionLabel"
        Me.descriptionLabel.Size = New System.Drawing.Size(71, 20)
        Me.descriptionLabel.TabIndex = 27
        Me.descriptionLabel.Text = "Description:"
        Me.descriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ageGroupLabel
        '
        Me.ageGroupLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ageGroupLabel.Location = New System.Drawing.Point(10, 109)
        Me.ageGroupLabel.Name = "ageGroupLabel"
        Me.ageGroupLabel.Size = New System.Drawing.Size(71, 20)
        Me.ageGroupLabel.TabIndex = 25
        Me.ageGroupLabel.Text = "Audience:"
        Me.ageGroupLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'txtSelectedRecordId
        '
        Me.txtSelectedRecordId.Location = New System.Drawing.Point(4, 56)
        Me.txtSelectedRecordId.Name = "txtSelectedRecordId"
        Me.txtSelectedRecordId.Size = New System.Drawing.Size(10, 20)
        Me.txtSelectedRecordId.TabIndex = 0
        Me.txtSelectedRecordId.TabStop = False
        Me.txtSelectedRecordId.Visible = False
        '
        'ratingLabel
        '
        Me.ratingLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ratingLabel.Location = New System.Drawing.Point(10, 133)
        Me.ratingLabel.Name = "ratingLabel"
        Me.ratingLabel.Size = New System.Drawing.Size(71, 20)
        Me.ratingLabel.TabIndex = 16
        Me.ratingLabel.Text = "Rating:"
        Me.ratingLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'producerLabel
        '
        Me.producerLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.producerLabel.Location = New System.Drawing.Point(10, 157)
        Me.producerLabel.Name = "producerLabel"
        Me.producerLabel.Size = New System.Drawing.Size(71, 20)
        Me.producerLabel.TabIndex = 14
        Me.producerLabel.Text = "Creator:"
        Me.producerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'yearLabel
        '
        Me.yearLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.yearLabel.Location = New System.Drawing.Point(10, 85)
        Me.yearLabel.Name = "yearLabel"
        Me.yearLabel.Size = New System.Drawing.Size(71, 20)
        Me.yearLabel.TabIndex = 13
        Me.yearLabel.Text = "Year:"
        Me.yearLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'durationLabel
        '
        Me.durationLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.durationLabel.Location = New System.Drawing.Point(10, 61)
        Me.durationLabel.Name = "durationLabel"
        Me.durationLabel.Size = New System.Drawing.Size(71, 20)
        Me.durationLabel.TabIndex = 12
        Me.durationLabel.Text = "Duration:"
        Me.durationLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'chaptersGroupBox
        '
        Me.chaptersGroupBox.Controls.Add(Me.SubtitleButton)
        Me.chaptersGroupBox.Controls.Add(Me.ShiftChapterUpButton)
        Me.chaptersGroupBox.Controls.Add(Me.ShiftChapterDownButton)
        Me.chaptersGroupBox.Controls.Add(Me.lblAddChapter)
        Me.chaptersGroupBox.Controls.Add(Me.chaptersListView)
        Me.chaptersGroupBox.Controls.Add(Me.removeChapterButton)
        Me.chaptersGroupBox.Controls.Add(Me.addChapterButton)
        Me.chaptersGroupBox.Location = New System.Drawing.Point(312, 344)
        Me.chaptersGroupBox.Name = "chaptersGroupBox"
        Me.chaptersGroupBox.Size = New System.Drawing.Size(344, 300)
        Me.chaptersGroupBox.TabIndex = 23
        Me.chaptersGroupBox.TabStop = False
        Me.chaptersGroupBox.Text = "Video Chapters"
        '
        'SubtitleButton
        '
        Me.SubtitleButton.Enabled = False
        Me.SubtitleButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.SubtitleButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.SubtitleButton.Location = New System.Drawing.Point(16, 268)
        Me.SubtitleButton.Name = "SubtitleButton"
        Me.SubtitleButton.Size = New System.Drawing.Size(64, 24)
        Me.SubtitleButton.TabIndex = 23
        Me.SubtitleButton.Text = "Subtitles"
        Me.SubtitleButton.Visible = False
        '
        'ShiftChapterUpButton
        '
        Me.ShiftChapterUpButton.Enabled = False
        Me.ShiftChapterUpButton.Image = CType(resources.GetObject("ShiftChapterUpButton.Image"), System.Drawing.Image)
        Me.ShiftChapterUpButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ShiftChapterUpButton.Location = New System.Drawing.Point(88, 268)
        Me.ShiftChapterUpButton.Name = "ShiftChapterUpButton"
        Me.ShiftChapterUpButton.Size = New System.Drawing.Size(24, 24)
        Me.ShiftChapterUpButton.TabIndex = 5
        Me.ShiftChapterUpButton.Visible = False
        '
        'ShiftChapterDownButton
        '
        Me.ShiftChapterDownButton.Enabled = False
        Me.ShiftChapterDownButton.Image = CType(resources.GetObject("ShiftChapterDownButton.Image"), System.Drawing.Image)
        Me.ShiftChapterDownButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ShiftChapterDownButton.Location = New System.Drawing.Point(120, 268)
        Me.ShiftChapterDownButton.Name = "ShiftChapterDownButton"
        Me.ShiftChapterDownButton.Size = New System.Drawing.Size(24, 24)
        Me.ShiftChapterDownButton.TabIndex = 6
        Me.ShiftChapterDownButton.Visible = False
        '
        'lblAddChapter
        '
        Me.lblAddChapter.BackColor = System.Drawing.Color.White
        Me.lblAddChapter.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblAddChapter.Location = New System.Drawing.Point(24, 56)
        Me.lblAddChapter.Name = "lblAddChapter"
        Me.lblAddChapter.Size = New System.Drawing.Size(184, 16)
        Me.lblAddChapter.TabIndex = 22
        Me.lblAddChapter.Text = "Click 'Add' to import a video chapter"
        Me.lblAddChapter.Visible = False
        '
        'chaptersListView
        '
        Me.chaptersListView.AllowDrop = True
        Me.chaptersListView.BackColor = System.Drawing.Color.White
        Me.chaptersListView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.chaptersListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chapterTitleColumnHeader, Me.chapterTimeColumnHeader})
        Me.chaptersListView.ContextMenuStrip = Me.chaptersListViewContextMenu
        Me.chaptersListView.Enabled = False
        Me.chaptersListView.FullRowSelect = True
        Me.chaptersListView.HideSelection = False
        Me.chaptersListView.LabelEdit = True
        Me.chaptersListView.Location = New System.Drawing.Point(8, 24)
        Me.chaptersListView.Name = "chaptersListView"
        Me.chaptersListView.Size = New System.Drawing.Size(328, 236)
        Me.chaptersListView.SmallImageList = Me.chaptersIcons32
        Me.chaptersListView.TabIndex = 4
        Me.chaptersListView.UseCompatibleStateImageBehavior = False
        Me.chaptersListView.View = System.Windows.Forms.View.Details
        '
        'chapterTitleColumnHeader
        '
        Me.chapterTitleColumnHeader.Text = "Chapter Title"
        Me.chapterTitleColumnHeader.Width = 252
        '
        'chapterTimeColumnHeader
        '
        Me.chapterTimeColumnHeader.Text = "Duration"
        Me.chapterTimeColumnHeader.Width = 75
        '
        'chaptersListViewContextMenu
        '
        Me.chaptersListViewContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.PlayChapterMenuItem, Me.ToolStripMenuItem1, Me.MergeChaptersMenuItem, Me.AddChapterMenuItem, Me.DeleteChapterMenuItem, Me.ToolStripMenuItem2, Me.RenameChapterMenuItem, Me.ToolStripMenuItem3, Me.EditSubtitlesMenuItem})
        Me.chaptersListViewContextMenu.Name = "chaptersListViewContextMenu"
        Me.chaptersListViewContextMenu.Size = New System.Drawing.Size(159, 154)
        '
        'PlayChapterMenuItem
        '
        Me.PlayChapterMenuItem.Name = "PlayChapterMenuItem"
        Me.PlayChapterMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.PlayChapterMenuItem.Text = "Play"
        '
        'ToolStripMenuItem1
        '
        Me.ToolStripMenuItem1.Name = "ToolStripMenuItem1"
        Me.ToolStripMenuItem1.Size = New System.Drawing.Size(155, 6)
        '
        'MergeChaptersMenuItem
        '
        Me.MergeChaptersMenuItem.Name = "MergeChaptersMenuItem"
        Me.MergeChaptersMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.MergeChaptersMenuItem.Text = "Merge Chapters"
        '
        'AddChapterMenuItem
        '
        Me.AddChapterMenuItem.Name = "AddChapterMenuItem"
        Me.AddChapterMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.AddChapterMenuItem.Text = "Add Chapter"
        '
        'DeleteChapterMenuItem
        '
        Me.DeleteChapterMenuItem.Name = "DeleteChapterMenuItem"
        Me.DeleteChapterMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.DeleteChapterMenuItem.Text = "Delete Chapter"
        '
        'ToolStripMenuItem2
        '
        Me.ToolStripMenuItem2.Name = "ToolStripMenuItem2"
        Me.ToolStripMenuItem2.Size = New System.Drawing.Size(155, 6)
        '
        'RenameChapterMenuItem
        '
        Me.RenameChapterMenuItem.Name = "RenameChapterMenuItem"
        Me.RenameChapterMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.RenameChapterMenuItem.Text = "Rename"
        '
        'ToolStripMenuItem3
        '
        Me.ToolStripMenuItem3.Name = "ToolStripMenuItem3"
        Me.ToolStripMenuItem3.Size = New System.Drawing.Size(155, 6)
        '
        'EditSubtitlesMenuItem
        '
        Me.EditSubtitlesMenuItem.Name = "EditSubtitlesMenuItem"
        Me.EditSubtitlesMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.EditSubtitlesMenuItem.Text = "Edit Subtitles"
        '
        'chaptersIcons32
        '
        Me.chaptersIcons32.ImageStream = CType(resources.GetObject("chaptersIcons32.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.chaptersIcons32.TransparentColor = System.Drawing.Color.Transparent
        Me.chaptersIcons32.Images.SetKeyName(0, "chapter-icon32x32.png")
        Me.chaptersIcons32.Images.SetKeyName(1, "chapter-icon32x32.png")
        '
        'removeChapterButton
        '
        Me.removeChapterButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.removeChapterButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.removeChapterButton.Location = New System.Drawing.Point(248, 268)
        Me.removeChapterButton.Name = "removeChapterButton"
        Me.removeChapterButton.Size = New System.Drawing.Size(88, 24)
        Me.removeChapterButton.TabIndex = 8
        Me.removeChapterButton.Text = "Delete"
        '
        'addChapterButton
        '
        Me.addChapterButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.addChapterButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.addChapterButton.Location = New System.Drawing.Point(152, 268)
        Me.addChapterButton.Name = "addChapterButton"
        Me.addChapterButton.Size = New System.Drawing.Size(88, 24)
        Me.addChapterButton.TabIndex = 7
        Me.addChapterButton.Text = "Add"
        '
        'resourcesGroupBox
        '
        Me.resourcesGroupBox.Controls.Add(Me.ShiftResourceUpButton)
        Me.resourcesGroupBox.Controls.Add(Me.ShiftResourceDownButton)
        Me.resourcesGroupBox.Controls.Add(Me.addResourceLabel)
        Me.resourcesGroupBox.Controls.Add(Me.addResourceButton)
        Me.resourcesGroupBox.Controls.Add(Me.removeResourceButton)
        Me.resourcesGroupBox.Controls.Add(Me.videoResourcesListView)
        Me.resourcesGroupBox.Location = New System.Drawing.Point(680, 344)
        Me.resourcesGroupBox.Name = "resourcesGroupBox"
        Me.resourcesGroupBox.Size = New System.Drawing.Size(328, 300)
        Me.resourcesGroupBox.TabIndex = 25
        Me.resourcesGroupBox.TabStop = False
        Me.resourcesGroupBox.Text = "Video Resources"
        '
        'ShiftResourceUpButton
        '
        Me.ShiftResourceUpButton.Enabled = False
        Me.ShiftResourceUpButton.Image = CType(resources.GetObject("ShiftResourceUpButton.Image"), System.Drawing.Image)
        Me.ShiftResourceUpButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ShiftResourceUpButton.Location = New System.Drawing.Point(72, 268)
        Me.ShiftResourceUpButton.Name = "ShiftResourceUpButton"
        Me.ShiftResourceUpButton.Size = New System.Drawing.Size(24, 24)
        Me.ShiftResourceUpButton.TabIndex = 10
        Me.ShiftResourceUpButton.Visible = False
        '
        'ShiftResourceDownButton
        '
        Me.ShiftResourceDownButton.Enabled = False
        Me.ShiftResourceDownButton.Image = CType(resources.GetObject("ShiftResourceDownButton.Image"), System.Drawing.Image)
        Me.ShiftResourceDownButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ShiftResourceDownButton.Location = New System.Drawing.Point(104, 268)
        Me.ShiftResourceDownButton.Name = "ShiftResourceDownButton"
        Me.ShiftResourceDownButton.Size = New System.Drawing.Size(24, 24)
        Me.ShiftResourceDownButton.TabIndex = 11
        Me.ShiftResourceDownButton.Visible = False
        '
        'addResourceLabel
        '
        Me.addResourceLabel.BackColor = System.Drawing.Color.White
        Me.addResourceLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.addResourceLabel.Location = New System.Drawing.Point(24, 56)
        Me.addResourceLabel.Name = "addResourceLabel"
        Me.addResourceLabel.Size = New System.Drawing.Size(200, 16)
        Me.addResourceLabel.TabIndex = 19
        Me.addResourceLabel.Text = "Click 'Add' to import a video resource"
        Me.addResourceLabel.Visible = False
        '
        'addResourceButton
        '
        Me.addResourceButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.addResourceButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.addResourceButton.Location = New System.Drawing.Point(136, 268)
        Me.addResourceButton.Name = "addResourceButton"
        Me.addResourceButton.Size = New System.Drawing.Size(88, 24)
        Me.addResourceButton.TabIndex = 12
        Me.addResourceButton.Text = "Add"
        '
        'removeResourceButton
        '
        Me.removeResourceButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.removeResourceButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.removeResourceButton.Location = New System.Drawing.Point(232, 268)
        Me.removeResourceButton.Name = "removeResourceButton"
        Me.removeResourceButton.Size = New System.Drawing.Size(88, 24)
        Me.removeResourceButton.TabIndex = 13
        Me.removeResourceButton.Text = "Delete"
        '
        'videoResourcesListView
        '
        Me.videoResourcesListView.BackColor = System.Drawing.Color.White
        Me.videoResourcesListView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.videoResourcesListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.resourceTitleColumnHeader, Me.filenameColumnHeader})
        Me.videoResourcesListView.ContextMenuStrip = Me.ResourceListViewContextMenu
        Me.videoResourcesListView.Enabled = False
        Me.videoResourcesListView.FullRowSelect = True
        Me.videoResourcesListView.LabelEdit = True
        Me.videoResourcesListView.Location = New System.Drawing.Point(8, 24)
        Me.videoResourcesListView.Name = "videoResourcesListView"
        Me.videoResourcesListView.Size = New System.Drawing.Size(312, 236)
        Me.videoResourcesListView.SmallImageList = Me.resourcesListViewIcons32
        Me.videoResourcesListView.TabIndex = 9
        Me.videoResourcesListView.UseCompatibleStateImageBehavior = False
        Me.videoResourcesListView.View = System.Windows.Forms.View.Details
        '
        'resourceTitleColumnHeader
        '
        Me.resourceTitleColumnHeader.Text = "Resource Title"
        Me.resourceTitleColumnHeader.Width = 163
        '
        'filenameColumnHeader
        '
        Me.filenameColumnHeader.Text = "File Type"
        Me.filenameColumnHeader.Width = 147
        '
        'ResourceListViewContextMenu
        '
        Me.ResourceListViewContextMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.OpenResourceMenuItem, Me.SaveResourceMenuItem, Me.ToolStripMenuItem4, Me.AddResourceMenuItem, Me.DeleteResourceMenuItem, Me.ToolStripMenuItem5, Me.RenameResurceMenuItem})
        Me.ResourceListViewContextMenu.Name = "ResourceListViewContextMenu"
        Me.ResourceListViewContextMenu.Size = New System.Drawing.Size(159, 126)
        '
        'OpenResourceMenuItem
        '
        Me.OpenResourceMenuItem.Name = "OpenResourceMenuItem"
        Me.OpenResourceMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.OpenResourceMenuItem.Text = "Open"
        '
        'SaveResourceMenuItem
        '
        Me.SaveResourceMenuItem.Name = "SaveResourceMenuItem"
        Me.SaveResourceMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.SaveResourceMenuItem.Text = "Save As..."
        '
        'ToolStripMenuItem4
        '
        Me.ToolStripMenuItem4.Name = "ToolStripMenuItem4"
        Me.ToolStripMenuItem4.Size = New System.Drawing.Size(155, 6)
        '
        'AddResourceMenuItem
        '
        Me.AddResourceMenuItem.Name = "AddResourceMenuItem"
        Me.AddResourceMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.AddResourceMenuItem.Text = "Add Resource"
        '
        'DeleteResourceMenuItem
        '
        Me.DeleteResourceMenuItem.Name = "DeleteResourceMenuItem"
        Me.DeleteResourceMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.DeleteResourceMenuItem.Text = "Delete Resource"
        '
        'ToolStripMenuItem5
        '
        Me.ToolStripMenuItem5.Name = "ToolStripMenuItem5"
        Me.ToolStripMenuItem5.Size = New System.Drawing.Size(155, 6)
        '
        'RenameResurceMenuItem
        '
        Me.RenameResurceMenuItem.Name = "RenameResurceMenuItem"
        Me.RenameResurceMenuItem.Size = New System.Drawing.Size(158, 22)
        Me.RenameResurceMenuItem.Text = "Rename"
        '
        'statusCheckTimer
        '
        Me.statusCheckTimer.Interval = 1000
        '
        'expiredVideoCheckTimer
        '
        Me.expiredVideoCheckTimer.Interval = 3000
        '
        'audioDetailsGroupBox
        '
        Me.audioDetailsGroupBox.Controls.Add(Me.audioDescriptionTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioSourceTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioItemCodeTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioProducerTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioYearTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioDurationTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioTitleTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioAgeGroupTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioDescriptionLabel)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioAgeGroupLabel)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioSourceLabel)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioItemCodeLabel)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioProducerLabel)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioYearLabel)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioDurationLabel)
        Me.audioDetailsGroupBox.Controls.Add(Me.AudioTitleLabel)
        Me.audioDetailsGroupBox.Location = New System.Drawing.Point(312, 8)
        Me.audioDetailsGroupBox.Name = "audioDetailsGroupBox"
        Me.audioDetailsGroupBox.Size = New System.Drawing.Size(344, 320)
        Me.audioDetailsGroupBox.TabIndex = 38
        Me.audioDetailsGroupBox.TabStop = False
        Me.audioDetailsGroupBox.Text = "Audio Details"
        '
        'audioDescriptionTextBox
        '
        Me.audioDescriptionTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.audioDescriptionTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioDescriptionTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioDescriptionTextBox.Enabled = False
        Me.audioDescriptionTextBox.Location = New System.Drawing.Point(88, 200)
        Me.audioDescriptionTextBox.Multiline = True
        Me.audioDescriptionTextBox.Name = "audioDescriptionTextBox"
        Me.audioDescriptionTextBox.ReadOnly = True
        Me.audioDescriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.audioDescriptionTextBox.Size = New System.Drawing.Size(246, 104)
        Me.audioDescriptionTextBox.TabIndex = 37
        Me.audioDescriptionTextBox.TabStop = False
        '
        'audioSourceTextBox
        '
        Me.audioSourceTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.audioSourceTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioSourceTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioSourceTextBox.Enabled = False
        Me.audioSourceTextBox.Location = New System.Drawing.Point(88, 152)
        Me.audioSourceTextBox.Name = "audioSourceTextBox"
        Me.audioSourceTextBox.ReadOnly = True
        Me.audioSourceTextBox.Size = New System.Drawing.Size(246, 20)
        Me.audioSourceTextBox.TabIndex = 35
        Me.audioSourceTextBox.TabStop = False
        '
        'audioItemCodeTextBox
        '
        Me.audioItemCodeTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.audioItemCodeTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioItemCodeTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioItemCodeTextBox.Enabled = False
        Me.audioItemCodeTextBox.Location = New System.Drawing.Point(88, 176)
        Me.audioItemCodeTextBox.Name = "audioItemCodeTextBox"
        Me.audioItemCodeTextBox.ReadOnly = True
        Me.audioItemCodeTextBox.Size = New System.Drawing.Size(246, 20)
        Me.audioItemCodeTextBox.TabIndex = 34
        Me.audioItemCodeTextBox.TabStop = False
        '
        'audioProducerTextBox
        '
        Me.audioProducerTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.audioProducerTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioProducerTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioProducerTextBox.Enabled = False
        Me.audioProducerTextBox.Location = New System.Drawing.Point(88, 128)
        Me.audioProducerTextBox.Name = "audioProducerTextBox"
        Me.audioProducerTextBox.ReadOnly = True
        Me.audioProducerTextBox.Size = New System.Drawing.Size(246, 20)
        Me.audioProducerTextBox.TabIndex = 33
        Me.audioProducerTextBox.TabStop = False
        '
        'audioYearTextBox
        '
        Me.audioYearTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.audioYearTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioYearTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioYearTextBox.Enabled = False
        Me.audioYearTextBox.Location = New System.Drawing.Point(88, 80)
        Me.audioYearTextBox.Name = "audioYearTextBox"
        Me.audioYearTextBox.ReadOnly = True
        Me.audioYearTextBox.Size = New System.Drawing.Size(246, 20)
        Me.audioYearTextBox.TabIndex = 32
        Me.audioYearTextBox.TabStop = False
        '
        'audioDurationTextBox
        '
        Me.audioDurationTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.audioDurationTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioDurationTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioDurationTextBox.Enabled = False
        Me.audioDurationTextBox.Location = New System.Drawing.Point(88, 55)
        Me.audioDurationTextBox.Name = "audioDurationTextBox"
        Me.audioDurationTextBox.ReadOnly = True
        Me.audioDurationTextBox.Size = New System.Drawing.Size(246, 20)
        Me.audioDurationTextBox.TabIndex = 31
        Me.audioDurationTextBox.TabStop = False
        '
        'audioTitleTextBox
        '
        Me.audioTitleTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.audioTitleTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioTitleTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioTitleTextBox.Enabled = False
        Me.audioTitleTextBox.Location = New System.Drawing.Point(88, 30)
        Me.audioTitleTextBox.Name = "audioTitleTextBox"
        Me.audioTitleTextBox.ReadOnly = True
        Me.audioTitleTextBox.Size = New System.Drawing.Size(246, 20)
        Me.audioTitleTextBox.TabIndex = 30
        Me.audioTitleTextBox.TabStop = False
        '
        'audioAgeGroupTextBox
        '
        Me.audioAgeGroupTextBox.BackColor = System.Drawing.Color.White
        Me.audioAgeGroupTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioAgeGroupTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioAgeGroupTextBox.Enabled = False
        Me.audioAgeGroupTextBox.Location = New System.Drawing.Point(88, 104)
        Me.audioAgeGroupTextBox.Name = "audioAgeGroupTextBox"
        Me.audioAgeGroupTextBox.ReadOnly = True
        Me.audioAgeGroupTextBox.Size = New System.Drawing.Size(246, 20)
        Me.audioAgeGroupTextBox.TabIndex = 29
        Me.audioAgeGroupTextBox.TabStop = False
        '
        'audioDescriptionLabel
        '
        Me.audioDescriptionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioDescriptionLabel.Location = New System.Drawing.Point(10, 199)
        Me.audioDescriptionLabel.Name = "audioDescriptionLabel"
        Me.audioDescriptionLabel.Size = New System.Drawing.Size(71, 20)
        Me.audioDescriptionLabel.TabIndex = 27
        Me.audioDescriptionLabel.Text = "Description:"
        Me.audioDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'audioAgeGroupLabel
        '
        Me.audioAgeGroupLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioAgeGroupLabel.Location = New System.Drawing.Point(10, 103)
        Me.audioAgeGroupLabel.Name = "audioAgeGroupLabel"
        Me.audioAgeGroupLabel.Size = New System.Drawing.Size(71, 20)
        Me.audioAgeGroupLabel.TabIndex = 25
        Me.audioAgeGroupLabel.Text = "Audience:"
        Me.audioAgeGroupLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'audioSourceLabel
        '
        Me.audioSourceLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioSourceLabel.Location = New System.Drawing.Point(10, 151)
        Me.audioSourceLabel.Name = "audioSourceLabel"
        Me.audioSourceLabel.Size = New System.Drawing.Size(71, 20)
        Me.audioSourceLabel.TabIndex = 16
        Me.audioSourceLabel.Text = "Source:"
        Me.audioSourceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'audioItemCodeLabel
        '
        Me.audioItemCodeLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioItemCodeLabel.Location = New System.Drawing.Point(10, 175)
        Me.audioItemCodeLabel.Name = "audioItemCodeLabel"
        Me.audioItemCodeLabel.Size = New System.Drawing.Size(71, 20)
        Me.audioItemCodeLabel.TabIndex = 15
        Me.audioItemCodeLabel.Text = "Identifier:"
        Me.audioItemCodeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'audioProducerLabel
        '
        Me.audioProducerLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioProducerLabel.Location = New System.Drawing.Point(10, 127)
        Me.audioProducerLabel.Name = "audioProducerLabel"
        Me.audioProducerLabel.Size = New System.Drawing.Size(71, 20)
        Me.audioProducerLabel.TabIndex = 14
        Me.audioProducerLabel.Text = "Creator:"
        Me.audioProducerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'audioYearLabel
        '
        Me.audioYearLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioYearLabel.Location = New System.Drawing.Point(9, 79)
        Me.audioYearLabel.Name = "audioYearLabel"
        Me.audioYearLabel.Size = New System.Drawing.Size(71, 20)
        Me.audioYearLabel.TabIndex = 13
        Me.audioYearLabel.Text = "Year:"
        Me.audioYearLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'audioDurationLabel
        '
        Me.audioDurationLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioDurationLabel.Location = New System.Drawing.Point(10, 55)
        Me.audioDurationLabel.Name = "audioDurationLabel"
        Me.audioDurationLabel.Size = New System.Drawing.Size(71, 20)
        Me.audioDurationLabel.TabIndex = 12
        Me.audioDurationLabel.Text = "Duration:"
        Me.audioDurationLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'AudioTitleLabel
        '
        Me.AudioTitleLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.AudioTitleLabel.Location = New System.Drawing.Point(10, 30)
        Me.AudioTitleLabel.Name = "AudioTitleLabel"
        Me.AudioTitleLabel.Size = New System.Drawing.Size(71, 20)
        Me.AudioTitleLabel.TabIndex = 10
        Me.AudioTitleLabel.Text = "Title:"
        Me.AudioTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'audioChaptersGroupBox
        '
        Me.audioChaptersGroupBox.Controls.Add(Me.audioShiftChapterUpButton)
        Me.audioChaptersGroupBox.Controls.Add(Me.audioShiftChapterDownButton)
        Me.audioChaptersGroupBox.Controls.Add(Me.audioAddChapterLabel)
        Me.audioChaptersGroupBox.Controls.Add(Me.audioChaptersListView)
        Me.audioChaptersGroupBox.Controls.Add(Me.audioRemoveChapterButton)
        Me.audioChaptersGroupBox.Controls.Add(Me.audioAddChapterButton)
        Me.audioChaptersGroupBox.Location = New System.Drawing.Point(312, 344)
        Me.audioChaptersGroupBox.Name = "audioChaptersGroupBox"
        Me.audioChaptersGroupBox.Size = New System.Drawing.Size(344, 300)
        Me.audioChaptersGroupBox.TabIndex = 39
        Me.audioChaptersGroupBox.TabStop = False
        Me.audioChaptersGroupBox.Text = "Audio Chapters"
        '
        'audioShiftChapterUpButton
        '
        Me.audioShiftChapterUpButton.Enabled = False
        Me.audioShiftChapterUpButton.Image = CType(resources.GetObject("audioShiftChapterUpButton.Image"), System.Drawing.Image)
        Me.audioShiftChapterUpButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioShiftChapterUpButton.Location = New System.Drawing.Point(88, 268)
        Me.audioShiftChapterUpButton.Name = "audioShiftChapterUpButton"
        Me.audioShiftChapterUpButton.Size = New System.Drawing.Size(24, 24)
        Me.audioShiftChapterUpButton.TabIndex = 5
        Me.audioShiftChapterUpButton.Visible = False
        '
        'audioShiftChapterDownButton
        '
        Me.audioShiftChapterDownButton.Enabled = False
        Me.audioShiftChapterDownButton.Image = CType(resources.GetObject("audioShiftChapterDownButton.Image"), System.Drawing.Image)
        Me.audioShiftChapterDownButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioShiftChapterDownButton.Location = New System.Drawing.Point(120, 268)
        Me.audioShiftChapterDownButton.Name = "audioShiftChapterDownButton"
        Me.audioShiftChapterDownButton.Size = New System.Drawing.Size(24, 24)
        Me.audioShiftChapterDownButton.TabIndex = 6
        Me.audioShiftChapterDownButton.Visible = False
        '
        'audioAddChapterLabel
        '
        Me.audioAddChapterLabel.BackColor = System.Drawing.Color.White
        Me.audioAddChapterLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioAddChapterLabel.Location = New System.Drawing.Point(24, 56)
        Me.audioAddChapterLabel.Name = "audioAddChapterLabel"
        Me.audioAddChapterLabel.Size = New System.Drawing.Size(192, 16)
        Me.audioAddChapterLabel.TabIndex = 22
        Me.audioAddChapterLabel.Text = "Click 'Add' to import an audio chapter"
        Me.audioAddChapterLabel.Visible = False
        '
        'audioChaptersListView
        '
        Me.audioChaptersListView.AllowDrop = True
        Me.audioChaptersListView.BackColor = System.Drawing.Color.White
        Me.audioChaptersListView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioChaptersListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.audioTitleColumnHeader, Me.audioChapterTimeColumnHeader})
        Me.audioChaptersListView.Enabled = False
        Me.audioChaptersListView.FullRowSelect = True
        Me.audioChaptersListView.LabelEdit = True
        Me.audioChaptersListView.Location = New System.Drawing.Point(8, 24)
        Me.audioChaptersListView.Name = "audioChaptersListView"
        Me.audioChaptersListView.Size = New System.Drawing.Size(328, 236)
        Me.audioChaptersListView.SmallImageList = Me.chaptersIcons32
        Me.audioChaptersListView.TabIndex = 4
        Me.audioChaptersListView.UseCompatibleStateImageBehavior = False
        Me.audioChaptersListView.View = System.Windows.Forms.View.Details
        '
        'audioTitleColumnHeader
        '
        Me.audioTitleColumnHeader.Text = "Chapter Title"
        Me.audioTitleColumnHeader.Width = 252
        '
        'audioChapterTimeColumnHeader
        '
        Me.audioChapterTimeColumnHeader.Text = "Duration"
        Me.audioChapterTimeColumnHeader.Width = 75
        '
        'audioRemoveChapterButton
        '
        Me.audioRemoveChapterButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.audioRemoveChapterButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioRemoveChapterButton.Location = New System.Drawing.Point(248, 268)
        Me.audioRemoveChapterButton.Name = "audioRemoveChapterButton"
        Me.audioRemoveChapterButton.Size = New System.Drawing.Size(88, 24)
        Me.audioRemoveChapterButton.TabIndex = 8
        Me.audioRemoveChapterButton.Text = "Delete"
        '
        'audioAddChapterButton
        '
        Me.audioAddChapterButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.audioAddChapterButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioAddChapterButton.Location = New System.Drawing.Point(152, 268)
        Me.audioAddChapterButton.Name = "audioAddChapterButton"
        Me.audioAddChapterButton.Size = New System.Drawing.Size(88, 24)
        Me.audioAddChapterButton.TabIndex = 7
        Me.audioAddChapterButton.Text = "Add"
        '
        'audioResourcesGroupBox
        '
        Me.audioResourcesGroupBox.Controls.Add(Me.audioShiftResourceUpButton)
        Me.audioResourcesGroupBox.Controls.Add(Me.audioShiftResourceDownButton)
        Me.audioResourcesGroupBox.Controls.Add(Me.audioAddResourceLabel)
        Me.audioResourcesGroupBox.Controls.Add(Me.audioAddResourceButton)
        Me.audioResourcesGroupBox.Controls.Add(Me.audioRemoveResourceButton)
        Me.audioResourcesGroupBox.Controls.Add(Me.audioResourcesListView)
        Me.audioResourcesGroupBox.Location = New System.Drawing.Point(680, 344)
        Me.audioResourcesGroupBox.Name = "audioResourcesGroupBox"
        Me.audioResourcesGroupBox.Size = New System.Drawing.Size(328, 300)
        Me.audioResourcesGroupBox.TabIndex = 40
        Me.audioResourcesGroupBox.TabStop = False
        Me.audioResourcesGroupBox.Text = "Audio Resources"
        '
        'audioShiftResourceUpButton
        '
        Me.audioShiftResourceUpButton.Enabled = False
        Me.audioShiftResourceUpButton.Image = CType(resources.GetObject("audioShiftResourceUpButton.Image"), System.Drawing.Image)
        Me.audioShiftResourceUpButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioShiftResourceUpButton.Location = New System.Drawing.Point(72, 268)
        Me.audioShiftResourceUpButton.Name = "audioShiftResourceUpButton"
        Me.audioShiftResourceUpButton.Size = New System.Drawing.Size(24, 24)
        Me.audioShiftResourceUpButton.TabIndex = 10
        Me.audioShiftResourceUpButton.Visible = False
        '
        'audioShiftResourceDownButton
        '
        Me.audioShiftResourceDownButton.Enabled = False
        Me.audioShiftResourceDownButton.Image = CType(resources.GetObject("audioShiftResourceDownButton.Image"), System.Drawing.Image)
        Me.audioShiftResourceDownButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioShiftResourceDownButton.Location = New System.Drawing.Point(104, 268)
        Me.audioShiftResourceDownButton.Name = "audioShiftResourceDownButton"
        Me.audioShiftResourceDownButton.Size = New System.Drawing.Size(24, 24)
        Me.audioShiftResourceDownButton.TabIndex = 11
        Me.audioShiftResourceDownButton.Visible = False
        '
        'audioAddResourceLabel
        '
        Me.audioAddResourceLabel.BackColor = System.Drawing.Color.White
        Me.audioAddResourceLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioAddResourceLabel.Location = New System.Drawing.Point(24, 56)
        Me.audioAddResourceLabel.Name = "audioAddResourceLabel"
        Me.audioAddResourceLabel.Size = New System.Drawing.Size(200, 16)
        Me.audioAddResourceLabel.TabIndex = 19
        Me.audioAddResourceLabel.Text = "Click 'Add' to import an audio resource"
        Me.audioAddResourceLabel.Visible = False
        '
        'audioAddResourceButton
        '
        Me.audioAddResourceButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.audioAddResourceButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioAddResourceButton.Location = New System.Drawing.Point(136, 268)
        Me.audioAddResourceButton.Name = "audioAddResourceButton"
        Me.audioAddResourceButton.Size = New System.Drawing.Size(88, 24)
        Me.audioAddResourceButton.TabIndex = 12
        Me.audioAddResourceButton.Text = "Add"
        '
        'audioRemoveResourceButton
        '
        Me.audioRemoveResourceButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.audioRemoveResourceButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioRemoveResourceButton.Location = New System.Drawing.Point(232, 268)
        Me.audioRemoveResourceButton.Name = "audioRemoveResourceButton"
        Me.audioRemoveResourceButton.Size = New System.Drawing.Size(88, 24)
        Me.audioRemoveResourceButton.TabIndex = 13
        Me.audioRemoveResourceButton.Text = "Delete"
        '
        'audioResourcesListView
        '
        Me.audioResourcesListView.BackColor = System.Drawing.Color.White
        Me.audioResourcesListView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioResourcesListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.audioResourceTitleColumnHeader, Me.audioResourceFiletypeColumnHeader})
        Me.audioResourcesListView.Enabled = False
        Me.audioResourcesListView.FullRowSelect = True
        Me.audioResourcesListView.LabelEdit = True
        Me.audioResourcesListView.Location = New System.Drawing.Point(8, 24)
        Me.audioResourcesListView.Name = "audioResourcesListView"
        Me.audioResourcesListView.Size = New System.Drawing.Size(312, 236)
        Me.audioResourcesListView.SmallImageList = Me.resourcesListViewIcons32
        Me.audioResourcesListView.TabIndex = 9
        Me.audioResourcesListView.UseCompatibleStateImageBehavior = False
        Me.audioResourcesListView.View = System.Windows.Forms.View.Details
        '
        'audioResourceTitleColumnHeader
        '
        Me.audioResourceTitleColumnHeader.Text = "Resource Title"
        Me.audioResourceTitleColumnHeader.Width = 163
        '
        'audioResourceFiletypeColumnHeader
        '
        Me.audioResourceFiletypeColumnHeader.Text = "File Type"
        Me.audioResourceFiletypeColumnHeader.Width = 147
        '
        'imageDetailsGroupBox
        '
        Me.imageDetailsGroupBox.Controls.Add(Me.imageDescriptionTextBox)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageSourceTextBox)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageItemCodeTextBox)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageProducerTextBox)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageYearTextBox)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageTitleTextBox)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageAgeGroupTextBox)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageDescriptionLabel)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageAgeGroupLabel)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageSourceLabel)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageItemCodeLabel)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageProducerLabel)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageYearLabel)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageTitleLabel)
        Me.imageDetailsGroupBox.Location = New System.Drawing.Point(312, 8)
        Me.imageDetailsGroupBox.Name = "imageDetailsGroupBox"
        Me.imageDetailsGroupBox.Size = New System.Drawing.Size(344, 320)
        Me.imageDetailsGroupBox.TabIndex = 41
        Me.imageDetailsGroupBox.TabStop = False
        Me.imageDetailsGroupBox.Text = "Image Collection Details"
        '
        'imageDescriptionTextBox
        '
        Me.imageDescriptionTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.imageDescriptionTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageDescriptionTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.imageDescriptionTextBox.Enabled = False
        Me.imageDescriptionTextBox.Location = New System.Drawing.Point(88, 176)
        Me.imageDescriptionTextBox.Multiline = True
        Me.imageDescriptionTextBox.Name = "imageDescriptionTextBox"
        Me.imageDescriptionTextBox.ReadOnly = True
        Me.imageDescriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.imageDescriptionTextBox.Size = New System.Drawing.Size(246, 128)
        Me.imageDescriptionTextBox.TabIndex = 37
        Me.imageDescriptionTextBox.TabStop = False
        '
        'imageSourceTextBox
        '
        Me.imageSourceTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.imageSourceTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageSourceTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.imageSourceTextBox.Enabled = False
        Me.imageSourceTextBox.Location = New System.Drawing.Point(88, 128)
        Me.imageSourceTextBox.Name = "imageSourceTextBox"
        Me.imageSourceTextBox.ReadOnly = True
        Me.imageSourceTextBox.Size = New System.Drawing.Size(246, 20)
        Me.imageSourceTextBox.TabIndex = 35
        Me.imageSourceTextBox.TabStop = False
        '
        'imageItemCodeTextBox
        '
        Me.imageItemCodeTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.imageItemCodeTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageItemCodeTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.imageItemCodeTextBox.Enabled = False
        Me.imageItemCodeTextBox.Location = New System.Drawing.Point(88, 152)
        Me.imageItemCodeTextBox.Name = "imageItemCodeTextBox"
        Me.imageItemCodeTextBox.ReadOnly = True
        Me.imageItemCodeTextBox.Size = New System.Drawing.Size(246, 20)
        Me.imageItemCodeTextBox.TabIndex = 34
        Me.imageItemCodeTextBox.TabStop = False
        '
        'imageProducerTextBox
        '
        Me.imageProducerTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.imageProducerTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageProducerTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.imageProducerTextBox.Enabled = False
        Me.imageProducerTextBox.Location = New System.Drawing.Point(88, 104)
        Me.imageProducerTextBox.Name = "imageProducerTextBox"
        Me.imageProducerTextBox.ReadOnly = True
        Me.imageProducerTextBox.Size = New System.Drawing.Size(246, 20)
        Me.imageProducerTextBox.TabIndex = 33
        Me.imageProducerTextBox.TabStop = False
        '
        'imageYearTextBox
        '
        Me.imageYearTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.imageYearTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageYearTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.imageYearTextBox.Enabled = False
        Me.imageYearTextBox.Location = New System.Drawing.Point(88, 55)
        Me.imageYearTextBox.Name = "imageYearTextBox"
        Me.imageYearTextBox.ReadOnly = True
        Me.imageYearTextBox.Size = New System.Drawing.Size(246, 20)
        Me.imageYearTextBox.TabIndex = 32
        Me.imageYearTextBox.TabStop = False
        '
        'imageTitleTextBox
        '
        Me.imageTitleTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.imageTitleTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageTitleTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.imageTitleTextBox.Enabled = False
        Me.imageTitleTextBox.Location = New System.Drawing.Point(88, 30)
        Me.imageTitleTextBox.Name = "imageTitleTextBox"
        Me.imageTitleTextBox.ReadOnly = True
        Me.imageTitleTextBox.Size = New System.Drawing.Size(246, 20)
        Me.imageTitleTextBox.TabIndex = 30
        Me.imageTitleTextBox.TabStop = False
        '
        'imageAgeGroupTextBox
        '
        Me.imageAgeGroupTextBox.BackColor = System.Drawing.Color.White
        Me.imageAgeGroupTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageAgeGroupTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.imageAgeGroupTextBox.Enabled = False
        Me.imageAgeGroupTextBox.Location = New System.Drawing.Point(88, 79)
        Me.imageAgeGroupTextBox.Name = "imageAgeGroupTextBox"
        Me.imageAgeGroupTextBox.ReadOnly = True
        Me.imageAgeGroupTextBox.Size = New System.Drawing.Size(246, 20)
        Me.imageAgeGroupTextBox.TabIndex = 29
        Me.imageAgeGroupTextBox.TabStop = False
        '
        'imageDescriptionLabel
        '
        Me.imageDescriptionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageDescriptionLabel.Location = New System.Drawing.Point(10, 176)
        Me.imageDescriptionLabel.Name = "imageDescriptionLabel"
        Me.imageDescriptionLabel.Size = New System.Drawing.Size(71, 20)
        Me.imageDescriptionLabel.TabIndex = 27
        Me.imageDescriptionLabel.Text = "Description:"
        Me.imageDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageAgeGroupLabel
        '
        Me.imageAgeGroupLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageAgeGroupLabel.Location = New System.Drawing.Point(10, 78)
        Me.imageAgeGroupLabel.Name = "imageAgeGroupLabel"
        Me.imageAgeGroupLabel.Size = New System.Drawing.Size(71, 20)
        Me.imageAgeGroupLabel.TabIndex = 25
        Me.imageAgeGroupLabel.Text = "Audience:"
        Me.imageAgeGroupLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageSourceLabel
        '
        Me.imageSourceLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageSourceLabel.Location = New System.Drawing.Point(10, 127)
        Me.imageSourceLabel.Name = "imageSourceLabel"
        Me.imageSourceLabel.Size = New System.Drawing.Size(71, 20)
        Me.imageSourceLabel.TabIndex = 16
        Me.imageSourceLabel.Text = "Source:"
        Me.imageSourceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageItemCodeLabel
        '
        Me.imageItemCodeLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageItemCodeLabel.Location = New System.Drawing.Point(10, 151)
        Me.imageItemCodeLabel.Name = "imageItemCodeLabel"
        Me.imageItemCodeLabel.Size = New System.Drawing.Size(71, 20)
        Me.imageItemCodeLabel.TabIndex = 15
        Me.imageItemCodeLabel.Text = "Identifier:"
        Me.imageItemCodeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageProducerLabel
        '
        Me.imageProducerLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageProducerLabel.Location = New System.Drawing.Point(10, 103)
        Me.imageProducerLabel.Name = "imageProducerLabel"
        Me.imageProducerLabel.Size = New System.Drawing.Size(71, 20)
        Me.imageProducerLabel.TabIndex = 14
        Me.imageProducerLabel.Text = "Creator:"
        Me.imageProducerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageYearLabel
        '
        Me.imageYearLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageYearLabel.Location = New System.Drawing.Point(9, 54)
        Me.imageYearLabel.Name = "imageYearLabel"
        Me.imageYearLabel.Size = New System.Drawing.Size(71, 20)
        Me.imageYearLabel.TabIndex = 13
        Me.imageYearLabel.Text = "Year:"
        Me.imageYearLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageTitleLabel
        '
        Me.imageTitleLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageTitleLabel.Location = New System.Drawing.Point(14, 30)
        Me.imageTitleLabel.Name = "imageTitleLabel"
        Me.imageTitleLabel.Size = New System.Drawing.Size(67, 20)
        Me.imageTitleLabel.TabIndex = 10
        Me.imageTitleLabel.Text = "Title:"
        Me.imageTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageFilesGroupBox
        '
        Me.imageFilesGroupBox.Controls.Add(Me.imageShiftFileUpButton)
        Me.imageFilesGroupBox.Controls.Add(Me.imageShiftFileDownButton)
        Me.imageFilesGroupBox.Controls.Add(Me.lblAddImageFile)
        Me.imageFilesGroupBox.Controls.Add(Me.imageRemoveFileButton)
        Me.imageFilesGroupBox.Controls.Add(Me.imageAddFileButton)
        Me.imageFilesGroupBox.Controls.Add(Me.imageFilesListView)
        Me.imageFilesGroupBox.Location = New System.Drawing.Point(312, 344)
        Me.imageFilesGroupBox.Name = "imageFilesGroupBox"
        Me.imageFilesGroupBox.Size = New System.Drawing.Size(344, 300)
        Me.imageFilesGroupBox.TabIndex = 42
        Me.imageFilesGroupBox.TabStop = False
        Me.imageFilesGroupBox.Text = "Images"
        '
        'imageShiftFileUpButton
        '
        Me.imageShiftFileUpButton.Enabled = False
        Me.imageShiftFileUpButton.Image = CType(resources.GetObject("imageShiftFileUpButton.Image"), System.Drawing.Image)
        Me.imageShiftFileUpButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageShiftFileUpButton.Location = New System.Drawing.Point(88, 268)
        Me.imageShiftFileUpButton.Name = "imageShiftFileUpButton"
        Me.imageShiftFileUpButton.Size = New System.Drawing.Size(24, 24)
        Me.imageShiftFileUpButton.TabIndex = 5
        Me.imageShiftFileUpButton.Visible = False
        '
        'imageShiftFileDownButton
        '
        Me.imageShiftFileDownButton.Enabled = False
        Me.imageShiftFileDownButton.Image = CType(resources.GetObject("imageShiftFileDownButton.Image"), System.Drawing.Image)
        Me.imageShiftFileDownButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageShiftFileDownButton.Location = New System.Drawing.Point(120, 268)
        Me.imageShiftFileDownButton.Name = "imageShiftFileDownButton"
        Me.imageShiftFileDownButton.Size = New System.Drawing.Size(24, 24)
        Me.imageShiftFileDownButton.TabIndex = 6
        Me.imageShiftFileDownButton.Visible = False
        '
        'lblAddImageFile
        '
        Me.lblAddImageFile.BackColor = System.Drawing.Color.White
        Me.lblAddImageFile.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblAddImageFile.Location = New System.Drawing.Point(24, 56)
        Me.lblAddImageFile.Name = "lblAddImageFile"
        Me.lblAddImageFile.Size = New System.Drawing.Size(192, 16)
        Me.lblAddImageFile.TabIndex = 22
        Me.lblAddImageFile.Text = "Click 'Add' to import an image file"
        Me.lblAddImageFile.Visible = False
        '
        'imageRemoveFileButton
        '
        Me.imageRemoveFileButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.imageRemoveFileButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageRemoveFileButton.Location = New System.Drawing.Point(248, 268)
        Me.imageRemoveFileButton.Name = "imageRemoveFileButton"
        Me.imageRemoveFileButton.Size = New System.Drawing.Size(88, 24)
        Me.imageRemoveFileButton.TabIndex = 8
        Me.imageRemoveFileButton.Text = "Delete"
        '
        'imageAddFileButton
        '
        Me.imageAddFileButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.imageAddFileButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageAddFileButton.Location = New System.Drawing.Point(152, 268)
        Me.imageAddFileButton.Name = "imageAddFileButton"
        Me.imageAddFileButton.Size = New System.Drawing.Size(88, 24)
        Me.imageAddFileButton.TabIndex = 7
        Me.imageAddFileButton.Text = "Add"
        '
        'imageFilesListView
        '
        Me.imageFilesListView.AllowDrop = True
        Me.imageFilesListView.BackColor = System.Drawing.Color.White
        Me.imageFilesListView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageFilesListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.imageTitleColumnHeader, Me.imageFormatColumnHeader})
        Me.imageFilesListView.Enabled = False
        Me.imageFilesListView.FullRowSelect = True
        Me.imageFilesListView.LabelEdit = True
        Me.imageFilesListView.Location = New System.Drawing.Point(8, 24)
        Me.imageFilesListView.Name = "imageFilesListView"
        Me.imageFilesListView.Size = New System.Drawing.Size(328, 236)
        Me.imageFilesListView.SmallImageList = Me.chaptersIcons32
        Me.imageFilesListView.TabIndex = 4
        Me.imageFilesListView.UseCompatibleStateImageBehavior = False
        Me.imageFilesListView.View = System.Windows.Forms.View.Details
        '
        'imageTitleColumnHeader
        '
        Me.imageTitleColumnHeader.Text = "Image Title"
        Me.imageTitleColumnHeader.Width = 252
        '
        'imageFormatColumnHeader
        '
        Me.imageFormatColumnHeader.Text = "Format"
        Me.imageFormatColumnHeader.Width = 75
        '
        'imageResourcesGroupBox
        '
        Me.imageResourcesGroupBox.Controls.Add(Me.imageShiftResourceUpButton)
        Me.imageResourcesGroupBox.Controls.Add(Me.imageShiftResourceDownButton)
        Me.imageResourcesGroupBox.Controls.Add(Me.imageAddResourceLabel)
        Me.imageResourcesGroupBox.Controls.Add(Me.imageAddResourceButton)
        Me.imageResourcesGroupBox.Controls.Add(Me.imageRemoveResourceButton)
        Me.imageResourcesGroupBox.Controls.Add(Me.imageResourcesListView)
        Me.imageResourcesGroupBox.Location = New System.Drawing.Point(680, 344)
        Me.imageResourcesGroupBox.Name = "imageResourcesGroupBox"
        Me.imageResourcesGroupBox.Size = New System.Drawing.Size(328, 300)
        Me.imageResourcesGroupBox.TabIndex = 43
        Me.imageResourcesGroupBox.TabStop = False
        Me.imageResourcesGroupBox.Text = "Image Resources"
        '
        'imageShiftResourceUpButton
        '
        Me.imageShiftResourceUpButton.Enabled = False
        Me.imageShiftResourceUpButton.Image = CType(resources.GetObject("imageShiftResourceUpButton.Image"), System.Drawing.Image)
        Me.imageShiftResourceUpButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageShiftResourceUpButton.Location = New System.Drawing.Point(72, 268)
        Me.imageShiftResourceUpButton.Name = "imageShiftResourceUpButton"
        Me.imageShiftResourceUpButton.Size = New System.Drawing.Size(24, 24)
        Me.imageShiftResourceUpButton.TabIndex = 10
        Me.imageShiftResourceUpButton.Visible = False
        '
        'imageShiftResourceDownButton
        '
        Me.imageShiftResourceDownButton.Enabled = False
        Me.imageShiftResourceDownButton.Image = CType(resources.GetObject("imageShiftResourceDownButton.Image"), System.Drawing.Image)
        Me.imageShiftResourceDownButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageShiftResourceDownButton.Location = New System.Drawing.Point(104, 268)
        Me.imageShiftResourceDownButton.Name = "imageShiftResourceDownButton"
        Me.imageShiftResourceDownButton.Size = New System.Drawing.Size(24, 24)
        Me.imageShiftResourceDownButton.TabIndex = 11
        Me.imageShiftResourceDownButton.Visible = False
        '
        'imageAddResourceLabel
        '
        Me.imageAddResourceLabel.BackColor = System.Drawing.Color.White
        Me.imageAddResourceLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageAddResourceLabel.Location = New System.Drawing.Point(24, 56)
        Me.imageAddResourceLabel.Name = "imageAddResourceLabel"
        Me.imageAddResourceLabel.Size = New System.Drawing.Size(200, 16)
        Me.imageAddResourceLabel.TabIndex = 19
        Me.imageAddResourceLabel.Text = "Click 'Add' to import an image resource"
        Me.imageAddResourceLabel.Visible = False
        '
        'imageAddResourceButton
        '
        Me.imageAddResourceButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.imageAddResourceButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageAddResourceButton.Location = New System.Drawing.Point(136, 268)
        Me.imageAddResourceButton.Name = "imageAddResourceButton"
        Me.imageAddResourceButton.Size = New System.Drawing.Size(88, 24)
        Me.imageAddResourceButton.TabIndex = 12
        Me.imageAddResourceButton.Text = "Add"
        '
        'imageRemoveResourceButton
        '
        Me.imageRemoveResourceButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.imageRemoveResourceButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageRemoveResourceButton.Location = New System.Drawing.Point(232, 268)
        Me.imageRemoveResourceButton.Name = "imageRemoveResourceButton"
        Me.imageRemoveResourceButton.Size = New System.Drawing.Size(88, 24)
        Me.imageRemoveResourceButton.TabIndex = 13
        Me.imageRemoveResourceButton.Text = "Delete"
        '
        'imageResourcesListView
        '
        Me.imageResourcesListView.BackColor = System.Drawing.Color.White
        Me.imageResourcesListView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageResourcesListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.imageResourceTitleColumnHeader, Me.imageResourceFiletypeColumnHeader})
        Me.imageResourcesListView.Enabled = False
        Me.imageResourcesListView.FullRowSelect = True
        Me.imageResourcesListView.LabelEdit = True
        Me.imageResourcesListView.Location = New System.Drawing.Point(8, 24)
        Me.imageResourcesListView.Name = "imageResourcesListView"
        Me.imageResourcesListView.Size = New System.Drawing.Size(312, 236)
        Me.imageResourcesListView.SmallImageList = Me.resourcesListViewIcons32
        Me.imageResourcesListView.TabIndex = 9
        Me.imageResourcesListView.UseCompatibleStateImageBehavior = False
        Me.imageResourcesListView.View = System.Windows.Forms.View.Details
        '
        'imageResourceTitleColumnHeader
        '
        Me.imageResourceTitleColumnHeader.Text = "Resource Title"
        Me.imageResourceTitleColumnHeader.Width = 163
        '
        'imageResourceFiletypeColumnHeader
        '
        Me.imageResourceFiletypeColumnHeader.Text = "File Type"
        Me.imageResourceFiletypeColumnHeader.Width = 147
        '
        'previewLearningObjectPanel
        '
        Me.previewLearningObjectPanel.BackColor = System.Drawing.SystemColors.Control
        Me.previewLearningObjectPanel.Controls.Add(Me.previewObjectLinkLabel)
        Me.previewLearningObjectPanel.Controls.Add(Me.LOPreviewAxWebBrowser)
        Me.previewLearningObjectPanel.Location = New System.Drawing.Point(680, 16)
        Me.previewLearningObjectPanel.Name = "previewLearningObjectPanel"
        Me.previewLearningObjectPanel.Size = New System.Drawing.Size(328, 272)
        Me.previewLearningObjectPanel.TabIndex = 44
        Me.previewLearningObjectPanel.TabStop = False
        Me.previewLearningObjectPanel.Text = "Learning Object Preview"
        Me.previewLearningObjectPanel.Visible = False
        '
        'previewObjectLinkLabel
        '
        Me.previewObjectLinkLabel.BackColor = System.Drawing.Color.White
        Me.previewObjectLinkLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.previewObjectLinkLabel.Location = New System.Drawing.Point(472, 336)
        Me.previewObjectLinkLabel.Name = "previewObjectLinkLabel"
        Me.previewObjectLinkLabel.Size = New System.Drawing.Size(130, 16)
        Me.previewObjectLinkLabel.TabIndex = 47
        Me.previewObjectLinkLabel.TabStop = True
        Me.previewObjectLinkLabel.Text = "Preview Learning Object"
        Me.previewObjectLinkLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'LOPreviewAxWebBrowser
        '
        Me.LOPreviewAxWebBrowser.Enabled = True
        Me.LOPreviewAxWebBrowser.Location = New System.Drawing.Point(8, 24)
        Me.LOPreviewAxWebBrowser.OcxState = CType(resources.GetObject("LOPreviewAxWebBrowser.OcxState"), System.Windows.Forms.AxHost.State)
        Me.LOPreviewAxWebBrowser.Size = New System.Drawing.Size(328, 272)
        Me.LOPreviewAxWebBrowser.TabIndex = 20
        '
        'loDetailsGroupBox
        '
        Me.loDetailsGroupBox.Controls.Add(Me.loDescriptionTextBox)
        Me.loDetailsGroupBox.Controls.Add(Me.loSourceTextBox)
        Me.loDetailsGroupBox.Controls.Add(Me.loItemCodeTextBox)
        Me.loDetailsGroupBox.Controls.Add(Me.loProducerTextBox)
        Me.loDetailsGroupBox.Controls.Add(Me.loYearTextBox)
        Me.loDetailsGroupBox.Controls.Add(Me.loTitleTextBox)
        Me.loDetailsGroupBox.Controls.Add(Me.loAgeGroupTextBox)
        Me.loDetailsGroupBox.Controls.Add(Me.loDescriptionLabel)
        Me.loDetailsGroupBox.Controls.Add(Me.loAgeGroupLabel)
        Me.loDetailsGroupBox.Controls.Add(Me.loSourceLabel)
        Me.loDetailsGroupBox.Controls.Add(Me.loItemCodeLabel)
        Me.loDetailsGroupBox.Controls.Add(Me.loProducerLabel)
        Me.loDetailsGroupBox.Controls.Add(Me.loYearLabel)
        Me.loDetailsGroupBox.Controls.Add(Me.loTitleLabel)
        Me.loDetailsGroupBox.Location = New System.Drawing.Point(312, 8)
        Me.loDetailsGroupBox.Name = "loDetailsGroupBox"
        Me.loDetailsGroupBox.Size = New System.Drawing.Size(344, 320)
        Me.loDetailsGroupBox.TabIndex = 45
        Me.loDetailsGroupBox.TabStop = False
        Me.loDetailsGroupBox.Text = "Learning Object Details"
        '
        'loDescriptionTextBox
        '
        Me.loDescriptionTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.loDescriptionTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loDescriptionTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.loDescriptionTextBox.Enabled = False
        Me.loDescriptionTextBox.Location = New System.Drawing.Point(88, 176)
        Me.loDescriptionTextBox.Multiline = True
        Me.loDescriptionTextBox.Name = "loDescriptionTextBox"
        Me.loDescriptionTextBox.ReadOnly = True
        Me.loDescriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.loDescriptionTextBox.Size = New System.Drawing.Size(246, 128)
        Me.loDescriptionTextBox.TabIndex = 37
        Me.loDescriptionTextBox.TabStop = False
        '
        'loSourceTextBox
        '
        Me.loSourceTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.loSourceTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loSourceTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.loSourceTextBox.Enabled = False
        Me.loSourceTextBox.Location = New System.Drawing.Point(88, 152)
        Me.loSourceTextBox.Name = "loSourceTextBox"
        Me.loSourceTextBox.ReadOnly = True
        Me.loSourceTextBox.Size = New System.Drawing.Size(246, 20)
        Me.loSourceTextBox.TabIndex = 35
        Me.loSourceTextBox.TabStop = False
        '
        'loItemCodeTextBox
        '
        Me.loItemCodeTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.loItemCodeTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loItemCodeTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.loItemCodeTextBox.Enabled = False
        Me.loItemCodeTextBox.Location = New System.Drawing.Point(88, 128)
        Me.loItemCodeTextBox.Name = "loItemCodeTextBox"
        Me.loItemCodeTextBox.ReadOnly = True
        Me.loItemCodeTextBox.Size = New System.Drawing.Size(246, 20)
        Me.loItemCodeTextBox.TabIndex = 34
        Me.loItemCodeTextBox.TabStop = False
        '
        'loProducerTextBox
        '
        Me.loProducerTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.loProducerTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loProducerTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.loProducerTextBox.Enabled = False
        Me.loProducerTextBox.Location = New System.Drawing.Point(88, 104)
        Me.loProducerTextBox.Name = "loProducerTextBox"
        Me.loProducerTextBox.ReadOnly = True
        Me.loProducerTextBox.Size = New System.Drawing.Size(246, 20)
        Me.loProducerTextBox.TabIndex = 33
        Me.loProducerTextBox.TabStop = False
        '
        'loYearTextBox
        '
        Me.loYearTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.loYearTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loYearTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.loYearTextBox.Enabled = False
        Me.loYearTextBox.Location = New System.Drawing.Point(88, 54)
        Me.loYearTextBox.Name = "loYearTextBox"
        Me.loYearTextBox.ReadOnly = True
        Me.loYearTextBox.Size = New System.Drawing.Size(246, 20)
        Me.loYearTextBox.TabIndex = 32
        Me.loYearTextBox.TabStop = False
        '
        'loTitleTextBox
        '
        Me.loTitleTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.loTitleTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loTitleTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.loTitleTextBox.Enabled = False
        Me.loTitleTextBox.Location = New System.Drawing.Point(88, 30)
        Me.loTitleTextBox.Name = "loTitleTextBox"
        Me.loTitleTextBox.ReadOnly = True
        Me.loTitleTextBox.Size = New System.Drawing.Size(246, 20)
        Me.loTitleTextBox.TabIndex = 30
        Me.loTitleTextBox.TabStop = False
        '
        'loAgeGroupTextBox
        '
        Me.loAgeGroupTextBox.BackColor = System.Drawing.Color.White
        Me.loAgeGroupTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loAgeGroupTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.loAgeGroupTextBox.Enabled = False
        Me.loAgeGroupTextBox.Location = New System.Drawing.Point(88, 78)
        Me.loAgeGroupTextBox.Name = "loAgeGroupTextBox"
        Me.loAgeGroupTextBox.ReadOnly = True
        Me.loAgeGroupTextBox.Size = New System.Drawing.Size(246, 20)
        Me.loAgeGroupTextBox.TabIndex = 29
        Me.loAgeGroupTextBox.TabStop = False
        '
        'loDescriptionLabel
        '
        Me.loDescriptionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loDescriptionLabel.Location = New System.Drawing.Point(10, 176)
        Me.loDescriptionLabel.Name = "loDescriptionLabel"
        Me.loDescriptionLabel.Size = New System.Drawing.Size(71, 20)
        Me.loDescriptionLabel.TabIndex = 27
        Me.loDescriptionLabel.Text = "Description:"
        Me.loDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'loAgeGroupLabel
        '
        Me.loAgeGroupLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loAgeGroupLabel.Location = New System.Drawing.Point(10, 77)
        Me.loAgeGroupLabel.Name = "loAgeGroupLabel"
        Me.loAgeGroupLabel.Size = New System.Drawing.Size(71, 20)
        Me.loAgeGroupLabel.TabIndex = 25
        Me.loAgeGroupLabel.Text = "Audience:"
        Me.loAgeGroupLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'loSourceLabel
        '
        Me.loSourceLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loSourceLabel.Location = New System.Drawing.Point(10, 151)
        Me.loSourceLabel.Name = "loSourceLabel"
        Me.loSourceLabel.Size = New System.Drawing.Size(71, 20)
        Me.loSourceLabel.TabIndex = 16
        Me.loSourceLabel.Text = "Source:"
        Me.loSourceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'loItemCodeLabel
        '
        Me.loItemCodeLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loItemCodeLabel.Location = New System.Drawing.Point(10, 127)
        Me.loItemCodeLabel.Name = "loItemCodeLabel"
        Me.loItemCodeLabel.Size = New System.Drawing.Size(71, 20)
        Me.loItemCodeLabel.TabIndex = 15
        Me.loItemCodeLabel.Text = "Identifier:"
        Me.loItemCodeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'loProducerLabel
        '
        Me.loProducerLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loProducerLabel.Location = New System.Drawing.Point(10, 103)
        Me.loProducerLabel.Name = "loProducerLabel"
        Me.loProducerLabel.Size = New System.Drawing.Size(71, 20)
        Me.loProducerLabel.TabIndex = 14
        Me.loProducerLabel.Text = "Creator:"
        Me.loProducerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'loYearLabel
        '
        Me.loYearLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loYearLabel.Location = New System.Drawing.Point(9, 53)
        Me.loYearLabel.Name = "loYearLabel"
        Me.loYearLabel.Size = New System.Drawing.Size(71, 20)
        Me.loYearLabel.TabIndex = 13
        Me.loYearLabel.Text = "Year:"
        Me.loYearLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'loTitleLabel
        '
        Me.loTitleLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loTitleLabel.Location = New System.Drawing.Point(14, 30)
        Me.loTitleLabel.Name = "loTitleLabel"
        Me.loTitleLabel.Size = New System.Drawing.Size(67, 20)
        Me.loTitleLabel.TabIndex = 10
        Me.loTitleLabel.Text = "Title:"
        Me.loTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'loResourcesGroupBox
        '
        Me.loResourcesGroupBox.Controls.Add(Me.loShiftResourceUpButton)
        Me.loResourcesGroupBox.Controls.Add(Me.loShiftResourceDownButton)
        Me.loResourcesGroupBox.Controls.Add(Me.loAddResourceLabel)
        Me.loResourcesGroupBox.Controls.Add(Me.loAddResourceButton)
        Me.loResourcesGroupBox.Controls.Add(Me.loRemoveResourceButton)
        Me.loResourcesGroupBox.Controls.Add(Me.loResourcesListView)
        Me.loResourcesGroupBox.Location = New System.Drawing.Point(680, 8)
        Me.loResourcesGroupBox.Name = "loResourcesGroupBox"
        Me.loResourcesGroupBox.Size = New System.Drawing.Size(328, 320)
        Me.loResourcesGroupBox.TabIndex = 46
        Me.loResourcesGroupBox.TabStop = False
        Me.loResourcesGroupBox.Text = "Learning Object Resources"
        Me.loResourcesGroupBox.Visible = False
        '
        'loShiftResourceUpButton
        '
        Me.loShiftResourceUpButton.Enabled = False
        Me.loShiftResourceUpButton.Image = CType(resources.GetObject("loShiftResourceUpButton.Image"), System.Drawing.Image)
        Me.loShiftResourceUpButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loShiftResourceUpButton.Location = New System.Drawing.Point(72, 288)
        Me.loShiftResourceUpButton.Name = "loShiftResourceUpButton"
        Me.loShiftResourceUpButton.Size = New System.Drawing.Size(24, 24)
        Me.loShiftResourceUpButton.TabIndex = 10
        Me.loShiftResourceUpButton.Visible = False
        '
        'loShiftResourceDownButton
        '
        Me.loShiftResourceDownButton.Enabled = False
        Me.loShiftResourceDownButton.Image = CType(resources.GetObject("loShiftResourceDownButton.Image"), System.Drawing.Image)
        Me.loShiftResourceDownButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loShiftResourceDownButton.Location = New System.Drawing.Point(104, 288)
        Me.loShiftResourceDownButton.Name = "loShiftResourceDownButton"
        Me.loShiftResourceDownButton.Size = New System.Drawing.Size(24, 24)
        Me.loShiftResourceDownButton.TabIndex = 11
        Me.loShiftResourceDownButton.Visible = False
        '
        'loAddResourceLabel
        '
        Me.loAddResourceLabel.BackColor = System.Drawing.Color.White
        Me.loAddResourceLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loAddResourceLabel.Location = New System.Drawing.Point(24, 56)
        Me.loAddResourceLabel.Name = "loAddResourceLabel"
        Me.loAddResourceLabel.Size = New System.Drawing.Size(200, 16)
        Me.loAddResourceLabel.TabIndex = 19
        Me.loAddResourceLabel.Text = "Click 'Add' to import a resource"
        Me.loAddResourceLabel.Visible = False
        '
        'loAddResourceButton
        '
        Me.loAddResourceButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.loAddResourceButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loAddResourceButton.Location = New System.Drawing.Point(136, 288)
        Me.loAddResourceButton.Name = "loAddResourceButton"
        Me.loAddResourceButton.Size = New System.Drawing.Size(88, 24)
        Me.loAddResourceButton.TabIndex = 12
        Me.loAddResourceButton.Text = "Add"
        '
        'loRemoveResourceButton
        '
        Me.loRemoveResourceButton.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.loRemoveResourceButton.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loRemoveResourceButton.Location = New System.Drawing.Point(232, 288)
        Me.loRemoveResourceButton.Name = "loRemoveResourceButton"
        Me.loRemoveResourceButton.Size = New System.Drawing.Size(88, 24)
        Me.loRemoveResourceButton.TabIndex = 13
        Me.loRemoveResourceButton.Text = "Delete"
        '
        'loResourcesListView
        '
        Me.loResourcesListView.BackColor = System.Drawing.Color.White
        Me.loResourcesListView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loResourcesListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.loResourceTitleColumnHeader, Me.loResourceFiletypeColumnHeader})
        Me.loResourcesListView.Enabled = False
        Me.loResourcesListView.FullRowSelect = True
        Me.loResourcesListView.LabelEdit = True
        Me.loResourcesListView.Location = New System.Drawing.Point(8, 24)
        Me.loResourcesListView.Name = "loResourcesListView"
        Me.loResourcesListView.Size = New System.Drawing.Size(312, 256)
        Me.loResourcesListView.SmallImageList = Me.resourcesListViewIcons32
        Me.loResourcesListView.TabIndex = 9
        Me.loResourcesListView.UseCompatibleStateImageBehavior = False
        Me.loResourcesListView.View = System.Windows.Forms.View.Details
        '
        'loResourceTitleColumnHeader
        '
        Me.loResourceTitleColumnHeader.Text = "Resource Title"
        Me.loResourceTitleColumnHeader.Width = 163
        '
        'loResourceFiletypeColumnHeader
        '
        Me.loResourceFiletypeColumnHeader.Text = "File Type"
        Me.loResourceFiletypeColumnHeader.Width = 147
        '
        'podcastEpisodeListView
        '
        Me.podcastEpisodeListView.AllowDrop = True
        Me.podcastEpisodeListView.BackColor = System.Drawing.Color.White
        Me.podcastEpisodeListView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastEpisodeListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.podcastEpisodeTitleColumnHeader, Me.podcastEpisodeDateColumnHeader})
        Me.podcastEpisodeListView.Enabled = False
        Me.podcastEpisodeListView.FullRowSelect = True
        Me.podcastEpisodeListView.LabelEdit = True
        Me.podcastEpisodeListView.Location = New System.Drawing.Point(8, 24)
        Me.podcastEpisodeListView.Name = "podcastEpisodeListView"
        Me.podcastEpisodeListView.Size = New System.Drawing.Size(328, 236)
        Me.podcastEpisodeListView.SmallImageList = Me.chaptersIcons32
        Me.podcastEpisodeListView.TabIndex = 23
        Me.podcastEpisodeListView.UseCompatibleStateImageBehavior = False
        Me.podcastEpisodeListView.View = System.Windows.Forms.View.Details
        '
        'podcastEpisodeTitleColumnHeader
        '
        Me.podcastEpisodeTitleColumnHeader.Text = "Episode Title"
        Me.podcastEpisodeTitleColumnHeader.Width = 260
        '
        'podcastEpisodeDateColumnHeader
        '
        Me.podcastEpisodeDateColumnHeader.Text = "Publish Date"
        Me.podcastEpisodeDateColumnHeader.Width = 76
        '
        'PodcastEpisodesGroupBox
        '
        Me.PodcastEpisodesGroupBox.Controls.Add(Me.updateChannelBtn)
        Me.PodcastEpisodesGroupBox.Controls.Add(Me.BtnShiftPodcastEpUp)
        Me.PodcastEpisodesGroupBox.Controls.Add(Me.BtnShiftPodcastEpDown)
        Me.PodcastEpisodesGroupBox.Controls.Add(Me.podcastAddEpisodeLabel)
        Me.PodcastEpisodesGroupBox.Controls.Add(Me.BtnPodcastDelete)
        Me.PodcastEpisodesGroupBox.Controls.Add(Me.BtnPodcastAdd)
        Me.PodcastEpisodesGroupBox.Controls.Add(Me.podcastEpisodeListView)
        Me.PodcastEpisodesGroupBox.Location = New System.Drawing.Point(312, 344)
        Me.PodcastEpisodesGroupBox.Name = "PodcastEpisodesGroupBox"
        Me.PodcastEpisodesGroupBox.Size = New System.Drawing.Size(344, 300)
        Me.PodcastEpisodesGroupBox.TabIndex = 24
        Me.PodcastEpisodesGroupBox.TabStop = False
        Me.PodcastEpisodesGroupBox.Text = "Podcast Episodes"
        '
        'updateChannelBtn
        '
        Me.updateChannelBtn.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.updateChannelBtn.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.updateChannelBtn.Location = New System.Drawing.Point(230, 268)
        Me.updateChannelBtn.Name = "updateChannelBtn"
        Me.updateChannelBtn.Size = New System.Drawing.Size(106, 23)
        Me.updateChannelBtn.TabIndex = 47
        Me.updateChannelBtn.Text = "Update Episodes"
        Me.updateChannelBtn.Visible = False
        '
        'BtnShiftPodcastEpUp
        '
        Me.BtnShiftPodcastEpUp.Enabled = False
        Me.BtnShiftPodcastEpUp.Image = CType(resources.GetObject("BtnShiftPodcastEpUp.Image"), System.Drawing.Image)
        Me.BtnShiftPodcastEpUp.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnShiftPodcastEpUp.Location = New System.Drawing.Point(216, 268)
        Me.BtnShiftPodcastEpUp.Name = "BtnShiftPodcastEpUp"
        Me.BtnShiftPodcastEpUp.Size = New System.Drawing.Size(24, 24)
        Me.BtnShiftPodcastEpUp.TabIndex = 5
        Me.BtnShiftPodcastEpUp.Visible = False
        '
        'BtnShiftPodcastEpDown
        '
        Me.BtnShiftPodcastEpDown.Enabled = False
        Me.BtnShiftPodcastEpDown.Image = CType(resources.GetObject("BtnShiftPodcastEpDown.Image"), System.Drawing.Image)
        Me.BtnShiftPodcastEpDown.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnShiftPodcastEpDown.Location = New System.Drawing.Point(152, 268)
        Me.BtnShiftPodcastEpDown.Name = "BtnShiftPodcastEpDown"
        Me.BtnShiftPodcastEpDown.Size = New System.Drawing.Size(24, 24)
        Me.BtnShiftPodcastEpDown.TabIndex = 6
        Me.BtnShiftPodcastEpDown.Visible = False
        '
        'podcastAddEpisodeLabel
        '
        Me.podcastAddEpisodeLabel.BackColor = System.Drawing.Color.White
        Me.podcastAddEpisodeLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.podcastAddEpisodeLabel.Location = New System.Drawing.Point(24, 56)
        Me.podcastAddEpisodeLabel.Name = "podcastAddEpisodeLabel"
        Me.podcastAddEpisodeLabel.Size = New System.Drawing.Size(200, 16)
        Me.podcastAddEpisodeLabel.TabIndex = 22
        Me.podcastAddEpisodeLabel.Text = "No episodes are currently available"
        Me.podcastAddEpisodeLabel.Visible = False
        '
        'BtnPodcastDelete
        '
        Me.BtnPodcastDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnPodcastDelete.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnPodcastDelete.Location = New System.Drawing.Point(248, 268)
        Me.BtnPodcastDelete.Name = "BtnPodcastDelete"
        Me.BtnPodcastDelete.Size = New System.Drawing.Size(88, 24)
        Me.BtnPodcastDelete.TabIndex = 8
        Me.BtnPodcastDelete.Text = "Delete"
        Me.BtnPodcastDelete.Visible = False
        '
        'BtnPodcastAdd
        '
        Me.BtnPodcastAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnPodcastAdd.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnPodcastAdd.Location = New System.Drawing.Point(152, 268)
        Me.BtnPodcastAdd.Name = "BtnPodcastAdd"
        Me.BtnPodcastAdd.Size = New System.Drawing.Size(88, 24)
        Me.BtnPodcastAdd.TabIndex = 7
        Me.BtnPodcastAdd.Text = "Add"
        Me.BtnPodcastAdd.Visible = False
        '
        'podcastDetailsGroupBox
        '
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastPublisherTextBox)
        Me.podcastDetailsGroupBox.Controls.Add(Me.Label1)
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastSourceTextBox)
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastSourceLabel)
        Me.podcastDetailsGroupBox.Controls.Add(Me.Label2)
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastDescriptionTextBox)
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastItemCodeTextBox)
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastProducerTextBox)
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastTitleTextBox)
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastAgeGroupTextBox)
        Me.podcastDetailsGroupBox.Controls.Add(Me.Label3)
        Me.podcastDetailsGroupBox.Controls.Add(Me.Label4)
        Me.podcastDetailsGroupBox.Controls.Add(Me.TextBox9)
        Me.podcastDetailsGroupBox.Controls.Add(Me.Label6)
        Me.podcastDetailsGroupBox.Controls.Add(Me.Label7)
        Me.podcastDetailsGroupBox.Location = New System.Drawing.Point(312, 8)
        Me.podcastDetailsGroupBox.Name = "podcastDetailsGroupBox"
        Me.podcastDetailsGroupBox.Size = New System.Drawing.Size(344, 320)
        Me.podcastDetailsGroupBox.TabIndex = 38
        Me.podcastDetailsGroupBox.TabStop = False
        Me.podcastDetailsGroupBox.Text = "Podcast Details"
        '
        'podcastPublisherTextBox
        '
        Me.podcastPublisherTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.podcastPublisherTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastPublisherTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.podcastPublisherTextBox.Enabled = False
        Me.podcastPublisherTextBox.Location = New System.Drawing.Point(88, 152)
        Me.podcastPublisherTextBox.Name = "podcastPublisherTextBox"
        Me.podcastPublisherTextBox.ReadOnly = True
        Me.podcastPublisherTextBox.Size = New System.Drawing.Size(246, 20)
        Me.podcastPublisherTextBox.TabIndex = 41
        Me.podcastPublisherTextBox.TabStop = False
        '
        'Label1
        '
        Me.Label1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label1.Location = New System.Drawing.Point(10, 152)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(71, 20)
        Me.Label1.TabIndex = 40
        Me.Label1.Text = "Publisher:"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'podcastSourceTextBox
        '
        Me.podcastSourceTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.podcastSourceTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastSourceTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.podcastSourceTextBox.Enabled = False
        Me.podcastSourceTextBox.Location = New System.Drawing.Point(88, 55)
        Me.podcastSourceTextBox.Name = "podcastSourceTextBox"
        Me.podcastSourceTextBox.ReadOnly = True
        Me.podcastSourceTextBox.Size = New System.Drawing.Size(246, 20)
        Me.podcastSourceTextBox.TabIndex = 39
        Me.podcastSourceTextBox.TabStop = False
        '
        'podcastSourceLabel
        '
        Me.podcastSourceLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.podcastSourceLabel.Location = New System.Drawing.Point(8, 55)
        Me.podcastSourceLabel.Name = "podcastSourceLabel"
        Me.podcastSourceLabel.Size = New System.Drawing.Size(76, 20)
        Me.podcastSourceLabel.TabIndex = 38
        Me.podcastSourceLabel.Text = "Podcast URL:"
        Me.podcastSourceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label2
        '
        Me.Label2.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label2.Location = New System.Drawing.Point(10, 30)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(71, 20)
        Me.Label2.TabIndex = 10
        Me.Label2.Text = "Title:"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'podcastDescriptionTextBox
        '
        Me.podcastDescriptionTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.podcastDescriptionTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastDescriptionTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.podcastDescriptionTextBox.Enabled = False
        Me.podcastDescriptionTextBox.Location = New System.Drawing.Point(88, 176)
        Me.podcastDescriptionTextBox.Multiline = True
        Me.podcastDescriptionTextBox.Name = "podcastDescriptionTextBox"
        Me.podcastDescriptionTextBox.ReadOnly = True
        Me.podcastDescriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.podcastDescriptionTextBox.Size = New System.Drawing.Size(246, 128)
        Me.podcastDescriptionTextBox.TabIndex = 37
        Me.podcastDescriptionTextBox.TabStop = False
        '
        'podcastItemCodeTextBox
        '
        Me.podcastItemCodeTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.podcastItemCodeTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastItemCodeTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.podcastItemCodeTextBox.Enabled = False
        Me.podcastItemCodeTextBox.Location = New System.Drawing.Point(88, 104)
        Me.podcastItemCodeTextBox.Name = "podcastItemCodeTextBox"
        Me.podcastItemCodeTextBox.ReadOnly = True
        Me.podcastItemCodeTextBox.Size = New System.Drawing.Size(246, 20)
        Me.podcastItemCodeTextBox.TabIndex = 34
        Me.podcastItemCodeTextBox.TabStop = False
        '
        'podcastProducerTextBox
        '
        Me.podcastProducerTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.podcastProducerTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastProducerTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.podcastProducerTextBox.Enabled = False
        Me.podcastProducerTextBox.Location = New System.Drawing.Point(88, 128)
        Me.podcastProducerTextBox.Name = "podcastProducerTextBox"
        Me.podcastProducerTextBox.ReadOnly = True
        Me.podcastProducerTextBox.Size = New System.Drawing.Size(246, 20)
        Me.podcastProducerTextBox.TabIndex = 33
        Me.podcastProducerTextBox.TabStop = False
        '
        'podcastTitleTextBox
        '
        Me.podcastTitleTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.podcastTitleTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastTitleTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.podcastTitleTextBox.Enabled = False
        Me.podcastTitleTextBox.Location = New System.Drawing.Point(88, 30)
        Me.podcastTitleTextBox.Name = "podcastTitleTextBox"
        Me.podcastTitleTextBox.ReadOnly = True
        Me.podcastTitleTextBox.Size = New System.Drawing.Size(246, 20)
        Me.podcastTitleTextBox.TabIndex = 30
        Me.podcastTitleTextBox.TabStop = False
        '
        'podcastAgeGroupTextBox
        '
        Me.podcastAgeGroupTextBox.BackColor = System.Drawing.Color.White
        Me.podcastAgeGroupTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastAgeGroupTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.podcastAgeGroupTextBox.Enabled = False
        Me.podcastAgeGroupTextBox.Location = New System.Drawing.Point(88, 80)
        Me.podcastAgeGroupTextBox.Name = "podcastAgeGroupTextBox"
        Me.podcastAgeGroupTextBox.ReadOnly = True
        Me.podcastAgeGroupTextBox.Size = New System.Drawing.Size(246, 20)
        Me.podcastAgeGroupTextBox.TabIndex = 29
        Me.podcastAgeGroupTextBox.TabStop = False
        '
        'Label3
        '
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(10, 178)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(71, 20)
        Me.Label3.TabIndex = 27
        Me.Label3.Text = "Description:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(10, 79)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(71, 20)
        Me.Label4.TabIndex = 25
        Me.Label4.Text = "Audience:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'TextBox9
        '
        Me.TextBox9.Location = New System.Drawing.Point(4, 56)
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Size = New System.Drawing.Size(10, 20)
        Me.TextBox9.TabIndex = 0
        Me.TextBox9.TabStop = False
        Me.TextBox9.Visible = False
        '
        'Label6
        '
        Me.Label6.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label6.Location = New System.Drawing.Point(10, 103)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(71, 20)
        Me.Label6.TabIndex = 15
        Me.Label6.Text = "Identifier:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label7.Location = New System.Drawing.Point(8, 127)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(71, 20)
        Me.Label7.TabIndex = 14
        Me.Label7.Text = "Creator:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'podcastResourcesGroupBox
        '
        Me.podcastResourcesGroupBox.Controls.Add(Me.BtnShiftPodcastResUp)
        Me.podcastResourcesGroupBox.Controls.Add(Me.BtnShiftPodcastResDown)
        Me.podcastResourcesGroupBox.Controls.Add(Me.podcastAddResourceLabel)
        Me.podcastResourcesGroupBox.Controls.Add(Me.BtnPodcastResourceAdd)
        Me.podcastResourcesGroupBox.Controls.Add(Me.BtnPodcastResourceDelete)
        Me.podcastResourcesGroupBox.Controls.Add(Me.podcastResourceListView)
        Me.podcastResourcesGroupBox.Location = New System.Drawing.Point(680, 344)
        Me.podcastResourcesGroupBox.Name = "podcastResourcesGroupBox"
        Me.podcastResourcesGroupBox.Size = New System.Drawing.Size(328, 300)
        Me.podcastResourcesGroupBox.TabIndex = 26
        Me.podcastResourcesGroupBox.TabStop = False
        Me.podcastResourcesGroupBox.Text = "Podcast Resources"
        '
        'BtnShiftPodcastResUp
        '
        Me.BtnShiftPodcastResUp.Enabled = False
        Me.BtnShiftPodcastResUp.Image = CType(resources.GetObject("BtnShiftPodcastResUp.Image"), System.Drawing.Image)
        Me.BtnShiftPodcastResUp.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnShiftPodcastResUp.Location = New System.Drawing.Point(72, 268)
        Me.BtnShiftPodcastResUp.Name = "BtnShiftPodcastResUp"
        Me.BtnShiftPodcastResUp.Size = New System.Drawing.Size(24, 24)
        Me.BtnShiftPodcastResUp.TabIndex = 10
        Me.BtnShiftPodcastResUp.Visible = False
        '
        'BtnShiftPodcastResDown
        '
        Me.BtnShiftPodcastResDown.Enabled = False
        Me.BtnShiftPodcastResDown.Image = CType(resources.GetObject("BtnShiftPodcastResDown.Image"), System.Drawing.Image)
        Me.BtnShiftPodcastResDown.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnShiftPodcastResDown.Location = New System.Drawing.Point(104, 268)
        Me.BtnShiftPodcastResDown.Name = "BtnShiftPodcastResDown"
        Me.BtnShiftPodcastResDown.Size = New System.Drawing.Size(24, 24)
        Me.BtnShiftPodcastResDown.TabIndex = 11
        Me.BtnShiftPodcastResDown.Visible = False
        '
        'podcastAddResourceLabel
        '
        Me.podcastAddResourceLabel.BackColor = System.Drawing.Color.White
        Me.podcastAddResourceLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.podcastAddResourceLabel.Location = New System.Drawing.Point(24, 56)
        Me.podcastAddResourceLabel.Name = "podcastAddResourceLabel"
        Me.podcastAddResourceLabel.Size = New System.Drawing.Size(260, 16)
        Me.podcastAddResourceLabel.TabIndex = 19
        Me.podcastAddResourceLabel.Text = "Click 'Add' to import a Podcast resource"
        Me.podcastAddResourceLabel.Visible = False
        '
        'BtnPodcastResourceAdd
        '
        Me.BtnPodcastResourceAdd.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnPodcastResourceAdd.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnPodcastResourceAdd.Location = New System.Drawing.Point(136, 268)
        Me.BtnPodcastResourceAdd.Name = "BtnPodcastResourceAdd"
        Me.BtnPodcastResourceAdd.Size = New System.Drawing.Size(88, 24)
        Me.BtnPodcastResourceAdd.TabIndex = 12
        Me.BtnPodcastResourceAdd.Text = "Add"
        '
        'BtnPodcastResourceDelete
        '
        Me.BtnPodcastResourceDelete.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.BtnPodcastResourceDelete.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.BtnPodcastResourceDelete.Location = New System.Drawing.Point(232, 268)
        Me.BtnPodcastResourceDelete.Name = "BtnPodcastResourceDelete"
        Me.BtnPodcastResourceDelete.Size = New System.Drawing.Size(88, 24)
        Me.BtnPodcastResourceDelete.TabIndex = 13
        Me.BtnPodcastResourceDelete.Text = "Delete"
        '
        'podcastResourceListView
        '
        Me.podcastResourceListView.BackColor = System.Drawing.Color.White
        Me.podcastResourceListView.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastResourceListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.podcastResourceTitleColumnHeader, Me.podcastResourceFiletypeColumnHeader})
        Me.podcastResourceListView.Enabled = False
        Me.podcastResourceListView.FullRowSelect = True
        Me.podcastResourceListView.LabelEdit = True
        Me.podcastResourceListView.Location = New System.Drawing.Point(8, 24)
        Me.podcastResourceListView.Name = "podcastResourceListView"
        Me.podcastResourceListView.Size = New System.Drawing.Size(312, 236)
        Me.podcastResourceListView.SmallImageList = Me.resourcesListViewIcons32
        Me.podcastResourceListView.TabIndex = 9
        Me.podcastResourceListView.UseCompatibleStateImageBehavior = False
        Me.podcastResourceListView.View = System.Windows.Forms.View.Details
        '
        'podcastResourceTitleColumnHeader
        '
        Me.podcastResourceTitleColumnHeader.Text = "Resource Title"
        Me.podcastResourceTitleColumnHeader.Width = 163
        '
        'podcastResourceFiletypeColumnHeader
        '
        Me.podcastResourceFiletypeColumnHeader.Text = "File Type"
        Me.podcastResourceFiletypeColumnHeader.Width = 147
        '
        'MediaStorePanel
        '
        Me.MediaStorePanel.Location = New System.Drawing.Point(312, 664)
        Me.MediaStorePanel.Name = "MediaStorePanel"
        Me.MediaStorePanel.Size = New System.Drawing.Size(688, 16)
        Me.MediaStorePanel.TabIndex = 47
        Me.MediaStorePanel.Visible = False
        '
        'mediaStoreOpenTimer
        '
        Me.mediaStoreOpenTimer.Interval = 1
        '
        'mediaStoreCloseTimer
        '
        Me.mediaStoreCloseTimer.Interval = 1
        '
        'spacingPanel
        '
        Me.spacingPanel.Location = New System.Drawing.Point(0, 0)
        Me.spacingPanel.Name = "spacingPanel"
        Me.spacingPanel.Size = New System.Drawing.Size(8, 680)
        Me.spacingPanel.TabIndex = 48
        '
        'CLKContextMenuStrip
        '
        Me.CLKContextMenuStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.EditCLKToolStripMenuItem, Me.RenameCLKToolStripMenuItem, Me.MoveCLKToolStripMenuItem, Me.MergeCLKToolStripMenuItem, Me.DeleteCLKToolStripMenuItem, Me.RefreshCLKToolStripMenuItem})
        Me.CLKContextMenuStrip.Name = "CLKContextMenuStrip"
        Me.CLKContextMenuStrip.Size = New System.Drawing.Size(118, 136)
        '
        'EditCLKToolStripMenuItem
        '
        Me.EditCLKToolStripMenuItem.Name = "EditCLKToolStripMenuItem"
        Me.EditCLKToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.EditCLKToolStripMenuItem.Text = "Edit"
        '
        'RenameCLKToolStripMenuItem
        '
        Me.RenameCLKToolStripMenuItem.Name = "RenameCLKToolStripMenuItem"
        Me.RenameCLKToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.RenameCLKToolStripMenuItem.Text = "Rename"
        '
        'MoveCLKToolStripMenuItem
        '
        Me.MoveCLKToolStripMenuItem.Name = "MoveCLKToolStripMenuItem"
        Me.MoveCLKToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.MoveCLKToolStripMenuItem.Text = "Move"
        '
        'MergeCLKToolStripMenuItem
        '
        Me.MergeCLKToolStripMenuItem.Name = "MergeCLKToolStripMenuItem"
        Me.MergeCLKToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.MergeCLKToolStripMenuItem.Text = "Merge"
        Me.MergeCLKToolStripMenuItem.ToolTipText = "Just add contents to the library without adding a new folder"
        '
        'DeleteCLKToolStripMenuItem
        '
        Me.DeleteCLKToolStripMenuItem.Name = "DeleteCLKToolStripMenuItem"
        Me.DeleteCLKToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.DeleteCLKToolStripMenuItem.Text = "Delete"
        '
        'RefreshCLKToolStripMenuItem
        '
        Me.RefreshCLKToolStripMenuItem.Name = "RefreshCLKToolStripMenuItem"
        Me.RefreshCLKToolStripMenuItem.Size = New System.Drawing.Size(117, 22)
        Me.RefreshCLKToolStripMenuItem.Text = "Refresh"
        '
        'pnlNotificationBar
        '
        Me.pnlNotificationBar.Location = New System.Drawing.Point(8, 8)
        Me.pnlNotificationBar.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.pnlNotificationBar.Name = "pnlNotificationBar"
        Me.pnlNotificationBar.Size = New System.Drawing.Size(288, DOWNLOAD_MENU_HEIGHT)
        Me.pnlNotificationBar.TabIndex = 49
        '
        'LibraryMain
        '
        Me.AccessibleRole = System.Windows.Forms.AccessibleRole.None
        Me.BackColor = System.Drawing.Color.FromArgb(CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer), CType(CType(240, Byte), Integer))
        Me.ClientSize = New System.Drawing.Size(1016, 671)
        Me.Controls.Add(Me.pnlNotificationBar)
        Me.Controls.Add(Me.resourcesGroupBox)
        Me.Controls.Add(Me.chaptersGroupBox)
        Me.Controls.Add(Me.spacingPanel)
        Me.Controls.Add(Me.loResourcesGroupBox)
        Me.Controls.Add(Me.videoLibraryGroupBox)
        Me.Controls.Add(Me.libraryStatusBar)
        Me.Controls.Add(Me.previewLearningObjectPanel)
        Me.Controls.Add(Me.imageResourcesGroupBox)
        Me.Controls.Add(Me.audioResourcesGroupBox)
        Me.Controls.Add(Me.podcastResourcesGroupBox)
        Me.Controls.Add(Me.videoDetailsGroupBox)
        Me.Controls.Add(Me.loDetailsGroupBox)
        Me.Controls.Add(Me.imageDetailsGroupBox)
        Me.Controls.Add(Me.audioDetailsGroupBox)
        Me.Controls.Add(Me.podcastDetailsGroupBox)
        Me.Controls.Add(Me.imageFilesGroupBox)
        Me.Controls.Add(Me.audioChaptersGroupBox)
        Me.Controls.Add(Me.PodcastEpisodesGroupBox)
        Me.Controls.Add(Me.MediaStorePanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(2048, 1536)
        Me.Menu = Me.libraryMainMenu
        Me.MinimumSize = New System.Drawing.Size(800, 600)
        Me.Name = "LibraryMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = DefaultApplicationTitle
        CType(Me.serverStatusBarPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.centreStatusBarPanel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.availableVideosStatusBarPanel, System.ComponentModel.ISupportInitialize).EndInit()
        Me.videoLibraryGroupBox.ResumeLayout(False)
        Me.videoDetailsGroupBox.ResumeLayout(False)
        Me.videoDetailsGroupBox.PerformLayout()
        CType(Me.subtitlePictureBox, System.ComponentModel.ISupportInitialize).EndInit()
        Me.chaptersGroupBox.ResumeLayout(False)
        Me.chaptersListViewContextMenu.ResumeLayout(False)
        Me.resourcesGroupBox.ResumeLayout(False)
        Me.ResourceListViewContextMenu.ResumeLayout(False)
        Me.audioDetailsGroupBox.ResumeLayout(False)
        Me.audioDetailsGroupBox.PerformLayout()
        Me.audioChaptersGroupBox.ResumeLayout(False)
        Me.audioResourcesGroupBox.ResumeLayout(False)
        Me.imageDetailsGroupBox.ResumeLayout(False)
        Me.imageDetailsGroupBox.PerformLayout()
        Me.imageFilesGroupBox.ResumeLayout(False)
        Me.imageResourcesGroupBox.ResumeLayout(False)
        Me.previewLearningObjectPanel.ResumeLayout(False)
        ' Without a registered ActiveX web browser (no COM host) the learning object preview stays hidden and
        ' the form still opens; the preview's Navigate calls are inside Try blocks.
        Try
            CType(Me.LOPreviewAxWebBrowser, System.ComponentModel.ISupportInitialize).EndInit()
        Catch browserException As System.Runtime.InteropServices.COMException
            Me.LOPreviewAxWebBrowser.Enabled = False
            Me.LOPreviewAxWebBrowser.Visible = False
        End Try
        Me.loDetailsGroupBox.ResumeLayout(False)
        Me.loDetailsGroupBox.PerformLayout()
        Me.loResourcesGroupBox.ResumeLayout(False)
        Me.PodcastEpisodesGroupBox.ResumeLayout(False)
        Me.podcastDetailsGroupBox.ResumeLayout(False)
        Me.podcastDetailsGroupBox.PerformLayout()
        Me.podcastResourcesGroupBox.ResumeLayout(False)
        Me.CLKContextMenuStrip.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
End Class
