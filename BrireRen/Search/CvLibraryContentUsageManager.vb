Imports System.Threading
Imports UsageReport
Imports BrireRen.Data
Imports ElvaRia.Data.Local
Imports Utility
Imports System.Linq

Namespace Search
    ''' <summary>
    ''' A timer based class to refresh index the library content usage acess
    ''' </summary>
    Friend Class CvLibraryContentUsageManager
       
        Private Shared isRankingEnabled As Boolean?

        ''' <summary>
        ''' To indicate that the refresh operation is in progress
        ''' </summary>
        Shared refreshStarted As Integer = 0

        ''' <summary>
        ''' The libarary refreshing timer
        ''' </summary>
        Private Shared refreshTimer As System.Threading.Timer = Nothing

        ''' <summary>
        ''' The refresh period in milliseconds
        ''' </summary>
        Public Shared Property RefreshPeriod As Long = 30 * 60 * 1000

        Public Shared Property RankingInfoSet As CvRankingInfoSet
        ''' <summary>
        ''' Indicates whether the search result ranking by usage is enabled
        ''' </summary>
        ''' <remarks>
        ''' Will read from Registry. ValueName:"SearchResultIncludingUsage"
        ''' ValueData>0: ranking is enabled. In addtion, the data will be self updated every RefreshPeriod. default is 30 minites
        ''' </remarks>
        Public Shared ReadOnly Property RankingEnabled As Boolean
            Get
                ' The setting is read once and then cached. RefreshUsageData clears the cache so
                ' that each refresh reads the registry again.
                If Not isRankingEnabled.HasValue Then
                    ' A missing value keeps this default, so ranking is enabled. A value that
                    ' cannot be parsed becomes 0 through TryParse, so ranking is disabled.
                    Dim value As Integer = 1
                    Dim val As Object = RegistryUtil.GetRegistryValue("SearchResultIncludingUsage", Nothing)
                    If val IsNot Nothing Then
                        Integer.TryParse(val.ToString, value)
                    End If
                    isRankingEnabled = value > 0
                End If

                If isRankingEnabled Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        ''' <summary>
        ''' Initialize the usage data lib 
        ''' </summary>
        ''' <remarks></remarks>
        Public Shared Sub InitializeUsageData()

            UsageReport.CvLibraryData.LibraryDataProvider = BrireRen.Data.CvLibraryData.LibraryDataProvider

            Dim dueTime As Long = 0

            'Initialize timer to refresh the index
            Dim refreshPeriod = CvLibraryContentUsageManager.RefreshPeriod
            Dim currentTime As DateTime = DateTime.Now
            Dim refreshTime As DateTime = DateTime.Today.AddHours(1)

            'Ideally, we should refresh the data at 1:00. Since the server service may not be running then, we will refresh the data immediatly to 
            'make up the missed refresh time window
            If currentTime.Ticks >= refreshTime.Ticks Then
                dueTime = 0
            Else
                ' Ticks are 100 ns, so dividing by 10000 gives milliseconds. At 00:30 the gap is
                ' 18,000,000,000 ticks, which gives a due time of 1,800,000 ms.
                dueTime = (refreshTime.Ticks - currentTime.Ticks) \ 10000
            End If
            ' The period is read once here, so later changes to RefreshPeriod do not reach this
            ' timer.
            refreshTimer = New System.Threading.Timer(AddressOf CvLibraryContentUsageManager.RefreshUsageData, Nothing, dueTime, refreshPeriod)
        End Sub

        ''' <summary>
        ''' The criteria is late bound and only its string form is used as the ranking key.
        ''' </summary>
        Public Shared Function GetUserRecordRanking(ByVal criteria) As UsageReport.CvUserRecordRank
            Return UsageReport.CvUserRecordRankingManager.GetRanking(criteria.ToString)
        End Function

        ''' <summary>
        ''' Refresh the indexes of the library content usage
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared Sub RefreshUsageData(ByVal state As Object)
            ' The flag admits one refresh at a time. A timer tick that arrives while a refresh is
            ' still running is skipped, not queued.
            If Interlocked.CompareExchange(refreshStarted, 1, 0) = 0 Then
                Try
                    'Rank library data may be updated since last refresh. We should check if ranking is enabled instead of using the data from the last initialization
                    isRankingEnabled = Nothing
                    If RankingEnabled Then
                        UsageReport.CvLibraryData.Refresh()
                        CvUserRecordRankingManager.CleanRankingDirectory()

                        Dim rankingList = CvUserRecordRankingManager.InitializeRanking
                        Dim rankedGroupList = GetRankedGroups(rankingList)

                        Dim affinityGroups As IEnumerable(Of CvAffinityGroup) = Grouping.AffinityGroupMaker.Group(Of Integer, CvRecordAccessCountInfo, CvUserRecordRank, CvAffinityGroupMember, CvAffinityGroup)(rankingList)
                        ' The groups are materialized so that the Rank values set below stay on
                        ' the same objects. A deferred query would rebuild the members and lose
                        ' them.
                        affinityGroups = affinityGroups.ToList

                        For Each affinityGroup In affinityGroups
                            affinityGroup.Members = affinityGroup.Members.ToList
                            For Each member In affinityGroup.Members
                                'To calculate rank of the member based on the access information
                                'So that the order of the members in the group may not be the rank order.
                                member.Elements = member.Elements.ToList
                                ' A member's rank is the median of its element ranks. Ranks 3, 5
                                ' and 9 give 5.
                                member.Rank = (member.Elements.Select(Function(e) e.Rank).Median)
                            Next
                            affinityGroup.Members = affinityGroup.Members.OrderByDescending(Function(m) m.Rank).ToList
                        Next
                        ' The new set is published in one assignment, so readers see either the
                        ' old set or the complete new one.
                        RankingInfoSet = New CvRankingInfoSet With {.AffinityGroups = affinityGroups, .OverallRankingList = rankedGroupList}
                    End If
                Catch ex As Exception
                    ServerLog.Log(ex.ToString)
                Finally
                    ReleaseResources()
                End Try

                ' Reopening the flag lets the next timer tick start a refresh.
                Interlocked.Exchange(refreshStarted, 0)
            End If
        End Sub

        ''' <summary>
        ''' Each record's overall rank is the median of its rank across all users, highest first. If
        ''' three users rank record 7 at 2, 6 and 8, its rank is 6.
        ''' </summary>
        Private Shared Function GetRankedGroups(rankingList As List(Of CvUserRecordRank)) As List(Of CvRecordAccessCountInfo)

            Dim allAccessInfo = From rankingInfo In rankingList
                                From accessInfo In rankingInfo.Elements
                                Select accessInfo

            Dim recordIds = allAccessInfo.Select(Function(raci) raci.RecordId).Distinct()

            Dim groupAccessInfo = From recordId In recordIds Group Join accessInfo In allAccessInfo
                       On recordId Equals accessInfo.RecordId
                       Into userRaciGroup = Group

            Dim recordAccessList = From groupItem In groupAccessInfo
                   Where groupItem.userRaciGroup.Count > 0
                   Select New CvRecordAccessCountInfo With {.RecordId = groupItem.recordId, .Rank = groupItem.userRaciGroup.Select(Function(raci) raci.Rank).Median}
            Return (From recordAccessInfo In recordAccessList Order By recordAccessInfo.Rank Descending Select recordAccessInfo).ToList
        End Function
        ''' <summary>
        ''' Release the resources
        ''' </summary>
        ''' <remarks></remarks>
        Private Shared Sub ReleaseResources()
            UsageReport.CvRequestData.ReleaseResources()
            UsageReport.CvLibraryData.ReleaseResources()
        End Sub

    End Class
End Namespace
