Imports ElvaRia.Components.CommonFolder

Partial Public Class SearchForm
    Inherits System.Windows.Forms.Form
    Implements System.IServiceProvider

#Region " Windows Form Designer generated code "

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents fields let Handles clauses elsewhere in the class bind to these controls.
    ''' Assigning a new control to one of them moves its handlers to the new instance.
    ''' </summary>
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents ColumnHeader1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnHeader3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents audienceTogglePanel As System.Windows.Forms.Panel
    Friend WithEvents AudienceDashLabel As System.Windows.Forms.Label
    ''' <summary>
    ''' This and audienceToComboBox bound the audience age range filter, with the dash label between
    ''' them.
    ''' </summary>
    Friend WithEvents audienceFromComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents audienceToComboBox As System.Windows.Forms.ComboBox
    Friend WithEvents sourceLabel As System.Windows.Forms.Label
    Friend WithEvents publisherLabel As System.Windows.Forms.Label
    Friend WithEvents ratingLabel As System.Windows.Forms.Label
    Friend WithEvents chkSeriesTitle As System.Windows.Forms.CheckBox
    Friend WithEvents Label17 As System.Windows.Forms.Label

    ''' <summary>
    ''' Releases the components container only when called through Dispose rather than a finalizer,
    ''' and only if the designer created one. The base call must run on both paths so the form's
    ''' window handle and child controls are released.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

