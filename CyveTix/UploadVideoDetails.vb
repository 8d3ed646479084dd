' Collects upload details for one library video in a dialog and submits them to the exchange
' service. On load it fills the title, description and broadcast date from the video, and fills
' the category, channel, rating and series lists from caches held by the main window. The OK
' handler checks the fields in a fixed order and stops at the first failure with a message. It
' then turns the typed series name into an id from the local cache, a server search or a newly
' created series, and finally builds an LSMasterVideo and submits it. The broadcast date and
' channel are only read while the television checkbox is ticked.
Imports ElvaRia.Library.Api.Client.Models
Imports ElvaRia.Exchange.Client.Component.Models

''' <summary>
''' Dialog that shows a LibraryVideo's details, checks the user's input and submits it to ElvaRia
''' Exchange, creating a new series there when needed. ULong members make it non-CLS-compliant.
''' </summary>
<System.CLSCompliant(False)> _
Public Class UploadVideoDetails

#Region " Private Member variables "

    ''' <summary>
    ''' Placeholder shown in the broadcast date box; the OK handler compares the text against it,
    ''' ignoring case, to tell "no date entered" from a real date, so changing it changes both the
    ''' display and that check.
    ''' </summary>
    Private Const DEFAULT_BROADCAST_DATE_MESSAGE As String = "When did this video air?"
    ''' <summary>
    ''' Source video given by the caller; supplies the default texts, file size, duration, tracking
    ''' code and the publisher rating used to preselect a rating.
    ''' </summary>
    Private _libraryVideo As LibraryVideo = Nothing
    ''' <summary>
    ''' Owning window whose cached categories, channels, ratings and series feed every list here,
    ''' and whose series cache grows when a series is found on or added to the server.
    ''' </summary>
    Private _mainWindow As MainForm = Nothing

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Only stores the references; all list filling waits for the Load event, which reads both
    ''' fields.
    ''' </summary>
    Public Sub New(ByVal localVideo As LibraryVideo, ByRef baseForm As MainForm)
        InitializeComponent()
        _mainWindow = baseForm
        _libraryVideo = localVideo
    End Sub

#End Region

#Region " Form Layout and Initial Data Loads "

    Private Sub UploadVideoDetails_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Restrict future broadcast date selection
        Me.mncBroadcastDate.MaxDate = Date.Today

        ' Initialise the default broadcast date message
        If _libraryVideo.DateBroadcast.HasValue = False Then
            ' No value, Date.MinValue and any date in year 1899 are all shown as the placeholder,
            ' so the user is asked for a date; any other value is shown as a short date.
            Me.txtBroadcastDate.Text = DEFAULT_BROADCAST_DATE_MESSAGE
        Else
            If _libraryVideo.DateBroadcast.Value = Date.MinValue Then
                Me.txtBroadcastDate.Text = DEFAULT_BROADCAST_DATE_MESSAGE
            Else
                If _libraryVideo.DateBroadcast.Value.Year = 1899 Then
                    Me.txtBroadcastDate.Text = DEFAULT_BROADCAST_DATE_MESSAGE
                Else
                    Me.txtBroadcastDate.Text = _libraryVideo.DateBroadcast.Value.ToShortDateString
                End If
            End If
        End If

        ' Populate default values
        Me.txtVideoTitle.Text = _libraryVideo.Title
        Me.txtDescription.Text = _libraryVideo.Description

        ' Load the default categories
        PopulateCategories()

        ' Load the broadcast channels
        PopulateBroadcastChannels()

        ' Load the master list of ratings
        PopulateRatings()

        ' Load the list of exisitng series names
        PopulateSeriesAutoCompleteList()
    End Sub

    ''' <summary>
    ''' Checks run in order: title, description, rating, category, then date and channel only when
    ''' television broadcast is ticked. Each failure shows a message and returns with the dialog
    ''' still open. Server calls happen only after every local check has passed.
    ''' </summary>
    Private Sub btnOk_Click(sender As System.Object, e As System.EventArgs) Handles btnOk.Click
        ' Validate user input
        Dim masterSeriesId As Nullable(Of ULong) = Nothing
        ' Stays Nothing, meaning no channel, unless television broadcast is ticked and a real
        ' channel is chosen.
        Dim masterChannelId As Nullable(Of ULong) = Nothing
        ' Stays Nothing unless television broadcast is ticked and a date parses, so videos that
        ' were not broadcast are sent without a date.
        Dim broadcastDate As Nullable(Of Date) = Nothing

        ' Check for video title
        If String.IsNullOrEmpty(Me.txtVideoTitle.Text) Then
            MsgBox("Please specify a meaningful title.", MsgBoxStyle.Information, "ElvaRia Exchange")
            Return
        End If

        ' Check for video contet descriptions
        If String.IsNullOrEmpty(Me.txtDescription.Text) Then
            MsgBox("Please describe the content of this video in one or two sentences, try to be as clear and concise as possible.", MsgBoxStyle.Information, "ElvaRia Exchange")
            Return
        End If

        ' Check whether Master Rating has been selected or not
        If Me.cmbRating.SelectedIndex = 0 Then
            ' Index 0 is the "Please choose a rating" entry added by PopulateRatings, so it counts
            ' as no selection.
            MsgBox("Please choose a rating.", MsgBoxStyle.Information, "ElvaRia Exchange")
            Return
        End If

        ' Check if at least one category is selected or not?
        If Me.lstCategory.CheckedIndices.Count < 1 Then
            MsgBox("Please choose a category.", MsgBoxStyle.Information, "ElvaRia Exchange")
            Return
        End If

        ' Check if broadcast date is correctly specified or not
        If Me.chkTvBroadcast.Checked Then
            ' Blank text and the placeholder both count as no date.
            If String.IsNullOrEmpty(Me.txtBroadcastDate.Text.Trim) _
                OrElse String.Compare(Me.txtBroadcastDate.Text, DEFAULT_BROADCAST_DATE_MESSAGE, True) = 0 Then
                MsgBox(String.Format("Please specify a date when this video was aired.{0}{0}If it is your own video, please uncheck the 'Television' Broadcast option.", Environment.NewLine), MsgBoxStyle.Information, "ElvaRia Exchange")
                Return
            End If
        End If

        ' Check if the channel name is correctly sepcified or not
        If Me.chkTvBroadcast.Checked AndAlso Me.cmbChannel.SelectedIndex = 0 Then
            ' Index 0 is the channel placeholder with Id 0 that PopulateBroadcastChannels adds
            ' first.
            MsgBox(String.Format("Please specify a broadcast channel.{0}{0}If it is your own video, please uncheck the 'Television' Broadcast option.", Environment.NewLine), MsgBoxStyle.Information, "ElvaRia Exchange")
            Return
        End If

        ' Parse the broadcast date and make sure it is not in the future
        Dim airedDate As Date
        If Me.chkTvBroadcast.Checked Then
            ' Date.MaxValue marks "nothing parsed"; if it survives the checks below, broadcastDate
            ' stays Nothing.
            airedDate = Date.MaxValue
            ' Rejects text that is not blank, not the placeholder and fails TryParse under the
            ' current culture; for example "abc" fails here. On success TryParse writes the parsed
            ' date into airedDate.
            If String.IsNullOrEmpty(Me.txtBroadcastDate.Text) = False _
                AndAlso String.Compare(Me.txtBroadcastDate.Text, DEFAULT_BROADCAST_DATE_MESSAGE, True) <> 0 _
                AndAlso Date.TryParse(Me.txtBroadcastDate.Text, airedDate) = False Then
                MsgBox(String.Format("The broadcast date is not in a correct date format.{0}{0}Please specify a correct date from the dropdown calendar.", Environment.NewLine), MsgBoxStyle.Information, "ElvaRia Exchange")
                Return
            End If

            ' Compares with Date.Now, so today's date, which parses to midnight, passes, while
            ' tomorrow's date is rejected.
            If airedDate <> Date.MaxValue AndAlso airedDate > Date.Now Then
                MsgBox(String.Format("The broadcast date cannot be a future date.{0}{0}Please specify a correct date from the dropdown calendar.", Environment.NewLine), MsgBoxStyle.Information, "ElvaRia Exchange")
                Return
            End If

            If airedDate <> Date.MaxValue Then
                broadcastDate = airedDate
            End If
        End If

        ' Check if series is typed in or not? If it is, first see if it is an existing series name or not?
        ' If it is a new series name then add it to ElvaRia Exchange
        Dim _masterSeriesId As ULong
        Dim _exchangeSeries As VideoSeries
        Dim _masterSeries As LSMasterSeries
        Dim _addedExchangeSeries As VideoSeries
        If String.IsNullOrEmpty(Me.txtSeries.Text.Trim) = False Then
            ' First looks in the local cache by name, ignoring case; typing "news" finds a cached
            ' "News" and reuses its id with no server call.
            _masterSeriesId = GetMasterSeriesId(Me.txtSeries.Text.Trim)
            ' GetMasterSeriesId returns 0 when no cached name matches, so 0 means "not cached".
            If _masterSeriesId > 0 Then
                masterSeriesId = _masterSeriesId
            Else
                ' Validate the series name with server 
                _exchangeSeries = ValidateSeries(Me.txtSeries.Text.Trim)
                ' A series found by the server search is added to the main window cache, so the
                ' next lookup finds it locally.
                If _exchangeSeries Is Nothing = False Then
                    masterSeriesId = _exchangeSeries.Id
                    ' Add the series to the master cache
                    _mainWindow.AddSeriesToCache(_exchangeSeries)
                Else
                    ' Add series name only to exchange first
                    _masterSeries = New LSMasterSeries
                    _masterSeries.Name = Me.txtSeries.Text.Trim
                    _masterSeries.Description = Nothing

                    ' Reached only when neither the cache nor the search gave a series; the new
                    ' series is created with just a name.
                    _addedExchangeSeries = ElvaRia.Exchange.Client.Component.ExchangeServiceProvider.Instance.ExchangeVideoManager.AddSeriesToExchange(_masterSeries)
                    ' A null result or an Id of 0 counts as a failed creation; nothing is
                    ' submitted and the dialog stays open.
                    If _addedExchangeSeries Is Nothing OrElse _addedExchangeSeries.Id = 0 Then
                        MsgBox(String.Format("Unable to add new series, {1}, to ElvaRia Exchange.{0}{0}Please ensure that the network connectivity is available and then try again.", Environment.NewLine, Me.txtSeries.Text.Trim), MsgBoxStyle.Exclamation, "ElvaRia Exchange")
                        Return
                    End If

                    masterSeriesId = _addedExchangeSeries.Id

                    ' Add the series to the master cache
                    _mainWindow.AddSeriesToCache(_addedExchangeSeries)
                End If
            End If
        End If

        ' Go over the list of chosen categories and get their ids
        Dim userChosenCategoriesForVideo As New List(Of ULong)
        ' CheckedItems holds the NewHomeCategory objects added in PopulateCategories; the earlier
        ' check guarantees at least one.
        For Each category As NewHomeCategory In Me.lstCategory.CheckedItems
            userChosenCategoriesForVideo.Add(category.Id)
        Next

        ' Build the video metadata
        Dim masterVideo As LSMasterVideo
        Dim metaItem As VideoMetadata
        metaItem = New VideoMetadata
        metaItem.FileSize = _libraryVideo.TotalFileSize
        metaItem.EpisodeNumber = Nothing

        ' Check for user not specifying a broadcast channel
        If Me.chkTvBroadcast.Checked = False OrElse CType(Me.cmbChannel.SelectedItem, MediaChannel).Id = 0 Then
            ' An unticked checkbox or the placeholder (Id 0) both mean no channel, even if a
            ' channel was picked before unticking.
            masterChannelId = Nothing
        Else
            masterChannelId = CType(Me.cmbChannel.SelectedItem, MediaChannel).Id
        End If

        ' Create a new LSMaster video object
        masterVideo = New LSMasterVideo
        masterVideo.Name = Me.txtVideoTitle.Text
        ' Cannot be the placeholder, because index 0 was rejected above.
        masterVideo.Rating = CType(Me.cmbRating.SelectedItem, MasterRatingItem).Id
        masterVideo.Duration = _libraryVideo.Duration
        masterVideo.Description = Me.txtDescription.Text
        masterVideo.TrackingCode = _libraryVideo.TrackingCode
        masterVideo.Metadata = metaItem
        masterVideo.Categories = userChosenCategoriesForVideo
        masterVideo.Series = masterSeriesId
        masterVideo.Channel = masterChannelId
        masterVideo.ProductionYear = Nothing
        masterVideo.DateBroadcast = broadcastDate

        ' On success the dialog closes with DialogResult OK. On failure an error is shown and the
        ' dialog stays open for another try; a series created earlier is by then in the cache, so
        ' a retry reuses it.
        If ElvaRia.Exchange.Client.Component.ExchangeServiceProvider.Instance.ExchangeVideoManager.AddVideoToExchange(masterVideo) Then
            MessageBox.Show(Me, String.Format("The video, {0}, has successfully been submitted to ElvaRia Exchange.", Me.txtVideoTitle.Text), "Video Submitted Successfully", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Else
            MessageBox.Show(Me, String.Format("Unable to contribute this video to ElvaRia Exchange.{0}{0}Please ensure that the network connectivity is available.", Environment.NewLine), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    Private Sub btnCancel_Click(sender As System.Object, e As System.EventArgs) Handles btnCancel.Click
        ' Closes without setting DialogResult, so a modal caller sees Cancel.
        Me.Close()
    End Sub

#End Region

#Region " DateTime Picker"

    Private Sub UploadVideoDetails_MouseDown(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles MyBase.MouseDown
        ' Clicking the form's own surface hides the calendar popup.
        Me.mncBroadcastDate.Visible = False
    End Sub

    Private Sub txtBroadcastDate_Click(sender As Object, e As System.EventArgs) Handles txtBroadcastDate.Click
        Me.mncBroadcastDate.Visible = True
        ' Shows the calendar 2 pixels below the date box, aligned with its left edge.
        Me.mncBroadcastDate.Location = New Point(Me.txtBroadcastDate.Location.X, Me.txtBroadcastDate.Location.Y + Me.txtBroadcastDate.Height + 2)
    End Sub

    Private Sub txtBroadcastDate_LostFocus(sender As Object, e As EventArgs) Handles txtBroadcastDate.LostFocus
        ' Keeps the calendar visible when focus has moved into it; otherwise clicking a date would
        ' hide the calendar before the selection registers.
        If Me.mncBroadcastDate.Focused = False Then
            Me.mncBroadcastDate.Visible = False
        End If
    End Sub

    Private Sub mncBroadcastDate_DateSelected(sender As Object, e As System.Windows.Forms.DateRangeEventArgs) Handles mncBroadcastDate.DateSelected
        ' Only the start of the selected range is used, as a short date string that the OK handler
        ' parses back.
        Me.txtBroadcastDate.Text = Me.mncBroadcastDate.SelectionRange.Start.ToShortDateString
        Me.mncBroadcastDate.Visible = False
    End Sub

#End Region

#Region " Populate lists "

    Private Sub PopulateCategories()
        Try
            ' When the cache is null the list stays empty, so the category check on OK can never
            ' pass; this case is only logged.
            If _mainWindow.MasterExchangeCategories Is Nothing = False Then
                Me.lstCategory.DisplayMember = "Name"
                For Each category As NewHomeCategory In _mainWindow.MasterExchangeCategories
                    Me.lstCategory.Items.Add(category)
                Next
            Else
                FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(Nothing, "No master exchange categories are loaded.", "{8CC9ED0A-F472-4E5D-B46F-476CC0E5B27A}")
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(ex, "An error occurred while loading up the categories", "{FC85A517-97BD-4B9E-BDD0-519B66FD3A08}")
        End Try
    End Sub

    Private Sub PopulateBroadcastChannels()
        Try
            Me.cmbChannel.DisplayMember = "Name"
            Dim defaultChannel As New MediaChannel
            ' Placeholder added first so it sits at index 0 with Id 0, which the OK handler treats
            ' as no channel.
            defaultChannel.Name = "On which channel did this video broadcast?"
            defaultChannel.Id = 0
            Me.cmbChannel.Items.Add(defaultChannel)
            If _mainWindow.MasterBroadcastChannels Is Nothing = False Then
                ' Channels are listed sorted by name; OrderBy yields a new sequence and leaves the
                ' cache order as it is.
                For Each channel As MediaChannel In _mainWindow.MasterBroadcastChannels.OrderBy(Function(c As MediaChannel) c.Name)
                    Me.cmbChannel.Items.Add(channel)
                Next
            Else
                FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(Nothing, "No broadcast channels are loaded.", "{D644EF6D-3A2C-46E7-B45C-405CE9B86413}")
            End If
            ' Starts on the placeholder, so the user must actively pick a channel.
            Me.cmbChannel.SelectedIndex = 0
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(ex, "An error occurred while loading up the broadcast channels", "{48831D8E-639B-4835-9CB1-F14F8493C749}")
        End Try
    End Sub

    Private Sub PopulateRatings()
        Try
            Me.cmbRating.DisplayMember = "DisplayName"

            Dim masterRating As New MasterRatingItem
            masterRating.DisplayName = "Please choose a rating"
            masterRating.Id = 0
            Me.cmbRating.Items.Add(masterRating)
            ' Placeholder is selected before the cache is read, so any later failure still leaves
            ' a valid selection.
            Me.cmbRating.SelectedIndex = 0

            If _mainWindow.MasterVideoRatings Is Nothing = False Then
                For Each mRating As MasterRatingItem In _mainWindow.MasterVideoRatings
                    Me.cmbRating.Items.Add(mRating)
                Next
            Else
                FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(Nothing, "No ratings are loaded.", "{48447439-E987-40E6-99FC-EC2B96AAB492}")
            End If

            ' Maps the video's publisher rating to a master rating id for preselection; a result
            ' of 0 or any of the listed values leaves the placeholder selected, so the user must
            ' choose.
            Dim mapToMasterRating As ULong = ElvaRia.RatingHelper.MapPublisherRatingToMasterRating(_libraryVideo.RatingId)
            If mapToMasterRating = 55 OrElse mapToMasterRating = 108 OrElse mapToMasterRating = 179 OrElse mapToMasterRating = 150586 OrElse mapToMasterRating = 0 Then
                Me.cmbRating.SelectedIndex = 0
            Else
                ' Looks up the mapped id in the cached ratings; if it is not there the placeholder
                ' stays. With a null cache this throws, the catch logs it, and the placeholder
                ' from above remains.
                Dim selectedRating As MasterRatingItem = _mainWindow.MasterVideoRatings.Where(Function(mRating As MasterRatingItem) (mRating.Id = mapToMasterRating)).FirstOrDefault
                If selectedRating Is Nothing = False Then
                    Me.cmbRating.SelectedItem = selectedRating
                Else
                    Me.cmbRating.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(ex, "An error occurred while loading up the video ratings", "{F079F495-3EA4-420B-AF5F-77FC39FF1524}")
        End Try
    End Sub

    Private Sub PopulateSeriesAutoCompleteList()
        Dim seriesList As List(Of String) = Nothing
        If _mainWindow.MasterExchangeSeries Is Nothing = False Then
            seriesList = _mainWindow.MasterExchangeSeries.Select(Function(series As VideoSeries) series.Name).ToList()
            ' The autocomplete source is set only when at least one series name exists.
            If seriesList Is Nothing = False AndAlso seriesList.Count > 0 Then
                Dim autoCompleteSeries As New AutoCompleteStringCollection()
                autoCompleteSeries.AddRange(seriesList.ToArray)
                Me.txtSeries.AutoCompleteCustomSource = autoCompleteSeries
            End If
        End If
    End Sub

    Private Function GetMasterSeriesId(ByVal seriesName As String) As ULong
        Dim masterSeriesId As ULong
        If _mainWindow.MasterExchangeSeries Is Nothing = False Then
            ' Matches names ignoring case; FirstOrDefault over ULong ids yields 0 when nothing
            ' matches, which the caller reads as "not cached".
            masterSeriesId = _mainWindow.MasterExchangeSeries.Where(Function(series As VideoSeries) String.Compare(series.Name, seriesName, True) = 0).Select(Function(series As VideoSeries) series.Id).FirstOrDefault
        Else
            masterSeriesId = 0
        End If
        Return masterSeriesId
    End Function

#End Region

#Region " Broadcast Date and Channel "

    Private Sub chkTvBroadcast_CheckStateChanged(sender As Object, e As EventArgs) Handles chkTvBroadcast.CheckStateChanged
        ' Ticking enables every broadcast control; unticking disables them and resets the date
        ' text to the placeholder, dropping any chosen date. The channel selection is kept but
        ' ignored on OK while unticked.
        If Me.chkTvBroadcast.Checked Then
            Me.lblBroadcastDate.Enabled = True
            Me.lblBroadcastChannel.Enabled = True
            Me.txtBroadcastDate.Enabled = True
            Me.cmbChannel.Enabled = True
            Me.mncBroadcastDate.Enabled = True
        Else
            Me.lblBroadcastDate.Enabled = False
            Me.lblBroadcastChannel.Enabled = False
            Me.txtBroadcastDate.Enabled = False
            Me.cmbChannel.Enabled = False
            Me.mncBroadcastDate.Enabled = False

            Me.txtBroadcastDate.Text = DEFAULT_BROADCAST_DATE_MESSAGE
        End If
    End Sub

#End Region

#Region " Validate Series "

    Private Function ValidateSeries(seriesNameToBeValidate As String) As VideoSeries
        Try
            ' The first result of the server search is taken as the match. An exception is logged
            ' and gives Nothing, which makes the caller create a new series.
            Dim series As IEnumerable(Of VideoSeries) = ElvaRia.Exchange.Client.Component.ExchangeServiceProvider.Instance.ExchangeVideoManager.SearchVideoSeries(seriesNameToBeValidate)
            If series Is Nothing = False Then
                Return series.FirstOrDefault
            Else
                Return Nothing
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of ExchangeLoggerManager).RecordMessage(ex, "An error occurred while validating the series name with server.", "{C5C565FE-4C0F-4097-90C9-B76F6BC28EBF}")
        End Try
        Return Nothing
    End Function

#End Region

End Class
