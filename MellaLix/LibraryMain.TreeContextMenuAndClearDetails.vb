' Builds the right-click menu for a node in the library tree, and clears or fills the detail panes
' shown for the selected item. The node's image index decides which menu items appear. For indexes
' 0 and 3, the node tag is parsed as a record ID, and the record is loaded through the form's
' DirectLibraryDataSource service and GetRecordInfo; that record then decides which edit, extract
' and link items are offered. The menu is built in the shared foldermenu field and assigned to
' libraryTreeView only at the end. The Clear methods disable, blank and grey out a detail pane,
' and SetVideoDetails and SetPodcastDetails re-enable two of those panes and fill them from a
' ClkPackage.
Imports FenviNor.CvDatabaseApi
Imports FenviNor
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.Diagnostics.CodeAnalysis
Imports System.IO
Imports System.Threading
Imports ElvaRia.CvControls
Imports ElvaRia.CvControls.Extensions
Imports ElvaRia.Data.Local
Imports ElvaRia.GeneralUI
Imports ElvaRia.HomeGenerator
Imports MellaLix.MellaLix.HomeSystem
Imports ElvaRia.My.Resources
Imports ElvaRia.PlayerComponent
Imports ElvaRia.Upload.Components.Extensions
Imports SelvoRaUtility
Imports RenvoVel.ElvaRia.GeneralUI.Utils
Imports FenviNor.ClkPackage
Imports MellaLix.MellaLix.StringSupport
Imports ElvaRia.AccessManagers
Imports ElvaRia.Library.Components
Imports ElvaRia.Library.DownloadService.Ui.Logic
Imports ElvaRia.Cache

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form

#Region "create folder context menu"

