' Drives the upload-mode conversion loop: it repeatedly picks the next chapter whose file is not
' yet synced, starts converting it, and, when nothing is left to convert, asks the database sync
' for one more record. Records wait in the shared sync state's priority and normal dictionaries,
' which map a record checksum to a record ID; GetNextChapter drains the priority dictionary first,
' and RemoveFromProcessingQueue drops a record from both. Converted files are registered in the
' sync state's ConvertedFiles by chapter checksum, either when a converter finishes or when an
' existing or cached copy is found. They are archived to the local cache only when the home user
' has caching enabled. Chapters whose files fail the disk check are remembered in separate video
' and audio skip lists that expire after seven days.
Imports System.IO
Imports System.Net
Imports System.Threading
Imports ElvaRia.Upload.Components
Imports ElvaRia.Data.Local
Imports ElvaRia.Upload.Components.Data
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Net
Imports ElvaRia.Upload.Service.Log
Imports FenviNor

Namespace Controller.Conversion
    ''' <summary>
    ''' Runs on a worker thread through Run. The constructor registers the helper services that Run
    ''' and GetNextChapterFromList later fetch with GetService.
    ''' </summary>
    Friend Class CvConversionControllerSync
        Inherits CvConversionController

        ''' <summary>
        ''' Tick count for the retry window in ConvertNextChapter: 300,000,000 ticks of 100 ns each
        ''' is 30 seconds.
        ''' </summary>
        Private Const MAX_GET_CHAPTER_TRY As Long = 300000000 ' 30 seconds

        ''' <summary>
        ''' Result of a chapter search: the record's ID and its checksum key from the sync
        ''' dictionary, plus the ID of the video or audio chapter to convert.
        ''' </summary>
        Private Class CvChapterInfo
            Public Property RecordId As Integer
            Public Property RecordChecksum As String
            Public Property ChapterId As Integer
        End Class

        ''' <summary>
        ''' GUID identities for the two skip lists built in CreateNewChapterIdList and
        ''' CreateNewAudioChapterIdList. Video and audio use separate lists, so their chapter IDs
        ''' are tracked apart.
        ''' </summary>
        Private Const RECORD_LIST_ID As String = "{7DF20D28-ABAB-46BC-AC57-4650591B4720}"
        Private Const AUDIO_RECORD_LIST_ID As String = "{4F958EEA-4C50-4BE6-B6E4-9E5B13D18543}"
        ''' <summary>
        ''' Video chapter IDs whose physical file failed PhysicalFileStatusValid. Any record
        ''' containing one is dropped from the queue without rechecking the disk until the list
        ''' expires and Run resets it.
        ''' </summary>
        Private skipChapterIdList As NumberList
        Private _skipAudioChapterIdList As NumberList = Nothing
        ''' <summary>
        ''' Checksums already confirmed as synced by FileSyncManager during this controller's
        ''' lifetime, so later scans skip the IsDataSync call for them. Shared by the video and
        ''' audio scans.
        ''' </summary>
        Private uploadedFileList As New List(Of String)

        ''' <summary>
        ''' Main running method of the thread procedure.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub Run()
            ' Result of the last TryToSyncNewRecord: the synced record ID, 0 when none came back,
            ' or -1 when the attempt threw.
            Dim emptyConvStart As Integer = 0
            Dim maxNumOfConverter As Integer = 0
            Dim numOfConverter As Integer = 0

            Dim localTempFileController As CvTempFileController = Nothing

            Try
                OnProcedureStarted(CvEventArgs.Empty)
                ' Expired skip lists are cleared once per run, so chapters skipped for a bad file
                ' are retried after the seven-day valid period.
                If skipChapterIdList.IsExpired Then
                    skipChapterIdList.Reset()
                End If

                If _skipAudioChapterIdList.IsExpired Then
                    _skipAudioChapterIdList.Reset()
                End If

                ' Fetched once; its temp files are cleared after every loop pass and again when
                ' the procedure ends.
                localTempFileController = Me.GetService(Of CvTempFileController)()
                maxNumOfConverter = GetMaximumNumberofConverters()

                ' blStopping is also set by ConvertNextChapter when the thread is aborted.
                Do Until blStopping
                    Try
                        ' Finished converters are disposed first so the count below reflects only
                        ' active ones. At the maximum, the loop waits 4 seconds and checks again
                        ' instead of starting another.
                        DisposeFinishedConverters()

                        numOfConverter = GetNumberOfConverters()
                        If numOfConverter >= maxNumOfConverter Then
                            Thread.Sleep(4000) ' 4 seconds
                            Continue Do
                        End If


                        ' ConvertNextChapter returns True both when a conversion was started and
                        ' when an error was logged. So only a real "nothing to convert" result
                        ' leads to pulling a new record from the database.
                        Dim res As Boolean = ConvertNextChapter()
                        If Not res Then
                            emptyConvStart = TryToSyncNewRecord()
                        End If

                        ' The loop ends only when no chapter was found, the record sync failed
                        ' with -1, and no converter is still running; a sync result of 0 keeps it
                        ' polling. With converters still busy, it waits 4 seconds and tries again.
                        If Not res AndAlso emptyConvStart < 0 Then
                            If numOfConverter > 0 Then
                                Thread.Sleep(4000) ' 4 seconds
                            Else
                                ' Reach here means that there is no conversion carrying out now. So the conversion process is finished.
                                ServiceLog.RecordMessage(Nothing, "No video is found for conversion and upload. Stopping conversion process.", "{DBC118D5-EDB5-4a85-8D21-A6C8536F2689}")
                                Exit Do
                            End If
                        End If
                    Catch ex As ThreadAbortException
                        ' System is terminating this thread. Abort the thread.
                        Throw
                    Catch ex As OperationCanceledException
                        ' The network cancellation raised by ConvertNextChapter leaves the loop
                        ' and reaches the outer handler, which logs it and raises the aborted
                        ' event.
                        Throw
                    Catch ex As Exception
                        ServiceLog.RecordMessage(ex, "Error occurred in conversion monitor.", "{602CB991-353C-4668-A34E-8467082BD3FF}")
                    Finally
                        ' Runs after every pass, including the sleeping and Continue Do paths.
                        localTempFileController.ClearTempFiles()
                    End Try
                Loop

                OnProcedureFinished(CvEventArgs.Empty)
            Catch taex As ThreadAbortException
                ' Listeners are told of the abort, then the exception is rethrown so the runtime
                ' can end the thread.
                OnProcedureAborted(New CvEventArgs(Nothing, taex))
                Throw
            Catch ex As Exception
                ' Fatal error. The thread procedure will be aborted.
                ServiceLog.RecordMessage(ex, "Error occurred while monitoring the sync conversion process.", "{7EB2FC4A-0DA5-4db1-801A-5A3C96276D8B}")
                OnProcedureAborted(New CvEventArgs(Nothing, ex))
            Finally
                ' Any failure in this cleanup is swallowed so it cannot replace the procedure's
                ' own outcome. A throw from ClearTempFiles skips setting the signal, because both
                ' steps share one Try.
                Try
                    If localTempFileController IsNot Nothing Then
                        localTempFileController.ClearTempFiles()
                    End If

                    ' Setting the handle tells any waiter that the procedure has ended, whether it
                    ' finished, aborted or failed.
                    If SignalHandle IsNot Nothing Then
                        SignalHandle.Set()
                    End If
                Catch ex As Exception
                End Try
            End Try
        End Sub

        ''' <summary>
        ''' Try to copy the converted video file to ElvaRia sync folder if it does not exist.
        ''' </summary>
        ''' <param name="filePath"></param>
        ''' <param name="chapter">The ElvaRia Chapter associated to the file.</param>
        ''' <exception cref="ThreadAbortException">Catch this exception and throw immediately.</exception>
        ''' <exception cref="FileNotFoundException">Throws if the file does not exist in cache.</exception>
        ''' <exception cref="Exception">Throws if cannot copy the file.</exception>
        ''' <remarks></remarks>
        Protected Overrides Function TryToCopyConvertedChapter(ByVal filePath As String, ByVal chapter As ClkPackage.Chapter) As Boolean
            ' Reuses a converted video that may already exist. If the converted file exists, it is
            ' registered and, with caching on, archived to the cache when no cached copy is there.
            ' Otherwise a cached copy is restored to the converted path with CopyToSyncFolder.
            ' Returns True only when a converted file is now in place. filePath is used only in
            ' the error message, and errors other than thread abort are logged and give False.
            Dim chapID As Integer = chapter.ID
            Dim convertedFilePath As String = Nothing
            Dim cachedFilePath As String = Nothing
            Dim syncState As CvSyncState = CvSyncState.GetSyncState()
            Dim libraryInfo As ILibraryServerInfo = CvSyncState.LibraryInfo

            Try
                Dim Success As Boolean = False
                Dim chapterChecksum As String = chapter.Checksum
                Dim homeUserLocalPath As String = libraryInfo.LocalCacheDataPath
                Dim destinationType As DataLocations = ConversionDestination

                ' Both paths derive from the chapter checksum and the conversion destination, so
                ' the same checksum always maps to the same converted and cached locations.
                convertedFilePath = FilePathFinder.GetConvertedFilePath(homeUserLocalPath, chapterChecksum, destinationType, ClkPackage.ObjectType.Video)
                cachedFilePath = FilePathFinder.GetCachedFilePath(homeUserLocalPath, chapterChecksum, destinationType)

                If File.Exists(convertedFilePath) Then
                    ' ConvertedFiles is keyed by chapter checksum; this check keeps one entry per
                    ' checksum when the same file is met again.
                    If Not (syncState.ConvertedFiles.ContainsKey(chapter.Checksum)) Then
                        Dim cvFile As New ClkPackage.AttachedFile
                        cvFile.ID = chapID
                        cvFile.Path = convertedFilePath
                        cvFile.RecordID = chapter.RecordID

                        syncState.ConvertedFiles.Add(chapter.Checksum, cvFile)
                    End If

                    Success = True

                    ' Success is already set, so disabled caching only skips the archive step and
                    ' does not fail the method.
                    If Not libraryInfo.HomeUser.IsLocalCacheEnabled Then
                        ServiceLog.RecordMessage(Nothing, "Local caching is disabled. So no converted file will be saved in local cache.", "{FC539B39-C3DB-475D-85E7-039657A6474C}")
                    Else
                        If Not File.Exists(cachedFilePath) Then
                            ArchiveFile(convertedFilePath, chapterChecksum, destinationType)
                        End If
                    End If
                Else
                    ' AndAlso makes CopyToSyncFolder run only when a cached copy exists. If
                    ' neither file exists, the method returns False.
                    If File.Exists(cachedFilePath) AndAlso CopyToSyncFolder(cachedFilePath, chapter.Checksum, ClkPackage.ObjectType.Video) Then
                        If Not (syncState.ConvertedFiles.ContainsKey(chapter.Checksum)) Then
                            Dim cvFile As New ClkPackage.AttachedFile
                            cvFile.ID = chapID
                            ' CopyToSyncFolder wrote the restored file to the converted path, so
                            ' that path is the one registered.
                            cvFile.Path = convertedFilePath
                            cvFile.RecordID = chapter.RecordID

                            syncState.ConvertedFiles.Add(chapter.Checksum, cvFile)
                        End If

                        Success = True
                    End If
                End If

                Return Success
            Catch taex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while trying to copy the converted file for ElvaRia Online sync process. File: " & filePath, "{356DC91F-F9B5-42d1-B9A3-E5079E915FD7}")
                Return False
            End Try
        End Function
        ''' <summary>
        ''' Try to copy the converted audio file to ElvaRia sync folder if it does not exist.
        ''' </summary>
        ''' <param name="filePath"></param>
        ''' <param name="chapter">The ElvaRia Chapter associated to the file.</param>
        ''' <exception cref="ThreadAbortException">Catch this exception and throw immediately.</exception>
        ''' <exception cref="FileNotFoundException">Throws if the file does not exist in cache.</exception>
        ''' <exception cref="Exception">Throws if cannot copy the file.</exception>
        ''' <remarks></remarks>
        Protected Overrides Function TryToCopyConvertedAudioChapter(ByVal filePath As String, ByVal chapter As ClkPackage.Audio) As Boolean
            ' Audio counterpart of TryToCopyConvertedChapter with identical steps. Only the
            ' ObjectType.Audio passed for the converted path and to CopyToSyncFolder differs.
            Dim chapID As Integer = chapter.ID
            Dim convertedFilePath As String = Nothing
            Dim cachedFilePath As String = Nothing
            Dim syncState As CvSyncState = CvSyncState.GetSyncState()
            Dim libraryInfo As ILibraryServerInfo = CvSyncState.LibraryInfo

            Try
                Dim Success As Boolean = False
                Dim chapterChecksum As String = chapter.Checksum
                Dim homeUserLocalPath As String = libraryInfo.LocalCacheDataPath
                Dim destinationType As DataLocations = ConversionDestination

                convertedFilePath = FilePathFinder.GetConvertedFilePath(homeUserLocalPath, chapterChecksum, destinationType, ClkPackage.ObjectType.Audio)
                cachedFilePath = FilePathFinder.GetCachedFilePath(homeUserLocalPath, chapterChecksum, destinationType)

                If File.Exists(convertedFilePath) Then
                    If Not (syncState.ConvertedFiles.ContainsKey(chapter.Checksum)) Then
                        Dim cvFile As New ClkPackage.AttachedFile
                        cvFile.ID = chapID
                        cvFile.Path = convertedFilePath
                        cvFile.RecordID = chapter.RecordID

                        syncState.ConvertedFiles.Add(chapter.Checksum, cvFile)
                    End If

                    Success = True

                    If Not libraryInfo.HomeUser.IsLocalCacheEnabled Then
                        ServiceLog.RecordMessage(Nothing, "Local caching is disabled. So no converted file will be saved in local cache.", "{242533F8-B41B-49CE-80D7-542BE9DD2D0C}")
                    Else
                        If Not File.Exists(cachedFilePath) Then
                            ArchiveFile(convertedFilePath, chapterChecksum, destinationType)
                        End If
                    End If
                Else
                    ' Restoring from cache decrypts the copy when the cached file has the .cache
                    ' extension.
                    If File.Exists(cachedFilePath) AndAlso CopyToSyncFolder(cachedFilePath, chapter.Checksum, ClkPackage.ObjectType.Audio) Then
                        If Not (syncState.ConvertedFiles.ContainsKey(chapter.Checksum)) Then
                            Dim cvFile As New ClkPackage.AttachedFile
                            cvFile.ID = chapID
                            cvFile.Path = convertedFilePath
                            cvFile.RecordID = chapter.RecordID

                            syncState.ConvertedFiles.Add(chapter.Checksum, cvFile)
                        End If

                        Success = True
                    End If
                End If

                Return Success
            Catch taex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "An error occurred while trying to copy the converted audio file for ElvaRia Online sync process. File: " & filePath, "{2627171E-D458-4082-BFAA-61C70FFA0DF0}")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Try to convert the next chapter in conversion work queue.
        ''' </summary>
        ''' <returns>True if there is next chapter eligible for conversion. Return false otherwise.</returns>
        ''' <remarks></remarks>
        Protected Overrides Function ConvertNextChapter() As Boolean
            ' Finds the next chapter and starts converting it. Returns True when a conversion
            ' began or when an unexpected error was logged, and False when no eligible chapter
            ' exists. Network failures that last the whole retry window become an
            ' OperationCanceledException, which ends Run.
            Dim chapter As CvChapterInfo = Nothing

            Try
                Dim isDownloaded As Boolean = False

                ' Example: with MAX_GET_CHAPTER_TRY at 300,000,000 ticks, maxTime lies 30 seconds
                ' ahead. GetNextChapter is retried until it completes without a network error or
                ' that time passes.
                Dim maxTime As Date = Date.Now.AddTicks(MAX_GET_CHAPTER_TRY)
                While (Date.Now <= maxTime)
                    Try
                        ' Try to get next working chapter.
                        chapter = GetNextChapter()
                        isDownloaded = True
                        Exit While
                    Catch ex As ThreadAbortException
                        Throw
                    Catch ex As WebException
                        ServiceLog.RecordMessage(ex, Nothing, "{AB19F7E2-CEEE-43EF-8501-B3F62865EA56}")
                    Catch ex As Exception
                        If Not ex.Message.Contains("System.Net.WebException") Then
                            Throw
                        End If
                    End Try
                End While

                ' isDownloaded stays False only if every attempt in the window hit a network
                ' error.
                If Not isDownloaded Then
                    ServiceLog.RecordMessage(Nothing, "Cannot continue file conversion process for upload because of network problem.", "{6AB549D1-1C0F-4F75-B8A6-07F1B364CEB2}")
                    Throw New OperationCanceledException("Cannot continue file conversion process for upload because of network problem. Process was cancelled.")
                End If

                ' A Nothing chapter with no error means the scan found nothing eligible. The log
                ' entry is written only when no record is being worked on elsewhere; both cases
                ' return False.
                If chapter Is Nothing Then
                    If workingRecordList.Count > 0 Then
                        Return False
                    Else
                        ServiceLog.RecordMessage(Nothing, "No files found for conversion.", "{E0F50B6B-907D-4b24-960E-9128E2ABE815}")
                        Return False
                    End If
                End If

                ' Returning True after this tells Run a chapter was taken, so Run skips syncing a
                ' new record on this pass.
                ConvertChapter(chapter.RecordId, chapter.ChapterId, ConversionDestination)
                Return True
            Catch taex As ThreadAbortException
                ' blStopping is set so Run's loop will not start another pass.
                blStopping = True
                Throw
            Catch ex As OperationCanceledException
                ' Handle net work is not OK and conversion process in online mode is cancelled.
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "An error occurred while trying to get next chapter for conversion.", "{51A2D553-FD2B-4ec9-929B-EABF91110E95}")
                ' True keeps Run from treating an error as an empty queue, so one bad lookup
                ' neither triggers a record sync nor stops the process.
                Return True
            End Try
        End Function

        ''' <summary>
        ''' Handles a converter's finish by registering the converted file under the chapter
        ''' checksum and archiving it when caching is on. A disposed converter or a Tag record ID of
        ''' 0 or less exits early, before the base handler runs. Other errors are logged, and the
        ''' base handler still runs.
        ''' </summary>
        Protected Overrides Sub Converter_OnProcedureFinished(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim archive As Boolean = False
            Dim RecordId As Integer = 0
            Dim dstPath As String = String.Empty
            Dim converter As CvMediaConverter = Nothing
            Dim syncState As CvSyncState = Nothing
            Dim libraryInfo As ILibraryServerInfo = CvSyncState.LibraryInfo

            Try
                converter = DirectCast(sender, CvMediaConverter)

                If converter.Disposed Then
                    ' Current thread is disposed. No need to handle the finished event.
                    Exit Sub
                End If

                ' A Tag of Nothing converts to 0 and exits below.
                RecordId = CInt(converter.Tag)
                If RecordId <= 0 Then
                    Exit Sub
                End If

                dstPath = converter.DestinationFilePath
                syncState = CvSyncState.GetSyncState()
                ' Skipped when TryToCopyConvertedChapter or an earlier finish already registered
                ' this checksum.
                If Not (syncState.ConvertedFiles.ContainsKey(converter.ChapterChecksum)) Then
                    Dim cvFile As New ClkPackage.AttachedFile
                    cvFile.ID = RecordId
                    cvFile.Path = dstPath
                    cvFile.RecordID = converter.VideoRecordId

                    syncState.ConvertedFiles.Add(converter.ChapterChecksum, cvFile)
                End If

                If libraryInfo.HomeUser.IsLocalCacheEnabled Then
                    archive = True
                Else
                    archive = False
                End If

                If archive Then
                    ' The archive uses the converter's own Location rather than
                    ' ConversionDestination.
                    ArchiveFile(dstPath, converter.ChapterChecksum, converter.Location)
                Else
                    ServiceLog.RecordMessage(Nothing, "The converted file will not be saved in local cache due to local caching being disabled.", "{625C33E1-DA63-4A1A-93FA-01FD8669D731}")
                End If
            Catch taex As ThreadAbortException
                Throw
            Catch ex As Exception
                If converter IsNot Nothing Then
                    ServiceLog.RecordMessage(ex, "Error occurred while handling conversion finish. " & converter.SourceChapterInfo, "{1CBB8AA2-442E-402c-B0DB-8846AD6B9F88}")
                Else
                    ServiceLog.RecordMessage(ex, "Error occurred while handling conversion finish. Pass-in converter is empty.", "{45A0F7CE-2A2C-4c7a-B47F-DC0C69E439D1}")
                End If
            End Try

            ' Outside the Try, so it runs even after a logged error.
            MyBase.Converter_OnProcedureFinished(sender, e)
        End Sub

        ''' <summary>
        ''' Drops the record from both sync dictionaries and from their sync-order entries, then
        ''' calls the base removal in Finally. Failures other than thread abort are ignored, so they
        ''' never prevent the base step.
        ''' </summary>
        Protected Overrides Sub RemoveFromProcessingQueue(ByVal recordId As Integer)
            Try
                Dim recordchecksum As String = Nothing
                Dim syncState As CvSyncState = CvSyncState.GetSyncState()

                ' Each removal returns the checksum key it removed, which is then used to remove
                ' the matching sync-order entry. The record may be in either list or both.
                recordchecksum = CvSyncState.RemoveRecordFromListByValue(syncState.SyncWithRemoteNeedLinkPriority, recordId)
                syncState.RemoveFromSyncOrderListByChecksum(recordchecksum)

                recordchecksum = CvSyncState.RemoveRecordFromListByValue(syncState.SyncWithRemoteNeedLink, recordId)
                syncState.RemoveFromSyncOrderListByChecksum(recordchecksum)
            Catch taex As ThreadAbortException
                Throw
            Catch ex As Exception
            Finally
                MyBase.RemoveFromProcessingQueue(recordId)
            End Try
        End Sub

        ''' <summary>
        ''' Builds the skip lists and registers the services used later. These are the home user's
        ''' proxy when one exists, a CvHomeAdmin using that proxy, and the record and file sync
        ''' managers that GetNextChapterFromList relies on.
        ''' </summary>
        Public Sub New(ByVal parentProvider As IServiceProvider)
            MyBase.New(parentProvider)

            skipChapterIdList = CreateNewChapterIdList()
            _skipAudioChapterIdList = CreateNewAudioChapterIdList()

            Dim homeProxy As IWebProxy = Me.GetService(Of CvHomeUser)().Proxy

            If homeProxy IsNot Nothing Then
                Me.services.AddService(GetType(IWebProxy), homeProxy)
            End If

            Dim homeAdmin As New CvHomeAdmin With {.Proxy = homeProxy}

            Me.services.AddService(GetType(CvHomeAdmin), homeAdmin)

            Dim recordSync As New RecordSyncManager(Me)
            Me.services.AddService(GetType(RecordSyncManager), recordSync)

            Dim fileSyncMgr As New FileSyncManager(Me)
            Me.services.AddService(GetType(FileSyncManager), fileSyncMgr)
            ConversionType = "upload"
        End Sub

        ''' <summary>
        ''' Seven-day list; Run resets it once IsExpired reports the period has passed.
        ''' MyBase.GetType returns this object's runtime type, so both lists get the same name and
        ''' differ only by GUID.
        ''' </summary>
        Private Function CreateNewChapterIdList() As NumberList
            Dim listGuid As New Guid(RECORD_LIST_ID)
            Dim name As String = MyBase.GetType.FullName
            Dim validPeriod As New TimeSpan(7, 0, 0, 0)

            Return New NumberList(listGuid) With {.Name = name, .ValidPeriod = validPeriod}
        End Function
        Private Function CreateNewAudioChapterIdList() As NumberList
            Dim listGuid As New Guid(AUDIO_RECORD_LIST_ID)
            Dim name As String = MyBase.GetType.FullName
            Dim validPeriod As New TimeSpan(7, 0, 0, 0)

            Return New NumberList(listGuid) With {.Name = name, .ValidPeriod = validPeriod}
        End Function

        ''' <summary>
        ''' Get the information of next chapter that is eligible for conversion.
        ''' </summary>
        ''' <returns>A chapter object information.</returns>
        ''' <remarks></remarks>
        Private Function GetNextChapter() As CvChapterInfo
            ' Picks the next chapter, searching the priority dictionary before the normal one.
            Dim selectedChapterInfo As CvChapterInfo = Nothing
            Dim syncState As CvSyncState = CvSyncState.GetSyncState

            ' Following code will find the data in file by syncWithRemoteNeedLinkPriority and syncWithRemoteNeedLink
            selectedChapterInfo = GetNextChapterFromList(syncState.SyncWithRemoteNeedLinkPriority)

            If selectedChapterInfo Is Nothing Then
                selectedChapterInfo = GetNextChapterFromList(syncState.SyncWithRemoteNeedLink)

                ' A record found in the normal list is copied into the priority list with the same
                ' ID. It is then scanned first on later calls until RemoveFromProcessingQueue
                ' drops it from both.
                If selectedChapterInfo IsNot Nothing AndAlso Not String.IsNullOrEmpty(selectedChapterInfo.RecordChecksum) Then
                    If Not (syncState.SyncWithRemoteNeedLinkPriority.ContainsKey(selectedChapterInfo.RecordChecksum)) Then
                        syncState.SyncWithRemoteNeedLinkPriority.Add(selectedChapterInfo.RecordChecksum, syncState.SyncWithRemoteNeedLink(selectedChapterInfo.RecordChecksum))
                    End If
                End If
            End If

            ' Only a positive record ID is removed from the sync-order list.
            If selectedChapterInfo IsNot Nothing AndAlso selectedChapterInfo.RecordId > 0 Then
                syncState.RemoveFromSyncOrderListByID(selectedChapterInfo.RecordId)
            End If

            Return selectedChapterInfo
        End Function
        ''' <summary>
        ''' Scans one sync dictionary and returns the first chapter whose file is neither synced nor
        ''' already requested and that passes the checksum and disk checks, marking it requested.
        ''' Finished records get their links created and are dequeued; bad records are dequeued. A
        ''' WebException is rethrown to the retry loop in ConvertNextChapter. Nothing means no
        ''' record yielded a chapter.
        ''' </summary>
        Private Function GetNextChapterFromList(ByVal lstSyncRecord As IDictionary(Of String, Integer)) As CvChapterInfo
            Dim syncState As CvSyncState = CvSyncState.GetSyncState
            Dim fileSyncMgr As FileSyncManager = Me.GetService(Of FileSyncManager)()
            Dim mySource As DirectLibraryOnlineServiceDataSource = Nothing

            Try
                ' ToList takes a snapshot because RemoveFromProcessingQueue removes entries from
                ' this dictionary during the loop.
                For Each recordChecksumID As KeyValuePair(Of String, Integer) In lstSyncRecord.ToList()
                    Dim nextRecID As Integer = recordChecksumID.Value

                    Try
                        ' Records held by another thread are skipped. The lock covers only this
                        ' check, not the later processing.
                        SyncLock workingRecordList
                            If workingRecordList.Contains(recordChecksumID.Value) Then
                                ' Sync of current record is on going in other thread. Need not do the check. Continue with next record.
                                Continue For
                            End If
                        End SyncLock

                        Dim blSkip As Boolean = False
                        Dim hasPendingFile As Boolean = False

                        ' One data source is created lazily for the whole scan and disposed in the
                        ' Finally, including when a chapter is returned early.
                        If mySource Is Nothing Then mySource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)

                        mySource.LoadRecordContent(nextRecID)

                        Using curPkg As New ClkPackage
                            curPkg.ReadLibraryRecord(nextRecID, mySource)

                            ' A record that cannot be read (ID 0 or less) is dequeued rather than
                            ' retried.
                            If curPkg Is Nothing OrElse curPkg.ID <= 0 Then
                                RemoveFromProcessingQueue(nextRecID)
                                Continue For
                            End If

                            ' A video record with no chapters, or an audio record with no audio
                            ' items, is reported and dequeued.
                            If (curPkg.Package_Type = ClkPackage.ObjectType.Video AndAlso (curPkg.Chapters Is Nothing OrElse curPkg.Chapters.Count <= 0)) OrElse
                               (curPkg.Package_Type = ClkPackage.ObjectType.Audio AndAlso (curPkg.Audios Is Nothing OrElse curPkg.Audios.Count <= 0)) Then
                                ClkPackageWrite.RecordNoChapterFoundError(curPkg)
                                RemoveFromProcessingQueue(nextRecID)
                                Continue For
                            End If

                            If curPkg.Package_Type = ClkPackage.ObjectType.Video Then
                                For Each curChapter As ClkPackage.Chapter In curPkg.Chapters
                                    ' For each chapter, a known-synced checksum is skipped and one
                                    ' newly found synced is cached. One already requested marks
                                    ' the record pending. Otherwise the chapter must pass the
                                    ' checksum check, not be on the skip list, and have a valid
                                    ' physical file before it is returned.
                                    If Not uploadedFileList.Contains(curChapter.Checksum) Then
                                        If fileSyncMgr.IsDataSync(curChapter.Checksum, True, ConversionDestination) Then
                                            If Not (Me.uploadedFileList.Contains(curChapter.Checksum)) Then
                                                Me.uploadedFileList.Add(curChapter.Checksum)
                                            End If
                                        Else
                                            If syncState.RequestedUploadFiles.Contains(curChapter.Checksum) Then
                                                ' Current working file is not in Library yet. Don't need to do checking.
                                                hasPendingFile = True
                                            Else
                                                ' Check if the file is a valid file.
                                                If Not FileChecksumStatusValid(curChapter) Then
                                                    blSkip = True
                                                    RemoveFromProcessingQueue(curChapter.RecordID)
                                                    Exit For
                                                End If

                                                ' Any failed check dequeues the record by the
                                                ' chapter's RecordID and stops the chapter loop;
                                                ' blSkip then prevents link creation below.
                                                If skipChapterIdList.Contains(curChapter.ID) Then
                                                    blSkip = True

                                                    ' This is a file cannot be found in disk. Don't need to process the file.
                                                    RemoveFromProcessingQueue(curChapter.RecordID)
                                                    Exit For
                                                End If

                                                ' Only a failed physical file check adds the chapter
                                                ' to the skip list, so later scans drop the record
                                                ' without touching the disk.
                                                If Not PhysicalFileStatusValid(curChapter) Then
                                                    blSkip = True

                                                    RemoveFromProcessingQueue(curChapter.RecordID)
                                                    skipChapterIdList.Add(curChapter.ID)
                                                    Exit For
                                                End If

                                                ' Marking the checksum as requested under lock means
                                                ' later scans treat it as pending instead of
                                                ' choosing it again.
                                                SyncLock syncState.RequestedUploadFiles
                                                    syncState.RequestedUploadFiles.Add(curChapter.Checksum)
                                                End SyncLock

                                                hasPendingFile = True

                                                ' The record key and ID come from the dictionary
                                                ' entry, which lets GetNextChapter promote the key
                                                ' into the priority list.
                                                Return New CvChapterInfo With {.ChapterId = curChapter.ID, .RecordChecksum = recordChecksumID.Key, .RecordId = nextRecID}
                                            End If
                                        End If
                                    End If
                                Next
                            ElseIf curPkg.Package_Type = ClkPackage.ObjectType.Audio Then
                                ' Same checks as the video loop, but using the audio skip list.
                                For Each curChapter As ClkPackage.Audio In curPkg.Audios
                                    If Not uploadedFileList.Contains(curChapter.Checksum) Then
                                        If fileSyncMgr.IsDataSync(curChapter.Checksum, True, ConversionDestination) Then
                                            If Not (Me.uploadedFileList.Contains(curChapter.Checksum)) Then
                                                Me.uploadedFileList.Add(curChapter.Checksum)
                                            End If
                                        Else
                                            If syncState.RequestedUploadFiles.Contains(curChapter.Checksum) Then
                                                ' Current working file is not in Library yet. Don't need to do checking.
                                                hasPendingFile = True
                                            Else
                                                ' Check if the file is a valid file.
                                                If Not FileChecksumStatusValid(curChapter) Then
                                                    blSkip = True
                                                    RemoveFromProcessingQueue(curChapter.RecordID)
                                                    Exit For
                                                End If

                                                If _skipAudioChapterIdList.Contains(curChapter.ID) Then
                                                    blSkip = True

                                                    ' This is a file cannot be found in disk. Don't need to process the file.
                                                    RemoveFromProcessingQueue(curChapter.RecordID)
                                                    Exit For
                                                End If

                                                If Not PhysicalFileStatusValid(curChapter) Then
                                                    blSkip = True

                                                    RemoveFromProcessingQueue(curChapter.RecordID)
                                                    _skipAudioChapterIdList.Add(curChapter.ID)
                                                    Exit For
                                                End If

                                                SyncLock syncState.RequestedUploadFiles
                                                    syncState.RequestedUploadFiles.Add(curChapter.Checksum)
                                                End SyncLock

                                                hasPendingFile = True

                                                Return New CvChapterInfo With {.ChapterId = curChapter.ID, .RecordChecksum = recordChecksumID.Key, .RecordId = nextRecID}
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End Using

                        ' Neither skipped nor pending means every chapter was already synced, so
                        ' the record's links are created and it leaves the queue.
                        If (Not blSkip) AndAlso (Not hasPendingFile) Then
                            ' All files in current record has been sync. Create links for record if necessary.
                            Using dbSyncController As New CvDataSyncController(Me)
                                dbSyncController.CreateRecordLinks(nextRecID, False, ConversionDestination)

                                RemoveFromProcessingQueue(nextRecID)
                            End Using
                        End If
                    Catch ex As ThreadAbortException
                        ' The process is being terminated by the system, abort the thread.
                        Throw
                    Catch ex As System.Data.DBConcurrencyException
                        ' A concurrency conflict is logged and the record is left queued for a
                        ' later scan.
                        ServiceLog.RecordMessage(ex, Nothing, "{E4F43D35-6951-4949-8845-A2F17A664097}")
                    Catch ex As WebException
                        ' Network errors are rethrown so ConvertNextChapter can retry.
                        Throw
                    Catch ex As Exception
                        ServiceLog.RecordMessage(ex, Nothing, "{B9FC3430-35D8-4A81-B92C-95446EF1EAA6}")
                        ' Any other failure dequeues the record so it cannot block later scans.
                        RemoveFromProcessingQueue(nextRecID)
                    End Try
                Next
            Finally
                If mySource IsNot Nothing Then mySource.Dispose()
            End Try

            Return Nothing
        End Function

        ''' <summary>
        ''' Copies a local cache file to the converted path for its checksum and media type,
        ''' decrypting the copy when the source has the .cache extension; the extension test is
        ''' case-sensitive. On failure, the partial destination is deleted so it is not taken as
        ''' converted output, and False is returned.
        ''' </summary>
        Private Function CopyToSyncFolder(ByVal srcFilePath As String, ByVal checksum As String, ByVal mediaType As ClkPackage.ObjectType) As Boolean
            Dim srcFInfo As FileInfo = Nothing
            Dim dstFInfo As FileInfo = Nothing

            Dim cvCopy As CvFileCopier = Me.GetService(Of CvFileCopier)()
            Dim crypt As CvCrypto = Me.GetService(Of CvCrypto)()

            Dim dstType As DataLocations = ConversionDestination

            Try
                ' Here libInfo supplies the cache root, while the other methods read
                ' CvSyncState.LibraryInfo.
                Dim homeUserLocalPath As String = libInfo.LocalCacheDataPath

                srcFInfo = New FileInfo(srcFilePath)
                dstFInfo = New FileInfo(FilePathFinder.GetConvertedFilePath(homeUserLocalPath, checksum, dstType, mediaType))

                cvCopy.CopyFile(srcFInfo.FullName, dstFInfo.FullName, True)

                If String.Compare(srcFInfo.Extension, ".cache") = 0 Then crypt.DecryptFile(dstFInfo.FullName)

                Return True
            Catch taex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "An error occurred while copying the local cache file back to sync folder. Source Path: " & srcFilePath, "{13ED4EDC-BE4C-43b4-B5D6-6BA1490304BD}")
                ' Remove any incomplete or still encrypted copy so it is not used as a converted file.
                Try
                    If dstFInfo IsNot Nothing AndAlso File.Exists(dstFInfo.FullName) Then File.Delete(dstFInfo.FullName)
                Catch delEx As Exception
                End Try
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Asks the database sync for one more record and creates its links. Returns nextRec after
        ''' the single-record sync call, which stays 0 unless that call sets it, or -1 on any error.
        ''' Run ends only on -1 with no active converters.
        ''' </summary>
        Private Function TryToSyncNewRecord() As Integer
            Dim bForUpload As Boolean = True
            Dim nextRec As Integer = 0

            Dim dbController As CvDataSyncController = Nothing
            Dim mySource As DirectLibraryOnlineServiceDataSource = Nothing

            Try
                dbController = New CvDataSyncController(Me)
                dbController.SyncDatabaseWithSingleRecord(nextRec, bForUpload)

                If nextRec > 0 Then
                    ' For upload, links are created at once. Otherwise they are created only when
                    ' no chapter checksum is empty or marked broken.
                    If bForUpload Then
                        dbController.CreateRecordLinks(nextRec, False, ConversionDestination)
                    Else
                        ' Test code added, to check all the data is downloaded
                        mySource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                        mySource.LoadVideoChapters(nextRec)
                        mySource.LoadAudioChapters(nextRec)

                        Dim chList As New List(Of String)
                        ' Video checksums are used when present; audio ones only when there are no
                        ' video chapters.
                        If (Not mySource.RawData.CV_VideoChapters Is Nothing) AndAlso (mySource.RawData.CV_VideoChapters.Count > 0) Then
                            chList.AddRange((From c In mySource.RawData.CV_VideoChapters Select c.Checksum).ToList)
                        ElseIf (Not mySource.RawData.CV_AudioChapters Is Nothing) AndAlso (mySource.RawData.CV_AudioChapters.Count > 0) Then
                            chList.AddRange((From c In mySource.RawData.CV_AudioChapters Select c.Checksum).ToList)
                        End If

                        Dim brokenDataMgr As BrokenDataManager = Me.GetService(Of BrokenDataManager)()
                        ' lstSync holds the checksums that are empty or broken, and links are
                        ' created only when it has none. Example: if one of three checksums is
                        ' reported broken, lstSync has one entry and no links are created.
                        Dim lstSync1 = chList.Where(Function(ccs As String) String.IsNullOrEmpty(ccs) OrElse brokenDataMgr.IsDataBroken(ccs))
                        Dim lstSync = (From ccs In lstSync1 Select ccs)

                        If lstSync Is Nothing OrElse lstSync.Count = 0 Then dbController.CreateRecordLinks(nextRec, False, ConversionDestination)
                    End If
                End If

                Return nextRec
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{43939630-395E-4E16-8D0B-D6E47BE9E0D3}")
                Return -1
            Finally
                ' Both are disposed on every path, including the -1 error path.
                If mySource IsNot Nothing Then mySource.Dispose()
                If dbController IsNot Nothing Then dbController.Dispose()
            End Try
        End Function

    End Class
End Namespace
