' Lets the user create or edit one library record (video, audio, image collection, learning object
' or podcast episode) held in a ClkPackage, showing only the fields that suit its object type. A
' caller builds the form with the new-record or the edit constructor, may call
' SetEditFormAttributes to choose the type, then shows it. Load reads the show flags to stack the
' visible rows, fills the combos and autocomplete lists, and when editing copies the package's
' values into the controls. Save validates the input, copies the controls back into the package
' through UpdateClkPackageTexInfoWithUi and writes it with a CvdbWriter, using the
' DirectLibraryDataSource from the service container when there is one and the database file
' directly otherwise. The package, the cover image, the temp-file controller and the container are
' released when the form closes.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Extensions
Imports ElvaRia.Upload.Components.Interfaces
Imports FenviNor
Imports System.Threading
Imports ElvaRia

Partial Friend Class EditVideoAdvancedForm
    Inherits System.Windows.Forms.Form
    Implements IServiceProvider

    ''' <summary>
    ''' Created in the private constructor with the caller's provider as its parent; GetService
    ''' answers from it and ReleaseResource disposes it when the form closes.
    ''' </summary>
    Private services As System.ComponentModel.Design.ServiceContainer

    ''' <summary>
    ''' Set only by AddMovie, once the written package has a positive ID; HasAdded hands it out as
    ''' text.
    ''' </summary>
    Private blRecordAdded As Boolean = False 'to determine whether this form is called and new movie is added
    Private blRecordExists As Boolean = True

    ''' <summary>
    ''' True only after the edit constructor has run. Load, btnSave_Click and
    ''' TryToHidebtnSwitchAudienceMode branch on it to choose between filling controls from the
    ''' stored record or starting blank, and between updating and adding.
    ''' </summary>
    Private blIsEditing As Boolean = False

    ''' <summary>
    ''' Show flags read once by Load to decide which rows are positioned and which are hidden.
    ''' SetEditFormAttributes sets them per object type, so any type other than the default video
    ''' layout must be chosen before the form loads.
    ''' </summary>
    Private showTitle As Boolean = True
    Private showSeries As Boolean = True
    Private showDuration As Boolean = True
    Private showYear As Boolean = True
    Private showAudience As Boolean = True
    Private showRating As Boolean = True
    Private showIdentifier As Boolean = True
    Private showProducer As Boolean = True
    Private _showPublisher As Boolean = True
    Private _showBroadcastDate As Boolean = True
    Private showDistributor As Boolean = True
    Private showCoverImage As Boolean = True
    Private showDescription As Boolean = True
    Private showSource As Boolean = True
    Private showScreenrightsNotice As Boolean = True
    Private showPasswordProtect As Boolean = True
    Private showExportable As Boolean = True

    ''' <summary>
    ''' Category found by SetCategoryDetails; it is kept even when its ID is not positive, and while
    ''' it is not Nothing its PermissionValue is copied into the package on save.
    ''' </summary>
    Private category As CvCategory
    ''' <summary>
    ''' Defaults to video and changes only in SetEditFormAttributes; it picks the window title for
    ''' new records, the wording of the rating prompt, the podcast source overlay and the package
    ''' type written on save.
    ''' </summary>
    Private intObjectType As Integer = ClkPackage.ObjectType.Video
    ''' <summary>
    ''' Caption for the details group box, applied at the start of the layout in Load.
    ''' </summary>
    Private strGrbTitle As String = "Video Details"
    ''' <summary>
    ''' Folder of the library database with a trailing backslash. Only its drive root is used, to
    ''' reset the process's current directory after the file dialog and after an edit is saved.
    ''' </summary>
    Private cntExePath As String = System.IO.Path.GetDirectoryName(LibraryMain.LibraryDatabasePath) & "\"

    ''' <summary>
    ''' The record being built or edited. Every control is filled from and copied back into this one
    ''' object, and it is disposed when the form closes.
    ''' </summary>
    Private clkPkg As FenviNor.ClkPackage
    ''' <summary>
    ''' Created on first use by the cover-image helpers and shared by every temp copy they make;
    ''' disposed when the form closes.
    ''' </summary>
    Private ctrlTmpFile As FenviNor.CvTempFileController

    ''' <summary>
    ''' May be Nothing. Each read and write in this class then falls back to CvdbReader or
    ''' CvdbWriter working on the database file.
    ''' </summary>
    Private datasource As ElvaRia.Data.Local.DirectLibraryDataSource

    ''' <summary>
    ''' The package ID as text; after an add, a positive ID is what AddMovie took as proof that the
    ''' record was written.
    ''' </summary>
    Public ReadOnly Property Ident() As String
        Get
            Return CStr(clkPkg.ID)
        End Get
    End Property

    Public ReadOnly Property Title() As String
        Get
            Return clkPkg.Title
        End Get
    End Property

    ''' <summary>
    ''' Gives the flag as the text "True" or "False" rather than as a Boolean.
    ''' </summary>
    Public ReadOnly Property HasAdded() As String
        Get
            Return CStr(blRecordAdded)
        End Get
    End Property
    'if the record is added, then after the form is closed, it will return 'true'

    Public ReadOnly Property DoesExist() As Boolean
        Get
            Return blRecordExists
        End Get
    End Property

    ''' <summary>
    ''' Every public constructor runs this first. The data source is looked up once here and may be
    ''' Nothing; the load and save code check for that.
    ''' </summary>
    Private Sub New(ByVal parentProvider As IServiceProvider)
        InitializeComponent()
        ' A ServiceContainer with a parent hands requests for types it does not hold to that
        ' parent, so the data source looked up below comes from the caller's provider.
        Me.services = New System.ComponentModel.Design.ServiceContainer(parentProvider)

        category = Nothing
        ' A blank package for the new-record path; the edit constructor reads the stored record
        ' into this same instance.
        clkPkg = New FenviNor.ClkPackage()
        ctrlTmpFile = Nothing

        Me.datasource = Me.GetService(Of ElvaRia.Data.Local.DirectLibraryDataSource)()
    End Sub

    ''' <summary>
    ''' New-record constructor. The package gets the category's ID and object only when the lookup
    ''' finds a category with a positive ID.
    ''' </summary>
    Public Sub New(ByVal categoryId As Integer, ByVal parentProvider As IServiceProvider)
        Me.New(parentProvider)

        blIsEditing = False

        SetCategoryDetails(categoryId)
    End Sub

    ''' <summary>
    ''' Edit constructor. Chaining to the new-record constructor applies the passed category to the
    ''' package before the stored record is read into it.
    ''' </summary>
    Public Sub New(ByVal recordID As Integer, ByVal categoryID As Integer, ByVal parentProvider As IServiceProvider)
        Me.New(categoryID, parentProvider)

        blIsEditing = True

        ' Without a data source the record is read from the database file and the data folder;
        ' otherwise it comes from the data source.
        If (Me.datasource Is Nothing) Then
            clkPkg.ReadLibraryRecord(recordID, LibraryMain.LibraryDatabasePath, LibraryMain.DataPath)
        Else
            clkPkg.ReadLibraryRecord(recordID, Me.datasource)
        End If

        ' A caller that passes no category (zero or less) gets the record's own category instead,
        ' so the permission value copied on save comes from that category.
        If (categoryID <= 0 AndAlso clkPkg.CategoryID > 0) Then
            SetCategoryDetails(clkPkg.CategoryID)
        End If

        ' Records with LicensedByElvaRia set keep their item code read-only.
        If clkPkg.LicensedByElvaRia Then
            txtItemCode.ReadOnly = True
        End If

    End Sub

    ''' <summary>
    ''' Runs once when the form first loads. It reads the show flags and the object type, so
    ''' SetEditFormAttributes must already have been called for those to take effect.
    ''' </summary>
    Private Sub EditVideoForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim arrCntProducer As List(Of String) = Nothing
        Dim arrCntPublisher As List(Of String) = Nothing
        Dim arrCntDistributor As List(Of String) = Nothing
        Dim arrCntSource As List(Of String) = Nothing

        Try
            ' Caps the calendar popup at today; text typed into the date box is checked only by
            ' TryParse on save, so a later date can still be typed in.
            mncDateBroadcast.MaxDate = Date.Today

            ' Suggestions come from the distinct values of four CV_Videos columns, or from the
            ' data source's lists. Any list may be Nothing, which each autocomplete step below
            ' checks before use.
            If (Me.datasource Is Nothing) Then
                Using c As New CvdbReader(LibraryMain.LibraryDatabasePath)
                    arrCntProducer = c.GetDistinctColumnContent("CV_Videos", "Producer")
                    arrCntPublisher = c.GetDistinctColumnContent("CV_Videos", "Publisher")
                    arrCntDistributor = c.GetDistinctColumnContent("CV_Videos", "Distributor")
                    arrCntSource = c.GetDistinctColumnContent("CV_Videos", "Source")
                End Using
            Else
                arrCntProducer = Me.datasource.GetProducerList()
                arrCntPublisher = Me.datasource.GetPublisherList()
                arrCntDistributor = Me.datasource.GetDistributorList()
                arrCntSource = Me.datasource.GetSourceList()
            End If


            ' Rows are stacked downward from 24: each visible row takes the current position and
            ' moves it on by 24, the cover image by 80 and the warning label by 20, while a hidden
            ' row takes no space. With the video flags title sits at 24, broadcast date at 240,
            ' distributor at 264, cover image at 288, source at 368, the password row at 416, the
            ' warning at 440 and exportable at 460; the audio flags skip the broadcast date, so
            ' distributor moves up to 240.
            grpRecordDetails.Text = strGrbTitle
            Dim PosRemember As Integer = 24
            'Title
            If showTitle Then
                lblRecordTitle.Location = New Point(lblRecordTitle.Location.X, PosRemember)
                txtRecordTitle.Location = New Point(txtRecordTitle.Location.X, PosRemember)
                PosRemember += 24
            Else
                lblRecordTitle.Visible = False
                txtRecordTitle.Visible = False
            End If

            'Series
            If showSeries Then
                lblSeries.Location = New Point(lblSeries.Location.X, PosRemember)
                txtSeries.Location = New Point(txtSeries.Location.X, PosRemember)
                PosRemember += 24
            Else
                lblSeries.Visible = False
                txtSeries.Visible = False
            End If

            'Duration
            If showDuration Then
                lblDuration.Location = New Point(lblDuration.Location.X, PosRemember)
                txtDuration.Location = New Point(txtDuration.Location.X, PosRemember)
                PosRemember += 24
            Else
                lblDuration.Visible = False
                txtDuration.Visible = False
            End If

            'Year
            If showYear Then
                lblProdYear.Location = New Point(lblProdYear.Location.X, PosRemember)
                txtProdYear.Location = New Point(txtProdYear.Location.X, PosRemember)
                PosRemember += 24
            Else
                lblProdYear.Visible = False
                txtProdYear.Visible = False
            End If

            'Audience
            If showAudience Then
                lblAudience.Location = New Point(lblAudience.Location.X, PosRemember)
                txtAudience.Location = New Point(txtAudience.Location.X, PosRemember)
                ' The text box, the range panel and the switch button share one row;
                ' btnSwitchAudienceMode_Click decides which of the first two is visible.
                pnlAudience.Location = New Point(pnlAudience.Location.X, PosRemember)
                btnSwitchAudienceMode.Location = New Point(btnSwitchAudienceMode.Location.X, PosRemember)
                ' From and To get separate level lists, one per range position. The items are the
                ' Level objects themselves, so the edit path selects a range by assigning those
                ' objects.
                Dim lstLevel As List(Of ElvaRia.Level) = ElvaRia.Resources.GetAudienceLevelInfo(ElvaRia.Level.RangePosition.First)
                Me.cmbAudienceFrom.Items.Clear()
                For Each rowd As ElvaRia.Level In lstLevel
                    Me.cmbAudienceFrom.Items.Add(rowd)
                Next

                lstLevel = ElvaRia.Resources.GetAudienceLevelInfo(ElvaRia.Level.RangePosition.Second)
                Me.cmbAudienceTo.Items.Clear()
                For Each rowd As ElvaRia.Level In lstLevel
                    Me.cmbAudienceTo.Items.Add(rowd)
                Next

                PosRemember += 24
            Else
                lblAudience.Visible = False
                txtAudience.Visible = False
                pnlAudience.Visible = False
                btnSwitchAudienceMode.Visible = False
            End If

            'Rating
            If showRating Then
                lblRating.Location = New Point(lblRating.Location.X, PosRemember)
                cmbRating.Location = New Point(cmbRating.Location.X, PosRemember)
                ' Each rating is copied into a new Rating before it is added; a Nothing list
                ' leaves the combo empty. Item positions matter, because the edit path selects the
                ' rating by its ID minus one.
                Dim arrRating As System.Collections.Generic.List(Of ElvaRia.Rating) = ElvaRia.Resources.GetRatingsInfo()
                If (Not arrRating Is Nothing) Then
                    For Each eachArr As ElvaRia.Rating In arrRating
                        Me.cmbRating.Items.Add(New ElvaRia.Rating(eachArr.ID, eachArr.Title, eachArr.Description))
                    Next
                End If
                Me.cmbRating.DisplayMember = "Title"
                Me.cmbRating.ValueMember = "ID"
                PosRemember += 24
            Else
                lblRating.Visible = False
                cmbRating.Visible = False
            End If

            'Identifier  
            If showIdentifier Then
                lblIdentifier.Location = New Point(lblIdentifier.Location.X, PosRemember)
                txtItemCode.Location = New Point(txtItemCode.Location.X, PosRemember)
                PosRemember += 24
            Else
                lblIdentifier.Visible = False
                txtItemCode.Visible = False
            End If

            'Producer  
            If showProducer Then
                lblProducer.Location = New Point(lblProducer.Location.X, PosRemember)
                txtProducer.Location = New Point(txtProducer.Location.X, PosRemember)
                PosRemember += 24
                ' An empty or missing list leaves the producer box without suggestions; a failure
                ' while building them is logged and only the suggestions are lost, while a thread
                ' abort is passed on.
                If Not arrCntProducer Is Nothing Then
                    If arrCntProducer.Count > 0 Then
                        Try
                            Dim acscProducer As New AutoCompleteStringCollection()
                            acscProducer.AddRange(arrCntProducer.ToArray())
                            txtProducer.AutoCompleteCustomSource = acscProducer
                        Catch ex As ThreadAbortException
                            Throw ex
                        Catch ex As Exception
                            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{66E045C4-5EEC-4F2A-A0F0-BDFEF218A241}")
                        End Try
                    End If
                End If
            Else
                lblProducer.Visible = False
                txtProducer.Visible = False
            End If

            'Publisher  
            If _showPublisher Then
                lblPublisher.Location = New Point(lblPublisher.Location.X, PosRemember)
                txtPublisher.Location = New Point(txtPublisher.Location.X, PosRemember)
                PosRemember += 24

                Try
                    If Not arrCntPublisher Is Nothing Then
                        If arrCntPublisher.Count > 0 Then

                            Dim acscPublisher As New AutoCompleteStringCollection()
                            acscPublisher.AddRange(arrCntPublisher.ToArray())
                            txtPublisher.AutoCompleteCustomSource = acscPublisher

                        End If
                    End If
                Catch ex As Exception
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{AA1E5DB5-63F4-4FB2-87E1-1C77E205965D}")
                End Try
            Else
                lblPublisher.Visible = False
                txtPublisher.Visible = False
            End If

            'Broadcast Date
            If _showBroadcastDate Then
                lblDateBroadcast.Location = New Point(lblDateBroadcast.Location.X, PosRemember)
                txtDateBroadcast.Location = New Point(txtDateBroadcast.Location.X, PosRemember)
                PosRemember += 24
            Else
                lblDateBroadcast.Visible = False
                txtDateBroadcast.Visible = False
            End If

            'Distributor    
            If showDistributor Then
                lblDistributor.Location = New Point(lblDistributor.Location.X, PosRemember)
                txtDistributor.Location = New Point(txtDistributor.Location.X, PosRemember)
                PosRemember += 24

                Try
                    If Not arrCntDistributor Is Nothing Then
                        If arrCntDistributor.Count > 0 Then

                            Dim acscDistributor As New AutoCompleteStringCollection()
                            acscDistributor.AddRange(arrCntDistributor.ToArray())
                            txtDistributor.AutoCompleteCustomSource = acscDistributor

                        End If
                    End If
                Catch ex As Exception
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{8C51678E-511C-4685-B6E3-3A9B28E0119F}")
                End Try
            Else
                lblDistributor.Visible = False
                txtDistributor.Visible = False
            End If

            'Image thumbman 
            If showCoverImage Then
                lblCoverImage.Location = New Point(lblCoverImage.Location.X, PosRemember)
                picCoverImage.Location = New Point(picCoverImage.Location.X, PosRemember)
                ' The two buttons sit 8 and 40 pixels below the top of the image row, which
                ' reserves 80 pixels instead of the usual 24.
                btnBrowseCoverImage.Location = New Point(btnBrowseCoverImage.Location.X, PosRemember + 8)
                btnRemoveCoverImage.Location = New Point(btnRemoveCoverImage.Location.X, PosRemember + 40)
                PosRemember += 80
            Else
                lblCoverImage.Visible = False
                picCoverImage.Visible = False
                btnBrowseCoverImage.Visible = False
                btnRemoveCoverImage.Visible = False
            End If

            'Source 
            If showSource Then
                lblSource.Location = New Point(lblSource.Location.X, PosRemember)
                txtSource.Location = New Point(txtSource.Location.X, PosRemember)
                PosRemember += 24

                Try
                    If Not arrCntSource Is Nothing Then
                        If arrCntSource.Count > 0 Then

                            Dim acscSource As New AutoCompleteStringCollection()
                            acscSource.AddRange(arrCntSource.ToArray())
                            txtSource.AutoCompleteCustomSource = acscSource

                        End If
                    End If
                Catch ex As Exception
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{BB0A7454-E638-45AB-8C2C-E232712A14B8}")
                End Try
            Else
                lblSource.Visible = False
                txtSource.Visible = False
            End If

            'Screenrights Notice
            If showScreenrightsNotice Then
                chkScreenrights.Location = New Point(chkScreenrights.Location.X, PosRemember)
                PosRemember += 24
            Else
                chkScreenrights.Visible = False
            End If

            'Protected Key 
            If showPasswordProtect Then
                chkProtectedKey.Location = New Point(chkProtectedKey.Location.X, PosRemember)
                txtProtectedKey.Location = New Point(txtProtectedKey.Location.X, PosRemember)
                PosRemember += 24
            Else
                chkProtectedKey.Visible = False
                txtProtectedKey.Visible = False
            End If

            ' The warning label is placed whatever the flags say and always takes 20 pixels.
            lblWarningMsg.Location = New Point(lblWarningMsg.Location.X, PosRemember)
            PosRemember += 20

            'Exportable
            If showExportable Then
                chkExportable.Location = New Point(chkExportable.Location.X, PosRemember)
                PosRemember += 24
            Else
                chkExportable.Visible = False
            End If

            'Description
            If Not showDescription Then
                lblDescription.Visible = False
                txtDescription.Visible = False
            End If

            'pre-assign value to control
            InitializeSeriesInfo()
            InitializeTagInfo()

            ' Only visible fields are filled from the package; hidden controls keep their designer
            ' contents, which UpdateClkPackageTexInfoWithUi copies back on save.
            If Me.blIsEditing Then
                Try
                    If Me.showTitle Then
                        txtRecordTitle.Text = clkPkg.Title
                    End If

                    If showDuration Then
                        txtDuration.Text = clkPkg.Duration
                    End If

                    If showYear Then
                        txtProdYear.Text = clkPkg.Year
                    End If

                    If showAudience Then
                        ' The stored audience value is turned back into levels; two or more mean a
                        ' from/to range, which is selected before the switch button is clicked to
                        ' change modes. Without a range, an empty grade also clicks the switch,
                        ' while a stored grade is left in the text box.
                        Dim ranges As List(Of ElvaRia.Level) = ElvaRia.Resources.GetAudienceRange(clkPkg.IntendedAudienceValue)
                        If ranges.Count >= 2 Then
                            Me.cmbAudienceFrom.SelectedItem = ranges(0)
                            Me.cmbAudienceTo.SelectedItem = ranges(1)
                            btnSwitchAudienceMode.PerformClick()
                        Else
                            If String.IsNullOrEmpty(clkPkg.GradeLevel) Then
                                btnSwitchAudienceMode.PerformClick()
                            Else
                                txtAudience.Text = clkPkg.GradeLevel
                            End If
                        End If
                    End If

                    If showRating Then
                        Try
                            If clkPkg.AudienceRatingID > 0 Then
                                ' Selection is by position: rating ID 1 picks index 0 and ID 3
                                ' picks index 2, so the combo must hold the ratings in ID order
                                ' from 1. An ID past the end throws, and the catch only writes the
                                ' message to the console.
                                Me.cmbRating.SelectedIndex = clkPkg.AudienceRatingID - 1
                            End If
                        Catch ex As Exception
                            System.Console.WriteLine(ex.Message)
                        End Try
                    End If

                    If showIdentifier Then
                        txtItemCode.Text = clkPkg.Identifier
                    End If

                    If showProducer Then
                        txtProducer.Text = clkPkg.Producer
                    End If

                    If _showPublisher Then
                        txtPublisher.Text = clkPkg.Publisher
                    End If

                    If _showBroadcastDate Then
                        ' No value, Date.MinValue and any date in the year 1899 all show as an
                        ' empty box; other dates use the current culture's short date format.
                        If (Not clkPkg.DateBroadcast.HasValue) Then
                            txtDateBroadcast.Text = String.Empty
                        ElseIf clkPkg.DateBroadcast.Value = Date.MinValue Then
                            txtDateBroadcast.Text = String.Empty
                        ElseIf clkPkg.DateBroadcast.Value.Year = 1899 Then
                            txtDateBroadcast.Text = String.Empty
                        Else
                            txtDateBroadcast.Text = clkPkg.DateBroadcast.Value.ToShortDateString()
                        End If
                    End If

                    If showDistributor Then
                        txtDistributor.Text = clkPkg.Distributor
                    End If

                    If showCoverImage Then
                        Dim coverImage As Image = GetImageFromPackage()
                        SetNewCoverImageToUi(coverImage)
                    End If

                    If showDescription Then
                        Dim description As String = Nothing

                        ' FormatLineBreak is applied here and again on save, so the text box and
                        ' the package go through the same line-break handling.
                        If String.IsNullOrEmpty(clkPkg.Description) Then
                            description = String.Empty
                        Else
                            description = clkPkg.Description.FormatLineBreak
                        End If

                        txtDescription.Text = description
                    End If

                    If showSource Then
                        txtSource.Text = clkPkg.Source
                        ' For podcast episodes a read-only copy of the source box is laid over it,
                        ' so the URL shows but cannot be edited; save still reads txtSource
                        ' underneath, which keeps the stored text. This happens only when editing.
                        If Me.intObjectType = ClkPackage.ObjectType.PodcastEpisodes Then
                            Dim tmpPodcastTxtBox As New TextBox

                            grpRecordDetails.Controls.Add(tmpPodcastTxtBox)
                            tmpPodcastTxtBox.Text = txtSource.Text
                            tmpPodcastTxtBox.Location = txtSource.Location
                            tmpPodcastTxtBox.Size = txtSource.Size
                            tmpPodcastTxtBox.ReadOnly = True
                            tmpPodcastTxtBox.BringToFront()
                            tmpPodcastTxtBox.Show()
                        End If
                    End If

                    If showScreenrightsNotice Then
                        ' Only the value 1 ticks the box; any other stored value leaves the
                        ' designer's state. ProtectedValue below follows the same rule.
                        If clkPkg.Attributes = 1 Then
                            chkScreenrights.Checked = True
                        End If
                    End If

                    If showPasswordProtect Then
                        If clkPkg.ProtectedValue = 1 Then
                            chkProtectedKey.Checked = True
                        End If
                        txtProtectedKey.Text = clkPkg.ProtectedKey
                    End If
                    If showExportable Then
                        chkExportable.Checked = clkPkg.IsExportable
                    End If

                    ' Edited records always get a title built from the record title, whatever the
                    ' object type.
                    Me.Text = "ElvaRia - " & clkPkg.Title

                Catch ex As Exception
                    MsgBox(ex.ToString, MsgBoxStyle.Exclamation, "ElvaRia")
                End Try
            Else
                ' Podcasts and unlisted numbers keep the window text from the form's resources.
                Select Case intObjectType
                    Case ClkPackage.ObjectType.Video
                        Me.Text = "ElvaRia - New Video"
                    Case ClkPackage.ObjectType.Audio
                        Me.Text = "ElvaRia - New Audio"
                    Case ClkPackage.ObjectType.ImageCollection
                        Me.Text = "ElvaRia - New Image Collection"
                    Case ClkPackage.ObjectType.LearningObject
                        Me.Text = "ElvaRia - New Learning Object"
                End Select

                ' New records start exportable and with the notice ticked even when those boxes
                ' are hidden, and save copies the hidden boxes too, so such records are written
                ' with both set.
                chkExportable.Checked = True
                chkScreenrights.Checked = True

                ' New records click the switch once, as an edit does when it has neither a stored
                ' range nor a grade.
                btnSwitchAudienceMode.PerformClick()
            End If

            ' Runs after both branches; the switch button stays only when an edited record has a
            ' grade text and no audience value.
            Me.TryToHidebtnSwitchAudienceMode()

        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            ' Any other failure is logged and ends Load, so rows after the failing step keep their
            ' designer positions and later values stay unfilled.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{321C9A12-08BE-46F3-B251-94E0FB8DE39F}")
        End Try
    End Sub

    ''' <summary>
    ''' Enter in the tags box adds the typed tags, Enter in the description box is left to that box,
    ''' and Enter anywhere else presses Save. txtTags_KeyDown also adds tags on Enter; whichever
    ''' call runs second finds the box already cleared and adds nothing.
    ''' </summary>
    Private Sub EditVideoAdvancedForm_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        Try
            If (e.KeyChar = Chr(13)) Then
                If (Me.txtTags.Focused) Then
                    Me.AddTagWithoutSave()
                ElseIf (Not Me.txtDescription.Focused) Then
                    Me.btnSave.PerformClick()
                End If
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{64997293-5E2A-479C-A2F5-6D0F8769CA83}")
        End Try
    End Sub

    Private Sub EditVideoAdvancedForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Both Cancel and a successful save close the form, so this release runs on every way out.
        Me.ReleaseResource()
    End Sub

    Private Sub pnlAudience_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlAudience.SizeChanged
        Try
            ' Splits the width left after the dash evenly between the two combos. A 200-pixel
            ' panel with a 10-pixel dash leaves 190: From spans 0 to 95, the dash 95 to 105 and To
            ' 105 to 200.
            Dim intWidthRemain As Integer = Me.pnlAudience.Width - Me.lblAudienceDash.Width
            Me.cmbAudienceFrom.Left = 0
            Me.cmbAudienceFrom.Width = CInt(intWidthRemain / 2)
            Me.lblAudienceDash.Left = Me.cmbAudienceFrom.Right
            Me.cmbAudienceTo.Left = Me.lblAudienceDash.Right
            Me.cmbAudienceTo.Width = CInt(intWidthRemain / 2)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{01C30358-46AC-4919-BFCE-1709675D90F7}")
        End Try
    End Sub

    ''' <summary>
    ''' Shows one of the two audience inputs and hides the other; TabStop follows visibility so
    ''' tabbing skips the hidden one.
    ''' </summary>
    Private Sub btnSwitchAudienceMode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSwitchAudienceMode.Click
        If (Not Me.txtAudience.Visible) Then
            Me.txtAudience.Visible = True
            Me.txtAudience.TabStop = True

            Me.pnlAudience.Visible = False
            Me.pnlAudience.TabStop = False
        Else
            Me.pnlAudience.Visible = True
            Me.pnlAudience.TabStop = True

            Me.txtAudience.Visible = False
            Me.txtAudience.TabStop = False
        End If
    End Sub

    Private Sub cmbAudienceFrom_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAudienceFrom.SelectedIndexChanged
        ' Keeps From no later than To: with From moved to index 3 while To is at 1, To jumps to 3.
        ' Setting To raises its own handler, which then finds nothing to change.
        If (Me.cmbAudienceFrom.SelectedIndex > Me.cmbAudienceTo.SelectedIndex) Then
            Me.cmbAudienceTo.SelectedIndex = Me.cmbAudienceFrom.SelectedIndex
        End If
    End Sub

    Private Sub cmbAudienceTo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbAudienceTo.SelectedIndexChanged
        ' Keeps To no earlier than From and also fills an empty From from To, so choosing only To
        ' sets both; with To moved to 1 while From is at 3, From drops to 1.
        If (Me.cmbAudienceTo.SelectedIndex < Me.cmbAudienceFrom.SelectedIndex OrElse Me.cmbAudienceFrom.SelectedIndex = -1) Then
            Me.cmbAudienceFrom.SelectedIndex = Me.cmbAudienceTo.SelectedIndex
        End If
    End Sub

    Private Sub btnBrowseCoverImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseCoverImage.Click
        Dim ctrlOpenFileDialog As OpenFileDialog = Nothing

        Try
            ctrlOpenFileDialog = New OpenFileDialog()
            ctrlOpenFileDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            ' Only GIF, BMP and JPG files are offered.
            ctrlOpenFileDialog.Filter = "Image Files (*.gif; *.bmp; *.jpg)|*.gif; *.bmp; *.jpg"

            If (ctrlOpenFileDialog.ShowDialog = Windows.Forms.DialogResult.OK) Then
                Me.Cursor = Cursors.WaitCursor

                Try
                    ' The chosen file is copied to a temp file that becomes the package's cover
                    ' path; the picture box then shows a second temp copy, so the loaded image
                    ' holds open neither the user's file nor the package's copy.
                    If (SetNewCoverImageToPackage(ctrlOpenFileDialog.FileName)) Then
                        'copy file to temp, avoid locking file
                        Dim coverImage As Image = GetImageFromPackage()
                        SetNewCoverImageToUi(coverImage)
                    End If
                Catch ex As Exception
                    MsgBox("The selected cover image file is not in a valid format.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                End Try

                ' Resets the process's current directory to the root of the drive holding the
                ' library database, for example C:\ when the database is in C:\Library; an open
                ' file dialog can change the current directory.
                System.IO.Directory.SetCurrentDirectory(System.IO.Path.GetPathRoot(Me.cntExePath))
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{9EEB9251-92A3-4657-BC41-7F070A163F8E}")
        Finally
            ' The cursor is restored and the dialog disposed on every path, including a cancelled
            ' dialog and a failure.
            Me.Cursor = Cursors.Default

            If (Not ctrlOpenFileDialog Is Nothing) Then
                ctrlOpenFileDialog.Dispose()
            End If
        End Try
    End Sub

    Private Sub btnRemoveCoverImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnRemoveCoverImage.Click
        ' Passing Nothing disposes the image shown before and leaves the box empty.
        SetNewCoverImageToUi(Nothing)

        'remove content from package
        If (Not clkPkg.CoverImage Is Nothing) Then
            ' The AttachedFile itself is kept, with its path, extension and size emptied.
            clkPkg.CoverImage.Path = String.Empty
            clkPkg.CoverImage.Extension = String.Empty
            clkPkg.CoverImage.Size = 0
        End If
    End Sub

    Private Sub txtTags_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtTags.KeyDown
        Try
            ' Any failure while adding tags from the keyboard is ignored; the same holds for the
            ' other tag handlers below.
            If (e.KeyCode = Keys.Enter) Then
                AddTagWithoutSave()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnAddTag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddTag.Click
        Try
            Me.AddTagWithoutSave()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub lvCntTags_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvCntTags.KeyDown
        Try
            If (e.KeyCode = Keys.Delete) Then
                Me.RemoveTagWithoutSave()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub ctmiCntTagsRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ctmiCntTagsRemove.Click
        Try
            RemoveTagWithoutSave()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub btnClearnUpTags_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Using ctrlcleantags As New CleanUpTagsForm()
            ctrlcleantags.ShowDialog(Me)
        End Using
    End Sub

    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ' Checks run in order and each failure returns without saving: blank title, then the
        ' rating prompt, then an unparsable broadcast date.
        If (String.IsNullOrEmpty(Me.txtRecordTitle.Text.Trim)) Then
            MsgBox("The video title can not be empty. Please enter a title for this video.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            Exit Sub
        End If

        If (Me.cmbRating.Visible) Then
            ' An empty selection, or the rating with ID 7, counts as not classified. Yes returns
            ' the user to the open rating list without saving; No goes on with the save.
            If (Me.cmbRating.SelectedItem Is Nothing OrElse DirectCast(Me.cmbRating.SelectedItem, ElvaRia.Rating).ID = 7) Then
                Dim message As String = String.Format("The video rating is not classified.{0}Would you like to rate this video?", System.Environment.NewLine)
                If (intObjectType = ClkPackage.ObjectType.Audio) Then
                    message = String.Format("The audio rating is not classified.{0}Would you like to rate this audio?", System.Environment.NewLine)
                End If

                If (System.Windows.Forms.MessageBox.Show(Me, message, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1) = Windows.Forms.DialogResult.Yes) Then
                    Me.cmbRating.Focus()
                    Me.cmbRating.DroppedDown = True
                    Exit Sub
                End If
            End If
        End If

        Dim dateDummy As Date
        ' Blank date text is allowed and saves as no date; any other text must parse under the
        ' current culture.
        If (Not String.IsNullOrWhiteSpace(Me.txtDateBroadcast.Text.Trim) AndAlso Not Date.TryParse(Me.txtDateBroadcast.Text.Trim, dateDummy)) Then
            MsgBox("The broadcast date is not in a valid date format.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            Exit Sub
        End If

        ' The constructor that built the form decides between updating the stored record and
        ' adding a new one.
        If Me.blIsEditing Then
            Editmovie()
        Else
            AddMovie()
        End If

        ' AddMovie and Editmovie catch their own exceptions and show a message, so reaching this
        ' line does not by itself mean the record was written.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' The switch can be hidden for any new record, or when an edited record has a positive
    ''' audience value or no grade text; the function returns whether it was hidden.
    ''' </summary>
    Private Function TryToHidebtnSwitchAudienceMode() As Boolean
        Dim blCanHide As Boolean = False

        If (Not blIsEditing) Then
            blCanHide = True
        ElseIf (Not clkPkg Is Nothing) Then
            If (clkPkg.IntendedAudienceValue > 0) Then
                blCanHide = True
            ElseIf (String.IsNullOrEmpty(clkPkg.GradeLevel)) Then
                blCanHide = True
            End If
        End If

        If (blCanHide) Then
            ' The panel is stretched to the button's right edge, taking over the space the hidden
            ' button leaves.
            Me.pnlAudience.Width = Me.btnSwitchAudienceMode.Right - Me.pnlAudience.Left
            Me.btnSwitchAudienceMode.Visible = False
        End If

        Return blCanHide
    End Function

    ''' <summary>
    ''' Sets the object type, the group caption and the show flags for one object type, and must be
    ''' called before the form loads. An unlisted value changes nothing, leaving the current type
    ''' and flags.
    ''' </summary>
    Public Sub SetEditFormAttributes(ByVal intNewObjectType As Integer)
        Select Case intNewObjectType
            Case ClkPackage.ObjectType.Video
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
            ' Audio matches video except that the broadcast date and the exportable box are
            ' hidden.
            Case ClkPackage.ObjectType.Audio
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
            ' Image collections and learning objects hide duration, rating, cover image, the
            ' notice, broadcast date and exportable; image collections also hide publisher and
            ' distributor.
            Case ClkPackage.ObjectType.ImageCollection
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
            ' This case never assigns showDistributor, so it keeps its current value, True unless
            ' changed earlier. The source label is renamed directly, since InitializeComponent has
            ' already created it.
            Case ClkPackage.ObjectType.PodcastEpisodes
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
                Me.lblSource.Text = "Podcast URL:"
                showExportable = False
        End Select

    End Sub

    ''' <summary>
    ''' Reads the category from the database file or the data source. Only a category with a
    ''' positive ID is written into the package, but the field keeps whatever the lookup returned.
    ''' </summary>
    Private Sub SetCategoryDetails(ByVal categoryId As Integer)
        Try
            If (Me.datasource Is Nothing) Then
                Using reader As New CvdbReader(LibraryMain.LibraryDatabasePath)
                    category = reader.GetCategoryInfo(categoryId, False)
                End Using
            Else
                Me.category = Me.datasource.GetCategoryInfo(Of CvCategory)(categoryId)
            End If

            If (Not category Is Nothing AndAlso category.ID > 0) Then
                clkPkg.CategoryID = category.ID
                clkPkg.Category = category
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Copies every control into the package whether or not it is shown. Series and tags are
    ''' resolved first, so their IDs are set before the writer runs.
    ''' </summary>
    Private Sub UpdateClkPackageTexInfoWithUi()
        Try
            'Title 
            clkPkg.Title = Me.txtRecordTitle.Text

            'Series 
            Me.LoadSeriesDetails(Me.txtSeries.Text)

            'Tags 
            LoadTagDetails()

            'Type  
            'video, audio, image, learning object, podcast
            clkPkg.Package_Type = CType(intObjectType, FenviNor.ClkPackage.ObjectType)

            'Duration  
            clkPkg.Duration = Me.txtDuration.Text

            'Year  
            clkPkg.Year = Me.txtProdYear.Text

            'Producer  
            clkPkg.Producer = Me.txtProducer.Text

            'Identifier   
            clkPkg.Identifier = Me.txtItemCode.Text


            'Distributor     
            clkPkg.Distributor = Me.txtDistributor.Text

            'Description   
            Dim description As String = Nothing

            ' An empty description is stored as an empty string; other text goes through
            ' FormatLineBreak, as in Load.
            If (String.IsNullOrEmpty(Me.txtDescription.Text)) Then
                description = String.Empty
            Else
                description = Me.txtDescription.Text.FormatLineBreak
            End If

            clkPkg.Description = description

            'Audience 
            Try
                If (Not Me.cmbAudienceFrom.SelectedItem Is Nothing) Then
                    Dim rangeStart As ElvaRia.Level = DirectCast(Me.cmbAudienceFrom.SelectedItem, Level)
                    Dim rangeEnd As ElvaRia.Level = DirectCast(Me.cmbAudienceTo.SelectedItem, Level)
                    ' Adds the two levels' AudienceIndex values into one number: indexes 4 and 16
                    ' store 20. Nothing is stored when From is empty, so the previous value stays;
                    ' the combo handlers keep To set whenever From is.
                    clkPkg.IntendedAudienceValue = rangeStart.AudienceIndex + rangeEnd.AudienceIndex
                End If
            Catch ex As Exception
            End Try

            'Rating 
            Try
                If (Not Me.cmbRating.SelectedItem Is Nothing) Then
                    ' An empty rating combo leaves the package's rating as it was.
                    clkPkg.AudienceRatingID = DirectCast(Me.cmbRating.SelectedItem, Rating).ID
                End If
            Catch ex As Exception

            End Try

            'Publisher 
            clkPkg.Publisher = Me.txtPublisher.Text
            Dim dateDummy As Date
            ' Save has already rejected unparsable text, so a failed parse here means the box was
            ' blank and the date is cleared.
            If (Date.TryParse(Me.txtDateBroadcast.Text.Trim, dateDummy)) Then
                clkPkg.DateBroadcast = dateDummy
            Else
                clkPkg.DateBroadcast = Nothing
            End If

            'Source 
            clkPkg.Source = Me.txtSource.Text

            'Audience    
            clkPkg.GradeLevel = Me.txtAudience.Text

            ' The record takes its permission value from the category looked up at construction.
            If (Not Me.category Is Nothing) Then
                clkPkg.PermissionValue = Me.category.PermissionValue
            End If

            'Screenrights Notice
            If (Me.chkScreenrights.Checked) Then
                ' The ticked notice is stored as 1 and an unticked one as 0, the same values Load
                ' tests for; the password flag below follows the same rule.
                clkPkg.Attributes = 1
            Else
                clkPkg.Attributes = 0
            End If

            'Password Protect
            If (Me.chkProtectedKey.Checked) Then
                clkPkg.ProtectedValue = 1
            Else
                clkPkg.ProtectedValue = 0
            End If
            clkPkg.ProtectedKey = Me.txtProtectedKey.Text

            'Exportable 
            clkPkg.IsExportable = Me.chkExportable.Checked
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{808A0F6E-CF86-42F8-8609-552BB1139938}")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the package from the controls and adds it as a new record. The writer always opens the
    ''' database file and writes binary data under the data folder; only the way the record reaches
    ''' it depends on the data source.
    ''' </summary>
    Private Sub AddMovie()
        Try
            UpdateClkPackageTexInfoWithUi()

            Using writer As New FenviNor.CvdbWriter(LibraryMain.LibraryDatabasePath)
                writer.BinaryDataPath = LibraryMain.DataPath

                ' Without a data source the record is written straight to the database file, as
                ' the load paths read it from there.
                If (Me.datasource Is Nothing) Then
                    writer.AddRecordToLibrary(Me.clkPkg.CategoryID, Me.clkPkg)
                Else
                    writer.AddRecordToLibrary(Me.clkPkg, Me.datasource.RawData)
                End If
            End Using

            ' The package's ID is read after the write; a positive value marks the record as added
            ' for HasAdded.
            If (clkPkg.ID > 0) Then
                blRecordAdded = True
            End If

            ' Close is reached only when the write did not throw; a failure shows its message
            ' instead.
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the package from the controls and updates the stored record's main details, then asks
    ''' the data source to tidy its tags.
    ''' </summary>
    Private Sub Editmovie()
        Try
            UpdateClkPackageTexInfoWithUi()

            Using writer As New FenviNor.CvdbWriter(LibraryMain.LibraryDatabasePath)
                writer.AcceptConcurrencyIssue = True 'allow the editing on read only record 
                writer.BinaryDataPath = LibraryMain.DataPath

                If (Me.datasource Is Nothing) Then
                    writer.UpdateLibraryRecordMainDetails(clkPkg)
                Else
                    writer.UpdateLibraryRecordMainDetails(clkPkg, Me.datasource.RawData)
                End If
            End Using

            Try
                ' Any failure here, including a missing data source, is ignored, so the saved
                ' record stands even if tidying fails.
                Me.GetService(Of ElvaRia.Data.Local.DirectLibraryDataSource)().TidyTags()
            Catch
            End Try

            Directory.SetCurrentDirectory(System.IO.Path.GetPathRoot(Me.cntExePath))

            Me.Close()
        Catch ex As Exception
            ' The current directory is reset on the failure path too, before the message is shown.
            Directory.SetCurrentDirectory(System.IO.Path.GetPathRoot(Me.cntExePath))
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
        End Try
    End Sub

    ''' <summary>
    ''' Offers every known series name as an autocomplete suggestion and shows the package's series,
    ''' if any, in the series box.
    ''' </summary>
    Private Sub InitializeSeriesInfo()
        Dim arrCntSeries As List(Of String) = Nothing

        Try
            If (Me.datasource Is Nothing) Then
                Using reader As New CvdbReader(LibraryMain.LibraryDatabasePath)
                    Dim seriesList As Dictionary(Of Integer, CvSeries) = reader.GetSeriesList()
                    arrCntSeries = New List(Of String)

                    For Each ser As KeyValuePair(Of Integer, CvSeries) In seriesList
                        arrCntSeries.Add(ser.Value.Name)
                    Next
                End Using
            Else
                Dim srlist As List(Of CvSeries) = Me.datasource.GetSeriesList()
                Dim alSeries As IEnumerable(Of String) = Nothing

                alSeries = From series As CvSeries In srlist Select series.Name

                If (Not alSeries Is Nothing) Then
                    arrCntSeries = alSeries.ToList()
                End If
            End If

            If (Not arrCntSeries Is Nothing AndAlso arrCntSeries.Count > 0) Then
                Dim acscSeries As New AutoCompleteStringCollection()
                acscSeries.AddRange(arrCntSeries.ToArray())
                txtSeries.AutoCompleteCustomSource = acscSeries
            End If

            ' A package with no positive ID is treated as new and starts with an empty series box.
            If clkPkg.ID <= 0 Then
                txtSeries.Text = String.Empty
            Else
                If (Not clkPkg.Series Is Nothing) Then
                    txtSeries.Text = clkPkg.Series.Name
                End If
            End If
        Catch ex As Exception
            ' If building the suggestions fails, an existing record still shows its series name.
            If (clkPkg.ID > 0 AndAlso Not clkPkg.Series Is Nothing) Then txtSeries.Text = clkPkg.Series.Name
        End Try

    End Sub

    ''' <summary>
    ''' Offers tag names as suggestions and lists the package's current tags. The database path
    ''' drops empty names and sorts by name, then ID; the data-source path takes the names in list
    ''' order.
    ''' </summary>
    Private Sub InitializeTagInfo()
        Dim arrCntTags As List(Of String) = Nothing

        If (Me.datasource Is Nothing) Then
            Using c As New CvdbCollectionReader(LibraryMain.LibraryDatabasePath)
                Dim cvTagDic As Dictionary(Of Integer, FenviNor.CvTag) = Nothing
                Dim unusedTagIDs As List(Of Integer) = Nothing
                Dim lostTagMapList As List(Of Integer) = Nothing

                Call c.GetLibraryRecordTagList(cvTagDic, unusedTagIDs, lostTagMapList)
                arrCntTags = (From tag As CvTag In cvTagDic.Values Where Not String.IsNullOrEmpty(tag.Name) Order By tag.Name, tag.ID Select tag.Name).ToList()
            End Using
        Else
            Dim tagList As List(Of CvTag) = Me.datasource.GetTagList()
            arrCntTags = (From tag As CvTag In tagList Select tag.Name).ToList()
        End If

        ' A single-space entry is added when missing, so the list is never empty and the count
        ' check below always passes.
        If (Not arrCntTags.Contains(" ")) Then
            arrCntTags.Add(" ")
        End If

        If arrCntTags.Count > 0 Then

            Dim acscTags As New AutoCompleteStringCollection()
            acscTags.AddRange(arrCntTags.ToArray())
            txtTags.AutoCompleteCustomSource = acscTags
        End If

        ' Each list item carries its CvTag object in Tag, so removal can take that exact object
        ' out of the package.
        If clkPkg.Tags IsNot Nothing AndAlso clkPkg.Tags.Count > 0 Then
            For Each tag As CvTag In clkPkg.Tags
                Dim LvitemTag As New ListViewItem With {.Text = tag.Name, .Tag = tag}

                Me.lvCntTags.Items.Add(LvitemTag)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Adds comma-separated tags from the tags box to the package and the list, skipping blanks and
    ''' case-insensitive duplicates. With DRAMA already present, the text "Drama, drama , , Comedy"
    ''' adds only Comedy.
    ''' </summary>
    Private Function AddTagWithoutSave() As Boolean
        Dim strAllTagsInTxtTags As String = String.Empty
        Try
            strAllTagsInTxtTags = txtTags.Text
            strAllTagsInTxtTags = strAllTagsInTxtTags.Trim

            ' An empty box exits without clearing it and the function returns False.
            If strAllTagsInTxtTags.Length = 0 Then Exit Try

            Dim arrSeparatedTag() As String = strAllTagsInTxtTags.Split(","c)
            For Each SeparatedTag As String In arrSeparatedTag
                Dim strTag As String = Nothing

                Try
                    strTag = SeparatedTag.Trim()

                    ' Each new tag goes into the package at once, so later entries in the same
                    ' text are checked against it too.
                    If (strTag.Length > 0 AndAlso (From eTag As CvTag In clkPkg.Tags Where String.Compare(strTag, eTag.Name, True) = 0).FirstOrDefault Is Nothing) Then
                        ' A new tag carries only its name; LoadTagDetails gives it an ID on save
                        ' when the data source knows that name.
                        Dim cvTag As New CvTag With {.Name = strTag}

                        clkPkg.Tags.Add(cvTag)

                        Dim LvitemTag As New ListViewItem With {.Text = cvTag.Name, .Tag = cvTag}
                        Me.lvCntTags.Items.Add(LvitemTag)
                    End If
                Catch ex As ThreadAbortException
                    Throw ex
                Catch ex As Exception
                End Try
            Next

            ' The box is cleared and refocused only after all entries are processed; it returns
            ' True even when every entry was skipped.
            Me.txtTags.Text = String.Empty
            Me.txtTags.Focus()

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes every selected tag from the list and from the package; returns True when something
    ''' was selected and False otherwise.
    ''' </summary>
    Private Function RemoveTagWithoutSave() As Boolean
        Dim itr As System.Collections.IEnumerator = Nothing
        Dim liviSelItems As ListView.SelectedListViewItemCollection = Nothing

        Try
            liviSelItems = lvCntTags.SelectedItems

            If (Not liviSelItems Is Nothing AndAlso liviSelItems.Count > 0) Then
                itr = liviSelItems.GetEnumerator

                While itr.MoveNext()
                    Dim eachLvi As ListViewItem = Nothing

                    Try
                        eachLvi = CType(itr.Current, ListViewItem)

                        ' Removal from the package is by object, using the CvTag stored in the
                        ' list item; an item with no CvTag is removed from the list only.
                        If (Not eachLvi.Tag Is Nothing AndAlso TypeOf (eachLvi.Tag) Is FenviNor.CvTag) Then
                            Me.clkPkg.Tags.Remove(CType(eachLvi.Tag, FenviNor.CvTag))
                        End If

                        eachLvi.Remove()
                    Catch ex As ThreadAbortException
                        Throw ex
                    Catch ex As Exception
                        'Suppress exception
                    End Try
                End While

                Return True
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the package's cover image from a fresh temp copy, so the package's own file is not
    ''' held open. Returns Nothing when there is no path, the file is missing or loading fails.
    ''' </summary>
    Private Function GetImageFromPackage() As Image
        Try
            If (clkPkg Is Nothing OrElse clkPkg.CoverImage Is Nothing OrElse String.IsNullOrEmpty(clkPkg.CoverImage.Path)) Then
                Return Nothing
            End If

            If (Not System.IO.File.Exists(clkPkg.CoverImage.Path)) Then
                Return Nothing
            End If

            'copy file to temp, avoid locking file
            If (ctrlTmpFile Is Nothing) Then
                ctrlTmpFile = New CvTempFileController()
            End If

            ' Every call asks for a new temp file with the source's extension, so earlier copies
            ' shown in the picture box are never overwritten.
            Dim tmpFile As String = ctrlTmpFile.GetTempFile(System.IO.Path.GetExtension(clkPkg.CoverImage.Path), True)

            System.IO.File.Copy(clkPkg.CoverImage.Path, tmpFile)

            'read image file...
            Return Image.FromFile(tmpFile)
        Catch ex As Exception
            ' A failure shows the user the reason and is logged as well; the caller then receives
            ' Nothing.
            MsgBox(String.Format("The cover image file is not in a valid format, or it is corrupted.{0}Please select a new one.{0}{0}{1}", vbNewLine, ex.Message), MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{42C437BA-0087-4FE2-857C-1761F7BEED6E}")
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' Copies the chosen file to a temp file and points the package's cover path at the copy. Only
    ''' Path is set; extension and size are not touched. Copy failures are not caught here and reach
    ''' the caller.
    ''' </summary>
    Private Function SetNewCoverImageToPackage(ByVal newImageFilePath As String) As Boolean
        If (String.IsNullOrEmpty(newImageFilePath)) Then
            Return False
        End If

        If (Not System.IO.File.Exists(newImageFilePath)) Then
            Return False
        End If

        'copy file to temp, avoid locking file
        If (ctrlTmpFile Is Nothing) Then
            ctrlTmpFile = New CvTempFileController()
        End If

        Dim newTmpFile As String = ctrlTmpFile.GetTempFile(System.IO.Path.GetExtension(newImageFilePath), True)
        System.IO.File.Copy(newImageFilePath, newTmpFile)

        ' The copy is already made when a missing package returns False here.
        If (Me.clkPkg Is Nothing) Then
            Return False
        End If

        If (clkPkg.CoverImage Is Nothing) Then
            clkPkg.CoverImage = New ClkPackage.AttachedFile()
        End If

        clkPkg.CoverImage.Path = newTmpFile
        Return True
    End Function

    ''' <summary>
    ''' Replaces the picture box image and disposes the old one first, so the file or temp copy it
    ''' was loaded from is freed; Nothing simply empties the box.
    ''' </summary>
    Private Sub SetNewCoverImageToUi(ByVal newImage As Image)
        Try
            If (Not picCoverImage.Image Is Nothing) Then
                'release resource
                picCoverImage.Image.Dispose()
            End If

            Me.picCoverImage.Image = Nothing
            'load image 
            Me.picCoverImage.Image = newImage
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{3F3EE7D6-A0DC-486A-B5D4-8F40CEB7D8E8}")
        End Try
    End Sub

    Private Sub LoadSeriesDetails(ByVal seriesName As String)
        If (Not clkPkg Is Nothing) Then
            If (Not String.IsNullOrEmpty(seriesName)) Then
                ' Series are matched by title, ignoring case. A known title links the record to
                ' that series by ID. A new title drops the old series link and leaves SeriesID 0
                ' with just the name. An empty box drops the link. Without a data source every
                ' title counts as new, and the writer links it by name.
                Dim srseries As ElvaRiaVideo.CV_SeriesRow = Nothing
                If (Not datasource Is Nothing) Then
                    srseries = (From sr As ElvaRiaVideo.CV_SeriesRow In datasource.RawData.CV_Series Where String.Compare(seriesName, sr.SeriesTitle, True) = 0).FirstOrDefault
                End If

                ' A known title replaces the series link directly; a new title runs
                ' DeleteVideoSeriesInfo before zeroing SeriesID, because that method acts only on
                ' a positive ID.
                If Not srseries Is Nothing Then
                    clkPkg.SeriesID = srseries.ID
                    clkPkg.Series = New CvSeries With {.ID = srseries.ID, .Name = srseries.SeriesTitle}
                Else
                    Me.DeleteVideoSeriesInfo(clkPkg.SeriesID)
                    clkPkg.SeriesID = 0
                    clkPkg.Series = New CvSeries With {.Name = seriesName}
                End If
            Else
                Me.DeleteVideoSeriesInfo(clkPkg.SeriesID)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Gives each package tag the ID and stored spelling of the data source tag whose title
    ''' matches, ignoring case: a typed tag "drama" matching a row "Drama" with ID 12 becomes ID 12
    ''' named "Drama". Unmatched tags keep their current ID.
    ''' </summary>
    Private Sub LoadTagDetails()
        ' Without a data source the writer matches the tags by name itself.
        If clkPkg IsNot Nothing AndAlso datasource IsNot Nothing Then
            For Each encomTag As CvTag In clkPkg.Tags
                Dim strCurSTag As String = encomTag.Name
                Dim srTag As ElvaRiaVideo.CV_TagsRow = (From sr As ElvaRiaVideo.CV_TagsRow In datasource.RawData.CV_Tags Where String.Compare(strCurSTag, sr.TagTitle, True) = 0).FirstOrDefault

                If Not srTag Is Nothing Then
                    encomTag.ID = srTag.ID
                    encomTag.Name = srTag.TagTitle
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Each release has its own try, so one failure does not stop the rest. The image is disposed
    ''' before the temp controller, so the temp copy it was loaded from is no longer held open at
    ''' that point.
    ''' </summary>
    Private Sub ReleaseResource()
        Try
            If (Not clkPkg Is Nothing) Then
                clkPkg.Dispose()
            End If
        Catch
        End Try

        Try
            If (Not picCoverImage.Image Is Nothing) Then
                picCoverImage.Image.Dispose()
            End If
        Catch
        End Try

        Try
            If (Not Me.ctrlTmpFile Is Nothing) Then
                Me.ctrlTmpFile.Dispose()
            End If
        Catch
        End Try

        Try
            If (Not Me.services Is Nothing) Then
                Me.services.Dispose()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Unlinks the package from a series with a positive ID. When that series has exactly one
    ''' record, which is this one, its series info is deleted as well: a series with one record
    ''' goes, a series with three stays. Failures are logged.
    ''' </summary>
    Private Sub DeleteVideoSeriesInfo(ByVal seriesId As Integer)
        Try
            If (seriesId > 0) Then
                clkPkg.SeriesID = 0
                clkPkg.Series = Nothing
                If (LibraryDataSourceQueryExtension.GetRecordList(Me.datasource, seriesId).Count = 1) Then
                    LibraryDataSourceUpdateExtension.DeleteSeriesInfo(Me.datasource, seriesId)
                End If
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "EditVideoAdvancedForm.UpdateVideoSeriesInfo()", "{4C1446EB-9C24-4E2A-B0EC-4FC4855D265E}")
        End Try
    End Sub

#Region " IServiceProvider Members "

    ''' <summary>
    ''' Answers from the container built in the private constructor, which passes types it does not
    ''' hold to the caller's provider; returns Nothing when there is no container.
    ''' </summary>
    Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
        If (Me.services Is Nothing) Then
            Return Nothing
        End If

        Return Me.services.GetService(serviceType)
    End Function

#End Region

    Private Sub EditVideoAdvancedForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' Clicking on the form itself hides the calendar popup.
        Me.mncDateBroadcast.Visible = False
    End Sub

    Private Sub txtDateBroadcast_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDateBroadcast.Click
        Me.mncDateBroadcast.Visible = True
        ' The calendar opens at the date box's left edge, 2 pixels below its bottom.
        Me.mncDateBroadcast.Location = New Point(Me.txtDateBroadcast.Location.X, Me.txtDateBroadcast.Location.Y + Me.txtDateBroadcast.Height + 2)
    End Sub

    Private Sub txtDateBroadcast_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDateBroadcast.LostFocus
        ' Leaving the date box hides the calendar unless focus moved into the calendar itself.
        If (Not Me.mncDateBroadcast.Focused) Then
            Me.mncDateBroadcast.Visible = False
        End If
    End Sub

    Private Sub mncDateBroadcast_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles mncDateBroadcast.DateSelected
        ' Writes the first day of the selection as a short date and closes the popup; save later
        ' parses this text under the same culture.
        Me.txtDateBroadcast.Text = Me.mncDateBroadcast.SelectionRange.Start.ToShortDateString()
        Me.mncDateBroadcast.Visible = False
    End Sub

End Class
