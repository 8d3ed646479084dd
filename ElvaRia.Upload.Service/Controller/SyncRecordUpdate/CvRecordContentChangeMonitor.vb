' Detects changed library records by building a snapshot that maps each record id to its package
' MetaValue and comparing it with the snapshot held in a DictionaryList. New or changed entries
' are queued by record GUID into the shared CvSyncState, and the base class's sync schedule is
' then woken. TryToStartSyncSchedule drives the run in order: GetSnapshot, SearchChangedRecords,
' UpdateChangeList, then replacing the stored snapshot. The constructor registers the services
' this needs, including the RecordSyncManager that UpdateChangeList later resolves.
Imports ElvaRia.Data.Local
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess
Imports ElvaRia.Upload.Service.Controller.OnlineUploadClient
Imports ElvaRia.Upload.Service.Log
Imports FenviNor

Namespace Controller.SyncRecordUpdate
    ''' <summary>
    '''<para>Monitoring record content change</para> 
    ''' </summary>
    Friend Class CvRecordContentChangeMonitor
        Inherits CvLibraryDatabaseFileChangeMonitor

        ''' <summary>
        ''' Guid text handed to CreateDictionaryList as the stored snapshot list's id, so changing
        ''' it makes the monitor address a different list.
        ''' </summary>
        Private Const RECORD_SNAPSHOT_LIST_ID As String = "{C1BE9963-5F2B-40A9-B243-185E7419455E}"

        ''' <summary>
        ''' Holds the last snapshot taken; it is read at the start of each run and replaced at the
        ''' end of a run that does not throw.
        ''' </summary>
        Private recordSnapshotList As DictionaryList

        ''' <summary>
        ''' Monitoring record content change
        ''' </summary>
        Protected Overrides Function TryToStartSyncSchedule() As Boolean
            Try
                ' to snapshot new record file list
                Dim newRecordSnapshotList As Dictionary(Of Integer, String) = Nothing

                ' The data source is loaded and read inside this Using block because GetSnapshot
                ' passes it to each ClkPackage.ReadLibraryRecord, and it is disposed once the
                ' snapshot is built.
                Using libraryOnlineServiceDataSource As ElvaRia.Data.Local.DirectLibraryOnlineServiceDataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                    libraryOnlineServiceDataSource.LoadAllLibraryVideos()
                    newRecordSnapshotList = Me.GetSnapshot(libraryOnlineServiceDataSource)
                End Using

                ' to load old record file list
                Dim oldRecordSnapshotList As Dictionary(Of Integer, String) = Me.recordSnapshotList.GetValues()

                ' to compare them and test if there is any differnecs
                Dim diffRecordSnapshotList As Dictionary(Of Integer, String) =
                    Me.SearchChangedRecords(oldRecordSnapshotList, newRecordSnapshotList)

                ' Returns False after queuing changes and True when nothing changed; an exception
                ' also yields False.
                If diffRecordSnapshotList.Count > 0 Then
                    ' The stored snapshot is replaced only after queuing and waking succeed, so if
                    ' either throws, the same differences are found again on the next run.
                    Me.UpdateChangeList(diffRecordSnapshotList)

                    ' to wake-up sync schedule to find all alerts if needed
                    MyBase.TryToStartSyncSchedule()

                    ' to update snapshot list if necessary
                    Me.recordSnapshotList.Initialize(newRecordSnapshotList)

                    Return False

                Else
                    ' update anyway (update time is modified)
                    Me.recordSnapshotList.Initialize(newRecordSnapshotList)

                    Return True
                End If

            Catch tae As Threading.ThreadAbortException
                ' Lets thread aborts skip the logging below and propagate to the caller.
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while trying to start record content update process.", _
                                         "{0253C2F6-5AE0-499F-965B-6F13421AF080}")
                Return False
            End Try
        End Function

        Public Sub New(ByVal parentProvider As IServiceProvider)
            MyBase.New(parentProvider)

            ' Created before any run, so TryToStartSyncSchedule can always read this list.
            Me.recordSnapshotList = Me.CreateDictionaryList(CvRecordContentChangeMonitor.RECORD_SNAPSHOT_LIST_ID)

            ' create a new logged in user
            Dim homeUser As New ElvaRia.Upload.Components.CvHomeUser
            Me.services.AddService(GetType(ElvaRia.Upload.Components.CvHomeUser), homeUser)

            ' Registration order matters here: the calculator is built from homeUser, and
            ' homeUser's proxy is shared with the admin client.
            Dim homeCalculator As New ElvaRia.Upload.Components.CvHomeCalculator(homeUser)
            Me.services.AddService(GetType(ElvaRia.Upload.Components.CvHomeCalculator), homeCalculator)

            Dim proxy As System.Net.IWebProxy = homeUser.Proxy
            ' A null proxy is not registered, so consumers asking for IWebProxy get no entry in
            ' that case.
            If proxy IsNot Nothing Then Me.services.AddService(GetType(System.Net.IWebProxy), proxy)

            Dim homeAdmin As New ElvaRia.Upload.Components.Net.CvHomeAdmin With {
                .Proxy = proxy
            }
            Me.services.AddService(GetType(ElvaRia.Upload.Components.Net.CvHomeAdmin), homeAdmin)

            ' UpdateChangeList obtains this manager through GetService, so this registration must
            ' happen before any run.
            Dim syncManager As New Components.Controller.Database.RecordSyncManager(Me)
            Me.services.AddService(GetType(Components.Controller.Database.RecordSyncManager), syncManager)
        End Sub

        Private Function CreateDictionaryList(ByVal listId As String) As DictionaryList
            Dim id As New Guid(listId)

            Dim name As String = Me.GetType().FullName
            ' The list's id comes from the fixed Guid, its name from this type's full name, and
            ' its ValidPeriod is set to one day.
            Dim validPeriod As New TimeSpan(1, 0, 0, 0) ' valid in a day

            Return New ElvaRia.Upload.Components.Controller.Database.DictionaryList(id) With _
            {
                .Name = name,
                .ValidPeriod = validPeriod
            }
        End Function

        Private Function GetSnapshot(ByVal datasource As ElvaRia.Data.Local.DirectLibraryOnlineServiceDataSource) As Dictionary(Of Integer, String)
            ServiceLog.RecordMessage(Nothing, String.Format("Getting record content snapshot list for {0}...", Me.GetType.Name), _
                                     "{DCBA272F-37DD-45C7-970D-4341348224B2}")

            Dim stopWatch As New Stopwatch
            stopWatch.Start()

            Dim recordContentSnapshot As New Dictionary(Of Integer, String)
            Dim recordContentSnapshotDetail As Dictionary(Of Integer, CvdbRecord) = Nothing

            recordContentSnapshotDetail = datasource.GetSyncUploadedVideoList()

            ' A record that fails to read is logged and skipped, leaving it out of this snapshot
            ' instead of aborting the whole run.
            For Each kvp As KeyValuePair(Of Integer, FenviNor.CvdbRecord) In recordContentSnapshotDetail
                Try
                    Using package As New ClkPackage
                        Dim recordId As Integer = kvp.Key

                        package.ReadLibraryRecord(recordId, datasource)

                        ' Only courses with at least one chapter and audio packages with at least
                        ' one audio are snapshotted; for example, a course with zero chapters, or
                        ' any other package type, is left out.
                        If (package.Package_Type = ClkPackage.ObjectType.Course AndAlso package.Chapters.Count > 0) OrElse _
                            (package.Package_Type = ClkPackage.ObjectType.Audio AndAlso package.Audios.Count > 0) Then

                            recordContentSnapshot.Add(kvp.Key, package.MetaValue)
                        End If
                    End Using

                Catch tae As Threading.ThreadAbortException
                    Throw
                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, Nothing, "{90815532-E987-41B7-866B-CA9ED1336E60}")
                End Try
            Next

            stopWatch.Stop()
            ServiceLog.RecordMessage(Nothing, String.Format("Number of items in record content snapshot list: {0}, time elapsed: {1} minutes.", recordContentSnapshot.Count, stopWatch.Elapsed.TotalMinutes), _
                                     "{46E93B7A-48FA-42E3-B8FB-83C14BA8F1A2}")

            Return recordContentSnapshot
        End Function

        Private Function SearchChangedRecords(ByVal oldRecordSnapshotList As Dictionary(Of Integer, String),
                                              ByVal newRecordSnapshotList As Dictionary(Of Integer, String)) As Dictionary(Of Integer, String)
            Dim diffList As New Dictionary(Of Integer, String)

            ' With no stored snapshot, such as on the first run, every new entry counts as
            ' changed.
            If oldRecordSnapshotList.Count = 0 Then
                ' no need to compare
                For Each kvp As KeyValuePair(Of Integer, String) In newRecordSnapshotList
                    diffList.Add(kvp.Key, kvp.Value)
                Next

            Else
                ' to compare them and test if there is any differences
                For Each kvp As KeyValuePair(Of Integer, String) In newRecordSnapshotList
                    Dim recordId As Integer = kvp.Key
                    Dim recordContent As String = kvp.Value

                    ' Records present only in the old snapshot are not reported. For example, old
                    ' {1:"a", 2:"b"} and new {1:"a", 2:"c", 3:"d"} give {2:"c", 3:"d"}, and record
                    ' 1 is dropped as unchanged.
                    If oldRecordSnapshotList.ContainsKey(recordId) Then
                        If oldRecordSnapshotList(recordId) <> recordContent Then
                            diffList.Add(recordId, recordContent)
                        End If

                    Else
                        diffList.Add(recordId, recordContent)
                    End If
                Next
            End If

            Return diffList
        End Function

        Private Sub UpdateChangeList(ByVal diffRecordSnapshotList As Dictionary(Of Integer, String))
            Dim syncState As CvSyncState = CvSyncState.GetSyncState()
            Dim syncManager As Components.Controller.Database.RecordSyncManager = Me.GetService(Of Components.Controller.Database.RecordSyncManager)()

            For Each kvp As KeyValuePair(Of Integer, String) In diffRecordSnapshotList
                Dim recordId As Integer = kvp.Key
                Dim recordContent As String = kvp.Value
                ' The queue is keyed by the record's GUID text and stores the integer id as the
                ' value; the MetaValue content itself is not carried over.
                Dim recordGuid As String = syncManager.GetVideoGuid(recordId).ToString()

                ' A GUID already queued keeps its existing entry, so repeated changes before the
                ' queue is drained add no duplicates.
                If Not syncState.SyncWithRemoteNeedUpdate.ContainsKey(recordGuid) Then
                    syncState.SyncWithRemoteNeedUpdate.Add(recordGuid, recordId)
                End If
            Next
        End Sub

    End Class
End Namespace
