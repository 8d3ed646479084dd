' Fills the library form's detail panels (text fields, chapter lists and resource lists) for the
' selected video, audio, podcast, image collection or learning object. One path takes a record id
' and an ICvdbReader: a public RefreshXDetails method calls a private _Cache method, which reads
' the record into a disposable ClkPackage and hands it to a SetXDetails method and to the resource
' and chapter refreshers before the package is disposed. A second path takes an in-memory CLK, and
' RefreshCLKDetails routes it to the audio or the video controls by its object type. After
' loading, each public entry point calls BringToFront on the group boxes for that item type so
' they sit above the overlapping panels of the other types. Most failures are caught and logged,
' so a failed load can leave the previous item's values in place.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports System.ComponentModel  'for ISynchronizeInvoke
Imports System.Dynamic
Imports System.IO
Imports System.Security.Permissions
Imports System.Windows.Forms
Imports ElvaRia.Library.Api
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Library.Components
Imports ElvaRia.Library.Components.Client
Imports ElvaRia.Library.DownloadService
Imports ElvaRia.Library.DownloadService.Model
Imports ElvaRia.Library.DownloadService.Ui.Classic.Controls
Imports ElvaRia.Library.DownloadService.Ui.Classic.DialogBox
Imports ElvaRia.Library.DownloadService.Ui.Classic
Imports ElvaRia.Library.DownloadService.Ui.Classic.MasterChild
Imports ElvaRia.Library.DownloadService.Ui.Logic
Imports ElvaRia.Library.DownloadService.Ui.Classic.MessageBox
Imports ElvaRia.Options
Imports ElvaRia.Workspace
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Upload.Components.Extensions
Imports FenviNor

Imports MellaLix.Response
Imports ElvaRia.Cache.Manager
Imports ElvaRia.Player.Ui.Windows


#End Region

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form

