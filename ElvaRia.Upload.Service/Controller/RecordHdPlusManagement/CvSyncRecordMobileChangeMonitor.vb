' Produces the mobile sync queue by listing synced-uploaded library videos whose chapter files are
' not yet synced at the data location the sync state chooses for each record. The snapshot method
' reads each record's package, then asks the record sync manager whether its ordered chapter
' checksums are synced. Failing records are logged and left out. PutRecordListToQueue replaces the
' shared mobile queue with the given list, and CreateNewRecordIdList supplies a fixed-identity
' list that expires after 12 hours.
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Upload.Service.Controller.Database
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Data.Local
Imports FenviNor
Namespace Controller.RecordHdPlusManagement
    Friend Class CvSyncRecordMobileChangeMonitor
        Inherits CvSyncRecordHdPlusChangeMonitor
        Const RECORD_LIST_ID As String = "{CE72C34F-C9D8-4093-B7EE-A576A2CF2329}"
        Protected Overrides Function CreateNewRecordIdList() As ElvaRia.Upload.Components.Controller.Database.NumberList
            'create a new instance each time because the list could be used outside
            Dim recordIdList As NumberList = New NumberList(New Guid(RECORD_LIST_ID))
            recordIdList.Name = Me.GetType().FullName
            recordIdList.ValidPeriod = New System.TimeSpan(12, 0, 0)

            Return recordIdList
        End Function


        Protected Overrides Function GetRecordSnapshot(ByVal datasource As DirectLibraryOnlineServiceDataSource) As List(Of Integer)
            ServiceLog.RecordMessage(Nothing, String.Format("Getting record snapshot for {0}...", Me.GetType().Name), "{9FD543A4-6F67-4036-99DC-1630FE84C857}")
            Dim timer As New Stopwatch()
            timer.Start()
            'A record is shortlisted for upload if its files are not synced online
            Dim recordSnapshot As New List(Of Integer)()
            ' All library videos are loaded before the synced-uploaded list is requested from the
            ' same data source.
            datasource.LoadAllLibraryVideos()
            'Get all sync videos
            Dim videoList As Dictionary(Of Integer, CvdbRecord) = datasource.GetSyncUploadedVideoOnlyList()
            Dim syncManager As RecordSyncManager = GetService(Of RecordSyncManager)()
            Dim syncState As CvSyncState = CvSyncState.GetSyncState()
            For Each recordId As KeyValuePair(Of Integer, FenviNor.CvdbRecord) In videoList
                Dim isOnline As Boolean = False

                Dim id As Integer = recordId.Key
                Dim record As FenviNor.CvdbRecord = recordId.Value
                Dim fileChecksums As String() = Nothing
                Dim dataLocation As ElvaRia.Upload.Components.Controller.Database.DataLocations = Components.Controller.Database.DataLocations.Cv_240p


                Try


                    Using package As FenviNor.ClkPackage = New FenviNor.ClkPackage
                        ' The package is read for its chapter metadata only, with no content
                        ' cache.
                        package.ContentCacheRequired = False
                        package.ReadLibraryRecord(record.ID, datasource)
                        If (package.Chapters Is Nothing OrElse package.Chapters.Count <= 0) Then
                            ' Records without chapters are skipped without being added. Leaving
                            ' the Using block this way still disposes the package.
                            Continue For
                        End If
                        ' Checksums are ordered by chapter number so the array matches chapter
                        ' order when sync state is checked.
                        fileChecksums = (From chapter As FenviNor.ClkPackage.Chapter In package.Chapters Order By chapter.Number Select chapter.Checksum).ToArray()
                        dataLocation = syncState.GetDataLocation(package)
                    End Using
                    If syncManager.IsRecordFileSync(id, fileChecksums, dataLocation) Then
                        isOnline = True
                    End If
                    If Not isOnline Then
                        recordSnapshot.Add(id)
                    End If
                Catch ex As Exception
                    'for whatever reason digest error, exclude this record from shortlisted
                    ServiceLog.RecordMessage(ex, Nothing, "{C9323BC4-F901-4A87-B413-073F25DDADF4}")
                End Try
            Next
            timer.Stop()
            ServiceLog.RecordMessage(Nothing, String.Format("Number of items in record snapshot: {0}, time elapsed: {1} minutes.", recordSnapshot.Count, timer.Elapsed.TotalMinutes), "{7511C280-9410-4473-9FB9-A38F60A32ACA}")
            Return recordSnapshot
        End Function
        Protected Overrides Sub PutRecordListToQueue(ByVal recordList As List(Of Integer))
            Dim syncState As CvSyncState = CvSyncState.GetSyncState()
            ' Clearing before adding replaces the whole queue rather than merging into it. The
            ' list's order and any duplicates are kept.
            syncState.MobileSyncQueue.Clear()
            syncState.MobileSyncQueue.AddRange(recordList)
        End Sub
        Public Sub New(ByVal parentProvider As System.IServiceProvider)
            MyBase.New(parentProvider)
        End Sub

    End Class
End Namespace
