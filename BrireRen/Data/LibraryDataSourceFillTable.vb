' Copies rows from the server-side LibraryDataSource's RawData tables into a client DataSet, each
' routine building one table under a name the caller chooses. Most routines first remove any table
' already using that name. They then pick rows with a LINQ query, which filters by a record or
' lesson ID and usually sorts. DataSet.Merge places those rows in a table named after their source
' table, and the routine renames that table to the requested name and accepts its changes. The
' series, tag and tag-map routines instead merge whole source tables into a named table that they
' keep across calls. FilterInvalidVideos edits the source itself, so its deletions only reach
' copies made after it runs.
Imports ElvaRia.Data.Local
Imports FenviNor.ClkPackage
Imports FenviNor.CvdbReaderFromDataSet
Imports FenviNor.Utilities
Imports FenviNor.ElvaRiaVideo

Namespace Data
    ''' <summary>
    ''' Each public routine takes the source, the destination DataSet and the target table name; the
    ''' per-record and per-lesson routines add one ID that narrows the rows.
    ''' </summary>
    Module LibraryDataSourceFillTable
        ''' <summary>
        ''' Add category table from the datasource from server to the destination table for the client
        ''' </summary>
        ''' <param name="datasource">LibraryDataSource from server</param>
        ''' <param name="destDsLib">DataSet for client</param>
        Public Sub AddCategoryTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String)
            ' The rename further down needs this removal, because renaming CV_Categories to a name
            ' another table in the set already has raises a duplicate-name error.
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            Dim categoryTableDest As CV_CategoriesDataTable = datasource.RawData.CV_Categories

            ' Sorting by title with ID as the tie-breaker gives a repeatable order, so two
            ' categories with the same title and IDs 9 and 4 come out as 4 then 9.
            Dim allCategory = From categoryRow As CV_CategoriesRow In categoryTableDest Order By categoryRow.CategoryTitle, categoryRow.ID
            Select categoryRow

            ' Merging an array of typed rows puts them in a table named after their source table
            ' (here CV_Categories), which MissingSchemaAction.Add creates with the source columns
            ' when absent. Passing False means incoming values overwrite destination values
            ' instead of keeping destination edits. A freshly created table receives the rows in
            ' array order, which is the sorted order.
            destDsLib.Merge(CType(allCategory.ToArray(), DataRow()), False, MissingSchemaAction.Add)

            ' The check covers the empty case: with no source rows nothing is merged, no
            ' CV_Categories table appears, and the destination ends with no table under tableName.
            ' Renaming frees the CV_Categories name for a later merge. AcceptChanges marks the
            ' copied rows Unchanged, so the client starts with no pending edits.
            If destDsLib.Tables.Contains("CV_Categories") Then
                destDsLib.Tables("CV_Categories").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        ''' <summary>
        ''' Unlike the remove-and-rebuild routines, this keeps an existing table of that name and
        ''' merges the whole CV_Series table into it, so a repeat call merges into the same table
        ''' instead of replacing it. A new empty table gets the source columns through
        ''' MissingSchemaAction.Add. No AcceptChanges is called, so row states stay as the merge
        ''' leaves them.
        ''' </summary>
        Public Sub AddSeriesTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String)
            If Not destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Add(New DataTable(tableName))
            End If
            destDsLib.Tables(tableName).Merge(datasource.RawData.CV_Series, False, MissingSchemaAction.Add)
        End Sub

        ''' <summary>
        ''' Same keep-and-merge pattern as AddSeriesTable, applied to the whole CV_Tags table with
        ''' no filter and no sort.
        ''' </summary>
        Public Sub AddTagTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String)
            If Not destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Add(New DataTable(tableName))
            End If
            destDsLib.Tables(tableName).Merge(datasource.RawData.CV_Tags, False, MissingSchemaAction.Add)
        End Sub

        ''' <summary>
        ''' Same pattern for CV_TagMaps; it copies the entire map table, not only maps for tags
        ''' already present in the destination.
        ''' </summary>
        Public Sub AddTagMapTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String)
            If Not destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Add(New DataTable(tableName))
            End If
            destDsLib.Tables(tableName).Merge(datasource.RawData.CV_TagMaps, False, MissingSchemaAction.Add)
        End Sub

        ''' <summary>
        ''' Add Video table from the datasource from server to the destination table for the client. The rows contains in recordIDList will be added
        ''' </summary>
        ''' <param name="datasource">LibraryDataSource from server</param>
        ''' <param name="destDsLib">DataSet for client</param>
        ''' <param name="recordIDList">record id to be added</param>
        ''' <param name="applySorting">determine if apply order by title and id</param>
        Public Sub AddRecordTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal recordIDList As List(Of Integer), ByVal applySorting As Boolean)
            ' The removal clears the way for the final rename, which would fail if another table
            ' already held tableName.
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            ' Distinct drops repeated IDs so the join below yields each matching video row once,
            ' keeping first-appearance order; for example {7, 3, 7, 99} becomes {7, 3, 99}.
            Dim idList = From recordID As Integer In recordIDList
                         Select recordID Distinct

            Dim finalRecordRowIterator As IEnumerable(Of CV_VideosRow) = Nothing

            ' Both branches are inner joins on CV_Videos.ID, so an ID with no matching row is
            ' dropped without error; in the example, 99 disappears if no row has that ID. The join
            ' checks only the ID, so rows of every ObjectTypeID can be included.
            If (applySorting) Then
                ' The sorted branch orders rows by VideoTitle, then by ID for equal titles,
                ' whatever the order of recordIDList.
                Dim allRecords = From recordID In idList Join recordRow As CV_VideosRow In datasource.RawData.CV_Videos On recordID Equals recordRow.ID
                                 Select recordID, recordRow
                                 Order By recordRow.VideoTitle, recordRow.ID

                finalRecordRowIterator = From e In allRecords
                                         Select e.recordRow
            Else
                ' The unsorted branch relies on Join keeping the order of its outer sequence, so
                ' rows follow the first appearance of each ID in recordIDList; in the example, 7
                ' comes before 3.
                finalRecordRowIterator = From recordID In idList Join recordRow As CV_VideosRow In datasource.RawData.CV_Videos On recordID Equals recordRow.ID
                                         Select recordRow
            End If

            ' The merged rows land in a table named CV_Videos. An empty join creates no table, so
            ' the rename below is skipped and no table exists under tableName.
            destDsLib.Merge(CType(finalRecordRowIterator.ToArray, DataRow()), False, MissingSchemaAction.Add)
            ' Renaming frees the CV_Videos name, so several record tables can sit side by side in
            ' one DataSet under different names.
            If destDsLib.Tables.Contains("CV_Videos") Then
                destDsLib.Tables("CV_Videos").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        ''' <summary>
        ''' Add Video table from the datasource from server to the destination table for the client. The rows are ordered by title and id
        ''' </summary>
        ''' <param name="datasource">LibraryDataSource from server</param>
        ''' <param name="destDsLib">DataSet for client</param>
        ''' <param name="recordIDList">record id to be added</param>
        Public Sub AddRecordTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal recordIDList As List(Of Integer))
            ' Convenience overload that always sorts by title and then ID.
            AddRecordTable(datasource, destDsLib, tableName, recordIDList, True)
        End Sub

        ''' <summary>
        ''' Passing an ObjectType instead of an ID list selects the private overload, which copies
        ''' every CV_Videos row of that type.
        ''' </summary>
        Public Sub AddVideoTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String)
            AddRecordTable(datasource, destDsLib, tableName, ObjectType.Video)
        End Sub

        ''' <summary>
        ''' Same as AddVideoTable, for rows whose type is Audio.
        ''' </summary>
        Public Sub AddAudioTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String)
            AddRecordTable(datasource, destDsLib, tableName, ObjectType.Audio)
        End Sub

        Public Sub AddImageCollectionTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String)
            ' Same as AddVideoTable, for image collection rows.
            AddRecordTable(datasource, destDsLib, tableName, ObjectType.ImageCollection)
        End Sub

        Public Sub AddLearningObjectTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String)
            ' Same as AddVideoTable, for learning object rows.
            AddRecordTable(datasource, destDsLib, tableName, ObjectType.LearningObject)
        End Sub

        Public Sub AddPodcastTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String)
            ' Same as AddVideoTable, for podcast rows.
            AddRecordTable(datasource, destDsLib, tableName, ObjectType.Podcast)
        End Sub

        ''' <summary>
        ''' Add VideoChapter table from the datasource from server to the destination table for the client. The rows contains in recordID will be added
        ''' </summary>
        ''' <param name="datasource">LibraryDataSource from server</param>
        ''' <param name="destDsLib">DataSet for client</param>
        ''' <param name="recordID">record id to be added</param>
        Public Sub AddVideoChapterTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal recordID As Integer)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            ' Keeps only chapters whose VideoID equals recordID, ordered by ChapterNumber with ID
            ' as the tie-breaker. For example, chapters numbered 2, 1, 1 with IDs 5, 8, 6 come out
            ' as IDs 6, 8, 5.
            Dim allChapterRow = From chapterRow As CV_VideoChaptersRow In datasource.RawData.CV_VideoChapters Where chapterRow.VideoID = recordID Order By chapterRow.ChapterNumber, chapterRow.ID
                                Select chapterRow

            destDsLib.Merge(CType(allChapterRow.ToArray, DataRow()), False, MissingSchemaAction.Add)
            ' An unknown recordID yields no rows, so the destination is left without a table under
            ' tableName.
            If destDsLib.Tables.Contains("CV_VideoChapters") Then
                destDsLib.Tables("CV_VideoChapters").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        ''' <summary>
        ''' Add AudioChapter table from the datasource from server to the destination table for the client. The rows contains in recordID will be added
        ''' </summary>
        ''' <param name="datasource">LibraryDataSource from server</param>
        ''' <param name="destDsLib">DataSet for client</param>
        ''' <param name="recordID">record id to be added</param>
        Public Sub AddAudioChapterTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal recordID As Integer)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            ' Same filter and sort as the video chapters, keyed on AudioID.
            Dim allChapterRow = From chapterRow As CV_AudioChaptersRow In datasource.RawData.CV_AudioChapters Where chapterRow.AudioID = recordID Order By chapterRow.ChapterNumber, chapterRow.ID
                                Select chapterRow

            destDsLib.Merge(CType(allChapterRow.ToArray, DataRow()), False, MissingSchemaAction.Add)
            ' AddLessonAudioChapterTable also merges into CV_AudioChapters, so this rename keeps
            ' the two outputs apart when both are built in one DataSet.
            If destDsLib.Tables.Contains("CV_AudioChapters") Then
                destDsLib.Tables("CV_AudioChapters").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        ''' <summary>
        ''' Add ImageFile table from the datasource from server to the destination table for the client. The rows contains in recordID will be added
        ''' </summary>
        ''' <param name="datasource">LibraryDataSource from server</param>
        ''' <param name="destDsLib">DataSet for client</param>
        ''' <param name="recordID">record id to be added</param>
        Public Sub AddImageFileTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal recordID As Integer)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            ' Image files for one record, ordered by ImageNumber with ID breaking ties.
            Dim allImageRow = From imageRow As CV_ImageFilesRow In datasource.RawData.CV_ImageFiles Where imageRow.ImageID = recordID Order By imageRow.ImageNumber, imageRow.ID
                              Select imageRow

            destDsLib.Merge(CType(allImageRow.ToArray, DataRow()), False, MissingSchemaAction.Add)
            If destDsLib.Tables.Contains("CV_ImageFiles") Then
                destDsLib.Tables("CV_ImageFiles").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub


        ''' <summary>
        ''' Add LearningObjectFile table from the datasource from server to the destination table for the client. The rows contains in recordID will be added
        ''' </summary>
        ''' <param name="datasource">LibraryDataSource from server</param>
        ''' <param name="destDsLib">DataSet for client</param>
        ''' <param name="recordID">record id to be added</param>
        Public Sub AddLearningObjectFileTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal recordID As Integer)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            ' There is no Order By here, so rows keep the order they have in the source
            ' CV_LearningObjectFiles table.
            Dim allLearningObjectFileRow = From loRow As CV_LearningObjectFilesRow In datasource.RawData.CV_LearningObjectFiles Where loRow.LearningObjectID = recordID
                                           Select loRow

            destDsLib.Merge(CType(allLearningObjectFileRow.ToArray, DataRow()), False, MissingSchemaAction.Add)
            If destDsLib.Tables.Contains("CV_LearningObjectFiles") Then
                destDsLib.Tables("CV_LearningObjectFiles").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        ''' <summary>
        ''' Add PodcastEpisode table from the datasource from server to the destination table for the client. The rows contains in recordID will be added
        ''' </summary>
        ''' <param name="datasource">LibraryDataSource from server</param>
        ''' <param name="destDsLib">DataSet for client</param>
        ''' <param name="recordID">record id to be added</param>
        Public Sub AddPodcastEpisodeTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal recordID As Integer)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            ' Puts the newest episodes first by sorting on PublishDate in descending order.
            ' Because the sort is stable, episodes with the same date keep their source order. The
            ' filter runs after the sort, which returns the same rows as filtering first.
            Dim podcast = From podcastRow As CV_PodcastEpisodesRow In datasource.RawData.CV_PodcastEpisodes Order By podcastRow.PublishDate Descending
                          Where podcastRow.VideoID = recordID
                          Select podcastRow

            destDsLib.Merge(CType(podcast.ToArray, DataRow()), False, MissingSchemaAction.Add)
            If destDsLib.Tables.Contains("CV_PodcastEpisodes") Then
                destDsLib.Tables("CV_PodcastEpisodes").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub


        ''' <summary>
        ''' Add Resource table from the datasource from server to the destination table for the client. The rows contains in recordID will be added
        ''' </summary>
        ''' <param name="datasource">LibraryDataSource from server</param>
        ''' <param name="destDsLib">DataSet for client</param>
        ''' <param name="recordID">record id to be added</param>
        Public Sub AddResourceTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal recordID As Integer)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            ' Resources tied to one record through VideoID, ordered by ResourceOrder then ID.
            Dim allResourceRow = From resourceRow As CV_ResourcesRow In datasource.RawData.CV_Resources Where resourceRow.VideoID = recordID Order By resourceRow.ResourceOrder, resourceRow.ID
                                 Select resourceRow

            destDsLib.Merge(CType(allResourceRow.ToArray, DataRow()), False, MissingSchemaAction.Add)
            ' Renaming moves the table off CV_Resources, the same name AddLessonResourceTable
            ' merges into.
            If destDsLib.Tables.Contains("CV_Resources") Then
                destDsLib.Tables("CV_Resources").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        Public Sub AddLessonCategoryTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            ' Copies every lesson category with no filter and no sort, so rows keep their source
            ' order.
            Dim lessonCategoryTableDest As CV_LessonCategoriesDataTable = datasource.RawData.CV_LessonCategories

            Dim allLessonCategory = From lessonCategoryRow As CV_LessonCategoriesRow In lessonCategoryTableDest
                                    Select lessonCategoryRow

            destDsLib.Merge(CType(allLessonCategory.ToArray(), DataRow()), False, MissingSchemaAction.Add)

            If destDsLib.Tables.Contains("CV_LessonCategories") Then
                destDsLib.Tables("CV_LessonCategories").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        Public Sub AddLessonTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            Dim lessonTableDest As CV_LessonsDataTable = datasource.RawData.CV_Lessons

            ' Copies all lessons in source order, with no per-lesson filter.
            Dim allLesson = From lessonRow As CV_LessonsRow In lessonTableDest
                            Select lessonRow

            destDsLib.Merge(CType(allLesson.ToArray(), DataRow()), False, MissingSchemaAction.Add)

            If destDsLib.Tables.Contains("CV_Lessons") Then
                destDsLib.Tables("CV_Lessons").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        Public Sub AddLessonResourceTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal lessonID As Integer)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            ' First step: the CV_LessonContent links for this lesson whose Type is Resource; links
            ' to videos, audio and other content are skipped.
            Dim allLessonResourceMap = From lessonContentRow As CV_LessonContentRow In datasource.RawData.CV_LessonContent Where lessonContentRow.LessonID = lessonID AndAlso lessonContentRow.Type = LessonContentTypeEnum.Resource
                                       Select lessonContentRow

            Dim resourceTableDest As CV_ResourcesDataTable = datasource.RawData.CV_Resources

            ' Second step joins each link's ContentID to CV_Resources.ID, so links with no
            ' matching resource drop out. The joined pairs are sorted by ResourceOrder, then ID,
            ' before only the resource rows are kept.
            Dim lessonResourceList = From lessonContentRow In allLessonResourceMap
                                     Join resourceRow In resourceTableDest
                                     On lessonContentRow.ContentID Equals resourceRow.ID
                                     Select lessonContentRow, resourceRow
                                     Order By resourceRow.ResourceOrder, resourceRow.ID
                                     Select resourceRow

            destDsLib.Merge(CType(lessonResourceList.ToArray, DataRow()), False, MissingSchemaAction.Add)

            ' The output uses the same CV_Resources name as AddResourceTable, so the rename is
            ' what lets both results coexist.
            If destDsLib.Tables.Contains("CV_Resources") Then
                destDsLib.Tables("CV_Resources").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        Public Sub AddLessonRemoteResourceTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal lessonID As Integer)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            Dim remoteResourceTableDest As CV_RemoteResourcesDataTable = datasource.RawData.CV_RemoteResources

            ' Remote resources carry LessonID themselves, so no link table is needed; they are
            ' ordered by ResourceTitle, then ID.
            Dim remoteResourceTable = From remoteResourceRow As CV_RemoteResourcesRow In remoteResourceTableDest Where remoteResourceRow.LessonID = lessonID Order By remoteResourceRow.ResourceTitle, remoteResourceRow.ID
                                      Select remoteResourceRow

            destDsLib.Merge(CType(remoteResourceTable.ToArray(), DataRow()), False, MissingSchemaAction.Add)

            If destDsLib.Tables.Contains("CV_RemoteResources") Then
                destDsLib.Tables("CV_RemoteResources").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        Public Sub AddLessonVideoChapterTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal lessonID As Integer)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            ' ContentID on video-type links is matched below against chapter IDs, not video IDs,
            ' so each link brings in one chapter.
            Dim allLessonVideoChapterMap = From lessonContentRow As CV_LessonContentRow In datasource.RawData.CV_LessonContent Where lessonContentRow.LessonID = lessonID AndAlso lessonContentRow.Type = LessonContentTypeEnum.Video
                                           Select lessonContentRow

            Dim videoChapterTableDest As CV_VideoChaptersDataTable = datasource.RawData.CV_VideoChapters

            ' Chapters come out by ChapterNumber, then ID, even when they belong to different
            ' videos, so equal chapter numbers from two videos sit next to each other.
            Dim lessonVideoChapterList = From lessonContentRow In allLessonVideoChapterMap
                                         Join videoRow In videoChapterTableDest
                                         On lessonContentRow.ContentID Equals videoRow.ID
                                         Select lessonContentRow, videoRow
                                         Order By videoRow.ChapterNumber, videoRow.ID
                                         Select videoRow

            destDsLib.Merge(CType(lessonVideoChapterList.ToArray(), DataRow()), False, MissingSchemaAction.Add)

            If destDsLib.Tables.Contains("CV_VideoChapters") Then
                destDsLib.Tables("CV_VideoChapters").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        Public Sub AddLessonAudioChapterTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal lessonID As Integer)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            ' Audio-type links, matched to audio chapter IDs in the same way as the video
            ' chapters.
            Dim allLessonAudioMap = From lessonContentRow As CV_LessonContentRow In datasource.RawData.CV_LessonContent Where lessonContentRow.LessonID = lessonID AndAlso lessonContentRow.Type = LessonContentTypeEnum.Audio
                                    Select lessonContentRow

            Dim audioTableDest As CV_AudioChaptersDataTable = datasource.RawData.CV_AudioChapters

            Dim lessonAudioChapterList = From lessonContentRow In allLessonAudioMap
                                         Join audioRow In audioTableDest
                                         On lessonContentRow.ContentID Equals audioRow.ID
                                         Select lessonContentRow, audioRow
                                         Order By audioRow.ChapterNumber, audioRow.ID
                                         Select audioRow

            destDsLib.Merge(CType(lessonAudioChapterList.ToArray(), DataRow()), False, MissingSchemaAction.Add)

            If destDsLib.Tables.Contains("CV_AudioChapters") Then
                destDsLib.Tables("CV_AudioChapters").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        Public Sub AddLessonPodcastEpisodeTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal lessonID As Integer)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            Dim allLessonPodcastEpisodeMap = From lessonContentRow As CV_LessonContentRow In datasource.RawData.CV_LessonContent Where lessonContentRow.LessonID = lessonID AndAlso lessonContentRow.Type = LessonContentTypeEnum.Podcast
                                             Select lessonContentRow

            Dim podcastEpisodeTableDest As CV_PodcastEpisodesDataTable = datasource.RawData.CV_PodcastEpisodes

            ' Ordered by episode ID only, unlike AddPodcastEpisodeTable, which lists the newest
            ' PublishDate first.
            Dim lessonPodcastEpisodeList = From lessonContentRow In allLessonPodcastEpisodeMap
                                           Join podcastRow In podcastEpisodeTableDest
                                           On lessonContentRow.ContentID Equals podcastRow.ID
                                           Select lessonContentRow, podcastRow
                                           Order By podcastRow.ID
                                           Select podcastRow

            destDsLib.Merge(CType(lessonPodcastEpisodeList.ToArray(), DataRow()), False, MissingSchemaAction.Add)

            If destDsLib.Tables.Contains("CV_PodcastEpisodes") Then
                destDsLib.Tables("CV_PodcastEpisodes").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        Public Sub AddLessonImageFileTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal lessonID As Integer)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            ' Only MultimediaImage links are used; their ContentID points at individual image-file
            ' rows.
            Dim allLessonImageFileMap = From lessonContentRow As CV_LessonContentRow In datasource.RawData.CV_LessonContent Where lessonContentRow.LessonID = lessonID AndAlso lessonContentRow.Type = LessonContentTypeEnum.MultimediaImage
                                        Select lessonContentRow

            Dim imageFileTableDest As CV_ImageFilesDataTable = datasource.RawData.CV_ImageFiles

            Dim lessonImageFileList = From lessonContentRow In allLessonImageFileMap
                                      Join imageRow In imageFileTableDest
                                      On lessonContentRow.ContentID Equals imageRow.ID
                                      Select lessonContentRow, imageRow
                                      Order By imageRow.ImageNumber, imageRow.ID
                                      Select imageRow

            destDsLib.Merge(CType(lessonImageFileList.ToArray(), DataRow()), False, MissingSchemaAction.Add)

            If destDsLib.Tables.Contains("CV_ImageFiles") Then
                destDsLib.Tables("CV_ImageFiles").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        Public Sub AddLessonLearningObjectFileTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal lessonID As Integer)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            Dim allLessonLearningObjectFileMap = From lessonContentRow As CV_LessonContentRow In datasource.RawData.CV_LessonContent Where lessonContentRow.LessonID = lessonID AndAlso lessonContentRow.Type = LessonContentTypeEnum.LearningObject
                                                 Select lessonContentRow

            Dim learningObjectFileTableDest As CV_LearningObjectFilesDataTable = datasource.RawData.CV_LearningObjectFiles

            ' Learning-object links are joined to file rows by ID, and the results are ordered by
            ' file ID.
            Dim lessonLearningObjectFileList = From lessonContentRow In allLessonLearningObjectFileMap
                                               Join loRow In learningObjectFileTableDest
                                               On lessonContentRow.ContentID Equals loRow.ID
                                               Select lessonContentRow, loRow
                                               Order By loRow.ID
                                               Select loRow

            destDsLib.Merge(CType(lessonLearningObjectFileList.ToArray(), DataRow()), False, MissingSchemaAction.Add)

            If destDsLib.Tables.Contains("CV_LearningObjectFiles") Then
                destDsLib.Tables("CV_LearningObjectFiles").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub

        ''' <summary>
        ''' Remove the videos that are listed as invalid from the datasource
        ''' </summary>
        Public Sub FilterInvalidVideos(ByVal datasource As LibraryDataSource, ByVal invalidVideoIDList As List(Of Integer))
            ' Only rows whose ObjectTypeID is Video can be removed, so an audio or other record
            ' whose ID appears in the list stays. Contains scans the list once per row.
            For Each row As CV_VideosRow In datasource.RawData.CV_Videos
                If row.ObjectTypeID = CType(ObjectType.Video, Integer) AndAlso invalidVideoIDList.Contains(row.ID) Then
                    ' Delete marks a previously accepted row as Deleted; the AcceptChanges below
                    ' removes it from the table.
                    row.Delete()
                End If
            Next
            ' AcceptChanges on all of RawData commits these deletions, and it also commits every
            ' other pending change in every source table.
            datasource.RawData.AcceptChanges()
        End Sub

        ''' <summary>
        ''' Builds one table from all CV_Videos rows of a single object type, sorted by title, then
        ''' ID. For example, AddAudioTable passes ObjectType.Audio and gets every audio record,
        ''' while a type with no rows leaves no table under tableName.
        ''' </summary>
        Private Sub AddRecordTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal recordType As ObjectType)
            If destDsLib.Tables.Contains(tableName) Then
                destDsLib.Tables.Remove(tableName)
            End If

            Dim finalRecordRowIterator As IEnumerable(Of CV_VideosRow) = Nothing

            ' Filters on ObjectTypeID with no ID list, so the whole type is copied.
            finalRecordRowIterator = From recordRow As CV_VideosRow In datasource.RawData.CV_Videos Where recordRow.ObjectTypeID = recordType
                                     Order By recordRow.VideoTitle, recordRow.ID
                                     Select recordRow

            destDsLib.Merge(CType(finalRecordRowIterator.ToArray, DataRow()), False, MissingSchemaAction.Add)
            ' Renaming frees CV_Videos, so the per-type routines can each run on the same DataSet
            ' and produce separate tables.
            If destDsLib.Tables.Contains("CV_Videos") Then
                destDsLib.Tables("CV_Videos").TableName = tableName
                destDsLib.Tables(tableName).AcceptChanges()
            End If
        End Sub
    End Module
End Namespace
