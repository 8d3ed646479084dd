Imports FenviNor

''' <summary>
''' How often one user used one library record; the count is the record's rank for that user.
''' </summary>
Public Class CvRecordAccessCountInfo
    Public Property RecordId As Integer
    Public Property Rank As Double
End Class

''' <summary>
''' One user's records, each with its access count, most used first.
''' </summary>
Public Class CvUserRecordRank
    Public Property User As String
    Public Property Elements As IEnumerable(Of CvRecordAccessCountInfo)
End Class

''' <summary>
''' Ranks the library records per user from the parsed request log: every details request for a
''' record and every download of one of its files counts one access. The rankings are kept in a
''' directory keyed by user ("domain\user", or the user alone when no domain is logged) until the
''' next cleaning, so they outlive the released request and library caches.
''' </summary>
Public Class CvUserRecordRankingManager

    Private Shared ReadOnly rankingDirectory As New Dictionary(Of String, CvUserRecordRank)(StringComparer.OrdinalIgnoreCase)

    Private Shared Function UserKey(ByVal client As CvClientDetails) As String
        If String.IsNullOrEmpty(client.Domain) Then Return client.User
        Return String.Format("{0}\{1}", client.Domain, client.User)
    End Function

    ''' <summary>
    ''' Builds the ranking of every user in CvRequestData from the records in CvLibraryData and
    ''' stores it in the ranking directory.
    ''' </summary>
    Public Shared Function InitializeRanking() As List(Of CvUserRecordRank)
        Dim accesses As New List(Of KeyValuePair(Of String, Integer))

        For Each request In CvRequestData.DetailRequest
            If request.ClientDetails IsNot Nothing AndAlso CvLibraryData.RecordList.ContainsKey(request.RecordID) Then
                accesses.Add(New KeyValuePair(Of String, Integer)(UserKey(request.ClientDetails), request.RecordID))
            End If
        Next

        For Each request In CvRequestData.BinaryRequest
            If request.ClientDetails Is Nothing OrElse request.BinaryFile Is Nothing Then Continue For
            Dim record As CvdbRecord = Nothing
            Select Case request.Command
                Case BinaryRequests.VideoChapter
                    record = CvLibraryDataAccessor.GetRecordByChapterID(ClkPackage.ObjectType.Video, request.BinaryFile.ID)
                Case BinaryRequests.AudioChapter
                    record = CvLibraryDataAccessor.GetRecordByChapterID(ClkPackage.ObjectType.Audio, request.BinaryFile.ID)
                Case BinaryRequests.ImageFile
                    record = CvLibraryDataAccessor.GetRecordByChapterID(ClkPackage.ObjectType.Image, request.BinaryFile.ID)
                Case BinaryRequests.LearningObjectFile
                    record = CvLibraryDataAccessor.GetRecordByChapterID(ClkPackage.ObjectType.LearningObject, request.BinaryFile.ID)
            End Select
            If record IsNot Nothing Then
                accesses.Add(New KeyValuePair(Of String, Integer)(UserKey(request.ClientDetails), record.ID))
            End If
        Next

        Dim rankingList = (From access In accesses
                           Group access By user = access.Key.ToLower() Into userAccesses = Group
                           Select New CvUserRecordRank With {
                               .User = userAccesses.First().Key,
                               .Elements = (From recordAccess In userAccesses
                                            Group recordAccess By recordId = recordAccess.Value Into Count()
                                            Order By Count Descending, recordId
                                            Select New CvRecordAccessCountInfo With {.RecordId = recordId, .Rank = Count}).ToList()}).ToList()

        SyncLock rankingDirectory
            For Each ranking In rankingList
                rankingDirectory(ranking.User) = ranking
            Next
        End SyncLock
        Return rankingList
    End Function

    ''' <summary>
    ''' The stored ranking of a user; Nothing when the user used nothing.
    ''' </summary>
    Public Shared Function GetRanking(ByVal user As String) As CvUserRecordRank
        Dim ranking As CvUserRecordRank = Nothing
        SyncLock rankingDirectory
            If user IsNot Nothing Then rankingDirectory.TryGetValue(user, ranking)
        End SyncLock
        Return ranking
    End Function

    ''' <summary>
    ''' Drops every stored ranking before they are built again.
    ''' </summary>
    Public Shared Sub CleanRankingDirectory()
        SyncLock rankingDirectory
            rankingDirectory.Clear()
        End SyncLock
    End Sub

End Class
