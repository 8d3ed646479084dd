' Builds usage-report data from the detail, binary and search requests held in CvRequestData,
' checked against library content in CvLibraryData. All state is shared: a Criteria value (date
' range, user, domain) and three cached filtered request sequences. Criteria must be set before
' any query reads it, and its setter clears the caches. Public methods narrow the cached sequences
' by command type and inner-join them to library tables by record or file ID, so requests for
' unknown content drop out. They then count, group or sort the results into the small info classes
' nested at the end. The client name and domain lists read the raw request data instead and ignore
' Criteria.
Imports FenviNor
Class CvRequestDataAccess

#Region "Property"

    ''' <summary>
    ''' Backing field for Criteria. Only the Criteria setter assigns it, and that setter also clears
    ''' the three caches, so a cached filter is never reused after the criteria change.
    ''' </summary>
    Private Shared filterCriteria As CvReportCriteria
    Public Shared Property Criteria() As CvReportCriteria
        Get
            Return filterCriteria
        End Get
        Set(ByVal value As CvReportCriteria)
            ' Clearing all three caches makes the next GetFiltered call rebuild its query, so the
            ' user and domain steps are chosen again from the new value. Assigning the same object
            ' again still clears them.
            filterCriteria = value
            ' Changing filtering criteria, reset cache
            detailRequestCache = Nothing
            binaryRequestCache = Nothing
            searchRequestCache = Nothing
        End Set
    End Property

#End Region

