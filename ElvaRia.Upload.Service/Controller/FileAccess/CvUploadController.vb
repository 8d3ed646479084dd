' Runs a low-priority background loop that uploads converted chapter files and record resources to
' the destination data location, then fetches sync status and record links once nothing is left.
' Start launches Run on its own thread. Each pass disposes finished AzureUploadProcessor
' instances, starts a new chapter upload when uploaderList is below the registry-configured limit,
' and uploads one record's resources until none remain. Chapter uploads run on their own and
' report back through the aborted and finished handlers, which log errors, confirm remote
' availability, delete converted files and create record links. Shared services live in a
' ServiceContainer built in the constructor, uploaderList is guarded by its SyncRoot, and
' blStopping (set by Stop, Abort or Dispose) ends the loop.
Imports System
Imports System.Collections.Generic
Imports System.ComponentModel.Design
Imports System.Data
Imports System.IO
Imports System.Linq
Imports System.Net
Imports ElvaRia.Data.Local
Imports ElvaRia.Data.Local.Controllers
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Conversion
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Controller.Files
Imports ElvaRia.Upload.Components.IPC.ServiceIPC
Imports ElvaRia.Upload.Components.Net
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess
Imports ElvaRia.Upload.Service.Files
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Upload.Service.ServiceIPC
Imports System.Threading
Imports Microsoft.Win32
Imports FenviNor
Imports FenviNor.Log
Imports FenviNor.Controllers

