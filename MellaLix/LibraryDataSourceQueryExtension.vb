' Provides read-only queries over the raw tables exposed by an ILibraryDataSource, as extension
' methods. Category children are filtered from an in-memory dictionary, while records, tags,
' series, lookup strings and single items are read from RawData tables. Rows are then turned into
' domain objects through CvdbReader's loader and Transform helpers. Methods share no state and
' need no call order, and each query runs afresh against RawData on every call.
Imports ElvaRia.Data.Local
Imports FenviNor.ElvaRiaVideo
Imports System.Runtime.CompilerServices
Imports FenviNor

Module LibraryDataSourceQueryExtension


#Region "Category"

    ''' <summary>
    ''' Works only on the supplied categoryList, not on the data source tables. A category matches
    ''' when its Parent object's Id equals categoryId, so root categories (Parent Nothing) are never
    ''' returned. Results are sorted by Title, with ID breaking ties between equal titles so the
    ''' order stays the same from call to call.
    ''' </summary>
    <Extension()> Public Function GetChildCategories(ByVal datasource As ILibraryDataSource, ByVal categoryList As Dictionary(Of Integer, CvCategory), ByVal categoryId As Integer) As List(Of CvCategory)
        Dim query = From category In categoryList.Values _
                    Where category.Parent IsNot Nothing AndAlso category.Parent.Id = categoryId _
                    Order By category.Title, category.ID _
                    Select category
        If query Is Nothing Then
            Return New List(Of CvCategory)
        Else
            Return query.ToList()
        End If
    End Function

#End Region

