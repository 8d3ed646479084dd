' Runs full-text subtitle searches against each recording device's Lucene index, shows the hits as
' per-device result panels, and turns a chosen hit into an editing and transcoding job. Pressing
' Enter in the search box calls SearchSubtitle, which builds panels and calls StartSearch for
' every matching device. The first device is searched at once; the rest are queued through the
' thread pool and marshalled back to the form thread with BeginInvoke. openEditor maps a hit onto
' an editing queue row and opens the show finder, and StartImport and CancelImport queue or cancel
' transcoding for the focused row. The fields _searchtext, blSearching, lastDeviceSearchPanel and
' _sortHandler are shared across these steps, and _sortHandler must be set before any search runs.
#Region "References"

Imports System.configuration
Imports System.Text.RegularExpressions
imports System.Threading
Imports System.Resources
Imports System.ServiceProcess
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization
Imports System.IO
Imports XPTable.Models
Imports XPTable.Renderers
Imports XPTable.Events
Imports XPTable.Editors
Imports CaptureAndConvert
Imports CaptureAndConvert.CCUtil
Imports CaptureAndConvert.DSUtil
Imports CaptureAndConvert.Utilities
Imports ElvaRia.PlayerComponent
Imports ElvaRia.Components.FootpedalLibrary

Imports ElvaRia.Components.Configuration
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.DVRUtility

Imports ElvaRia.CommonFolder

Imports System.Globalization
Imports System.Xml.XPath
Imports System.Threading.Thread

Imports ElvaRia.Components.ProfileManager

Imports Lucene.Net.Analysis
Imports Lucene.Net.Analysis.Standard
Imports Lucene.Net.Index
Imports Lucene.Net.Documents
Imports Lucene.Net.QueryParsers
Imports Lucene.Net.Search

Imports OBLETRA.Manager.WinSocketClient
Imports ElvaRia.VideoStitcher

imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Upload.Components

Imports ElvaRia.Components.MediaEditor.IAVSEngine.Frameserving


#End Region

Partial Public Class MainForm
	Inherits System.Windows.Forms.Form
    Implements IServiceProvider

#Region "Declarations"


#End Region

#Region " search controls "

#End Region


#Region "Variables"

    'For delete the disk cache used in conversion

#Region " search variables "

    '=========Multiple Device Search with Window Sock





#End Region

#End Region

#Region " Subtitle Searching "

#Region " Lucene.net "

#End Region

#End Region