Namespace Controller.FileAccess
    ''' <summary>
    ''' The controller to handle elvaria package file upload
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class CvUploadController
        Inherits CvController
        Implements ISyncProcedureController, IServiceProvider

        ''' <summary>
        ''' Event is triggered while the procedure is started
        ''' </summary>
        ''' <remarks></remarks>
        Public Event ProcedureStarted As EventHandler Implements ISyncProcedureController.ProcedureStarted

        ''' <summary>
        ''' Event is triggered when the users asked to abort the procedure
        ''' </summary>
        ''' <remarks></remarks>
        Public Event ProcedureAborting As EventHandler(Of CvProcedureAbortingEventArgs) Implements ISyncProcedureController.ProcedureAborting

        ''' <summary>
        ''' Event is called when the procedure is finished. 
        ''' It could be aborted or completed by force.
        ''' </summary>
        ''' <remarks></remarks>
        Public Event ProcedureAborted As EventHandler Implements ISyncProcedureController.ProcedureAborted

        ''' <summary>
        ''' Event is called when the procedure is completed.
        ''' </summary>
        ''' <remarks></remarks>
        Public Event ProcedureFinished As EventHandler Implements ISyncProcedureController.ProcedureFinished

        ''' <summary>
        ''' Holds the controller's own services; lookups for types not registered here fall through
        ''' to the parent provider passed to the public constructor. It stays Nothing when the
        ''' private constructor is used, and GetService then returns Nothing for every type.
        ''' </summary>
        Private services As ServiceContainer

        ''' <summary>
        ''' Start the procedure
        ''' </summary>
        ''' <param name="parameter">Parameter to start the procedure.
        ''' Pass no parameter to start normally</param>
        ''' <remarks></remarks>
        Public Sub Start(ByVal parameter As Object) Implements ISyncProcedureController.Start
            ' Both flags are reset before the thread is created, so a controller that was stopped,
            ' or that already finished uploading resources, runs a full pass again. Each call
            ' replaces thdProc with a new thread.
            Try
                Me.blStopping = False
                Me.blIsResourceUploaded = False
                Me.thdProc = New Threading.Thread(AddressOf Me.Run)
                ' At lowest priority the scheduler favours other threads over the monitor loop.
                Me.thdProc.Priority = ThreadPriority.Lowest
                Me.thdProc.Start()
            Catch ex As ThreadAbortException
                Me.OnProcedureAborted(New CvEventArgs(Nothing, ex))
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while starting upload monitor process.", "{60BC1866-9D05-408f-A713-CD7C7EFB8912}")
                Me.OnProcedureAborted(New CvEventArgs(Nothing, ex))
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Abort the process synchronously
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub Abort() Implements ISyncProcedureController.Abort
            ' Requests the stop without waiting for the worker thread to end; Stop below waits up
            ' to ten seconds.
            Me.StopProcedure(False)
        End Sub

        Public Sub [Stop]() Implements ISyncProcedureController.Stop
            Me.StopProcedure(True)
        End Sub

        ''' <summary>
        ''' Raise the event to indicate the controller is started
        ''' </summary>
        ''' <param name="e">Event Argment</param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnProcedureStarted(ByVal e As EventArgs)
            RaiseEvent ProcedureStarted(Me, e)
        End Sub


        ''' <summary>
        ''' Raise the event to indicate the controller is aborting
        ''' </summary>
        ''' <param name="e">Event Arguments</param>
        ''' <remarks></remarks>
        Protected Overridable Sub OnProcedureAborting(ByVal e As CvProcedureAbortingEventArgs)
            RaiseEvent ProcedureAborting(Me, e)
        End Sub

        ''' <summary>
        ''' Raise the event to indicate the controller is aborted
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overridable Sub OnProcedureAborted(ByVal e As EventArgs)
            RaiseEvent ProcedureAborted(Me, e)
        End Sub

        Protected Overridable Sub OnProcedureFinished(ByVal e As EventArgs)
            RaiseEvent ProcedureFinished(Me, e)
        End Sub

        ''' <summary>
        ''' Get the service of the given type
        ''' </summary>
        ''' <param name="serviceType">The type of the service</param>
        ''' <returns>The service</returns>
        ''' <remarks></remarks>
        Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
            If Me.services Is Nothing Then Return Nothing
            Return Me.services.GetService(serviceType)
        End Function

        ''' <summary>
        ''' Every remote availability check, sync-info save, sync status query and link creation in
        ''' this class uses this location, so changing it redirects all of them together.
        ''' </summary>
        Private Property DestinationLocation As DataLocations = DataLocations.AzureChineseServer

        Private Sub New()
            Me.services = Nothing
        End Sub

        ''' <summary>
        ''' Create the upload controller
        ''' </summary>
        ''' <remarks></remarks>
        Public Sub New(ByVal parentService As IServiceProvider)
            ' Order matters here: services created later receive Me as their provider and resolve
            ' whatever was registered before them through GetService, while unregistered types are
            ' looked up in parentService by the container.
            Me.services = New ServiceContainer(parentService)
            ' Temp files go under a folder named after this type's full name, so each controller
            ' type gets its own temp area.
            Dim tempFileManager As New CvTempFileController("ElvaRia\ElvaRia Online\Service\" & Me.GetType.FullName)
            Me.services.AddService(GetType(CvTempFileController), tempFileManager)

            Dim homeUser As New CvHomeUser
            Me.services.AddService(GetType(CvHomeUser), homeUser)

            Dim calculator As New CvHomeCalculator(homeUser)
            Me.services.AddService(GetType(CvHomeCalculator), calculator)
            'add proxy for home user
            Dim iProxy = homeUser.Proxy
            If iProxy IsNot Nothing Then
                Me.services.AddService(GetType(IWebProxy), iProxy)
            End If

            Dim homeAdmin As New CvHomeAdmin
            homeAdmin.Proxy = iProxy
            Me.services.AddService(GetType(CvHomeAdmin), homeAdmin)

            ' FileSyncManager receives the container itself, while the managers after it receive
            ' the controller and reach the container through GetService.
            Dim syncManager As New FileSyncManager(Me.services)
            Me.services.AddService(GetType(FileSyncManager), syncManager)

            Dim dbSyncManager As New RecordSyncManager(Me)
            Me.services.AddService(GetType(RecordSyncManager), dbSyncManager)

            Dim converter As New CvImageConverter(Me)
            Me.services.AddService(GetType(CvImageConverter), converter)

            Dim fileController As New FileSyncController(Me)
            Me.services.AddService(GetType(FileSyncController), fileController)

        End Sub

        ''' <summary>
        ''' Dispose the object
        ''' </summary>
        ''' <remarks></remarks>
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            ' A managed dispose marks the loop as stopping before the abort; Abort returns without
            ' joining the worker thread.
            If disposing Then Me.blStopping = True
            Me.Abort()
            Try
                ' Failures while disposing the container are ignored so the base class dispose
                ' still runs.
                If Me.services IsNot Nothing Then Me.services.Dispose()
            Catch
            End Try
            MyBase.Dispose(disposing)
        End Sub

#Region "Common"
        ''' <summary>
        ''' Stop the procedure. 
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub StopProcedure(ByVal wait As Boolean)
            Try
                ' Setting blStopping first lets Run end on its next loop check even when the
                ' thread-state test below skips the abort.
                Me.blStopping = True
                Try
                    ' The bit-mask result is zero exactly when none of Unstarted, Stopped or
                    ' Aborted is set, so only a thread that has started and not yet ended is
                    ' aborted.
                    If (Me.thdProc IsNot Nothing) _
                        AndAlso ((Me.thdProc.ThreadState And (Threading.ThreadState.Unstarted Or Threading.ThreadState.Stopped Or Threading.ThreadState.Aborted)) = 0) Then
                        ' A ThreadStateException raised when the thread changes state between the
                        ' check and the abort is swallowed by the empty Catch below.
                        Me.thdProc.Abort()
                        If wait Then
                            ' Waits at most 10000 ms (ten seconds); after that the method moves on
                            ' even if the thread has not ended.
                            Me.thdProc.Join(10000)
                        End If
                    End If
                Catch ex As ThreadAbortException
                    Throw
                Catch ex As ThreadStateException
                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, "Error occurred while stopping the upload monitor process.", "{72A3A202-247A-4789-B7D1-6810C62B6F48}")
                End Try

                Try
                    ' Running uploaders are disposed and the list is cleared under the same lock
                    ' Run's helpers use, so no uploader can be added halfway through.
                    If Me.uploaderList IsNot Nothing Then
                        SyncLock Me.uploaderList.SyncRoot
                            For Each uploader As Files.AzureUploadProcessor In Me.uploaderList
                                uploader.Dispose()
                            Next
                            Me.uploaderList.Clear()
                        End SyncLock
                    End If
                Catch ex As ThreadAbortException
                    Throw
                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, "Error occurred while stopping the uploaders.", "{7D67F931-1809-4e66-BB69-6D91ECA97AAC}")

                End Try
            Catch ex As ThreadAbortException
                ' Reached when the calling thread is itself aborted; it is only logged at Debug
                ' level, and the runtime raises the abort again when this Catch block ends.
                ServiceLog.RecordMessage(Nothing, "Stop upload monitor process is stopped.", "{82633901-E1F1-4d35-821C-654363A2708C}", LogMessageLevel.Debug)
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while stopping upload monitor.", "{4E7BA210-F135-4b02-B5A4-71431DE17DA3}")
            End Try

        End Sub

        ''' <summary>
        ''' The main loop that monitoring the directory and process each file.
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub Run()
            ' Takes UploadNextChapter's result, which is True only when every uploader slot is
            ' busy and converted files are still waiting.
            Dim noFileToConvert As Boolean = False
            ' Takes UploadNextRecordResource's result: True when a record was processed or an
            ' error occurred, False once no record is left. It keeps its last value, False, after
            ' blIsResourceUploaded stops further calls.
            Dim noRecordResourceToUpload As Boolean = False
            Dim random As New Random

            Dim syncState As CvSyncState = CvSyncState.GetSyncState

            Dim tempFiles As CvTempFileController = Nothing
            Try
                ' ProcedureStarted is raised on the worker thread, so its handlers run there and
                ' not on the thread that called Start.
                Me.OnProcedureStarted(EventArgs.Empty)

                tempFiles = Me.GetService(Of CvTempFileController)()

                ' The upload limit is read once per run, so a registry change takes effect on the
                ' next Start.
                Me.maxNumberOfUploads = Me.GetMaximumNumberofUploads()
                Do Until Me.blStopping
                    Try
                        ' Finished uploaders are cleared first so their slots count as free for
                        ' UploadNextChapter below.
                        Me.DisposeStoppedUploaders()
                        noFileToConvert = Me.UploadNextChapter
                        If Not blIsResourceUploaded Then
                            noRecordResourceToUpload = Me.UploadNextRecordResource
                        End If
                        ' The loop ends only when no converted files wait for a slot, the last
                        ' resource call found nothing left, every record resource has been
                        ' handled, no uploader is active and no stop is pending. Example: with one
                        ' uploader still running, Count = 1, so polling continues until
                        ' DisposeStoppedUploaders removes it.
                        If Not noFileToConvert AndAlso Not noRecordResourceToUpload AndAlso _
                            blIsResourceUploaded AndAlso Me.uploaderList.Count <= 0 AndAlso Not Me.blStopping Then
                            Dim e As New CvProcedureAbortingEventArgs
                            ' A listener can set Cancelled to keep the monitor running, and the
                            ' loop then carries on polling.
                            Me.OnProcedureAborting(e)
                            If Not e.Cancelled Then
                                ' Before the loop is left, the data sync status and the sync
                                ' record links for the destination location are fetched.
                                Using syncController As New CvDataSyncController(Me)
                                    syncController.GetDataSyncStatus(DestinationLocation)
                                    syncController.GetSyncRecordLinks(False, DestinationLocation)

                                End Using
                                Exit Do
                            End If
                        End If

                        ' After a record's resources were processed, the next pass starts at once
                        ' with no sleep. Otherwise the pause is random between
                        ' THREAD_WAIT_TIME_MIN and THREAD_WAIT_TIME_MAX (upper bound excluded by
                        ' Random.Next) when no files wait for a slot. When all slots are busy with
                        ' files waiting, it is THREAD_WAIT_TIME_NORMAL.
                        If Not noRecordResourceToUpload Then
                            If Not noFileToConvert Then
                                Thread.Sleep(random.Next(ServiceConstants.THREAD_WAIT_TIME_MIN, ServiceConstants.THREAD_WAIT_TIME_MAX))
                            Else
                                Thread.Sleep(ServiceConstants.THREAD_WAIT_TIME_NORMAL)
                            End If
                        End If
                        ' Temp files are cleared after each pass that ends without an exception,
                        ' and once more in Finally.
                        tempFiles.ClearTempFiles()
                    Catch ex As ThreadAbortException
                        Throw
                    Catch ex As System.OperationCanceledException
                        Throw
                    Catch ex As Exception
                        ServiceLog.RecordMessage(ex, "Error occurred in upload monitor.", "{465AF0AB-37D2-45d0-8F82-900209936E9E}")
                    End Try
                Loop
                ' Reached only when the loop exits normally, either after the final sync step or
                ' because blStopping was set without an abort.
                Me.OnProcedureFinished(EventArgs.Empty)

            Catch ex As ThreadAbortException
                Me.OnProcedureAborted(New CvEventArgs(Nothing, ex))
                Throw
            Catch ex As Exception
                ' Any other escaping exception, including the cancellation from UploadNextChapter,
                ' ends the monitor and is reported as an abort, not a finish.
                ServiceLog.RecordMessage(ex, "Error occurred in the upload monitor. Upload monitor is closed unexpectedly.", "{6E1751B0-EBED-4dea-98EC-75BCF908C6D5}")
                Me.OnProcedureAborted(New CvEventArgs(Nothing, ex))
            Finally
                If Not tempFiles Is Nothing Then
                    tempFiles.ClearTempFiles()
                End If
                ' SignalHandle is set on every exit path: normal, failed or aborted.
                Me.SignalHandle.[Set]()
            End Try
        End Sub

#End Region

#Region "Chapter Upload"
        ''' <summary>
        ''' Number of attempts UploadNextChapter makes for one chapter while each attempt fails with
        ''' a WebException.
        ''' </summary>
        Private Const MAX_UPLOAD_TRY As Integer = 5

        ''' <summary>
        ''' Active uploaders. Every read or change goes through SyncRoot, and Monitor lets the same
        ''' thread enter that lock again, so UploadChapter and DisposeUploader can lock it while
        ''' their caller already holds it.
        ''' </summary>
        Private uploaderList As Collections.ArrayList = New Collections.ArrayList(2)
        ''' <summary>
        ''' Zero until Run reads the configured limit, so no chapter upload can start before Run
        ''' begins.
        ''' </summary>
        Private maxNumberOfUploads As Integer = 0

        Private thdProc As Thread = Nothing

        Private libInfo As ILibraryServerInfo = CvSyncState.LibraryInfo

        ''' <summary>
        ''' Get next available file and upload
        ''' </summary>
        ''' <returns>True if all uploaders are busy and converted files are waiting</returns>
        ''' <remarks></remarks>
        Private Function UploadNextChapter() As Boolean
            'get current sync state
            Dim syncState As CvSyncState = CvSyncState.GetSyncState

            Try
                SyncLock Me.uploaderList.SyncRoot
                    ' A chapter is started only while fewer uploaders are active than
                    ' maxNumberOfUploads. Example: with a limit of 2, two active uploaders and
                    ' three converted files waiting, the function returns True; with no files
                    ' waiting it ends with False.
                    If Me.uploaderList.Count < Me.maxNumberOfUploads Then
                        'if there is an uploader slot available, try to get the next converted chapter files
                        Dim nextFile As String = Nothing
                        Dim nextChapterId As Integer = 0
                        Dim nextChapterChecksum As String = Nothing
                        Dim nextRecordId As Integer = 0
                        ' The sync state fills the four ByRef values; False means no converted
                        ' chapter is waiting.
                        If syncState.GetNextConvertedChapter(nextChapterChecksum, nextChapterId, nextFile, nextRecordId) Then
                            Dim bl As Boolean = False
                            ' Only a WebException leads to another attempt, logged and retried at
                            ' once; any other exception is rethrown the first time it occurs.
                            For i As Integer = 0 To MAX_UPLOAD_TRY - 1
                                Try
                                    Me.UploadChapter(nextChapterId, nextChapterChecksum, nextFile, nextRecordId)
                                    bl = True
                                    Exit For
                                Catch wex As WebException
                                    ServiceLog.RecordMessage(wex, , "{B0AB9825-435B-4436-81AE-6DE3F986BFAB}")
                                Catch ex As ThreadAbortException
                                    Throw
                                Catch ex As OperationCanceledException
                                    Throw
                                Catch ex As Exception
                                    Throw
                                End Try
                            Next
                            ' After five failed attempts the cancellation passes through the outer
                            ' handler and out of Run's loop, ending the monitor.
                            If Not bl Then
                                Throw New System.OperationCanceledException("Unable to upload file due to network problem.")
                            End If
                        Else
                            Return False
                        End If
                    ElseIf syncState.ConvertedFiles.Count > 0 Then
                        ' All slots are busy and work is waiting. When a chapter upload was
                        ' started instead, control leaves the SyncLock and the function returns
                        ' its default value, False.
                        Return True
                    End If
                End SyncLock
            Catch ex As ThreadAbortException
                Throw
            Catch ex As OperationCanceledException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while trying to get next chapter to upload.", "{621A1261-AC89-4495-8A31-DB85CC2A5F4A}")
                ' Other errors are logged and treated as if no chapter was waiting.
                Return False
            End Try


        End Function

        ''' <summary>
        ''' If a chapter is given, push the file or upload to the Online
        ''' </summary>
        ''' <param name="chapterId">Chapter ID</param>
        ''' <param name="chapterChecksum">Chapter Checksum</param>
        ''' <param name="filePath">File Path</param>
        ''' <param name="recordId">Record ID</param>
        ''' <returns>True if uploader is started or the data is already available.</returns>
        ''' <remarks></remarks>
        Private Function UploadChapter(ByVal chapterId As Integer, ByVal chapterChecksum As String, ByVal filePath As String, ByVal recordId As Integer) As Boolean
            Dim uploaded As Boolean = True
            Try
                ' Invalid input returns False, which UploadNextChapter does not check.
                If String.IsNullOrEmpty(chapterChecksum) OrElse chapterId <= 0 Then Return False

                Dim homeUser As CvHomeUser = Me.GetService(Of CvHomeUser)()

                ' If the checksum is already present at the destination, only the local sync info
                ' is written and no uploader is created, so no slot is used.
                If Me.GetService(Of CvHomeAdmin).IsDataAvailableInAzureInThread(homeUser.UserName, homeUser.Password, DestinationLocation, chapterChecksum) Then
                    Me.GetService(Of FileSyncManager).SaveDataSyncInfoToXml(chapterChecksum, Me.DestinationLocation)
                Else
                    Dim fileUploader As New Files.AzureUploadProcessor(Me)

                    fileUploader.DataLocation = Me.DestinationLocation

                    fileUploader.FileChecksum = chapterChecksum
                    fileUploader.FileId = chapterId
                    fileUploader.SourceFilePath = filePath
                    fileUploader.RecordId = recordId

                    ' Handlers are attached before Start so no aborted or finished event is
                    ' missed. The two ProcedureFinished handlers run in the order added, so
                    ' availability is confirmed and sync info saved before the link check runs.
                    With fileUploader
                        AddHandler .ProcedureAborted, AddressOf Me.Uploader_OnUploadAborted
                        AddHandler .ProcedureFinished, AddressOf Me.Uploader_OnUploadFinished
                        AddHandler .ProcedureFinished, AddressOf Uploader_OnUploadFinished_TryGetLink 'to get links
                    End With

                    ' The uploader joins the list before it starts, so DisposeStoppedUploaders and
                    ' StopProcedure can reach it from the first moment it runs.
                    SyncLock Me.uploaderList.SyncRoot
                        uploaderList.Add(fileUploader)
                    End SyncLock

                    ' Broadcasts an "Upload started" state for the chapter before the upload
                    ' thread begins.
                    FileStateBroadcaster.SendFileState(chapterId, 0, "Upload started")
                    fileUploader.Start(Nothing)
                    ServiceLog.RecordMessage(Nothing, $"Start uploading chapter. Chapter ID: {chapterId}; Chapter Checksum: {chapterChecksum}.", "{D58BBA0D-5239-4573-96C7-5CFD830F491C}")
                End If

                ' Returns True both when an uploader was started and when the data was already
                ' available.
                Return uploaded
            Catch ex As Exception
                ' Every failure, including a WebException, is logged here and rethrown so that
                ' UploadNextChapter decides whether to retry.
                ServiceLog.RecordMessage(ex, $"An error occurred while uploading a chapter file to Online. Chpater ID: {chapterId}; Chapter Checksum: {chapterChecksum}", "{D0F93532-0A1B-4218-95EB-8C73D8C2BFBE}")
                Throw
            End Try
        End Function