#Region "Add update"

    ''' <summary>
    ''' To generate the each node context menu and set to the treeview
    ''' </summary>
    ''' <param name="imageindex">Identify which type menu.</param>
    ''' <param name="nodetagString">The value for identify which node info.</param>
    ''' <remarks>Last update 20/10/2010</remarks>
    Private Sub CreateLibraryTreeViewContextMenu(ByVal imageindex As Integer, ByVal nodetagString As String)
        'Reset the treeview and trigger the contentmeneu
        libraryTreeView.ContextMenu = Nothing
        ' Both menu kinds are cleared first. When the method returns early, because no data source
        ' exists or no record loads, the tree is left with no menu at all rather than the previous
        ' node's menu.
        libraryTreeView.ContextMenuStrip = Nothing

        'To new a context menu generator
        foldermenu = New ContextMenu

        'To get the node id
        Dim id As Integer = 0
        ' Stays Nothing unless the index is 0 or 3, and every later read of it sits under one of
        ' those two indexes.
        Dim recordInfo As FenviNor.CvdbRecord = Nothing
        Dim datasource As ElvaRia.Data.Local.DirectLibraryDataSource = Nothing

        ' Only indexes 1 and 8 get the add-content items, the import item and their separators.
        If imageindex = 1 Or imageindex = 8 Then
            'only show these in Files View, not Files + View
            If ElvaRia.Settings.Default.EnableRecorder Then
                ' Shown only when the EnableRecorder setting is on.
                Dim RecorderMenuItem As New MenuItem
                RecorderMenuItem.Text = "Add &Video using the Digital Video Recorder"

                ' The item copies its enabled state from cdvrMenuItem so it matches the main
                ' recorder command. If that read throws, the item keeps the MenuItem default of
                ' enabled and the menu is still built.
                Try
                    RecorderMenuItem.Enabled = cdvrMenuItem.Enabled
                Catch
                End Try

                foldermenu.MenuItems.Add(RecorderMenuItem)

                'event click
                AddHandler RecorderMenuItem.Click, AddressOf AddVideoDVRButton_Click
            End If

            Dim AddVideoMenuItem As New MenuItem
            AddVideoMenuItem.Text = "New &Video"
            foldermenu.MenuItems.Add(AddVideoMenuItem)

            ' The audio and image items depend on the supportAudio and supportImageCollections
            ' flags, so the add list can hold one to three "New" items.
            If supportAudio Then
                Dim AddAudioMenuItem As New MenuItem
                AddAudioMenuItem.Text = "New &Audio"
                foldermenu.MenuItems.Add(AddAudioMenuItem)

                'event click
                AddHandler AddAudioMenuItem.Click, AddressOf AddAudioObject_Click
            End If

            If supportImageCollections Then
                Dim AddImageMenuItem As New MenuItem
                AddImageMenuItem.Text = "New &Image Collection"
                foldermenu.MenuItems.Add(AddImageMenuItem)

                'event click
                AddHandler AddImageMenuItem.Click, AddressOf AddImageObject_Click
            End If
            ' Menu order follows the Add calls, not the AddHandler calls. So the video handler
            ' wired further down still belongs to the first "New" item.
            foldermenu.MenuItems.Add(New MenuItem("-"))

            Dim importVideoMenuItem As New MenuItem
            importVideoMenuItem.Text = "Import ElvaRia &Video Package"
            foldermenu.MenuItems.Add(importVideoMenuItem)
            foldermenu.MenuItems.Add(New MenuItem("-"))

            'event clicks
            AddHandler importVideoMenuItem.Click, AddressOf MenuImportVidButton_Click
            AddHandler AddVideoMenuItem.Click, AddressOf AddVideoObject_Click
        End If

        ' Index 2 also gets New Folder. For indexes 1 and 8 it lands after the import item and its
        ' separator.
        If imageindex = 1 Or imageindex = 8 OrElse imageindex = 2 Then
            'create the folder menu
            Dim AddFolderMenuItem As New MenuItem
            AddFolderMenuItem.Text = "New &Folder"
            foldermenu.MenuItems.Add(AddFolderMenuItem)
            'event click
            AddHandler AddFolderMenuItem.Click, AddressOf AddFolderButton_Click
        End If

        'To get the home state for video
        If imageindex = 0 OrElse imageindex = 3 Then
            ' An empty or non-numeric tag leaves id at 0, and the result of TryParse is ignored,
            ' so 0 is what the loads below receive.
            If Not String.IsNullOrEmpty(nodetagString) Then
                Integer.TryParse(nodetagString, id)
            End If

            ' The data source comes from the form's service lookup. Without it the method stops
            ' here and the tree keeps no context menu.
            datasource = Me.GetService(Of DirectLibraryDataSource)()
            If datasource Is Nothing Then
                Return
            End If

            ' The home status, the direct link and the typed content are loaded on the data source
            ' before GetRecordInfo reads the record through it.
            datasource.LoadRecordHomeStatus(id)
            datasource.LoadRecordHomeDirectLink(id)

            ' Index 0 loads content as a video, and index 3 loads it as audio.
            If imageindex = 0 Then
                datasource.LoadRecordContent(id, ClkPackage.ObjectType.Video)
            Else
                datasource.LoadRecordContent(id, ClkPackage.ObjectType.Audio)
            End If

            ' The data source is known to be non-null here, so GetRecordInfo takes its
            ' LoadRecordMainInfo path rather than the direct SQL query.
            recordInfo = GetRecordInfo(Of CvdbRecord)(id, datasource)
            ' A missing record or an ID of 0 or less abandons the whole menu, with the fixed tag
            ' used to find this message in the log.
            If recordInfo Is Nothing OrElse recordInfo.ID <= 0 Then
                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Uable to retrieve the basic record information from database", "{E3EBC0C2-8664-43DE-B3FB-50E0993BBC77}")
                Return
            End If

            If imageindex = 0 Then
                ' The edit item is offered only for records whose LicensedByElvaRia flag is false.
                If Not recordInfo.LicensedByElvaRia Then
                    Dim editVidInfo As New MenuItem
                    editVidInfo.Text = "&Edit Video"
                    ' The package is opened only to count its chapters and is disposed right away.
                    ' With two or more chapters the caption becomes "Edit Video Chapters"; with
                    ' zero or one chapter, or no package, it stays "Edit Video".
                    Using clkPkg As ClkPackage = LoadClkPackageData(id)
                        If clkPkg IsNot Nothing AndAlso clkPkg.Chapters IsNot Nothing AndAlso clkPkg.Chapters.Count > 1 Then editVidInfo.Text = "&Edit Video Chapters"
                    End Using
                    ' Unlike the recorder item above, this read of cdvrMenuItem.Enabled is not
                    ' wrapped in a Try.
                    editVidInfo.Enabled = cdvrMenuItem.Enabled
                    foldermenu.MenuItems.Add(editVidInfo)

                    'event click
                    AddHandler editVidInfo.Click, AddressOf MnuEditChapters_Click
                End If
            End If
        End If

        'Structured folders only get a refresh item here, all other nodes get the item menus
        If imageindex = 2 Then
            ' Index 2 gets only a separator and Refresh in this block, with no edit, delete,
            ' rename, move or duplicate items.
            foldermenu.MenuItems.Add(New MenuItem("-"))

            Dim refreshMenuItem As New MenuItem
            refreshMenuItem.Text = "&Refresh"
            foldermenu.MenuItems.Add(refreshMenuItem)
            'event click
            AddHandler refreshMenuItem.Click, AddressOf RefreshItem
        Else
            'Edit video profile/edit playlist
            Select Case imageindex
                ' Indexes 1 and 8 get no edit item here, but they still get Delete, Rename,
                ' Refresh and Move below.
                Case 1, 8

                ' Index 0 is labelled as video details and every other index is labelled plainly.
                ' All of them share EditItemButton_Click.
                Case Else
                    Dim editEleMenuItem As New MenuItem
                    If imageindex = 0 Then
                        editEleMenuItem.Text = "&Edit Video Details"
                    Else
                        editEleMenuItem.Text = "&Edit"
                    End If
                    foldermenu.MenuItems.Add(editEleMenuItem)
                    'event click
                    AddHandler editEleMenuItem.Click, AddressOf EditItemButton_Click
            End Select
            Dim deleteEleMenuItem As New MenuItem
            deleteEleMenuItem.Text = "&Delete"
            foldermenu.MenuItems.Add(deleteEleMenuItem)
            'event click
            AddHandler deleteEleMenuItem.Click, AddressOf RemoveItemButton_Click

            'create the rename menu
            Dim renameMenuItem As New MenuItem
            renameMenuItem.Text = "Rename"
            foldermenu.MenuItems.Add(renameMenuItem)
            'event click
            AddHandler renameMenuItem.Click, AddressOf RenameItemButton_Click
            'create the rename menu - end
            foldermenu.MenuItems.Add(New MenuItem("-"))

            Dim refreshMenuItem As New MenuItem
            refreshMenuItem.Text = "&Refresh"
            foldermenu.MenuItems.Add(refreshMenuItem)
            'event click
            AddHandler refreshMenuItem.Click, AddressOf RefreshItem

            Dim moveMenuItem As New MenuItem
            moveMenuItem.Text = "&Move"
            foldermenu.MenuItems.Add(moveMenuItem)
            'event click
            AddHandler moveMenuItem.Click, AddressOf MoveItemButton_Click

            ' Duplicate is offered for index 0 only.
            If imageindex = 0 Then
                Dim duplicateMenuItem As New MenuItem
                duplicateMenuItem.Text = "Duplicate"
                foldermenu.MenuItems.Add(duplicateMenuItem)
                'event click
                AddHandler duplicateMenuItem.Click, AddressOf DuplicateItemButton_Click
            End If
        End If

        ' recordInfo is non-null here for index 0, because the earlier branch returned whenever it
        ' came back Nothing.
        If imageindex = 0 Then
            ' The same licensing check that hides the edit item also hides the extract item.
            If Not recordInfo.LicensedByElvaRia Then
                foldermenu.MenuItems.Add(New MenuItem("-"))
                'create the extract menu
                menuExtractObject = New MenuItem
                menuExtractObject.Text = "&Extract Video from ElvaRia"
                foldermenu.MenuItems.Add(menuExtractObject)
                'event click
                AddHandler menuExtractObject.Click, AddressOf ExtractVideoFromLibraryServer
            End If
        ElseIf imageindex = 3 Then
            ' Index 3 gets its extract item without the licensing check applied to index 0.
            foldermenu.MenuItems.Add(New MenuItem("-"))
            'create the extract menu
            menuExtractObject = New MenuItem
            menuExtractObject.Text = "&Extract Audio Collection from ElvaRia"
            foldermenu.MenuItems.Add(menuExtractObject)
            'event click
            AddHandler menuExtractObject.Click, AddressOf ExtractVideoFromLibraryServer
        ElseIf imageindex = 4 Then
            ' Index 4 gets an extract item even though no record is loaded for that index.
            foldermenu.MenuItems.Add(New MenuItem("-"))
            'create the extract menu
            menuExtractObject = New MenuItem
            menuExtractObject.Text = "&Extract Image Collection from ElvaRia"
            foldermenu.MenuItems.Add(menuExtractObject)
            'event click
            AddHandler menuExtractObject.Click, AddressOf ExtractVideoFromLibraryServer
        End If

        'To generate the sub-menu that includes different configuration
        If imageindex = 0 OrElse imageindex = 3 Then
            ' IDs listed in InvalidVideos get none of the wireless or home link items.
            If Not InvalidVideos.Contains(id) Then
                Try
                    ' Items are gathered first so that a separator is added only when at least one
                    ' item was actually created.
                    Dim list As New List(Of MenuItem)

                    ' The controller wraps the loaded record and this form and is disposed when
                    ' the Using block ends. The menu items it created are added to the menu after
                    ' that.
                    Using ui As New UiController(recordInfo, Me)
                        ' The wireless item depends on the EnableWirelessGenerator setting.
                        If ElvaRia.Settings.Default.EnableWirelessGenerator Then
                            Dim wirelessMenu As MenuItem = Nothing
                            If ui.LinkAvailable(CacheType.Wireless) Then
                                wirelessMenu = ui.CreateMenuItem(CacheType.Wireless, ui.HomeStatus, AddressOf Me.menuRetrieveWirelessLink_OnClick)
                            Else
                                wirelessMenu = ui.CreateMenuItem(CacheType.Wireless, ui.HomeStatus, AddressOf Me.menuRetrieveWirelessLink_OnClick)
                            End If

                            ' CreateMenuItem can yield Nothing, so only real items are collected.
                            If wirelessMenu IsNot Nothing Then
                                list.Add(wirelessMenu)
                            End If
                        End If

                        If ElvaRia.Settings.Default.EnableHomeManager Then
                            ' Home link items need both the EnableHomeManager setting and a record
                            ' flagged to sync.
                            If ui.FlaggedToSync() Then
                                Dim subMenu1 As MenuItem = Nothing
                                Dim subMenu2 As MenuItem = Nothing

                                ' With an online link already present, the first item opens
                                ' recordInfo.HomeDirectLink, and a resync item is added only when
                                ' ShouldShowResyncMenu agrees.
                                If ui.LinkAvailable(CacheType.Online) Then
                                    subMenu1 = ui.CreateMenuItem(recordInfo.HomeDirectLink, AddressOf Me.mnuOpenHomeLink_OnClick)
                                    If ui.ShouldShowResyncMenu(recordInfo) Then
                                        subMenu2 = ui.CreateMenuItem(CacheType.Online, ui.HomeStatus, AddressOf Me.menuRetrieveHomeLink_OnClick)
                                    End If
                                ElseIf ElvaRia.Settings.Default.EnableHomeGenerator Then
                                    ' When no online link exists and the EnableHomeGenerator
                                    ' setting is on, a single generate item is made. If that
                                    ' setting is off, subMenu1 stays Nothing and nothing is added.
                                    Dim handler As EventHandler = Nothing
                                    ' The HD handler is chosen only for index 0 when
                                    ' IsLibraryHdAvailable is true, so index 3 always uses
                                    ' menuRetrieveHomeLink_OnClick.
                                    If Me.IsLibraryHdAvailable() AndAlso imageindex = 0 Then
                                        handler = AddressOf Me.menuRetrieveHdPlusLink_OnClick
                                    Else
                                        handler = AddressOf Me.menuRetrieveHomeLink_OnClick
                                    End If

                                    subMenu1 = ui.CreateMenuItem(CacheType.Online, ui.HomeStatus, handler)
                                End If

                                If subMenu1 IsNot Nothing Then
                                    list.Add(subMenu1)
                                End If

                                If subMenu2 IsNot Nothing Then
                                    list.Add(subMenu2)
                                End If
                            End If
                        End If
                    End Using

                    ' Example: with the wireless setting on and the home manager setting off, the
                    ' list holds at most one item, which follows a single separator.
                    If list.Count > 0 Then
                        foldermenu.MenuItems.Add(New MenuItem("-"))

                        For Each listItem As MenuItem In list
                            foldermenu.MenuItems.Add(listItem)
                        Next
                    End If
                Catch ex As System.Threading.ThreadAbortException
                    ' A thread abort is passed on rather than logged as a menu failure.
                    Throw ex
                Catch ex As Exception
                    ' Any other failure is logged, and the menu is still assigned without the link
                    ' items.
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Unable to create the wireless or home link menu items", "{7B2E4C91-5D3A-4F60-9A1E-2C8B6D0F4E13}")
                End Try
            End If
        End If

        ' CanMediaPublisherAppBeFound is called every time a menu is built for an index 0 node.
        If imageindex = 0 AndAlso CanMediaPublisherAppBeFound() Then
            foldermenu.MenuItems.Add(New MenuItem("-"))

            Dim openWithMediaPublisherManagerMenuItem As New MenuItem
            openWithMediaPublisherManagerMenuItem.Text = "Open with Media Publisher Manager"
            AddHandler openWithMediaPublisherManagerMenuItem.Click, AddressOf OpenWithMediaPublisherManagerMenuItem_OnClick
            foldermenu.MenuItems.Add(openWithMediaPublisherManagerMenuItem)
        End If

        ' Index 2 also gets the sync item, and gets the organise item only when
        ' OrganizeContentForm.ShowOrganizeOption is true.
        If imageindex = 2 Then
            foldermenu.MenuItems.Add(New MenuItem("-"))
            'create the sync with structured folder menu
            Dim syncStructureMenuItem As New MenuItem
            syncStructureMenuItem.Text = "&Synchronise changes with ElvaRia Online"
            foldermenu.MenuItems.Add(syncStructureMenuItem)
            AddHandler syncStructureMenuItem.Click, AddressOf menuSyncStructure_OnClick

            'To Check what the current config is.
            If DataOrganization.OrganizeContentForm.ShowOrganizeOption Then
                foldermenu.MenuItems.Add(New MenuItem("-"))
                'create the organise content menu
                Dim OrganiseContentMenuItem As New MenuItem
                OrganiseContentMenuItem.Text = "&Organise ElvaRia..."
                foldermenu.MenuItems.Add(OrganiseContentMenuItem)
                'event click
                AddHandler OrganiseContentMenuItem.Click, AddressOf OrganiseContentMenuItemButton_Click
            End If
        End If
        'To assign menus in here
        libraryTreeView.ContextMenu = foldermenu
    End Sub