#Region "Client Request"

    ''' <summary>
    ''' Gathers every non-empty domain from detail, binary and search requests, skipping requests
    ''' with no ClientDetails, then sorts the domains and removes duplicates. It reads CvRequestData
    ''' directly, so the list is not limited by the date, user or domain in Criteria. Example:
    ''' domains B, A, B across the three sources give A, B, each wrapped in a DomainNameInfo.
    ''' </summary>
    Public Shared Function GetClientDomainList() As List(Of DomainNameInfo)
        ' NOTE: Query by different data type (detail, binary & search) will have different
        '       client header properties. It is possible for a user who only search
        '       CV without viewing details or downloading file to start a CV service, 
        '       in which case the client header contain possible domain & user name.
        ' 1. detail
        ' 2. binary
        ' 3. search
        Dim clientList As New List(Of String)

        Dim result As IEnumerable(Of DomainNameInfo) = Nothing

        ' Detail request
        Dim detailResult As IEnumerable(Of String) = _
            From detailRequest As CvDetailRequest _
            In CvRequestData.DetailRequest _
            Where detailRequest.ClientDetails IsNot Nothing AndAlso String.IsNullOrEmpty(detailRequest.ClientDetails.Domain) = False _
            Select detailRequest.ClientDetails.Domain
        clientList.AddRange(detailResult.ToList)

        ' Binary request
        Dim binaryResult As IEnumerable(Of String) = _
            From binaryRequest As CvBinaryRequest _
            In CvRequestData.BinaryRequest _
            Where binaryRequest.ClientDetails IsNot Nothing AndAlso String.IsNullOrEmpty(binaryRequest.ClientDetails.Domain) = False _
            Select binaryRequest.ClientDetails.Domain
        clientList.AddRange(binaryResult.ToList)

        ' Search request
        Dim searchResult As IEnumerable(Of String) = _
            From searchRequest As CvSearchRequest _
            In CvRequestData.SearchRequest _
            Where searchRequest.ClientDetails IsNot Nothing AndAlso String.IsNullOrEmpty(searchRequest.ClientDetails.Domain) = False _
            Select searchRequest.ClientDetails.Domain
        clientList.AddRange(searchResult.ToList)

        ' Sorting happens before Distinct, and duplicates are compared with default string
        ' equality, so domains that differ only in case remain separate entries. An empty request
        ' store gives an empty list.
        result = _
            From clientDomain As String _
            In clientList.OrderBy(Function(clientDomain As String) clientDomain).Distinct _
            Select New DomainNameInfo With {.Name = clientDomain}

        If result Is Nothing Then
            Return New List(Of DomainNameInfo)
        End If
        Return result.ToList

    End Function

    ''' <summary>
    ''' Collects the User value of every request's ClientDetails from all three request kinds,
    ''' keeping empty or missing user values as they are. It then sorts and de-duplicates them into
    ''' ClientNameInfo items. Like the domain list, it ignores Criteria. ClientNameInfo splits each
    ''' value at a backslash, so a stored user of the form domain\name exposes both parts.
    ''' </summary>
    Public Shared Function GetClientNameList() As List(Of ClientNameInfo)
        ' NOTE: Query by different data type (detail, binary & search) will have different
        '       client header properties. It is possible for a user who only search
        '       CV without viewing details or downloading file to start a CV service, 
        '       in which case the client header contain possible domain & user name.
        ' 1. detail
        ' 2. binary
        ' 3. search
        Dim clientNameList As New List(Of String)

        Dim result As IEnumerable(Of ClientNameInfo) = Nothing

        ' Detail request
        Dim detailResult As IEnumerable(Of CvClientDetails) = _
            From detailRequest As CvDetailRequest _
            In CvRequestData.DetailRequest _
            Where detailRequest.ClientDetails IsNot Nothing _
            Select detailRequest.ClientDetails
        AddClientNameToList(detailResult, clientNameList)

        ' Binary request
        Dim binaryResult As IEnumerable(Of CvClientDetails) = _
            From binaryRequest As CvBinaryRequest _
            In CvRequestData.BinaryRequest _
            Where binaryRequest.ClientDetails IsNot Nothing _
            Select binaryRequest.ClientDetails
        AddClientNameToList(binaryResult, clientNameList)

        ' Search request
        Dim searchResult As IEnumerable(Of CvClientDetails) = _
            From searchRequest As CvSearchRequest _
            In CvRequestData.SearchRequest _
            Where searchRequest.ClientDetails IsNot Nothing _
            Select searchRequest.ClientDetails
        AddClientNameToList(searchResult, clientNameList)

        result = _
            From clientName As String _
            In clientNameList.OrderBy(Function(clientName As String) clientName).Distinct _
            Select New ClientNameInfo With {.FullName = clientName}

        If result Is Nothing Then
            Return New List(Of ClientNameInfo)
        End If
        Return result.ToList

    End Function

    ''' <summary>
    ''' Appends one entry per ClientDetails in sequence order, so a user seen in several requests is
    ''' added several times; the caller's Distinct removes the repeats. The passed list is changed
    ''' in place, which is how the three calls above build up one list.
    ''' </summary>
    Private Shared Sub AddClientNameToList(ByVal result As IEnumerable(Of CvClientDetails), ByVal clientNameList As List(Of String))
        For Each clientDetails In result
            Dim userName As String = Nothing
            userName = clientDetails.User
            clientNameList.Add(userName)
        Next
    End Sub


#End Region

#Region "Detail Request"

    ' Get list of all {RecordId, Detail Request}
    ' Filtered by PackageType {Audio, Image, Learning Object, Video, Lesson}
    ' {RecordId, Detail Request}
    ' {1, Detail Request}
    ' {1, Detail Request}
    ' {2, Detail Request}
    Public Shared Function GetRecordRequestList( _
        ByVal requestType As DetailRequests) As List(Of FenviNor.CvdbRecord)

        ' Returns the library records that had a detail request of requestType within Criteria and
        ' also at least one matching file download, sorted by title and then ID. Request types
        ' other than Audio, ImageCollection, LearningObject and Video give an empty list, because
        ' GetDetailRequestWithBinaryRequest builds no chapter set for them.
        Dim recordResult As IEnumerable(Of FenviNor.CvdbRecord) = Nothing

        Dim filteredResult As IEnumerable(Of CvDetailRequest) = _
            GetFilteredDetailRequest(requestType)

        Dim validResult As IEnumerable(Of CvDetailRequest) = Nothing

        ' Start query !!!

        ' Since few records may not in db but requests are there.
        ' because view progress is not through detail view and chapter view
        ' There is no way to know the resource information from just progress request and
        ' request info does not contain recordId.
        validResult = _
            From detailRequest In filteredResult Join recordId As Integer In CvLibraryData.RecordList.Keys _
            On detailRequest.RecordID Equals recordId _
            Select detailRequest

        ' The inner join against RecordList keys drops requests whose RecordID is not a library
        ' record, and Distinct then leaves each record ID once. Example: requests for IDs 1, 1, 2
        ' and 9, with 9 absent from the library, give 1, 2.
        Dim recordIdResult As IEnumerable(Of Integer) = Nothing
        recordIdResult = _
            From detailRequest In validResult _
            Select detailRequest.RecordID _
            Distinct

        ' Get detail request with binary request side by side
        ' For example, PackageType = Video,
        ' IEnum(Of {detailrequest, Video}, {detailrequest, Resource}, ...)

        recordResult = GetDetailRequestWithBinaryRequest(requestType, recordIdResult)

        If recordResult Is Nothing Then
            Return New List(Of FenviNor.CvdbRecord)
        End If
        Return recordResult.ToList

    End Function


    ''' <summary>
    ''' Returns lesson detail requests within Criteria whose RecordID is a key of LessonList, one
    ''' entry per request, so repeats stay. GetLastLessonRequestInfo relies on this join so that its
    ''' LessonList lookup always finds the ID.
    ''' </summary>
    Public Shared Function GetLessonDetailRequestList() As List(Of CvDetailRequest)

        Dim result As IEnumerable(Of CvDetailRequest) = Nothing
        Dim filteredResult As IEnumerable(Of CvDetailRequest) = _
            GetFilteredDetailRequest(DetailRequests.Lesson)

        ' Start query !!!

        ' Get Detail Request that exist in Lesson table
        result = _
            From detailRequest In filteredResult Join lessonId As Integer In CvLibraryData.LessonList.Keys _
            On detailRequest.RecordID Equals lessonId _
            Select detailRequest

        If result Is Nothing Then
            Return New List(Of CvDetailRequest)
        End If
        Return result.ToList

    End Function

    ''' <summary>
    ''' Pairs each record from GetRecordRequestList with that record's downloaded chapters and their
    ''' download counts. The counts come from the binary request kind bound to requestType. For
    ''' Video, that list also holds discovery-library resource chapters, which
    ''' GetAttachedFileRequest merges in. Types without a binding, such as Lesson, get an empty
    ''' chapter source and also no records.
    ''' </summary>
    Public Shared Function GetRecordRequestInfoList( _
        ByVal requestType As DetailRequests) As List(Of RecordRequestInfo)

        Dim attachedList As List(Of AttachedFileRequestInfo) = Nothing

        ' Get all record accessed

        ' Get all chapter accessed for since the reason
        ' when user view progress, new request will be sent by client.
        ' Therefore, the chapter list in progress request is useless.
        ' However, if user view detail but did not view any chapter.
        ' IEnum({RecordId, Nothing})
        ' Therefore a separate chapter list is required.

        If requestType = DetailRequests.Audio Then
            ' Binding table between Detail & Binary : AudioChapter
            attachedList = GetAttachedFileRequest(BinaryRequests.AudioChapter)
        ElseIf requestType = DetailRequests.ImageCollection Then
            ' Binding table between Detail & Binary : ImageFile
            attachedList = GetAttachedFileRequest(BinaryRequests.ImageFile)
        ElseIf requestType = DetailRequests.LearningObject Then
            ' Binding table between Detail & Binary : LearningObjectFile
            attachedList = GetAttachedFileRequest(BinaryRequests.LearningObjectFile)
        ElseIf requestType = DetailRequests.Video Then
            ' Binding table between Detail & Binary : VideoChapter & Resource
            attachedList = GetAttachedFileRequest(BinaryRequests.VideoChapter)
        Else
            ' Any other request type lands here; an empty list keeps the per-record chapter filter
            ' below working.
            attachedList = New List(Of AttachedFileRequestInfo)
        End If

        ' NOTE:
        ' IEnum({RecordId, Nothing})
        ' IEnum({RecordId, AttachedFile})
        ' Get record accessed by request type
        Dim requestRecordList As List(Of FenviNor.CvdbRecord) = _
            GetRecordRequestList(requestType)
        ' IEnum({CvdbRecord, Nothing})
        Dim result As New List(Of RecordRequestInfo)

        For Each requestRecord In requestRecordList

            ' Chapters are matched by their own RecordID and ordered by chapter ID. Entries
            ' without an AttachedFile are skipped before RecordID is read. Example: an
            ' attachedList holding chapters 12 and 10 of record 5 and chapter 30 of record 6 gives
            ' record 5 the list 10, 12.
            Dim recordId As Integer = requestRecord.ID
            Dim attachedFileList As List(Of AttachedFileRequestInfo)

            ' *************
            ' Get chapter for current record accessed using linq
            ' *************
            Dim filterChapterResult As IEnumerable(Of AttachedFileRequestInfo) = _
                From attachedRequestInfo As AttachedFileRequestInfo _
                In attachedList.Where( _
                    Function(fileRequestInfo As AttachedFileRequestInfo) _
                    fileRequestInfo.AttachedFile IsNot Nothing AndAlso _
                    fileRequestInfo.AttachedFile.RecordID = recordId) _
                .OrderBy(Function(fileRequestInfo As AttachedFileRequestInfo) fileRequestInfo.AttachedFile.ID) _
                Select attachedRequestInfo

            If filterChapterResult Is Nothing Then
                attachedFileList = New List(Of AttachedFileRequestInfo)
            Else
                attachedFileList = filterChapterResult.ToList
            End If

            result.Add(New RecordRequestInfo With {.Record = requestRecord, .ChapterList = attachedFileList})
        Next

        Return result

    End Function

    ''' <summary>
    ''' Returns the newest lesson detail request together with its lesson, or Nothing when no lesson
    ''' request passes Criteria. The LessonList lookup uses an ID that GetLessonDetailRequestList
    ''' has already joined against LessonList keys.
    ''' </summary>
    Public Shared Function GetLastLessonRequestInfo() As LessonDetailRequestInfo
        Dim result As LessonDetailRequestInfo = Nothing
        Dim lastRequest As CvDetailRequest = GetLastLessonRequest()
        If lastRequest IsNot Nothing Then
            result = New LessonDetailRequestInfo With {.Lesson = CvLibraryData.LessonList.Item(lastRequest.RecordID), .RequestInfo = lastRequest}
        End If
        Return result
    End Function