#End Region

#Region "Upload Record Resource"
        ''' <summary>
        ''' To indicate all record resoruces are uploaded
        ''' </summary>
        ''' <remarks></remarks>
        Private blIsResourceUploaded As Boolean = False

        ''' <summary>
        ''' Upload the record's resource
        ''' </summary>
        ''' <returns>False if there is no record resource left to upload, otherwise, true</returns>
        ''' <remarks></remarks>
        Private Function UploadNextRecordResource() As Boolean
            ' Starts True and only the no-record branch clears it; the error path also returns
            ' True, so Run keeps going without sleeping.
            Dim canUploadNext As Boolean = True

            Dim recordId As Integer = 0
            Dim syncState As CvSyncState = CvSyncState.GetSyncState
            Try
                ' Zero or a negative value means no record is waiting for its resources.
                recordId = syncState.GetNextSyncRecordForResource

                If recordId > 0 Then
                    If UploadRecordResource(recordId) Then
                        ServiceLog.RecordMessage(Nothing, $"Upload finished. Record ID: {recordId}", "{9F786D0C-4420-41e5-B10C-B3A7799E92F5}")
                    Else
                        ServiceLog.RecordMessage(Nothing, $"Upload failed. Record ID: {recordId}", "{28B6344A-9A85-49e5-85D6-0765AF130559}")
                    End If
                Else
                    ServiceLog.RecordMessage(Nothing, "Resource upload process finished.", "{892AF743-63DE-46cb-8EC9-A9F48E6E273F}", LogMessageLevel.Debug)
                    ' Once this is set, Run no longer calls this method until Start resets the
                    ' flag.
                    Me.blIsResourceUploaded = True
                    canUploadNext = False
                End If
                Return canUploadNext
            Catch ex As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while trying to upload next record's resource.", "{00590B33-9F73-4623-BD32-070D292F590F}")
                Return True
            End Try
        End Function

        ''' <summary>
        ''' Upload the resource file content(s)
        ''' </summary>
        ''' <param name="id">Record ID</param>
        ''' <returns>False if the record cannot be read, otherwise, true</returns>
        ''' <remarks></remarks>
        Private Function UploadRecordResource(ByVal id As Integer) As Boolean
            ' success reports whether the record could be read, while uploadSuccess decides
            ' whether the record's home status becomes UploadCompleted.
            Dim success As Boolean = True
            Dim uploadSuccess As Boolean = True
            Dim syncController As FileSyncManager
            Dim fileController As FileSyncController

            syncController = Me.GetService(Of FileSyncManager)()
            fileController = Me.GetService(Of FileSyncController)()

            Dim dal As DirectLibraryOnlineServiceDataSource = Nothing
            Dim pkg As ClkPackage = Nothing
            Try
                ' The data source and package are both disposed in Finally, including on the early
                ' returns below.
                dal = CvLibraryData.GetLibraryOnlineServiceDataSource(Nothing)
                dal.LoadRecordContent(id)
                pkg = New ClkPackage
                pkg.ReadLibraryRecord(id, dal)

                ' An ID of zero or less means the record was not read; apart from an exception,
                ' this is the only way to a False result.
                If pkg.ID <= 0 Then Return False

                ' A record without resources returns True straight away, so its home status is not
                ' updated here.
                If pkg.Resources Is Nothing OrElse pkg.Resources.Count = 0 Then Return True

                For Each res As ClkPackage.Resource In pkg.Resources
                    Try
                        'sync file to online
                        If String.IsNullOrEmpty(res.Checksum) Then
                            ' A resource without a checksum stops the loop and marks the record as
                            ' failed; later resources are not tried.
                            uploadSuccess = False
                            Exit For
                        End If

                        ' Audio resources have a lower limit: .mp3 and .wma files over 10 * 1024 *
                        ' 1024 = 10,485,760 bytes stop the loop. A 12 MB mp3 fails here, while a
                        ' 12 MB file of another type passes on to the 20 MB check.
                        If res.Extension = ".mp3" OrElse res.Extension = ".wma" Then
                            If res.Size > 10L * 1024 * 1024 Then
                                ServiceLog.RecordMessage(Nothing, $"File size is too large, i.e. greater than {10}MB. {ClkPackageRead.GetInfo(res)}", "{ABE99F8F-1AFD-4cc1-89C2-209AD04E8CE8}")
                                uploadSuccess = False
                                Exit For
                            End If
                        End If

                        ' Any resource over 20 * 1024 * 1024 = 20,971,520 bytes stops the loop and
                        ' fails the record.
                        If res.Size > 20L * 1024 * 1024 Then
                            ServiceLog.RecordMessage(Nothing, $"File size is too large, i.e. greater than {20}MB. {ClkPackageRead.GetInfo(res)}", "{EFC4885B-D1BD-42fe-B2CD-F5EF10207AEC}")
                            uploadSuccess = False
                            Exit For
                        End If

                        ' The checksum must be in GUID form; otherwise the Guid constructor
                        ' throws, and the per-resource handler logs that as a failure before
                        ' moving on.
                        Dim fileChecksum As New Guid(res.Checksum)
                        ' The resource is first checked as already synced. Only if it is not, and
                        ' the local file exists, is it sent and then checked again, so the second
                        ' ResourceSync call confirms the upload.
                        If Not syncController.ResourceSync(fileChecksum, res.Path, True) Then
                            If Not String.IsNullOrEmpty(res.Path) AndAlso IO.File.Exists(res.Path) Then
                                fileController.SyncResourceFile(fileChecksum, res.Path)
                                If syncController.ResourceSync(fileChecksum, res.Path, True) Then
                                    ServiceLog.RecordMessage(Nothing, $"Resource is uploaded. {ClkPackageRead.GetInfo(res)}", "{5E3DC7EF-E058-4ac2-B44B-B2DFE7C3015B}")
                                Else
                                    ServiceLog.RecordMessage(Nothing, $"Cannot upload resource. {ClkPackageRead.GetInfo(res)}", "{55958B84-69FC-41cb-BE03-9933BF2A83A3}")
                                    uploadSuccess = False
                                End If
                            Else
                                ServiceLog.RecordMessage(Nothing, $"Cannot find resource file to upload. {ClkPackageRead.GetInfo(res)}", "{2594B597-DC62-47b6-8CBD-255FC05FBE25}")
                                uploadSuccess = False
                            End If
                        End If
                    Catch ex As ThreadAbortException
                        ' An abort marks the record as failed and is rethrown, so the status
                        ' update below is skipped.
                        uploadSuccess = False
                        Throw
                    Catch ex As Exception
                        ' Unlike the checksum and size checks, an exception fails the record but
                        ' the loop goes on with the next resource.
                        ServiceLog.RecordMessage(ex, $"Error occurred while uploading resource. Checksum: {res.Checksum}; {ClkPackageRead.GetInfo(res)}", "{E39ED046-8A6A-4adf-ACAC-992195352A34}")
                        uploadSuccess = False
                    End Try
                Next

                If uploadSuccess Then
                    ' Set only when every resource passed; any single failure leaves the home
                    ' status as it was.
                    dal.UpdateRecordHomeStatus(id, SynchronizationStatus.UploadCompleted, True)
                End If

                ' success is still True when some resources failed, so UploadNextRecordResource
                ' logs the upload as finished in that case.
                Return success
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, $"Error occurred while uploading resource. Record ID: {id}", "{D0A49226-D041-4615-ADA8-041DAF5908DB}")
                Return False
            Finally
                If Not pkg Is Nothing Then pkg.Dispose()
                If Not dal Is Nothing Then dal.Dispose()
            End Try
        End Function

#End Region

#Region "Methods"


        ''' <summary>
        ''' Reads MaxNumberOfUploads read-only from LocalMachine\SOFTWARE\ElvaRia\ElvaRia Home, and
        ''' the value's text must parse as a positive Integer. Example: "3" gives 3, while "0",
        ''' "-1", "abc" or a missing key or value give ServiceConstants.MAX_NUM_UPLOADERS.
        ''' </summary>
        Protected Function GetMaximumNumberofUploads() As Integer
            Try
                Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Home", False)
                    If regKey IsNot Nothing Then
                        Dim maxCount As Integer = 0
                        Dim objMaxCount As Object = regKey.GetValue("MaxNumberOfUploads")
                        If objMaxCount IsNot Nothing AndAlso Integer.TryParse(objMaxCount.ToString, maxCount) Then
                            If maxCount > 0 Then Return maxCount
                        End If
                    End If
                End Using

                Return ServiceConstants.MAX_NUM_UPLOADERS
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ' Any error while reading is logged and the default limit is used.
                ServiceLog.RecordMessage(ex, , "{26428EA3-AAE6-41A6-B777-6016A3811758}")
                Return ServiceConstants.MAX_NUM_UPLOADERS
            End Try
        End Function

