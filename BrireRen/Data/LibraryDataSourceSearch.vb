' Builds a keyword search over a library data source and passes the matching record IDs to
' LibraryDataSourceFillTable.AddRecordTable, which writes them as a table into a destination
' DataSet. AddSearchResultTable starts from the records of one object type and, when asked,
' narrows them to videos with subtitled chapters. It then runs one LINQ filter per requested
' search field and appends each field's hits to a shared ID list. Within a field every keyword
' must match, while hits from different fields are combined. Chapter-title matching goes to
' GetRecordIDListByChapterTitle, which picks the child table by object type.
Imports ElvaRia.Data.Local

Namespace Data
Module LibraryDataSourceSearch

    ''' <summary>
    ''' Text is lower-cased before each Contains test but the keywords are not, so callers must pass
    ''' lower-case keywords for matching to ignore case. Nothing is added to destDsLib when the
    ''' keyword list is empty, or when a non-video type is searched with Subtitle in the field list.
    ''' </summary>
    Sub AddSearchResultTable(ByVal datasource As LibraryDataSource, ByVal destDsLib As DataSet, ByVal tableName As String, ByVal searchKeywordList As List(Of String), ByVal objectType As FenviNor.ClkPackage.ObjectType, ByVal searchFieldList As List(Of Search.CvSearchFields))
        '21 April 2014. Change searching process to Linq and optimise
        If objectType = FenviNor.ClkPackage.ObjectType.Video OrElse Not searchFieldList.Contains(Search.CvSearchFields.Subtitle) Then
            Dim recordIDList As New List(Of Integer) 'Keep videoid having subtitle only. So that we do not need to check this in TagMap, Series, ... etc.
            ' The base query keeps records of the requested type whose CategoryID matches a
            ' category row, so the inner join drops records with no matching category. The queries
            ' below are deferred and only run when ToList is called on them.
            If searchKeywordList.Count > 0 Then
                'Get the base data 
                Dim recordRowlist = From recordRow In datasource.RawData.CV_Videos
                                    Join categoryRow In datasource.RawData.CV_Categories
                                        On recordRow.CategoryID Equals categoryRow.ID
                                        Where recordRow.ObjectTypeID = objectType
                                        Select recordRow


                If searchFieldList.Contains(Search.CvSearchFields.Subtitle) Then
                    Dim tempRecordRowList = recordRowlist
                    Dim recordRowSubTitle = From recordRow In tempRecordRowList
                                            Join videoRow In datasource.RawData.CV_VideoChapters
                                                On recordRow.ID Equals videoRow.VideoID
                                                Where videoRow.SubtitleAvailable > 0
                                                Select recordRow, videoRow

                    ' Grouping by record collapses a video with several subtitled chapters to one
                    ' row, so later joins start from distinct videos.
                    recordRowlist = From recordRow In recordRowSubTitle
                                     Group recordRow.videoRow By recordRow.recordRow Into Count()
                                     Where Count > 0
                                     Select recordRow

                End If

                'Search series
                If searchFieldList.Contains(Search.CvSearchFields.Series) Then
                    Dim tempList = recordRowlist
                    ' Each pass filters the previous result, so all keywords must occur in the
                    ' series title. With keywords "math" and "intro", "Intro to Math" passes and
                    ' "Math Basics" drops out.
                    For Each keyword In searchKeywordList
                        Dim tempRecordRowList = From recordRow In tempList
                                                Join seriesRow In datasource.RawData.CV_Series
                                                    On recordRow.SeriesID Equals seriesRow.ID
                                                    Where seriesRow.SeriesTitle.ToLower.Contains(keyword)
                                                    Select recordRow, seriesRow

                        tempList = From recordRow In tempRecordRowList
                                          Select recordRow.recordRow

                    Next
                    Dim tempRecordIDList = From recordRow In tempList
                                                Select recordRow.ID

                    ' IDs from each field are appended without removing duplicates, so a record
                    ' that matches both series and title appears twice in recordIDList.
                    recordIDList.AddRange(tempRecordIDList.ToList)
                End If

                'Search tag 
                If searchFieldList.Contains(Search.CvSearchFields.Tag) Then
                    Dim tempList = recordRowlist
                    ' Each keyword must match some tag, and different keywords may match different
                    ' tags. A record with two matching tags comes out of the join twice and is not
                    ' de-duplicated, so its ID can repeat.
                    For Each keyword In searchKeywordList

                        Dim tempRecordRowList = From recordRow In tempList
                                                Join tagMapRow In datasource.RawData.CV_TagMaps
                                                    On recordRow.ID Equals tagMapRow.VideoID
                                                Join tagRow In datasource.RawData.CV_Tags
                                                    On tagMapRow.TagID Equals tagRow.ID
                                                Where tagRow.TagTitle.ToLower.Contains(keyword)
                                                Select recordRow, tagMapRow, tagRow

                        tempList = From recordRow In tempRecordRowList
                                         Select recordRow.recordRow

                    Next
                    Dim tempRecordIDList = From recordRow In tempList
                                               Select recordRow.ID

                    recordIDList.AddRange(tempRecordIDList.ToList)
                End If

                'Search title
                If searchFieldList.Contains(Search.CvSearchFields.Title) Then
                    Dim tempList = recordRowlist
                    ' Title filtering needs no join. Chained Where clauses give the same rule that
                    ' all keywords must match.
                    For Each keyword In searchKeywordList
                        tempList = From recordRow In tempList
                                   Where recordRow.VideoTitle.ToLower.Contains(keyword)
                                   Select recordRow
                    Next
                    Dim tempRecordIDList = From recordRow In tempList
                                              Select recordRow.ID

                    recordIDList.AddRange(tempRecordIDList.ToList)
                End If

                'Search description
                If searchFieldList.Contains(Search.CvSearchFields.Description) Then
                    Dim tempList = recordRowlist
                    For Each keyword In searchKeywordList
                        tempList = From recordRow In tempList
                                   Where recordRow.Description.ToLower.Contains(keyword)
                                   Select recordRow
                    Next
                    Dim tempRecordIDList = From recordRow In tempList
                                              Select recordRow.ID

                    recordIDList.AddRange(tempRecordIDList.ToList)
                End If

                'Search resource to get keyword
                If searchFieldList.Contains(Search.CvSearchFields.ResourceTitle) Then
                    Dim tempList = recordRowlist
                    For Each keyword In searchKeywordList
                        ' The join yields one row per matching resource, so a record with several
                        ' matching resources gives repeated IDs, unlike the chapter search, which
                        ' applies Distinct.
                        Dim tempRecordRowList = From recordRow In tempList
                                                Join resourceRow In datasource.RawData.CV_Resources
                                                    On recordRow.ID Equals resourceRow.VideoID
                                                    Where resourceRow.ResourceTitle.ToLower.Contains(keyword)
                                                    Select recordRow, resourceRow
                        tempList = From recordRow In tempRecordRowList
                                          Select recordRow.recordRow
                    Next
                    Dim tempRecordIDList = From recordRow In tempList
                                              Select recordRow.ID

                    recordIDList.AddRange(tempRecordIDList.ToList)
                End If

                'Search chapter title
                If searchFieldList.Contains(Search.CvSearchFields.ChapterTitle) Then
                    ' The current candidate rows, already narrowed by the subtitle filter when it
                    ' was requested, are passed in so chapter matching starts from the same base
                    ' set as the other fields.
                    Dim tempRecordIDList = GetRecordIDListByChapterTitle(datasource, objectType, searchKeywordList, recordRowlist)
                    recordIDList.AddRange(tempRecordIDList.ToList)
                End If

                ' Called once with the combined list, duplicates included. If no field matched,
                ' the list is empty and AddRecordTable still receives it.
                LibraryDataSourceFillTable.AddRecordTable(datasource, destDsLib, tableName, recordIDList)

            End If 'End statement block for length of search keyword
        End If 'End statement block for objecttype = records
    End Sub

    ''' <summary>
    ''' Narrows recordResult keyword by keyword against the child table that belongs to objectType
    ''' and returns the IDs of the records that remain. Each keyword must match at least one child
    ''' row of a record, though different keywords may match different children. For an object type
    ''' not handled below, recordResult is returned unfiltered, so every candidate ID comes back.
    ''' </summary>
    Private Function GetRecordIDListByChapterTitle(ByVal datasource As LibraryDataSource, ByVal objectType As FenviNor.ClkPackage.ObjectType, ByVal keywordList As List(Of String), ByVal recordResult As IEnumerable(Of FenviNor.ElvaRiaVideo.CV_VideosRow)) As IEnumerable(Of Integer)
        Dim returnRecordRow = recordResult
        If objectType = FenviNor.ClkPackage.ObjectType.Audio Then
            For Each keyword In keywordList
                Dim tempList = From audioRow In datasource.RawData.CV_AudioChapters
                               Join recordRow In returnRecordRow
                                   On audioRow.AudioID Equals recordRow.ID
                               Where audioRow.ChapterTitle.ToLower.Contains(keyword)
                               Select audioRow, recordRow

                ' Distinct collapses a record matched by several audio chapters to one row before
                ' the next keyword is applied.
                returnRecordRow = (From recordRow In tempList
                                  Select recordRow.recordRow).Distinct
            Next
        ElseIf objectType = FenviNor.ClkPackage.ObjectType.Image Then
            For Each keyword In keywordList
                Dim tempList = From imageRow In datasource.RawData.CV_ImageFiles
                               Join recordRow In returnRecordRow
                                   On imageRow.ImageID Equals recordRow.ID
                               Where imageRow.ImageTitle.ToLower.Contains(keyword)
                               Select imageRow, recordRow

                returnRecordRow = (From recordRow In tempList
                                  Select recordRow.recordRow).Distinct
            Next
        ElseIf objectType = FenviNor.ClkPackage.ObjectType.LearningObject Then
            For Each keyword In keywordList
                ' The keyword is tested against the record's own VideoTitle, not a file column.
                ' The join only requires the learning object to have at least one file row.
                Dim tempList = From loRow In datasource.RawData.CV_LearningObjectFiles
                               Join recordRow In returnRecordRow
                                   On loRow.LearningObjectID Equals recordRow.ID
                               Where recordRow.VideoTitle.ToLower.Contains(keyword)
                               Select loRow, recordRow

                returnRecordRow = (From recordRow In tempList
                                  Select recordRow.recordRow).Distinct

            Next
        ElseIf objectType = FenviNor.ClkPackage.ObjectType.PodCast Then
            For Each keyword In keywordList
                Dim tempList = From podcastRow In datasource.RawData.CV_PodcastEpisodes
                               Join recordRow In returnRecordRow
                                   On podcastRow.VideoID Equals recordRow.ID
                               Where podcastRow.Title.ToLower.Contains(keyword)
                               Select podcastRow, recordRow

                returnRecordRow = (From recordRow In tempList
                                  Select recordRow.recordRow).Distinct

            Next
        ElseIf objectType = FenviNor.ClkPackage.ObjectType.Video Then
            For Each keyword In keywordList
                ' Video chapters match on ChapterTitle whatever their subtitle flag is. When
                ' subtitles were requested, the caller has already applied that narrowing to
                ' recordResult.
                Dim tempList = From videoRow In datasource.RawData.CV_VideoChapters
                               Join recordRow In returnRecordRow
                                   On videoRow.VideoID Equals recordRow.ID
                               Where videoRow.ChapterTitle.ToLower.Contains(keyword)
                               Select videoRow, recordRow

                returnRecordRow = (From recordRow In tempList
                                  Select recordRow.recordRow).Distinct
            Next
        End If

        ' The query is returned unevaluated, and the caller's ToList runs the whole chain.
        Return (From recordRow In returnRecordRow
                Select recordRow.ID)

    End Function

End Module

End Namespace