#Region "Cache filtered result"

    ''' <summary>
    ''' Caches the Criteria-filtered detail requests as a deferred query rather than a list, so each
    ''' enumeration re-reads CvRequestData and Criteria. Whether the user and domain steps are
    ''' included is fixed when the query is built. Nothing means the query is not built yet; the
    ''' Criteria setter resets it.
    ''' </summary>
    Private Shared detailRequestCache As IEnumerable(Of CvDetailRequest)
    Private Shared Function GetFilteredDetailRequest() As IEnumerable(Of CvDetailRequest)
        If detailRequestCache IsNot Nothing Then
            Return detailRequestCache
        End If

        ' The date step keeps requests with DateFrom <= RequestDate <= DateTo, inclusive at both
        ' ends, written as two negated comparisons. Reading Criteria here requires the property to
        ' have been set first.
        Dim result As IEnumerable(Of CvDetailRequest) = Nothing

        ' Filter request by Date range
        Dim dateFilteredRequest As IEnumerable(Of CvDetailRequest) = _
            From detailRequest As CvDetailRequest In CvRequestData.DetailRequest _
            Where Not detailRequest.RequestDate < Criteria.DateFrom AndAlso _
                  Not detailRequest.RequestDate > Criteria.DateTo _
            Select detailRequest

        ' Filter request by UserName
        Dim userFilteredRequest As IEnumerable(Of CvDetailRequest) = Nothing
        ' The user step applies only when UserName is non-empty and is not the ALL USERS sentinel,
        ' compared ignoring case; otherwise every user passes. Requests without ClientDetails are
        ' dropped only when this step applies.
        If Not String.IsNullOrEmpty(Criteria.UserName) AndAlso _
           String.Compare(Criteria.UserName, "ALL USERS", True) <> 0 Then
            userFilteredRequest = _
                From detailRequest As CvDetailRequest In dateFilteredRequest _
                Where detailRequest.ClientDetails IsNot Nothing AndAlso _
                      detailRequest.ClientDetails.User = Criteria.UserName _
                Select detailRequest
        Else
            userFilteredRequest = dateFilteredRequest
        End If

        ' Filter request by domain
        Dim domainFilteredRequest As IEnumerable(Of CvDetailRequest) = Nothing
        ' The domain step follows the same rule with the ALL DOMAINS sentinel and runs on the
        ' user-filtered sequence, so the two filters combine with AND. Example: user ann and
        ' domain CORP keep only requests carrying both.
        If Not String.IsNullOrEmpty(Criteria.Domain) AndAlso _
           String.Compare(Criteria.Domain, "ALL DOMAINS", True) <> 0 Then
            domainFilteredRequest = _
                From detailRequest As CvDetailRequest In userFilteredRequest _
                Where detailRequest.ClientDetails IsNot Nothing AndAlso _
                    detailRequest.ClientDetails.Domain = Criteria.Domain _
                Select detailRequest
        Else
            domainFilteredRequest = userFilteredRequest
        End If

        ' Get final file request
        result = domainFilteredRequest

        detailRequestCache = result
        Return result
    End Function

    ''' <summary>
    ''' Narrows the cached filtered detail requests to those whose Command equals requestType. The
    ''' result is neither cached nor materialized, so a caller that enumerates it twice runs the
    ''' filter twice.
    ''' </summary>
    Private Shared Function GetFilteredDetailRequest( _
        ByVal requestType As DetailRequests) As IEnumerable(Of CvDetailRequest)


        Dim result As IEnumerable(Of CvDetailRequest) = Nothing

        Dim requestTypeFilteredResult As IEnumerable(Of CvDetailRequest) = _
            From detailRequest In GetFilteredDetailRequest() _
            Where detailRequest.Command = requestType _
            Select detailRequest


        ' Final result
        result = requestTypeFilteredResult

        Return result
    End Function

    ''' <summary>
    ''' Keeps only the record IDs that own at least one chapter downloaded within Criteria, and
    ''' returns their records ordered by title and ID. It first builds the set of downloaded library
    ''' chapters for the file kind tied to requestType, then group-joins record IDs to that set by
    ''' chapter RecordID. For any other request type it returns Nothing, which callers turn into an
    ''' empty list.
    ''' </summary>
    Private Shared Function GetDetailRequestWithBinaryRequest(ByVal requestType As DetailRequests, ByVal recordIdResult As IEnumerable(Of Integer)) As IEnumerable(Of FenviNor.CvdbRecord)

        Dim recordResult As IEnumerable(Of FenviNor.CvdbRecord) = Nothing

        Dim structureResult As IEnumerable(Of FenviNor.ICvdbChapter) = Nothing

        Dim filteredResult As IEnumerable(Of CvBinaryRequest)

        ' Start query !!!

        ' Get filtered binary request
        filteredResult = GetFilteredBinaryRequest()

        If requestType = DetailRequests.Audio Then
            ' A file downloaded several times may show up more than once, which does no harm
            ' because the group join below only tests Count > 0.
            structureResult = _
                From binaryDataRequest In filteredResult _
                Where binaryDataRequest.Command = BinaryRequests.AudioChapter AndAlso binaryDataRequest.BinaryFile IsNot Nothing _
                Join clkAudio In CvLibraryData.AudioChapterList.Values _
                On binaryDataRequest.BinaryFile.ID Equals clkAudio.ID _
                Distinct _
                Select clkAudio

        ElseIf requestType = DetailRequests.ImageCollection Then
            ' Same pattern as audio: matching command and a non-null BinaryFile, joined to
            ' ImageFileList values by the file's ID read through AttachedFile.
            structureResult = _
                From binaryDataRequest In filteredResult _
                Where binaryDataRequest.Command = BinaryRequests.ImageFile AndAlso binaryDataRequest.BinaryFile IsNot Nothing _
                Join clkImage In CvLibraryData.ImageFileList.Values _
                On binaryDataRequest.BinaryFile.ID Equals DirectCast(clkImage, FenviNor.ClkPackage.AttachedFile).ID _
                Distinct _
                Select clkImage

        ElseIf requestType = DetailRequests.LearningObject Then
            structureResult = _
                From binaryDataRequest In filteredResult _
                Where binaryDataRequest.Command = BinaryRequests.LearningObjectFile AndAlso binaryDataRequest.BinaryFile IsNot Nothing _
                Join clkLo In CvLibraryData.LearningObjectList.Values _
                On binaryDataRequest.BinaryFile.ID Equals DirectCast(clkLo, FenviNor.ClkPackage.AttachedFile).ID _
                Distinct _
                Select clkLo

        ElseIf requestType = DetailRequests.Video Then
            ' Video records draw on two chapter sources: video chapters downloaded through
            ' VideoChapter requests, and discovery-library resource chapters downloaded through
            ' ResourceFile requests. The two are concatenated below.
            Dim vodResult As IEnumerable(Of FenviNor.ICvdbChapter) = Nothing
            vodResult = _
                From binaryDataRequest In filteredResult _
                Where binaryDataRequest.Command = BinaryRequests.VideoChapter AndAlso binaryDataRequest.BinaryFile IsNot Nothing _
                Join clkChapter In CvLibraryData.VideoChapterList.Values _
                On binaryDataRequest.BinaryFile.ID Equals DirectCast(clkChapter, FenviNor.ClkPackage.AttachedFile).ID _
                Distinct _
                Select clkChapter

            Dim worksheetResult As IEnumerable(Of FenviNor.ICvdbChapter) = Nothing
            worksheetResult = _
                From binaryDataRequest In filteredResult _
                Where binaryDataRequest.Command = BinaryRequests.ResourceFile AndAlso binaryDataRequest.BinaryFile IsNot Nothing _
                Join clkResource In CvLibraryData.DiscoveryLibrary.ChapterList.Values _
                On binaryDataRequest.BinaryFile.ID Equals DirectCast(clkResource, FenviNor.ClkPackage.AttachedFile).ID _
                Distinct _
                Select clkResource

            ' The two chapter sets are concatenated without de-duplication, which makes no
            ' difference because the next step only tests Count > 0.
            If worksheetResult IsNot Nothing Then
                Dim chapterList As List(Of FenviNor.ICvdbChapter) = _
                    vodResult.ToList
                chapterList.AddRange(worksheetResult.ToList)
                structureResult = chapterList
            Else
                structureResult = vodResult
            End If

        End If

        ' Final result
        If structureResult IsNot Nothing Then
            ' The group join counts chapters per record ID and keeps IDs with at least one; the
            ' second join then fetches the record from RecordList. Example: IDs 1 and 2, where
            ' only chapters of record 1 were downloaded, give record 1 alone. Ordering by title
            ' and then ID keeps records with equal titles in a fixed order.
            recordResult = _
                From recordId In recordIdResult _
                Group Join clkAttached In structureResult _
                On recordId Equals clkAttached.RecordID Into Count() _
                Where Count > 0 _
                Join record In CvLibraryData.RecordList.Values _
                On recordId Equals record.ID _
                Order By record.Title, record.ID _
                Select record

        End If

        Return recordResult
    End Function

    ''' <summary>
    ''' Picks the newest lesson request by RequestDate, then RequestTime, then the higher ID.
    ''' Example: two requests with the same date and time and IDs 7 and 9 give 9. FirstOrDefault
    ''' returns Nothing when there are no lesson requests.
    ''' </summary>
    Private Shared Function GetLastLessonRequest() As CvDetailRequest

        Dim result As IEnumerable(Of CvDetailRequest) = Nothing

        result = _
            From detailRequest In GetLessonDetailRequestList() _
            Order By detailRequest.RequestDate.Ticks Descending, detailRequest.RequestTime.Ticks Descending, detailRequest.ID Descending _
            Select detailRequest

        If result Is Nothing Then
            Return Nothing
        End If

        Return result.FirstOrDefault

    End Function

#End Region

#End Region

#Region "Binary Request"

    ''' <summary>
    ''' Returns Criteria-filtered download requests of requestType whose file ID is a key of the
    ''' library table for that kind, one entry per download. The joins can read BinaryFile.ID
    ''' because GetFilteredBinaryRequest has already dropped requests without a BinaryFile. Other
    ''' request types leave result as Nothing and give an empty list.
    ''' </summary>
    Public Shared Function GetBinaryRequest( _
        ByVal requestType As BinaryRequests) As List(Of CvBinaryRequest)

        Dim result As IEnumerable(Of CvBinaryRequest) = Nothing
        Dim filteredResult As IEnumerable(Of CvBinaryRequest) = _
            GetFilteredBinaryRequest()

        ' Start query !!!

        Dim filterTypeResult As IEnumerable(Of CvBinaryRequest) = _
            From binaryRequest In filteredResult _
            Where binaryRequest.Command = requestType _
            Select binaryRequest

        ' Get Detail Request that exist in supported table
        If requestType = BinaryRequests.AudioChapter Then
            result = _
                From binaryRequest In filterTypeResult _
                Join dataId In CvLibraryData.AudioChapterList.Keys _
                On binaryRequest.BinaryFile.ID Equals dataId _
                Select binaryRequest

        ElseIf requestType = BinaryRequests.ImageFile Then
            result = _
                From binaryRequest In filterTypeResult _
                Join dataId In CvLibraryData.ImageFileList.Keys _
                On binaryRequest.BinaryFile.ID Equals dataId _
                Select binaryRequest

        ElseIf requestType = BinaryRequests.LearningObjectFile Then
            result = _
                From binaryRequest In filterTypeResult _
                Join dataId In CvLibraryData.LearningObjectList.Keys _
                On binaryRequest.BinaryFile.ID Equals dataId _
                Select binaryRequest

        ElseIf requestType = BinaryRequests.VideoChapter Then
            result = _
                From binaryRequest In filterTypeResult _
                Join dataId In CvLibraryData.VideoChapterList.Keys _
                On binaryRequest.BinaryFile.ID Equals dataId _
                Select binaryRequest

        ElseIf requestType = BinaryRequests.ResourceFile Then
            ' ResourceFile requests are matched to ResourceList here, while
            ' GetDiscoveryBinaryRequest matches the same command to the discovery library's
            ' chapter list instead.
            result = _
                From binaryRequest In filterTypeResult _
                Join dataId In CvLibraryData.ResourceList.Keys _
                On binaryRequest.BinaryFile.ID Equals dataId _
                Select binaryRequest
        End If

        If result Is Nothing Then
            Return New List(Of CvBinaryRequest)
        End If
        Return result.ToList

    End Function

    ' Discovery binary request is a different case
    Public Shared Function GetDiscoveryBinaryRequest() As List(Of CvBinaryRequest)

        ' Returns downloads of discovery-library resource chapters: ResourceFile requests within
        ' Criteria whose file ID is a key of DiscoveryLibrary.ChapterList. GetAttachedFileRequest
        ' uses it to add worksheet counts to the video chapter list.
        Dim result As IEnumerable(Of CvBinaryRequest) = Nothing
        Dim filteredResult As IEnumerable(Of CvBinaryRequest) = _
            GetFilteredBinaryRequest()


        Dim typeResult As IEnumerable(Of CvBinaryRequest) = _
            From binaryRequest In filteredResult _
            Where binaryRequest.Command = BinaryRequests.ResourceFile _
            Select binaryRequest


        ' Get Detail Binary Request that exist in supported table
        result = _
            From binaryRequest In typeResult _
            Join dataId In CvLibraryData.DiscoveryLibrary.ChapterList.Keys _
            On binaryRequest.BinaryFile.ID Equals dataId _
            Select binaryRequest

        If result Is Nothing Then
            Return New List(Of CvBinaryRequest)
        End If
        Return result.ToList
    End Function

    ' IEnum(Of BinaryRequestInfo)
    Public Shared Function GetAttachedFileRequest( _
        ByVal requestType As BinaryRequests) As List(Of AttachedFileRequestInfo)

        ' Counts downloads per library chapter for requestType and keeps chapters downloaded at
        ' least once. Each branch walks the library table and group-joins the requests from
        ' GetBinaryRequest by file ID, so AccessCount is the number of download requests for that
        ' chapter within Criteria. Example: chapter 12 fetched three times gives AccessCount 3;
        ' chapters never fetched are absent.
        Dim result As IEnumerable(Of AttachedFileRequestInfo) = Nothing
        Dim recordResult As List(Of ICvdbChapter)

        Dim binaryRequestList As List(Of CvBinaryRequest) = GetBinaryRequest(requestType)

        recordResult = Nothing
        If requestType = BinaryRequests.AudioChapter Then
            result = _
                From clkAudio In CvLibraryData.AudioChapterList.Values _
                Group Join binaryRequest In binaryRequestList _
                On DirectCast(clkAudio, FenviNor.ClkPackage.AttachedFile).ID Equals binaryRequest.BinaryFile.ID Into Count() _
                Where Count > 0 _
                Select New AttachedFileRequestInfo With {.AttachedFile = clkAudio, .AccessCount = Count}

        ElseIf requestType = BinaryRequests.ImageFile Then
            result = _
                From clkImage In CvLibraryData.ImageFileList.Values _
                Group Join binaryRequest In binaryRequestList _
                On DirectCast(clkImage, FenviNor.ClkPackage.AttachedFile).ID Equals binaryRequest.BinaryFile.ID Into Count() _
                Where Count > 0 _
                Select New AttachedFileRequestInfo With {.AttachedFile = clkImage, .AccessCount = Count}

        ElseIf requestType = BinaryRequests.LearningObjectFile Then
            result = _
                From clkLo In CvLibraryData.LearningObjectList.Values _
                Group Join binaryRequest In binaryRequestList _
                On DirectCast(clkLo, FenviNor.ClkPackage.AttachedFile).ID Equals binaryRequest.BinaryFile.ID Into Count() _
                Where Count > 0 _
                Select New AttachedFileRequestInfo With {.AttachedFile = clkLo, .AccessCount = Count}

        ElseIf requestType = BinaryRequests.VideoChapter Then
            ' For video, discovery-library resource chapters counted from
            ' GetDiscoveryBinaryRequest are appended after the video chapters in one list.
            Dim discoveryRequestList As List(Of CvBinaryRequest)
            Dim vodResult As IEnumerable(Of AttachedFileRequestInfo) = _
                From clkChapter In CvLibraryData.VideoChapterList.Values _
                Group Join binaryRequest In binaryRequestList _
                On DirectCast(clkChapter, FenviNor.ClkPackage.AttachedFile).ID Equals binaryRequest.BinaryFile.ID Into Count() _
                Where Count > 0 _
                Select New AttachedFileRequestInfo With {.AttachedFile = clkChapter, .AccessCount = Count}

            discoveryRequestList = GetDiscoveryBinaryRequest()
            Dim worksheetResult As IEnumerable(Of AttachedFileRequestInfo) = _
                From clkResource In CvLibraryData.DiscoveryLibrary.ChapterList.Values _
                Group Join binaryRequest In discoveryRequestList _
                On DirectCast(clkResource, FenviNor.ClkPackage.AttachedFile).ID Equals binaryRequest.BinaryFile.ID Into Count() _
                Where Count > 0 _
                Select New AttachedFileRequestInfo With {.AttachedFile = clkResource, .AccessCount = Count}

            If worksheetResult IsNot Nothing Then
                Dim chapterList As List(Of AttachedFileRequestInfo) = _
                    vodResult.ToList
                chapterList.AddRange(worksheetResult.ToList)
                result = chapterList
            Else
                result = vodResult
            End If
        End If

        ' Request types without a branch, including ResourceFile on its own, fall through with
        ' result as Nothing and give an empty list.
        If result Is Nothing Then
            Return New List(Of AttachedFileRequestInfo)
        Else
            Return result.ToList
        End If

    End Function

    ''' <summary>
    ''' Finds the newest download across audio, image, learning-object, video and worksheet files
    ''' and pairs it with its record. The latest request of each kind is found separately. Its file
    ''' is looked up in the library table that GetBinaryRequest already joined against, and the
    ''' record comes from the file's RecordID. Returns Nothing when no kind has a download.
    ''' </summary>
    Public Shared Function GetLastRecordBinaryRequestInfo() As RecordBinaryRequestInfo

        Dim lastBinaryRequest As CvBinaryRequest = Nothing
        Dim attachedFile As FenviNor.ClkPackage.AttachedFile
        Dim result As RecordBinaryRequestInfo = Nothing
        Dim resultList As New List(Of RecordBinaryRequestInfo)

        ' Audio
        lastBinaryRequest = GetLastBinaryRequest(BinaryRequests.AudioChapter)
        ' The chapter lookup finds its key because GetBinaryRequest kept only file IDs that are
        ' keys of AudioChapterList. The record lookup depends on the chapter's RecordID being a
        ' key of RecordList.
        If lastBinaryRequest IsNot Nothing Then
            Dim clkAudio As FenviNor.ClkPackage.Audio = _
                CvLibraryData.AudioChapterList.Item(lastBinaryRequest.BinaryFile.ID)
            ' Cast to attached file
            attachedFile = clkAudio
            Dim audioResult As RecordBinaryRequestInfo = New RecordBinaryRequestInfo _
            With {.RequestInfo = lastBinaryRequest, _
                  .Record = CvLibraryData.RecordList.Item(attachedFile.RecordID)}
            resultList.Add(audioResult)
        End If

        ' Image
        lastBinaryRequest = GetLastBinaryRequest(BinaryRequests.ImageFile)
        If lastBinaryRequest IsNot Nothing Then
            Dim clkImage As FenviNor.ClkPackage.Image = _
                CvLibraryData.ImageFileList.Item(lastBinaryRequest.BinaryFile.ID)
            ' Cast to attached file
            attachedFile = clkImage
            Dim imageResult As RecordBinaryRequestInfo = New RecordBinaryRequestInfo _
            With {.RequestInfo = lastBinaryRequest, _
                  .Record = CvLibraryData.RecordList.Item(attachedFile.RecordID)}
            resultList.Add(imageResult)
        End If

        ' Learning Object
        lastBinaryRequest = GetLastBinaryRequest(BinaryRequests.LearningObjectFile)
        If lastBinaryRequest IsNot Nothing Then
            Dim clkLo As FenviNor.ClkPackage.LearningObject = _
                CvLibraryData.LearningObjectList.Item(lastBinaryRequest.BinaryFile.ID)
            ' Cast to attached file
            attachedFile = clkLo
            Dim loResult As RecordBinaryRequestInfo = New RecordBinaryRequestInfo _
            With {.RequestInfo = lastBinaryRequest, _
                  .Record = CvLibraryData.RecordList.Item(attachedFile.RecordID)}
            resultList.Add(loResult)
        End If


        ' VOD
        lastBinaryRequest = GetLastBinaryRequest(BinaryRequests.VideoChapter)
        If lastBinaryRequest IsNot Nothing Then
            Dim clkChapter As FenviNor.ClkPackage.Chapter = _
                CvLibraryData.VideoChapterList.Item(lastBinaryRequest.BinaryFile.ID)
            ' Cast to attached file
            attachedFile = clkChapter
            Dim vodResult As RecordBinaryRequestInfo = New RecordBinaryRequestInfo _
            With {.RequestInfo = lastBinaryRequest, _
                  .Record = CvLibraryData.RecordList.Item(attachedFile.RecordID)}
            resultList.Add(vodResult)
        End If

        ' Worksheet
        lastBinaryRequest = GetLastDiscoveryRequest()
        If lastBinaryRequest IsNot Nothing Then
            Dim clkResource As FenviNor.ClkPackage.Resource = _
                CvLibraryData.DiscoveryLibrary.ChapterList.Item(lastBinaryRequest.BinaryFile.ID)
            ' Cast to attached file
            attachedFile = clkResource
            ' Worksheet records are looked up in the discovery library's RecordList, unlike the
            ' other kinds, which use CvLibraryData.RecordList.
            Dim worksheetResult As RecordBinaryRequestInfo = New RecordBinaryRequestInfo _
            With {.RequestInfo = lastBinaryRequest, _
                  .Record = CvLibraryData.DiscoveryLibrary.RecordList.Item(attachedFile.RecordID)}
            resultList.Add(worksheetResult)
        End If


        ' Get result from all different type request
        result = _
            (From binaryInfo In resultList Order By (binaryInfo.RequestInfo.RequestDate.Ticks + binaryInfo.RequestInfo.RequestTime.Ticks) Descending).FirstOrDefault

        ' result holds the entry with the largest sum of RequestDate and RequestTime ticks. On
        ' equal sums the stable sort keeps list order, so audio beats image, image beats learning
        ' object, and so on. Only one request per kind competes, each already chosen by date, time
        ' and ID.
        Return result
    End Function

    ''' <summary>
    ''' Lists the downloads of one record's files within Criteria, grouped by domain and user. The
    ''' record's Package_Type decides which chapter table and request command apply. A Video record
    ''' present in the discovery library uses resource chapters and ResourceFile requests instead of
    ''' video chapters. recordId must be a key of RecordList for the first lookup.
    ''' </summary>
    Public Shared Function GetRecordBinaryRequestGroupByUser( _
        ByVal recordId As Integer) As IEnumerable(Of UserBinaryRequestInfo)

        Dim targetRecord As CvdbRecord = CvLibraryData.RecordList.Item(recordId)
        Dim supportRequest As BinaryRequests = Nothing
        Dim recordResult As IEnumerable(Of ICvdbChapter) = Nothing

        ' should always contain at least one structure and records must have one 
        ' package type so it should never fail
        If targetRecord.Package_Type = FenviNor.ClkPackage.ObjectType.Audio Then
            supportRequest = BinaryRequests.AudioChapter
            recordResult = _
                From clkAudio As FenviNor.ClkPackage.Audio In CvLibraryData.AudioChapterList.Values _
                Where DirectCast(clkAudio, FenviNor.ClkPackage.AttachedFile).RecordID = targetRecord.ID _
                Select clkAudio

        ElseIf targetRecord.Package_Type = FenviNor.ClkPackage.ObjectType.Image Then
            supportRequest = BinaryRequests.ImageFile
            recordResult = _
                From clkImage As FenviNor.ClkPackage.Image In CvLibraryData.ImageFileList.Values _
                Where DirectCast(clkImage, FenviNor.ClkPackage.AttachedFile).RecordID = targetRecord.ID _
                Select clkImage

        ElseIf targetRecord.Package_Type = FenviNor.ClkPackage.ObjectType.LearningObject Then
            supportRequest = BinaryRequests.LearningObjectFile
            recordResult = _
                From clkLo As FenviNor.ClkPackage.LearningObject In CvLibraryData.LearningObjectList.Values _
                Where DirectCast(clkLo, FenviNor.ClkPackage.AttachedFile).RecordID = targetRecord.ID _
                Select clkLo

        ElseIf targetRecord.Package_Type = FenviNor.ClkPackage.ObjectType.Video Then
            If CvLibraryData.DiscoveryLibrary.RecordList.ContainsKey(targetRecord.ID) = False Then
                supportRequest = BinaryRequests.VideoChapter
                recordResult = _
                    From clkChapter As FenviNor.ClkPackage.Chapter In CvLibraryData.VideoChapterList.Values _
                    Where DirectCast(clkChapter, FenviNor.ClkPackage.AttachedFile).RecordID = targetRecord.ID _
                    Select clkChapter
            Else
                supportRequest = BinaryRequests.ResourceFile
                recordResult = _
                    From clkResource As FenviNor.ClkPackage.Resource In CvLibraryData.DiscoveryLibrary.ChapterList.Values _
                    Where DirectCast(clkResource, FenviNor.ClkPackage.AttachedFile).RecordID = targetRecord.ID _
                    Select clkResource
            End If
        End If

        ' Only requests with the chosen command and with ClientDetails reach the grouping, so the
        ' key below can read Domain and User. The join to this record's chapters by file ID limits
        ' the requests to this record.
        Dim result As IEnumerable(Of CvBinaryRequest) = Nothing

        ' binary request contain binding id to corresponding structure table
        result = _
            From binaryRequest In GetFilteredBinaryRequest() _
            Where binaryRequest.Command = supportRequest AndAlso binaryRequest.ClientDetails IsNot Nothing _
            Join chapter In recordResult _
            On binaryRequest.BinaryFile.ID Equals chapter.ID _
            Select binaryRequest

        Dim userRequestResult As New Dictionary(Of String, UserBinaryRequestInfo)

        For Each detailRequest In result
            Dim userKey As String = String.Format("{0}\{1}", detailRequest.ClientDetails.Domain, detailRequest.ClientDetails.User).ToLower
            Dim container As UserBinaryRequestInfo = Nothing
            If userRequestResult.ContainsKey(userKey) Then
                container = userRequestResult.Item(userKey)
            Else
                ' A fresh CvClientDetails copies only domain and user, so the group does not hold
                ' on to the first request's own client object.
                Dim userInfo As CvClientDetails = New CvClientDetails
                userInfo.Domain = detailRequest.ClientDetails.Domain
                userInfo.User = detailRequest.ClientDetails.User
                container = New UserBinaryRequestInfo With {.User = userInfo, .RequestInfoList = New List(Of CvBinaryRequest)}
                userRequestResult.Add(userKey, container)
            End If

            container.RequestInfoList.Add(detailRequest)
        Next

        ' Sort each request by chapter id
        For Each userResult In userRequestResult.Values
            ' Sort by chapter id
            userResult.RequestInfoList = userResult.RequestInfoList.OrderBy(Function(b As CvBinaryRequest) b.BinaryFile.ID).ToList
        Next

        ' Groups are ordered by their stored domain and then user. Within each group the requests
        ' were reordered by file ID, and because OrderBy is stable, repeated downloads of one file
        ' keep their request order.
        Dim finalResult As IEnumerable(Of UserBinaryRequestInfo) = Nothing
        finalResult = _
            (From userRequest In userRequestResult.Values _
            Order By userRequest.User.Domain, userRequest.User.User Select userRequest)

        Return finalResult.ToList

    End Function

    ''' <summary>
    ''' Returns the newest download of requestType among the GetBinaryRequest results, ordered by
    ''' date, then time, then the higher ID, or Nothing when there is none.
    ''' </summary>
    Private Shared Function GetLastBinaryRequest(ByVal requestType As BinaryRequests) As CvBinaryRequest
        Dim result As IEnumerable(Of CvBinaryRequest) = Nothing

        result = _
            (From binaryRequest In GetBinaryRequest(requestType) Order By binaryRequest.RequestDate.Ticks Descending, binaryRequest.RequestTime.Ticks Descending, binaryRequest.ID Descending Select binaryRequest)

        If result Is Nothing Then
            Return Nothing
        End If

        Return result.FirstOrDefault
    End Function

    ''' <summary>
    ''' Works like GetLastBinaryRequest for ResourceFile, but also requires the file ID to be a
    ''' discovery-library chapter, which the worksheet lookup in GetLastRecordBinaryRequestInfo
    ''' relies on. Because GetBinaryRequest already limited these requests to ResourceList IDs, the
    ''' ID must be in both tables.
    ''' </summary>
    Private Shared Function GetLastDiscoveryRequest() As CvBinaryRequest
        Dim result As IEnumerable(Of CvBinaryRequest) = Nothing

        result = _
            From binaryRequest In GetBinaryRequest(BinaryRequests.ResourceFile) _
            Join clkResource In CvLibraryData.DiscoveryLibrary.ChapterList.Values _
            On binaryRequest.BinaryFile.ID Equals DirectCast(clkResource, FenviNor.ClkPackage.AttachedFile).ID _
            Order By binaryRequest.RequestDate.Ticks Descending, binaryRequest.RequestTime.Ticks Descending, binaryRequest.ID Descending _
            Select binaryRequest

        If result Is Nothing Then
            Return Nothing
        End If

        Return result.FirstOrDefault
    End Function


#Region "Cache filtered result"

    ''' <summary>
    ''' Holds the Criteria-filtered binary requests, cached and reset like the detail cache. Unlike
    ''' the detail and search filters, it also drops requests without a BinaryFile, which every join
    ''' on BinaryFile.ID in this class depends on.
    ''' </summary>
    Private Shared binaryRequestCache As IEnumerable(Of CvBinaryRequest)
    Private Shared Function GetFilteredBinaryRequest() As IEnumerable(Of CvBinaryRequest)

        If binaryRequestCache IsNot Nothing Then
            Return binaryRequestCache
        End If

        Dim result As IEnumerable(Of CvBinaryRequest) = Nothing

        Dim dateFilteredRequest As IEnumerable(Of CvBinaryRequest) = _
            From binaryRequest As CvBinaryRequest In CvRequestData.BinaryRequest _
            Where binaryRequest.BinaryFile IsNot Nothing AndAlso _
                Not binaryRequest.RequestDate < Criteria.DateFrom AndAlso _
                  Not binaryRequest.RequestDate > Criteria.DateTo _
            Select binaryRequest

        Dim userFilteredRequest As IEnumerable(Of CvBinaryRequest) = Nothing
        If Not String.IsNullOrEmpty(Criteria.UserName) AndAlso _
           String.Compare(Criteria.UserName, "ALL USERS", True) <> 0 Then
            userFilteredRequest = _
                From binaryRequest As CvBinaryRequest In dateFilteredRequest _
                Where binaryRequest.ClientDetails IsNot Nothing AndAlso _
                    binaryRequest.ClientDetails.User = Criteria.UserName _
                Select binaryRequest
        Else
            userFilteredRequest = dateFilteredRequest
        End If

        Dim domainFilteredRequest As IEnumerable(Of CvBinaryRequest) = Nothing
        If Not String.IsNullOrEmpty(Criteria.Domain) AndAlso _
           String.Compare(Criteria.Domain, "ALL DOMAINS", True) <> 0 Then
            domainFilteredRequest = _
                From binaryRequest As CvBinaryRequest In userFilteredRequest _
                Where binaryRequest.ClientDetails IsNot Nothing AndAlso _
                    binaryRequest.ClientDetails.Domain = Criteria.Domain _
                Select binaryRequest
        Else
            domainFilteredRequest = userFilteredRequest
        End If

        result = domainFilteredRequest

        binaryRequestCache = result
        Return result
    End Function