#End Region

#Region "Handlers"

        ''' <summary>
        ''' The event handler while upload aborted 
        ''' </summary>
        ''' <param name="sender">The uploader process</param>
        ''' <param name="e">Event Arguments</param>
        ''' <remarks></remarks>
        Private Sub Uploader_OnUploadAborted(ByVal sender As Object, ByVal e As EventArgs)
            Dim ex As Exception = Nothing
            Dim fileId As Integer = 0
            Dim ps As Files.AzureUploadProcessor = Nothing
            Dim evt As CvEventArgs = Nothing

            Dim syncState As CvSyncState = CvSyncState.GetSyncState

            Try
                ' A sender that is not an AzureUploadProcessor fails this cast; the Catch below
                ' logs it with the generic message because ps is still Nothing.
                ps = CType(sender, Files.AzureUploadProcessor)

                ' Only CvEventArgs carry an exception; other event args leave ex as Nothing and
                ' produce the plain "Upload Failed." error.
                If (e IsNot Nothing) AndAlso (TypeOf e Is CvEventArgs) Then
                    evt = CType(e, CvEventArgs)
                    ex = evt.Exception
                End If

                fileId = ps.FileId

                ' The checksum is removed from RequestedUploadFiles under a lock on that
                ' collection. The uploader itself stays in uploaderList until
                ' DisposeStoppedUploaders sees Running as False.
                SyncLock syncState.RequestedUploadFiles
                    If syncState.RequestedUploadFiles.Contains(ps.FileChecksum) Then
                        syncState.RequestedUploadFiles.Remove(ps.FileChecksum)
                    End If
                End SyncLock

                ' A positive file ID adds the chapter ID and checksum to both log entries;
                ' otherwise only the source path is logged.
                If fileId > 0 Then
                    LoggerManager(Of NetworkLogger).RecordMessage(Nothing, "File might not be uploaded to the remote server." & $" Chapter ID: {fileId}; Chapter Checksum: {ps.FileChecksum}; File: {ps.SourceFilePath}", Nothing)
                    ServiceLog.RecordMessage(ex, $"Error occurred while uploading file. Chapter ID: {fileId}; Chapter Checksum: {ps.FileChecksum}; File: {ps.SourceFilePath}", "{F75B7503-20D5-41b4-9367-63619CBD360F}")
                Else
                    LoggerManager(Of NetworkLogger).RecordMessage(Nothing, "File may not be able to upload to the remote server." & $" File: {ps.SourceFilePath}", Nothing)
                    ServiceLog.RecordMessage(ex, $"Error occurred while uploading file. File: {ps.SourceFilePath}", "{A916768B-4C95-44e3-B90C-F40CE683CC36}")
                End If

                Dim errItem As ProcessError = Nothing

                ' The error record carries the exception's message and stack trace when there is
                ' one, and an empty stack trace otherwise; it is then broadcast and written by
                ' ProcessErrorStateWriter.
                If ex Is Nothing Then
                    errItem = New ProcessError With {.Identifier = ps.FileChecksum,
                    .ID = fileId,
                    .LogFilePath = Nothing,
                    .Message = "Upload Failed.",
                    .Object = ProcessError.ErrorObject.Chapter,
                    .StackTrace = String.Empty,
                    .UpdateTime = DateTime.Now}

                Else
                    errItem = New ProcessError With {.Identifier = ps.FileChecksum,
                    .ID = fileId,
                    .LogFilePath = Nothing,
                    .Message = $"Upload Failed. {ex.Message}",
                    .Object = ProcessError.ErrorObject.Chapter,
                    .StackTrace = ex.StackTrace,
                    .UpdateTime = DateTime.Now}

                End If

                ErrorStateBroadcaster.SendErrorMessage(errItem)
                ProcessErrorStateWriter.Write(errItem)
            Catch ex1 As ThreadAbortException
                Throw
            Catch ex1 As Exception
                If ps Is Nothing Then
                    ServiceLog.RecordMessage(ex1, "Error occurred while handling upload abort", "{459F0782-2914-4a79-9CA3-F00EBA259DAD}")
                Else
                    ServiceLog.RecordMessage(ex1, $"Error occurred while handling upload abort event. Chapter ID: {fileId}; Chapter Checksum: {ps.FileChecksum}; File: {ps.SourceFilePath}", "{7B497BE6-9F37-42e0-B867-DA564D0BC334}")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Indicate the video is uploaded when upload finish event is raised.
        ''' </summary>
        ''' <param name="sender">The uploader process</param>
        ''' <param name="e">Event Arguments</param>
        ''' <remarks></remarks>
        Private Sub Uploader_OnUploadFinished(ByVal sender As Object, ByVal e As EventArgs)
            ' isUploaded starts False, so a failure before the check leaves the converted file in
            ' place.
            Dim isUploaded As Boolean = False
            Dim fileId As Integer = 0
            Dim ps As Files.AzureUploadProcessor = Nothing
            Dim factory As FileSyncManager = Me.GetService(Of FileSyncManager)()
            Dim syncState As CvSyncState = CvSyncState.GetSyncState

            Try
                ps = CType(sender, Files.AzureUploadProcessor)
                fileId = ps.FileId

                ' For any location other than Local, the checksum is confirmed at the destination
                ' with the home user's credentials and, when found, saved to the local sync info.
                ' For Local, only the existing sync info is consulted.
                If Me.DestinationLocation <> DataLocations.Local Then
                    Dim homeUser As CvHomeUser = Me.GetService(Of CvHomeUser)()
                    isUploaded = Me.GetService(Of CvHomeAdmin).IsDataAvailableInAzureInThread(homeUser.UserName, homeUser.Password, DestinationLocation, ps.FileChecksum)
                    If isUploaded Then
                        factory.SaveDataSyncInfoToXml(ps.FileChecksum, Me.DestinationLocation)
                    End If
                Else
                    isUploaded = factory.IsDataSync(ps.FileChecksum, True, DestinationLocation)
                End If

                If isUploaded Then
                    ServiceLog.RecordMessage(Nothing, $"Upload finished. Chapter ID: {fileId}; Chapter Checksum: {ps.FileChecksum}.", "{0869D78F-1820-437a-BA15-45B655ECB3A1}")

                    ' The converted source file is deleted only after confirmation and only when
                    ' KeepConvertedFile is off; an unconfirmed upload keeps the file on disk.
                    If Not syncState.KeepConvertedFile Then
                        CvFileController.DeleteFileIfExists(ps.SourceFilePath)
                    End If
                Else
                    ServiceLog.RecordMessage(Nothing, $"File uploaded successful, but the status cannot be confirmed. Chapter ID: {fileId}; Chapter Checksum: {ps.FileChecksum}", "{912615A3-542C-4BE1-94A7-D6707D1F4747}")
                End If
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                If ps Is Nothing Then
                    ServiceLog.RecordMessage(ex, "Error occurred when video upload finish. There's no upload message sender.", "{0137F87C-EDFC-40b3-B69B-ED47026A16D6}")
                Else
                    ServiceLog.RecordMessage(ex, $"An error occurred when video upload finish. Chapter ID: {ps.FileId}; Chapter Checksum: {ps.FileChecksum}; File: {ps.SourceFilePath}", "{DFDF5CFE-B168-4998-AFCF-ABF62D96057A}")
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Runs after Uploader_OnUploadFinished on the same event; errors are logged and not passed
        ''' back to the uploader that raised it.
        ''' </summary>
        Private Sub Uploader_OnUploadFinished_TryGetLink(ByVal sender As Object, ByVal e As EventArgs)
            Try
                Dim processor As Files.AzureUploadProcessor = CType(sender, Files.AzureUploadProcessor)
                TryGetLinkIfAllDataUploaded(processor.RecordId)
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{D24F486B-6705-4131-B1D2-E09E89015E3A}")
            End Try
        End Sub