#Region "Record"
    ''' <summary>
    ''' Returns records of one object type in one category, ordered by title and then ID. Each row
    ''' is loaded into a fresh CvdbRecord, and only records whose loaded ID is above zero are kept.
    ''' For example, rows whose IDs load as 5, 0 and 9 yield two records.
    ''' </summary>
    <Extension()> Public Function GetRecordList(ByVal datasource As ILibraryDataSource, ByVal categoryId As Integer, ByVal objectType As ClkPackage.ObjectType) As List(Of CvdbRecord)
        Dim query = From recordRow In datasource.RawData.CV_Videos _
                    Where recordRow.ObjectTypeID = objectType AndAlso recordRow.CategoryID = categoryId _
                    Order By recordRow.VideoTitle, recordRow.ID _
                    Select recordRow
        Dim list = New List(Of CvdbRecord)()
        For Each recordRow In query
            Dim record = New CvdbRecord()
            CvdbReader.LoadCvDbRecordMainInfo(recordRow, record)
            If record.ID > 0 Then
                list.Add(record)
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' Matches records against every key of categoryList through a join, so a row is included when
    ''' its CategoryID is any key in the dictionary. Dictionary keys are unique, so each row joins
    ''' at most once and is never duplicated. No Order By is applied, and the same ID &gt; 0 filter
    ''' as the other overloads drops records that did not load a positive ID.
    ''' </summary>
    <Extension()> Public Function GetRecordList(ByVal datasource As ILibraryDataSource, ByVal categoryList As Dictionary(Of Integer, CvCategory), ByVal objectType As ClkPackage.ObjectType) As List(Of CvdbRecord)
        Dim query = From recordRow In datasource.RawData.CV_Videos _
                    Where recordRow.ObjectTypeID = objectType _
                    Join categoryID In categoryList.Keys _
                    On recordRow.CategoryID Equals categoryID _
                    Select recordRow
        Dim list = New List(Of CvdbRecord)()
        For Each recordRow In query
            Dim record = New CvdbRecord()
            CvdbReader.LoadCvDbRecordMainInfo(recordRow, record)
            If record.ID > 0 Then
                list.Add(record)
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' Selects by SeriesID alone, ignoring category and object type, sorted by title and then ID.
    ''' </summary>
    <Extension()> Public Function GetRecordList(ByVal datasource As ILibraryDataSource, ByVal seriesId As Integer) As List(Of CvdbRecord)
        Dim query = From recordRow In datasource.RawData.CV_Videos _
                    Where recordRow.SeriesID = seriesId _
                    Order By recordRow.VideoTitle, recordRow.ID _
                    Select recordRow
        Dim list = New List(Of CvdbRecord)()
        For Each recordRow In query
            Dim record = New CvdbRecord()
            CvdbReader.LoadCvDbRecordMainInfo(recordRow, record)
            If record.ID > 0 Then
                list.Add(record)
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' Uses the same join as the category-dictionary GetRecordList but counts raw rows without
    ''' loading them. It skips the ID &gt; 0 filter, so this count can exceed the length of the list
    ''' that overload returns.
    ''' </summary>
    <Extension()> Public Function GetRecordCount(ByVal datasource As ILibraryDataSource, ByVal categoryList As Dictionary(Of Integer, CvCategory), ByVal objectType As ClkPackage.ObjectType) As Integer
        Dim query = From recordRow In datasource.RawData.CV_Videos _
                    Where recordRow.ObjectTypeID = objectType _
                    Join categoryID In categoryList.Keys _
                    On recordRow.CategoryID Equals categoryID _
                    Select recordRow
        If query Is Nothing Then
            Return 0
        Else
            Return query.Count()
        End If
    End Function
#End Region

#Region "Chapter/Episode/File/Tag/Series"
    ''' <summary>
    ''' Looks up by the row ID and returns Nothing when no row matches. Otherwise the row is
    ''' converted through the generic Transform helper, as are the other single-item getters below.
    ''' </summary>
    <Extension()> Public Function GetAudioChapter(ByVal datasource As ILibraryDataSource, ByVal audioID As Integer) As ClkPackage.Audio
        Dim row = datasource.RawData.CV_AudioChapters.FirstOrDefault(Function(r) r.ID = audioID)
        If row IsNot Nothing Then
            Return CvdbReader.TransformAudioChapterInfo(Of ClkPackage.Audio)(row)
        Else
            Return Nothing
        End If

    End Function

    <Extension()> Public Function GetPodcastEpisode(ByVal datasource As ILibraryDataSource, ByVal podcastID As Integer) As ClkPackage.PodcastEpisode
        Dim row = datasource.RawData.CV_PodcastEpisodes.FirstOrDefault(Function(r) r.ID = podcastID)
        If row IsNot Nothing Then
            Return CvdbReader.TransformPodcastEpisodeInfo(Of ClkPackage.PodcastEpisode)(row)
        Else
            Return Nothing
        End If
    End Function

    <Extension()> Public Function GetImageFileInfo(ByVal datasource As ILibraryDataSource, ByVal imageID As Integer) As ClkPackage.Image
        Dim row = datasource.RawData.CV_ImageFiles.FirstOrDefault(Function(r) r.ID = imageID)
        If row IsNot Nothing Then
            Return CvdbReader.TransformImageCollectionInfo(Of ClkPackage.Image)(row)
        Else
            Return Nothing
        End If
    End Function

    <Extension()> Public Function GetResourceInfo(ByVal datasource As ILibraryDataSource, ByVal resourceId As Integer) As ClkPackage.Resource
        Dim row = datasource.RawData.CV_Resources.FirstOrDefault(Function(r) r.ID = resourceId)
        If row IsNot Nothing Then
            Return CvdbReader.TransformResourceInfo(Of ClkPackage.Resource)(row)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Matches on LearningObjectID rather than the row's own ID, taking the first file row for that
    ''' learning object.
    ''' </summary>
    <Extension()> Public Function GetLearningObjectInfo(ByVal datasource As ILibraryDataSource, ByVal recordID As Integer) As ClkPackage.LearningObject
        Dim row = datasource.RawData.CV_LearningObjectFiles.FirstOrDefault(Function(r) r.LearningObjectID = recordID)
        If row IsNot Nothing Then
            Return CvdbReader.TransformLearningObjectInfo(Of ClkPackage.LearningObject)(row)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Sorted by tag title and then ID, and tags for which the transform returns Nothing are left
    ''' out of the list.
    ''' </summary>
    <Extension()> Public Function GetTagList(ByVal datasource As ILibraryDataSource) As List(Of CvTag)
        Dim query = From tagRow In datasource.RawData.CV_Tags _
                    Order By tagRow.TagTitle, tagRow.ID _
                    Select tagRow
        Dim list = New List(Of CvTag)()
        For Each tagRow In query
            Dim tag = CvdbReader.TransformTagInfo(Of CvTag)(tagRow)
            If tag IsNot Nothing Then
                list.Add(tag)
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' Sorted by series title and then ID, and series the transform returns as Nothing are skipped.
    ''' </summary>
    <Extension()> Public Function GetSeriesList(ByVal datasource As ILibraryDataSource) As List(Of CvSeries)
        Dim query = From seriesRow In datasource.RawData.CV_Series _
                    Order By seriesRow.SeriesTitle, seriesRow.ID _
                    Select seriesRow
        Dim list = New List(Of CvSeries)()
        For Each seriesRow In query
            Dim series = CvdbReader.TransformSeriesInfo(Of CvSeries)(seriesRow)
            If series IsNot Nothing Then
                list.Add(series)
            End If
        Next
        Return list
    End Function

    ''' <summary>
    ''' Gives the distinct Producer values across all records, after sorting by that same field. The
    ''' same pattern is used for Publisher, Distributor and Source below.
    ''' </summary>
    <Extension()> Public Function GetProducerList(ByVal datasource As ILibraryDataSource) As List(Of String)
        Dim query = From recordRow In datasource.RawData.CV_Videos _
                        Order By recordRow.Producer _
                        Select recordRow.Producer Distinct
        If query Is Nothing Then
            Return New List(Of String)
        Else
            Return query.ToList()
        End If
    End Function

    <Extension()> Public Function GetPublisherList(ByVal datasource As ILibraryDataSource) As List(Of String)
        Dim query = From recordRow In datasource.RawData.CV_Videos _
                        Order By recordRow.Publisher _
                        Select recordRow.Publisher Distinct
        If query Is Nothing Then
            Return New List(Of String)
        Else
            Return query.ToList()
        End If
    End Function

    <Extension()> Public Function GetDistributorList(ByVal datasource As ILibraryDataSource) As List(Of String)
        Dim query = From recordRow In datasource.RawData.CV_Videos _
                        Order By recordRow.Distributor _
                        Select recordRow.Distributor Distinct
        If query Is Nothing Then
            Return New List(Of String)
        Else
            Return query.ToList()
        End If
    End Function

    <Extension()> Public Function GetSourceList(ByVal datasource As ILibraryDataSource) As List(Of String)
        Dim query = From recordRow In datasource.RawData.CV_Videos _
                        Order By recordRow.Source _
                        Select recordRow.Source Distinct
        If query Is Nothing Then
            Return New List(Of String)
        Else
            Return query.ToList()
        End If
    End Function