#Region "private methods"

    ''' <summary>
    ''' Fills the audio detail panel from a package that RefreshAudioDetails_Cache has already read
    ''' successfully. The steps are to enable every field, copy the package values, and then set the
    ''' background colours, so the fields look editable whatever state an earlier item left them in.
    ''' </summary>
    Private Sub SetAudioDetails(ByVal clkPkg As FenviNor.ClkPackage)
        ' configure controls
        audioYearTextBox.Enabled = True
        audioTitleTextBox.Enabled = True
        audioProducerTextBox.Enabled = True
        audioDurationTextBox.Enabled = True
        audioItemCodeTextBox.Enabled = True
        audioSourceTextBox.Enabled = True
        audioAgeGroupTextBox.Enabled = True
        audioDescriptionTextBox.Enabled = True

        ' populate controls
        audioTitleTextBox.Text = clkPkg.Title
        ' Duration is written as the package gives it; only the audio and video panels have a
        ' duration field.
        audioDurationTextBox.Text = clkPkg.Duration
        audioYearTextBox.Text = clkPkg.Year
        audioProducerTextBox.Text = clkPkg.Producer
        audioItemCodeTextBox.Text = clkPkg.Identifier
        audioSourceTextBox.Text = clkPkg.Source
        ' The age group text is derived by GetAudienceGroupName from the whole package, not from a
        ' single field.
        audioAgeGroupTextBox.Text = GetAudienceGroupName(clkPkg)
        Dim desc As String = Nothing
        ' A Nothing or empty description becomes String.Empty, so FormatLineBreak only runs on
        ' real text; for example, Description = Nothing gives an empty box.
        If String.IsNullOrEmpty(clkPkg.Description) Then
            desc = String.Empty
        Else
            desc = clkPkg.Description.FormatLineBreak
        End If
        audioDescriptionTextBox.Text = desc
        ' set LO background color
        audioYearTextBox.BackColor = System.Drawing.SystemColors.Window
        ' Every field but the description gets the system window colour; the description gets
        ' plain White.
        audioTitleTextBox.BackColor = System.Drawing.SystemColors.Window
        audioProducerTextBox.BackColor = System.Drawing.SystemColors.Window
        audioDurationTextBox.BackColor = System.Drawing.SystemColors.Window
        audioItemCodeTextBox.BackColor = System.Drawing.SystemColors.Window
        audioSourceTextBox.BackColor = System.Drawing.SystemColors.Window
        audioAgeGroupTextBox.BackColor = System.Drawing.SystemColors.Window
        audioDescriptionTextBox.BackColor = System.Drawing.Color.White
    End Sub

    ''' <summary>
    ''' Display learning object in the detail control.
    ''' </summary>
    Private Sub SetImageDetails(ByVal clkPkg As FenviNor.ClkPackage)
        ' configure controls
        imageYearTextBox.Enabled = True
        ' Fills the image-collection panel in the same three steps as the audio panel, but without
        ' a duration field. It is called from RefreshImageDetails_Cache while the package is still
        ' inside its Using block.
        imageTitleTextBox.Enabled = True
        imageProducerTextBox.Enabled = True
        imageItemCodeTextBox.Enabled = True
        imageSourceTextBox.Enabled = True
        imageAgeGroupTextBox.Enabled = True
        imageDescriptionTextBox.Enabled = True

        ' populate controls
        imageTitleTextBox.Text = clkPkg.Title
        imageYearTextBox.Text = clkPkg.Year
        imageProducerTextBox.Text = clkPkg.Producer
        imageItemCodeTextBox.Text = clkPkg.Identifier
        imageSourceTextBox.Text = clkPkg.Source
        imageAgeGroupTextBox.Text = GetAudienceGroupName(clkPkg)
        Dim desc As String = Nothing
        ' Same empty-description rule as the audio panel: null or "" gives an empty box, and
        ' anything else goes through FormatLineBreak.
        If String.IsNullOrEmpty(clkPkg.Description) Then
            desc = String.Empty
        Else
            desc = clkPkg.Description.FormatLineBreak
        End If
        imageDescriptionTextBox.Text = desc

        ' set LO background color
        imageYearTextBox.BackColor = System.Drawing.SystemColors.Window
        ' Resets the colours on the image fields, whatever colour they held before.
        imageTitleTextBox.BackColor = System.Drawing.SystemColors.Window
        imageProducerTextBox.BackColor = System.Drawing.SystemColors.Window
        imageItemCodeTextBox.BackColor = System.Drawing.SystemColors.Window
        imageSourceTextBox.BackColor = System.Drawing.SystemColors.Window
        imageAgeGroupTextBox.BackColor = System.Drawing.SystemColors.Window
        imageDescriptionTextBox.BackColor = System.Drawing.Color.White
    End Sub

    ''' <summary>
    ''' Display learning object in the detail control.
    ''' </summary>
    Private Sub SetLODetails(ByVal clkPkg As FenviNor.ClkPackage)
        ' configure controls
        loYearTextBox.Enabled = True
        ' Fills the learning-object panel with the same fields and order as the image panel. It is
        ' called only from RefreshLearningObjectDetails_Cache after the record was found.
        loTitleTextBox.Enabled = True
        loProducerTextBox.Enabled = True
        loItemCodeTextBox.Enabled = True
        loSourceTextBox.Enabled = True
        loAgeGroupTextBox.Enabled = True
        loDescriptionTextBox.Enabled = True

        ' populate controls
        loTitleTextBox.Text = clkPkg.Title
        loYearTextBox.Text = clkPkg.Year
        loProducerTextBox.Text = clkPkg.Producer
        loItemCodeTextBox.Text = clkPkg.Identifier
        loSourceTextBox.Text = clkPkg.Source
        loAgeGroupTextBox.Text = GetAudienceGroupName(clkPkg)
        Dim desc As String = Nothing
        ' A missing description leaves the box empty rather than passing Nothing to
        ' FormatLineBreak.
        If String.IsNullOrEmpty(clkPkg.Description) Then
            desc = String.Empty
        Else
            desc = clkPkg.Description.FormatLineBreak
        End If
        loDescriptionTextBox.Text = desc

        ' set LO background color
        loYearTextBox.BackColor = System.Drawing.SystemColors.Window
        loTitleTextBox.BackColor = System.Drawing.SystemColors.Window
        loProducerTextBox.BackColor = System.Drawing.SystemColors.Window
        loItemCodeTextBox.BackColor = System.Drawing.SystemColors.Window
        loSourceTextBox.BackColor = System.Drawing.SystemColors.Window
        loAgeGroupTextBox.BackColor = System.Drawing.SystemColors.Window
        loDescriptionTextBox.BackColor = System.Drawing.Color.White
    End Sub

    ''' <summary>
    ''' Video counterpart of the other _Cache readers. The package is disposed at End Using, so
    ''' every value the UI needs must be copied into controls before the block ends. Unlike the
    ''' audio, image, podcast and learning-object readers, a record that is not found exits without
    ''' a message and without touching txtSelectedRecordId.
    ''' </summary>
    Private Sub RefreshVideoDetails_Cache(ByVal recordId As Integer, ByVal datasource As FenviNor.ICvdbReader)
        Using clkPkg = New FenviNor.ClkPackage()
            clkPkg.ReadLibraryRecord(recordId, datasource)
            ' An ID of zero or less is taken as "record not found"; for example, ID = 0 returns
            ' before any control changes, so the previous item's details stay on screen.
            If clkPkg.ID <= 0 Then
                Exit Sub
            End If
            ' The order is details, then resources, then chapters, all while the package is still
            ' alive.
            SetVideoDetails(clkPkg)
            RefreshResources(clkPkg)
            RefreshChapters(clkPkg)
        End Using
    End Sub

    ''' <summary>
    ''' Fills the video detail panel from an in-memory CLK rather than from a database record. Any
    ''' exception stops the remaining assignments and is logged, so the fields after the failing
    ''' line keep their earlier text and colours.
    ''' </summary>
    Private Sub SetCLKVideoDetails(ByVal clk As CLK)
        Try
            ' configure controls
            yearTextBox.Enabled = True
            videoTitleTextBox.Enabled = True
            txtSeriesName.Enabled = True
            producerTextBox.Enabled = True
            durationTextBox.Enabled = True
            itemCodeTextBox.Enabled = True
            ratingTextBox.Enabled = True
            ageGroupTextBox.Enabled = True
            descriptionTextBox.Enabled = True

            ' populate controls
            videoTitleTextBox.Text = clk.Title
            txtSeriesName.Text = clk.Series
            durationTextBox.Text = clk.Duration
            ' Year is written only when it is not Nothing; a missing year leaves whatever text the
            ' box already held.
            If Not clk.Year Is Nothing Then
                yearTextBox.Text = clk.Year.ToString
            End If
            producerTextBox.Text = clk.Producer
            itemCodeTextBox.Text = clk.ItemCode

            Dim tId As String = String.Empty
            ' The stored rating value is turned into display text by RatingStringByID; the initial
            ' empty value of tId is always replaced.
            tId = ElvaRia.RatingUtils.RatingStringByID(clk.Rating)
            ratingTextBox.Text = tId

            ' The audience value is mapped to display text by AudienceStringByIntended, the same
            ' helper the CLK audio panel uses.
            ageGroupTextBox.Text = ElvaRia.AudienceLevelUtils.AudienceStringByIntended(clk.Audience)
            descriptionTextBox.Text = clk.Description.FormatLineBreak
            txtSelectedRecordId.Text = clk.BaseUrl ' we care about the basepath

            ' set LO background color
            yearTextBox.BackColor = System.Drawing.SystemColors.Window
            videoTitleTextBox.BackColor = System.Drawing.SystemColors.Window
            txtSeriesName.BackColor = System.Drawing.SystemColors.Window
            producerTextBox.BackColor = System.Drawing.SystemColors.Window
            durationTextBox.BackColor = System.Drawing.SystemColors.Window
            itemCodeTextBox.BackColor = System.Drawing.SystemColors.Window
            ratingTextBox.BackColor = System.Drawing.SystemColors.Window
            ageGroupTextBox.BackColor = System.Drawing.SystemColors.Window
            descriptionTextBox.BackColor = System.Drawing.Color.White
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{A7492B18-A4DD-4F17-8804-06CB893B1904}")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the chapter list for a CLK in either the audio or the video chapter list, chosen by
    ''' ObjectTypeValue; every non-audio type uses the video list. Each chapter path is resolved
    ''' against the folder of BaseUrl. For example, BaseUrl "C:\pkg\item.clk" with chapter path
    ''' "ch1.mp4" checks for "C:\pkg\ch1.srt", and any one match shows the subtitle icon.
    ''' </summary>
    Private Sub RefreshCLKChapters(ByVal clk As CLK)
        Dim listHasSubtitle As Boolean = False
        Dim isAudio As Boolean = False
        Dim currentListview As ListView = Me.chaptersListView

        Try

            ' A Nothing CLK returns before either list is cleared, so the old chapters remain.
            If clk Is Nothing Then Exit Sub

            If clk.ObjectTypeValue = CLK.ObjectTypeID.Audio Then
                isAudio = True
                currentListview = audioChaptersListView
            Else
                isAudio = False
                currentListview = chaptersListView
            End If

            ' The list is cleared first so that repeated refreshes of the same item do not
            ' duplicate rows.
            currentListview.Items.Clear()

            ' add chapters to listview control
            For Each chapter As CLKChapter In clk.Chapters
                Dim absolutePath As String = Path.Combine(Path.GetDirectoryName(clk.BaseUrl), chapter.Path)
                Dim lvi As New ListViewItem()
                lvi.Text = chapter.Title
                lvi.Tag = chapter
                ' Every chapter row uses the fixed image index 1; its second column is the
                ' duration formatted by TimeNotation.
                lvi.ImageIndex = 1
                lvi.SubItems.Add(TimeNotation(chapter.Duration))
                currentListview.Items.Add(lvi)
                ' The flag is only ever set to True inside the loop, so one chapter with a
                ' matching .srt file is enough; with no chapters it stays False.
                If File.Exists(Path.ChangeExtension(absolutePath, ".srt")) Then
                    listHasSubtitle = True
                End If
            Next

            ' set show image based on the result of listHasSubtitle
            subtitlePictureBox.Visible = listHasSubtitle

            ' set the prompt to appear if there are no items
            ' only when view is in details mode
            ' set other form controls
            If isAudio Then
                ' The "add chapter" prompt shows only for an empty list; for example, 3 chapters
                ' gives Count = 3 and hides it. The add and remove buttons are enabled either way.
                audioAddChapterLabel.Visible = (clk.Chapters.Count = 0)
                audioAddChapterButton.Enabled = True
                audioRemoveChapterButton.Enabled = True
            Else
                lblAddChapter.Visible = (clk.Chapters.Count = 0)
                addChapterButton.Enabled = True
                removeChapterButton.Enabled = True
            End If

            currentListview.Enabled = True
            ' The subtitle button is left disabled after every refresh, even when subtitle files
            ' were found.
            SubtitleButton.Enabled = False


        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{A7492B18-A4DD-4F17-8804-06CB893B1904}")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the resource list for a CLK in the audio or the video resource list, using the same
    ''' type routing as RefreshCLKChapters. Each row keeps the CLKFileItem in Tag. Its icon and type
    ''' column come from the file extension; for example, "notes.pdf" gives ".pdf" to
    ''' GetResourceImageIndex and to DetermineFileType.
    ''' </summary>
    Private Sub RefreshCLKResources(ByVal clk As CLK)
        Dim isAudio As Boolean = False
        Dim currentListview As ListView = Me.videoResourcesListView

        Try

            If clk Is Nothing Then Exit Sub

            If clk.ObjectTypeValue = CLK.ObjectTypeID.Audio Then
                isAudio = True
                currentListview = audioResourcesListView
            Else
                isAudio = False
                currentListview = videoResourcesListView
            End If

            ' The rows are cleared before adding so that a refresh replaces the list rather than
            ' appending to it.
            currentListview.Items.Clear()

            ' add clkpackage BO resources to listview control
            For Each resource As CLKFileItem In clk.Resources
                Dim absolutePath As String = Path.Combine(Path.GetDirectoryName(clk.BaseUrl), resource.Path)
                Dim lvi As New ListViewItem()
                lvi.Text = resource.Title
                lvi.Tag = resource
                lvi.ImageIndex = GetResourceImageIndex(Path.GetExtension(absolutePath))
                lvi.SubItems.Add(DetermineFileType(Path.GetExtension(absolutePath)))
                currentListview.Items.Add(lvi)
            Next

            ' set the prompt to appear if there are no items
            ' only when view is in details mode
            ' set other form controls
            If isAudio Then
                ' The prompt label shows only when the CLK has no resources; the list and its
                ' buttons are enabled in both branches.
                audioAddResourceLabel.Visible = (clk.Resources.Count = 0)
                audioResourcesListView.Enabled = True
                audioAddResourceButton.Enabled = True
                audioRemoveResourceButton.Enabled = True
            Else
                addResourceLabel.Visible = (clk.Resources.Count = 0)
                videoResourcesListView.Enabled = True
                addResourceButton.Enabled = True
                removeResourceButton.Enabled = True
            End If

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{E8F52AAB-5DE2-4A8A-A3F6-314752557CA6}")
        End Try
    End Sub

    ''' <summary>
    ''' CLK-based counterpart of SetAudioDetails. It takes ItemCode in place of Identifier, maps the
    ''' audience with AudienceStringByIntended, and writes BaseUrl into txtSelectedRecordId. A
    ''' Nothing Year leaves the year box unchanged, and exceptions are logged.
    ''' </summary>
    Private Sub SetCLKAudioDetails(ByVal clk As CLK)
        Try
            ' configure controls
            audioYearTextBox.Enabled = True
            audioTitleTextBox.Enabled = True
            audioProducerTextBox.Enabled = True
            audioDurationTextBox.Enabled = True
            audioItemCodeTextBox.Enabled = True
            audioSourceTextBox.Enabled = True
            audioAgeGroupTextBox.Enabled = True
            audioDescriptionTextBox.Enabled = True

            ' populate controls
            audioTitleTextBox.Text = clk.Title
            audioDurationTextBox.Text = clk.Duration
            If Not clk.Year Is Nothing Then
                audioYearTextBox.Text = clk.Year
            End If
            audioProducerTextBox.Text = clk.Producer
            audioItemCodeTextBox.Text = clk.ItemCode
            audioSourceTextBox.Text = clk.Source
            audioAgeGroupTextBox.Text = ElvaRia.AudienceLevelUtils.AudienceStringByIntended(clk.Audience)
            Dim desc As String = Nothing
            ' An empty or missing description becomes String.Empty before it reaches the text box.
            If String.IsNullOrEmpty(clk.Description) Then
                desc = String.Empty
            Else
                desc = clk.Description.FormatLineBreak
            End If
            audioDescriptionTextBox.Text = desc
            txtSelectedRecordId.Text = clk.BaseUrl ' we care about the basepath

            ' set LO background color
            audioYearTextBox.BackColor = System.Drawing.SystemColors.Window
            audioTitleTextBox.BackColor = System.Drawing.SystemColors.Window
            audioProducerTextBox.BackColor = System.Drawing.SystemColors.Window
            audioDurationTextBox.BackColor = System.Drawing.SystemColors.Window
            audioItemCodeTextBox.BackColor = System.Drawing.SystemColors.Window
            audioSourceTextBox.BackColor = System.Drawing.SystemColors.Window
            audioAgeGroupTextBox.BackColor = System.Drawing.SystemColors.Window
            audioDescriptionTextBox.BackColor = System.Drawing.Color.White
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{7A51DD5D-7FAC-4199-BFCE-B94DCF21A213}")
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for showing an in-memory CLK. The clk must not be Nothing, because
    ''' ObjectTypeValue is read here before any check and nothing here catches the exception. Audio
    ''' goes to the audio panel and every other type to the video panel; in both cases the details
    ''' are filled first, then the chapters, then the resources.
    ''' </summary>
    Private Sub RefreshCLKDetails(ByVal clk As CLK)

        If (clk.ObjectTypeValue = CLK.ObjectTypeID.Audio) Then
            SetCLKAudioDetails(clk)
            RefreshCLKChapters(clk)
            RefreshCLKResources(clk)
            audioChaptersListView.LabelEdit = True ' temporary fix for for selecting a chapter when you need it selected and edit it's title
            audioResourcesListView.LabelEdit = True

            ' Each BringToFront call places its control above its siblings, so the boxes raised
            ' last end up on top of the other type's panels.
            audioDetailsGroupBox.BringToFront()
            audioChaptersGroupBox.BringToFront()
            audioResourcesGroupBox.BringToFront()
        Else
            SetCLKVideoDetails(clk)
            RefreshCLKChapters(clk)
            RefreshCLKResources(clk)
            chaptersListView.LabelEdit = True ' temporary fix for for selecting a chapter when you need it selected and edit it's title
            videoResourcesListView.LabelEdit = True

            ' The video branch also raises the embedded media player, which the audio branch
            ' leaves where it is.
            videoDetailsGroupBox.BringToFront()
            chaptersGroupBox.BringToFront()
            resourcesGroupBox.BringToFront()
            embeddedMediaPlayer.BringToFront()
        End If
    End Sub

    ''' <summary>
    ''' Populate the Details tab.
    ''' </summary>
    Public Sub RefreshVideoDetails(ByVal videoID As Integer, ByVal datasource As FenviNor.ICvdbReader)

        ' A video id found in InvalidVideos only shows the licence message; loading still
        ' continues afterwards. Any exception from this check is swallowed, so the check can never
        ' stop the load.
        Try
            If InvalidVideos.Contains(videoID) Then
                MsgBox("The licence period for this video has expired. It is currently not available to ElvaRia users." & vbCrLf & vbCrLf & "Please contact ElvaRia to obtain a valid licence for this ElvaRia video." & vbCrLf & vbCrLf & "For more information please visit " & ElvaRia.Resources.HelpSupport, MsgBoxStyle.Information, Text)
            End If
        Catch ex As Exception
            'Do Nothing
        End Try

        ' A separate Try means a failed licence check cannot skip the load. With a Nothing
        ' datasource, only the layout steps below run.
        Try
            If datasource IsNot Nothing Then
                RefreshVideoDetails_Cache(videoID, datasource)
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{3E3B5512-1D88-4024-8570-5E06C7D52FEE}")
        End Try
        ' These steps are outside both Try blocks, so the video panels are raised even when
        ' loading failed and the old details are still shown.
        chaptersListView.LabelEdit = True ' temporary fix for for selecting a chapter when you need it selected and edit it's title
        videoResourcesListView.LabelEdit = True

        videoDetailsGroupBox.BringToFront()
        chaptersGroupBox.BringToFront()
        resourcesGroupBox.BringToFront()
        embeddedMediaPlayer.BringToFront()


    End Sub

    ''' <summary>
    ''' Populate the Details tab.
    ''' </summary>
    Public Sub RefreshAudioDetails(ByVal videoID As Integer, ByVal datasource As FenviNor.ICvdbReader)
        ' Audio entry point: a Nothing datasource skips loading but still raises the audio group
        ' boxes. Unlike the video entry point, it makes no licence check and sets no LabelEdit.
        Try
            If datasource IsNot Nothing Then
                RefreshAudioDetails_Cache(videoID, datasource)
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{54E29C09-90BC-4642-BD7D-89F20ED1125A}")
        End Try
        audioDetailsGroupBox.BringToFront()
        audioChaptersGroupBox.BringToFront()
        audioResourcesGroupBox.BringToFront()
    End Sub

    ''' <summary>
    ''' Reads an audio record, and while the package is alive fills the details, then the resources,
    ''' then the chapters. A missing record shows a message and exits before txtSelectedRecordId is
    ''' written, so that box keeps the previous id.
    ''' </summary>
    Private Sub RefreshAudioDetails_Cache(ByVal recordID As Integer, ByVal datasource As FenviNor.ICvdbReader)
        'wrap the whole data gathering in a using to ensure the dispose of the LearningObject-downloaded file
        Using clkPkg = New FenviNor.ClkPackage()
            clkPkg.ReadLibraryRecord(recordID, datasource)
            If clkPkg.ID <= 0 Then
                MsgBox("This audio object could not be located on ElvaRia. It may have been recently removed by another ElvaRia Publisher user." & vbCrLf & vbCrLf & "Please refresh ElvaRia Publisher by pressing the F5 key.", MsgBoxStyle.Information, Text)
                Exit Sub
            End If

            SetAudioDetails(clkPkg)
            RefreshAudioResources(clkPkg)
            RefreshAudioChapters(clkPkg)
            ' The numeric id is stored as text here, while the CLK paths put BaseUrl into the same
            ' box.
            txtSelectedRecordId.Text = clkPkg.ID.ToString
        End Using 'end of using LearningObject
    End Sub

    ''' <summary>
    ''' Podcast entry point. Here the group boxes are raised inside the Try, so an exception during
    ''' loading also skips raising them, unlike the video and audio entry points.
    ''' </summary>
    Public Sub RefreshPodcastChannelDetails(ByVal videoID As Integer, ByVal datasource As FenviNor.ICvdbReader)

        Try

            If datasource IsNot Nothing Then
                RefreshPodcastChannelDetails_Cache(videoID, datasource)
            End If

            podcastDetailsGroupBox.BringToFront()
            PodcastEpisodesGroupBox.BringToFront()
            podcastResourcesGroupBox.BringToFront()

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{7193C548-B0F0-4379-A36C-670D7E4F6D77}")
        End Try
    End Sub

    ''' <summary>
    ''' Reads a podcast channel record and fills its details, then its resources, then its episode
    ''' chapters. The not-found message and the early exit match the audio reader, and the record id
    ''' is written only on success.
    ''' </summary>
    Private Sub RefreshPodcastChannelDetails_Cache(ByVal recordID As Integer, ByVal datasource As FenviNor.ICvdbReader)
        'wrap the whole data gathering in a using to ensure the dispose of the LearningObject-downloaded file
        Using clkPkg = New FenviNor.ClkPackage()
            clkPkg.ReadLibraryRecord(recordID, datasource)
            If clkPkg.ID <= 0 Then
                MsgBox("This audio object could not be located on ElvaRia. It may have been recently removed by another ElvaRia Publisher user." & vbCrLf & vbCrLf & "Please refresh the ElvaRia Publisher by pressing the F5 key.", MsgBoxStyle.Information, Text)
                Exit Sub
            End If

            SetPodcastDetails(clkPkg)
            RefreshPodcastResources(clkPkg)
            RefreshPodcastChannelChapters(clkPkg)
            txtSelectedRecordId.Text = clkPkg.ID.ToString

        End Using 'end of using LearningObject
    End Sub

    ''' <summary>
    ''' Populate the Details tab.
    ''' </summary>
    Public Sub RefreshImageDetails(ByVal videoID As Integer, ByVal datasource As FenviNor.ICvdbReader)
        ' The preview panel is shown and raised before loading, and the image group boxes are
        ' raised after it. Because all of this sits in one Try, an exception during loading leaves
        ' the preview panel up but skips raising the group boxes.
        Try
            previewImagePanel.Visible = True
            previewImagePanel.BringToFront()
            If datasource IsNot Nothing Then
                RefreshImageDetails_Cache(videoID, datasource)
            End If

            imageDetailsGroupBox.BringToFront()
            imageFilesGroupBox.BringToFront()
            imageResourcesGroupBox.BringToFront()

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{C43BF313-577B-4B3E-B779-ECF40A476C52}")
        End Try
    End Sub

    ''' <summary>
    ''' Reads an image-collection record and fills its details, then its resources, then its image
    ''' files. A missing record shows a message and returns before any image control changes.
    ''' </summary>
    Private Sub RefreshImageDetails_Cache(ByVal recordID As Integer, ByVal datasource As FenviNor.ICvdbReader)
        'wrap the whole data gathering in a using to ensure the dispose of the LearningObject-downloaded file
        Using clkPkg = New FenviNor.ClkPackage()
            clkPkg.ReadLibraryRecord(recordID, datasource)
            If clkPkg.ID <= 0 Then
                MsgBox("This image collection could not be located on ElvaRia. It may have been recently removed by another ElvaRia Publisher user." & vbCrLf & vbCrLf & "Please refresh the ElvaRia Publisher by pressing the F5 key.", MsgBoxStyle.Information, Text)
                Exit Sub
            End If

            SetImageDetails(clkPkg)
            RefreshImageResources(clkPkg)
            RefreshImageFiles(clkPkg)
            txtSelectedRecordId.Text = clkPkg.ID.ToString

        End Using 'end of using LearningObject
    End Sub

    ''' <summary>
    ''' Populate the Details tab.
    ''' </summary>
    Public Sub RefreshLearningObjectDetails(ByVal videoID As Integer, ByVal datasource As FenviNor.ICvdbReader)
        ' Loading and preview layout are in separate Try blocks, so a failed load still makes the
        ' preview panel, the resource list and the browser control visible or enabled.
        Try
            If datasource IsNot Nothing Then
                RefreshLearningObjectDetails_Cache(videoID, datasource)
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{7CF01488-3B70-4371-8BEE-DABA141B4B30}")
        End Try
        Try
            previewLearningObjectPanel.Visible = True
            loResourcesListView.Visible = True
            LOPreviewAxWebBrowser.Enabled = True
            ' The resize handler is called directly so the preview panel is laid out right after
            ' it becomes visible, without waiting for a real resize event.
            previewLearningObjectPanel_Resize(Me, EventArgs.Empty)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{1DC35433-645E-4884-B856-974C71EB0AA6}")
        End Try
        loDetailsGroupBox.BringToFront()
        loResourcesGroupBox.Visible = True
        loResourcesGroupBox.BringToFront()

    End Sub

    ''' <summary>
    ''' Reads a learning-object record and fills its details and resources; it has no chapter list.
    ''' Only on success does it raise the preview panel and hide the video and audio players, so
    ''' after a not-found message the players keep their previous visibility.
    ''' </summary>
    Private Sub RefreshLearningObjectDetails_Cache(ByVal recordID As Integer, ByVal datasource As FenviNor.ICvdbReader)

        'wrap the whole data gathering in a using to ensure the dispose of the LearningObject-downloaded file

        Using clkPkg = New FenviNor.ClkPackage()
            clkPkg.ReadLibraryRecord(recordID, datasource)
            If clkPkg.ID <= 0 Then
                MsgBox("This learning object could not be located on ElvaRia. It may have been recently removed by another ElvaRia Publisher user." & vbCrLf & vbCrLf & "Please refresh the ElvaRia Publisher by pressing the F5 key.", MsgBoxStyle.Information, Text)
                Exit Sub
            End If

            SetLODetails(clkPkg)
            RefreshLOResources(clkPkg)
            txtSelectedRecordId.Text = clkPkg.ID.ToString
            previewLearningObjectPanel.BringToFront()
            embeddedMediaPlayer.Visible = False
            audioPlayer.Visible = False
        End Using 'end of using LearningObject
    End Sub

    ''' <summary>
    ''' Binds the shared resource refresher to the podcast list and prompt label. The add and delete
    ''' buttons are enabled only if the refresher returns without throwing.
    ''' </summary>
    Private Sub RefreshPodcastResources(ByVal clkPkg As FenviNor.ClkPackage)
        Dim targetListView As ListView = podcastResourceListView
        Dim targetPromptLabel As Label = podcastAddResourceLabel
        Try
            RefreshResourceListView(clkPkg, targetListView, targetPromptLabel)
            'set other form controls
            BtnPodcastResourceAdd.Enabled = True
            BtnPodcastResourceDelete.Enabled = True
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{89B78390-3B97-4567-9A69-C593C5E5D19B}")
        End Try
    End Sub

    ''' <summary>
    ''' Audio version of the same wrapper; on an exception the audio resource buttons keep their
    ''' previous enabled state and the error is logged.
    ''' </summary>
    Private Sub RefreshAudioResources(ByVal clkPkg As FenviNor.ClkPackage)
        Dim targetListView As ListView = audioResourcesListView
        Dim targetPromptLabel As Label = audioAddResourceLabel
        Try
            RefreshResourceListView(clkPkg, targetListView, targetPromptLabel)
            'set other form controls
            audioAddResourceButton.Enabled = True
            audioRemoveResourceButton.Enabled = True

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{518A2C46-6F53-49D7-974A-1CAE6F3EA91B}")
        End Try
    End Sub

    ''' <summary>
    ''' Image-collection version of the resource wrapper, with the same rule that the buttons are
    ''' enabled only after a successful refresh.
    ''' </summary>
    Private Sub RefreshImageResources(ByVal clkPkg As FenviNor.ClkPackage)
        Dim targetListView As ListView = imageResourcesListView
        Dim targetPromptLabel As Label = imageAddResourceLabel
        Try
            RefreshResourceListView(clkPkg, targetListView, targetPromptLabel)
            'set other form controls
            imageAddResourceButton.Enabled = True
            imageRemoveResourceButton.Enabled = True
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{C5C89C12-8FC0-4BEB-8860-1217D2D79A3E}")
        End Try
    End Sub

    ''' <summary>
    ''' Learning-object version of the resource wrapper, called from
    ''' RefreshLearningObjectDetails_Cache while the package is still open.
    ''' </summary>
    Private Sub RefreshLOResources(ByVal clkPkg As FenviNor.ClkPackage)
        Dim targetListView As ListView = loResourcesListView
        Dim targetPromptLabel As Label = loAddResourceLabel
        Try
            RefreshResourceListView(clkPkg, targetListView, targetPromptLabel)
            'set other form controls
            loAddResourceButton.Enabled = True
            loRemoveResourceButton.Enabled = True
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{1B0B8FDE-8705-4EF7-BD9D-50A2D19B35E3}")
        End Try
    End Sub

    ''' <summary>
    ''' Shared list filler for every package-based resource list. It clears the target, then adds
    ''' one row per attached file, passing only the id, title and extension to
    ''' AddResourceToListView. It has no Try of its own, so any exception reaches the calling
    ''' wrapper and skips that wrapper's button enabling.
    ''' </summary>
    Private Sub RefreshResourceListView(ByVal clkPkg As FenviNor.ClkPackage, ByVal targetListView As ListView, ByVal targetPromptLabel As Label)
        targetListView.Items.Clear()

        'add clkpackage BO resources to listview control
        For Each resource As FenviNor.ClkPackage.AttachedFile In clkPkg.Resources
            Dim resourceId As Integer = resource.ID
            Dim resourceTitle As String = resource.Title
            Dim resourceExtension As String = resource.Extension
            AddResourceToListView(targetListView, resourceId, resourceTitle, resourceExtension)
        Next

        targetListView.Enabled = True
        ' The prompt is visible only for an empty resource list; for example, 2 attached files
        ' hide it, and 0 shows it.
        targetPromptLabel.Visible = (clkPkg.Resources.Count = 0)
    End Sub

    ''' <summary>
    ''' Package-based video resource refresher used by RefreshVideoDetails_Cache. Unlike
    ''' RefreshCLKResources, its rows are built from AttachedFile values through the shared filler.
    ''' </summary>
    Private Sub RefreshResources(ByVal clkPkg As FenviNor.ClkPackage)
        Dim targetListView As ListView = videoResourcesListView
        Dim targetPromptLabel As Label = addResourceLabel
        Try
            RefreshResourceListView(clkPkg, targetListView, targetPromptLabel)

            'set other form controls
            addResourceButton.Enabled = True
            removeResourceButton.Enabled = True

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{4C4AFE06-8C29-4D97-A8F2-B44A609149F6}")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Setting TopMost to True and then back to False brings the window above other windows without
    ''' leaving it pinned on top. The menu click handler is then called directly, with the form as
    ''' the sender.
    ''' </summary>
    Public Sub OpenDVRDelegate()
        TopMost = True
        BringToFront()
        TopMost = False
        cdvrMenuItem_Click(Me, New EventArgs)
    End Sub

End Class