#End Region

        ''' <summary>
        ''' Walks uploaderList by index because DisposeUploader removes entries. After a removal,
        ''' the index is lowered by one so the Finally increment lands on the item that shifted into
        ''' that slot. Example: for [A stopped, B running], A is disposed at index 0, the index goes
        ''' to -1 and then 0, and B is checked next.
        ''' </summary>
        Private Sub DisposeStoppedUploaders()
            Dim idxUploader As Integer = 0
            SyncLock Me.uploaderList.SyncRoot
                Do While idxUploader < uploaderList.Count
                    Dim processor As AzureUploadProcessor
                    Try
                        processor = CType(Me.uploaderList.Item(idxUploader), AzureUploadProcessor)
                        ' Only uploaders whose Running is False are disposed; running ones are
                        ' skipped.
                        If processor.Running Then
                        Else
                            DisposeUploader(processor)
                            idxUploader = idxUploader - 1
                        End If
                    Catch ex As ThreadAbortException
                        Throw
                    Catch ex As Exception
                        ' A failed cast or check is logged and the index still advances.
                        ServiceLog.RecordMessage(ex, , "{4A045846-79C9-4D3C-BC4E-0F8C13B42BE3}")
                    Finally
                        idxUploader = idxUploader + 1
                    End Try

                Loop
            End SyncLock
        End Sub

        ''' <summary>
        ''' Handlers are removed before Dispose so a late aborted or finished event from the
        ''' uploader no longer reaches this controller.
        ''' </summary>
        Private Sub DisposeUploader(ByVal fileUploader As Files.AzureUploadProcessor)
            Try
                If fileUploader Is Nothing Then Return
                With fileUploader
                    RemoveHandler .ProcedureAborted, AddressOf Me.Uploader_OnUploadAborted
                    RemoveHandler .ProcedureFinished, AddressOf Me.Uploader_OnUploadFinished
                    RemoveHandler .ProcedureFinished, AddressOf Me.Uploader_OnUploadFinished_TryGetLink 'to get links
                    .Dispose()
                End With
                SyncLock Me.uploaderList.SyncRoot
                    If Me.uploaderList.Contains(fileUploader) Then
                        Me.uploaderList.Remove(fileUploader)
                    End If
                End SyncLock
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{D5FC604F-2C65-4145-92E4-BEEDAC7D9BF3}")
            End Try
        End Sub

        ''' <summary>
        ''' Returns True only when the record's links were created. Chapter packages need every
        ''' chapter checksum synced, and audio packages every audio checksum; an empty list, any
        ''' unsynced item or any other package type gives False. Example: for a record with three
        ''' chapters, the first two finished events return False and the third creates the links.
        ''' </summary>
        Private Function TryGetLinkIfAllDataUploaded(ByVal recordId As Integer) As Boolean
            Dim factory As FileSyncManager = Me.GetService(Of FileSyncManager)()
            Try
                Using pkg As New ClkPackage
                    ' The package is filled from the record and disposed by Using before the links
                    ' are created.
                    ClkPackageRead.Initialize(pkg, recordId)
                    If (pkg IsNot Nothing) AndAlso (pkg.Package_Type = ClkPackage.ObjectType.Chapter) Then
                        If Not pkg.Chapters Is Nothing AndAlso pkg.Chapters.Count > 0 Then
                            For Each ch In pkg.Chapters
                                If Not factory.IsDataSync(ch.Checksum, False, DestinationLocation) Then
                                    Return False
                                End If
                            Next
                        Else
                            Return False
                        End If
                    ElseIf (pkg IsNot Nothing) AndAlso (pkg.Package_Type = ClkPackage.ObjectType.Audio) Then
                        If Not pkg.Audios Is Nothing AndAlso pkg.Audios.Count > 0 Then
                            For Each audio In pkg.Audios
                                If Not factory.IsDataSync(audio.Checksum, False, DestinationLocation) Then
                                    Return False
                                End If
                            Next
                        Else
                            Return False
                        End If

                    Else
                        Return False
                    End If
                End Using

                Using syncController As New CvDataSyncController(Me)
                    ' CreateRecordLinks runs only after every checksum passed the sync check
                    ' above, and its result becomes the function's result.
                    Return syncController.CreateRecordLinks(recordId, False, DestinationLocation)
                End Using
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{DA1BF89C-13AD-4DC9-A4CF-92A87D41851E}")
                Return False
            End Try
        End Function


    End Class
End Namespace
