' Shared query helpers that read the cached dictionaries in CvLibraryData and return filtered,
' sorted lists or single records. The discovery functions are called by DiscoveryContent while
' CvLibraryData rebuilds its cache, so they rely on ResourceList already holding the new snapshot.
' The other functions work only on whatever data is cached when they are called. Where Order By is
' used, sorting by title and then ID gives a fixed order even when titles repeat.
Imports FenviNor
Imports ElvaRia.CvControls


''' <summary>
''' Common data access library function for the CvLibrary
''' </summary>
''' <remarks></remarks>
Friend Class CvLibraryDataAccessor

    ''' <summary>
    ''' Retrieve the list of child categories given a categoryId
    ''' </summary>
    ''' <param name="categoryId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetChildCategories(categoryId As Integer) As List(Of CvCategory)
        Dim cats As IEnumerable(Of CvCategory) = Nothing

        ' Keeps the categories whose ParentID equals categoryId. The dictionary is read when the
        ' query is built and is walked only later, when ToList runs.
        cats = From category As CvCategory In CvLibraryData.CategoryList.Values
               Where CvNullCheck(Of CvCategory).NullCheckOR(category, category.ParentID = categoryId)
               Order By category.Title Ascending, category.ID Ascending
               Select category

        If cats Is Nothing Then
            Return New List(Of CvCategory)
        Else
            ' ToList runs the deferred query at this point, so the returned list stays fixed even
            ' if CvLibraryData swaps its dictionaries afterwards.
            Return cats.ToList
        End If

    End Function

    ''' <summary>
    ''' Retrieve the list of records given a type and categoryId
    ''' </summary>
    ''' <param name="categoryId"></param>
    ''' <param name="objectType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetRecordList(categoryId As Integer, objectType As ClkPackage.ObjectType) As List(Of CvdbRecord)
        Dim recordList As IEnumerable(Of CvdbRecord) = Nothing

        ' A record must match both the package type and the category. A record of the right type
        ' in another category is left out.
        recordList = From record As CvdbRecord In CvLibraryData.RecordList.Values
                     Where CvNullCheck(Of CvdbRecord).NullCheckOR(record, record.Package_Type = objectType AndAlso
                                                                          record.CategoryID = categoryId)
                     Order By record.Title Ascending, record.ID Ascending
                     Select record

        If recordList Is Nothing Then
            Return New List(Of CvdbRecord)
        Else
            Return recordList.ToList
        End If
    End Function

    ''' <summary>
    ''' Retrieve the record given an object type and the objectID
    ''' </summary>
    ''' <param name="objectType"></param>
    ''' <param name="chapterId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetRecordByChapterID(ByVal objectType As ClkPackage.ObjectType, ByVal chapterId As Integer) As CvdbRecord
        ' Zero is the "not found" value, and it is kept unless a chapter is found and its RecordID
        ' also exists in RecordList.
        Dim recordID As Integer = 0

        ' Each supported type looks in its own chapter dictionary. Any other object type leaves
        ' recordID at zero, so the function returns Nothing.
        If objectType = ClkPackage.ObjectType.Audio Then
            If CvLibraryData.AudioChapterList.ContainsKey(chapterId) Then
                Dim chapter = CvLibraryData.AudioChapterList(chapterId)
                If CvLibraryData.RecordList.ContainsKey(chapter.RecordID) Then
                    recordID = chapter.RecordID
                End If
            End If
        ElseIf objectType = ClkPackage.ObjectType.Image Then
            If CvLibraryData.ImageFileList.ContainsKey(chapterId) Then
                Dim chapter = CvLibraryData.ImageFileList(chapterId)
                If CvLibraryData.RecordList.ContainsKey(chapter.RecordID) Then
                    recordID = chapter.RecordID
                End If
            End If
        ElseIf objectType = ClkPackage.ObjectType.LearningObject Then
            If CvLibraryData.LearningObjectList.ContainsKey(chapterId) Then
                Dim chapter = CvLibraryData.LearningObjectList(chapterId)
                If CvLibraryData.RecordList.ContainsKey(chapter.RecordID) Then
                    recordID = chapter.RecordID
                End If
            End If
        ElseIf objectType = ClkPackage.ObjectType.Video Then
            If CvLibraryData.VideoChapterList.ContainsKey(chapterId) Then
                Dim chapter = CvLibraryData.VideoChapterList(chapterId)
                If CvLibraryData.RecordList.ContainsKey(chapter.RecordID) Then
                    recordID = chapter.RecordID
                End If
            End If
        End If

        ' For example, Video chapter 12 with RecordID 5 returns record 5 if RecordList has key 5.
        ' If record 5 has been dropped from RecordList, it returns Nothing.
        If recordID > 0 Then
            Return CvLibraryData.RecordList(recordID)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Keeps only records whose SourceUrl exactly matches the fixed address. The match is
    ''' case-sensitive and a trailing slash counts. ToDictionary throws an ArgumentException if two
    ''' records share an ID.
    ''' </summary>
    Public Shared Function GetDiscoveryRecordList(ByVal recordList As Dictionary(Of Integer, CvdbRecord)) As Dictionary(Of Integer, CvdbRecord)
        Dim discoveryList As IEnumerable(Of CvdbRecord) = Nothing
        discoveryList = From record As CvdbRecord In recordList.Values
                        Where record.SourceUrl = "http://home.elvaria.com.au/"
                        Order By record.Title Ascending, record.ID Ascending
                        Select record

        If discoveryList Is Nothing Then
            Return New Dictionary(Of Integer, CvdbRecord)
        Else
            Return discoveryList.ToDictionary(Function(r) r.ID)
        End If

    End Function

    Public Shared Function GetDiscoveryChapterList(ByVal recordList As Dictionary(Of Integer, CvdbRecord)) As Dictionary(Of Integer, ClkPackage.Resource)
        Dim discoveryList As IEnumerable(Of ClkPackage.Resource) = Nothing
        ' Reads CvLibraryData.ResourceList directly, so RefreshCachedData must assign it before
        ' building DiscoveryContent. For example, resource 40 with RecordID 5 and extension
        ' ".html" is kept when record 5 is a discovery record. FilterDiscoveryContent then removes
        ' key 40 from ResourceList.
        discoveryList = From b In (From clkResource In CvLibraryData.ResourceList.Values
                                   Join record As CvdbRecord In recordList.Values
                                   On clkResource.RecordID Equals record.ID
                                   Select clkResource, record)
                        Where b.clkResource.Extension = ".html"
                        Order By b.clkResource.RecordID Ascending, b.clkResource.Number Ascending, b.clkResource.ID Ascending
                        Select b.clkResource

        If discoveryList Is Nothing Then
            Return New Dictionary(Of Integer, ClkPackage.Resource)
        Else
            Return discoveryList.ToDictionary(Function(r As ClkPackage.Resource) r.ID)
        End If
    End Function
End Class