#End Region

#End Region

#Region "Record related tasks"

    ''' <summary>
    ''' Returns a new T filled with one record's main fields. With a data source it delegates to
    ''' LoadRecordMainInfo; without one it opens its own OLE DB connection and reads the CV_Videos
    ''' row with that ID. If no row matches, the newly constructed T is returned unchanged, so the
    ''' caller in this file checks its ID rather than testing for Nothing.
    ''' </summary>
    Private Function GetRecordInfo(Of T As {ICvdbRecord, New})(ByVal recordID As Integer, ByVal datasource As ILibraryDataSource) As T
        Dim r As T = Nothing

        ' The New constraint lets a blank record be created before any loading, so the function
        ' never needs to build one later.
        r = New T()

        If datasource Is Nothing Then
            Dim db As Database = New Database()
            Using dbconnection As OleDbConnection = db.GetConnection
                Dim sql As String = String.Format("SELECT * FROM CV_Videos WHERE ID={0};", recordID)

                Try
                    ' Opening, executing or reading can throw, and such exceptions reach the
                    ' caller after the Finally block runs.
                    dbconnection.Open()

                    Using command As New OleDbCommand(sql, dbconnection)
                        ' The query is given 30 seconds before the command times out.
                        command.CommandTimeout = 30

                        Using dataReader As OleDbDataReader = command.ExecuteReader
                            If dataReader IsNot Nothing Then
                                ' Only the first row is read into the record.
                                If dataReader.Read Then
                                    CvdbReader.LoadCvDbRecordMainInfo(dataReader, r)
                                End If
                            End If
                        End Using
                    End Using

                Finally
                    ' Closes the connection even when the query throws, before the Using block
                    ' disposes it.
                    dbconnection.Close()
                End Try
            End Using
        Else
            ' The data-source path uses no local connection.
            datasource.LoadRecordMainInfo(recordID, r)
        End If

        Return r
    End Function

