' Pushes local library records to the remote server, then fetches and stores their online links,
' working from the queues held in the shared CvSyncState. SyncDatabaseWithSingleRecord takes
' records from the sync order list, checks their files and checksums, and sends them through
' RecordSyncManager. A record whose returned checksum matches is moved into the priority link
' queue. GetSyncRecordLinks later walks the priority and standard link queues and waits until
' FileSyncManager reports every chapter file as uploaded before asking CvHomeAdmin for the direct
' and embedded links. Found links are written back to the record, converted cache files may be
' deleted, and video chapters may be flagged for binary data removal, with progress broadcast per
' file and per record.
Imports ElvaRia.Data.Local
Imports ElvaRia.Upload.Components

Imports ElvaRia.Upload.Components.Controller
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Data

Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.IO
Imports System.Threading
Imports System.Net

Imports ElvaRia.Upload.Service.ServiceIPC
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Library.Components

Imports FenviNor
Imports ElvaRia.Upload.Components.Net

Namespace Controller.DatabaseAccess

    ''' <summary>
    ''' Controller for upload syncing and link retrieval. It keeps no instance state of its own
    ''' beyond what the base controller provides. It reads its helpers through GetService on each
    ''' call, and it reads and changes the queues of the shared CvSyncState.
    ''' </summary>
    Friend Class CvDataSyncController
        Inherits CvDatabaseController

#Region "Fields"
        ''' <summary>
        ''' Attempt count for one record in SyncDatabaseWithSingleRecord. The same value also caps
        ''' the total number of WebExceptions tolerated in one call of that method, across all
        ''' records it visits.
        ''' </summary>
        Private Const MAX_SYNC_TRY As Integer = 3
#End Region

