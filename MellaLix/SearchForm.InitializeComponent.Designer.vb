Partial Class SearchForm
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SearchForm))
        Me.btnSearch = New System.Windows.Forms.Button
        Me.btnClear = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.chkSeriesTitle = New System.Windows.Forms.CheckBox
        Me.SearchCombo = New System.Windows.Forms.ComboBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.titlesCheckBox = New System.Windows.Forms.CheckBox
        Me.descriptionsCheckBox = New System.Windows.Forms.CheckBox
        Me.chapterTitlesCheckBox = New System.Windows.Forms.CheckBox
        Me.resourceTitlesCheckBox = New System.Windows.Forms.CheckBox
        Me.searchTextBox = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.searchListView = New System.Windows.Forms.ListView
        Me.ColumnHeader1 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader2 = New System.Windows.Forms.ColumnHeader
        Me.ColumnHeader3 = New System.Windows.Forms.ColumnHeader
        Me.searchTreeViewImages = New System.Windows.Forms.ImageList(Me.components)
        Me.audienceTogglePanel = New System.Windows.Forms.Panel
        Me.AudienceDashLabel = New System.Windows.Forms.Label
        Me.audienceFromComboBox = New System.Windows.Forms.ComboBox
        Me.audienceToComboBox = New System.Windows.Forms.ComboBox
        Me.sourceLabel = New System.Windows.Forms.Label
        Me.publisherLabel = New System.Windows.Forms.Label
        Me.ratingLabel = New System.Windows.Forms.Label
        Me.videoTitleLabel = New System.Windows.Forms.Label
        Me.durationLabel = New System.Windows.Forms.Label
        Me.descLabel = New System.Windows.Forms.Label
        Me.descTextBox = New System.Windows.Forms.TextBox
        Me.ageGroupLabel = New System.Windows.Forms.Label
        Me.distributorLabel = New System.Windows.Forms.Label
        Me.itemCodeLabel = New System.Windows.Forms.Label
        Me.producerLabel = New System.Windows.Forms.Label
        Me.yearLabel = New System.Windows.Forms.Label
        Me.Button3 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.manualAddGroupBox = New System.Windows.Forms.GroupBox
        Me.videoDetailsGroupBox = New System.Windows.Forms.GroupBox
        Me.lblVideoTitle = New System.Windows.Forms.Label
        Me.descriptionTextBox = New System.Windows.Forms.TextBox
        Me.ratingTextBox = New System.Windows.Forms.TextBox
        Me.itemCodeTextBox = New System.Windows.Forms.TextBox
        Me.producerTextBox = New System.Windows.Forms.TextBox
        Me.yearTextBox = New System.Windows.Forms.TextBox
        Me.durationTextBox = New System.Windows.Forms.TextBox
        Me.videoTitleTextBox = New System.Windows.Forms.TextBox
        Me.ageGroupTextBox = New System.Windows.Forms.TextBox
        Me.descriptionLabel = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.loDetailsGroupBox = New System.Windows.Forms.GroupBox
        Me.loDescriptionTextBox = New System.Windows.Forms.TextBox
        Me.loDistributorTextBox = New System.Windows.Forms.TextBox
        Me.loItemCodeTextBox = New System.Windows.Forms.TextBox
        Me.loProducerTextBox = New System.Windows.Forms.TextBox
        Me.loYearTextBox = New System.Windows.Forms.TextBox
        Me.loTitleTextBox = New System.Windows.Forms.TextBox
        Me.loAgeGroupTextBox = New System.Windows.Forms.TextBox
        Me.loDescriptionLabel = New System.Windows.Forms.Label
        Me.loAgeGroupLabel = New System.Windows.Forms.Label
        Me.loDistributorLabel = New System.Windows.Forms.Label
        Me.loItemCodeLabel = New System.Windows.Forms.Label
        Me.loProducerLabel = New System.Windows.Forms.Label
        Me.loYearLabel = New System.Windows.Forms.Label
        Me.loTitleLabel = New System.Windows.Forms.Label
        Me.imageDetailsGroupBox = New System.Windows.Forms.GroupBox
        Me.imageDescriptionTextBox = New System.Windows.Forms.TextBox
        Me.imageDistributorTextBox = New System.Windows.Forms.TextBox
        Me.imageItemCodeTextBox = New System.Windows.Forms.TextBox
        Me.imageProducerTextBox = New System.Windows.Forms.TextBox
        Me.imageYearTextBox = New System.Windows.Forms.TextBox
        Me.imageTitleTextBox = New System.Windows.Forms.TextBox
        Me.imageAgeGroupTextBox = New System.Windows.Forms.TextBox
        Me.imageDescriptionLabel = New System.Windows.Forms.Label
        Me.imageAgeGroupLabel = New System.Windows.Forms.Label
        Me.imageDistributorLabel = New System.Windows.Forms.Label
        Me.imageItemCodeLabel = New System.Windows.Forms.Label
        Me.imageProducerLabel = New System.Windows.Forms.Label
        Me.imageYearLabel = New System.Windows.Forms.Label
        Me.imageTitleLabel = New System.Windows.Forms.Label
        Me.audioDetailsGroupBox = New System.Windows.Forms.GroupBox
        Me.audioDescriptionTextBox = New System.Windows.Forms.TextBox
        Me.audioDistributorTextBox = New System.Windows.Forms.TextBox
        Me.audioItemCodeTextBox = New System.Windows.Forms.TextBox
        Me.audioProducerTextBox = New System.Windows.Forms.TextBox
        Me.audioYearTextBox = New System.Windows.Forms.TextBox
        Me.audioDurationTextBox = New System.Windows.Forms.TextBox
        Me.audioTitleTextBox = New System.Windows.Forms.TextBox
        Me.audioAgeGroupTextBox = New System.Windows.Forms.TextBox
        Me.audioDescriptionLabel = New System.Windows.Forms.Label
        Me.audioAgeGroupLabel = New System.Windows.Forms.Label
        Me.audioDistributorLabel = New System.Windows.Forms.Label
        Me.audioItemCodeLabel = New System.Windows.Forms.Label
        Me.audioProducerLabel = New System.Windows.Forms.Label
        Me.audioYearLabel = New System.Windows.Forms.Label
        Me.audioDurationLabel = New System.Windows.Forms.Label
        Me.AudioTitleLabel = New System.Windows.Forms.Label
        Me.podcastDetailsGroupBox = New System.Windows.Forms.GroupBox
        Me.podcastPublisherTextBox = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.podcastDistributorTextBox = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.podcastDescriptionTextBox = New System.Windows.Forms.TextBox
        Me.podcastItemCodeTextBox = New System.Windows.Forms.TextBox
        Me.podcastProducerTextBox = New System.Windows.Forms.TextBox
        Me.podcastTitleTextBox = New System.Windows.Forms.TextBox
        Me.podcastAgeGroupTextBox = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Label14 = New System.Windows.Forms.Label
        Me.Label15 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.animationTimer = New System.Windows.Forms.Timer(Me.components)
        Me.SearchStatus = New System.Windows.Forms.StatusBar
        Me.Label17 = New System.Windows.Forms.Label
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.audienceTogglePanel.SuspendLayout()
        Me.manualAddGroupBox.SuspendLayout()
        Me.videoDetailsGroupBox.SuspendLayout()
        Me.loDetailsGroupBox.SuspendLayout()
        Me.imageDetailsGroupBox.SuspendLayout()
        Me.audioDetailsGroupBox.SuspendLayout()
        Me.podcastDetailsGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnSearch
        '
        Me.btnSearch.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnSearch.Location = New System.Drawing.Point(12, 58)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(96, 24)
        Me.btnSearch.TabIndex = 2
        Me.btnSearch.Text = "Search"
        '
        'btnClear
        '
        Me.btnClear.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnClear.Location = New System.Drawing.Point(120, 58)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(96, 24)
        Me.btnClear.TabIndex = 3
        Me.btnClear.Text = "Clear"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.chkSeriesTitle)
        Me.GroupBox1.Controls.Add(Me.SearchCombo)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.titlesCheckBox)
        Me.GroupBox1.Controls.Add(Me.descriptionsCheckBox)
        Me.GroupBox1.Controls.Add(Me.chapterTitlesCheckBox)
        Me.GroupBox1.Controls.Add(Me.resourceTitlesCheckBox)
        Me.GroupBox1.Controls.Add(Me.btnClear)
        Me.GroupBox1.Controls.Add(Me.btnSearch)
        Me.GroupBox1.Controls.Add(Me.searchTextBox)
        Me.GroupBox1.Controls.Add(Me.Label9)
        Me.GroupBox1.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(456, 107)
        Me.GroupBox1.TabIndex = 2
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Search"
        '
        'chkSeriesTitle
        '
        Me.chkSeriesTitle.Checked = True
        Me.chkSeriesTitle.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkSeriesTitle.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chkSeriesTitle.Location = New System.Drawing.Point(240, 81)
        Me.chkSeriesTitle.Name = "chkSeriesTitle"
        Me.chkSeriesTitle.Size = New System.Drawing.Size(110, 24)
        Me.chkSeriesTitle.TabIndex = 13
        Me.chkSeriesTitle.Text = "Series Titles"
        Me.chkSeriesTitle.UseVisualStyleBackColor = True
        '
        'SearchCombo
        '
        Me.SearchCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.SearchCombo.Items.AddRange(New Object() {"All Content", "Audio", "Images", "Learning Objects", "Podcasts", "Videos"})
        Me.SearchCombo.Location = New System.Drawing.Point(334, 14)
        Me.SearchCombo.Name = "SearchCombo"
        Me.SearchCombo.Size = New System.Drawing.Size(110, 21)
        Me.SearchCombo.TabIndex = 4
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(232, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 16)
        Me.Label1.TabIndex = 9
        Me.Label1.Text = "Include in search:"
        '
        'titlesCheckBox
        '
        Me.titlesCheckBox.Checked = True
        Me.titlesCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.titlesCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.titlesCheckBox.Location = New System.Drawing.Point(240, 39)
        Me.titlesCheckBox.Name = "titlesCheckBox"
        Me.titlesCheckBox.Size = New System.Drawing.Size(88, 24)
        Me.titlesCheckBox.TabIndex = 5
        Me.titlesCheckBox.Text = "Titles"
        '
        'descriptionsCheckBox
        '
        Me.descriptionsCheckBox.Checked = True
        Me.descriptionsCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.descriptionsCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.descriptionsCheckBox.Location = New System.Drawing.Point(240, 60)
        Me.descriptionsCheckBox.Name = "descriptionsCheckBox"
        Me.descriptionsCheckBox.Size = New System.Drawing.Size(88, 24)
        Me.descriptionsCheckBox.TabIndex = 7
        Me.descriptionsCheckBox.Text = "Descriptions"
        '
        'chapterTitlesCheckBox
        '
        Me.chapterTitlesCheckBox.Checked = True
        Me.chapterTitlesCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chapterTitlesCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.chapterTitlesCheckBox.Location = New System.Drawing.Point(334, 39)
        Me.chapterTitlesCheckBox.Name = "chapterTitlesCheckBox"
        Me.chapterTitlesCheckBox.Size = New System.Drawing.Size(110, 24)
        Me.chapterTitlesCheckBox.TabIndex = 6
        Me.chapterTitlesCheckBox.Text = "Chapter Titles"
        '
        'resourceTitlesCheckBox
        '
        Me.resourceTitlesCheckBox.Checked = True
        Me.resourceTitlesCheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.resourceTitlesCheckBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.resourceTitlesCheckBox.Location = New System.Drawing.Point(334, 60)
        Me.resourceTitlesCheckBox.Name = "resourceTitlesCheckBox"
        Me.resourceTitlesCheckBox.Size = New System.Drawing.Size(110, 24)
        Me.resourceTitlesCheckBox.TabIndex = 8
        Me.resourceTitlesCheckBox.Text = "Resource Titles"
        '
        'searchTextBox
        '
        Me.searchTextBox.BackColor = System.Drawing.Color.White
        Me.searchTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.searchTextBox.Location = New System.Drawing.Point(12, 24)
        Me.searchTextBox.Name = "searchTextBox"
        Me.searchTextBox.Size = New System.Drawing.Size(204, 20)
        Me.searchTextBox.TabIndex = 1
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(16, 16)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(136, 23)
        Me.Label9.TabIndex = 12
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.searchListView)
        Me.GroupBox2.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.GroupBox2.Location = New System.Drawing.Point(8, 123)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(456, 237)
        Me.GroupBox2.TabIndex = 10
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Search Results"
        '
        'searchListView
        '
        Me.searchListView.BackColor = System.Drawing.Color.White
        Me.searchListView.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnHeader1, Me.ColumnHeader2, Me.ColumnHeader3})
        Me.searchListView.FullRowSelect = True
        Me.searchListView.Location = New System.Drawing.Point(12, 16)
        Me.searchListView.Name = "searchListView"
        Me.searchListView.Size = New System.Drawing.Size(432, 211)
        Me.searchListView.SmallImageList = Me.searchTreeViewImages
        Me.searchListView.TabIndex = 9
        Me.searchListView.UseCompatibleStateImageBehavior = False
        Me.searchListView.View = System.Windows.Forms.View.Details
        '
        'ColumnHeader1
        '
        Me.ColumnHeader1.Text = ""
        Me.ColumnHeader1.Width = 32
        '
        'ColumnHeader2
        '
        Me.ColumnHeader2.Text = "Name"
        Me.ColumnHeader2.Width = 205
        '
        'ColumnHeader3
        '
        Me.ColumnHeader3.Text = "Category"
        Me.ColumnHeader3.Width = 170
        '
        'searchTreeViewImages
        '
        Me.searchTreeViewImages.ImageStream = CType(resources.GetObject("searchTreeViewImages.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.searchTreeViewImages.TransparentColor = System.Drawing.Color.Transparent
        Me.searchTreeViewImages.Images.SetKeyName(0, "video-icon32x32.png")
        Me.searchTreeViewImages.Images.SetKeyName(1, "audio-icon32x32.png")
        Me.searchTreeViewImages.Images.SetKeyName(2, "image-icon32x32.png")
        Me.searchTreeViewImages.Images.SetKeyName(3, "learning-object-icon32x32.png")
        Me.searchTreeViewImages.Images.SetKeyName(4, "podcast-icon32x32.png")
        '
        'audienceTogglePanel
        '
        Me.audienceTogglePanel.Controls.Add(Me.AudienceDashLabel)
        Me.audienceTogglePanel.Controls.Add(Me.audienceFromComboBox)
        Me.audienceTogglePanel.Controls.Add(Me.audienceToComboBox)
        Me.audienceTogglePanel.Location = New System.Drawing.Point(72, 96)
        Me.audienceTogglePanel.Name = "audienceTogglePanel"
        Me.audienceTogglePanel.Size = New System.Drawing.Size(200, 22)
        Me.audienceTogglePanel.TabIndex = 4
        Me.audienceTogglePanel.Visible = False
        '
        'AudienceDashLabel
        '
        Me.AudienceDashLabel.Location = New System.Drawing.Point(95, 1)
        Me.AudienceDashLabel.Name = "AudienceDashLabel"
        Me.AudienceDashLabel.Size = New System.Drawing.Size(7, 18)
        Me.AudienceDashLabel.TabIndex = 57
        Me.AudienceDashLabel.Text = "-"
        Me.AudienceDashLabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'audienceFromComboBox
        '
        Me.audienceFromComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.audienceFromComboBox.ItemHeight = 13
        Me.audienceFromComboBox.Location = New System.Drawing.Point(0, 0)
        Me.audienceFromComboBox.Name = "audienceFromComboBox"
        Me.audienceFromComboBox.Size = New System.Drawing.Size(94, 21)
        Me.audienceFromComboBox.TabIndex = 4
        '
        'audienceToComboBox
        '
        Me.audienceToComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.audienceToComboBox.ItemHeight = 13
        Me.audienceToComboBox.Location = New System.Drawing.Point(106, 0)
        Me.audienceToComboBox.Name = "audienceToComboBox"
        Me.audienceToComboBox.Size = New System.Drawing.Size(94, 21)
        Me.audienceToComboBox.TabIndex = 5
        '
        'sourceLabel
        '
        Me.sourceLabel.BackColor = System.Drawing.Color.Transparent
        Me.sourceLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.sourceLabel.Location = New System.Drawing.Point(-8, 376)
        Me.sourceLabel.Name = "sourceLabel"
        Me.sourceLabel.Size = New System.Drawing.Size(80, 20)
        Me.sourceLabel.TabIndex = 53
        Me.sourceLabel.Text = "Source:"
        Me.sourceLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'publisherLabel
        '
        Me.publisherLabel.BackColor = System.Drawing.Color.Transparent
        Me.publisherLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.publisherLabel.Location = New System.Drawing.Point(-8, 192)
        Me.publisherLabel.Name = "publisherLabel"
        Me.publisherLabel.Size = New System.Drawing.Size(80, 20)
        Me.publisherLabel.TabIndex = 52
        Me.publisherLabel.Text = "Publisher:"
        Me.publisherLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'ratingLabel
        '
        Me.ratingLabel.BackColor = System.Drawing.Color.Transparent
        Me.ratingLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ratingLabel.Location = New System.Drawing.Point(-8, 120)
        Me.ratingLabel.Name = "ratingLabel"
        Me.ratingLabel.Size = New System.Drawing.Size(80, 20)
        Me.ratingLabel.TabIndex = 50
        Me.ratingLabel.Text = "Rating:"
        Me.ratingLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'videoTitleLabel
        '
        Me.videoTitleLabel.BackColor = System.Drawing.Color.Transparent
        Me.videoTitleLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.videoTitleLabel.Location = New System.Drawing.Point(-8, 24)
        Me.videoTitleLabel.Name = "videoTitleLabel"
        Me.videoTitleLabel.Size = New System.Drawing.Size(80, 20)
        Me.videoTitleLabel.TabIndex = 25
        Me.videoTitleLabel.Text = "Title:"
        Me.videoTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'durationLabel
        '
        Me.durationLabel.BackColor = System.Drawing.Color.Transparent
        Me.durationLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.durationLabel.Location = New System.Drawing.Point(-8, 48)
        Me.durationLabel.Name = "durationLabel"
        Me.durationLabel.Size = New System.Drawing.Size(80, 20)
        Me.durationLabel.TabIndex = 29
        Me.durationLabel.Text = "Duration:"
        Me.durationLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'descLabel
        '
        Me.descLabel.BackColor = System.Drawing.Color.Transparent
        Me.descLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.descLabel.Location = New System.Drawing.Point(-8, 248)
        Me.descLabel.Name = "descLabel"
        Me.descLabel.Size = New System.Drawing.Size(80, 20)
        Me.descLabel.TabIndex = 42
        Me.descLabel.Text = "Description:"
        Me.descLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'descTextBox
        '
        Me.descTextBox.Location = New System.Drawing.Point(72, 248)
        Me.descTextBox.MaxLength = 5000
        Me.descTextBox.Multiline = True
        Me.descTextBox.Name = "descTextBox"
        Me.descTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.descTextBox.Size = New System.Drawing.Size(224, 120)
        Me.descTextBox.TabIndex = 12
        '
        'ageGroupLabel
        '
        Me.ageGroupLabel.BackColor = System.Drawing.Color.Transparent
        Me.ageGroupLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.ageGroupLabel.Location = New System.Drawing.Point(-8, 96)
        Me.ageGroupLabel.Name = "ageGroupLabel"
        Me.ageGroupLabel.Size = New System.Drawing.Size(80, 20)
        Me.ageGroupLabel.TabIndex = 40
        Me.ageGroupLabel.Text = "Audience:"
        Me.ageGroupLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'distributorLabel
        '
        Me.distributorLabel.BackColor = System.Drawing.Color.Transparent
        Me.distributorLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.distributorLabel.Location = New System.Drawing.Point(0, 216)
        Me.distributorLabel.Name = "distributorLabel"
        Me.distributorLabel.Size = New System.Drawing.Size(67, 20)
        Me.distributorLabel.TabIndex = 37
        Me.distributorLabel.Text = "Distributor:"
        Me.distributorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'itemCodeLabel
        '
        Me.itemCodeLabel.BackColor = System.Drawing.Color.Transparent
        Me.itemCodeLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.itemCodeLabel.Location = New System.Drawing.Point(-8, 144)
        Me.itemCodeLabel.Name = "itemCodeLabel"
        Me.itemCodeLabel.Size = New System.Drawing.Size(80, 20)
        Me.itemCodeLabel.TabIndex = 36
        Me.itemCodeLabel.Text = "Identifier:"
        Me.itemCodeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'producerLabel
        '
        Me.producerLabel.BackColor = System.Drawing.Color.Transparent
        Me.producerLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.producerLabel.Location = New System.Drawing.Point(-8, 168)
        Me.producerLabel.Name = "producerLabel"
        Me.producerLabel.Size = New System.Drawing.Size(80, 20)
        Me.producerLabel.TabIndex = 34
        Me.producerLabel.Text = "Creator:"
        Me.producerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'yearLabel
        '
        Me.yearLabel.BackColor = System.Drawing.Color.Transparent
        Me.yearLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.yearLabel.Location = New System.Drawing.Point(-8, 72)
        Me.yearLabel.Name = "yearLabel"
        Me.yearLabel.Size = New System.Drawing.Size(80, 20)
        Me.yearLabel.TabIndex = 32
        Me.yearLabel.Text = "Year:"
        Me.yearLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button3
        '
        Me.Button3.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button3.Location = New System.Drawing.Point(216, 408)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(80, 23)
        Me.Button3.TabIndex = 11
        Me.Button3.Text = "Next"
        '
        'Button4
        '
        Me.Button4.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.Button4.Location = New System.Drawing.Point(128, 408)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 23)
        Me.Button4.TabIndex = 10
        Me.Button4.Text = "Previous"
        '
        'manualAddGroupBox
        '
        Me.manualAddGroupBox.Controls.Add(Me.audienceTogglePanel)
        Me.manualAddGroupBox.Controls.Add(Me.sourceLabel)
        Me.manualAddGroupBox.Controls.Add(Me.publisherLabel)
        Me.manualAddGroupBox.Controls.Add(Me.ratingLabel)
        Me.manualAddGroupBox.Controls.Add(Me.videoTitleLabel)
        Me.manualAddGroupBox.Controls.Add(Me.durationLabel)
        Me.manualAddGroupBox.Controls.Add(Me.descLabel)
        Me.manualAddGroupBox.Controls.Add(Me.descTextBox)
        Me.manualAddGroupBox.Controls.Add(Me.ageGroupLabel)
        Me.manualAddGroupBox.Controls.Add(Me.distributorLabel)
        Me.manualAddGroupBox.Controls.Add(Me.itemCodeLabel)
        Me.manualAddGroupBox.Controls.Add(Me.producerLabel)
        Me.manualAddGroupBox.Controls.Add(Me.yearLabel)
        Me.manualAddGroupBox.Controls.Add(Me.Button3)
        Me.manualAddGroupBox.Controls.Add(Me.Button4)
        Me.manualAddGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.manualAddGroupBox.Location = New System.Drawing.Point(56, 552)
        Me.manualAddGroupBox.Name = "manualAddGroupBox"
        Me.manualAddGroupBox.Size = New System.Drawing.Size(304, 472)
        Me.manualAddGroupBox.TabIndex = 4
        Me.manualAddGroupBox.TabStop = False
        Me.manualAddGroupBox.Text = "Video Details"
        '
        'videoDetailsGroupBox
        '
        Me.videoDetailsGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.videoDetailsGroupBox.Controls.Add(Me.lblVideoTitle)
        Me.videoDetailsGroupBox.Controls.Add(Me.descriptionTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.ratingTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.itemCodeTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.producerTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.yearTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.durationTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.videoTitleTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.ageGroupTextBox)
        Me.videoDetailsGroupBox.Controls.Add(Me.descriptionLabel)
        Me.videoDetailsGroupBox.Controls.Add(Me.Label3)
        Me.videoDetailsGroupBox.Controls.Add(Me.Label4)
        Me.videoDetailsGroupBox.Controls.Add(Me.Label5)
        Me.videoDetailsGroupBox.Controls.Add(Me.Label6)
        Me.videoDetailsGroupBox.Controls.Add(Me.Label7)
        Me.videoDetailsGroupBox.Controls.Add(Me.Label8)
        Me.videoDetailsGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.videoDetailsGroupBox.Location = New System.Drawing.Point(152, 8)
        Me.videoDetailsGroupBox.Name = "videoDetailsGroupBox"
        Me.videoDetailsGroupBox.Size = New System.Drawing.Size(312, 352)
        Me.videoDetailsGroupBox.TabIndex = 11
        Me.videoDetailsGroupBox.TabStop = False
        Me.videoDetailsGroupBox.Text = "Video Details"
        '
        'lblVideoTitle
        '
        Me.lblVideoTitle.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.lblVideoTitle.Location = New System.Drawing.Point(9, 24)
        Me.lblVideoTitle.Name = "lblVideoTitle"
        Me.lblVideoTitle.Size = New System.Drawing.Size(64, 20)
        Me.lblVideoTitle.TabIndex = 10
        Me.lblVideoTitle.Text = "Title:"
        Me.lblVideoTitle.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'descriptionTextBox
        '
        Me.descriptionTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.descriptionTextBox.BackColor = System.Drawing.Color.White
        Me.descriptionTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.descriptionTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.descriptionTextBox.Enabled = False
        Me.descriptionTextBox.Location = New System.Drawing.Point(80, 192)
        Me.descriptionTextBox.Multiline = True
        Me.descriptionTextBox.Name = "descriptionTextBox"
        Me.descriptionTextBox.ReadOnly = True
        Me.descriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.descriptionTextBox.Size = New System.Drawing.Size(217, 150)
        Me.descriptionTextBox.TabIndex = 37
        Me.descriptionTextBox.TabStop = False
        '
        'ratingTextBox
        '
        Me.ratingTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ratingTextBox.BackColor = System.Drawing.Color.White
        Me.ratingTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ratingTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.ratingTextBox.Enabled = False
        Me.ratingTextBox.Location = New System.Drawing.Point(80, 120)
        Me.ratingTextBox.Name = "ratingTextBox"
        Me.ratingTextBox.ReadOnly = True
        Me.ratingTextBox.Size = New System.Drawing.Size(217, 20)
        Me.ratingTextBox.TabIndex = 35
        Me.ratingTextBox.TabStop = False
        '
        'itemCodeTextBox
        '
        Me.itemCodeTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.itemCodeTextBox.BackColor = System.Drawing.Color.White
        Me.itemCodeTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.itemCodeTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.itemCodeTextBox.Enabled = False
        Me.itemCodeTextBox.Location = New System.Drawing.Point(80, 168)
        Me.itemCodeTextBox.Name = "itemCodeTextBox"
        Me.itemCodeTextBox.ReadOnly = True
        Me.itemCodeTextBox.Size = New System.Drawing.Size(217, 20)
        Me.itemCodeTextBox.TabIndex = 34
        Me.itemCodeTextBox.TabStop = False
        '
        'producerTextBox
        '
        Me.producerTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.producerTextBox.BackColor = System.Drawing.Color.White
        Me.producerTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.producerTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.producerTextBox.Enabled = False
        Me.producerTextBox.Location = New System.Drawing.Point(80, 144)
        Me.producerTextBox.Name = "producerTextBox"
        Me.producerTextBox.ReadOnly = True
        Me.producerTextBox.Size = New System.Drawing.Size(217, 20)
        Me.producerTextBox.TabIndex = 33
        Me.producerTextBox.TabStop = False
        '
        'yearTextBox
        '
        Me.yearTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.yearTextBox.BackColor = System.Drawing.Color.White
        Me.yearTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.yearTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.yearTextBox.Enabled = False
        Me.yearTextBox.Location = New System.Drawing.Point(80, 72)
        Me.yearTextBox.Name = "yearTextBox"
        Me.yearTextBox.ReadOnly = True
        Me.yearTextBox.Size = New System.Drawing.Size(217, 20)
        Me.yearTextBox.TabIndex = 32
        Me.yearTextBox.TabStop = False
        '
        'durationTextBox
        '
        Me.durationTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.durationTextBox.BackColor = System.Drawing.Color.White
        Me.durationTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.durationTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.durationTextBox.Enabled = False
        Me.durationTextBox.Location = New System.Drawing.Point(80, 48)
        Me.durationTextBox.Name = "durationTextBox"
        Me.durationTextBox.ReadOnly = True
        Me.durationTextBox.Size = New System.Drawing.Size(217, 20)
        Me.durationTextBox.TabIndex = 31
        Me.durationTextBox.TabStop = False
        '
        'videoTitleTextBox
        '
        Me.videoTitleTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.videoTitleTextBox.BackColor = System.Drawing.Color.White
        Me.videoTitleTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.videoTitleTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.videoTitleTextBox.Enabled = False
        Me.videoTitleTextBox.Location = New System.Drawing.Point(80, 24)
        Me.videoTitleTextBox.Name = "videoTitleTextBox"
        Me.videoTitleTextBox.ReadOnly = True
        Me.videoTitleTextBox.Size = New System.Drawing.Size(217, 20)
        Me.videoTitleTextBox.TabIndex = 30
        Me.videoTitleTextBox.TabStop = False
        '
        'ageGroupTextBox
        '
        Me.ageGroupTextBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ageGroupTextBox.BackColor = System.Drawing.Color.White
        Me.ageGroupTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.ageGroupTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.ageGroupTextBox.Enabled = False
        Me.ageGroupTextBox.Location = New System.Drawing.Point(80, 96)
        Me.ageGroupTextBox.Name = "ageGroupTextBox"
        Me.ageGroupTextBox.ReadOnly = True
        Me.ageGroupTextBox.Size = New System.Drawing.Size(217, 20)
        Me.ageGroupTextBox.TabIndex = 29
        Me.ageGroupTextBox.TabStop = False
        '
        'descriptionLabel
        '
        Me.descriptionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.descriptionLabel.Location = New System.Drawing.Point(9, 192)
        Me.descriptionLabel.Name = "descriptionLabel"
        Me.descriptionLabel.Size = New System.Drawing.Size(64, 20)
        Me.descriptionLabel.TabIndex = 27
        Me.descriptionLabel.Text = "Description:"
        Me.descriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label3
        '
        Me.Label3.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label3.Location = New System.Drawing.Point(9, 96)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(64, 20)
        Me.Label3.TabIndex = 25
        Me.Label3.Text = "Audience:"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label4
        '
        Me.Label4.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label4.Location = New System.Drawing.Point(9, 120)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 20)
        Me.Label4.TabIndex = 16
        Me.Label4.Text = "Rating:"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label5
        '
        Me.Label5.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label5.Location = New System.Drawing.Point(9, 168)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(64, 20)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Identifier:"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label6
        '
        Me.Label6.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label6.Location = New System.Drawing.Point(9, 144)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(64, 20)
        Me.Label6.TabIndex = 14
        Me.Label6.Text = "Creator:"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label7.Location = New System.Drawing.Point(9, 72)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(64, 20)
        Me.Label7.TabIndex = 13
        Me.Label7.Text = "Year:"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label8
        '
        Me.Label8.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label8.Location = New System.Drawing.Point(9, 48)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(64, 20)
        Me.Label8.TabIndex = 12
        Me.Label8.Text = "Duration:"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'loDetailsGroupBox
        '
        Me.loDetailsGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.loDetailsGroupBox.Controls.Add(Me.loDescriptionTextBox)
        Me.loDetailsGroupBox.Controls.Add(Me.loDistributorTextBox)
        Me.loDetailsGroupBox.Controls.Add(Me.loItemCodeTextBox)
        Me.loDetailsGroupBox.Controls.Add(Me.loProducerTextBox)
        Me.loDetailsGroupBox.Controls.Add(Me.loYearTextBox)
        Me.loDetailsGroupBox.Controls.Add(Me.loTitleTextBox)
        Me.loDetailsGroupBox.Controls.Add(Me.loAgeGroupTextBox)
        Me.loDetailsGroupBox.Controls.Add(Me.loDescriptionLabel)
        Me.loDetailsGroupBox.Controls.Add(Me.loAgeGroupLabel)
        Me.loDetailsGroupBox.Controls.Add(Me.loDistributorLabel)
        Me.loDetailsGroupBox.Controls.Add(Me.loItemCodeLabel)
        Me.loDetailsGroupBox.Controls.Add(Me.loProducerLabel)
        Me.loDetailsGroupBox.Controls.Add(Me.loYearLabel)
        Me.loDetailsGroupBox.Controls.Add(Me.loTitleLabel)
        Me.loDetailsGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.loDetailsGroupBox.Location = New System.Drawing.Point(152, 8)
        Me.loDetailsGroupBox.Name = "loDetailsGroupBox"
        Me.loDetailsGroupBox.Size = New System.Drawing.Size(312, 352)
        Me.loDetailsGroupBox.TabIndex = 46
        Me.loDetailsGroupBox.TabStop = False
        Me.loDetailsGroupBox.Text = "Learning Object Details"
        '
        'loDescriptionTextBox
        '
        Me.loDescriptionTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.loDescriptionTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loDescriptionTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.loDescriptionTextBox.Enabled = False
        Me.loDescriptionTextBox.Location = New System.Drawing.Point(80, 168)
        Me.loDescriptionTextBox.Multiline = True
        Me.loDescriptionTextBox.Name = "loDescriptionTextBox"
        Me.loDescriptionTextBox.ReadOnly = True
        Me.loDescriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.loDescriptionTextBox.Size = New System.Drawing.Size(217, 174)
        Me.loDescriptionTextBox.TabIndex = 37
        Me.loDescriptionTextBox.TabStop = False
        '
        'loDistributorTextBox
        '
        Me.loDistributorTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.loDistributorTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loDistributorTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.loDistributorTextBox.Enabled = False
        Me.loDistributorTextBox.Location = New System.Drawing.Point(80, 144)
        Me.loDistributorTextBox.Name = "loDistributorTextBox"
        Me.loDistributorTextBox.ReadOnly = True
        Me.loDistributorTextBox.Size = New System.Drawing.Size(217, 20)
        Me.loDistributorTextBox.TabIndex = 35
        Me.loDistributorTextBox.TabStop = False
        '
        'loItemCodeTextBox
        '
        Me.loItemCodeTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.loItemCodeTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loItemCodeTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.loItemCodeTextBox.Enabled = False
        Me.loItemCodeTextBox.Location = New System.Drawing.Point(80, 120)
        Me.loItemCodeTextBox.Name = "loItemCodeTextBox"
        Me.loItemCodeTextBox.ReadOnly = True
        Me.loItemCodeTextBox.Size = New System.Drawing.Size(217, 20)
        Me.loItemCodeTextBox.TabIndex = 34
        Me.loItemCodeTextBox.TabStop = False
        '
        'loProducerTextBox
        '
        Me.loProducerTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.loProducerTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loProducerTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.loProducerTextBox.Enabled = False
        Me.loProducerTextBox.Location = New System.Drawing.Point(80, 96)
        Me.loProducerTextBox.Name = "loProducerTextBox"
        Me.loProducerTextBox.ReadOnly = True
        Me.loProducerTextBox.Size = New System.Drawing.Size(217, 20)
        Me.loProducerTextBox.TabIndex = 33
        Me.loProducerTextBox.TabStop = False
        '
        'loYearTextBox
        '
        Me.loYearTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.loYearTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loYearTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.loYearTextBox.Enabled = False
        Me.loYearTextBox.Location = New System.Drawing.Point(80, 48)
        Me.loYearTextBox.Name = "loYearTextBox"
        Me.loYearTextBox.ReadOnly = True
        Me.loYearTextBox.Size = New System.Drawing.Size(217, 20)
        Me.loYearTextBox.TabIndex = 32
        Me.loYearTextBox.TabStop = False
        '
        'loTitleTextBox
        '
        Me.loTitleTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.loTitleTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loTitleTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.loTitleTextBox.Enabled = False
        Me.loTitleTextBox.Location = New System.Drawing.Point(80, 24)
        Me.loTitleTextBox.Name = "loTitleTextBox"
        Me.loTitleTextBox.ReadOnly = True
        Me.loTitleTextBox.Size = New System.Drawing.Size(217, 20)
        Me.loTitleTextBox.TabIndex = 30
        Me.loTitleTextBox.TabStop = False
        '
        'loAgeGroupTextBox
        '
        Me.loAgeGroupTextBox.BackColor = System.Drawing.Color.White
        Me.loAgeGroupTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.loAgeGroupTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.loAgeGroupTextBox.Enabled = False
        Me.loAgeGroupTextBox.Location = New System.Drawing.Point(80, 72)
        Me.loAgeGroupTextBox.Name = "loAgeGroupTextBox"
        Me.loAgeGroupTextBox.ReadOnly = True
        Me.loAgeGroupTextBox.Size = New System.Drawing.Size(217, 20)
        Me.loAgeGroupTextBox.TabIndex = 29
        Me.loAgeGroupTextBox.TabStop = False
        '
        'loDescriptionLabel
        '
        Me.loDescriptionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loDescriptionLabel.Location = New System.Drawing.Point(3, 168)
        Me.loDescriptionLabel.Name = "loDescriptionLabel"
        Me.loDescriptionLabel.Size = New System.Drawing.Size(71, 20)
        Me.loDescriptionLabel.TabIndex = 27
        Me.loDescriptionLabel.Text = "Description:"
        Me.loDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'loAgeGroupLabel
        '
        Me.loAgeGroupLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loAgeGroupLabel.Location = New System.Drawing.Point(3, 71)
        Me.loAgeGroupLabel.Name = "loAgeGroupLabel"
        Me.loAgeGroupLabel.Size = New System.Drawing.Size(71, 20)
        Me.loAgeGroupLabel.TabIndex = 25
        Me.loAgeGroupLabel.Text = "Audience:"
        Me.loAgeGroupLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'loDistributorLabel
        '
        Me.loDistributorLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loDistributorLabel.Location = New System.Drawing.Point(3, 143)
        Me.loDistributorLabel.Name = "loDistributorLabel"
        Me.loDistributorLabel.Size = New System.Drawing.Size(71, 20)
        Me.loDistributorLabel.TabIndex = 16
        Me.loDistributorLabel.Text = "Source:"
        Me.loDistributorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'loItemCodeLabel
        '
        Me.loItemCodeLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loItemCodeLabel.Location = New System.Drawing.Point(3, 119)
        Me.loItemCodeLabel.Name = "loItemCodeLabel"
        Me.loItemCodeLabel.Size = New System.Drawing.Size(71, 20)
        Me.loItemCodeLabel.TabIndex = 15
        Me.loItemCodeLabel.Text = "Identifier:"
        Me.loItemCodeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'loProducerLabel
        '
        Me.loProducerLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loProducerLabel.Location = New System.Drawing.Point(3, 95)
        Me.loProducerLabel.Name = "loProducerLabel"
        Me.loProducerLabel.Size = New System.Drawing.Size(71, 20)
        Me.loProducerLabel.TabIndex = 14
        Me.loProducerLabel.Text = "Creator:"
        Me.loProducerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'loYearLabel
        '
        Me.loYearLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loYearLabel.Location = New System.Drawing.Point(3, 47)
        Me.loYearLabel.Name = "loYearLabel"
        Me.loYearLabel.Size = New System.Drawing.Size(71, 20)
        Me.loYearLabel.TabIndex = 13
        Me.loYearLabel.Text = "Year:"
        Me.loYearLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'loTitleLabel
        '
        Me.loTitleLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.loTitleLabel.Location = New System.Drawing.Point(7, 24)
        Me.loTitleLabel.Name = "loTitleLabel"
        Me.loTitleLabel.Size = New System.Drawing.Size(67, 20)
        Me.loTitleLabel.TabIndex = 10
        Me.loTitleLabel.Text = "Title:"
        Me.loTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageDetailsGroupBox
        '
        Me.imageDetailsGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageDescriptionTextBox)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageDistributorTextBox)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageItemCodeTextBox)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageProducerTextBox)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageYearTextBox)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageTitleTextBox)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageAgeGroupTextBox)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageDescriptionLabel)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageAgeGroupLabel)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageDistributorLabel)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageItemCodeLabel)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageProducerLabel)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageYearLabel)
        Me.imageDetailsGroupBox.Controls.Add(Me.imageTitleLabel)
        Me.imageDetailsGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.imageDetailsGroupBox.Location = New System.Drawing.Point(152, 8)
        Me.imageDetailsGroupBox.Name = "imageDetailsGroupBox"
        Me.imageDetailsGroupBox.Size = New System.Drawing.Size(312, 352)
        Me.imageDetailsGroupBox.TabIndex = 47
        Me.imageDetailsGroupBox.TabStop = False
        Me.imageDetailsGroupBox.Text = "Image Collection Details"
        '
        'imageDescriptionTextBox
        '
        Me.imageDescriptionTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.imageDescriptionTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageDescriptionTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.imageDescriptionTextBox.Enabled = False
        Me.imageDescriptionTextBox.Location = New System.Drawing.Point(80, 168)
        Me.imageDescriptionTextBox.Multiline = True
        Me.imageDescriptionTextBox.Name = "imageDescriptionTextBox"
        Me.imageDescriptionTextBox.ReadOnly = True
        Me.imageDescriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.imageDescriptionTextBox.Size = New System.Drawing.Size(217, 174)
        Me.imageDescriptionTextBox.TabIndex = 37
        Me.imageDescriptionTextBox.TabStop = False
        '
        'imageDistributorTextBox
        '
        Me.imageDistributorTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.imageDistributorTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageDistributorTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.imageDistributorTextBox.Enabled = False
        Me.imageDistributorTextBox.Location = New System.Drawing.Point(80, 120)
        Me.imageDistributorTextBox.Name = "imageDistributorTextBox"
        Me.imageDistributorTextBox.ReadOnly = True
        Me.imageDistributorTextBox.Size = New System.Drawing.Size(217, 20)
        Me.imageDistributorTextBox.TabIndex = 35
        Me.imageDistributorTextBox.TabStop = False
        '
        'imageItemCodeTextBox
        '
        Me.imageItemCodeTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.imageItemCodeTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageItemCodeTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.imageItemCodeTextBox.Enabled = False
        Me.imageItemCodeTextBox.Location = New System.Drawing.Point(80, 144)
        Me.imageItemCodeTextBox.Name = "imageItemCodeTextBox"
        Me.imageItemCodeTextBox.ReadOnly = True
        Me.imageItemCodeTextBox.Size = New System.Drawing.Size(217, 20)
        Me.imageItemCodeTextBox.TabIndex = 34
        Me.imageItemCodeTextBox.TabStop = False
        '
        'imageProducerTextBox
        '
        Me.imageProducerTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.imageProducerTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageProducerTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.imageProducerTextBox.Enabled = False
        Me.imageProducerTextBox.Location = New System.Drawing.Point(80, 96)
        Me.imageProducerTextBox.Name = "imageProducerTextBox"
        Me.imageProducerTextBox.ReadOnly = True
        Me.imageProducerTextBox.Size = New System.Drawing.Size(217, 20)
        Me.imageProducerTextBox.TabIndex = 33
        Me.imageProducerTextBox.TabStop = False
        '
        'imageYearTextBox
        '
        Me.imageYearTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.imageYearTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageYearTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.imageYearTextBox.Enabled = False
        Me.imageYearTextBox.Location = New System.Drawing.Point(80, 48)
        Me.imageYearTextBox.Name = "imageYearTextBox"
        Me.imageYearTextBox.ReadOnly = True
        Me.imageYearTextBox.Size = New System.Drawing.Size(217, 20)
        Me.imageYearTextBox.TabIndex = 32
        Me.imageYearTextBox.TabStop = False
        '
        'imageTitleTextBox
        '
        Me.imageTitleTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.imageTitleTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageTitleTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.imageTitleTextBox.Enabled = False
        Me.imageTitleTextBox.Location = New System.Drawing.Point(80, 24)
        Me.imageTitleTextBox.Name = "imageTitleTextBox"
        Me.imageTitleTextBox.ReadOnly = True
        Me.imageTitleTextBox.Size = New System.Drawing.Size(217, 20)
        Me.imageTitleTextBox.TabIndex = 30
        Me.imageTitleTextBox.TabStop = False
        '
        'imageAgeGroupTextBox
        '
        Me.imageAgeGroupTextBox.BackColor = System.Drawing.Color.White
        Me.imageAgeGroupTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.imageAgeGroupTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.imageAgeGroupTextBox.Enabled = False
        Me.imageAgeGroupTextBox.Location = New System.Drawing.Point(80, 72)
        Me.imageAgeGroupTextBox.Name = "imageAgeGroupTextBox"
        Me.imageAgeGroupTextBox.ReadOnly = True
        Me.imageAgeGroupTextBox.Size = New System.Drawing.Size(217, 20)
        Me.imageAgeGroupTextBox.TabIndex = 29
        Me.imageAgeGroupTextBox.TabStop = False
        '
        'imageDescriptionLabel
        '
        Me.imageDescriptionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageDescriptionLabel.Location = New System.Drawing.Point(3, 168)
        Me.imageDescriptionLabel.Name = "imageDescriptionLabel"
        Me.imageDescriptionLabel.Size = New System.Drawing.Size(71, 20)
        Me.imageDescriptionLabel.TabIndex = 27
        Me.imageDescriptionLabel.Text = "Description:"
        Me.imageDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageAgeGroupLabel
        '
        Me.imageAgeGroupLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageAgeGroupLabel.Location = New System.Drawing.Point(3, 72)
        Me.imageAgeGroupLabel.Name = "imageAgeGroupLabel"
        Me.imageAgeGroupLabel.Size = New System.Drawing.Size(71, 20)
        Me.imageAgeGroupLabel.TabIndex = 25
        Me.imageAgeGroupLabel.Text = "Audience:"
        Me.imageAgeGroupLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageDistributorLabel
        '
        Me.imageDistributorLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageDistributorLabel.Location = New System.Drawing.Point(3, 120)
        Me.imageDistributorLabel.Name = "imageDistributorLabel"
        Me.imageDistributorLabel.Size = New System.Drawing.Size(71, 20)
        Me.imageDistributorLabel.TabIndex = 16
        Me.imageDistributorLabel.Text = "Source:"
        Me.imageDistributorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageItemCodeLabel
        '
        Me.imageItemCodeLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageItemCodeLabel.Location = New System.Drawing.Point(3, 144)
        Me.imageItemCodeLabel.Name = "imageItemCodeLabel"
        Me.imageItemCodeLabel.Size = New System.Drawing.Size(71, 20)
        Me.imageItemCodeLabel.TabIndex = 15
        Me.imageItemCodeLabel.Text = "Identifier:"
        Me.imageItemCodeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageProducerLabel
        '
        Me.imageProducerLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageProducerLabel.Location = New System.Drawing.Point(3, 96)
        Me.imageProducerLabel.Name = "imageProducerLabel"
        Me.imageProducerLabel.Size = New System.Drawing.Size(71, 20)
        Me.imageProducerLabel.TabIndex = 14
        Me.imageProducerLabel.Text = "Creator:"
        Me.imageProducerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageYearLabel
        '
        Me.imageYearLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageYearLabel.Location = New System.Drawing.Point(3, 48)
        Me.imageYearLabel.Name = "imageYearLabel"
        Me.imageYearLabel.Size = New System.Drawing.Size(71, 20)
        Me.imageYearLabel.TabIndex = 13
        Me.imageYearLabel.Text = "Year:"
        Me.imageYearLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'imageTitleLabel
        '
        Me.imageTitleLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.imageTitleLabel.Location = New System.Drawing.Point(7, 24)
        Me.imageTitleLabel.Name = "imageTitleLabel"
        Me.imageTitleLabel.Size = New System.Drawing.Size(67, 20)
        Me.imageTitleLabel.TabIndex = 10
        Me.imageTitleLabel.Text = "Title:"
        Me.imageTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'audioDetailsGroupBox
        '
        Me.audioDetailsGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioDescriptionTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioDistributorTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioItemCodeTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioProducerTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioYearTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioDurationTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioTitleTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioAgeGroupTextBox)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioDescriptionLabel)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioAgeGroupLabel)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioDistributorLabel)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioItemCodeLabel)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioProducerLabel)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioYearLabel)
        Me.audioDetailsGroupBox.Controls.Add(Me.audioDurationLabel)
        Me.audioDetailsGroupBox.Controls.Add(Me.AudioTitleLabel)
        Me.audioDetailsGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.audioDetailsGroupBox.Location = New System.Drawing.Point(152, 8)
        Me.audioDetailsGroupBox.Name = "audioDetailsGroupBox"
        Me.audioDetailsGroupBox.Size = New System.Drawing.Size(312, 352)
        Me.audioDetailsGroupBox.TabIndex = 48
        Me.audioDetailsGroupBox.TabStop = False
        Me.audioDetailsGroupBox.Text = "Audio Details"
        '
        'audioDescriptionTextBox
        '
        Me.audioDescriptionTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.audioDescriptionTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioDescriptionTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioDescriptionTextBox.Enabled = False
        Me.audioDescriptionTextBox.Location = New System.Drawing.Point(80, 192)
        Me.audioDescriptionTextBox.Multiline = True
        Me.audioDescriptionTextBox.Name = "audioDescriptionTextBox"
        Me.audioDescriptionTextBox.ReadOnly = True
        Me.audioDescriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.audioDescriptionTextBox.Size = New System.Drawing.Size(217, 150)
        Me.audioDescriptionTextBox.TabIndex = 37
        Me.audioDescriptionTextBox.TabStop = False
        '
        'audioDistributorTextBox
        '
        Me.audioDistributorTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.audioDistributorTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioDistributorTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioDistributorTextBox.Enabled = False
        Me.audioDistributorTextBox.Location = New System.Drawing.Point(80, 144)
        Me.audioDistributorTextBox.Name = "audioDistributorTextBox"
        Me.audioDistributorTextBox.ReadOnly = True
        Me.audioDistributorTextBox.Size = New System.Drawing.Size(217, 20)
        Me.audioDistributorTextBox.TabIndex = 35
        Me.audioDistributorTextBox.TabStop = False
        '
        'audioItemCodeTextBox
        '
        Me.audioItemCodeTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.audioItemCodeTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioItemCodeTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioItemCodeTextBox.Enabled = False
        Me.audioItemCodeTextBox.Location = New System.Drawing.Point(80, 168)
        Me.audioItemCodeTextBox.Name = "audioItemCodeTextBox"
        Me.audioItemCodeTextBox.ReadOnly = True
        Me.audioItemCodeTextBox.Size = New System.Drawing.Size(217, 20)
        Me.audioItemCodeTextBox.TabIndex = 34
        Me.audioItemCodeTextBox.TabStop = False
        '
        'audioProducerTextBox
        '
        Me.audioProducerTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.audioProducerTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioProducerTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioProducerTextBox.Enabled = False
        Me.audioProducerTextBox.Location = New System.Drawing.Point(80, 120)
        Me.audioProducerTextBox.Name = "audioProducerTextBox"
        Me.audioProducerTextBox.ReadOnly = True
        Me.audioProducerTextBox.Size = New System.Drawing.Size(217, 20)
        Me.audioProducerTextBox.TabIndex = 33
        Me.audioProducerTextBox.TabStop = False
        '
        'audioYearTextBox
        '
        Me.audioYearTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.audioYearTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioYearTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioYearTextBox.Enabled = False
        Me.audioYearTextBox.Location = New System.Drawing.Point(80, 72)
        Me.audioYearTextBox.Name = "audioYearTextBox"
        Me.audioYearTextBox.ReadOnly = True
        Me.audioYearTextBox.Size = New System.Drawing.Size(217, 20)
        Me.audioYearTextBox.TabIndex = 32
        Me.audioYearTextBox.TabStop = False
        '
        'audioDurationTextBox
        '
        Me.audioDurationTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.audioDurationTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioDurationTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioDurationTextBox.Enabled = False
        Me.audioDurationTextBox.Location = New System.Drawing.Point(80, 48)
        Me.audioDurationTextBox.Name = "audioDurationTextBox"
        Me.audioDurationTextBox.ReadOnly = True
        Me.audioDurationTextBox.Size = New System.Drawing.Size(217, 20)
        Me.audioDurationTextBox.TabIndex = 31
        Me.audioDurationTextBox.TabStop = False
        '
        'audioTitleTextBox
        '
        Me.audioTitleTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.audioTitleTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioTitleTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioTitleTextBox.Enabled = False
        Me.audioTitleTextBox.Location = New System.Drawing.Point(80, 24)
        Me.audioTitleTextBox.Name = "audioTitleTextBox"
        Me.audioTitleTextBox.ReadOnly = True
        Me.audioTitleTextBox.Size = New System.Drawing.Size(217, 20)
        Me.audioTitleTextBox.TabIndex = 30
        Me.audioTitleTextBox.TabStop = False
        '
        'audioAgeGroupTextBox
        '
        Me.audioAgeGroupTextBox.BackColor = System.Drawing.Color.White
        Me.audioAgeGroupTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.audioAgeGroupTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.audioAgeGroupTextBox.Enabled = False
        Me.audioAgeGroupTextBox.Location = New System.Drawing.Point(80, 96)
        Me.audioAgeGroupTextBox.Name = "audioAgeGroupTextBox"
        Me.audioAgeGroupTextBox.ReadOnly = True
        Me.audioAgeGroupTextBox.Size = New System.Drawing.Size(217, 20)
        Me.audioAgeGroupTextBox.TabIndex = 29
        Me.audioAgeGroupTextBox.TabStop = False
        '
        'audioDescriptionLabel
        '
        Me.audioDescriptionLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioDescriptionLabel.Location = New System.Drawing.Point(2, 192)
        Me.audioDescriptionLabel.Name = "audioDescriptionLabel"
        Me.audioDescriptionLabel.Size = New System.Drawing.Size(71, 20)
        Me.audioDescriptionLabel.TabIndex = 27
        Me.audioDescriptionLabel.Text = "Description:"
        Me.audioDescriptionLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'audioAgeGroupLabel
        '
        Me.audioAgeGroupLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioAgeGroupLabel.Location = New System.Drawing.Point(2, 96)
        Me.audioAgeGroupLabel.Name = "audioAgeGroupLabel"
        Me.audioAgeGroupLabel.Size = New System.Drawing.Size(71, 20)
        Me.audioAgeGroupLabel.TabIndex = 25
        Me.audioAgeGroupLabel.Text = "Audience:"
        Me.audioAgeGroupLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'audioDistributorLabel
        '
        Me.audioDistributorLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioDistributorLabel.Location = New System.Drawing.Point(2, 144)
        Me.audioDistributorLabel.Name = "audioDistributorLabel"
        Me.audioDistributorLabel.Size = New System.Drawing.Size(71, 20)
        Me.audioDistributorLabel.TabIndex = 16
        Me.audioDistributorLabel.Text = "Source:"
        Me.audioDistributorLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'audioItemCodeLabel
        '
        Me.audioItemCodeLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioItemCodeLabel.Location = New System.Drawing.Point(2, 168)
        Me.audioItemCodeLabel.Name = "audioItemCodeLabel"
        Me.audioItemCodeLabel.Size = New System.Drawing.Size(71, 20)
        Me.audioItemCodeLabel.TabIndex = 15
        Me.audioItemCodeLabel.Text = "Identifier:"
        Me.audioItemCodeLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'audioProducerLabel
        '
        Me.audioProducerLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioProducerLabel.Location = New System.Drawing.Point(2, 120)
        Me.audioProducerLabel.Name = "audioProducerLabel"
        Me.audioProducerLabel.Size = New System.Drawing.Size(71, 20)
        Me.audioProducerLabel.TabIndex = 14
        Me.audioProducerLabel.Text = "Creator:"
        Me.audioProducerLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'audioYearLabel
        '
        Me.audioYearLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioYearLabel.Location = New System.Drawing.Point(2, 72)
        Me.audioYearLabel.Name = "audioYearLabel"
        Me.audioYearLabel.Size = New System.Drawing.Size(71, 20)
        Me.audioYearLabel.TabIndex = 13
        Me.audioYearLabel.Text = "Year:"
        Me.audioYearLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'audioDurationLabel
        '
        Me.audioDurationLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.audioDurationLabel.Location = New System.Drawing.Point(2, 48)
        Me.audioDurationLabel.Name = "audioDurationLabel"
        Me.audioDurationLabel.Size = New System.Drawing.Size(71, 20)
        Me.audioDurationLabel.TabIndex = 12
        Me.audioDurationLabel.Text = "Duration:"
        Me.audioDurationLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'AudioTitleLabel
        '
        Me.AudioTitleLabel.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.AudioTitleLabel.Location = New System.Drawing.Point(9, 24)
        Me.AudioTitleLabel.Name = "AudioTitleLabel"
        Me.AudioTitleLabel.Size = New System.Drawing.Size(64, 20)
        Me.AudioTitleLabel.TabIndex = 10
        Me.AudioTitleLabel.Text = "Title:"
        Me.AudioTitleLabel.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'podcastDetailsGroupBox
        '
        Me.podcastDetailsGroupBox.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastPublisherTextBox)
        Me.podcastDetailsGroupBox.Controls.Add(Me.Label10)
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastDistributorTextBox)
        Me.podcastDetailsGroupBox.Controls.Add(Me.Label12)
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastDescriptionTextBox)
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastItemCodeTextBox)
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastProducerTextBox)
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastTitleTextBox)
        Me.podcastDetailsGroupBox.Controls.Add(Me.podcastAgeGroupTextBox)
        Me.podcastDetailsGroupBox.Controls.Add(Me.Label13)
        Me.podcastDetailsGroupBox.Controls.Add(Me.Label14)
        Me.podcastDetailsGroupBox.Controls.Add(Me.Label15)
        Me.podcastDetailsGroupBox.Controls.Add(Me.Label16)
        Me.podcastDetailsGroupBox.Controls.Add(Me.Label11)
        Me.podcastDetailsGroupBox.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.podcastDetailsGroupBox.Location = New System.Drawing.Point(152, 8)
        Me.podcastDetailsGroupBox.Name = "podcastDetailsGroupBox"
        Me.podcastDetailsGroupBox.Size = New System.Drawing.Size(312, 352)
        Me.podcastDetailsGroupBox.TabIndex = 49
        Me.podcastDetailsGroupBox.TabStop = False
        Me.podcastDetailsGroupBox.Text = "Podcast Details"
        '
        'podcastPublisherTextBox
        '
        Me.podcastPublisherTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.podcastPublisherTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastPublisherTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.podcastPublisherTextBox.Enabled = False
        Me.podcastPublisherTextBox.Location = New System.Drawing.Point(80, 144)
        Me.podcastPublisherTextBox.Name = "podcastPublisherTextBox"
        Me.podcastPublisherTextBox.ReadOnly = True
        Me.podcastPublisherTextBox.Size = New System.Drawing.Size(217, 20)
        Me.podcastPublisherTextBox.TabIndex = 41
        Me.podcastPublisherTextBox.TabStop = False
        '
        'Label10
        '
        Me.Label10.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label10.Location = New System.Drawing.Point(4, 144)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(71, 20)
        Me.Label10.TabIndex = 40
        Me.Label10.Text = "Publisher:"
        Me.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'podcastDistributorTextBox
        '
        Me.podcastDistributorTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.podcastDistributorTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastDistributorTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.podcastDistributorTextBox.Enabled = False
        Me.podcastDistributorTextBox.Location = New System.Drawing.Point(80, 48)
        Me.podcastDistributorTextBox.Name = "podcastDistributorTextBox"
        Me.podcastDistributorTextBox.ReadOnly = True
        Me.podcastDistributorTextBox.Size = New System.Drawing.Size(217, 20)
        Me.podcastDistributorTextBox.TabIndex = 39
        Me.podcastDistributorTextBox.TabStop = False
        '
        'Label12
        '
        Me.Label12.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label12.Location = New System.Drawing.Point(4, 24)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(71, 20)
        Me.Label12.TabIndex = 10
        Me.Label12.Text = "Title:"
        Me.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'podcastDescriptionTextBox
        '
        Me.podcastDescriptionTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.podcastDescriptionTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastDescriptionTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.podcastDescriptionTextBox.Enabled = False
        Me.podcastDescriptionTextBox.Location = New System.Drawing.Point(80, 168)
        Me.podcastDescriptionTextBox.Multiline = True
        Me.podcastDescriptionTextBox.Name = "podcastDescriptionTextBox"
        Me.podcastDescriptionTextBox.ReadOnly = True
        Me.podcastDescriptionTextBox.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.podcastDescriptionTextBox.Size = New System.Drawing.Size(217, 174)
        Me.podcastDescriptionTextBox.TabIndex = 37
        Me.podcastDescriptionTextBox.TabStop = False
        '
        'podcastItemCodeTextBox
        '
        Me.podcastItemCodeTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.podcastItemCodeTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastItemCodeTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.podcastItemCodeTextBox.Enabled = False
        Me.podcastItemCodeTextBox.Location = New System.Drawing.Point(80, 96)
        Me.podcastItemCodeTextBox.Name = "podcastItemCodeTextBox"
        Me.podcastItemCodeTextBox.ReadOnly = True
        Me.podcastItemCodeTextBox.Size = New System.Drawing.Size(217, 20)
        Me.podcastItemCodeTextBox.TabIndex = 34
        Me.podcastItemCodeTextBox.TabStop = False
        '
        'podcastProducerTextBox
        '
        Me.podcastProducerTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.podcastProducerTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastProducerTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.podcastProducerTextBox.Enabled = False
        Me.podcastProducerTextBox.Location = New System.Drawing.Point(80, 120)
        Me.podcastProducerTextBox.Name = "podcastProducerTextBox"
        Me.podcastProducerTextBox.ReadOnly = True
        Me.podcastProducerTextBox.Size = New System.Drawing.Size(217, 20)
        Me.podcastProducerTextBox.TabIndex = 33
        Me.podcastProducerTextBox.TabStop = False
        '
        'podcastTitleTextBox
        '
        Me.podcastTitleTextBox.BackColor = System.Drawing.SystemColors.HighlightText
        Me.podcastTitleTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastTitleTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.podcastTitleTextBox.Enabled = False
        Me.podcastTitleTextBox.Location = New System.Drawing.Point(80, 24)
        Me.podcastTitleTextBox.Name = "podcastTitleTextBox"
        Me.podcastTitleTextBox.ReadOnly = True
        Me.podcastTitleTextBox.Size = New System.Drawing.Size(217, 20)
        Me.podcastTitleTextBox.TabIndex = 30
        Me.podcastTitleTextBox.TabStop = False
        '
        'podcastAgeGroupTextBox
        '
        Me.podcastAgeGroupTextBox.BackColor = System.Drawing.Color.White
        Me.podcastAgeGroupTextBox.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.podcastAgeGroupTextBox.Cursor = System.Windows.Forms.Cursors.Default
        Me.podcastAgeGroupTextBox.Enabled = False
        Me.podcastAgeGroupTextBox.Location = New System.Drawing.Point(80, 72)
        Me.podcastAgeGroupTextBox.Name = "podcastAgeGroupTextBox"
        Me.podcastAgeGroupTextBox.ReadOnly = True
        Me.podcastAgeGroupTextBox.Size = New System.Drawing.Size(217, 20)
        Me.podcastAgeGroupTextBox.TabIndex = 29
        Me.podcastAgeGroupTextBox.TabStop = False
        '
        'Label13
        '
        Me.Label13.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label13.Location = New System.Drawing.Point(4, 170)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(71, 20)
        Me.Label13.TabIndex = 27
        Me.Label13.Text = "Description:"
        Me.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label14
        '
        Me.Label14.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label14.Location = New System.Drawing.Point(4, 71)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(71, 20)
        Me.Label14.TabIndex = 25
        Me.Label14.Text = "Audience:"
        Me.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label15
        '
        Me.Label15.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label15.Location = New System.Drawing.Point(4, 95)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(71, 20)
        Me.Label15.TabIndex = 15
        Me.Label15.Text = "Identifier:"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label16
        '
        Me.Label16.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label16.Location = New System.Drawing.Point(4, 119)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(71, 20)
        Me.Label16.TabIndex = 14
        Me.Label16.Text = "Creator:"
        Me.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label11
        '
        Me.Label11.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.Label11.Location = New System.Drawing.Point(1, 48)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(74, 20)
        Me.Label11.TabIndex = 38
        Me.Label11.Text = "Podcast URL:"
        Me.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'animationTimer
        '
        Me.animationTimer.Interval = 50
        '
        'SearchStatus
        '
        Me.SearchStatus.Location = New System.Drawing.Point(0, 366)
        Me.SearchStatus.Name = "SearchStatus"
        Me.SearchStatus.Size = New System.Drawing.Size(474, 22)
        Me.SearchStatus.SizingGrip = False
        Me.SearchStatus.TabIndex = 51
        '
        'Label17
        '
        Me.Label17.Location = New System.Drawing.Point(0, 100)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(464, 23)
        Me.Label17.TabIndex = 50
        '
        'SearchForm
        '
        Me.AcceptButton = Me.btnSearch
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(474, 388)
        Me.Controls.Add(Me.SearchStatus)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.manualAddGroupBox)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Label17)
        Me.Controls.Add(Me.podcastDetailsGroupBox)
        Me.Controls.Add(Me.videoDetailsGroupBox)
        Me.Controls.Add(Me.audioDetailsGroupBox)
        Me.Controls.Add(Me.imageDetailsGroupBox)
        Me.Controls.Add(Me.loDetailsGroupBox)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MaximumSize = New System.Drawing.Size(800, 416)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(480, 416)
        Me.Name = "SearchForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Search"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.audienceTogglePanel.ResumeLayout(False)
        Me.manualAddGroupBox.ResumeLayout(False)
        Me.manualAddGroupBox.PerformLayout()
        Me.videoDetailsGroupBox.ResumeLayout(False)
        Me.videoDetailsGroupBox.PerformLayout()
        Me.loDetailsGroupBox.ResumeLayout(False)
        Me.loDetailsGroupBox.PerformLayout()
        Me.imageDetailsGroupBox.ResumeLayout(False)
        Me.imageDetailsGroupBox.PerformLayout()
        Me.audioDetailsGroupBox.ResumeLayout(False)
        Me.audioDetailsGroupBox.PerformLayout()
        Me.podcastDetailsGroupBox.ResumeLayout(False)
        Me.podcastDetailsGroupBox.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
End Class