#End Region

#Region "Clear what user type"

    ''' <summary>
    ''' Puts the video pane in its empty state. It hides the add labels, the preview panel and the
    ''' subtitle icon, disables, blanks and greys each field with SystemColors.Control, and empties
    ''' the resource and chapter lists and disables their buttons. SetVideoDetails later re-enables
    ''' the text fields but not these lists or buttons.
    ''' </summary>
    Private Sub ClearVideoDetails()
        lblAddChapter.Visible = False
        addResourceLabel.Visible = False
        ' previewImagePanel is also hidden by ClearImageDetails, so clearing either pane hides it.
        previewImagePanel.Visible = False
        subtitlePictureBox.Visible = False
        yearTextBox.Enabled = False
        videoTitleTextBox.Enabled = False
        txtSeriesName.Enabled = False
        producerTextBox.Enabled = False
        durationTextBox.Enabled = False
        itemCodeTextBox.Enabled = False
        ratingTextBox.Enabled = False
        ageGroupTextBox.Enabled = False
        descriptionTextBox.Enabled = False
        yearTextBox.Text = ""
        videoTitleTextBox.Text = ""
        txtSeriesName.Text = ""
        producerTextBox.Text = ""
        durationTextBox.Text = ""
        itemCodeTextBox.Text = ""
        ratingTextBox.Text = ""
        ageGroupTextBox.Text = ""
        descriptionTextBox.Text = ""
        yearTextBox.BackColor = SystemColors.Control
        videoTitleTextBox.BackColor = SystemColors.Control
        txtSeriesName.BackColor = SystemColors.Control
        producerTextBox.BackColor = SystemColors.Control
        durationTextBox.BackColor = SystemColors.Control
        itemCodeTextBox.BackColor = SystemColors.Control
        ratingTextBox.BackColor = SystemColors.Control
        ageGroupTextBox.BackColor = SystemColors.Control
        descriptionTextBox.BackColor = SystemColors.Control
        videoResourcesListView.Items.Clear()
        videoResourcesListView.Enabled = False
        addResourceButton.Enabled = False
        removeResourceButton.Enabled = False
        chaptersListView.Items.Clear()
        chaptersListView.Enabled = False
        addChapterButton.Enabled = False
        removeChapterButton.Enabled = False
        ' The subtitle button is disabled here, and SetVideoDetails does not turn it back on.
        SubtitleButton.Enabled = False
    End Sub

    ''' <summary>
    ''' Puts the podcast pane in the same empty state: fields disabled, blanked and greyed, and the
    ''' resource and episode lists emptied along with their buttons and the update-channel button.
    ''' </summary>
    Private Sub ClearPodcastDetails()
        podcastAddResourceLabel.Visible = False
        podcastTitleTextBox.Enabled = False
        podcastProducerTextBox.Enabled = False
        podcastPublisherTextBox.Enabled = False
        podcastItemCodeTextBox.Enabled = False
        podcastSourceTextBox.Enabled = False
        podcastAgeGroupTextBox.Enabled = False
        podcastDescriptionTextBox.Enabled = False
        podcastTitleTextBox.Text = ""
        podcastProducerTextBox.Text = ""
        podcastPublisherTextBox.Text = ""
        podcastItemCodeTextBox.Text = ""
        podcastSourceTextBox.Text = ""
        podcastAgeGroupTextBox.Text = ""
        podcastDescriptionTextBox.Text = ""
        podcastTitleTextBox.BackColor = SystemColors.Control
        podcastProducerTextBox.BackColor = SystemColors.Control
        podcastPublisherTextBox.BackColor = SystemColors.Control
        podcastItemCodeTextBox.BackColor = SystemColors.Control
        podcastSourceTextBox.BackColor = SystemColors.Control
        podcastAgeGroupTextBox.BackColor = SystemColors.Control
        podcastDescriptionTextBox.BackColor = SystemColors.Control
        podcastResourceListView.Items.Clear()
        podcastResourceListView.Enabled = False
        BtnPodcastResourceAdd.Enabled = False
        BtnPodcastResourceDelete.Enabled = False
        podcastEpisodeListView.Items.Clear()
        podcastEpisodeListView.Enabled = False
        BtnPodcastAdd.Enabled = False
        BtnPodcastDelete.Enabled = False
        updateChannelBtn.Enabled = False
    End Sub

    ''' <summary>
    ''' Empties the audio pane the same way as the video pane, but it has no rating, series, preview
    ''' or subtitle controls.
    ''' </summary>
    Private Sub ClearAudioDetails()
        audioAddChapterLabel.Visible = False
        audioAddResourceLabel.Visible = False
        audioYearTextBox.Enabled = False
        audioTitleTextBox.Enabled = False
        audioProducerTextBox.Enabled = False
        audioDurationTextBox.Enabled = False
        audioItemCodeTextBox.Enabled = False
        audioSourceTextBox.Enabled = False
        audioAgeGroupTextBox.Enabled = False
        audioDescriptionTextBox.Enabled = False
        audioYearTextBox.Text = ""
        audioTitleTextBox.Text = ""
        audioProducerTextBox.Text = ""
        audioDurationTextBox.Text = ""
        audioItemCodeTextBox.Text = ""
        audioSourceTextBox.Text = ""
        audioAgeGroupTextBox.Text = ""
        audioDescriptionTextBox.Text = ""
        audioYearTextBox.BackColor = SystemColors.Control
        audioTitleTextBox.BackColor = SystemColors.Control
        audioProducerTextBox.BackColor = SystemColors.Control
        audioDurationTextBox.BackColor = SystemColors.Control
        audioItemCodeTextBox.BackColor = SystemColors.Control
        audioSourceTextBox.BackColor = SystemColors.Control
        audioAgeGroupTextBox.BackColor = SystemColors.Control
        audioDescriptionTextBox.BackColor = SystemColors.Control
        audioResourcesListView.Items.Clear()
        audioResourcesListView.Enabled = False
        audioAddResourceButton.Enabled = False
        audioRemoveResourceButton.Enabled = False
        audioChaptersListView.Items.Clear()
        audioChaptersListView.Enabled = False
        audioAddChapterButton.Enabled = False
        audioRemoveChapterButton.Enabled = False
    End Sub

    ''' <summary>
    ''' Empties the image pane. Its file list plays the role that the chapter list plays in the
    ''' video pane.
    ''' </summary>
    Private Sub ClearImageDetails()
        previewImagePanel.Visible = False
        lblAddImageFile.Visible = False
        imageAddResourceLabel.Visible = False
        imageYearTextBox.Enabled = False
        imageTitleTextBox.Enabled = False
        imageProducerTextBox.Enabled = False
        imageItemCodeTextBox.Enabled = False
        imageSourceTextBox.Enabled = False
        imageAgeGroupTextBox.Enabled = False
        imageDescriptionTextBox.Enabled = False
        imageYearTextBox.Text = ""
        imageTitleTextBox.Text = ""
        imageProducerTextBox.Text = ""
        imageItemCodeTextBox.Text = ""
        imageSourceTextBox.Text = ""
        imageAgeGroupTextBox.Text = ""
        imageDescriptionTextBox.Text = ""
        imageYearTextBox.BackColor = SystemColors.Control
        imageTitleTextBox.BackColor = SystemColors.Control
        imageProducerTextBox.BackColor = SystemColors.Control
        imageItemCodeTextBox.BackColor = SystemColors.Control
        imageSourceTextBox.BackColor = SystemColors.Control
        imageAgeGroupTextBox.BackColor = SystemColors.Control
        imageDescriptionTextBox.BackColor = SystemColors.Control
        imageResourcesListView.Items.Clear()
        imageResourcesListView.Enabled = False
        imageAddResourceButton.Enabled = False
        imageRemoveResourceButton.Enabled = False
        imageFilesListView.Items.Clear()
        imageFilesListView.Enabled = False
        imageAddFileButton.Enabled = False
        imageRemoveFileButton.Enabled = False
    End Sub

    ''' <summary>
    ''' Empties the learning-object pane. It also points the preview browser at the application's
    ''' local index.html and hides the resource group and the preview panel.
    ''' </summary>
    Private Sub ClearLODetails()
        loAddResourceLabel.Visible = False
        loYearTextBox.Enabled = False
        loTitleTextBox.Enabled = False
        loProducerTextBox.Enabled = False
        loItemCodeTextBox.Enabled = False
        loSourceTextBox.Enabled = False
        loAgeGroupTextBox.Enabled = False
        loDescriptionTextBox.Enabled = False
        loYearTextBox.Text = ""
        loTitleTextBox.Text = ""
        loProducerTextBox.Text = ""
        loItemCodeTextBox.Text = ""
        loSourceTextBox.Text = ""
        loAgeGroupTextBox.Text = ""
        loDescriptionTextBox.Text = ""
        loYearTextBox.BackColor = SystemColors.Control
        loTitleTextBox.BackColor = SystemColors.Control
        loProducerTextBox.BackColor = SystemColors.Control
        loItemCodeTextBox.BackColor = SystemColors.Control
        loSourceTextBox.BackColor = SystemColors.Control
        loAgeGroupTextBox.BackColor = SystemColors.Control
        loDescriptionTextBox.BackColor = SystemColors.Control
        loResourcesListView.Items.Clear()
        loResourcesListView.Enabled = False
        loAddResourceButton.Enabled = False
        loRemoveResourceButton.Enabled = False
        ' A failure while building the path or navigating is logged, and the group box and panels
        ' below are still hidden afterwards.
        Try
            Dim learningobjectlocalurl As String
            learningobjectlocalurl = AppPath + "index.html"
            ' If AppPath ends with the two-character text in this check, the last character is
            ' dropped before "index.html" is appended. For example, "C:\App\\" becomes
            ' "C:\App\index.html".
            If AppPath.EndsWith("\\") Then
                learningobjectlocalurl = AppPath.Remove(AppPath.Length - 1, 1) + "index.html"
            End If

            ' The browser navigates only when the file exists, but it is disabled in either case.
            If File.Exists(learningobjectlocalurl) Then
                LOPreviewAxWebBrowser.Navigate(learningobjectlocalurl)
            End If

            LOPreviewAxWebBrowser.Enabled = False
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{3D351DBB-8BC2-4A09-9D68-D92344C77430}")

        End Try
        loResourcesGroupBox.Visible = False
        previewLearningObjectPanel.Visible = False
        ' The link label is shown while the preview panel is hidden, so the user has a way to open
        ' the preview.
        previewObjectLinkLabel.Visible = True
    End Sub