#End Region

#End Region

#Region "Search Request"

    ''' <summary>
    ''' Returns Criteria-filtered search requests whose Command equals requestType. Unlike detail
    ''' and binary requests, there is no library join, so every matching search counts.
    ''' </summary>
    Public Shared Function GetSearchRequest( _
        ByVal requestType As SearchRequests) As List(Of CvSearchRequest)


        Dim result As IEnumerable(Of CvSearchRequest) = Nothing
        Dim filteredResult As IEnumerable(Of CvSearchRequest) = _
            GetFilteredSearchRequest()

        ' Start query !!!

        Dim filterTypeResult As IEnumerable(Of CvSearchRequest) = _
            From searchRequest In filteredResult _
            Where searchRequest.Command = requestType _
            Select searchRequest

        result = filterTypeResult

        If result Is Nothing Then
            Return New List(Of CvSearchRequest)
        End If
        Return result.ToList

    End Function

#Region "Cache filtered result"

    ''' <summary>
    ''' Search-request counterpart of the cached filters: the same inclusive date range and the same
    ''' sentinel-aware user and domain steps, reset by the Criteria setter.
    ''' </summary>
    Private Shared searchRequestCache As IEnumerable(Of CvSearchRequest)
    Private Shared Function GetFilteredSearchRequest() As IEnumerable(Of CvSearchRequest)

        If searchRequestCache IsNot Nothing Then
            Return searchRequestCache
        End If

        Dim result As IEnumerable(Of CvSearchRequest) = Nothing

        Dim dateFilteredRequest As IEnumerable(Of CvSearchRequest) = _
            From searchRequest As CvSearchRequest In CvRequestData.SearchRequest _
            Where Not searchRequest.RequestDate < Criteria.DateFrom AndAlso _
                  Not searchRequest.RequestDate > Criteria.DateTo _
            Select searchRequest

        Dim userFilteredRequest As IEnumerable(Of CvSearchRequest) = Nothing
        If Not String.IsNullOrEmpty(Criteria.UserName) AndAlso _
           String.Compare(Criteria.UserName, "ALL USERS", True) <> 0 Then
            userFilteredRequest = _
                From searchRequest As CvSearchRequest In dateFilteredRequest _
                Where searchRequest.ClientDetails IsNot Nothing AndAlso _
                    searchRequest.ClientDetails.User = Criteria.UserName _
                Select searchRequest
        Else
            userFilteredRequest = dateFilteredRequest
        End If

        Dim domainFilteredRequest As IEnumerable(Of CvSearchRequest) = Nothing
        If Not String.IsNullOrEmpty(Criteria.Domain) AndAlso _
           String.Compare(Criteria.Domain, "ALL DOMAINS", True) <> 0 Then
            domainFilteredRequest = _
                From searchRequest As CvSearchRequest In userFilteredRequest _
                Where searchRequest.ClientDetails IsNot Nothing AndAlso _
                    searchRequest.ClientDetails.Domain = Criteria.Domain _
                Select searchRequest
        Else
            domainFilteredRequest = userFilteredRequest
        End If

        result = domainFilteredRequest

        searchRequestCache = result
        Return result
    End Function