#Region "Constructor"
        ''' <summary>
        ''' Fails fast when any of the three services used later is missing. This lets the rest of
        ''' the class call GetService for CvHomeCalculator, RecordSyncManager and FileSyncManager
        ''' without checking for Nothing.
        ''' </summary>
        Public Sub New(ByVal parentProvider As IServiceProvider)
            MyBase.New(False, parentProvider)

            ' The looked-up instances are only checked here and then dropped; each method fetches
            ' its service again when it needs it.
            Dim homeCalculator As CvHomeCalculator = Me.GetService(Of CvHomeCalculator)()
            If homeCalculator Is Nothing Then
                Throw New Exception("no home calculator service is provided.")
            End If

            Dim syncManager As RecordSyncManager = Me.GetService(Of RecordSyncManager)()
            If syncManager Is Nothing Then
                Throw New Exception("no record sync service is provided.")
            End If

            Dim fileSyncManager As FileSyncManager = Me.GetService(Of FileSyncManager)()
            If fileSyncManager Is Nothing Then
                Throw New Exception("no file sync service is provided.")
            End If
        End Sub
#End Region

#Region "Public methods"

#Region "Database sync processes - Upload to online"
        ''' <summary>
        ''' Tries to fetch links for queued records, taking the priority queue first and then,
        ''' unless priorityListOnly is set, the standard queue. When both queues run, the standard
        ''' queue's result replaces the priority one. For example, with two priority entries and an
        ''' empty standard queue, the method returns False, because GetLinksByList reports on the
        ''' standard list last.
        ''' </summary>
        Public Function GetSyncRecordLinks(ByVal priorityListOnly As Boolean, ByVal location As DataLocations) As Boolean
            Dim hasSuccessRecord As Boolean = False

            Dim cvServiceInfo As CvSyncState = CvSyncState.GetSyncState()

            ' An empty priority queue is only logged; the standard queue is still processed below
            ' unless priorityListOnly is set.
            If (cvServiceInfo.SyncWithRemoteNeedLinkPriority.Count > 0) Then

                ServiceLog.RecordMessage(Nothing, String.Format("Retrieving links for priority queue... {0}", cvServiceInfo.SyncWithRemoteNeedLinkPriority.Count), "{58C6FF30-BC8B-4de4-877E-60DC639ED217}")

                ' The priority dictionary is passed ByRef, and entries that got links are removed
                ' from the shared queue inside GetLinksByList.
                hasSuccessRecord = Me.GetLinksByList(cvServiceInfo.SyncWithRemoteNeedLinkPriority, location)

            Else
                ServiceLog.RecordMessage(Nothing, "Priority queue is empty. Retrieving links for standard queue...", "{F656BF61-B6F2-46bb-A8A1-28B527FBDCFB}")
            End If

            If Not priorityListOnly Then

                ServiceLog.RecordMessage(Nothing, String.Format("Retrieving links from standard queue... {0}", cvServiceInfo.SyncWithRemoteNeedLink.Count), "{486CFCEC-919B-4199-A73F-CCA5DE95C508}")

                hasSuccessRecord = Me.GetLinksByList(cvServiceInfo.SyncWithRemoteNeedLink, location)

            End If

            Return hasSuccessRecord
        End Function

        ''' <summary>
        ''' Opens and owns its own data source, loads the record content into it, and builds the
        ''' links. With syncCheck, links come only after the record and all its files are confirmed
        ''' as synced; without it, the links are requested directly. The source is disposed in
        ''' Finally. When an exception is logged, no Return runs, so the function yields the VB
        ''' default of False.
        ''' </summary>
        Public Function CreateRecordLinks(ByVal recordId As Integer, ByVal syncCheck As Boolean, ByVal location As DataLocations) As Boolean
            Dim datasource As DirectLibraryOnlineServiceDataSource = Nothing
            Dim linkInfo As CvLinkInfo = Nothing
            Try
                datasource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)

                ' The record content must be loaded before the ClkPackage reads done by the helper
                ' methods and by SaveHomeLinks.
                datasource.LoadRecordContent(recordId)

                If syncCheck Then

                    linkInfo = Me.GetHomeLinksWmvWithSyncCheck(datasource, recordId, location)

                Else

                    linkInfo = Me.GetHomeLinks(recordId, location)

                End If

                If linkInfo IsNot Nothing Then
                    ' SaveHomeLinks logs and swallows its own errors, so True is returned here
                    ' even when storing the links failed.
                    Me.SaveHomeLinks(datasource, linkInfo, location)

                    ' Any failure of the binary removal step is discarded, so it cannot turn a
                    ' saved link into a False result or into the outer error log.
                    Try
                        Me.TryToFlagVideoForBinaryDataRemoval(datasource, recordId)
                    Catch
                    End Try

                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, String.Format("Failed to create record link. Record Id: {0}", recordId), "{96319621-99A0-4C34-BB42-30E21CE580E5}")
            Finally
                If datasource IsNot Nothing Then
                    datasource.Dispose()
                End If

            End Try
        End Function

        ''' <summary>
        ''' Same link flow as the other overload, but it uses a data source the caller owns and has
        ''' already loaded. It does not dispose that source and does not attempt binary data
        ''' removal. It has no catch, so errors from the helpers reach the caller.
        ''' </summary>
        Public Function CreateRecordLinks(ByVal datasource As DirectLibraryOnlineServiceDataSource, ByVal recordId As Integer, ByVal syncCheck As Boolean, ByVal location As DataLocations) As Boolean
            Dim linkInfo As CvLinkInfo = Nothing

            If syncCheck Then

                linkInfo = Me.GetHomeLinksWmvWithSyncCheck(datasource, recordId, location)

            Else

                linkInfo = Me.GetHomeLinks(recordId, location)

            End If

            If linkInfo IsNot Nothing Then
                Me.SaveHomeLinks(datasource, linkInfo, location)

                Return True
            Else
                Return False
            End If
        End Function


        ''' <summary>
        ''' Sync all changed records with remote database. 
        ''' This process is only for back-up purpose, mostly do nothing in case the sync was done in real time.
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function SyncChangedRecordsWithRemoteDatabase() As Boolean
            ' Keys that synced are collected first and removed after the loop, because removing
            ' from a Dictionary while enumerating it with For Each throws
            ' InvalidOperationException.
            Dim doneList As New List(Of String)
            Dim cvServiceInfo As CvSyncState = CvSyncState.GetSyncState()

            Try
                ServiceLog.RecordMessage(Nothing, String.Format("Sending changed records to remote server... {0}", cvServiceInfo.SyncWithRemoteNeedUpdate.Count), "{CA899C21-BE26-4063-9D63-1A156B1609F5}")

                For Each syncItem As KeyValuePair(Of String, Integer) In cvServiceInfo.SyncWithRemoteNeedUpdate
                    ' SyncRecordWithRemoteDatabase sets this ByRef flag, but this loop does not
                    ' read it afterwards.
                    Dim updated As Boolean = True
                    Dim syncId As Guid = Me.SyncRecordWithRemoteDatabase(syncItem.Value, updated)
                    ' Guid.Empty covers both an unreachable service and a checksum mismatch;
                    ' either way the entry stays in SyncWithRemoteNeedUpdate for a later pass.
                    If syncId <> Guid.Empty Then
                        doneList.Add(syncItem.Key)
                    End If
                Next syncItem

                For Each id As String In doneList
                    cvServiceInfo.SyncWithRemoteNeedUpdate.Remove(id)
                Next id


                ' True means the pass completed, not that any record was synced.
                Return True

            Catch ex As System.Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{E3C7D043-4346-4417-838F-E21E1CE428DA}")
                Return False

            End Try
        End Function

        ''' <summary>
        ''' Takes records from the sync order list until one syncs, and on success writes that
        ''' record's id into recordId. Each record gets up to MAX_SYNC_TRY attempts. A WebException
        ''' repeats the attempt on the same record. Any other failure, including a Guid.Empty
        ''' result, removes that id from the sync order list and moves on to the next record.
        ''' recordId becomes -1 when the queue yields nothing or an exception escapes. If every
        ''' record retrieved fails with non-web errors, recordId keeps the value the caller passed
        ''' in.
        ''' </summary>
        Public Sub SyncDatabaseWithSingleRecord(ByRef recordId As Integer, ByRef updated As Boolean)
            Dim recordSynced As Boolean = False
            Dim sendExCount As Integer = 0
            Dim syncId As Integer = 0
            Dim checksum As String = String.Empty
            Dim cvServiceInfo As CvSyncState = CvSyncState.GetSyncState()

            Try

                ' The loop ends either when GetNextSyncRecord returns False or through Exit While
                ' after the first successful sync.
                While cvServiceInfo.GetNextSyncRecord(checksum, syncId)

                    ' Marks that the queue produced at least one record, which prevents the -1
                    ' result below even if that record then fails.
                    recordSynced = True

                    For catchedTimes As Integer = 0 To MAX_SYNC_TRY - 1
                        Try
                            Dim syncGuid As Guid = Me.SyncRecordWithRemoteDatabase(syncId, updated)
                            If syncGuid <> Guid.Empty Then
                                recordId = syncId
                            Else
                                ' Turning an empty result into an exception routes it to the
                                ' general catch below, which drops the id from the sync order list
                                ' instead of retrying it.
                                Throw New Exception(String.Format("Failed to sync record with remote server. Record Id: {0}", syncId))
                            End If

                            ' Exit While leaves both loops at once, so only one record is synced
                            ' per call.
                            Exit While

                        Catch ex As System.Threading.ThreadAbortException
                            Throw

                        Catch ex As WebException
                            ' This counter is not reset per record. For example, two WebExceptions
                            ' on one record followed by one WebException on the next reach 3 and
                            ' rethrow, and the outer catch then sets recordId to -1.
                            sendExCount += 1
                            ServiceLog.RecordMessage(ex, Nothing, "{37A9B0AB-55B2-4538-91EF-EE9BFA1700CC}")

                            If (sendExCount >= MAX_SYNC_TRY) Then
                                Throw
                            End If

                        Catch ex As Exception
                            ServiceLog.RecordMessage(ex, Nothing, "{CD4A9BBC-E248-4079-881E-21995C47B502}")
                            ' Non-network failures, such as missing files or checksums thrown by
                            ' the validation helpers, remove the record from the order so the same
                            ' record is not picked again by the next GetNextSyncRecord.
                            cvServiceInfo.RemoveFromSyncOrderListByID(syncId)
                            ' Exit For ends the retries for this record only; the While loop goes
                            ' on to fetch the next record.
                            Exit For
                        End Try
                    Next catchedTimes

                End While

                If Not recordSynced Then
                    recordId = -1
                End If

            Catch ex As System.Threading.ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "An error occurred while synchronising a single record to Online.", "{2426FF70-957C-4e02-AF9D-F82313A1020D}")
                recordId = -1

            End Try

        End Sub

        ''' <summary>
        ''' Syncs one record using a data source that this method opens and disposes itself. The
        ''' checksum Guid is computed first. The record is then validated and refreshed, read into a
        ''' ClkPackage and sent. The result is compared with the computed checksum: Guid.Empty or a
        ''' mismatch returns Guid.Empty, and a match returns the checksum and queues the record for
        ''' links. Validation exceptions are not caught here, so they reach the caller after Finally
        ''' disposes the source.
        ''' </summary>
        Public Function SyncRecordWithRemoteDatabase(ByVal recordId As Integer, ByRef updated As Boolean) As Guid
            Dim cvInfo As CvSyncState = CvSyncState.GetSyncState()
            Dim cvCal As CvHomeCalculator = Me.GetService(Of CvHomeCalculator)()
            Dim dataSource As DirectLibraryOnlineServiceDataSource = Nothing

            Try
                Dim recordGuid As Guid = cvCal.CalculateRecordChecksum(recordId)

                ServiceLog.RecordMessage(Nothing, String.Format("Verifying record {0}...", recordId), "{96AF1A4F-C373-45be-A50A-108E5CFFC113}")

                dataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                dataSource.LoadRecordContent(recordId)

                ' Runs before TryRefreshRecord so that a chapter with no checksum and no usable
                ' file stops the sync before any refresh is attempted.
                CheckIfFileMissing(dataSource, recordId)

                'Try to refresh the record
                dataSource.TryRefreshRecord(recordId)

                ' After the refresh, every chapter must have a checksum; otherwise this throws and
                ' nothing is sent.
                CheckIfChecksumMissing(dataSource, recordId)

                Dim resultGuid As Guid = Guid.Empty
                Using cvPkg As New ClkPackage
                    cvPkg.ReadLibraryRecord(recordId, dataSource)

                    'Try sending the record
                    Dim syncManager As RecordSyncManager = Me.GetService(Of RecordSyncManager)()
                    ' updated is decided before sending. It is False when RecordSyncManager
                    ' already sees this id and meta value as synced, and True when the send is
                    ' expected to change something remote.
                    If syncManager.IsRecordSync(cvPkg.ID, cvPkg.MetaValue) Then
                        updated = False
                    Else
                        updated = True
                    End If

                    ' The False argument is passed by the normal path. The resend in
                    ' GetHomeLinksWmvWithSyncCheck passes True.
                    resultGuid = syncManager.SyncRecord(cvPkg, False)

                End Using

                Dim recordGuidString As String = recordGuid.ToString()

                If resultGuid = Guid.Empty Then
                    ServiceLog.RecordMessage(Nothing, String.Format("Cannot send video information to remote database. Network service is unreachable. Record ID: {0}.", recordId), "{C0DE7212-724B-450b-A756-D66E5FBEEB2B}")

                    ' On an unreachable service the record is still removed from the sync order by
                    ' checksum, so it is not retried from that list until something queues it
                    ' again.
                    cvInfo.RemoveFromSyncOrderListByChecksum(recordGuidString)

                    Return Guid.Empty

                ElseIf resultGuid = recordGuid Then
                    ServiceLog.RecordMessage(Nothing, String.Format("Video information sent to remote server. Record ID: {0}.", recordId), "{72C34796-53D4-41d2-A57D-4389F57C75D9}")

                    cvInfo.RemoveFromSyncOrderListByChecksum(recordGuidString)

                    ' The ContainsKey check avoids the ArgumentException that Dictionary.Add
                    ' throws on a duplicate key when the same record syncs twice before its links
                    ' are fetched.
                    If Not cvInfo.SyncWithRemoteNeedLinkPriority.ContainsKey(recordGuidString) Then
                        cvInfo.SyncWithRemoteNeedLinkPriority.Add(recordGuidString, recordId)
                    End If

                    Return resultGuid
                Else
                    ServiceLog.RecordMessage(Nothing, String.Format("Sync failed result checksum is different. Record ID: {0}", recordId), "{E34F4A90-BD5D-4598-9AD7-982005418FA2}")

                    Return Guid.Empty
                End If

            Finally
                If dataSource IsNot Nothing Then
                    dataSource.Dispose()
                End If

            End Try

        End Function

        ''' <summary>
        ''' Same steps and results as the other overload, but with a data source the caller owns.
        ''' The caller must already have loaded the record content, because this overload skips
        ''' LoadRecordContent and never disposes the source.
        ''' </summary>
        Public Function SyncRecordWithRemoteDatabase(ByVal datasource As DirectLibraryOnlineServiceDataSource, ByVal recordId As Integer, ByRef updated As Boolean) As Guid
            Dim cvInfo As CvSyncState = CvSyncState.GetSyncState()
            Dim cvCal As CvHomeCalculator = Me.GetService(Of CvHomeCalculator)()

            Dim recordGuid As Guid = cvCal.CalculateRecordChecksum(recordId)

            ServiceLog.RecordMessage(Nothing, String.Format("Verifying licenced record {0}...", recordId), "{588D21D0-C208-4F7C-9DE6-9D68217713C6}")

            CheckIfFileMissing(datasource, recordId)

            'Try to refresh the record
            datasource.TryRefreshRecord(recordId)

            CheckIfChecksumMissing(datasource, recordId)

            Dim resultGuid As Guid = Guid.Empty

            Using cvPkg As New ClkPackage
                cvPkg.ReadLibraryRecord(recordId, datasource)

                'Try sending the record
                Dim syncManager As RecordSyncManager = Me.GetService(Of RecordSyncManager)()
                If syncManager.IsRecordSync(cvPkg.ID, cvPkg.MetaValue) Then
                    updated = False
                Else
                    updated = True
                End If

                resultGuid = syncManager.SyncRecord(cvPkg, False)
            End Using

            Dim recordGuidString As String = recordGuid.ToString()

            If resultGuid = Guid.Empty Then
                ServiceLog.RecordMessage(Nothing, String.Format("Cannot send video information to remote database. Network service is unreachable, record: {0}.", recordId), "{BFFFCD57-E195-4078-A75C-67F68A63E31D}")

                cvInfo.RemoveFromSyncOrderListByChecksum(recordGuidString)

                Return Guid.Empty

            ElseIf resultGuid = recordGuid Then
                ServiceLog.RecordMessage(Nothing, String.Format("Video information sent to remote server, record: {0}.", recordId), "{B78C0C5A-7A77-4805-A65B-1AED435C54F1}")

                cvInfo.RemoveFromSyncOrderListByChecksum(recordGuidString)

                If Not cvInfo.SyncWithRemoteNeedLinkPriority.ContainsKey(recordGuidString) Then
                    cvInfo.SyncWithRemoteNeedLinkPriority.Add(recordGuidString, recordId)
                End If

                Return resultGuid
            Else
                ServiceLog.RecordMessage(Nothing, String.Format("Sync failed result checksum is different. Record: {0}", recordId), "{06BF5710-0AEC-4FBB-9B3D-6FE1A55A1B25}")

                Return Guid.Empty
            End If

        End Function
#End Region

#End Region

#Region "Private methods"

#Region "Create record links"
        ''' <summary>
        ''' Runs CreateRecordLinks with the sync check for every entry, where the key is the record
        ''' checksum string and the value is the record id. Entries that got links are removed from
        ''' the caller's dictionary afterwards. A failure on one entry is logged and the loop
        ''' continues.
        ''' </summary>
        Private Function GetLinksByList(ByRef lpListRecords As Dictionary(Of String, Integer), ByVal location As DataLocations) As Boolean
            Dim hasAnyLink As Boolean = False
            Dim lstDone As New List(Of String)

            Try
                For Each kvp As KeyValuePair(Of String, Integer) In lpListRecords
                    Try
                        If Me.CreateRecordLinks(kvp.Value, True, location) Then
                            lstDone.Add(kvp.Key)
                        End If

                    Catch ex As ThreadAbortException
                        Throw

                    Catch ex As Exception
                        ServiceLog.RecordMessage(ex, Nothing, "{571FFF32-3F0E-40f7-BBA1-2FFC9FC52FC0}")

                    End Try
                Next kvp

                ' Taken before the removals, so this is True whenever the list was non-empty on
                ' entry, even if no link was created. For example, 3 entries with 0 successes
                ' still give True.
                hasAnyLink = (lpListRecords.Count > 0)

                ' Deletion is deferred until after the For Each, because changing the dictionary
                ' during enumeration would throw.
                For Each checksum As String In lstDone
                    If lpListRecords.ContainsKey(checksum) Then
                        lpListRecords.Remove(checksum)
                    End If
                Next checksum

                Return hasAnyLink

            Catch ex As ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while getting sync record links.", "{D691DABC-D2FA-42be-8D12-68FD4768323B}")
                Return False

            End Try
        End Function

        ''' <summary>
        ''' Returns True only when the package's media list is non-empty and every file has a
        ''' checksum that FileSyncManager reports as synced for the given location. The first
        ''' unsynced or checksum-less file stops the scan, so later files get no status broadcast. A
        ''' package type other than Video or Audio skips all checks and returns True.
        ''' </summary>
        Private Function AllChaptersMarkedAsSync(ByVal clkPkg As ClkPackage, ByVal location As DataLocations) As Boolean
            If (clkPkg.Package_Type = ClkPackage.ObjectType.Video) Then
                If clkPkg.Chapters Is Nothing OrElse clkPkg.Chapters.Count = 0 Then
                    Return False
                End If
            End If

            If (clkPkg.Package_Type = ClkPackage.ObjectType.Audio) Then
                If clkPkg.Audios Is Nothing OrElse clkPkg.Audios.Count = 0 Then
                    Return False
                End If
            End If

            Dim fileSyncManager As FileSyncManager = Me.GetService(Of FileSyncManager)()
            If (clkPkg.Package_Type = ClkPackage.ObjectType.Video) Then
                For Each chapter As ClkPackage.Chapter In clkPkg.Chapters
                    If (String.IsNullOrEmpty(chapter.Checksum)) Then
                        Return False
                    Else
                        ' Each checked file is first broadcast at 0 percent, then as Queued at 0
                        ' or as Uploaded at 100, depending on the remote data state.
                        FileStateBroadcaster.SendFileState(chapter.ID, 0, "Checking upload status")
                        If Not (fileSyncManager.IsDataSync(chapter.Checksum, True, location)) Then
                            FileStateBroadcaster.SendFileState(chapter.ID, 0, "Queued")
                            Return False
                        Else
                            FileStateBroadcaster.SendFileState(chapter.ID, 100, "Uploaded")
                        End If
                    End If
                Next chapter
            ElseIf (clkPkg.Package_Type = ClkPackage.ObjectType.Audio) Then
                For Each audio As ClkPackage.Audio In clkPkg.Audios
                    If (String.IsNullOrEmpty(audio.Checksum)) Then
                        Return False
                    Else
                        FileStateBroadcaster.SendFileState(audio.ID, 0, "Checking upload status")
                        If Not (fileSyncManager.IsDataSync(audio.Checksum, True, location)) Then
                            FileStateBroadcaster.SendFileState(audio.ID, 0, "Queued")
                            Return False
                        Else
                            FileStateBroadcaster.SendFileState(audio.ID, 100, "Uploaded")
                        End If
                    End If
                Next audio
            End If

            Return True
        End Function

        ''' <summary>
        ''' Reads the record and drops the stored data sync info for each video chapter that has a
        ''' checksum. Audio entries are not touched, and chapters without a checksum are skipped.
        ''' </summary>
        Private Sub ClearChapterSyncMark(ByVal datasource As ICvdbReader, ByVal recordId As Integer)
            Dim fileSyncManager As FileSyncManager = Me.GetService(Of FileSyncManager)()

            Using cvPkg As New ClkPackage
                cvPkg.ReadLibraryRecord(recordId, datasource)

                For Each chapter As ClkPackage.Chapter In cvPkg.Chapters
                    If Not String.IsNullOrEmpty(chapter.Checksum) Then
                        fileSyncManager.RemoveDataSyncInfo(chapter.Checksum)
                    End If
                Next chapter

            End Using
        End Sub

        ''' <summary>
        ''' Returns links only for a synchronized record. Stored links are reused when the home
        ''' status already has the CompleteSuccess bit and both links are present. Otherwise all
        ''' files must be uploaded before links are requested. If that request yields nothing, the
        ''' record is sent again with the forced flag, its chapter sync marks are cleared, and the
        ''' links are requested once more. Nothing is returned when any of these steps fails.
        ''' </summary>
        Private Function GetHomeLinksWmvWithSyncCheck(ByVal datasource As ICvdbReader, ByVal id As Integer, ByVal location As DataLocations) As CvLinkInfo
            Dim linkInfo As CvLinkInfo = Nothing

            Using cvPkg As New ClkPackage
                cvPkg.ReadLibraryRecord(id, datasource)

                If Not cvPkg.Synchronized Then
                    Return Nothing
                End If

                ' The status is a bit set, so CompleteSuccess is tested with And; the check is
                ' passed only if that bit is set and both stored links are non-empty.
                If ((cvPkg.HomeStatus And LibraryRecordStatus.CompleteSuccess) > 0) AndAlso _
                    (Not String.IsNullOrEmpty(cvPkg.HomeDirectLink)) AndAlso _
                    (Not String.IsNullOrEmpty(cvPkg.HomeHtmlLink)) Then

                    ServiceLog.RecordMessage(Nothing, String.Format("The content has been uploaded and link retrieved. Record Title: {0}; Record ID: {1}.", cvPkg.Title, id), "{24517525-2C74-41a1-B764-1785BA98A859}")

                    ' Reusing stored links avoids a remote link request. SaveHomeLinks will still
                    ' write these same values back to the record.
                    linkInfo = New CvLinkInfo() With {.DirectLink = cvPkg.HomeDirectLink, .HtmlLink = cvPkg.HomeHtmlLink, .RecordId = cvPkg.ID}
                    Return linkInfo
                End If

                Dim result As Boolean = AllChaptersMarkedAsSync(cvPkg, location)

                ' Until every file reports as uploaded, the record gets no link and stays in its
                ' queue, because GetLinksByList only removes entries that produced links.
                If (result = False) Then
                    Return Nothing
                End If

                ServiceLog.RecordMessage(Nothing, String.Format("Retrieving links for {0} (Record ID: {1})...", cvPkg.Title, id), "{80EC27DB-0580-45fc-8953-BB451F065BFF}")

                linkInfo = GetHomeLinks(id, location)
                If linkInfo IsNot Nothing Then
                    Return linkInfo
                End If

                If (result = True) Then
                    ServiceLog.RecordMessage(Nothing, String.Format("Attempt to re-send video information to remote server {0} ({1}).", cvPkg.Title, cvPkg.ID), "{2101952F-79CC-451C-A079-0AD1CAB0CB8D}")

                    ' The record was already confirmed as synchronized, yet no link came back, so
                    ' the record information is pushed again before the second link request.
                    Me.GetService(Of RecordSyncManager)().SyncRecord(cvPkg, True)

                    ClearChapterSyncMark(datasource, id)

                    ServiceLog.RecordMessage(Nothing, String.Format("Attempt to re-send links information for {0} ({1}) ({2}.", cvPkg.Title, id, libInfo.HomeUser.UserName), "{A14153A0-F297-4584-856B-7FFFF41510F8}")
                    linkInfo = GetHomeLinks(id, location)

                    If linkInfo IsNot Nothing Then
                        Return linkInfo
                    End If
                End If
            End Using

            Return Nothing
        End Function

        ''' <summary>
        ''' Asks CvHomeAdmin, through the home user's proxy and user name, for the direct link keyed
        ''' by the record checksum, and asks for the embedded link only if a direct link came back.
        ''' The result has a value only when both strings are non-empty; a direct link without an
        ''' embedded one gives Nothing.
        ''' </summary>
        Private Function GetHomeLinks(ByVal recordId As Integer, ByVal location As DataLocations) As CvLinkInfo
            Dim wmvLink As String = Nothing
            Dim wmvEmbeddedLink As String = Nothing
            Dim libInfo As ILibraryServerInfo = CvSyncState.LibraryInfo
            ' The remote side is addressed by the same checksum Guid that
            ' SyncRecordWithRemoteDatabase compares against, formatted with Guid.ToString.
            Dim recordChecksum As String = Me.GetService(Of CvHomeCalculator)().CalculateRecordChecksum(recordId).ToString()

            Using homeAdmin As New CvHomeAdmin
                homeAdmin.Proxy = libInfo.HomeUser.Proxy

                RecordStateBroadcaster.SendRecordState(recordId, "Generating links...", True)

                wmvLink = homeAdmin.GetVideoLinkForLibraryInThread(recordChecksum, libInfo.HomeUser.UserName, location)

                If Not String.IsNullOrEmpty(wmvLink) Then

                    ServiceLog.RecordMessage(Nothing, String.Format("Link retrieved, record  {0}, URL: {1}.", recordId, wmvLink), "{87C1D204-B4FD-48f7-8AF8-F6B3922EBF8C}")

                    wmvEmbeddedLink = homeAdmin.GetEmbeddedVideoLinkForLibraryInThread(recordChecksum, libInfo.HomeUser.UserName, location)

                    If Not String.IsNullOrEmpty(wmvEmbeddedLink) Then

                        ServiceLog.RecordMessage(Nothing, String.Format("Embedded link retrieved, record: {0}, embedded Link: {1}.", recordId, wmvEmbeddedLink), "{07216C6A-7192-4a06-A83A-FA71317C55E1}")
                        Return New CvLinkInfo() With {.DirectLink = wmvLink, .HtmlLink = wmvEmbeddedLink, .RecordId = recordId}

                    End If

                End If

            End Using

            Return Nothing
        End Function

        ''' <summary>
        ''' Writes both links into the record through TryToDo. The converted cache files are then
        ''' deleted unless KeepConvertedFile is set, and the direct link is broadcast as generated.
        ''' Any exception is logged and not rethrown, so callers cannot tell from this method
        ''' whether the save worked.
        ''' </summary>
        Private Sub SaveHomeLinks(ByVal datasource As DirectLibraryOnlineServiceDataSource, ByVal linkInfo As CvLinkInfo, ByVal location As DataLocations)
            Dim cvServiceInfo As CvSyncState = CvSyncState.GetSyncState()

            Try
                TryToDo(Sub() datasource.UpdateRecordHomeLinks(linkInfo.RecordId, linkInfo.DirectLink, linkInfo.HtmlLink))

                ' Deleting happens only after the link update call, so converted files are still
                ' present if that update throws.
                If Not cvServiceInfo.KeepConvertedFile Then
                    RemoveTemporaryHomeFile(datasource, linkInfo.RecordId, location)
                End If

                RecordStateBroadcaster.SendRecordState(linkInfo.RecordId, linkInfo.DirectLink, "Links generated")

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, String.Format("An error occurred while saving home links for Record {0}.", linkInfo.RecordId), "{9CD16156-DDFE-460F-9165-0876EDFBD223}")
            End Try
        End Sub