#End Region

#Region "set detail info to the timeline view"


    ''' <summary>
    ''' Set the control enabled when click the node which has been selected.
    ''' These controls are related to clkpkg info
    ''' </summary>
    ''' <param name="clkPkg">specified clkpackage</param>
    ''' <remarks>Last update 19/10/2010</remarks>
    Private Sub SetVideoDetails(ByVal clkPkg As ClkPackage)
        ' Reverses ClearVideoDetails for the text fields only, then fills them from the package.
        ' The lists, buttons and add labels are left as the clear method set them.
        yearTextBox.Enabled = True
        videoTitleTextBox.Enabled = True
        txtSeriesName.Enabled = True
        producerTextBox.Enabled = True
        durationTextBox.Enabled = True
        itemCodeTextBox.Enabled = True
        ratingTextBox.Enabled = True
        ageGroupTextBox.Enabled = True
        descriptionTextBox.Enabled = True

        'Pass the CvdbRecord into the current controls
        videoTitleTextBox.Text = clkPkg.Title

        ' A package without a series shows an empty series name instead of failing on the missing
        ' object.
        If clkPkg.Series IsNot Nothing Then
            txtSeriesName.Text = clkPkg.Series.Name
        Else
            txtSeriesName.Text = String.Empty
        End If

        ' Duration and Year are assigned to Text as they are, with no formatting.
        durationTextBox.Text = clkPkg.Duration
        yearTextBox.Text = clkPkg.Year
        producerTextBox.Text = clkPkg.Producer
        itemCodeTextBox.Text = clkPkg.Identifier

        Dim ratingString As String = String.Empty
        ' If the rating lookup fails for this AudienceRatingID, the rating field is left blank
        ' rather than the exception being raised.
        Try
            ratingString = ElvaRia.RatingUtils.RatingStringByID(clkPkg.AudienceRatingID)
        Catch ex As Exception
            'Do nothing
        End Try

        ratingTextBox.Text = ratingString

        ageGroupTextBox.Text = GetAudienceGroupName(clkPkg)

        Dim _desc As String = Nothing
        ' A null or empty description becomes an empty string. Any other description goes through
        ' the FormatLineBreak extension before it is shown.
        If String.IsNullOrEmpty(clkPkg.Description) Then
            _desc = String.Empty
        Else
            _desc = clkPkg.Description.FormatLineBreak()
        End If

        descriptionTextBox.Text = _desc

        Dim hasSubtitle As Boolean = False

        ' The loop stops at the first chapter with a subtitle. For example, in a three-chapter
        ' package where only the second chapter has one, the icon is shown and the third chapter
        ' is never checked.
        For Each currentChapter As Chapter In clkPkg.Chapters
            If currentChapter.SubtitleAvailable Then
                hasSubtitle = True
                Exit For
            End If
        Next

        subtitlePictureBox.Visible = hasSubtitle
        ' The record ID is shown as text in txtSelectedRecordId.
        txtSelectedRecordId.Text = CStr(clkPkg.ID)

        yearTextBox.BackColor = SystemColors.Window
        videoTitleTextBox.BackColor = SystemColors.Window
        txtSeriesName.BackColor = SystemColors.Window
        producerTextBox.BackColor = SystemColors.Window
        durationTextBox.BackColor = SystemColors.Window
        itemCodeTextBox.BackColor = SystemColors.Window
        ratingTextBox.BackColor = SystemColors.Window
        ageGroupTextBox.BackColor = SystemColors.Window
        ' The description box uses Color.White while the other fields use SystemColors.Window. The
        ' two differ when the system colour scheme changes.
        descriptionTextBox.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Fills the podcast pane like SetVideoDetails, but without year, duration, rating, series or
    ''' subtitle handling. The lists and buttons disabled by ClearPodcastDetails are not touched.
    ''' </summary>
    Private Sub SetPodcastDetails(ByVal clkPkg As ClkPackage)
        podcastTitleTextBox.Enabled = True
        podcastProducerTextBox.Enabled = True
        podcastPublisherTextBox.Enabled = True
        podcastItemCodeTextBox.Enabled = True
        podcastSourceTextBox.Enabled = True
        podcastAgeGroupTextBox.Enabled = True
        podcastDescriptionTextBox.Enabled = True

        'Pass the CvdbRecord into the current controls
        podcastTitleTextBox.Text = clkPkg.Title
        ' The podcast pane also shows Publisher and Source, which the video pane does not.
        podcastPublisherTextBox.Text = clkPkg.Publisher
        podcastProducerTextBox.Text = clkPkg.Producer
        podcastItemCodeTextBox.Text = clkPkg.Identifier
        podcastSourceTextBox.Text = clkPkg.Source

        podcastAgeGroupTextBox.Text = GetAudienceGroupName(clkPkg)

        Dim _desc As String = Nothing
        If String.IsNullOrEmpty(clkPkg.Description) Then
            _desc = String.Empty
        Else
            _desc = clkPkg.Description.FormatLineBreak()
        End If

        podcastDescriptionTextBox.Text = _desc

        podcastTitleTextBox.BackColor = SystemColors.Window
        podcastProducerTextBox.BackColor = SystemColors.Window
        podcastPublisherTextBox.BackColor = SystemColors.Window
        podcastItemCodeTextBox.BackColor = SystemColors.Window
        podcastSourceTextBox.BackColor = SystemColors.Window
        podcastAgeGroupTextBox.BackColor = SystemColors.Window
        ' As in the video pane, the description box uses Color.White while the other fields use
        ' SystemColors.Window.
        podcastDescriptionTextBox.BackColor = Color.White

    End Sub

#End Region

End Class
