' Builds an in-memory keyword index of a library data source on a thread-pool thread and publishes
' it through IndexedContent. StartIndexing calls StopIndexing, which raises a shared stop flag and
' waits on a mutex for any running pass to end, then queues IndexLibraryContent. That worker holds
' the mutex, clears IndexedContent and fills one keyword dictionary per source through
' AddKeywordToList, which tokenizes text with TransformContentToKeywordList. The stop flag is
' polled between stages and inside each row loop. Only a pass that finishes every stage commits
' positions and assigns the new set, so a stopped or failed pass leaves IndexedContent as Nothing.
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Threading.Thread
Imports FenviNor
Imports System.Xml.Serialization

Namespace Search

Friend Class CvLibraryContentIndexer

    ''' <summary>
    ''' Milliseconds (30 seconds). Both StopIndexing and the worker wait this long for the mutex,
    ''' and a worker that times out exits without indexing.
    ''' </summary>
    Private Const MUTEX_WAIT_TIMEOUT As Integer = 30000
    ''' <summary>
    ''' Exceptions caught by the worker are printed only when the process runs interactively;
    ''' otherwise they are dropped silently.
    ''' </summary>
    Private Shared outputToConsole As Boolean = System.Environment.UserInteractive
    ''' <summary>
    ''' Set by StopIndexing on the caller's thread and read by the worker at each checkpoint.
    ''' StartIndexing resets it to False only after StopIndexing has returned.
    ''' </summary>
    Private Shared indexingStopping As Boolean = False
    ''' <summary>
    ''' Created unowned. A Mutex belongs to the thread that acquired it, so the worker releases it
    ''' in its own Finally block.
    ''' </summary>
    Private Shared indexingMutex As New System.Threading.Mutex(False)
    ''' <summary>
    ''' Nothing while a pass runs, after a stopped or failed pass, or before any pass; otherwise the
    ''' whole set from the last completed pass.
    ''' </summary>
    Public Shared Property IndexedContent As CvLibraryIndexedContentSet
    ''' <summary>
    ''' Stop words are stored in lowercase because they are compared with keywords that have already
    ''' been lowercased.
    ''' </summary>
    Public Shared Property SkippedKeywordList As New List(Of String)

    ''' <summary>
    ''' Projection type used by IndexSeriesInfo to carry a record row together with its joined
    ''' series row.
    ''' </summary>
    Private Class RecordSeriesInfo
        Public Property Record As ElvaRiaVideo.CV_VideosRow
        Public Property Series As ElvaRiaVideo.CV_SeriesRow
    End Class

    ''' <summary>
    ''' Wrapper for the data source, because QueueUserWorkItem passes the worker a single Object
    ''' state.
    ''' </summary>
    Private Class IndexingSourceInfo
        Public Property DataSource As ElvaRia.Data.Local.LibraryDataSource
    End Class

    'Skip some common keywords for the meaningless search
    Shared Sub New()
        ' The shared constructor fills the stop-word list before any member of the class is first
        ' used.
        With SkippedKeywordList
            .Add("a")
            .Add("an")
            .Add("the")
            .Add("is")
            .Add("are")
        End With
    End Sub

    ''' <summary>
    ''' Order matters: if the flag were reset before StopIndexing returned, a running pass would
    ''' miss the stop request. If it were reset after queueing, the new worker could see True and
    ''' exit at once.
    ''' </summary>
    Public Shared Sub StartIndexing(datasource As ElvaRia.Data.Local.LibraryDataSource)
        StopIndexing()
        indexingStopping = False
        ThreadPool.QueueUserWorkItem(AddressOf IndexLibraryContent, New IndexingSourceInfo With {.DataSource = datasource})
    End Sub

    ''' <summary>
    ''' Acquiring the mutex shows that no worker holds it. If the wait times out, the method still
    ''' returns, and the old pass keeps running until it reaches a checkpoint.
    ''' </summary>
    Public Shared Sub StopIndexing()
        indexingStopping = True           'inform the indexing process to stop
        'after that, start waiting if the existing process (if any) has finished
        If (indexingMutex.WaitOne(MUTEX_WAIT_TIMEOUT, False) = True) Then
            Try
                ' Released at once. The calling thread took the mutex only to wait; keeping it
                ' would make the next worker wait the full timeout and then give up.
                indexingMutex.ReleaseMutex()
            Catch
                'do not care about other exceptions because it is caused by the fact that there are no indexing thread is running
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Example: "The cat's\r\nhat, is red" becomes "The cat's  hat, is red"; splitting and dropping
    ''' empty entries gives The, cat's, hat,, is, red. Stripping non-word characters gives The,
    ''' cats, hat, is, red, and after lowercasing and skipping stop words the result is cats, hat,
    ''' red. Duplicates and order are kept.
    ''' </summary>
    Public Shared Function TransformContentToKeywordList(content As String) As List(Of String)
        Dim keywords() As String
        'first, replace line breaks with spaces
        If (String.IsNullOrEmpty(content)) Then Return New List(Of String)
        content = Regex.Replace(content, "[\r\n]", " ")
        'then split the words as keywords
        keywords = content.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        Dim keywordList As New List(Of String)
        For i As Integer = 0 To keywords.Length - 1
            'replace other characters with nothing as keywords contain only alphabetic characters
            Dim keyword As String = Regex.Replace(keywords(i), "[^\w\r\n]", "")
            ' Lowercasing happens before the stop-word check, so "The" and "THE" are both skipped.
            If (Not String.IsNullOrEmpty(keyword) AndAlso Not SkippedKeywordList.Contains(keyword.ToLower)) Then keywordList.Add(keyword.ToLower)
        Next
        Return keywordList
    End Function

    Private Shared Sub IndexLibraryContent(state As Object)
        Dim hasThreadLock As Boolean = False
        Dim indexStartTime As DateTime = DateTime.Now
        Dim indexingSource As IndexingSourceInfo = CType(state, IndexingSourceInfo)
        Try
            ' If the previous pass does not release within the timeout, this pass exits and leaves
            ' IndexedContent unchanged.
            hasThreadLock = indexingMutex.WaitOne(MUTEX_WAIT_TIMEOUT, False)
            If (Not hasThreadLock) Then Exit Sub
            'now, the indexing thread lock is granted 
            IndexedContent = Nothing   'empty the cache first
            'we do not need to index if the indexing has been requested to stop
            If (indexingStopping) Then Exit Sub
            'first check the data source exists
            Dim datasource = indexingSource.DataSource
            If (datasource Is Nothing) Then Exit Sub
            ' The category keys limit the title, description, series and tag stages to records in
            ' these categories. The chapter, episode, image and resource stages do not use them.
            Dim categoryList = datasource.GetLibraryCategoryList(Of FenviNor.CvCategory)()
            'now, index the main title, description and series
            Dim mainTitleList As New Dictionary(Of String, CvLibraryIndexedContent)
            Dim mainDescriptionList As New Dictionary(Of String, CvLibraryIndexedContent)
            IndexMainInfo(datasource, categoryList, mainTitleList, mainDescriptionList)
            ' The series and tag stages have no checkpoint after them, but their row loops and
            ' AddKeywordToList still poll the flag.
            If (indexingStopping) Then Exit Sub
            Dim seriesList As New Dictionary(Of String, CvLibraryIndexedContent)
            IndexSeriesInfo(datasource, categoryList, seriesList)
            Dim tagList As New Dictionary(Of String, CvLibraryIndexedContent)
            IndexTagInfo(datasource, categoryList, tagList)
            'finally, index the chapter title
            Dim audioChapterTitleList As New Dictionary(Of String, CvLibraryIndexedContent)
            IndexAudioChapterTitle(datasource, audioChapterTitleList)
            If (indexingStopping) Then Exit Sub
            Dim imageChapterTitleList As New Dictionary(Of String, CvLibraryIndexedContent)
            IndexImageChapterTitle(datasource, imageChapterTitleList)
            If (indexingStopping) Then Exit Sub
            Dim podcastEpisodeTitleList As New Dictionary(Of String, CvLibraryIndexedContent)
            IndexPodcastEpisodeTitle(datasource, podcastEpisodeTitleList)
            If (indexingStopping) Then Exit Sub
            Dim videoChapterTitleList As New Dictionary(Of String, CvLibraryIndexedContent)
            IndexVideoChapterTitle(datasource, videoChapterTitleList)
            If (indexingStopping) Then Exit Sub
            Dim resourceTitleList As New Dictionary(Of String, CvLibraryIndexedContent)
            IndexResourceTitle(datasource, resourceTitleList)
            If (indexingStopping) Then Exit Sub
            'prepare the whole keyword
            Dim contentSet As New CvLibraryIndexedContentSet With {
                .RecordTitleList = mainTitleList,
                .RecordDescriptionList = mainDescriptionList,
                .RecordSeriesList = seriesList,
                .RecordTagList = tagList,
                .AudioChapterTitleList = audioChapterTitleList,
                .ImageFileTitleList = imageChapterTitleList,
                .PodcastEpisodeTitleList = podcastEpisodeTitleList,
                .VideoChapterTitleList = videoChapterTitleList,
                .ResourceTitleList = resourceTitleList
            }
            ' Positions are committed before the set is assigned, so a reader never sees an
            ' uncommitted set.
            contentSet.CommitPositions()
            IndexedContent = contentSet
        Catch ex As Exception
            ' Any exception ends the pass with IndexedContent left as Nothing.
            If (outputToConsole) Then Console.WriteLine(ex.ToString)
        Finally
            Try
                ' Placed in Finally so that early Exit Sub paths also release the mutex. It is
                ' released only if this thread acquired it.
                If (hasThreadLock) Then indexingMutex.ReleaseMutex()
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Each position is the keyword's index after stop words are removed, not its raw word offset.
    ''' Example: ID 7 with "the red red hat" adds red→(7,0),(7,1) and hat→(7,2). Keys are lowercase,
    ''' and positions are appended in call order.
    ''' </summary>
    Private Shared Sub AddKeywordToList(contentID As Integer, content As String, indexList As Dictionary(Of String, CvLibraryIndexedContent))
        If (String.IsNullOrEmpty(content) OrElse indexingStopping) Then Exit Sub
        Dim keywordList As List(Of String) = TransformContentToKeywordList(content)
        For index As Integer = 0 To keywordList.Count - 1
            Dim keyword As String = keywordList.Item(index)
            Dim position As New CvLibraryIndexedContent.ContentPosition With {.ID = contentID, .Position = index}
            If Not indexList.ContainsKey(keyword) Then
                indexList.Add(keyword, New CvLibraryIndexedContent With {.Keyword = keyword})
            End If
            indexList(keyword).Positions.Add(position)
        Next
    End Sub

    Private Shared Sub IndexMainInfo(datasource As ElvaRia.Data.Local.LibraryDataSource, categoryList As Dictionary(Of Integer, FenviNor.CvCategory), mainTitleList As Dictionary(Of String, CvLibraryIndexedContent), mainDescriptionList As Dictionary(Of String, CvLibraryIndexedContent))
        ' The inner join drops records whose category is not in the list. Ordering by ID appends
        ' positions in ascending record order.
        Dim rowList =
            From recordRow In datasource.RawData.CV_Videos
            Join categoryID In categoryList.Keys On recordRow.CategoryID Equals categoryID
            Order By recordRow.ID
            Select recordRow
        For Each recordRow In rowList
            If (indexingStopping) Then Exit Sub
            AddKeywordToList(recordRow.ID, recordRow.VideoTitle, mainTitleList)
            AddKeywordToList(recordRow.ID, recordRow.Description, mainDescriptionList)
        Next
    End Sub

    Private Shared Sub IndexSeriesInfo(datasource As ElvaRia.Data.Local.LibraryDataSource, categoryList As Dictionary(Of Integer, FenviNor.CvCategory), seriesList As Dictionary(Of String, CvLibraryIndexedContent))
        Dim siteCategoryRowList =
            From recordRow In datasource.RawData.CV_Videos
            Join categoryID In categoryList.Keys On recordRow.CategoryID Equals categoryID
        ' Records with no matching series row are dropped by the inner join. Positions are keyed
        ' by record ID, not series ID.
        Dim rowList =
            From siteCategoryRow In siteCategoryRowList
            Join seriesRow In datasource.RawData.CV_Series On siteCategoryRow.recordRow.SeriesID Equals seriesRow.ID
            Order By siteCategoryRow.recordRow.ID
            Select New RecordSeriesInfo With {.Record = siteCategoryRow.recordRow, .Series = seriesRow}
        For Each resultRow In rowList
            If (indexingStopping) Then Exit Sub
            AddKeywordToList(resultRow.Record.ID, resultRow.Series.SeriesTitle, seriesList)
        Next
    End Sub

    Private Shared Sub IndexTagInfo(datasource As ElvaRia.Data.Local.LibraryDataSource, categoryList As Dictionary(Of Integer, FenviNor.CvCategory), tagList As Dictionary(Of String, CvLibraryIndexedContent))
        Dim tagAndRecordRowList =
            From tagMapRow In datasource.RawData.CV_TagMaps
            Join recordRow In datasource.RawData.CV_Videos On tagMapRow.VideoID Equals recordRow.ID
        ' Yields each record ID that has at least one tag and a listed category. Distinct keeps
        ' records with several tags from being indexed more than once.
        Dim rowList =
           From tagAndRecordRow In tagAndRecordRowList
           Join tagRow In datasource.RawData.CV_Tags On tagAndRecordRow.tagMapRow.TagID Equals tagRow.ID
           Join categoryID In categoryList.Keys On tagAndRecordRow.recordRow.CategoryID Equals categoryID
           Order By tagAndRecordRow.recordRow.ID
           Select tagAndRecordRow.recordRow.ID
           Distinct
        For Each recordID In rowList
            If (indexingStopping) Then Exit Sub
            Dim tagTitleList As String = String.Empty
            ' For each record, all its tag titles are sorted and joined into one string, so
            ' positions run across tags. Example: "Blue Sky" and "Art" give " Art Blue Sky", which
            ' yields art(0), blue(1), sky(2); the leading space is removed by the split.
            Dim tagList2 = From tagMapRow In datasource.RawData.CV_TagMaps
                           Where tagMapRow.VideoID = recordID
                           Join tagRow In datasource.RawData.CV_Tags On tagMapRow.TagID Equals tagRow.ID
                           Order By tagRow.TagTitle
                           Select tagRow
            For Each tagRow In tagList2
                tagTitleList = String.Format("{0} {1}", tagTitleList, tagRow.TagTitle)
            Next
            AddKeywordToList(recordID, tagTitleList, tagList)
        Next
    End Sub

    Private Shared Sub IndexAudioChapterTitle(datasource As ElvaRia.Data.Local.LibraryDataSource, audioChapterTitleList As Dictionary(Of String, CvLibraryIndexedContent))
        ' Only chapters whose record is of the Audio type are indexed. Positions use the chapter
        ' ID, not the record ID.
        Dim rowList =
            From audioRow In datasource.RawData.CV_AudioChapters
            Join recordRow In datasource.RawData.CV_Videos On audioRow.AudioID Equals recordRow.ID
            Where recordRow.ObjectTypeID = ClkPackage.ObjectType.Audio
            Order By audioRow.ID
            Select audioRow
        For Each audioRow In rowList
            If (indexingStopping) Then Exit Sub
            AddKeywordToList(audioRow.ID, audioRow.ChapterTitle, audioChapterTitleList)
        Next
    End Sub

    Private Shared Sub IndexImageChapterTitle(datasource As ElvaRia.Data.Local.LibraryDataSource, imageChapterTitleList As Dictionary(Of String, CvLibraryIndexedContent))
        ' Positions use the image row's ID, and only records of the ImageCollection type are
        ' included.
        Dim rowList =
            From imageRow In datasource.RawData.CV_ImageFiles
            Join recordRow In datasource.RawData.CV_Videos On imageRow.ImageID Equals recordRow.ID
            Where recordRow.ObjectTypeID = ClkPackage.ObjectType.ImageCollection
            Order By imageRow.ID
            Select imageRow
        For Each imageRow In rowList
            If (indexingStopping) Then Exit Sub
            AddKeywordToList(imageRow.ID, imageRow.ImageTitle, imageChapterTitleList)
        Next
    End Sub

    Private Shared Sub IndexPodcastEpisodeTitle(datasource As ElvaRia.Data.Local.LibraryDataSource, podcastChapterTitleList As Dictionary(Of String, CvLibraryIndexedContent))
        ' Positions use the episode ID, and only records of the PodcastEpisodes type are included.
        Dim rowList =
            From podcastRow In datasource.RawData.CV_PodcastEpisodes
            Join recordRow In datasource.RawData.CV_Videos On podcastRow.VideoID Equals recordRow.ID
            Where recordRow.ObjectTypeID = ClkPackage.ObjectType.PodcastEpisodes
            Order By podcastRow.ID
            Select podcastRow
        For Each podcastRow In rowList
            If (indexingStopping) Then Exit Sub
            AddKeywordToList(podcastRow.ID, podcastRow.Title, podcastChapterTitleList)
        Next
    End Sub

    Private Shared Sub IndexVideoChapterTitle(datasource As ElvaRia.Data.Local.LibraryDataSource, videoChapterTitleList As Dictionary(Of String, CvLibraryIndexedContent))
        ' Positions use the chapter ID, and only records of the Video type are included.
        Dim rowList =
            From videoRow In datasource.RawData.CV_VideoChapters
            Join recordRow In datasource.RawData.CV_Videos On videoRow.VideoID Equals recordRow.ID
            Where recordRow.ObjectTypeID = ClkPackage.ObjectType.Video
            Order By videoRow.ID
            Select videoRow
        For Each videoRow In rowList
            If (indexingStopping) Then Exit Sub
            AddKeywordToList(videoRow.ID, videoRow.ChapterTitle, videoChapterTitleList)
        Next
    End Sub

    Private Shared Sub IndexResourceTitle(datasource As ElvaRia.Data.Local.LibraryDataSource, resourceTitleList As Dictionary(Of String, CvLibraryIndexedContent))
        ' Unlike the other title stages, this one has no object-type or category filter; it only
        ' needs a matching record.
        Dim rowList =
            From resourceRow In datasource.RawData.CV_Resources
            Join recordRow In datasource.RawData.CV_Videos On resourceRow.VideoID Equals recordRow.ID
            Order By resourceRow.ID
            Select resourceRow
        For Each resourceRow In rowList
            If (indexingStopping) Then Exit Sub
            AddKeywordToList(resourceRow.ID, resourceRow.ResourceTitle, resourceTitleList)
        Next
    End Sub

End Class
End Namespace
