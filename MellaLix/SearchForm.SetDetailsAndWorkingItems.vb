' Fills the podcast, audio, image and LO detail panes of the search form, and loads and searches
' the working items kept per folder. Each detail setter comes in a ClkPackage form, and all but
' the podcast one also take a positional string array; each enables its text boxes, fills them and
' resets their backgrounds. LoadWorkingItems stores the dictionary returned by
' libmain.GetWorkingItems in workingItems, guarded by the updateLock flag. RetrieveWorkingItems
' reads that dictionary, so it finds nothing until a load has succeeded. It turns the criteria
' into keywords through GetSearchKeywordList, hands each folder's items to SearchWorkingItems and
' appends the matches to searchListView.
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Upload.Components.Extensions
Imports System.Threading

Partial Public Class SearchForm
    Inherits System.Windows.Forms.Form
    Implements IServiceProvider

    ''' <summary>
    ''' Fills the podcast pane from the package. The pane has no year or duration box, and the age
    ''' group text is the name returned by LibraryMain.GetAudienceGroupName rather than a raw
    ''' package field.
    ''' </summary>
    Private Sub SetPodcastDetails(ByVal clkPkg As FenviNor.ClkPackage)
        podcastTitleTextBox.Enabled = True
        podcastProducerTextBox.Enabled = True
        podcastPublisherTextBox.Enabled = True
        podcastItemCodeTextBox.Enabled = True
        podcastDistributorTextBox.Enabled = True
        podcastAgeGroupTextBox.Enabled = True
        podcastDescriptionTextBox.Enabled = True

        podcastTitleTextBox.Text = clkPkg.Title
        podcastPublisherTextBox.Text = clkPkg.Publisher
        podcastProducerTextBox.Text = clkPkg.Producer
        podcastItemCodeTextBox.Text = clkPkg.Identifier
        podcastDistributorTextBox.Text = clkPkg.Distributor
        podcastAgeGroupTextBox.Text = LibraryMain.GetAudienceGroupName(clkPkg)

        ' A null or empty description becomes an empty string, so FormatLineBreak is only called
        ' on text that holds at least one character.
        Dim description As String = Nothing
        If String.IsNullOrEmpty(clkPkg.Description) Then
            description = String.Empty
        Else
            description = clkPkg.Description.FormatLineBreak()
        End If
        podcastDescriptionTextBox.Text = description

        ' Six boxes take the system window color, while the description box is set to plain white.
        podcastTitleTextBox.BackColor = SystemColors.Window
        podcastProducerTextBox.BackColor = SystemColors.Window
        podcastPublisherTextBox.BackColor = SystemColors.Window
        podcastItemCodeTextBox.BackColor = SystemColors.Window
        podcastDistributorTextBox.BackColor = SystemColors.Window
        podcastAgeGroupTextBox.BackColor = SystemColors.Window
        podcastDescriptionTextBox.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Reads the array by position: 0 title, 1 duration, 2 year, 3 producer, 4 item code, 5
    ''' distributor, 6 age group, 7 description. Any array with fewer than eight entries throws
    ''' IndexOutOfRangeException partway through, leaving the earlier boxes already filled. The
    ''' description is shown as given, without FormatLineBreak.
    ''' </summary>
    Private Sub SetAudioDetails(ByVal details As String())
        audioYearTextBox.Enabled = True
        audioTitleTextBox.Enabled = True
        audioProducerTextBox.Enabled = True
        audioDurationTextBox.Enabled = True
        audioItemCodeTextBox.Enabled = True
        audioDistributorTextBox.Enabled = True
        audioAgeGroupTextBox.Enabled = True
        audioDescriptionTextBox.Enabled = True

        audioTitleTextBox.Text = details(0)
        audioDurationTextBox.Text = details(1)
        audioYearTextBox.Text = details(2)
        audioProducerTextBox.Text = details(3)
        audioItemCodeTextBox.Text = details(4)
        audioDistributorTextBox.Text = details(5)
        audioAgeGroupTextBox.Text = details(6)
        audioDescriptionTextBox.Text = details(7)

        audioYearTextBox.BackColor = SystemColors.Window
        audioTitleTextBox.BackColor = SystemColors.Window
        audioProducerTextBox.BackColor = SystemColors.Window
        audioDurationTextBox.BackColor = SystemColors.Window
        audioItemCodeTextBox.BackColor = SystemColors.Window
        audioDistributorTextBox.BackColor = SystemColors.Window
        audioAgeGroupTextBox.BackColor = SystemColors.Window
        audioDescriptionTextBox.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Same field order as the array overload, but the age group name comes from LibraryMain and
    ''' the description goes through the same null or empty handling as the podcast pane.
    ''' </summary>
    Private Sub SetAudioDetails(ByVal clkPkg As FenviNor.ClkPackage)
        audioYearTextBox.Enabled = True
        audioTitleTextBox.Enabled = True
        audioProducerTextBox.Enabled = True
        audioDurationTextBox.Enabled = True
        audioItemCodeTextBox.Enabled = True
        audioDistributorTextBox.Enabled = True
        audioAgeGroupTextBox.Enabled = True
        audioDescriptionTextBox.Enabled = True

        audioTitleTextBox.Text = clkPkg.Title
        audioDurationTextBox.Text = clkPkg.Duration
        audioYearTextBox.Text = clkPkg.Year
        audioProducerTextBox.Text = clkPkg.Producer
        audioItemCodeTextBox.Text = clkPkg.Identifier
        audioDistributorTextBox.Text = clkPkg.Distributor
        audioAgeGroupTextBox.Text = LibraryMain.GetAudienceGroupName(clkPkg)

        Dim description As String = Nothing
        If String.IsNullOrEmpty(clkPkg.Description) Then
            description = String.Empty
        Else
            description = clkPkg.Description.FormatLineBreak()
        End If
        audioDescriptionTextBox.Text = description

        audioYearTextBox.BackColor = SystemColors.Window
        audioTitleTextBox.BackColor = SystemColors.Window
        audioProducerTextBox.BackColor = SystemColors.Window
        audioDurationTextBox.BackColor = SystemColors.Window
        audioItemCodeTextBox.BackColor = SystemColors.Window
        audioDistributorTextBox.BackColor = SystemColors.Window
        audioAgeGroupTextBox.BackColor = SystemColors.Window
        audioDescriptionTextBox.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Uses the same eight-slot layout as the audio array, but slot 1 is never read because the
    ''' image pane has no duration box. The array still needs at least eight entries.
    ''' </summary>
    Private Sub SetImageDetails(ByVal details As String())
        imageYearTextBox.Enabled = True
        imageTitleTextBox.Enabled = True
        imageProducerTextBox.Enabled = True
        imageItemCodeTextBox.Enabled = True
        imageDistributorTextBox.Enabled = True
        imageAgeGroupTextBox.Enabled = True
        imageDescriptionTextBox.Enabled = True

        imageTitleTextBox.Text = details(0)
        imageYearTextBox.Text = details(2)
        imageProducerTextBox.Text = details(3)
        imageItemCodeTextBox.Text = details(4)
        imageDistributorTextBox.Text = details(5)
        imageAgeGroupTextBox.Text = details(6)
        imageDescriptionTextBox.Text = details(7)

        imageYearTextBox.BackColor = SystemColors.Window
        imageTitleTextBox.BackColor = SystemColors.Window
        imageProducerTextBox.BackColor = SystemColors.Window
        imageItemCodeTextBox.BackColor = SystemColors.Window
        imageDistributorTextBox.BackColor = SystemColors.Window
        imageAgeGroupTextBox.BackColor = SystemColors.Window
        imageDescriptionTextBox.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Image counterpart of the package overload. It fills the same fields as the audio one except
    ''' duration.
    ''' </summary>
    Private Sub SetImageDetails(ByVal clkPkg As FenviNor.ClkPackage)
        imageYearTextBox.Enabled = True
        imageTitleTextBox.Enabled = True
        imageProducerTextBox.Enabled = True
        imageItemCodeTextBox.Enabled = True
        imageDistributorTextBox.Enabled = True
        imageAgeGroupTextBox.Enabled = True
        imageDescriptionTextBox.Enabled = True

        imageTitleTextBox.Text = clkPkg.Title
        imageYearTextBox.Text = clkPkg.Year
        imageProducerTextBox.Text = clkPkg.Producer
        imageItemCodeTextBox.Text = clkPkg.Identifier
        imageDistributorTextBox.Text = clkPkg.Distributor
        imageAgeGroupTextBox.Text = LibraryMain.GetAudienceGroupName(clkPkg)

        Dim description As String = Nothing
        If String.IsNullOrEmpty(clkPkg.Description) Then
            description = String.Empty
        Else
            description = clkPkg.Description.FormatLineBreak()
        End If
        imageDescriptionTextBox.Text = description

        imageYearTextBox.BackColor = SystemColors.Window
        imageTitleTextBox.BackColor = SystemColors.Window
        imageProducerTextBox.BackColor = SystemColors.Window
        imageItemCodeTextBox.BackColor = SystemColors.Window
        imageDistributorTextBox.BackColor = SystemColors.Window
        imageAgeGroupTextBox.BackColor = SystemColors.Window
        imageDescriptionTextBox.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Same layout as the image array: slot 1 is skipped and slots 0 and 2 through 7 are read, so
    ''' eight entries are still required.
    ''' </summary>
    Private Sub SetLODetails(ByVal details As String())
        loYearTextBox.Enabled = True
        loTitleTextBox.Enabled = True
        loProducerTextBox.Enabled = True
        loItemCodeTextBox.Enabled = True
        loDistributorTextBox.Enabled = True
        loAgeGroupTextBox.Enabled = True
        loDescriptionTextBox.Enabled = True

        loTitleTextBox.Text = details(0)
        loYearTextBox.Text = details(2)
        loProducerTextBox.Text = details(3)
        loItemCodeTextBox.Text = details(4)
        loDistributorTextBox.Text = details(5)
        loAgeGroupTextBox.Text = details(6)
        loDescriptionTextBox.Text = details(7)

        loYearTextBox.BackColor = SystemColors.Window
        loTitleTextBox.BackColor = SystemColors.Window
        loProducerTextBox.BackColor = SystemColors.Window
        loItemCodeTextBox.BackColor = SystemColors.Window
        loDistributorTextBox.BackColor = SystemColors.Window
        loAgeGroupTextBox.BackColor = SystemColors.Window
        loDescriptionTextBox.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' LO counterpart of the package overload, with year but no duration.
    ''' </summary>
    Private Sub SetLODetails(ByVal clkPkg As FenviNor.ClkPackage)
        loYearTextBox.Enabled = True
        loTitleTextBox.Enabled = True
        loProducerTextBox.Enabled = True
        loItemCodeTextBox.Enabled = True
        loDistributorTextBox.Enabled = True
        loAgeGroupTextBox.Enabled = True
        loDescriptionTextBox.Enabled = True

        loTitleTextBox.Text = clkPkg.Title
        loYearTextBox.Text = clkPkg.Year
        loProducerTextBox.Text = clkPkg.Producer
        loItemCodeTextBox.Text = clkPkg.Identifier
        loDistributorTextBox.Text = clkPkg.Distributor
        loAgeGroupTextBox.Text = LibraryMain.GetAudienceGroupName(clkPkg)

        Dim description As String = Nothing
        If String.IsNullOrEmpty(clkPkg.Description) Then
            description = String.Empty
        Else
            description = clkPkg.Description.FormatLineBreak()
        End If
        loDescriptionTextBox.Text = description

        loYearTextBox.BackColor = SystemColors.Window
        loTitleTextBox.BackColor = SystemColors.Window
        loProducerTextBox.BackColor = SystemColors.Window
        loItemCodeTextBox.BackColor = SystemColors.Window
        loDistributorTextBox.BackColor = SystemColors.Window
        loAgeGroupTextBox.BackColor = SystemColors.Window
        loDescriptionTextBox.BackColor = Color.White
    End Sub

    ''' <summary>
    ''' Loads without blocking. A call made while another load holds the flag returns at once and
    ''' loads nothing.
    ''' </summary>
    Private Sub LoadWorkingItems()

        ' Atomically sets updateLock from 0 to 1 and returns the old value. Only the caller that
        ' saw 0 goes on, so two loads never run over each other.
        If Interlocked.CompareExchange(Me.updateLock, 1, 0) = 0 Then
            Try
                Dim items As Dictionary(Of IFolder, CLK()) = libmain.GetWorkingItems()

                ' Replaces the whole dictionary reference. If GetWorkingItems throws, the previous
                ' workingItems stays in place and the error is only shown in a message box.
                workingItems = items
            Catch ex As Exception
                MessageBox.Show(ex.Message, String.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Finally
                ' Runs on success and on failure, so a thrown exception cannot leave the flag
                ' stuck at 1 and block every later load.
                Interlocked.Exchange(Me.updateLock, 0)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Exits silently when nothing is loaded, the dictionary is empty, the criteria are empty or no
    ''' keywords result. Rows are appended and the list view is never cleared here, so the caller
    ''' must clear it between searches to avoid duplicates.
    ''' </summary>
    Private Sub RetrieveWorkingItems(ByVal criteria As String, ByVal searchFieldList As List(Of SearchSQLConverter.CvSearchCriteria))
        If workingItems Is Nothing Then Exit Sub
        If workingItems.Count <= 0 Then Exit Sub
        If String.IsNullOrEmpty(criteria) Then Exit Sub

        Dim keywordList As List(Of String) = GetSearchKeywordList(criteria)
        If keywordList Is Nothing OrElse keywordList.Count <= 0 Then Exit Sub
        ' Each folder's CLK array is searched on its own, so every result row can carry the name
        ' of the folder it came from.
        For Each filder_item As KeyValuePair(Of IFolder, CLK()) In workingItems
            Dim itemList = SearchWorkingItems(filder_item.Value, keywordList, searchFieldList)

            For Each item As CLK In itemList
                ' Each match becomes a row with a single-space text and image index 0, then a
                ' title column and a folder-name column. The CLK itself is kept in Tag so
                ' selection handlers can get back to the item.
                Dim listItem As ListViewItem = searchListView.Items.Add(" ", 0)
                listItem.SubItems.Add(item.Title)
                listItem.SubItems.Add(filder_item.Key.Name)
                listItem.Tag = item
            Next
        Next
    End Sub

    ''' <summary>
    ''' Turns a phrase into lowercase keywords where quoted parts stay whole. After the strip steps,
    ''' an input with no characters left splits into one empty piece and yields an empty list.
    ''' </summary>
    Private Function GetSearchKeywordList(ByVal searchKeywordPhase As String) As List(Of String)
        searchKeywordPhase = Replace(searchKeywordPhase, vbCr, "")
        searchKeywordPhase = Replace(searchKeywordPhase, vbLf, "")
        ' The vbCrLf replace that follows finds nothing, since CR and LF were already removed one
        ' at a time above.
        searchKeywordPhase = Replace(searchKeywordPhase, Chr(20), "")
        searchKeywordPhase = Replace(searchKeywordPhase, vbCrLf, "").Trim

        ' Splitting on double quotes puts quoted text at odd indices. Example: red "big dog" Cat
        ' splits into "red ", "big dog" and " Cat".
        Dim w As String() = searchKeywordPhase.Split(""""c)
        Dim keywordList As New List(Of String)
        For index As Integer = 0 To w.Count - 1 Step 1
            Dim keyword As String = w(index).ToLower.Trim
            ' Odd pieces are kept as single phrases, so "big dog" stays one keyword. With an
            ' unbalanced quote, as in a "b c, the text after the last quote lands at index 1 and
            ' is also kept whole as "b c".
            If index Mod 2 = 1 Then
                If Not String.IsNullOrEmpty(keyword) Then
                    keywordList.Add(keyword)
                End If
            Else
                ' Even pieces are split on spaces with empty entries dropped, so runs of spaces
                ' add nothing. In the example " Cat" gives "cat".
                Dim ary As String() = keyword.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                For Each word In ary
                    keywordList.Add(word.Trim.ToLower)
                Next
            End If
        Next

        ' Sorts with the default string order, then drops repeats while keeping that order. The
        ' example ends as big dog, cat, red, and red red gives only red.
        keywordList = (From keyword In keywordList Order By keyword Select keyword).Distinct.ToList
        Return keywordList
    End Function

End Class