#End Region

    Private animateOpen As Boolean                  ' To trigger which way the animation should go
    Private libmain As LibraryMain
    ''' <summary>
    ''' ArrayList stores Object, so values read back need a cast to their real type.
    ''' </summary>
    Private resultIDs As ArrayList                  ' ArrayList to store the ID with its relative node
    ''' <summary>
    ''' Declared without bounds, so it is Nothing until assigned or ReDim'd, and indexing it before
    ''' then throws NullReferenceException.
    ''' </summary>
    Private columnSortSetting() As String
    ''' <summary>
    ''' Keys are IFolder instances, so lookups rely on that type's equality. Add with a key already
    ''' present throws ArgumentException, and reading an absent key throws KeyNotFoundException, so
    ''' check with ContainsKey or TryGetValue first.
    ''' </summary>
    Private workingItems As Dictionary(Of IFolder, CLK())    ' To store the current working items

    Private updateLock As Integer

    ''' <summary>
    ''' Holds services for this form, which implements IServiceProvider. The field starts as Nothing
    ''' until assigned.
    ''' </summary>
    Private services As System.ComponentModel.Design.ServiceContainer

    Public Sub New(ByVal libraryTreeView As ElvaRia.CvControls.Interfaces.ILibraryTreeView, ByVal parentProvider As IServiceProvider)
        MyBase.New()

        InitializeComponent()

        libmain = CType(libraryTreeView, LibraryMain)
        services = New System.ComponentModel.Design.ServiceContainer(parentProvider)
        SearchCombo.SelectedIndex = 0
    End Sub

    ' Return the service object of the specified type
    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        If (services Is Nothing) Then
            Return Nothing
        End If
        Return (services.GetService(serviceType))
    End Function

    ''' <summary>
    ''' Lists the library records that match the phrase in the chosen fields (one query per table
    ''' that holds such a field), then the matching working items of the shared folders.
    ''' </summary>
    Private Sub btnSearch_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSearch.Click
        Dim searchFieldList As New List(Of SearchSQLConverter.CvSearchCriteria)
        If titlesCheckBox.Checked Then searchFieldList.Add(SearchSQLConverter.CvSearchCriteria.Title)
        If descriptionsCheckBox.Checked Then searchFieldList.Add(SearchSQLConverter.CvSearchCriteria.Description)
        If chapterTitlesCheckBox.Checked Then searchFieldList.Add(SearchSQLConverter.CvSearchCriteria.ChapterTitle)
        If resourceTitlesCheckBox.Checked Then searchFieldList.Add(SearchSQLConverter.CvSearchCriteria.ResourceTitle)
        If chkSeriesTitle.Checked Then searchFieldList.Add(SearchSQLConverter.CvSearchCriteria.SeriesTitle)

        searchListView.Items.Clear()
        resultIDs = New ArrayList
        SearchStatus.Text = "Searching..."
        Cursor = Cursors.WaitCursor
        Try
            RetrieveLibraryItems(searchTextBox.Text, searchFieldList)
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{5B0E7C1A-3F64-4E8B-9D21-6A7F0C2E91B4}")
        End Try

        ' Working items are the videos and audio of the shared folders, listed with the video icon.
        If SearchCombo.SelectedIndex <= 0 OrElse SearchCombo.SelectedIndex = 5 Then
            LoadWorkingItems()
            RetrieveWorkingItems(searchTextBox.Text, searchFieldList)
        End If
        Cursor = Cursors.Default
        SearchStatus.Text = String.Format("{0} item(s) found", searchListView.Items.Count)
    End Sub

    ''' <summary>
    ''' Adds one row per library record found (Tag = record ID, image = its LibraryType), each
    ''' record once, keeping only the kind chosen in SearchCombo.
    ''' </summary>
    Private Sub RetrieveLibraryItems(ByVal criteria As String, ByVal searchFieldList As List(Of SearchSQLConverter.CvSearchCriteria))
        Dim tables As New List(Of SearchSQLConverter.CvTables)
        If searchFieldList.Contains(SearchSQLConverter.CvSearchCriteria.Title) OrElse searchFieldList.Contains(SearchSQLConverter.CvSearchCriteria.Description) Then
            tables.Add(SearchSQLConverter.CvTables.Videos)
        End If
        If searchFieldList.Contains(SearchSQLConverter.CvSearchCriteria.ChapterTitle) Then
            tables.AddRange({SearchSQLConverter.CvTables.VideoChapters, SearchSQLConverter.CvTables.AudioChapters, SearchSQLConverter.CvTables.ImageFiles, SearchSQLConverter.CvTables.PodcastEpisodes})
        End If
        If searchFieldList.Contains(SearchSQLConverter.CvSearchCriteria.ResourceTitle) Then tables.Add(SearchSQLConverter.CvTables.Resources)
        If searchFieldList.Contains(SearchSQLConverter.CvSearchCriteria.SeriesTitle) Then tables.Add(SearchSQLConverter.CvTables.Series)

        ' SearchCombo: All Content, Audio, Images, Learning Objects, Podcasts, Videos.
        Dim wantedTypes() As Integer = {0, FenviNor.ClkPackage.ObjectType.Audio, FenviNor.ClkPackage.ObjectType.ImageCollection, FenviNor.ClkPackage.ObjectType.LearningObject, FenviNor.ClkPackage.ObjectType.PodcastEpisodes, FenviNor.ClkPackage.ObjectType.Video}
        Dim wantedType As Integer = wantedTypes(Math.Max(SearchCombo.SelectedIndex, 0))
        Dim converter As New SearchSQLConverter
        Dim dbOps As New Database

        For Each table In tables
            Dim strSQL As String = converter.GenerateSqlStatement(criteria, New ArrayList(searchFieldList), table)
            If String.IsNullOrEmpty(strSQL) Then Continue For
            Using ds As DataSet = dbOps.GetDataOC(strSQL, "SearchResults")
                For Each row As DataRow In ds.Tables("SearchResults").Rows
                    Dim recordID As Integer = CInt(row("ID"))
                    Dim objectTypeID As Integer = CInt(row("ObjectTypeID"))
                    If resultIDs.Contains(recordID) OrElse (wantedType <> 0 AndAlso objectTypeID <> wantedType) Then Continue For
                    resultIDs.Add(recordID)

                    Dim listItem As ListViewItem = searchListView.Items.Add(" ", GetLibraryType(objectTypeID))
                    listItem.SubItems.Add(row("VideoTitle").ToString())
                    listItem.SubItems.Add(row("CategoryTitle").ToString())
                    listItem.Tag = recordID
                Next
            End Using
        Next
    End Sub

    Private Shared Function GetLibraryType(ByVal objectTypeID As Integer) As LibraryType
        Select Case objectTypeID
            Case FenviNor.ClkPackage.ObjectType.Audio : Return LibraryType.Audio
            Case FenviNor.ClkPackage.ObjectType.ImageCollection : Return LibraryType.Image
            Case FenviNor.ClkPackage.ObjectType.LearningObject : Return LibraryType.LearningObject
            Case FenviNor.ClkPackage.ObjectType.PodcastEpisodes : Return LibraryType.Podcast
            Case Else : Return LibraryType.Video
        End Select
    End Function

    Private Sub btnClear_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnClear.Click
        searchTextBox.Clear()
        searchListView.Items.Clear()
        resultIDs = New ArrayList
        SearchStatus.Text = String.Empty
        ' The search boxes go back over the details pane before it slides in under them.
        GroupBox2.BringToFront()
        GroupBox1.BringToFront()
        animateOpen = False
        animationTimer.Start()
    End Sub

    ''' <summary>
    ''' Shows the selected row's details: a working item from its CLK, a library record from the
    ''' library data source (the database when there is none), then opens the details pane.
    ''' </summary>
    Private Sub searchListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles searchListView.SelectedIndexChanged
        If searchListView.SelectedItems.Count = 0 Then Return
        Dim listItem As ListViewItem = searchListView.SelectedItems(0)

        Dim workingItem = TryCast(listItem.Tag, CLK)
        If workingItem IsNot Nothing Then
            SetVideoDetails(workingItem)
            videoDetailsGroupBox.BringToFront()
        Else
            Dim recordID As Integer = CInt(listItem.Tag)
            Dim itemType As LibraryType = CType(listItem.ImageIndex, LibraryType)
            Dim datasource = CType(GetService(GetType(ElvaRia.Data.Local.DirectLibraryDataSource)), ElvaRia.Data.Local.DirectLibraryDataSource)
            Dim objectTypes() As FenviNor.ClkPackage.ObjectType = {FenviNor.ClkPackage.ObjectType.Video, FenviNor.ClkPackage.ObjectType.Audio, FenviNor.ClkPackage.ObjectType.ImageCollection, FenviNor.ClkPackage.ObjectType.LearningObject, FenviNor.ClkPackage.ObjectType.PodcastEpisodes}
            Try
                If datasource IsNot Nothing Then datasource.LoadRecordBriefContent(recordID, objectTypes(itemType))
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{8D4A2F63-0B7E-4C19-A5E2-3E9B71D60C58}")
            End Try

            Select Case itemType
                Case LibraryType.Audio : RefreshAudioDetails(recordID, datasource)
                Case LibraryType.Image : RefreshImageDetails(recordID, datasource)
                Case LibraryType.LearningObject : RefreshLearningObjectDetails(recordID, datasource)
                Case LibraryType.Podcast : RefreshPodcastChannelDetails(recordID, datasource)
                Case Else : RefreshVideoDetails(recordID, datasource)
            End Select
        End If

        animateOpen = True
        animationTimer.Start()
    End Sub

    ''' <summary>
    ''' Same dispatch as the audio method: Nothing selects the database path, and errors are
    ''' reported before the video group box is raised.
    ''' </summary>
    Private Sub RefreshVideoDetails(ByVal videoID As Integer, ByVal datasource As FenviNor.ICvdbReader)
        Try
            If datasource Is Nothing Then
                RefreshVideoDetails_Direct(videoID)
            Else
                RefreshVideoDetails_Cache(videoID, datasource)
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

        videoDetailsGroupBox.BringToFront()
    End Sub

    ''' <summary>Selects the row's item in the library tree of the main window.</summary>
    Private Sub searchListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles searchListView.DoubleClick
        If searchListView.SelectedItems.Count = 0 Then Return
        Dim listItem As ListViewItem = searchListView.SelectedItems(0)

        Dim workingItem = TryCast(listItem.Tag, CLK)
        If workingItem IsNot Nothing Then
            libmain.SelectWorkingItemFromLibraryTree(workingItem)
        Else
            libmain.SelectItemFromLibraryTree(CStr(listItem.Tag))
        End If
    End Sub

    ''' <summary>
    ''' Widens the form step by step to its maximum width, uncovering the details pane (anchored
    ''' to the right edge), or narrows it back to its minimum; stops at either end.
    ''' </summary>
    Private Sub animationTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles animationTimer.Tick
        Const widthStep As Integer = 40
        If animateOpen Then
            Width = Math.Min(Width + widthStep, MaximumSize.Width)
            If Width >= MaximumSize.Width Then animationTimer.Stop()
        Else
            Width = Math.Max(Width - widthStep, MinimumSize.Width)
            If Width <= MinimumSize.Width Then animationTimer.Stop()
        End If
    End Sub

End Class