#End Region

#End Region

#Region "Embedded class"
    ''' <summary>
    ''' Wraps a user value from GetClientNameList and splits it at backslashes. Example: CORP\ann
    ''' gives Domain CORP and Name ann; ann gives Domain Nothing and Name ann; a\b\c gives a and b
    ''' and ignores the rest.
    ''' </summary>
    Public Class ClientNameInfo
        Private _FullName As String
        Public Property FullName() As String
            Get
                Return _FullName
            End Get
            Set(ByVal value As String)
                _FullName = value
            End Set
        End Property
        Public ReadOnly Property Domain() As String
            Get
                If Not String.IsNullOrEmpty(FullName) Then
                    Dim parts() As String = FullName.Split("\"c)
                    If parts IsNot Nothing AndAlso parts.Length > 1 Then
                        Return parts(0)
                    End If
                End If
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                If Not String.IsNullOrEmpty(FullName) Then
                    Dim parts() As String = FullName.Split("\"c)
                    If parts IsNot Nothing AndAlso parts.Length > 1 Then
                        Return parts(1)
                    End If
                End If
                Return FullName
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Holds one distinct domain from GetClientDomainList.
    ''' </summary>
    Public Class DomainNameInfo
        Private _Name As String
        Public Property Name() As String
            Get
                Return _Name
            End Get
            Set(ByVal value As String)
                _Name = value
            End Set
        End Property
    End Class


    ''' <summary>
    ''' Holds one library chapter and the number of Criteria-filtered download requests for it, as
    ''' counted by the group joins in GetAttachedFileRequest.
    ''' </summary>
    Public Class AttachedFileRequestInfo
        Private _AttachedFile As ICvdbChapter
        Public Property AttachedFile() As ICvdbChapter
            Get
                Return _AttachedFile
            End Get
            Set(ByVal value As ICvdbChapter)
                _AttachedFile = value
            End Set
        End Property
        Private _AccessCount As Integer

        ' Count of same chapter request in a record
        Public Property AccessCount() As Integer
            Get
                Return _AccessCount
            End Get
            Set(ByVal value As Integer)
                _AccessCount = value
            End Set
        End Property
    End Class

    Public Class RecordRequestInfo
        Private _Record As FenviNor.CvdbRecord
        Public Property Record() As FenviNor.CvdbRecord
            Get
                Return _Record
            End Get
            Set(ByVal value As FenviNor.CvdbRecord)
                _Record = value
            End Set
        End Property

        Private _ChapterList As List(Of AttachedFileRequestInfo)

        Public Property ChapterList() As List(Of AttachedFileRequestInfo)
            Get
                Return _ChapterList
            End Get
            Set(ByVal value As List(Of AttachedFileRequestInfo))
                _ChapterList = value
            End Set
        End Property

        ''' <summary>
        ''' Sums the chapter counts, and an unset ChapterList gives 0. Example: chapters counted 3
        ''' and 1 give 4.
        ''' </summary>
        Public ReadOnly Property AccessCount() As Integer
            Get
                Dim result As Integer = 0
                If ChapterList IsNot Nothing Then
                    result = ChapterList.Sum(Function(c As AttachedFileRequestInfo) c.AccessCount)
                End If
                Return result
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Pairs a download request with the record its file belongs to, as returned by
    ''' GetLastRecordBinaryRequestInfo.
    ''' </summary>
    Public Class RecordBinaryRequestInfo
        Private _Record As FenviNor.CvdbRecord

        Public Property Record() As FenviNor.CvdbRecord
            Get
                Return _Record
            End Get
            Set(ByVal value As FenviNor.CvdbRecord)
                _Record = value
            End Set
        End Property

        Private _RequestInfo As CvBinaryRequest

        Public Property RequestInfo() As CvBinaryRequest
            Get
                Return _RequestInfo
            End Get
            Set(ByVal value As CvBinaryRequest)
                _RequestInfo = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Pairs the newest lesson detail request with its lesson, as built by
    ''' GetLastLessonRequestInfo.
    ''' </summary>
    Public Class LessonDetailRequestInfo
        Private _Lesson As FenviNor.CvLesson
        Public Property Lesson() As FenviNor.CvLesson
            Get
                Return _Lesson
            End Get
            Set(ByVal value As FenviNor.CvLesson)
                _Lesson = value
            End Set
        End Property
        Private _RequestInfo As CvDetailRequest
        Public Property RequestInfo() As CvDetailRequest
            Get
                Return _RequestInfo
            End Get
            Set(ByVal value As CvDetailRequest)
                _RequestInfo = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds one domain and user group from GetRecordBinaryRequestGroupByUser: a copied client
    ''' identity and that user's downloads of the record's files, sorted by file ID.
    ''' </summary>
    Public Class UserBinaryRequestInfo
        Private _User As CvClientDetails
        Public Property User() As CvClientDetails
            Get
                Return _User
            End Get
            Set(ByVal value As CvClientDetails)
                _User = value
            End Set
        End Property
        Private _RequestInfoList As List(Of CvBinaryRequest)
        Public Property RequestInfoList() As List(Of CvBinaryRequest)
            Get
                Return _RequestInfoList
            End Get
            Set(ByVal value As List(Of CvBinaryRequest))
                _RequestInfoList = value
            End Set
        End Property
    End Class
#End Region

End Class
