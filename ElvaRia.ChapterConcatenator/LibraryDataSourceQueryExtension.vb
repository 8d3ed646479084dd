' Query helpers attached as extension methods to ILibraryDataSource read the tables under RawData
' with LINQ and turn matching rows into library objects. Video rows become CvdbRecord objects
' through CvdbReader.LoadCvDbRecordMainInfo. Audio, podcast, image, resource, learning-object, tag
' and series rows go through the matching CvdbReader.Transform method. Lists are ordered by title
' with ID as tie-breaker, except the category-set overloads, which keep table order. Single
' lookups return Nothing when no row matches. Nothing is cached, so every call queries the current
' data again.
Imports ElvaRia.Data.Local
Imports FenviNor
Imports FenviNor.ElvaRiaVideo

Friend Module LibraryDataSourceQueryExtension

    <System.Runtime.CompilerServices.Extension()>
    Public Function GetChildCategories(ByVal datasource As ILibraryDataSource, _
                                       ByVal categoryList As Dictionary(Of Integer, CvCategory), _
                                       ByVal categoryId As Integer) _
                                       As List(Of CvCategory)
        ' Works on the caller's in-memory category dictionary rather than RawData, and returns
        ' direct children only: a category whose Parent is Nothing is never matched, and
        ' grandchildren are not included. Two children titled "Maths" with IDs 9 and 4 come back
        ' as 4 then 9, because ID breaks title ties.
        Dim categoryQuery = From category In categoryList.Values _
                            Where category.Parent IsNot Nothing AndAlso _
                                category.Parent.ID = categoryId _
                            Order By category.Title Ascending, _
                                category.ID Ascending

        If categoryQuery Is Nothing Then
            Return New List(Of CvCategory)()
        Else
            Return categoryQuery.ToList()
        End If
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetRecordList(ByVal datasource As ILibraryDataSource, _
                                    ByVal categoryId As Integer, ByVal objectType As ClkPackage.ObjectType) _
                                    As List(Of CvdbRecord)
        ' Both filters must hold, so a row with the right category but another object type is left
        ' out; the enum is compared by its integer value against ObjectTypeID.
        Dim recordListQuery As IEnumerable(Of CV_VideosRow) = Nothing

        ' get the record row query
        recordListQuery = From recordRow In datasource.RawData.CV_Videos _
                          Where recordRow.ObjectTypeID = CType(objectType, Integer) AndAlso _
                              recordRow.CategoryID = categoryId _
                          Order By recordRow.VideoTitle Ascending, _
                              recordRow.ID Ascending

        ' Load Cvdb record from cv video record row
        Dim recordList As New List(Of CvdbRecord)()
        ' The query is lazy and runs here, when the loop first enumerates it. Each row gets its
        ' own fresh CvdbRecord for the reader to fill.
        For Each recordRow In recordListQuery
            Dim cvdbRecord As New CvdbRecord()
            CvdbReader.LoadCvDbRecordMainInfo(recordRow, cvdbRecord)

            ' Only records whose ID is positive after loading are returned, so a row the reader
            ' leaves at ID 0 or below is dropped rather than passed on half-filled.
            If (cvdbRecord.ID > 0) Then
                recordList.Add(cvdbRecord)
            End If

        Next
        ' return record list
        Return recordList
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetRecordList(ByVal datasource As ILibraryDataSource, _
                                    ByVal categoryList As Dictionary(Of Integer, CvCategory), _
                                    ByVal objectType As ClkPackage.ObjectType) _
                                    As List(Of CvdbRecord)
        ' The join against the dictionary's keys keeps each video once, because keys are unique.
        ' The output follows CV_Videos table order, not title order as in the single-category
        ' overload. An empty dictionary gives an empty list.
        Dim recordListQuery As IEnumerable(Of CV_VideosRow) = Nothing

        ' get the record row query
        recordListQuery = From recordRow In datasource.RawData.CV_Videos
                          Where recordRow.ObjectTypeID = CType(objectType, Integer)
                          Join categoryId In categoryList.Keys _
                                  On recordRow.CategoryID Equals categoryId _
                          Select recordRow

        ' Load Cvdb record from cv video record row
        Dim recordList As New List(Of CvdbRecord)()
        For Each recordRow In recordListQuery
            Dim cvdbRecord As New CvdbRecord()
            CvdbReader.LoadCvDbRecordMainInfo(recordRow, cvdbRecord)

            ' Uses the same positive-ID rule as the single-category overload, so both overloads
            ' return records on the same terms.
            If (cvdbRecord.ID > 0) Then
                recordList.Add(cvdbRecord)
            End If

        Next
        ' return record list
        Return recordList
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetRecordList(ByVal datasource As ILibraryDataSource, _
                                    ByVal seriesId As Integer) _
                                    As List(Of CvdbRecord)
        Dim recordListQuery As IEnumerable(Of CV_VideosRow) = Nothing

        Dim recordList As New List(Of CvdbRecord)()
        ' Selects by series alone, with no object-type filter, so every kind of record in the
        ' series is returned, sorted by title then ID.
        recordListQuery = From recordRow In datasource.RawData.CV_Videos _
                          Where recordRow.SeriesID = seriesId _
                          Order By recordRow.VideoTitle Ascending, _
                              recordRow.ID Ascending

        For Each recordRow In recordListQuery
            Dim cvdbRecord As New CvdbRecord()
            CvdbReader.LoadCvDbRecordMainInfo(recordRow, cvdbRecord)

            If (cvdbRecord.ID > 0) Then
                recordList.Add(cvdbRecord)
            End If
        Next

        Return recordList
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetRecordCount(ByVal datasource As ILibraryDataSource, _
                                    ByVal categoryList As Dictionary(Of Integer, CvCategory), _
                                    ByVal objectType As ClkPackage.ObjectType) _
                                    As Integer
        ' Uses the same type filter and category join as the category-set GetRecordList. It counts
        ' rows without loading them, so rows that GetRecordList would drop for a non-positive ID
        ' are still counted here.
        Dim recordListQuery As IEnumerable(Of CV_VideosRow) = Nothing

        ' query record list in specified categories
        recordListQuery = From recordRow In datasource.RawData.CV_Videos
                          Where recordRow.ObjectTypeID = CType(objectType, Integer)
                          Join categoryId In categoryList.Keys _
                                  On recordRow.CategoryID Equals categoryId _
                          Select recordRow

        If recordListQuery Is Nothing Then
            Return 0
        Else
            Return recordListQuery.Count()
        End If
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetAudioChapter(ByVal datasource As ILibraryDataSource, _
                                    ByVal audioID As Integer) As ClkPackage.Audio
        ' FirstOrDefault yields the first row with this ID in table order, or Nothing when there
        ' is none. The conversion step is only reached when a row exists.
        Dim audioInfo = (From r In datasource.RawData.CV_AudioChapters
                        Where r.ID = audioID).FirstOrDefault()

        If audioInfo IsNot Nothing Then
            Return CvdbReader.TransformAudioChapterInfo(Of ClkPackage.Audio)(audioInfo)
        Else
            Return Nothing
        End If
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetPodcastEpisode(ByVal datasource As ILibraryDataSource, _
                                       ByVal podcastID As Integer) As ClkPackage.PodcastEpisode

        ' Same lookup pattern as GetAudioChapter: a missing podcast ID returns Nothing instead of
        ' raising an error.
        Dim episodeInfo = (From r In datasource.RawData.CV_PodcastEpisodes
                         Where r.ID = podcastID).FirstOrDefault()

        If episodeInfo IsNot Nothing Then
            Return CvdbReader.TransformPodcastEpisodeInfo(Of ClkPackage.PodcastEpisode)(episodeInfo)
        Else
            Return Nothing
        End If
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetImageFileInfo(ByVal datasource As ILibraryDataSource, _
                                      ByVal imageID As Integer) As ClkPackage.Image

        ' An unknown image ID returns Nothing, so callers must check the result before using it.
        Dim imageInfo = (From r In datasource.RawData.CV_ImageFiles
                        Where r.ID = imageID).FirstOrDefault()

        If imageInfo IsNot Nothing Then
            Return CvdbReader.TransformImageCollectionInfo(Of ClkPackage.Image)(imageInfo)
        Else
            Return Nothing
        End If
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function GetResourceInfo(ByVal datasource As ILibraryDataSource, _
                                      ByVal resourceId As Integer) As ClkPackage.Resource

        ' A resource that is not found comes back as Nothing, and a found row is passed to
        ' TransformResourceInfo.
        Dim resourceInfo = (From r In datasource.RawData.CV_Resources
                        Where r.ID = resourceId).FirstOrDefault()

        If resourceInfo IsNot Nothing Then
            Return CvdbReader.TransformResourceInfo(Of ClkPackage.Resource)(resourceInfo)
        Else
            Return Nothing
        End If
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetLearningObjectInfo(ByVal datasource As ILibraryDataSource, _
                                            ByVal recordID As Integer) As ClkPackage.LearningObject

        ' Matches on LearningObjectID rather than the row's own ID. If several file rows share
        ' that value, only the first in table order is transformed.
        Dim learningObjectInfo = (From r In datasource.RawData.CV_LearningObjectFiles
                       Where r.LearningObjectID = recordID).FirstOrDefault()

        If learningObjectInfo IsNot Nothing Then
            Return CvdbReader.TransformLearningObjectInfo(Of ClkPackage.LearningObject)(learningObjectInfo)
        Else
            Return Nothing
        End If
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetTagList(ByVal datasource As ILibraryDataSource) As List(Of CvTag)
        Dim tagListQuery As IEnumerable(Of CV_TagsRow) = Nothing

        ' Tags are sorted by title, with ID breaking ties, before conversion, so the returned list
        ' keeps that order.
        tagListQuery = From tagRow In datasource.RawData.CV_Tags _
                       Order By tagRow.TagTitle Ascending, _
                            tagRow.ID Ascending

        Dim tagList As New List(Of CvTag)()

        For Each tagRow In tagListQuery
            ' Any tag for which TransformTagInfo returns Nothing is skipped, so the list may be
            ' shorter than the CV_Tags table.
            Dim tagInfo As CvTag = CvdbReader.TransformTagInfo(Of CvTag)(tagRow)

            If Not tagInfo Is Nothing Then tagList.Add(tagInfo)
        Next

        Return tagList
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetSeriesList(ByVal datasource As ILibraryDataSource) As List(Of CvSeries)
        Dim seriesListQuery As IEnumerable(Of CV_SeriesRow) = Nothing

        ' Uses the same sort and skip-Nothing rule as GetTagList, applied to series rows.
        seriesListQuery = From seriesRow In datasource.RawData.CV_Series _
                       Order By seriesRow.SeriesTitle Ascending, _
                            seriesRow.ID Ascending

        Dim seriesList As New List(Of CvSeries)()

        For Each seriesRow In seriesListQuery
            Dim seriesInfo As CvSeries = CvdbReader.TransformSeriesInfo(Of CvSeries)(seriesRow)

            If Not seriesInfo Is Nothing Then
                seriesList.Add(seriesInfo)
            End If
        Next

        Return seriesList
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetProducerList(ByVal datasource As ILibraryDataSource) As List(Of String)
        Dim producerListQuery As IEnumerable(Of String) = Nothing

        ' Values are sorted before duplicates are removed, so the result is one entry per distinct
        ' producer, in ascending order. Three videos with producers "B", "A", "B" give the list
        ' "A", "B".
        producerListQuery = (From recordRow In datasource.RawData.CV_Videos _
                             Order By recordRow.Producer Ascending _
                             Select recordRow.Producer).Distinct()
        If producerListQuery Is Nothing Then
            Return New List(Of String)
        Else
            Return producerListQuery.ToList()
        End If
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetPublisherList(ByVal datasource As ILibraryDataSource) As List(Of String)
        Dim publisherListQuery As IEnumerable(Of String) = Nothing

        ' Publishers follow the same sort-then-distinct steps as producers.
        publisherListQuery = (From recordRow In datasource.RawData.CV_Videos _
                              Order By recordRow.Publisher Ascending _
                              Select recordRow.Publisher).Distinct()
        If publisherListQuery Is Nothing Then
            Return New List(Of String)
        Else
            Return publisherListQuery.ToList()
        End If
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetDistributorList(ByVal datasource As ILibraryDataSource) As List(Of String)
        Dim distributorListQuery As IEnumerable(Of String) = Nothing

        ' Distributors follow the same sort-then-distinct steps as producers.
        distributorListQuery = (From recordRow In datasource.RawData.CV_Videos _
                                Order By recordRow.Distributor Ascending _
                                Select recordRow.Distributor).Distinct()
        If distributorListQuery Is Nothing Then
            Return New List(Of String)
        Else
            Return distributorListQuery.ToList()
        End If
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function GetSourceList(ByVal datasource As ILibraryDataSource) As List(Of String)
        Dim sourceListQuery As IEnumerable(Of String) = Nothing

        ' Sources follow the same sort-then-distinct steps as producers.
        sourceListQuery = (From recordRow In datasource.RawData.CV_Videos _
                           Order By recordRow.Source Ascending _
                           Select recordRow.Source).Distinct()
        If sourceListQuery Is Nothing Then
            Return New List(Of String)
        Else
            Return sourceListQuery.ToList()
        End If
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function GetRootCategoryPermissionValue(ByVal datasource As ILibraryDataSource) As Integer
        ' The value starts at 0, so with no root category the result is 0.
        Dim permissionValue As Integer = 0
        ' A root category is any row whose ParentID is 0; there can be several.
        Dim rootCategoryQuery = From categoryRow In datasource.RawData.CV_Categories _
                             Where categoryRow.ParentID = 0 _
                             Select categoryRow

        For Each rootCategory As CV_CategoriesRow In rootCategoryQuery
            ' ORs the bits of every root's permission value together, so a bit set on any root is
            ' set in the result. Roots holding 5 (binary 101) and 3 (binary 011) give 7 (binary
            ' 111).
            permissionValue = rootCategory.PermissionValue Or permissionValue
        Next

        Return permissionValue
    End Function


    <System.Runtime.CompilerServices.Extension()>
    Public Function LoadRecordMainInfo(ByVal datasource As ILibraryDataSource, _
                                     ByVal id As Integer, _
                                     ByVal record As ICvdbRecord) As Boolean
        ' Fills the caller's record in place instead of creating one, and the Boolean result
        ' reports whether a video row with this ID was found.
        Dim recordRowQuery = From r In datasource.RawData.CV_Videos _
                         Where r.ID = id

        Dim recordRow As CV_VideosRow = recordRowQuery.FirstOrDefault()

        ' When no row matches, the record is left exactly as passed in and False is returned.
        ' Callers should test the result before reading the record.
        If recordRow Is Nothing Then
            Return False
        Else
            CvdbReader.LoadCvDbRecordMainInfo(recordRow, record)
            Return True
        End If
    End Function

End Module