#End Region


    ''' <summary>
    ''' Combines the permission values of all top-level categories (ParentID 0) with bitwise Or, so
    ''' a bit is set if any root sets it. For example, roots with values 1 and 4 give 5. With no
    ''' root categories the result stays 0.
    ''' </summary>
    <Extension()> Public Function GetRootCategoryPermissionValue(ByVal datasource As ILibraryDataSource) As Integer
        Dim result As Integer = 0

        Dim query = From categoryRow In datasource.RawData.CV_Categories _
                    Where categoryRow.ParentID = 0 _
                    Select categoryRow

        For Each categoryRow In query
            result = categoryRow.PermissionValue Or result
        Next

        Return result
    End Function
    ''' <summary>
    ''' Fills a record supplied by the caller instead of creating one, and reports whether the row
    ''' was found. When no row has the given id it returns False and leaves record unchanged. Unlike
    ''' GetRecordList, it returns True whatever ID the loaded record ends up with.
    ''' </summary>
    <Extension()> Public Function LoadRecordMainInfo(ByVal datasource As ILibraryDataSource, id As Integer, ByVal record As FenviNor.ICvdbRecord) As Boolean
        Dim recordRow = datasource.RawData.CV_Videos.FirstOrDefault(Function(r) r.ID = id)
        If recordRow Is Nothing Then
            Return False
        Else
            CvdbReader.LoadCvDbRecordMainInfo(recordRow, record)
            Return True
        End If
    End Function

End Module
