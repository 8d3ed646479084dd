Imports ElvaRia.Data.Local
Imports FenviNor.ClkPackage

Namespace Search

    ''' <summary>
    ''' Reads the search request of commands 11/16: the fields flag value and the keyword text.
    ''' </summary>
    Friend Class CvLibraryContentSearcher

        ''' <summary>
        ''' The fields whose bits are set in flags (CvSearchFields values combine with Or).
        ''' </summary>
        Public Shared Function GetSearchFieldList(ByVal flags As Integer) As List(Of CvSearchFields)
            Return (From field As CvSearchFields In [Enum].GetValues(GetType(CvSearchFields)) Where (flags And field) = field Select field).ToList()
        End Function

        ''' <summary>
        ''' The words of the search text, lowercased (the searches compare with lowercased titles), each once.
        ''' </summary>
        Public Shared Function GetSearchKeywordList(ByVal searchText As String) As List(Of String)
            If String.IsNullOrEmpty(searchText) Then Return New List(Of String)
            Return searchText.ToLower().Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries).Distinct().ToList()
        End Function

    End Class

    ''' <summary>
    ''' The keyword index CvLibraryContentIndexer builds: per field, keyword -> positions. Record lists
    ''' hold record IDs; chapter, file, episode and resource lists hold their own row IDs.
    ''' </summary>
    Friend Class CvLibraryIndexedContentSet
        Public Property RecordTitleList As Dictionary(Of String, CvLibraryIndexedContent)
        Public Property RecordDescriptionList As Dictionary(Of String, CvLibraryIndexedContent)
        Public Property RecordSeriesList As Dictionary(Of String, CvLibraryIndexedContent)
        Public Property RecordTagList As Dictionary(Of String, CvLibraryIndexedContent)
        Public Property VideoChapterTitleList As Dictionary(Of String, CvLibraryIndexedContent)
        Public Property AudioChapterTitleList As Dictionary(Of String, CvLibraryIndexedContent)
        Public Property ImageFileTitleList As Dictionary(Of String, CvLibraryIndexedContent)
        Public Property PodcastEpisodeTitleList As Dictionary(Of String, CvLibraryIndexedContent)
        Public Property ResourceTitleList As Dictionary(Of String, CvLibraryIndexedContent)

        Private ReadOnly Property AllLists As IEnumerable(Of Dictionary(Of String, CvLibraryIndexedContent))
            Get
                Return {RecordTitleList, RecordDescriptionList, RecordSeriesList, RecordTagList, VideoChapterTitleList,
                        AudioChapterTitleList, ImageFileTitleList, PodcastEpisodeTitleList, ResourceTitleList}
            End Get
        End Property

        Public Sub CommitPositions()
            For Each list In AllLists
                If list Is Nothing Then Continue For
                For Each content In list.Values
                    content.CommitPositions()
                Next
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Search over the keyword index: a record is found when every keyword occurs in one of the
    ''' chosen fields of the record or of its chapters, files, episodes or resources.
    ''' </summary>
    Friend Class CvLibraryIndexedContentSearcher

        Public Shared Sub SearchContent(ByVal datasource As LibraryDataSource, ByVal contentSet As CvLibraryIndexedContentSet, ByVal keywordList As List(Of String), ByVal searchFieldList As List(Of CvSearchFields), ByVal destDsLib As DataSet, ByVal username As String)
            If datasource Is Nothing OrElse contentSet Is Nothing OrElse keywordList.Count = 0 Then Return

            Dim raw = datasource.RawData
            Dim chapterRecord = raw.CV_VideoChapters.ToDictionary(Function(r) r.ID, Function(r) r.VideoID)
            Dim audioRecord = raw.CV_AudioChapters.ToDictionary(Function(r) r.ID, Function(r) r.AudioID)
            Dim imageRecord = raw.CV_ImageFiles.ToDictionary(Function(r) r.ID, Function(r) r.ImageID)
            Dim episodeRecord = raw.CV_PodcastEpisodes.ToDictionary(Function(r) r.ID, Function(r) r.VideoID)
            Dim resourceRecord = raw.CV_Resources.ToDictionary(Function(r) r.ID, Function(r) r.VideoID)

            Dim found As HashSet(Of Integer) = Nothing
            For Each keyword In keywordList
                Dim ids As New HashSet(Of Integer)
                For Each field In searchFieldList
                    Select Case field
                        Case CvSearchFields.Title
                            AddIds(ids, contentSet.RecordTitleList, keyword, Nothing)
                        Case CvSearchFields.Description
                            AddIds(ids, contentSet.RecordDescriptionList, keyword, Nothing)
                        Case CvSearchFields.Series
                            AddIds(ids, contentSet.RecordSeriesList, keyword, Nothing)
                        Case CvSearchFields.Tag
                            AddIds(ids, contentSet.RecordTagList, keyword, Nothing)
                        Case CvSearchFields.ChapterTitle
                            AddIds(ids, contentSet.VideoChapterTitleList, keyword, chapterRecord)
                            AddIds(ids, contentSet.AudioChapterTitleList, keyword, audioRecord)
                            AddIds(ids, contentSet.ImageFileTitleList, keyword, imageRecord)
                            AddIds(ids, contentSet.PodcastEpisodeTitleList, keyword, episodeRecord)
                        Case CvSearchFields.ResourceTitle
                            AddIds(ids, contentSet.ResourceTitleList, keyword, resourceRecord)
                    End Select
                Next
                If found Is Nothing Then found = ids Else found.IntersectWith(ids)
            Next

            ' With ranking on, the user's most used records come first.
            Dim recordIDList = found.ToList()
            Dim applySorting As Boolean = True
            If CvLibraryContentUsageManager.RankingEnabled AndAlso Not String.IsNullOrEmpty(username) Then
                Dim ranking = CvLibraryContentUsageManager.GetUserRecordRanking(username)
                If ranking IsNot Nothing AndAlso ranking.Elements IsNot Nothing Then
                    Dim rank = ranking.Elements.ToDictionary(Function(e) e.RecordId, Function(e) e.Rank)
                    recordIDList = recordIDList.OrderByDescending(Function(id) If(rank.ContainsKey(id), rank(id), 0.0)).ToList()
                    applySorting = False
                End If
            End If

            Dim tables = {New KeyValuePair(Of String, ObjectType)("Videos", ObjectType.Video), New KeyValuePair(Of String, ObjectType)("Audio", ObjectType.Audio),
                          New KeyValuePair(Of String, ObjectType)("ImageCollections", ObjectType.ImageCollection), New KeyValuePair(Of String, ObjectType)("Podcast", ObjectType.Podcast),
                          New KeyValuePair(Of String, ObjectType)("LearningObjects", ObjectType.LearningObject)}
            For Each table In tables
                Dim typeIDs = (From id In recordIDList Join r In raw.CV_Videos On id Equals r.ID Where r.ObjectTypeID = table.Value Select id).ToList()
                If typeIDs.Count > 0 Then Data.LibraryDataSourceFillTable.AddRecordTable(datasource, destDsLib, table.Key, typeIDs, applySorting)
            Next
        End Sub

        Private Shared Sub AddIds(ByVal ids As HashSet(Of Integer), ByVal list As Dictionary(Of String, CvLibraryIndexedContent), ByVal keyword As String, ByVal owner As Dictionary(Of Integer, Integer))
            Dim content As CvLibraryIndexedContent = Nothing
            If list Is Nothing OrElse Not list.TryGetValue(keyword, content) Then Return
            For Each contentID As Integer In content.OccurrenceInfo.Keys
                If owner Is Nothing Then
                    ids.Add(contentID)
                ElseIf owner.ContainsKey(contentID) Then
                    ids.Add(owner(contentID))
                End If
            Next
        End Sub

    End Class

End Namespace
