' Edits the metadata of one CLK record in a dialog whose rows depend on the object type passed to
' SetEditFormAttributes. That call must come before the form loads, because the Load handler reads
' the show flags to stack rows and to decide which fields to fill. Load takes autocomplete
' suggestions from the DirectLibraryDataSource found through the service provider, or straight
' from the library database when there is none, then copies the source record into the controls.
' Tags are kept in m_TagList and the tag list view together, and are stored on the record as one
' semicolon-separated string. Cover image changes reach the package folder and the source record
' at once, while other fields are copied back only after Save passes validation. Closing the form
' always releases the preview image, the temporary file controller and the service container.
Imports System.ComponentModel
Imports System.IO

Imports ElvaRia
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Data.Local

Imports FenviNor
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Extensions

''' <summary>
''' Implements IServiceProvider through its own ServiceContainer chained to the parent provider.
''' Lookups for services not registered here fall through to the parent.
''' </summary>
Friend Class EditCLKVideoAdvancedForm
    Implements IServiceProvider

#Region "Control Flags and Form Attributes"

    'Public Controls.win.be shown on form by default.
    Private showTitle As Boolean = True
    ''' <summary>
    ''' Each show flag decides in Load whether its row is stacked into place or hidden. Several
    ''' flags also decide whether Load fills the control and whether UpdateClkInfoWithUi writes the
    ''' field back. SetEditFormAttributes overwrites the flags per object type, so their initial
    ''' True values only matter when it is never called.
    ''' </summary>
    Private showSeries As Boolean = True
    Private showDuration As Boolean = True
    Private showYear As Boolean = True
    Private showAudience As Boolean = True
    Private showRating As Boolean = True
    Private showIdentifier As Boolean = True
    Private showProducer As Boolean = True

    ''' <summary>
    ''' Gates filling the publisher box on load and writing Publisher on save, so a hidden publisher
    ''' row keeps the record's stored value.
    ''' </summary>
    Private _showPublisher As Boolean = True

    ''' <summary>
    ''' When False, the broadcast date is neither shown nor written on save, and the BroadcastDate
    ''' already on the record is kept.
    ''' </summary>
    Private _showBroadcastDate As Boolean = True

    ''' <summary>
    ''' The PodcastEpisodes case of SetEditFormAttributes does not assign this flag, so for podcasts
    ''' it keeps whatever value it already had, True by default.
    ''' </summary>
    Private showDistributor As Boolean = True
    Private showCoverImage As Boolean = True
    Private showDescription As Boolean = True
    Private showSource As Boolean = True

    ''' <summary>
    ''' When shown, save writes Attributes as 1 or 0 from the checkbox. When hidden, Attributes is
    ''' left as it was.
    ''' </summary>
    Private showScreenrightsNotice As Boolean = True
    ''' <summary>
    ''' Gates only the loading of the protect checkbox and key. UpdateClkInfoWithUi writes
    ''' ProtectedValue and ProtectedKey whatever this flag says.
    ''' </summary>
    Private showPasswordProtect As Boolean = True
    Private showExportable As Boolean = True

    Private category As CvCategory

    '----------Property---------------------------------
    Private intObjectType As Integer = ClkPackage.ObjectType.Video
    ''' <summary>
    ''' Caption for the details group box, applied at the start of the layout pass in Load.
    ''' </summary>
    Private strGrbTitle As String = "Video Details"
    Private cntExePath As String = System.IO.Path.GetDirectoryName(LibraryMain.LibraryDatabasePath) & "\"

#End Region

#Region "Private Member"

    ''' <summary>
    ''' Created on first use in GetImageFromPackage and disposed in ReleaseResource when the form
    ''' closes.
    ''' </summary>
    Private m_CtrlTmpFile As CvTempFileController = Nothing
    ''' <summary>
    ''' Resolved once in the private constructor. Load, InitializeSeriesInfo and InitializeTagInfo
    ''' treat Nothing as the signal to read the library database with their own readers instead.
    ''' </summary>
    Private m_DataSource As DirectLibraryDataSource
    ''' <summary>
    ''' The record being edited. Load reads from it, and the cover image handlers change its
    ''' CoverImage right away, even if the form is later cancelled.
    ''' </summary>
    Private m_SourceClk As CLK = Nothing
    ''' <summary>
    ''' Stays Nothing unless UpdateClkInfoWithUi runs, so a caller that sees the form closed through
    ''' Cancel or the close box gets Nothing from Result.
    ''' </summary>
    Private m_EditedClk As CLK = Nothing

    ''' <summary>
    ''' Working tag list for the dialog. Every list view item stores one of these CvTag objects in
    ''' its Tag property, which lets removal find and drop the matching entry.
    ''' </summary>
    Private m_TagList As List(Of CvTag) = Nothing

#End Region

    Private services As System.ComponentModel.Design.ServiceContainer
    ' Return the service object of the specified type
    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        ' Covers calls made before the constructor has built the container.
        If (services Is Nothing) Then
            Return Nothing
        End If
        Return (services.GetService(serviceType))
    End Function

    ''' <summary>
    ''' The edited record after a successful save, otherwise Nothing.
    ''' </summary>
    Public ReadOnly Property Result As CLK
        Get
            Return m_EditedClk
        End Get
    End Property


#Region "Constructor"

    ''' <summary>
    ''' InitializeComponent must run before anything touches the controls, and the container must
    ''' exist before the data source lookup, which goes through GetService.
    ''' </summary>
    Private Sub New(ByVal parentProvider As IServiceProvider)
        MyBase.New()

        InitializeComponent()

        ' Parenting the container on the caller's provider lets this form reach the caller's
        ' services through its own GetService.
        services = New System.ComponentModel.Design.ServiceContainer(parentProvider)

        m_DataSource = Me.GetService(Of DirectLibraryDataSource)()

    End Sub

    ''' <summary>
    ''' The caller must still call SetEditFormAttributes before showing the form if the record is
    ''' not a video, because Load lays out rows from the flags as they stand at that moment.
    ''' </summary>
    Public Sub New(ByVal clk As CLK, ByVal parentProvider As IServiceProvider)
        Me.New(parentProvider)

        m_SourceClk = clk

        ' For records with this LocalRefFactor value, the item code box only becomes read-only.
        ' Load still fills it and save still writes its text back.
        If clk.LocalRefFactor = 9138 Then
            txtItemCode.ReadOnly = True
        End If

    End Sub