#End Region

#Region "Sync with remote server"
        ''' <summary>
        ''' Checks a record before sending it. The record must have at least one chapter. An audio
        ''' record must have only supported extensions, with each distinct extension checked once.
        ''' Any chapter still without a checksum must have an existing, non-empty source file. Each
        ''' failure records an error on the package or chapter through ClkPackageWrite and then
        ''' throws. That throw makes SyncDatabaseWithSingleRecord drop the record from the sync
        ''' order.
        ''' </summary>
        Private Sub CheckIfFileMissing(ByVal datasource As ICvdbReader, ByVal recordId As Integer)
            Using cvPkg As New ClkPackage
                cvPkg.ReadLibraryRecord(recordId, datasource)

                If (cvPkg.Package_Type = ClkPackage.ObjectType.Video) Then
                    If (cvPkg.Chapters Is Nothing OrElse cvPkg.Chapters.Count = 0) Then
                        ClkPackageWrite.RecordNoChapterFoundError(cvPkg)
                        Throw New Exception(String.Format("This video doesn't have any chapter: ({0}){1}", cvPkg.ID, cvPkg.Title))
                    End If
                End If

                If (cvPkg.Package_Type = ClkPackage.ObjectType.Audio) Then
                    If (cvPkg.Audios Is Nothing OrElse cvPkg.Audios.Count = 0) Then
                        ClkPackageWrite.RecordNoChapterFoundError(cvPkg)
                        Throw New Exception(String.Format("This audio doesn't have any chapter: ({0}){1}", cvPkg.ID, cvPkg.Title))
                    End If
                End If

                If (cvPkg.Package_Type = ClkPackage.ObjectType.Audio) Then
                    ' Unlike the other failures here, this check applies to chapters that already
                    ' have a checksum too, since it looks at every audio extension.
                    Dim notSupportedAudio As List(Of String) = VideoUtility.GetUnSupportedAudioTypes(cvPkg.Audios.Select(Function(audio) audio.Extension).Distinct().ToList())
                    If (notSupportedAudio.Count > 0) Then
                        ClkPackageWrite.RecordAudioChapterFileTypeNotSupportedError(cvPkg)
                        Throw New Exception(String.Format("This audio title contains chapters that have unsupported audio type (ID: {0}; Title: {1}): {2}", cvPkg.ID, cvPkg.Title, String.Join(", ", notSupportedAudio)))
                    End If
                End If

                If (cvPkg.Package_Type = ClkPackage.ObjectType.Video) Then
                    For Each chapter As ClkPackage.Chapter In cvPkg.Chapters
                        ' A chapter that already has a checksum skips the file checks here, so its
                        ' source file may be absent without stopping the sync.
                        If (String.IsNullOrEmpty(chapter.Checksum)) Then
                            If (String.IsNullOrEmpty(chapter.Path)) OrElse (Not File.Exists(chapter.Path)) Then
                                ClkPackageWrite.RecordFileNotFoundError(chapter)
                                Throw New Exception(String.Format("Chapter file is missing. {0}", ClkPackageRead.GetInfo(chapter)))
                            End If

                            Dim fileInfo As New FileInfo(chapter.Path)
                            If fileInfo.Length = 0 Then
                                ClkPackageWrite.RecordFileLengthZeroError(chapter)
                                ' IOException is not a WebException, so in
                                ' SyncDatabaseWithSingleRecord a zero-length file is not retried.
                                Throw New IOException(String.Format("Chapter file size is zero. {0}", ClkPackageRead.GetInfo(chapter)))
                            End If
                        End If
                    Next chapter
                ElseIf (cvPkg.Package_Type = ClkPackage.ObjectType.Audio) Then
                    For Each audio As ClkPackage.Audio In cvPkg.Audios
                        If (String.IsNullOrEmpty(audio.Checksum)) Then
                            If (String.IsNullOrEmpty(audio.Path)) OrElse (Not File.Exists(audio.Path)) Then
                                ClkPackageWrite.RecordFileNotFoundError(audio)
                                Throw New Exception(String.Format("Audio chapter file is missing. {0}", ClkPackageRead.GetInfo(audio)))
                            End If

                            Dim fileInfo As New FileInfo(audio.Path)
                            If fileInfo.Length = 0 Then
                                ClkPackageWrite.RecordFileLengthZeroError(audio)
                                Throw New IOException(String.Format("Audio chapter file size is zero. {0}", ClkPackageRead.GetInfo(audio)))
                            End If
                        End If
                    Next audio
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Runs after TryRefreshRecord and reads the record again from the data source. Every
        ''' chapter must now carry a checksum; the first chapter without one gets its error recorded
        ''' and stops the sync with an exception.
        ''' </summary>
        Private Sub CheckIfChecksumMissing(ByVal datasource As ICvdbReader, ByVal recordId As Integer)
            Using cvPkg As New ClkPackage
                cvPkg.ReadLibraryRecord(recordId, datasource)

                If (cvPkg.Package_Type = ClkPackage.ObjectType.Video) Then
                    If (cvPkg.Chapters Is Nothing OrElse cvPkg.Chapters.Count = 0) Then
                        Throw New Exception(String.Format("Video doesn't have any chapter. Record ID: {0}; Record Title: {1}", cvPkg.ID, cvPkg.Title))
                    End If
                End If

                If (cvPkg.Package_Type = ClkPackage.ObjectType.Audio) Then
                    If (cvPkg.Audios Is Nothing OrElse cvPkg.Audios.Count = 0) Then
                        Throw New Exception(String.Format("Audio doesn't have any chapter. Record ID: {0}; Record Title: {1}", cvPkg.ID, cvPkg.Title))
                    End If
                End If

                If (cvPkg.Package_Type = ClkPackage.ObjectType.Video) Then
                    For Each chapter As ClkPackage.Chapter In cvPkg.Chapters
                        If (String.IsNullOrEmpty(chapter.Checksum)) Then
                            ClkPackageWrite.RecordDatabaseEntryNotUpdatedError(chapter)
                            Throw New Exception(String.Format("Video chapter checksum is missing. {0}", ClkPackageRead.GetInfo(chapter)))
                        End If
                    Next chapter
                ElseIf (cvPkg.Package_Type = ClkPackage.ObjectType.Audio) Then
                    For Each audio As ClkPackage.Audio In cvPkg.Audios
                        If (String.IsNullOrEmpty(audio.Checksum)) Then
                            ClkPackageWrite.RecordDatabaseEntryNotUpdatedError(audio)
                            Throw New Exception(String.Format("Audio chapter checksum is missing. {0}", ClkPackageRead.GetInfo(audio)))
                        End If
                    Next audio
                End If
            End Using
        End Sub

        ''' <summary>
        ''' Deletes the converted copy of each chapter or audio file that has a checksum from the
        ''' local cache directory, using the path built by FilePathFinder for that checksum,
        ''' location and media type. Each file is handled in its own Try, so one failed delete is
        ''' logged and the rest still go ahead.
        ''' </summary>
        Private Sub RemoveTemporaryHomeFile(ByVal datasource As ICvdbReader, ByVal recordId As Integer, _
                                            ByVal location As DataLocations)
            Dim convertedDirectory As String = libInfo.LocalCacheDataPath

            Using cvPkg As New ClkPackage
                cvPkg.ReadLibraryRecord(recordId, datasource)

                If (cvPkg.Package_Type = ClkPackage.ObjectType.Video) Then
                    For Each chapter As ClkPackage.Chapter In cvPkg.Chapters
                        Dim fileChecksum As String = chapter.Checksum
                        Dim deleteFile As FileInfo = Nothing
                        Try
                            If (Not String.IsNullOrEmpty(chapter.Checksum)) Then
                                deleteFile = New FileInfo(FilePathFinder.GetConvertedFilePath(convertedDirectory, fileChecksum, location, ClkPackage.ObjectType.Video))
                                If (deleteFile.Exists) Then
                                    ' Resetting the attributes to Normal first matters because
                                    ' FileInfo.Delete throws on a read-only file.
                                    deleteFile.Attributes = FileAttributes.Normal
                                    deleteFile.Delete()
                                End If
                            End If

                        Catch ex As ThreadAbortException
                            Throw

                        Catch ex As Exception
                            ServiceLog.RecordMessage(ex, "An error occurred while deleting uploaded video file. File Checksum: " & chapter.Checksum, "{B712F29E-F7DE-401c-A2AC-A6A701451233}")

                        End Try
                    Next chapter
                ElseIf (cvPkg.Package_Type = ClkPackage.ObjectType.Audio) Then
                    For Each chapter As ClkPackage.Audio In cvPkg.Audios
                        Dim fileChecksum As String = chapter.Checksum
                        Dim deleteFile As FileInfo = Nothing
                        Try
                            If (Not String.IsNullOrEmpty(chapter.Checksum)) Then
                                deleteFile = New FileInfo(FilePathFinder.GetConvertedFilePath(convertedDirectory, fileChecksum, location, ClkPackage.ObjectType.Audio))
                                If (deleteFile.Exists) Then
                                    deleteFile.Attributes = FileAttributes.Normal
                                    deleteFile.Delete()
                                End If
                            End If

                        Catch ex As ThreadAbortException
                            Throw

                        Catch ex As Exception
                            ServiceLog.RecordMessage(ex, "An error occurred while deleting uploaded audio file. File Checksum: " & chapter.Checksum, "{1B1A0AB2-9E11-49EE-898F-797E1FA008C7}")

                        End Try
                    Next chapter
                End If
            End Using
        End Sub

        ''' <summary>
        ''' The error flag of Obsolete is set, so any call to this method fails to compile.
        ''' </summary>
        <Obsolete("Don't need to update the home status to remove record from upload queue.", True)>
        Private Function FilterDatabaseFaultyVideos() As Boolean
            Dim affected As Integer = 0
            Dim query As String = String.Empty

            Try
                query = "UPDATE CV_Videos SET HomeStatus = HomeStatus - {0} WHERE (HomeStatus \ {1}) MOD 2 = 1 AND (HomeStatus \ {2}) MOD 2 = 1 "
                ' The formatted query subtracts 1 from HomeStatus where both the 1 bit and the 16
                ' bit are set. For example, 17 gives 17 \ 1 = 17, odd, and 17 \ 16 = 1, odd, so it
                ' becomes 16. A value of 1 gives 1 \ 16 = 0, even, so it is left unchanged.
                query = String.Format(query, 1, 1, 16)

                affected = hdlDbConn.ExecuteNonQuery(query)

                If affected > 0 Then
                    ServiceLog.RecordMessage(Nothing, CStr(affected) & " video(s) is(are) filtered out.", "{B6EE9755-6201-4543-A700-15D00C685B82}", LogLevel.Warnings)
                End If

                Return True

            Catch ex As ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while setting all of the unconvertible videos to desync.", "{29EB4BDC-F73E-46fc-9B59-27B169AD93C7}")
                Return False

            End Try
        End Function