#Region " Search Panel Events "

    ''' <summary>
    ''' Starts a full search when Enter is pressed with non-empty text. The text is copied into
    ''' txtSearch2 first because StartSearch builds its query from txtSearch2, not from txtSearch1.
    ''' </summary>
    Private Sub txtSearch1_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtSearch1.KeyPress

        ' Asc(e.KeyChar) = 13 is the carriage return sent by the Enter key; any other key, or an
        ' empty box, falls through and the character is typed as usual.
        If Asc(e.KeyChar) = 13 AndAlso txtSearch1.Text <> "" Then

            txtSearch2.Text = txtSearch1.Text
            btnSearch1.Text = "Back"
            ' StartSearch passes _sortHandler to CustomOrderedHits, so the handler has to be set
            ' before SearchSubtitle runs.
            _sortHandler = AddressOf SortSearchResults

            SearchSubtitle()

            ' Marking the key as handled stops the Enter character from reaching the text box
            ' after the search has started.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Lazily creates the row of per-device buttons that switch between device result panels, then
    ''' brings it to the front. The button count comes from CV247HostList.Count when the panel is
    ''' first built; later calls only reuse it.
    ''' </summary>
    Private Sub ShowMultipleDeviceSearchPanel()

        PictureBox2.Hide()

        If IsNothing(searchResultButtonPanel) Then
            searchResultButtonPanel = New SearchResultDeviceControl(CV247HostList.Count)
            ' OnDeviceButtonClicked reads the clicked button's TabIndex as the device index into
            ' CV247HostList.
            AddHandler searchResultButtonPanel.DeviceButtonClicked, AddressOf OnDeviceButtonClicked
            searchResultButtonPanel.Location = New Point(8, 37)
            pnlSearchResults.Controls.Add(searchResultButtonPanel)
        End If

        searchResultButtonPanel.BringToFront()

    End Sub

#End Region

#Region " Subtitle Searching "

#Region " Media subtitle searching "

    'On enhanced mode, it starts a loop to search through all devices
    '     The loop is existed when :
    '      - Search text change
    '      - first device searching result can be found
    '      - if the device is in sleep/hiberation mode, device searching time will be expired. return result immediately

    Public Sub SearchSubtitle(Optional ByVal titleid As String = "",
                        Optional ByVal m247device As CV247Host = Nothing)

        ' Serialises calls to this method on _searchRoot. Device searches queued further down run
        ' later through BeginInvoke, outside this lock.
        SyncLock _searchRoot
            Try

                Me.Cursor = Cursors.WaitCursor


                'Show searching 45 odes deivcve searching button if there are two
                'or more 4.5 devices
                If (CV247HostList.Count > 1) Then
                    ' A panel of device buttons is needed only when there are two or more devices;
                    ' with a single device the button panel stays Nothing, and later code checks
                    ' for that.
                    ShowMultipleDeviceSearchPanel()
                End If
                '=========The following code is for media editing.


                'If m247device is nothing, search all devices.

                Dim cc As SubChannel

                btnSearch1.Text = "Back"
                For Each m As CV247Host In CV247HostList
                    '    'BOG logo need to be off if searching are sent to devices.
                    For Each cc In m.SubChannelList
                        cc.SetChannelLabelBackgroundImage(True)
                    Next
                Next
                pnlSearchResults.Show()
                pnlSearchResults.BringToFront()

                ' A title-specific search blanks the remembered text so that the equality check
                ' below cannot skip it, even when the box text has not changed.
                If Not titleid = "" Then

                    _searchtext = ""

                End If

                ' A plain search with unchanged text does nothing, so pressing Enter again on the
                ' same text does not re-query the devices.
                If _searchtext.Equals(txtSearch1.Text) Then

                    'do nothing
                Else

                    ' When btnSearch2 reads "Back", this call acts as the back action: it restores
                    ' the button label and shows the last viewed device panel again instead of
                    ' searching.
                    If btnSearch2.Text = "Back" Then

                        'User click back button if they want to go back to cap files list.
                        btnSearch2.Text = "Search"


                        '16.10.13 bring search result of last click device search result to end page.
                        If Not IsNothing(lastDeviceSearchPanel) Then
                            lastDeviceSearchPanel.BringToFront()

                            lastDeviceSearchPanel.Focus()

                        End If

                    Else

                        blSearching = True

                        lblSearchResults.Text = "Search Results"

                        ' Only a full search (empty titleid) clears earlier results and panels; a
                        ' title search adds to what is already shown.
                        If titleid.Equals(String.Empty) Then
                            RemoveSearchResults()
                            lastDeviceSearchPanel = Nothing

                        End If



                        Dim eqTagList As New List(Of EQTag)
                        Dim firstsearch As Boolean = True

                        ' The first matching device is searched synchronously and its panel is
                        ' brought to the front. Every later device is handed to the thread pool,
                        ' which runs its search on the form's thread, so its results arrive after
                        ' this method returns. eqTagList keeps growing across devices and is never
                        ' cleared between them.
                        For i As Integer = 0 To CV247HostList.Count - 1

                            'all device search: get array on first time device loop.
                            'single device search: get array each time if single device is searching.
                            If IsNothing(m247device) OrElse m247device.Equals(CV247HostList(i)) Then

                                ' Collects every captured show from every subchannel of the device
                                ' into the shared list that StartSearch receives.
                                For Each mm As SubChannel In CV247HostList(i).SubChannelList
                                    eqTagList.AddRange(mm.CapturedShowList)


                                Next

                                'Create pnlResultList for device,
                                'normal search: Add search result controls to pnlResultList panel directly
                                'enhanced search: Add search result controls to List(Of Control) 
                                '                   return List(Of Control) to pnlResultList on device.
                                CreateSearchResultListPanels(titleid, i, firstsearch)


                                If firstsearch Then

                                    firstsearch = False


                                    Dim searchResult As New List(Of Control)
                                    ' Results are attached to the device panel only when
                                    ' StartSearch returns True. For the index-missing,
                                    ' unreadable-index and no-hits cases that means a single
                                    ' Label; when every hit was skipped the list is empty and
                                    ' nothing is attached.
                                    If StartSearch(titleid, CV247HostList(i), eqTagList, searchResult) Then


                                        CV247HostList(i).AddSearchResultListToPanel(titleid, searchResult)

                                        If titleid = "" Then
                                            ' Remembers the device's pnlResultList so that the
                                            ' back action can bring this panel forward again
                                            ' later.
                                            lastDeviceSearchPanel = GetDeviceSearchResultPanel(titleid, i)
                                            DisplaySearchResultOnDevice(titleid, i)

                                            If Not IsNothing(searchResultButtonPanel) Then
                                                ' Enables the device button at position 0 in the
                                                ' button panel.
                                                searchResultButtonPanel.EnableSearchDeviceButton(0, True)

                                            End If
                                        Else

                                            'Media Editor searching displays only one matched result
                                            DisplaySearchResultOnDevice(titleid, i)


                                            If Not IsNothing(searchResultButtonPanel) Then
                                                searchResultButtonPanel.EnableSearchDeviceButton(0, True)

                                            End If
                                            ' After a title search the button switches to "Back",
                                            ' so the next call to this method takes the back
                                            ' branch above.
                                            btnSearch2.Text = "Back"

                                        End If

                                    End If

                                Else

                                    ' The queued search runs only when a second matching device
                                    ' exists, which needs at least two hosts; in that case
                                    ' ShowMultipleDeviceSearchPanel has already created
                                    ' searchResultButtonPanel, which OnSearchSubtitleOnDevice uses
                                    ' without a Nothing check.
                                    ThreadPool.QueueUserWorkItem(AddressOf BeginInvokeSearchSubtitleOnDevice, New SubtitleSearchArgument(titleid, CV247HostList(i), eqTagList))

                                End If

                            End If


                        Next

                    End If

                End If


                ' The text is stored only for full searches, so the next Enter with the same text
                ' is ignored while title searches always run.
                If titleid = "" Then
                    'Update search text that will use to verify search text was changed or not
                    _searchtext = txtSearch1.Text

                End If


            Catch ex As Exception

                Log("Encountered an exception in quering for subtitle searching result (initialising layout) " & vbCrLf & ex.ToString())

                ' Resets the flag here because an exception thrown before StartSearch finishes
                ' leaves blSearching set to True.
                blSearching = False

            Finally

                Me.Cursor = Cursors.Default
            End Try
        End SyncLock


    End Sub


    ''' <summary>
    ''' Queries one device's subtitle index with the text in txtSearch2 and fills
    ''' searchResultControls with either a single explanatory Label or one ctrSearchResult per
    ''' usable hit. It returns True on each Label path and, at the end, only when the first control
    ''' is a ctrSearchResult. blSearching is True for the duration and is reset on every return
    ''' path.
    ''' </summary>
    Public Function StartSearch(ByVal titleid As String, ByVal cv247host As CV247Host, ByVal eqTagList As List(Of EQTag), ByRef searchResultControls As List(Of Control)) As Boolean

        blSearching = True

        If (IsNothing(searchResultControls)) Then
            searchResultControls = New List(Of Control)
        End If


        If (Not IsNothing(searchResultButtonPanel)) Then
            ' The tooltip index is the host's position in CV247HostList, which matches the order
            ' of the device buttons.
            searchResultButtonPanel.SetSearchDeviceTooltip(ToolTip, CV247HostList.IndexOf(cv247host), cv247host.HostIP)
        End If


        ' With no segment file the device has no usable index yet, so the method stops with a
        ' Label and returns True so that the caller still shows the message.
        If (Not cv247host.UNCCV247SubtitleSegmentFile.Exists) Then


            Dim lblError As New Label

            lblError.Text = "The search index file cannot be found or has not been created. Indexing may take 1 hour to process."

            lblError.Width = cv247host.pnlResultList.Width

            lblError.TextAlign = ContentAlignment.TopCenter

            lblError.Location = New Point(0, 10)

            searchResultControls.Add(lblError)


            blSearching = False

            Return True
        End If



        Dim searcher As IndexSearcher

        Try
            ' Opening the searcher can throw when the index directory is unreachable or damaged;
            ' that case also returns an explanatory Label with True.
            searcher = New IndexSearcher(cv247host.UNCCV247SubtitleDirectory.FullName)
        Catch ex As Exception

            Dim lblError As New Label

            lblError.Text = "The search index cannot be read. Error: " & ex.Message

            lblError.Width = cv247host.pnlResultList.Width

            lblError.TextAlign = ContentAlignment.TopCenter

            lblError.Location = New Point(0, 10)

            searchResultControls.Add(lblError)


            blSearching = False

            Log("Encountered an exception Lucene.Net.Search.IndexSearcher!" & vbCrLf & ex.ToString())

            Return True
        End Try


        ' The search inputs stay disabled until the hits are processed; both later exit paths
        ' enable them again.
        btnSearch2.Enabled = False
        txtSearch1.Enabled = False
        txtSearch2.Enabled = False


        Dim analyzer As StandardAnalyzer = New StandardAnalyzer()


        ' Terms without a field prefix are matched against the "subtext" field, and the
        ' StandardAnalyzer tokenises the query the same way for each search.
        Dim parser As QueryParser = New QueryParser("subtext", analyzer)

        Dim searchQuery As Query

        Dim orderedHits As CustomOrderedHits
        Dim hitsLength As Integer


        Try

            Dim filteredTerm As String = ""

            If (Not IsNothing(txtSearch2.Text)) Then
                ' Strips every character outside printable ASCII (space to tilde) before parsing,
                ' so "café night" becomes "caf night".
                filteredTerm = Regex.Replace(txtSearch2.Text, "[^\u0020-\u007E]", "")


            End If


            ' Parse throws on malformed query syntax, such as an unbalanced quote; the catch then
            ' sets hitsLength to 0 and the "No Results found." path runs.
            searchQuery = parser.Parse(filteredTerm)
            ' Hits are ordered by the handler stored in _sortHandler, which is SortSearchResults
            ' when the search started from the Enter key.
            orderedHits = New CustomOrderedHits(searcher.Search(searchQuery), _sortHandler)


            hitsLength = orderedHits.Length

        Catch ex As Exception
            Log("Encountered an exception in querying for searching result." & vbCrLf & ex.ToString())
            hitsLength = 0
        End Try


        LnLog(String.Format("Number of shows found on {0}: {1}", cv247host.HostIP, hitsLength.ToString))

        If (hitsLength = 0) Then

            Dim lblError As New Label

            lblError.Text = "No Results found."

            lblError.Width = cv247host.pnlResultList.Width

            lblError.TextAlign = ContentAlignment.TopCenter

            lblError.Location = New Point(0, 10)

            searchResultControls.Add(lblError)

            searcher.Close()

            btnSearch1.Enabled = True
            btnSearch2.Enabled = True

            txtSearch1.Enabled = True
            txtSearch2.Enabled = True

            blSearching = False
            Return True

        End If

        ' At most 400 hits are turned into controls; for 950 hits only the first 400 in sorted
        ' order are used.
        Dim max As Integer = 400

        If (hitsLength > max) Then

            hitsLength = max
        End If

        Dim showCount As Integer = 0

        For i As Integer = 0 To hitsLength - 1

            If (hitsLength > orderedHits.Length) Then


                Exit For
            End If


            Dim tmpid As Integer = 0
            If (titleid = "") Then

                For k As Integer = 0 To i - 1
                    If orderedHits.Doc(i).Get("titleid") = orderedHits.Doc(k).Get("titleid") Then

                        tmpid += 1
                        If (tmpid = 3) Then
                            orderedHits.Doc(i).Get("titleid")
                        End If
                    End If
                Next
            End If

            Try
                ' While the editing queue table has no rows, every hit is skipped, the list stays
                ' empty, and the method ends by returning False.
                If ((editingQueueTable.TableModel.Rows.Count = 0)) Then
                    Continue For
                End If
                Dim doc As Document = orderedHits.Doc(i)
                Dim hitTitleid As String = doc.Get("titleid")
                ' During a title search, only hits whose titleid equals the requested one are
                ' kept.
                If Not titleid.Equals(String.Empty) Then
                    If Not hitTitleid.Equals(titleid) Then
                        Log("titleid <> And doc.Get(titleid) <> titleid, skip this show.")
                        Continue For
                    End If
                End If

                Dim prestr As String = doc.Get("broadcasttimestart")
                Dim poststr As String = doc.Get("broadcasttimestop")

                Dim predatestr As String

                Try
                    predatestr = doc.Get("broadcastdate")
                Catch ex As Exception
                    Log("Encountered an exception in during 247 search (parsing broadcast date) " & vbCrLf & ex.ToString())
                End Try


                Dim search_start_time As DateTime = New DateTime
                Dim search_end_time As DateTime = New DateTime

                Dim dateinf As DateTimeFormatInfo = _culture._247CultureInfo.DateTimeFormat

                ' Builds the show's start time from the broadcast date plus the start clock text.
                ' The stop time uses the same date, so a show from 23:30 to 00:30 first parses as
                ' ending before it starts and is moved to the next day.
                search_start_time = DateTime.Parse(predatestr, dateinf)
                search_start_time = DateTime.Parse(search_start_time.ToShortDateString & " " & prestr, dateinf)

                search_end_time = DateTime.Parse(search_start_time.ToShortDateString & " " & poststr, dateinf)
                If (search_start_time.Ticks > search_end_time.Ticks) Then
                    search_end_time = search_end_time.AddDays(1)
                End If


                Dim subtext As String = doc.Get("subtext")
                Dim varTitle As String = doc.Get("title")

                ' The stored subtext begins with the title and one separator character, which are
                ' cut off here. A subtext shorter than that throws, and the outer catch skips the
                ' hit.
                Dim shortsubstr As String = subtext.Substring(varTitle.Length + 1)

                'Chop the subtext so that the search term is displayed in the middle of the sample text
                Dim termfound As Boolean = False
                Dim imaxsubstrsz As Integer = 196
                ' Text that is entirely upper case is limited to 156 characters instead of 196.
                If shortsubstr = shortsubstr.ToUpper Then
                    imaxsubstrsz = 156
                End If
                ' Only text longer than the limit plus 4 is trimmed. With the 196 limit, a
                ' 200-character text is kept whole, and a 201-character text is trimmed.
                If shortsubstr.Length > imaxsubstrsz + 4 Then
                    For Each searchtext As String In txtSearch2.Text.Replace("""", "").Split(" ")
                        ' IndexOf must be greater than 0, so a term found at position 0 does not
                        ' count. On the first term found in the leading window, the text keeps its
                        ' first imaxsubstrsz characters followed by " ...".
                        If shortsubstr.Substring(0, imaxsubstrsz).IndexOf(searchtext) > 0 Then
                            termfound = True
                            shortsubstr = shortsubstr.Substring(0, imaxsubstrsz) + " ..."
                            Exit For
                        End If

                    Next
                    If Not termfound Then
                        ' When no term appears in the leading window, the last imaxsubstrsz
                        ' characters are kept instead: a 300-character text with limit 196 keeps
                        ' characters 104 to 299, prefixed with "... ".
                        shortsubstr = "... " + shortsubstr.Substring(shortsubstr.Length - imaxsubstrsz, imaxsubstrsz)
                    End If
                End If
                Dim rc As New ctrSearchResult(cv247host)

                rc.Location = New Point(0, 46)
                rc.RichTextBox1.Text = shortsubstr
                rc.RichTextBox1.Multiline = True
                rc.Title = varTitle

                If titleid.Equals(String.Empty) Then

                    rc.TitleID = hitTitleid

                End If
                rc.Channel = doc.Get("channel")

                rc.BroadcastStartTime = prestr
                rc.BroadcastStopTime = poststr

                Try
                    ' subtime is parsed as a time on today's date, so subtracting Date.Today
                    ' leaves the offset from midnight in ticks, then 10 seconds (100,000,000
                    ' ticks) are removed. "00:12:30" gives 7,500,000,000 ticks less 100,000,000,
                    ' which is 12 minutes 20 seconds.
                    rc.SubtitleTime = DateTime.Parse(doc.Get("subtime") & "").Subtract(Date.Today).Ticks - 100000000
                Catch ex As Exception
                    Log("bad subtitle time. skip this show. " + rc.BroadcastStartTime + " - " + rc.BroadcastStopTime + ", " + predatestr)
                    Continue For
                End Try

                ' showCount counts only hits that got this far, so the logged total can be below
                ' hitsLength when hits were skipped.
                showCount += 1
                rc.BroadcastDate = predatestr


                rc.SearchContext = subtext
                rc.Description = doc.Get("description")
                rc.SearchTerm = txtSearch2.Text

                rc.ctrParentForm = Me

                searchResultControls.Add(rc)
            Catch ex As Exception
                ex.ToString()
                Log("Encountered an exception in during 247 search (processing subtitles) " & vbCrLf & ex.ToString())
            End Try

        Next

        Log("Actual added search result: " + showCount.ToString)


        Try
            searcher.Close()
        Catch ex As Exception
            Log("Encountered an exception in during 247 search (closing search engine) " & vbCrLf & ex.ToString())
        End Try

        btnSearch1.Enabled = True
        btnSearch2.Enabled = True
        txtSearch1.Enabled = True
        txtSearch2.Enabled = True

        blSearching = False

        'Return True if search result is found and Search Result list has any item.
        'If Search result is not found, the search result list just has Label control. This case has just one item in search result list
        If searchResultControls.Count >= 1 AndAlso
           searchResultControls(0).GetType Is GetType(ctrSearchResult) Then

            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Comparison handler for CustomOrderedHits. Negating Comparer.Default puts higher scores
    ''' first: for scores 0.8 and 0.5 Compare gives 1, which becomes -1, so x comes first. Equal
    ''' scores fall back to the documents' dates, newest first.
    ''' </summary>
    Private Function SortSearchResults(ByVal searchHits As Hits, ByVal x As Integer, ByVal y As Integer) As Integer
        Dim xScore As Single = searchHits.Score(x)
        Dim yScore As Single = searchHits.Score(y)
        Dim defaultComparer As IComparer = Comparer.Default
        Dim result As Integer = (-1 * defaultComparer.Compare(xScore, yScore))

        ' sort by score first
        If (result = 0) Then
            ' sort by date next
            Dim xDate As DateTime = ToDateTime(searchHits.Doc(x))
            Dim yDate As DateTime = ToDateTime(searchHits.Doc(y))
            result = (-1 * defaultComparer.Compare(xDate, yDate))
        End If

        Return result
    End Function


    ''' <summary>
    ''' Runs on a thread-pool thread and only posts the real work to the form's message queue, so
    ''' StartSearch, which reads and changes controls, runs on the form's thread after
    ''' SearchSubtitle has returned.
    ''' </summary>
    Private Sub BeginInvokeSearchSubtitleOnDevice(ByVal obj As Object)

        Me.BeginInvoke(New Action(Of SubtitleSearchArgument)(AddressOf OnSearchSubtitleOnDevice), obj)

    End Sub

    Private Sub OnSearchSubtitleOnDevice(ByVal obj As Object)

        LnLog("OnSearchSubtitleOnDevice...")

        Dim searchArg As SubtitleSearchArgument = DirectCast(obj, SubtitleSearchArgument)

        Log("CV247HostList.IndexOf(m247host): " + CV247HostList.IndexOf(searchArg.m247host).ToString)


        Dim searchResult As New List(Of Control)
        ' Finishes one queued device search. The device button is enabled only when results were
        ' attached, so devices whose search returned False keep their button disabled.
        If StartSearch(searchArg.titleid, searchArg.m247host, searchArg.eqTagList, searchResult) Then

            'add searchresults to Panel control.
            'it is sure that has searchresult if searchResult has more or equal item
            searchArg.m247host.AddSearchResultListToPanel(searchArg.titleid, searchResult)
            searchResultButtonPanel.EnableSearchDeviceButton(CV247HostList.IndexOf(searchArg.m247host), True)

        End If

    End Sub


    Private Sub DisplaySearchResultOnDevice(ByVal titleid As String, _
                                            ByVal m247DeviceIndex As Integer)

        GetDeviceSearchResultPanel(titleid, m247DeviceIndex).BringToFront()
        GetDeviceSearchResultPanel(titleid, m247DeviceIndex).Focus()
    End Sub


    ''' <summary>
    ''' Switches to the clicked device's results. The button's TabIndex is its device index, and the
    ''' heading shows "Search Results" followed by two spaces and the host IP in parentheses.
    ''' </summary>
    Private Sub OnDeviceButtonClicked(ByVal sender As Object, ByVal e As EventArgs)
        btnSearch2.Text = "Search"
        lblSearchResults.Text = String.Format("Search Results{0}({1})", "".PadRight(2), CV247HostList((DirectCast(sender, Button).TabIndex)).HostIP)

        DisplaySearchResultOnDevice("", _
                                    DirectCast(sender, Button).TabIndex)


        ' Stores this device's panel so that the back action in SearchSubtitle restores the panel
        ' the user viewed last.
        lastDeviceSearchPanel = CV247HostList(DirectCast(sender, Button).TabIndex).pnlResultList
    End Sub

    ''' <summary>
    ''' Rebuilds both result panels of one device in a fixed order: the more-results panel is
    ''' created, old result controls are cleared, the caller's thread pauses for one second, then
    ''' the main result panel is created and optionally raised. The pause runs on the form's thread,
    ''' so each device searched synchronously blocks the UI for that second.
    ''' </summary>
    Private Sub CreateSearchResultListPanels(ByVal titleid As String, _
                                             ByVal m247DeviceIndex As Integer, _
                                             ByVal bringToFront As Boolean)

        CV247HostList(m247DeviceIndex).CreateSearchMoreResultListPanel(pnlSearchResults)

        CV247HostList(m247DeviceIndex).ClearCtrSearchResultControls()
        ' Media Editor search
        ' Create Search More Result List panel

        'Time delay
        Thread.Sleep(1000)

        CV247HostList(m247DeviceIndex).CreateSearchResultListPanel(pnlSearchResults)

        If (bringToFront = True) Then
            GetDeviceSearchResultPanel(titleid, m247DeviceIndex).BringToFront()
        End If

        ' Processes pending window messages so that the new panels are painted before the search
        ' continues on the same thread.
        Application.DoEvents()

    End Sub


    ''' <summary>
    ''' Disables every device button, lets the form repaint, then disposes each host's search panel,
    ''' skipping Nothing entries in the host list.
    ''' </summary>
    Private Sub RemoveSearchResults()

        If Not IsNothing(searchResultButtonPanel) Then
            For i As Integer = 0 To CV247HostList.Count - 1
                searchResultButtonPanel.EnableSearchDeviceButton(i, False)
            Next
        End If

        Application.DoEvents()


        For Each m As CV247Host In CV247HostList
            If Not IsNothing(m) Then
                m.DisposeSearchPanel()
            End If
        Next
    End Sub


    ''' <summary>
    ''' A non-empty titleid selects the device's more-results panel, used by title searches; an
    ''' empty one selects the normal result list.
    ''' </summary>
    Private Function GetDeviceSearchResultPanel(ByVal titleid As String, _
                                    ByVal m247hostIndex As Integer) As Panel
        If Not (titleid.Equals(String.Empty)) Then

            Return CV247HostList(m247hostIndex).pnlMoreResultList
        Else

            Return CV247HostList(m247hostIndex).pnlResultList
        End If
    End Function

#End Region
#End Region
#Region "projects media subtitle searching to the video editing"
    ''' <summary>
    ''' Opens the editor for one search hit. It selects the hit's subchannel, finds the first
    ''' editing queue row whose recording window fully contains the show, and builds a TCQTag for
    ''' that part of the recording. Success is detected by a new row appearing in
    ''' transcodeQueueForAShowTable after OpenShowFinder.
    ''' </summary>
    Public Sub openEditor(ByVal result As ctrSearchResult, _
                          ByVal m247Device As CV247Host)


        Dim hittingRowCount As Integer
        Dim hittingEQTag As EQTag
        Dim hittingSubChannel As SubChannel

        For Each sub1 As SubChannel In m247Device.SubChannelList
            ' Channel names are matched case-insensitively, and the matching label is clicked in
            ' code so that the channel's state is updated as if the user had clicked it.
            If sub1.ChannelLabel.Name.ToLower.Equals(result.Channel.ToLower) Then

                lblChannel_MouseClick(sub1.ChannelLabel, Nothing)
                sub1.SetChannelLabelBackgroundImage(True)
                hittingSubChannel = sub1
                Exit For
            End If
        Next


        Dim showStart As New DateTime
        Dim showStop As New DateTime

        Dim dateinf As DateTimeFormatInfo = _culture._247CultureInfo.DateTimeFormat

        ' Start and stop are derived as in StartSearch: a stop time earlier than the start time is
        ' moved to the next day.
        showStart = DateTime.Parse(result.BroadcastDate, dateinf)
        Dim startText As String = showStart.ToShortDateString & " " & result.BroadcastStartTime

        Dim stopText As String = showStart.ToShortDateString & " " & result.BroadcastStopTime

        showStart = DateTime.Parse(startText, dateinf)
        showStop = DateTime.Parse(stopText, dateinf)
        If showStart.Subtract(showStop).TotalSeconds > 0 Then
            showStop = showStop.AddDays(1)
        End If


        'put the cursor to sub channel
        If editingQueueTable.TableModel.Rows.Count >= 1 Then

            For Each tableRow As Row In editingQueueTable.TableModel.Rows
                Dim rowTag As EQTag = tableRow.Tag
                ' A row matches only when the show lies entirely inside it: a 21:00–22:00 show
                ' fits a 20:55–22:05 recording but not one starting at 21:01. hittingRowCount
                ' tracks the row index for SelectCell because the loop enumerates rows, not
                ' indexes.
                If showStart.Ticks >= rowTag.StartTimeStamp AndAlso showStop.Ticks <= rowTag.StopTimeStamp Then
                    editingQueueTable.TableModel.Selections.SelectCell(hittingRowCount, 0)
                    hittingEQTag = tableRow.Tag
                    Exit For
                End If
                hittingRowCount += 1
            Next
        End If


        If hittingEQTag Is Nothing Then
            MsgBox("This Programme cannot be found. The recording may not have completed or the file has been deleted.",
                MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If


        'we will not the video and the tag selected yet. just find if the tag has been already in the queue
        If IsVideoInTranscoding(hittingEQTag) Then
            MsgBox("This file is currently being used and is locked for editing. The file will be available again once it has cleared from the Conversion Queue.", _
                 CType(MsgBoxStyle.SystemModal + MsgBoxStyle.Critical + MsgBoxStyle.Question, MsgBoxStyle), Me.Text)
            Exit Sub
        End If


        'OpenShowFinder
        Dim showTitle As String
        ' Everything from the first " - " on is dropped, so "News - Late Edition" becomes "News".
        If result.Title.IndexOf(" - ") > -1 Then
            showTitle = result.Title.Substring(0, result.Title.IndexOf(" - "))
        Else
            showTitle = result.Title

        End If

        Dim showDescription As String
        showDescription = result.Description

        Dim tmp As TCQTag

        Dim targetDirectory As String = "0"

        Try

            ' The range string holds the show's start and stop as tick offsets from the recording
            ' start; a show beginning 5 minutes into the recording starts at 3,000,000,000.
            tmp = New TCQTag(showTitle, showStart.Year, "Unrated", showDescription, result.Channel, _
                                      showStart.Ticks - hittingEQTag.StartTimeStamp & "-" & showStop.Ticks - hittingEQTag.StartTimeStamp, _
                                      "false-true-false", showStart.Ticks, showStop.Ticks, "LOCAL", New List(Of String), _
                                      targetDirectory, VideoEditingStatus.NotImported, _
                                      hittingEQTag, "", -1, False, TCQTransCodeMode.Default)

            ' The editor seeks to the subtitle's offset, which StartSearch set 10 seconds before
            ' the matched line.
            tmp.SeekTimeStamp = result.SubtitleTime

            'if the dialogue opened successfully. the count will be incremental
            Dim originalRowCount As Integer = transcodeQueueForAShowTable.RowCount
            OpenShowFinder(True, tmp, Nothing, Nothing, True)
            If originalRowCount < transcodeQueueForAShowTable.RowCount Then

                'open editor successfully

                'make the logo to be invisible


                hittingSubChannel.SetChannelLabelBackgroundImage(False)
                pnlSearchResults.Hide()
                pnlSearchResults.SendToBack()
            End If

        Catch ex As Exception
            MsgBox("ElvaRia 24-7 Manager detected an error whilst editing a show." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Information + MsgBoxStyle.SystemModal, Me.Text)
            Log("Encountered an exception while double clicking a cell of transcode queue for a show table." & vbCrLf & ex.ToString())
        Finally
            Me.Cursor = Cursors.Default
        End Try

    End Sub

#End Region

#Region " Media import and cancel "


    ''' <summary>
    ''' intialise transcoding function
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StartImport(ByVal mode As TCQTransCodeMode)

        Dim exportLocal As Boolean = False

        If mode And TCQTransCodeMode.SaveFiles Then
            exportLocal = True
        End If

        ' The export-local choice is written to the registry before anything else, so it is
        ' persisted even if the dialog below is cancelled.
        RegistryEditor.Instance().WriteLocalExport(exportLocal)

        Dim tttCell As Cell = transcodeQueueForAShowTable.TableModel.Rows(transcodeQueueForAShowTable.FocusedCell.Row).Cells(transcodeQueueForAShowTable.FocusedCell.Column)

        ' Disabling the clicked cell blocks repeat clicks while the row is processed; cancelling
        ' the save dialog re-enables it.
        tttCell.Enabled = False

        ' An empty convert queue means this row will be the first job, so the context menu flag is
        ' set here and the row ID is recorded further down.
        If convertQueueList.Count = 0 Then
            _disableTranscodeForAShowTableContextMenu = True
        End If

        Dim tttRow As Row = GetTranscodeQueueForAShowTableFocusedRow()

        If Not IsNothing(tttRow) Then

            Dim focusedTag As TCQTag = tttRow.Tag
            focusedTag.TransCodeMode = mode

            If (mode And TCQTransCodeMode.SaveFiles) Then

                Dim dirpath As String = String.Empty

                Dim filter As String = "MP4 files (*.mp4)|*.mp4|MP3 files (*.mp3)|*.mp3|All files (*.*)|*.*"

                Dim defaultExt As String = ".mp4"

                ' The mode flags are checked in order, Default, then MPEG4, then MP3, and the
                ' first flag that is set chooses the filter and extension.
                If (mode And TCQTransCodeMode.Default) Then
                    filter = "WMV files (*.wmv)|*.wmv|All files (*.*)|*.*"
                    defaultExt = ".wmv"
                ElseIf (mode And TCQTransCodeMode.MPEG4) Then
                    filter = "MP4 files (*.mp4)|*.mp4|All files (*.*)|*.*"
                    defaultExt = ".mp4"
                    If Not Envt.Standalone Then
                        Dim mp4Profile As CaptureAndConvert.MP4Profiles = RegistryEditor.Instance().ReadMP4ProfileExport()

                        Dim profileResolution As String = ""

                        If (mp4Profile.ToString.IndexOf("720p") > -1) Then
                            profileResolution = "720p"
                        ElseIf (mp4Profile.ToString.IndexOf("240p") > -1) Then
                            profileResolution = "240p"
                        End If

                    End If


                ElseIf (mode And TCQTransCodeMode.MP3) Then
                    filter = "MP3 files (*.mp3)|*.mp3|All files (*.*)|*.*"
                    defaultExt = ".mp3"

                    Dim audioOutputBitrate As String = RegistryEditor.Instance().ReadAudioOutputBitrate().ToString

                End If

                outputFileSaveDialog.DefaultExt = defaultExt
                outputFileSaveDialog.AddExtension = True
                outputFileSaveDialog.Filter = filter
                outputFileSaveDialog.FilterIndex = 0


                ' Removes the characters Windows forbids in file names (\ / : * ? " < > |), so a
                ' title "A/B: C" becomes "AB C" before the extension.
                Dim m As New Regex("[\\\/\:\*\?\""\<\>\|]")

                outputFileSaveDialog.FileName = m.Replace(String.Format("{0}.{1}", focusedTag.VideoTitle, outputFileSaveDialog.DefaultExt), String.Empty)

                Dim tmpResult As DialogResult = outputFileSaveDialog.ShowDialog(Me)

                Application.DoEvents()

                If tmpResult = DialogResult.OK Then


                    ' The chosen path is split into name, extension and folder on the tag, and the
                    ' folder is also saved through WriteTranscodeTargetDirectory.
                    focusedTag.OutputFileNamePrefix = Path.GetFileNameWithoutExtension(outputFileSaveDialog.FileName)
                    focusedTag.OutputFileExtension = Path.GetExtension(outputFileSaveDialog.FileName)
                    focusedTag.TargetDirectory = Path.GetDirectoryName(outputFileSaveDialog.FileName)

                    WriteTranscodeTargetDirectory(focusedTag, focusedTag.TargetDirectory)
                Else
                    tttCell.Enabled = True

                    Exit Sub
                End If
            End If

            If convertQueueList.Count = 0 Then
                disableActionRowID = focusedTag.ID
            End If

            ' The row is marked as queued only after any save dialog has been accepted.
            UpdateTranscodeRowStatusToQueued(tttRow)

        End If

    End Sub

    ''' <summary>
    ''' Returns True only when at least three entries are True: {True, True, False} counts 2 and
    ''' gives False.
    ''' </summary>
    Private Function AreMultipleChaptersSelected(ByVal desiredChapters() As Boolean) As Boolean
        Dim cc As Integer = 0

        For Each chap As Boolean In desiredChapters
            If chap Then
                cc += 1
            End If
        Next

        Return cc > 2
    End Function

    ''' <summary>
    ''' Cancels transcoding for the focused row. A row whose status column (index 3) shows the
    ''' queued status is removed from the queue; any other row with a TCQTag has its running job
    ''' cancelled, and only that path repaints the row.
    ''' </summary>
    Private Sub CancelImport()
        Log("User clicked transcodeQueueForAShowTable to cancel video transcoding at (" & transcodeQueueForAShowTable.FocusedCell.Row & "," & transcodeQueueForAShowTable.FocusedCell.Column & ")...")

        transcodeQueueForAShowTable.TableModel.Rows(transcodeQueueForAShowTable.FocusedCell.Row).Cells(transcodeQueueForAShowTable.FocusedCell.Column).Enabled = False

        Dim tRow As XPTable.Models.Row = transcodeQueueForAShowTable.TableModel.Rows(transcodeQueueForAShowTable.FocusedCell.Row)

        If tRow.Cells(3).Text.Trim.Equals(GetVideoStatusStr(VideoEditingStatus.Queued)) Then
            CancelQueuedVideoTranscodingForAShow(tRow.Tag)
            Exit Sub
        End If

        Dim tmp As TCQTag = DirectCast(tRow.Tag, TCQTag)

        If Not IsNothing(tmp) Then

            CancelVideoTranscodingForAShow(tmp, True, True)
        End If

        transcodeQueueForAShowTable.InvalidateRow(tRow)

    End Sub

#End Region

End Class