#End Region


    ''' <summary>
    ''' Runs in three phases: gather suggestion lists, stack the visible rows, then copy the source
    ''' record into the controls. The outer Try logs any failure, so an exception in an earlier
    ''' phase leaves the later phases undone without telling the user.
    ''' </summary>
    Private Sub EditVideoForm_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim producerList As List(Of String) = Nothing
        Dim distributorList As List(Of String) = Nothing
        Dim publisherList As List(Of String) = Nothing
        Dim sourceList As List(Of String) = Nothing

        Try
            '-------------------------
            'Initialize the date control
            '------------------------------------
            mncDateBroadcast.MaxDate = Date.Today
            '-----------------------------------------------------
            'Initialize the autosuggest lists
            '------------------------------------------------------
            If m_DataSource Is Nothing Then
                ' The reader is disposed on leaving the Using block. All four lists come from the
                ' CV_Videos table whatever object type is being edited.
                Using cr As New CvdbReader(LibraryMain.LibraryDatabasePath)
                    producerList = cr.GetDistinctColumnContent("CV_Videos", "Producer")
                    publisherList = cr.GetDistinctColumnContent("CV_Videos", "Publisher")
                    distributorList = cr.GetDistinctColumnContent("CV_Videos", "Distributor")
                    sourceList = cr.GetDistinctColumnContent("CV_Videos", "Source")
                End Using
            Else
                ' With a data source present, the suggestion lists come from it, and no database
                ' reader is opened here.
                producerList = m_DataSource.GetProducerList()
                publisherList = m_DataSource.GetPublisherList()
                distributorList = m_DataSource.GetDistributorList()
                sourceList = m_DataSource.GetSourceList()
            End If

            '-----------------------------------
            'Adjust the Form according to category
            '------------------------------------------------
            grpRecordDetails.Text = strGrbTitle
            ' Rows are stacked from Y = 24, each shown row taking 24 pixels. Hidden rows are only
            ' made invisible and keep their designer position. For an image collection, Title goes
            ' to 24, Series to 48, Year to 72, Audience to 96, Identifier to 120, Producer to 144,
            ' Source to 168 and the password row to 192.
            Dim intVerticalLocation As Integer = 24
            If showTitle = True Then
                lblRecordTitle.Location = New System.Drawing.Point(lblRecordTitle.Location.X, intVerticalLocation)
                txtRecordTitle.Location = New System.Drawing.Point(txtRecordTitle.Location.X, intVerticalLocation)
                intVerticalLocation = intVerticalLocation + 24
            Else
                lblRecordTitle.Visible = False
                txtRecordTitle.Visible = False
            End If
            If showSeries = True Then
                lblSeries.Location = New System.Drawing.Point(lblSeries.Location.X, intVerticalLocation)
                txtSeries.Location = New System.Drawing.Point(txtSeries.Location.X, intVerticalLocation)
                intVerticalLocation = intVerticalLocation + 24
            Else
                lblSeries.Visible = False
                txtSeries.Visible = False
            End If
            If showDuration = True Then
                lblDuration.Location = New System.Drawing.Point(lblDuration.Location.X, intVerticalLocation)
                txtDuration.Location = New System.Drawing.Point(txtDuration.Location.X, intVerticalLocation)
                intVerticalLocation = intVerticalLocation + 24
            Else
                lblDuration.Visible = False
                txtDuration.Visible = False
            End If
            If showYear = True Then
                lblProdYear.Location = New System.Drawing.Point(lblProdYear.Location.X, intVerticalLocation)
                txtProdYear.Location = New System.Drawing.Point(txtProdYear.Location.X, intVerticalLocation)
                intVerticalLocation = intVerticalLocation + 24
            Else
                lblProdYear.Visible = False
                txtProdYear.Visible = False
            End If
            If showAudience = True Then

                ' The text box, the combo panel and the switch button share one row. Only one of
                ' the two audience editors is meant to be visible at a time.
                lblAudience.Location = New System.Drawing.Point(lblAudience.Location.X, intVerticalLocation)
                txtAudience.Location = New System.Drawing.Point(txtAudience.Location.X, intVerticalLocation)
                pnlAudience.Location = New System.Drawing.Point(pnlAudience.Location.X, intVerticalLocation)
                btnSwitchAudienceMode.Location = New System.Drawing.Point(btnSwitchAudienceMode.Location.X, intVerticalLocation)

                ' Both combos are cleared before filling, so repeating this block does not
                ' duplicate the level entries.
                Dim levelInfo As List(Of Level) = ElvaRia.Resources.GetAudienceLevelInfo(Level.RangePosition.Minimum)
                Me.cmbAudienceFrom.Items.Clear()
                For Each minimumLevel In levelInfo
                    Me.cmbAudienceFrom.Items.Add(minimumLevel)
                Next
                Dim maximumInfo As List(Of Level) = ElvaRia.Resources.GetAudienceLevelInfo(Level.RangePosition.Maximum)
                Me.cmbAudienceTo.Items.Clear()
                For Each maximumLevel In maximumInfo
                    Me.cmbAudienceTo.Items.Add(maximumLevel)
                Next
                intVerticalLocation = intVerticalLocation + 24
            Else
                lblAudience.Visible = False
                txtAudience.Visible = False
                pnlAudience.Visible = False
                btnSwitchAudienceMode.Visible = False
            End If
            'Initialize Ratings
            If showRating = True Then
                lblRating.Location = New System.Drawing.Point(lblRating.Location.X, intVerticalLocation)
                cmbRating.Location = New System.Drawing.Point(cmbRating.Location.X, intVerticalLocation)

                ' Each rating is copied into a new Rating object in list order. Load later selects
                ' by position, so this order decides which item a stored Rating value maps to.
                Dim ratingList As List(Of Rating) = ElvaRia.Resources.GetRatingsInfo()
                If ratingList IsNot Nothing Then
                    For Each ratingItem As Rating In ratingList
                        cmbRating.Items.Add(New Rating(ratingItem.ID, ratingItem.Title, ratingItem.Description))
                    Next
                End If
                ' Shows each item's Title text. The ID is read back on save through a DirectCast
                ' of SelectedItem.
                cmbRating.DisplayMember = "Title"
                cmbRating.ValueMember = "ID"
                intVerticalLocation = intVerticalLocation + 24
            Else
                lblRating.Visible = False
                cmbRating.Visible = False
            End If
            If showIdentifier = True Then
                lblIdentifier.Location = New System.Drawing.Point(lblIdentifier.Location.X, intVerticalLocation)
                txtItemCode.Location = New System.Drawing.Point(txtItemCode.Location.X, intVerticalLocation)
                intVerticalLocation = intVerticalLocation + 24
            Else
                lblIdentifier.Visible = False
                txtItemCode.Visible = False
            End If
            'Initialize Content Producers
            If showProducer = True Then
                lblProducer.Location = New System.Drawing.Point(lblProducer.Location.X, intVerticalLocation)
                txtProducer.Location = New System.Drawing.Point(txtProducer.Location.X, intVerticalLocation)
                intVerticalLocation = intVerticalLocation + 24
                ' Suggestions are attached only for a non-empty list, so an empty or missing list
                ' leaves the box with whatever autocomplete source the designer gave it.
                If producerList IsNot Nothing AndAlso producerList.Count > 0 Then
                    Try
                        Dim producers As New AutoCompleteStringCollection
                        producers.AddRange(producerList.ToArray)
                        txtProducer.AutoCompleteCustomSource = producers
                    Catch exThread As System.Threading.ThreadAbortException
                        Throw exThread
                    Catch ex As Exception
                        Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{B20CD932-3E9B-4FB9-84AB-419EC18ECD46}")
                    End Try
                End If
            Else
                lblProducer.Visible = False
                txtProducer.Visible = False
            End If
            '-----------------------------------
            'Initialize Controls Publisher
            '-----------------------------------
            If (_showPublisher = True) Then
                lblPublisher.Location = New System.Drawing.Point(lblPublisher.Location.X, intVerticalLocation)
                txtPublisher.Location = New System.Drawing.Point(txtPublisher.Location.X, intVerticalLocation)
                intVerticalLocation = intVerticalLocation + 24
                Try
                    ' An exception while building the publisher suggestions is logged, and layout
                    ' continues with the remaining rows.
                    If publisherList IsNot Nothing AndAlso publisherList.Count > 0 Then
                        Dim publishers As New AutoCompleteStringCollection
                        publishers.AddRange(publisherList.ToArray)
                        txtPublisher.AutoCompleteCustomSource = publishers
                    End If
                Catch ex As Exception
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{73665054-62DD-4F10-8880-BF6B69AAA717}")
                End Try
            Else
                lblPublisher.Visible = False
                txtPublisher.Visible = False
            End If
            '---------------------------------------------
            'Initialize Controls Date of broadcast
            '---------------------------------------------
            If (_showBroadcastDate = True) Then
                lblDateBroadcast.Location = New System.Drawing.Point(lblDateBroadcast.Location.X, intVerticalLocation)
                txtDateBroadcast.Location = New System.Drawing.Point(txtDateBroadcast.Location.X, intVerticalLocation)
                intVerticalLocation = intVerticalLocation + 24
            Else
                lblDateBroadcast.Visible = False
                txtDateBroadcast.Visible = False
            End If
            '---------------------------------------
            'Initialize Content Distrubutor
            '------------------------------------
            If (showDistributor = True) Then
                lblDistributor.Location = New System.Drawing.Point(lblDistributor.Location.X, intVerticalLocation)
                txtDistributor.Location = New System.Drawing.Point(txtDistributor.Location.X, intVerticalLocation)
                intVerticalLocation = intVerticalLocation + 24
                Try
                    ' Same suggestion rule as for producers: the box gets a custom source only
                    ' when the distributor list has entries.
                    If distributorList IsNot Nothing AndAlso distributorList.Count > 0 Then
                        Dim producers As New AutoCompleteStringCollection
                        producers.AddRange(distributorList.ToArray)
                        txtDistributor.AutoCompleteCustomSource = producers
                    End If
                Catch ex As Exception
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{73665054-62DD-4F10-8880-BF6B69AAA717}")
                End Try

            Else
                lblDistributor.Visible = False
                txtDistributor.Visible = False
            End If
            'Initialize Cover image
            If (showCoverImage = True) Then
                lblCoverImage.Location = New System.Drawing.Point(lblCoverImage.Location.X, intVerticalLocation)
                picCoverImage.Location = New System.Drawing.Point(picCoverImage.Location.X, intVerticalLocation)
                ' The cover image row is 80 pixels tall, with the browse and remove buttons placed
                ' 8 and 40 pixels below the row's top, beside the picture.
                btnBrowseCoverImage.Location = New System.Drawing.Point(btnBrowseCoverImage.Location.X, intVerticalLocation + 8)
                btnRemoveCoverImage.Location = New System.Drawing.Point(btnRemoveCoverImage.Location.X, intVerticalLocation + 40)
                intVerticalLocation = intVerticalLocation + 80
            Else
                lblCoverImage.Visible = False
                picCoverImage.Visible = False
                btnBrowseCoverImage.Visible = False
                btnRemoveCoverImage.Visible = False
            End If
            'Set controls source
            If (showSource = True) Then
                lblSource.Location = New System.Drawing.Point(lblSource.Location.X, intVerticalLocation)
                txtSource.Location = New System.Drawing.Point(txtSource.Location.X, intVerticalLocation)
                intVerticalLocation = intVerticalLocation + 24
                Try
                    ' Same suggestion rule as the other text boxes: source suggestions are
                    ' attached only when the list has entries.
                    If sourceList IsNot Nothing AndAlso sourceList.Count > 0 Then
                        Dim sources As New AutoCompleteStringCollection
                        sources.AddRange(sourceList.ToArray)
                        txtSource.AutoCompleteCustomSource = sources
                    End If
                Catch ex As Exception
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{79735DD0-3D8F-4B05-B14A-8084A737CF2A}")
                End Try
            Else
                lblSource.Visible = False
                txtSource.Visible = False
            End If
            '-----------------------------------
            'Initialize Screenrights box
            '-------------------------------------------------
            If (showScreenrightsNotice = True) Then
                ' A 12-pixel gap separates the checkbox group from the text rows above it.
                intVerticalLocation = intVerticalLocation + 12
                chkScreenrights.Location = New System.Drawing.Point(chkScreenrights.Location.X, intVerticalLocation)
                intVerticalLocation = intVerticalLocation + 24
            Else
                chkScreenrights.Visible = False
            End If
            '----------------------------
            'Initialize Password Protect
            '--------------------------
            If (showPasswordProtect = True) Then
                ' The protect checkbox and the key box share one row.
                chkProtectedKey.Location = New System.Drawing.Point(chkProtectedKey.Location.X, intVerticalLocation)
                txtProtectedKey.Location = New System.Drawing.Point(txtProtectedKey.Location.X, intVerticalLocation)
                intVerticalLocation = intVerticalLocation + 24
            Else
                chkProtectedKey.Visible = False
                txtProtectedKey.Visible = False
            End If
            '---------------------------------------------
            'Initialize Exportable box
            '-------------------------------------------------
            If (showExportable = True) Then
                chkExportable.Location = New System.Drawing.Point(chkExportable.Location.X, intVerticalLocation)
                intVerticalLocation = intVerticalLocation + 24
            Else
                chkExportable.Visible = False
            End If
            ' The description is never repositioned, only hidden, so its designer location stays
            ' whatever rows are shown.
            If showDescription = False Then
                lblDescription.Visible = False
                txtDescription.Visible = False
            End If

            ' Series and tags are filled by these helpers, which read m_SourceClk themselves. If
            ' InitializeTagInfo throws, the outer catch skips the whole fill block below.
            InitializeSeriesInfo()

            InitializeTagInfo()

            '-----------------------------------------------------------------------
            ' Initialize with Exist Data
            '--------------------------------------------------------------------------------------------
            Try
                ' Fill failures in this block are shown to the user with the full exception text
                ' instead of only being logged. TryToHidebtnSwitchAudienceMode still runs
                ' afterwards.
                If showTitle Then
                    txtRecordTitle.Text = m_SourceClk.Title
                End If
                If showDuration Then
                    txtDuration.Text = m_SourceClk.Duration
                End If
                If showYear Then
                    txtProdYear.Text = m_SourceClk.Year
                End If
                If showAudience Then
                    ' The first two entries of the range pick the From and To levels. With fewer
                    ' than two, both combos stay unselected and save leaves Audience unchanged.
                    Dim selectedAudiences As List(Of Level) = ElvaRia.Resources.GetAudienceRange(m_SourceClk.Audience)
                    If selectedAudiences.Count >= 2 Then
                        Me.cmbAudienceFrom.SelectedItem = selectedAudiences(0)
                        Me.cmbAudienceTo.SelectedItem = selectedAudiences(1)
                    End If
                    ' Toggles the audience editor once through its click handler, switching
                    ' between the text box and the combo panel from whatever state the designer
                    ' gave them.
                    btnSwitchAudienceMode.PerformClick()
                End If
                If showRating Then
                    ' A stored Rating of 3 selects index 2, the third item. Zero or less leaves
                    ' nothing selected, which triggers the rating prompt on save.
                    If m_SourceClk.Rating > 0 Then
                        cmbRating.SelectedIndex = m_SourceClk.Rating - 1
                    End If
                End If
                If showIdentifier Then
                    txtItemCode.Text = m_SourceClk.ItemCode
                End If
                If showProducer Then
                    txtProducer.Text = m_SourceClk.Producer
                End If
                If (_showPublisher = True) Then
                    txtPublisher.Text = m_SourceClk.Publisher
                End If
                If (_showBroadcastDate = True) Then
                    ' The date is shown with ToShortDateString and parsed back on save with
                    ' DateTime.TryParse. Both use the current culture, so the round trip agrees on
                    ' the same machine.
                    If Not m_SourceClk.BroadcastDate.HasValue Then
                        txtDateBroadcast.Text = String.Empty
                    Else
                        txtDateBroadcast.Text = m_SourceClk.BroadcastDate.Value.ToShortDateString()
                    End If
                End If
                If showDistributor Then
                    txtDistributor.Text = m_SourceClk.Distributor
                End If
                If showCoverImage Then
                    ' The picture is loaded from a temporary copy by GetImageFromPackage. Nothing
                    ' clears the preview.
                    Dim coverImage As Image = GetImageFromPackage()

                    SetNewCoverImageToUi(coverImage)
                End If
                If showDescription Then
                    ' The description passes through FormatLineBreak for display, while save
                    ' writes the box text back unchanged.
                    txtDescription.Text = m_SourceClk.Description.FormatLineBreak()
                End If
                If showSource Then
                    txtSource.Text = m_SourceClk.Source
                End If
                If showScreenrightsNotice Then
                    ' Only the value 1 checks the box. Any other value leaves it unchecked, and on
                    ' save it is written back as 0.
                    If m_SourceClk.Attributes = 1 Then
                        chkScreenrights.Checked = True
                    End If
                End If
                If showPasswordProtect Then
                    ' Checked only for ProtectedValue 1. The key text is loaded whether or not
                    ' protection is on.
                    If m_SourceClk.ProtectedValue = 1 Then
                        chkProtectedKey.Checked = True
                    End If
                    txtProtectedKey.Text = m_SourceClk.ProtectedKey
                End If
                If showExportable Then
                    ' Only IsExportable = 1 checks the box.
                    If m_SourceClk.IsExportable = 1 Then
                        chkExportable.Checked = True
                    End If
                End If

                Me.Text = "ElvaRia - " + m_SourceClk.Title

            Catch ex As Exception
                MsgBox(ex.ToString(), MsgBoxStyle.Exclamation, "ElvaRia")
            End Try

            ' Runs after the fill, so the switch button ends up hidden and the audience panel
            ' widened over its place.
            TryToHidebtnSwitchAudienceMode()
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{76147FB5-7C53-4672-9105-2ED6F1E45EF9}")
        End Try
    End Sub


    ''' <summary>
    ''' Enter in the tags box adds the typed tags, Enter in the description is left to that box, and
    ''' Enter anywhere else presses Save. If the tags box's own KeyDown handler has already added
    ''' the tags, the box is empty by now, and AddTagWithoutSave returns False without changing
    ''' anything.
    ''' </summary>
    Private Sub EditCLKVideoAdvancedForm_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress

        Try
            'IF Enter key was pressed
            If e.KeyChar = ChrW(Keys.Return) Then
                'IF Enter key was pressed and focus = txtTags
                If txtTags.Focused Then
                    AddTagWithoutSave()
                ElseIf txtDescription.Focused Then
                Else
                    btnSave.PerformClick()
                End If
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{585E8E6F-759A-45A9-99C2-0218563E8E81}")
        End Try

    End Sub
    ''' <summary>
    ''' Runs on every close, including the Close inside SaveVideoMetadata, so resources are released
    ''' whether or not the edit was saved.
    ''' </summary>
    Private Sub EditVideoAdvancedForm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing

        ReleaseResource()

    End Sub

#Region " UI Interaction Event "
    ''' <summary>
    ''' Splits the panel width between the two combos around the dash label. With a 200-pixel panel
    ''' and a 10-pixel dash, iRemain is 190 and each combo gets 95, with From at 0, the dash at 95
    ''' and To at 105. Integer conversion rounds half to even, so an iRemain of 191 gives 96 to each
    ''' combo.
    ''' </summary>
    Private Sub pnlAudience_SizeChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pnlAudience.SizeChanged
        Try
            Dim iRemain As Integer = pnlAudience.Width - lblAudienceDash.Width
            cmbAudienceFrom.Left = 0
            cmbAudienceFrom.Width = CType(iRemain / 2, Integer)
            lblAudienceDash.Left = cmbAudienceFrom.Right
            cmbAudienceTo.Left = lblAudienceDash.Right
            cmbAudienceTo.Width = CType(iRemain / 2, Integer)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{7E2275BB-AB0A-44C0-B62D-EA61E005DB70}")
        End Try
    End Sub

    ''' <summary>
    ''' TabStop changes along with Visible, so the hidden editor is also left out of the tab order.
    ''' </summary>
    Private Sub btnSwitchAudienceMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSwitchAudienceMode.Click
        If txtAudience.Visible = False Then
            txtAudience.Visible = True
            txtAudience.TabStop = True

            pnlAudience.Visible = False
            pnlAudience.TabStop = False
        Else
            pnlAudience.Visible = True
            pnlAudience.TabStop = True
            txtAudience.Visible = False
            txtAudience.TabStop = False
        End If
    End Sub

    ''' <summary>
    ''' Keeps From no higher than To. If To is at index 2 and From is moved to 4, To moves to 4 as
    ''' well. An unselected To (-1) is always pulled up to From.
    ''' </summary>
    Private Sub cmbAudienceFrom_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAudienceFrom.SelectedIndexChanged
        If cmbAudienceFrom.SelectedIndex > cmbAudienceTo.SelectedIndex Then _
            cmbAudienceTo.SelectedIndex = cmbAudienceFrom.SelectedIndex
    End Sub

    ''' <summary>
    ''' Pulls From down to To, and fills an empty From (-1) from To. The two handlers trigger each
    ''' other, but after one adjustment both conditions are false, so the chain stops.
    ''' </summary>
    Private Sub cmbAudienceTo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAudienceTo.SelectedIndexChanged
        If cmbAudienceTo.SelectedIndex < cmbAudienceFrom.SelectedIndex OrElse _
            cmbAudienceFrom.SelectedIndex = -1 Then _
            cmbAudienceFrom.SelectedIndex = cmbAudienceTo.SelectedIndex
    End Sub

    ''' <summary>
    ''' The chosen file is copied into the package first, and the preview is then reloaded from that
    ''' stored copy. Validation therefore happens through the same path Load uses. The Finally block
    ''' restores the cursor and disposes the dialog on every path.
    ''' </summary>
    Private Sub btnBrowseCoverImage_Click(sender As Object, e As EventArgs) Handles btnBrowseCoverImage.Click

        Dim dlgSelectFile As OpenFileDialog = Nothing
        Try
            dlgSelectFile = New OpenFileDialog
            With dlgSelectFile
                .InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
                .Filter = "Image Files (*.gif; *.bmp; *.jpg)|*.gif; *.bmp; *.jpg"
            End With

            If dlgSelectFile.ShowDialog() = Windows.Forms.DialogResult.OK Then

                Me.Cursor = Cursors.WaitCursor

                ' Try to decode the image to validate the selected file.
                Try

                    ' SetNewCoverImageToPackage returns False on any failure instead of throwing,
                    ' so a file that cannot be copied leaves the old preview and CoverImage
                    ' unchanged.
                    If SetNewCoverImageToPackage(dlgSelectFile.FileName) Then
                        Dim coverImage As Image = GetImageFromPackage()
                        Me.SetNewCoverImageToUi(coverImage)
                    End If

                Catch ex As Exception
                    MsgBox("The selected cover image file is not in a valid format.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                End Try
            End If
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{28401B25-17B0-4ECF-85C3-DC95B85F49D5}")
        Finally
            Me.Cursor = Cursors.Default

            If (dlgSelectFile IsNot Nothing) Then
                dlgSelectFile.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The preview's image is disposed through SetNewCoverImageToUi, and the record's CoverImage is
    ''' cleared at once. The file already copied into the package folder is not deleted here.
    ''' </summary>
    Private Sub btnRemoveCoverImage_Click(sender As Object, e As EventArgs) Handles btnRemoveCoverImage.Click

        Me.SetNewCoverImageToUi(Nothing)

        If (m_SourceClk.CoverImage IsNot Nothing) Then
            m_SourceClk.CoverImage = String.Empty
        End If

    End Sub

    ''' <summary>
    ''' Enter in the tags box adds the typed tags without saving the record.
    ''' </summary>
    Private Sub txtTags_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTags.KeyDown
        Try
            'IF "Enter" key was pressed.
            If e.KeyCode = Windows.Forms.Keys.Enter Then
                AddTagWithoutSave()
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{31E14A69-4CB0-4197-BD4F-EF85DAFCB331}")
        End Try
    End Sub

    Private Sub btnAddTag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddTag.Click
        Try
            AddTagWithoutSave()
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{D50896BA-CED5-45A8-BA53-83441A6208CB}")
        End Try
    End Sub

    ''' <summary>
    ''' Delete in the tag list removes every selected tag from both the list view and m_TagList.
    ''' </summary>
    Private Sub lvCntTags_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvCntTags.KeyDown
        Try
            'IF "Delete" key was pressed.
            If e.KeyCode = Windows.Forms.Keys.Delete Then
                RemoveTagWithoutSave()
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{433A1DE1-50D5-4925-AD77-B53E02928069}")
        End Try

    End Sub

    Private Sub ctmiCntTagsRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctmiCntTagsRemove.Click
        Try
            RemoveTagWithoutSave()
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{FFC8D9B7-6292-43E5-9EFF-C67BEBA826CC}")
        End Try
    End Sub
    ''' <summary>
    ''' Checks run in order: title, then rating, then broadcast date. Each failing check returns and
    ''' leaves the form open. The title is checked whether or not its row is shown.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        '---------------------------------------------------
        'Validate Content metadata Title is not empty
        '---------------------------------------------------------------------
        If (String.IsNullOrEmpty(txtRecordTitle.Text.Trim())) Then
            MsgBox("The video title can not be empty. Please enter a title for this video.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            Return
        End If
        '--------------------------------------------------------
        'Validate Content metadata Rating is optional
        '---------------------------------------------------------------------------------
        Dim msgNoRating As String
        ' An unselected rating, or the item with ID 7, prompts the user. Answering Yes focuses the
        ' combo and opens its dropdown without saving, and No continues with the save.
        If (cmbRating.Visible = True) Then
            If cmbRating.SelectedItem Is Nothing OrElse DirectCast(cmbRating.SelectedItem, Rating).ID = 7 Then
                msgNoRating = String.Format("The video rating is not classified.{0}Would you like to rate this video?", Environment.NewLine)
                ' Only the audio object type gets the audio wording. Every other type sees the
                ' video message.
                If (intObjectType = ClkPackage.ObjectType.Audio) Then
                    msgNoRating = String.Format("The audio rating is not classified.{0}Would you like to rate this audio?", Environment.NewLine)
                End If
                If MessageBox.Show(Me, msgNoRating, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = DialogResult.Yes Then
                    cmbRating.Focus()
                    cmbRating.DroppedDown = True
                    Return
                End If
            End If
        End If

        Dim broadcastDate As DateTime
        ' An empty date box is accepted and later stored as no date. Text that DateTime.TryParse
        ' rejects, such as "abc", stops the save.
        If Not String.IsNullOrWhiteSpace(txtDateBroadcast.Text.Trim()) AndAlso Not DateTime.TryParse(txtDateBroadcast.Text.Trim(), broadcastDate) Then
            MsgBox("The broadcast date is not in a valid date format.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            Return
        End If

        SaveVideoMetadata()
    End Sub

    ''' <summary>
    ''' Closing here skips UpdateClkInfoWithUi, so Result stays Nothing. Cover image changes already
    ''' made on the source record remain.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click


        Me.Close()
    End Sub

#End Region

#Region " Private Function "

    ''' <summary>
    ''' Always hides the switch button and stretches the panel to the button's right edge, and
    ''' always returns True. The width change raises pnlAudience.SizeChanged, which splits the new
    ''' width between the two combos.
    ''' </summary>
    Private Function TryToHidebtnSwitchAudienceMode() As Boolean
        Dim isExist As Boolean = True
        If isExist Then
            'Hide if exist
            pnlAudience.Width = btnSwitchAudienceMode.Right - pnlAudience.Left
            btnSwitchAudienceMode.Visible = False
        End If
        Return True
    End Function
    ''' <summary>
    ''' Must be called before the form loads. An object type not listed here leaves every flag and
    ''' the caption as they were. Besides the flags, the podcast case relabels the source row.
    ''' </summary>
    Public Sub SetEditFormAttributes(ByVal intNewObjectType As Integer)
        Select Case intNewObjectType
            Case ClkPackage.ObjectType.Video
                'Item - Video
                intObjectType = ClkPackage.ObjectType.Video
                strGrbTitle = "Video Details"
                showTitle = True
                showSeries = True
                showDuration = True
                showYear = True
                showAudience = True
                showRating = True
                showIdentifier = True
                showProducer = True
                _showPublisher = True
                _showBroadcastDate = True

                showDistributor = True
                showCoverImage = True
                showDescription = True
                showSource = True

                showScreenrightsNotice = True
                showPasswordProtect = True
                showExportable = True
            Case ClkPackage.ObjectType.Audio
                'Item - Audio
                intObjectType = ClkPackage.ObjectType.Audio
                strGrbTitle = "Audio Details"
                showTitle = True
                showSeries = True
                showDuration = True
                showYear = True
                showAudience = True
                showRating = True
                showIdentifier = True
                showProducer = True
                _showPublisher = True
                _showBroadcastDate = False

                showDistributor = True
                showCoverImage = True
                showDescription = True
                showSource = True

                showScreenrightsNotice = True
                showPasswordProtect = True
                showExportable = False
            Case ClkPackage.ObjectType.ImageCollection
                'Item - Image
                intObjectType = ClkPackage.ObjectType.ImageCollection
                strGrbTitle = "Image Collection Details"
                showTitle = True
                showSeries = True
                showDuration = False
                showYear = True
                showAudience = True
                showRating = False
                showIdentifier = True
                showProducer = True
                _showPublisher = False
                _showBroadcastDate = False

                showDistributor = False
                showCoverImage = False
                showDescription = True
                showSource = True

                showScreenrightsNotice = False
                showPasswordProtect = True
                showExportable = False
            Case ClkPackage.ObjectType.LearningObject
                'Item - Learning Object
                intObjectType = ClkPackage.ObjectType.LearningObject
                strGrbTitle = "Learning Object Details"
                showTitle = True
                showSeries = True
                showDuration = False
                showYear = True
                showAudience = True
                showRating = False
                showIdentifier = True
                showProducer = True
                _showPublisher = True
                _showBroadcastDate = False

                showDistributor = True
                showCoverImage = False
                showDescription = True
                showSource = True

                showScreenrightsNotice = False
                showPasswordProtect = True
                showExportable = False

            Case ClkPackage.ObjectType.PodcastEpisodes
                ' Podcast
                intObjectType = ClkPackage.ObjectType.PodcastEpisodes
                strGrbTitle = "Podcast Details"
                showTitle = True
                showSeries = True
                showDuration = False
                showYear = False
                showAudience = True
                showRating = False
                showIdentifier = True
                showProducer = True
                _showPublisher = True
                _showBroadcastDate = False

                showCoverImage = False
                showDescription = True
                showSource = True

                showScreenrightsNotice = False
                showPasswordProtect = True
                lblSource.Text = "Podcast URL:"
                showExportable = False
        End Select

    End Sub

#End Region

#Region "Update m_SourceClk Data"
    ''' <summary>
    ''' m_EditedClk is pointed at the source record before any field is written. Title, series, item
    ''' code, producer, source, description and tags are written whatever the flags say, and the
    ''' other fields follow their show flags. A failure is logged and leaves the fields written so
    ''' far in place.
    ''' </summary>
    Private Sub UpdateClkInfoWithUi()
        Try
            '----------
            'Collect info from Form and build CLK
            '------------------------------
            m_EditedClk = m_SourceClk

            m_EditedClk.Title = txtRecordTitle.Text

            m_EditedClk.Series = txtSeries.Text

            ' A field whose control is hidden for this type was never filled on load, so it is
            ' written only when shown and otherwise keeps its stored value.
            If showDuration Then m_EditedClk.Duration = txtDuration.Text

            If showYear Then m_EditedClk.Year = txtProdYear.Text

            Try
                ' Audience is stored as the From level's AudienceIndex plus the To level's
                ' AudienceIndex. It is skipped when From is unselected, and the combo handlers
                ' keep To selected whenever From is.
                If Not (cmbAudienceFrom.SelectedItem Is Nothing) Then
                    Dim levelMin As Level = CType(cmbAudienceFrom.SelectedItem, Level)
                    Dim levelMax As Level = CType(cmbAudienceTo.SelectedItem, Level)
                    m_EditedClk.Audience = levelMin.AudienceIndex + levelMax.AudienceIndex
                End If
            Catch ex As Exception
                Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{A495AABF-31E7-4CCE-8748-CB55994B9942}")
            End Try

            Try
                ' The stored rating is the selected item's ID, not its list position, while Load
                ' selects by position (Rating - 1).
                If Not (cmbRating.SelectedItem Is Nothing) Then
                    m_EditedClk.Rating = DirectCast(cmbRating.SelectedItem, Rating).ID
                End If
            Catch ex As Exception
                Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{9D785DAC-0EB0-48F7-81CD-98B46B0B29DF}")
            End Try

            m_EditedClk.ItemCode = txtItemCode.Text

            m_EditedClk.Producer = txtProducer.Text

            If _showPublisher Then m_EditedClk.Publisher = txtPublisher.Text

            If showDistributor Then m_EditedClk.Distributor = txtDistributor.Text

            m_EditedClk.Source = txtSource.Text

            Dim broadcastDate As DateTime
            ' A shown date box that parses sets the date, and a shown box that is empty or
            ' unparsable clears it. A hidden box leaves BroadcastDate untouched.
            If _showBroadcastDate AndAlso DateTime.TryParse(txtDateBroadcast.Text.Trim(), broadcastDate) Then
                m_EditedClk.BroadcastDate = broadcastDate
            ElseIf _showBroadcastDate Then
                m_EditedClk.BroadcastDate = Nothing
            End If

            If showScreenrightsNotice AndAlso Me.chkScreenrights.Checked Then
                m_EditedClk.Attributes = 1
            ElseIf showScreenrightsNotice Then
                m_EditedClk.Attributes = 0
            End If

            ' Written for every object type, since the password row is shown for all of them in
            ' SetEditFormAttributes.
            If (chkProtectedKey.Checked) Then
                m_EditedClk.ProtectedValue = 1
            Else
                m_EditedClk.ProtectedValue = 0
            End If

            m_EditedClk.ProtectedKey = txtProtectedKey.Text

            If (showExportable AndAlso chkExportable.Checked) Then
                m_EditedClk.IsExportable = 1
            ElseIf showExportable Then
                m_EditedClk.IsExportable = 0
            End If

            m_EditedClk.Description = txtDescription.Text

            ' Tags are rebuilt from m_TagList, not from the list view.
            m_EditedClk.Tags = GenerateXmlTagInfo()

        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{808A0F6E-CF86-42F8-8609-552BB1139938}")
        End Try
    End Sub


    ''' <summary>
    ''' Save Edited information to the clk file
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveVideoMetadata()
        Try

            ' UpdateClkInfoWithUi logs its own failures instead of throwing, so Close runs even if
            ' some fields were not written.
            UpdateClkInfoWithUi()

            Close()

        Catch ex As Exception

            MsgBox(ex.Message.ToString(), MsgBoxStyle.Exclamation, "ElvaRia Publisher")

        End Try
    End Sub

#End Region

#Region "Initialize Series and Tags Information"

    ''' <summary>
    ''' With no data source, the series names come from the keyed dictionary the database reader
    ''' returns. Otherwise they come from the data source list. Any failure falls back to showing
    ''' the record's series, or an empty box when it has none.
    ''' </summary>
    Private Sub InitializeSeriesInfo()
        Dim strSeriesList As List(Of String) = Nothing
        Try
            If m_DataSource Is Nothing Then
                Using cr As New CvdbReader(LibraryMain.LibraryDatabasePath)
                    Dim siSeriesList As Dictionary(Of Integer, CvSeries) = cr.GetSeriesList()
                    strSeriesList = New List(Of String)()
                    For Each series As KeyValuePair(Of Integer, CvSeries) In siSeriesList
                        strSeriesList.Add(series.Value.Name)
                    Next
                End Using
            Else

                Dim siSeriesList As List(Of CvSeries) = m_DataSource.GetSeriesList()

                strSeriesList = siSeriesList.Select(Function(series) series.Name).ToList()

            End If

            If strSeriesList IsNot Nothing AndAlso strSeriesList.Count > 0 Then
                Dim seriesCollection As New AutoCompleteStringCollection()
                seriesCollection.AddRange(strSeriesList.ToArray())
                txtSeries.AutoCompleteCustomSource = seriesCollection
            End If

            If m_SourceClk.Series IsNot Nothing Then
                txtSeries.Text = m_SourceClk.Series
            Else
                txtSeries.Text = String.Empty
            End If

        Catch
            txtSeries.Text = If(m_SourceClk.Series, String.Empty)
        End Try

    End Sub

    ''' <summary>
    ''' This helper has no Try of its own, so a reader or parsing failure propagates to Load's outer
    ''' catch.
    ''' </summary>
    Private Sub InitializeTagInfo()
        Dim strTagList As List(Of String) = Nothing
        If m_DataSource Is Nothing Then
            Using crc As New CvdbCollectionReader(LibraryMain.LibraryDatabasePath)
                Dim tagList As Dictionary(Of Integer, CvTag) = Nothing
                Dim emptyTagList As List(Of Integer) = Nothing
                Dim lostTagMapList As List(Of Integer) = Nothing
                crc.GetLibraryRecordTagList(tagList, emptyTagList, lostTagMapList)
                ' Tags with empty names are dropped, and the rest are sorted by name and then ID
                ' before only the names are kept. The data source branch below neither filters nor
                ' sorts.
                strTagList = (From tag As CvTag In tagList.Values Where Not String.IsNullOrEmpty(tag.Name) Order By tag.Name, tag.ID Select tag.Name).ToList()
            End Using
        Else

            Dim dataSourceTags As List(Of CvTag) = m_DataSource.GetTagList()

            strTagList = dataSourceTags.Select(Function(tag) tag.Name).ToList()

        End If

        ' Adds a single-space entry when it is absent, so the list always has at least one item
        ' and the count check below always passes.
        If Not strTagList.Contains(" ") Then
            strTagList.Add(" ")
        End If

        If strTagList.Count > 0 Then
            Dim tags As New AutoCompleteStringCollection()
            tags.AddRange(strTagList.ToArray())
            txtTags.AutoCompleteCustomSource = tags
        End If

        ' A blank Tags string starts an empty working list. Otherwise each parsed tag gets a list
        ' view item that carries the same CvTag object.
        If Not String.IsNullOrWhiteSpace(m_SourceClk.Tags) Then
            'Initialize the tag information from the clk file
            m_TagList = Me.ParseXmlTagInfo(m_SourceClk.Tags)
            For Each tag As CvTag In m_TagList
                Dim item As New ListViewItem()
                item.Text = tag.Name
                item.Tag = tag
                lvCntTags.Items.Add(item)
            Next
        Else
            m_TagList = New List(Of CvTag)()
        End If
    End Sub

#End Region

#Region "parse Xml for User control"

    ''' <summary>
    ''' Splits the tag string on semicolons, and no XML is parsed. Only the whole string is trimmed,
    ''' so "news; sport" yields "news" and " sport", and a trailing semicolon yields an empty last
    ''' tag. Blank input returns an empty list, and after an exception the tags parsed so far are
    ''' returned.
    ''' </summary>
    Private Function ParseXmlTagInfo(ByVal tagString As String) As List(Of CvTag)

        Dim tagList As List(Of CvTag) = Nothing
        Try
            tagList = New List(Of CvTag)
            If Not String.IsNullOrWhiteSpace(tagString) Then
                Dim tagValue As String = tagString.Trim()
                If Not String.IsNullOrEmpty(tagValue) Then
                    'Split by ";"
                    Dim splitTags As String() = tagValue.Split(";"c)
                    For Each t As String In splitTags
                        Dim tag As New CvTag With {.Name = t}
                        tagList.Add(tag)
                    Next
                End If
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{1076D536-A0A1-4CC5-8C36-5C3471ED71CD}")
        End Try
        Return tagList

    End Function

    ''' <summary>
    ''' Joins tag names with semicolons and trims the trailing separators, so "news" and "sport"
    ''' give "news;sport", and an empty list gives an empty string. TrimEnd removes every trailing
    ''' semicolon, including any at the end of the last name.
    ''' </summary>
    Private Function GenerateXmlTagInfo() As String

        Dim result As String = String.Empty
        Try
            If m_TagList IsNot Nothing AndAlso m_TagList.Count > 0 Then
                For Each tag As CvTag In m_TagList
                    result &= tag.Name & ";"
                Next
                result = result.TrimEnd(";"c)
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{6BB68F83-0F09-4526-AE38-EF9EF1439D50}")
        End Try
        Return result

    End Function

#End Region

#Region " UI Control "
    ''' <summary>
    ''' Accepts several comma-separated tags at once, trims each, and skips empties and
    ''' case-insensitive duplicates. With "News" already present, "Sport, news ,sport" adds only
    ''' "Sport", because the last "sport" matches the new entry. Returns False only for blank input
    ''' or an outer failure, and True even when nothing new was added.
    ''' </summary>
    Private Function AddTagWithoutSave() As Boolean
        Dim addSuccess As Boolean
        Dim strTag As String = String.Empty
        Try
            strTag = txtTags.Text
            strTag = strTag.Trim
            If strTag.Length = 0 Then
                Return False
            End If
            Dim splitTags As String() = strTag.Split(","c)
            For Each tagText As String In splitTags
                Dim cntTagValue As String = tagText.Trim()
                Try
                    'check the new tag doesn't already exist
                    If cntTagValue.Length > 0 Then
                        ' String.Compare with ignoreCase True compares in the current culture.
                        Dim filteredTags As CvTag = m_TagList.FirstOrDefault(Function(t) String.Compare(cntTagValue, t.Name, True) = 0)

                        If filteredTags Is Nothing Then
                            Dim newTag As CvTag = New CvTag With {.Name = cntTagValue}
                            m_TagList.Add(newTag)

                            Dim item As New ListViewItem
                            item.Text = newTag.Name
                            item.Tag = newTag
                            lvCntTags.Items.Add(item)
                        End If
                    End If
                Catch exThread As System.Threading.ThreadAbortException
                    Throw exThread
                Catch ex As Exception
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{9DCF9176-3B95-45B3-9A15-9E451B33F93B}")
                End Try
            Next
            'Set the cursor back to the tags text box
            txtTags.Text = String.Empty
            ' The box is cleared and refocused so the next tag can be typed straight away.
            txtTags.Focus()

            addSuccess = True
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{0480FA11-9D27-4653-886E-E387E31ED344}")
            addSuccess = False
        End Try
        Return addSuccess
    End Function

    ''' <summary>
    ''' Returns True only when at least one item was selected, and False for an empty selection or
    ''' an outer failure. A failure on one item is logged, and the loop moves on to the rest.
    ''' </summary>
    Private Function RemoveTagWithoutSave() As Boolean
        Dim removeSuccess As Boolean
        Dim selectedItems As ListView.SelectedListViewItemCollection = Nothing
        Try
            selectedItems = lvCntTags.SelectedItems
            If selectedItems IsNot Nothing AndAlso selectedItems.Count > 0 Then
                For Each slectedItem In selectedItems
                    Dim selectedTag As ListViewItem = Nothing
                    Try
                        selectedTag = DirectCast(slectedItem, ListViewItem)
                        If (selectedTag.Tag IsNot Nothing) AndAlso (TypeOf (selectedTag.Tag) Is CvTag) Then
                            ' The item's Tag is the same CvTag object added to m_TagList by
                            ' InitializeTagInfo or AddTagWithoutSave, so List.Remove finds it
                            ' through Equals.
                            Me.m_TagList.Remove(DirectCast(selectedTag.Tag, CvTag))
                        End If
                        selectedTag.Remove()
                    Catch exThread As System.Threading.ThreadAbortException
                        Throw exThread
                    Catch ex As Exception
                        Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{D6B6D2B5-D2BC-4A07-9E2B-D4CDDE34C461}")
                    End Try
                Next
                removeSuccess = True
            End If
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{414AC695-F992-44A9-A68E-16F94A5473FF}")
            removeSuccess = False
        End Try
        Return removeSuccess
    End Function

#End Region

#Region " Image Loading Function "

    ''' <summary>
    ''' CoverImage is a path relative to the folder of the record's BaseUrl. The file is copied to a
    ''' temporary file first and loaded from there, because Image.FromFile keeps its source file
    ''' locked while the image lives. A missing record, an empty CoverImage or a missing file
    ''' returns Nothing silently, and any other failure shows a message and returns Nothing.
    ''' </summary>
    Private Function GetImageFromPackage() As Image
        Dim coverImage As Image = Nothing
        Try
            If m_SourceClk Is Nothing OrElse String.IsNullOrEmpty(m_SourceClk.CoverImage) Then
                Return Nothing
            End If

            Dim imageFilePathOriginal As String = Path.Combine(Path.GetDirectoryName(m_SourceClk.BaseUrl), m_SourceClk.CoverImage)
            Dim imageFilePathNew As String = String.Empty
            If Not File.Exists(imageFilePathOriginal) Then
                Return Nothing
            End If

            If (m_CtrlTmpFile Is Nothing) Then
                m_CtrlTmpFile = New CvTempFileController
            End If

            imageFilePathNew = Me.m_CtrlTmpFile.GetTempFile(Path.GetExtension(imageFilePathOriginal), True)

            File.Copy(imageFilePathOriginal, imageFilePathNew)

            coverImage = Image.FromFile(imageFilePathNew)

        Catch ex As Exception
            MsgBox(String.Format("The cover image file is not in a valid format, or it is corrupted.{0}" & _
                                     "Please select a new one.{0}{0}" & _
                                     "{1}", vbCrLf, ex.Message), MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{722F421A-1BFF-4F0B-BC1E-ADA9471D9B52}")
        End Try

        Return coverImage
    End Function

    ''' <summary>
    ''' Copies the picked file into a subfolder named after the package file, using a fresh GUID
    ''' name that keeps the original extension. It then stores the relative path in CoverImage. With
    ''' a BaseUrl ending in "show.clk" and a picked "a.JPG", CoverImage becomes "show\" followed by
    ''' 32 uppercase hex digits and ".JPG".
    ''' </summary>
    Private Function SetNewCoverImageToPackage(ByVal newImageFilePath As String) As Boolean
        Dim isSuccess As Boolean
        Try
            If String.IsNullOrEmpty(newImageFilePath) Then
                Return False
            End If

            If Not File.Exists(newImageFilePath) Then
                Return False
            End If

            Dim packageInfoFile As String = m_SourceClk.BaseUrl

            Dim packageDirectory As String = Path.GetDirectoryName(packageInfoFile)
            Dim packageInfoFileName As String = Path.GetFileNameWithoutExtension(packageInfoFile)

            ' Format "N" gives 32 digits with no hyphens, and the result is upper-cased, so
            ' repeated picks never collide with earlier copies.
            Dim newImageName As Object = Guid.NewGuid().ToString("N").ToUpper() & Path.GetExtension(newImageFilePath)
            Dim newImagePath As String = String.Format("{0}\{1}", packageInfoFileName, newImageName)

            Dim newImageNameFileNewFullPath As Object = Path.Combine(packageDirectory, newImagePath)

            ' The subfolder is created first if it does not exist yet.
            Directory.CreateDirectory(Path.GetDirectoryName(CType(newImageNameFileNewFullPath, String)))
            ' The subfolder was created just before, so the copy does not fail on a missing
            ' folder. Overwrite is allowed.
            File.Copy(newImageFilePath, CType(newImageNameFileNewFullPath, String), True)

            m_SourceClk.CoverImage = newImagePath

            isSuccess = True

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{5C66FA2E-1F3D-4B6F-B362-B46DA5E6AB9F}")
            isSuccess = False
        End Try
        Return isSuccess
    End Function

    ''' <summary>
    ''' The form takes ownership of newImage: the previous image is disposed before it is replaced,
    ''' and ReleaseResource disposes the last one.
    ''' </summary>
    Private Sub SetNewCoverImageToUi(ByVal newImage As Image)

        Try
            If (picCoverImage.Image IsNot Nothing) Then
                picCoverImage.Image.Dispose()
            End If
            picCoverImage.Image = Nothing
            picCoverImage.Image = newImage

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{3218E6CB-3F87-4FD7-9938-324C0ECDE7B0}")
        End Try

    End Sub

    ''' <summary>
    ''' Each release step has its own Try, so a failure in one does not skip the others. The preview
    ''' image goes first because it still holds its temporary file open, ahead of disposing the temp
    ''' file controller.
    ''' </summary>
    Private Sub ReleaseResource()

        Try
            If (picCoverImage.Image IsNot Nothing) Then
                picCoverImage.Image.Dispose()
            End If
        Catch ex As Exception
            'Do Nothing
        End Try

        Try
            If (Me.m_CtrlTmpFile IsNot Nothing) Then
                Me.m_CtrlTmpFile.Dispose()
            End If
        Catch ex As Exception
            'Dispose Nothing
        End Try

        Try
            If Not (services Is Nothing) Then
                services.Dispose()
            End If
        Catch
        End Try

    End Sub


#End Region

    ''' <summary>
    ''' A click on the form's background closes the calendar popup.
    ''' </summary>
    Private Sub EditCLKVideoAdvancedForm_MouseDown(sender As Object, e As MouseEventArgs) Handles MyBase.MouseDown
        mncDateBroadcast.Visible = False
    End Sub


    ''' <summary>
    ''' Opens the calendar two pixels below the date box, at the box's left edge.
    ''' </summary>
    Private Sub txtDateBroadcast_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDateBroadcast.Click
        mncDateBroadcast.Visible = True

        Me.mncDateBroadcast.Location = _
        New System.Drawing.Point(Me.txtDateBroadcast.Location.X, Me.txtDateBroadcast.Location.Y + Me.txtDateBroadcast.Height + 2)
    End Sub

    ''' <summary>
    ''' Keeps the calendar open when focus has moved into it, so a date can still be picked with the
    ''' mouse.
    ''' </summary>
    Private Sub txtDateBroadcast_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtDateBroadcast.LostFocus
        If Not mncDateBroadcast.Focused Then
            mncDateBroadcast.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Writes the picked date in the same short format Load uses, which save parses back with
    ''' DateTime.TryParse.
    ''' </summary>
    Private Sub mncDateBroadcast_DateSelected(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles mncDateBroadcast.DateSelected
        txtDateBroadcast.Text = Me.mncDateBroadcast.SelectionRange.Start.ToShortDateString()
        Me.mncDateBroadcast.Visible = False
    End Sub

End Class