#End Region

#Region "Sync status"
        ''' <summary>
        ''' Broadcasts the upload state of the files in the priority queue and then the standard
        ''' queue, skipping any empty queue. The results of the per-list calls are ignored and this
        ''' always returns True. Neither queue is changed.
        ''' </summary>
        Public Function GetDataSyncStatus(ByVal location As DataLocations) As Boolean
            Dim state As CvSyncState = CvSyncState.GetSyncState()

            If (state.SyncWithRemoteNeedLinkPriority.Count > 0) Then
                ServiceLog.RecordMessage(Nothing, String.Format("Retrieving video upload status from priority queue... {0}", state.SyncWithRemoteNeedLinkPriority.Count), "{6D15137D-DCB9-4D14-8773-04D7B5ABE3E4}")
                GetDataSyncStatus(state.SyncWithRemoteNeedLinkPriority, location)
            End If

            If (state.SyncWithRemoteNeedLink.Count > 0) Then
                ServiceLog.RecordMessage(Nothing, String.Format("Retrieving video upload status from standard queue... {0}", state.SyncWithRemoteNeedLink.Count), "{AA29CD3A-3708-4D5A-BC2C-0E235917DC35}")
                GetDataSyncStatus(state.SyncWithRemoteNeedLink, location)
            End If

            Return True
        End Function

        ''' <summary>
        ''' Loads all library videos into a single data source, then broadcasts a status for every
        ''' video chapter that has a checksum in each listed record. Unlike AllChaptersMarkedAsSync,
        ''' it does not stop at the first unsynced file. Any failure ends the whole list, logs the
        ''' error and returns False; the data source opened here is not disposed by this method.
        ''' </summary>
        Private Function GetDataSyncStatus(ByVal dataList As Dictionary(Of String, Integer), ByVal location As DataLocations) As Boolean
            Dim datasource As DirectLibraryOnlineServiceDataSource = Nothing
            Dim fileSyncManager As FileSyncManager = Me.GetService(Of FileSyncManager)()

            Try
                datasource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                datasource.LoadAllLibraryVideos(LibraryAllRecordType.Videos, True)

                For Each kvp As KeyValuePair(Of String, Integer) In dataList
                    Using pkg As New ClkPackage
                        pkg.ReadLibraryRecord(kvp.Value, datasource)

                        For Each chapter As ClkPackage.Chapter In pkg.Chapters
                            If (Not String.IsNullOrEmpty(chapter.Checksum)) Then
                                FileStateBroadcaster.SendFileState(chapter.ID, 0, "Checking upload status")
                                If Not (fileSyncManager.IsDataSync(chapter.Checksum, True, location)) Then
                                    FileStateBroadcaster.SendFileState(chapter.ID, 0, "Queued")
                                Else
                                    FileStateBroadcaster.SendFileState(chapter.ID, 100, "Uploaded")
                                End If
                            End If
                        Next chapter
                    End Using
                Next kvp

                Return True

            Catch ex As ThreadAbortException
                Throw

            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while getting data sync status.", "{177039F2-86F1-4A0E-BAF2-CB2C3CF5E61E}")
                Return False

            End Try
        End Function
#End Region

#Region "Binary data removal"
        ''' <summary>
        ''' Opens a writer on the database file used by the data source and sets the file status of
        ''' the record's chapters to BinaryDataRemoved. The Using block closes the writer when done.
        ''' </summary>
        Private Sub FlagVideoForBinaryDataRemoval(ByVal datasource As DirectLibraryOnlineServiceDataSource, ByVal recordId As Integer)
            Dim binaryDirPath As String = datasource.BinaryDirPath
            Dim databaseFilePath As String = datasource.DatabaseFilePath
            Dim binaryRemovalFileStatus As LibraryFileStatus = LibraryFileStatus.BinaryDataRemoved

            Using cvDb As New CvdbWriter(databaseFilePath)
                cvDb.AcceptConcurrencyIssue = True
                cvDb.BinaryDataPath = binaryDirPath
                cvDb.UpdateChapterFileStatus(recordId, CInt(binaryRemovalFileStatus))
            End Using
        End Sub

        ''' <summary>
        ''' Returns False without side effects when the home user lacks the feature, the record is
        ''' audio, or it has no chapters. Otherwise the chapter checksums, in chapter number order,
        ''' and the record's data location are taken from the package. When RecordSyncManager
        ''' confirms those files as synced, the method returns True, and if the FileDownloaded
        ''' status bit is set the chapters are also flagged and that bit is updated with False.
        ''' </summary>
        Private Function TryToFlagVideoForBinaryDataRemoval(ByVal datasource As DirectLibraryOnlineServiceDataSource, ByVal recordId As Integer) As Boolean

            'Binary data removal requires the licence feature.
            If Not CvSyncState.LibraryInfo.HomeUser.IsBinaryDataRemovalEnabled Then
                Return False
            End If

            Dim cvServiceInfo As CvSyncState = CvSyncState.GetSyncState()

            Dim checksums() As String = Nothing
            Dim fileLocation As DataLocations = Nothing
            Dim currentHomeStatus As Integer = 0
            Using pkg As New ClkPackage
                pkg.ReadLibraryRecord(recordId, datasource)

                If (pkg.Package_Type = ClkPackage.ObjectType.Audio) Then
                    Return False
                End If

                If (pkg.Chapters Is Nothing) OrElse (pkg.Chapters.Count <= 0) Then
                    Return False
                End If

                ' The status, checksums and location are copied into locals so the package can be
                ' disposed before the remote sync check.
                currentHomeStatus = pkg.HomeStatus
                checksums = (From chapter As ClkPackage.Chapter In pkg.Chapters Order By chapter.Number Select chapter.Checksum).ToArray()
                fileLocation = cvServiceInfo.GetDataLocation(pkg)
            End Using

            If (Me.GetService(Of RecordSyncManager)().IsRecordFileSync(recordId, checksums, fileLocation)) Then

                ' A synced record without the FileDownloaded bit still returns True even though
                ' nothing is flagged.
                If (currentHomeStatus And LibraryRecordStatus.FileDownloaded) > 0 Then
                    FlagVideoForBinaryDataRemoval(datasource, recordId)
                    datasource.UpdateRecordHomeStatus(recordId, LibraryRecordStatus.FileDownloaded, False)
                End If

                Return True
            End If

            Return False
        End Function
#End Region

#End Region

#Region "Class CvLinkInfo"
        ''' <summary>
        ''' Carries the record id with its direct and embedded links from GetHomeLinks, or from
        ''' values already stored on the package, to SaveHomeLinks.
        ''' </summary>
        Public Class CvLinkInfo
            Public Property RecordId As Integer
            Public Property DirectLink As String
            Public Property HtmlLink As String
        End Class
#End Region

    End Class

End Namespace
