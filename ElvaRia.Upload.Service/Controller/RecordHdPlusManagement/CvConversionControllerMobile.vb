Imports System.ComponentModel.Design
Imports System.Text.RegularExpressions
Imports ElvaRia.Data.Local
Imports ElvaRia.Data.Local.Controllers
Imports ElvaRia.Upload.Accelerate
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Conversion
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.IPC.ServiceIPC
Imports ElvaRia.Upload.Components.Net
Imports ElvaRia.Upload.Service.Controller.Conversion
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess
Imports ElvaRia.Upload.Service.Files
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Upload.Service.ServiceIPC
Imports ElvaRia.Upload.Synchronizer
Imports ElvaRia.Upload.Upload
Imports FenviNor
Imports FenviNor.Log

Namespace Controller.RecordHdPlusManagement
    ''' <summary>
    ''' The controller class for media conversion
    ''' </summary>
    Friend Class CvConversionControllerMobile
        Implements ElvaRia.Upload.Components.Controller.IProcedureController, IServiceProvider

        ''' <summary>
        ''' Upper bound, in milliseconds, for WaitForConverterEventHandled: 900000 ms is 15 minutes,
        ''' or 3600 polls at the 250 ms interval below.
        ''' </summary>
        Const MEDIA_CONVERSION_EVENT_HANDLING_TIMEOUT As Integer = 900000
        ''' <summary>
        ''' Poll interval of the wait loop; elapsed time is counted by adding this value after each
        ''' sleep rather than by reading a clock, so the real wait can run longer than the nominal
        ''' total.
        ''' </summary>
        Const MEDIA_CONVERSION_EVENT_HANDLING_WAIT_INTERVAL As Integer = 250 '250ms
        ''' <summary>
        ''' Attempts per chapter in SynchronizeRecordHdPlusVersion; only a WebException leads to
        ''' another attempt, and when the last of the 5 attempts (n = 4) fails, the whole sync is
        ''' cancelled.
        ''' </summary>
        Const MAX_SYNC_TRY As Integer = 5
#Region "Variables"
        ''' <summary>
        ''' Backing field for RecordId; both passes reload the package from this id, so it must be
        ''' set before Start.
        ''' </summary>
        Private _RecordId As Integer
        ''' <summary>
        ''' Target location used for sync checks, converted file paths, cache archiving and log
        ''' text; the constructor sets it to Azure.
        ''' </summary>
        Private _DestinationLocation As DataLocations
        ''' <summary>
        ''' Used only in log and status text, for example "Converting for {0}".
        ''' </summary>
        Private _ConversionType As String = "ElvaRia Online HD"

        ''' <summary>
        ''' Captured once from CvSyncState.LibraryInfo when the instance is created; it supplies the
        ''' local cache root path and the home user's local-cache setting.
        ''' </summary>
        Private libInfo As ILibraryServerInfo = CvSyncState.LibraryInfo

        ''' <summary>
        ''' Checksums found broken while this instance lives; RecordDvrError and
        ''' FileChecksumStatusValid add to it, and FileChecksumStatusValid checks it first so a bad
        ''' source is not converted again.
        ''' </summary>
        Protected brokenFileList As New List(Of String)
        ''' <summary>
        ''' Error states cached per checksum by GetErrorStateByIdentifier;
        ''' TryCopyErrorStateWithSameIdentifier appends copied states to the cached list in place.
        ''' </summary>
        Protected errorStateList As New Dictionary(Of String, List(Of ProcessError))
        ''' <summary>
        ''' Created in the constructor over the parent provider; a lookup for a type not added here
        ''' falls through to the parent, as ServiceContainer does.
        ''' </summary>
        Private services As System.ComponentModel.Design.ServiceContainer
#End Region

#Region "ProcedureController Interface"
        Public Event ProcedureAborted(ByVal sender As Object, ByVal e As System.EventArgs) Implements ElvaRia.Upload.Components.Controller.IProcedureController.ProcedureAborted
        Public Event ProcedureFinished(ByVal sender As Object, ByVal e As System.EventArgs) Implements ElvaRia.Upload.Components.Controller.IProcedureController.ProcedureFinished
        Public Event ProcedureStarted(ByVal sender As Object, ByVal e As System.EventArgs) Implements ElvaRia.Upload.Components.Controller.IProcedureController.ProcedureStarted

        ''' <summary>
        ''' The parameter is ignored and Run executes on the calling thread, so Start returns only
        ''' after both the conversion and the sync pass end.
        ''' </summary>
        Public Sub Start(ByVal parameter As Object) Implements ElvaRia.Upload.Components.Controller.IProcedureController.Start
            Run()
        End Sub

        Public Sub [Stop]() Implements ElvaRia.Upload.Components.Controller.IProcedureController.Stop
            'Nothing to do
        End Sub

        Public Sub Abort() Implements ElvaRia.Upload.Components.Controller.IProcedureController.Abort
            'Nothing to do
        End Sub


        ''' <summary>
        ''' Conversion has to come first, because the sync pass uploads only chapters whose
        ''' converted file already exists in the local cache.
        ''' </summary>
        Protected Overridable Sub Run()
            Try
                'Create HD version picture.
                CreateRecordHdPlusVersion()
                'Sync HD version picture.
                SynchronizeRecordHdPlusVersion()
            Catch tae As Threading.ThreadAbortException
                ' Thread aborts and cancellations are passed on; OperationCanceledException is
                ' what the sync pass throws after its last failed retry.
                Throw
            Catch oce As OperationCanceledException
                Throw
            Catch ex As Exception
                ' Any other failure is logged and swallowed, so the caller sees Start return
                ' normally.
                ServiceLog.RecordMessage(ex, Nothing, "{8D18DE11-F708-4507-881C-3B5DF3EF5DD0}")
            End Try
        End Sub

#End Region


#Region "Super Complicated Class related functions"
        ''' <summary>
        ''' Frees the resources used by this instance.
        ''' </summary>
        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            ' Guards against disposing the container twice; an exception thrown while disposing it
            ' is swallowed.
            If (Not Me.disposedValue) Then
                Try
                    ' Disposing the container also disposes the services added to it that
                    ' implement IDisposable, as ServiceContainer does.
                    Me.services.Dispose()
                Catch ex As Exception
                End Try

            End If
            Me.disposedValue = True
        End Sub

        ''' <summary>
        ''' Frees the resources used by this instance.
        ''' </summary>
        Public Sub Dispose() Implements System.IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
            Me.Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub


#End Region

#Region "IServiceProvider Interface"

        Public Function GetService(ByVal serviceType As System.Type) As Object _
            Implements System.IServiceProvider.GetService
            ' Returns Nothing if the container has not been created yet; otherwise the lookup goes
            ' to the container and then to its parent.
            If services Is Nothing Then Return Nothing
            Return services.GetService(serviceType)
        End Function

#End Region

        ''' <summary>
        ''' The record whose package both passes load; CvMediaConverter also receives it as
        ''' VideoRecordId.
        ''' </summary>
        Public Property RecordId() As Integer
            Get
                Return Me._RecordId
            End Get
            Set(ByVal value As Integer)
                Me._RecordId = value
            End Set
        End Property

        ''' <summary>
        ''' Read by almost every step, including path lookup, sync checks, archiving and uploader
        ''' setup, so changing it between the two passes would make them work on different
        ''' locations.
        ''' </summary>
        Public Property DestinationLocation() As ElvaRia.Upload.Components.Controller.Database.DataLocations
            Get
                Return Me._DestinationLocation
            End Get
            Set(ByVal value As ElvaRia.Upload.Components.Controller.Database.DataLocations)
                Me._DestinationLocation = value
            End Set
        End Property

        ''' <summary>
        ''' Free text shown in logs and status messages; it does not affect how conversion or upload
        ''' is done.
        ''' </summary>
        Public Property ConversionType() As String
            Get
                Return Me._ConversionType
            End Get
            Set(ByVal value As String)
                Me._ConversionType = value
            End Set
        End Property

#Region "Constructor"
        ''' <summary>
        ''' Registers the services the helpers resolve later, in dependency order: temp files, user,
        ''' optional proxy, then managers built on this container, then the admin client. A later
        ''' lookup for a type not registered here goes to parentProvider.
        ''' </summary>
        Public Sub New(ByVal parentProvider As IServiceProvider)
            services = New ServiceContainer(parentProvider)
            ' Temp files go to a new GUID-named folder under common application data, so two
            ' instances do not share temp files.
            Dim tempFileController As New CvTempFileController(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ElvaRia\ElvaRia Online\Service\" + System.Guid.NewGuid.ToString)
            services.AddService(GetType(CvTempFileController), tempFileController)

            Dim user As New CvHomeUser
            services.AddService(GetType(CvHomeUser), user)

            ' The proxy is taken from the user and registered only when present, since
            ' ServiceContainer.AddService rejects a Nothing instance.
            Dim proxy As System.Net.IWebProxy = user.Proxy
            If (Not proxy Is Nothing) Then
                Me.services.AddService(GetType(System.Net.IWebProxy), proxy)
            End If

            ' Built after the user and proxy are registered, so these managers can resolve them
            ' from the container they are given.
            Dim dataMgr As New ElvaRia.Upload.Components.Controller.Database.BrokenDataManager(Me.services)
            services.AddService(GetType(ElvaRia.Upload.Components.Controller.Database.BrokenDataManager), dataMgr)

            Dim fileSyncMgr As New ElvaRia.Upload.Components.Controller.Database.FileSyncManager(Me.services)
            services.AddService(GetType(ElvaRia.Upload.Components.Controller.Database.FileSyncManager), fileSyncMgr)

            Dim _cvHome As New ElvaRia.Upload.Components.Net.CvHomeAdmin
            ' Gets the same proxy as the user, which may be Nothing.
            _cvHome.Proxy = proxy
            services.AddService(GetType(ElvaRia.Upload.Components.Net.CvHomeAdmin), _cvHome)


            ' Default destination; a caller can change it before Start.
            Me.DestinationLocation = ElvaRia.Upload.Components.Controller.Database.DataLocations.Azure
        End Sub
#End Region

#Region "Conversion and Upload"
        'dealing with chapter.
        Private Sub CreateRecordHdPlusVersion()

            'we already loaded the metadata at this stage
            Dim id As Integer = Me.RecordId
            ' Resolved from this instance's container, which registered it in the constructor.
            Dim syncMgr As FileSyncManager = Me.GetService(Of FileSyncManager)()
            Dim package As ClkPackage = Nothing
            Try
                package = New ClkPackage
                ' Loads the record's metadata into the new package; the chapters iterated below
                ' come from it.
                ClkPackageRead.Initialize(package, id)
                ' Only video packages are converted; for anything else a message is logged and no
                ' chapter is touched, and the sync pass makes the same check.
                If package.Package_Type <> ClkPackage.ObjectType.Video Then
                    ServiceLog.RecordMessage(Nothing, String.Format("This content is not eligible for HD conversion. Record ID: {0}", id), "{AB9C47EB-C55D-4372-BB15-65C3CB454D31}")
                    Exit Sub
                End If

                ' Each chapter passes four gates in order: checksum and broken state, physical
                ' file, already synced to the destination, converted file already in the cache.
                ' Only a chapter that passes all four is converted; for example, a chapter whose
                ' checksum is in brokenFileList stops at the first gate and has its error state
                ' copied and recorded again.
                For Each chapter As ClkPackage.Chapter In package.Chapters
                    ' With an empty checksum this check also runs the physical-file check itself,
                    ' so a missing file is recorded there before the next line runs.
                    If Not FileChecksumStatusValid(chapter) Then Continue For
                    If Not PhysicalFileStatusValid(chapter) Then Continue For

                    ' The conversion pass passes True here, while the sync pass passes False for
                    ' the same check.
                    If syncMgr.IsDataSync(chapter.Checksum, True, Me.DestinationLocation) Then Continue For
                    ' Chapters with a non-empty converted file in the cache are not converted
                    ' again; this is the same test the sync pass uses to pick chapters to upload.
                    If IsChapterConverted(chapter) Then Continue For

                    CreateChapterCache(chapter)
                Next
            Catch ex As Exception
                ' CreateChapterCache catches its own errors, so an exception here comes from
                ' loading the package or from the gates, and it ends the loop for the remaining
                ' chapters.
                ServiceLog.RecordMessage(ex, Nothing, "{196FC8AC-7913-4673-80E2-73A600BD56C0}")
            Finally
                ' The package is disposed in the Finally block whether the loop completes, exits
                ' early or fails.
                If package IsNot Nothing Then package.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Converts one chapter into the cache, working on a temp copy of its file; every path that
        ''' ends without running the converter queues the temp copy for automatic deletion, and the
        ''' converter handlers do the same on the converter path.
        ''' </summary>
        Private Sub CreateChapterCache(ByVal chapter As ClkPackage.Chapter)
            Try
                Dim tempFileAdmin As CvTempFileController = Me.GetService(Of CvTempFileController)()
                ' The temp copy keeps the chapter's extension.
                Dim srcFilePath As String = tempFileAdmin.GetTempFile(chapter.Extension, False)
                Dim localCacheRootFolder As String = libInfo.LocalCacheDataPath
                ' Checked again here because the gate in the caller ran earlier; the chapter's
                ' file status is put into the log message.
                If String.IsNullOrEmpty(chapter.Path) OrElse (Not System.IO.File.Exists(chapter.Path)) Then
                    ServiceLog.RecordMessage(Nothing, String.Format("Failed to do a HD conversion as the chapter file does not exist: {0}. File status: {1}", ClkPackageRead.GetInfo(chapter), chapter.FileStatus), "{54F928B2-1AD9-4031-B254-385E128A25BA}")
                    Exit Sub
                End If

                ' The validator and the converter work on this copy, so the chapter's own file is
                ' left unchanged.
                chapter.CopyTo(srcFilePath)

                Dim validationStatus As VideoValidationStatus = ElvaRia.Upload.Components.VideoUtility.ValidateVideo(chapter, srcFilePath)
                If validationStatus <> ElvaRia.Upload.Components.VideoValidationStatus.OK Then
                    ' Wrapping the status in InvalidDataException makes RecordDvrError classify it
                    ' as a broken source, which marks the checksum broken in the database, in
                    ' BrokenDataManager and in brokenFileList, so later chapters with the same
                    ' checksum are skipped.
                    Dim ex As New IO.InvalidDataException(String.Format("Failed to validate video: {0}", validationStatus))
                    'InvalidDataException
                    RecordDvrError(chapter, ex)
                    tempFileAdmin.AddToAutoDeleteList(srcFilePath)
                    Exit Sub
                End If

                ' An H.264 MP4 whose data location already matches the destination is copied into
                ' the cache as it is, instead of being converted.
                If ElvaRia.Upload.Components.VideoUtility.IsH264MP4Video(srcFilePath) Then
                    Dim syncState As CvSyncState = CvSyncState.GetSyncState
                    If syncState.GetVideoFileDataLocation(srcFilePath) = Me.DestinationLocation Then
                        Dim descFilePath As String = Nothing
                        Try
                            ' Same path function that IsChapterConverted and SyncChapterCache use,
                            ' so the copied file is exactly what those later steps look for.
                            descFilePath = ElvaRia.Upload.Components.Data.FilePathFinder.GetConvertedFilePath(localCacheRootFolder, chapter.Checksum, Me.DestinationLocation, ClkPackage.ObjectType.Video)
                            Using copier As New FenviNor.CvFileCopier
                                ' The final True lets an existing file at the destination be
                                ' overwritten.
                                If copier IsNot Nothing Then copier.CopyFile(srcFilePath, descFilePath, True)
                            End Using
                            ServiceLog.RecordMessage(Nothing, String.Format("No conversion is required and a MP4 file is copied successfully. Record:{0}; Chapter: {1}({2})", chapter.RecordID, chapter.Title, chapter.ID), "{C6040357-AC3B-4CC0-956A-94008B734778}")
                        Catch ex_Copy As Exception
                            ' A copy failure is only logged; no converted file exists then, so
                            ' IsChapterConverted stays False and the sync pass skips this chapter.
                            ServiceLog.RecordMessage(ex_Copy, String.Format("Fail to copy a MP4 file. Source: {0}; Destination: {1}", srcFilePath, descFilePath), "{CB57EC86-471C-415D-8694-86D9D0B5B7FD}")
                        End Try

                        ' The temp source copy is archived, not the cache copy; this happens even
                        ' when the copy above failed.
                        If Me.libInfo.HomeUser.IsLocalCacheEnabled Then
                            Me.ArchiveFile(srcFilePath, chapter.Checksum)
                        Else
                            ServiceLog.RecordMessage(Nothing, "Local caching is disabled. So no MP4 file will be saved in local cache.", "{7BCBE731-E9B5-4F95-A335-4DF36DC3F650}")
                        End If

                        tempFileAdmin.AddToAutoDeleteList(srcFilePath)
                        ' Ends here so the converter below is not run for a file that needs no
                        ' conversion.
                        Exit Sub
                    End If
                End If


                ' The converter gets this controller as its service provider, and Tag carries the
                ' chapter ID, which every converter handler reads back with CInt.
                Using converter As New CvMediaConverter(Me) With {.SourceFileFilePath = srcFilePath, .LocalCacheRootDirPath = localCacheRootFolder, .ChapterChecksum = chapter.Checksum, .Location = Me.DestinationLocation, .SourceChapterInfo = ClkPackageRead.GetInfo(chapter), .VideoRecordId = Me.RecordId, .Tag = chapter.ID, .MediaType = ClkPackage.ObjectType.Video}
                    ' Handlers are attached before Start so that no progress, abort or finish
                    ' event is missed.
                    Me.AddConverterEventHandlers(converter)
                    Me.SendStartupMessage(converter)
                    converter.Start(Nothing)
                    ' Wait returns when the conversion ends, but the event handlers may still be
                    ' running, so the next call polls the Finished flag those handlers set before
                    ' the Using block disposes the converter.
                    converter.Wait()
                    ' If neither handler sets Finished within 15 minutes, the wait gives up and
                    ' the converter is disposed anyway; the handlers exit at once when they find
                    ' it disposed.
                    Me.WaitForConverterEventHandled(converter)
                End Using


            Catch tae As Threading.ThreadAbortException
                ' Thread aborts pass through; any other failure is logged, so one failing chapter
                ' does not stop the loop in CreateRecordHdPlusVersion.
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{775154D7-614E-4D55-B572-9A01A7A15D51}")
            End Try
        End Sub

        ''' <summary>
        ''' Upload pass: loads the package again, skips chapters already synced or not converted,
        ''' and uploads the rest one by one with retries.
        ''' </summary>
        Private Sub SynchronizeRecordHdPlusVersion()

            'we already loaded the metadata at this stage
            Dim id As Integer = Me.RecordId
            ' Same FileSyncManager instance that the conversion pass used, from this instance's
            ' container.
            Dim syncMgr As FileSyncManager = Me.GetService(Of FileSyncManager)()
            Dim package As ClkPackage = Nothing
            Try
                package = New ClkPackage
                ' The package is reloaded rather than reused from the conversion pass.
                ClkPackageRead.Initialize(package, id)
                If package.Package_Type <> ClkPackage.ObjectType.Video Then
                    ServiceLog.RecordMessage(Nothing, String.Format("This content is not eligible for HD video uploading. Record ID: {0}; Content Type: {1}", id, package.Package_Type.ToString()), "{5C9C98AF-1440-417E-B603-957F504BD78C}")
                    Exit Sub
                End If

                For Each chapter As ClkPackage.Chapter In package.Chapters
                    ' False is passed here, while the conversion pass passes True to the same
                    ' check.
                    If syncMgr.IsDataSync(chapter.Checksum, False, Me.DestinationLocation) Then Continue For
                    ' Chapters without a non-empty converted file are skipped; for example, a
                    ' chapter whose conversion was aborted has no cache file and is not uploaded.
                    If Not Me.IsChapterConverted(chapter) Then Continue For

                    ' n runs from 0 to 4; a normal return leaves the loop. A WebException on
                    ' attempts 0 to 3 is dropped and the next attempt starts at once, with no
                    ' delay; on attempt 4 it is logged and turned into an
                    ' OperationCanceledException, which stops the remaining chapters and reaches
                    ' Run.
                    For n As Integer = 0 To MAX_SYNC_TRY - 1
                        Try
                            ' Errors other than WebException are caught and logged inside
                            ' SyncChapterCache, so the call returns and the loop exits without a
                            ' retry.
                            SyncChapterCache(chapter)
                            Exit For
                        Catch ex_Web As System.Net.WebException
                            If n >= (MAX_SYNC_TRY - 1) Then
                                ServiceLog.RecordMessage(ex_Web, String.Format("Unable to sync chapter online. {0}. {1}", ClkPackageRead.GetInfo(chapter), ex_Web.ToString), "{3F4FB71A-022C-453C-9191-E01FDAA73166}")
                                Throw New OperationCanceledException("Chapter sync operation is cancelled.", ex_Web)
                            End If
                        End Try
                    Next
                Next
            Finally
                ' There is no Catch block here, so the cancellation from the retry loop, or any
                ' load failure, goes on to Run after the package is disposed.
                If package IsNot Nothing Then package.Dispose()
            End Try
        End Sub


        ''' <summary>
        ''' Uploads one converted chapter, unless the server already has data for its checksum, in
        ''' which case only the local sync record is written.
        ''' </summary>
        Private Sub SyncChapterCache(ByVal chapter As ClkPackage.Chapter)
            Try
                Dim chapterId As Integer = chapter.ID
                Dim chapterChecksum As String = chapter.Checksum
                Dim localCacheRootFolder As String = Me.libInfo.LocalCacheDataPath
                Dim location As ElvaRia.Upload.Components.Controller.Database.DataLocations = Me.DestinationLocation
                ' The upload source is the converted file in the local cache, at the same path the
                ' conversion wrote to.
                Dim SrcFilePath As String = ElvaRia.Upload.Components.Data.FilePathFinder.GetConvertedFilePath(localCacheRootFolder, chapterChecksum, location, ClkPackage.ObjectType.Video)

                'Check if the file already has been successfully uploaded to Azure.
                Dim user As ElvaRia.Upload.Components.CvHomeUser = Me.GetService(Of ElvaRia.Upload.Components.CvHomeUser)()
                Dim _cvHome As ElvaRia.Upload.Components.Net.CvHomeAdmin = Me.GetService(Of ElvaRia.Upload.Components.Net.CvHomeAdmin)()
                Dim username As String = user.UserName
                Dim password As String = user.Password
                ' Asks the server with the user's credentials whether this checksum is already
                ' stored at the location; if so, the upload is skipped and the sync record is
                ' saved locally.
                If _cvHome.IsDataAvailableInAzureInThread(username, password, location, chapterChecksum) Then
                    Dim mgr As ElvaRia.Upload.Components.Controller.Database.FileSyncManager = Me.GetService(Of ElvaRia.Upload.Components.Controller.Database.FileSyncManager)()
                    mgr.SaveDataSyncInfoToXml(chapterChecksum, location)
                Else
                    ' The uploader gets this controller as its service provider and the chapter's
                    ' checksum, ID, record and cached file path.
                    Dim uploader As New ElvaRia.Upload.Service.Files.AzureUploadProcessor(Me)
                    uploader.DataLocation = location
                    uploader.FileChecksum = chapterChecksum
                    uploader.FileId = chapterId
                    uploader.SourceFilePath = SrcFilePath
                    uploader.RecordId = chapter.RecordID
                    ' The result of the upload arrives through these events rather than a return
                    ' value; DisposeUploader detaches them again.
                    AddHandler uploader.ProcedureAborted, AddressOf Uploader_OnUploadAborted
                    AddHandler uploader.ProcedureFinished, AddressOf Uploader_OnUploadFinished

                    Try
                        ' Progress 0 marks the start of the upload in the file-state broadcast.
                        FileStateBroadcaster.SendFileState(chapterId, 0, "Upload started")
                        ServiceLog.RecordMessage(Nothing, String.Format("Start uploading chapter. {0}.", ClkPackageRead.GetInfo(chapter)), "{5FD54F75-3873-4A9E-931D-B936A02482E7}")
                        uploader.StartWithoutThread()
                    Finally
                        ' The handlers are detached and the uploader is disposed even when the
                        ' upload throws.
                        DisposeUploader(uploader)
                    End Try
                End If

            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex_wen As System.Net.WebException
                ' WebException is passed up so the retry loop in SynchronizeRecordHdPlusVersion
                ' sees it; any other exception is logged here and swallowed.
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{8D8B4B5F-1987-49F5-84A4-E02CFC941F04}")
            End Try
        End Sub

        ''' <summary>
        ''' Handles a failed upload: clears the checksum from the shared upload request set, logs to
        ''' the network and service logs, and broadcasts and writes an error state for the chapter.
        ''' </summary>
        Private Sub Uploader_OnUploadAborted(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim exUpload As Exception = Nothing
            Dim chapterId As Integer = 0
            Dim fileUploader As AzureUploadProcessor = Nothing
            Dim argsCV As CvEventArgs = Nothing
            Dim syncState As CvSyncState = CvSyncState.GetSyncState
            Try
                ' The sender is cast without a type check; a different sender type throws and is
                ' logged by the Catch block below.
                fileUploader = CType(sender, AzureUploadProcessor)
                ' The exception is available only when the args are CvEventArgs; otherwise
                ' exUpload stays Nothing and the generic "Upload Failed." message is used.
                If e IsNot Nothing AndAlso TypeOf (e) Is CvEventArgs Then
                    argsCV = CType(e, CvEventArgs)
                    exUpload = argsCV.Exception
                End If
                chapterId = fileUploader.FileId

                ' RequestedUploadFiles comes from the shared CvSyncState, so access to it is
                ' locked on the collection; removing the checksum lets the file be requested
                ' again.
                SyncLock (syncState.RequestedUploadFiles)
                    If syncState.RequestedUploadFiles.Contains(fileUploader.FileChecksum) Then
                        syncState.RequestedUploadFiles.Remove(fileUploader.FileChecksum)
                    End If
                End SyncLock

                ' A positive chapter ID selects messages that include the chapter ID and checksum;
                ' otherwise only the file path is logged.
                If chapterId > 0 Then
                    NetworkLog.RecordMessage(Nothing, String.Format("File may not be able to upload to the remote server. Chapter ID: {0}; Chapter Checksum: {1}; File: {2}; {3} ({4})", chapterId, fileUploader.FileChecksum, fileUploader.SourceFilePath, Me.ConversionType, Me.DestinationLocation.ToString()), Nothing)
                    ServiceLog.RecordMessage(exUpload, String.Format("Error occurred while uploading file. Chapter ID: {0}; Chapter Checksum: {1}; File: {2}; {3} ({4})", chapterId, fileUploader.FileChecksum, fileUploader.SourceFilePath, Me.ConversionType, Me.DestinationLocation.ToString()), "{81622A09-9764-4C4C-B9DF-AE595E850420}")
                Else
                    NetworkLog.RecordMessage(Nothing, String.Format("File may not be able to upload to the remote server. File: {0}; {1} ({2})", fileUploader.SourceFilePath, Me.ConversionType, Me.DestinationLocation.ToString()), "{C48F6BD1-7DCD-4F0F-BA60-DD0A27743D7B}")
                    ServiceLog.RecordMessage(exUpload, String.Format("Error occurred while uploading file. File: {0}; {1} ({2})", fileUploader.SourceFilePath, Me.ConversionType, Me.DestinationLocation.ToString()), "{B5AD8BC9-F9DE-4988-8971-8892313D8CBF}")
                End If

                Dim errorState As ProcessError = Nothing
                ' The error state carries the exception's message and stack trace when there is
                ' one; in both cases it is broadcast and then written through
                ' ProcessErrorStateWriter.
                If (exUpload Is Nothing) Then
                    errorState = New ProcessError With {.ID = chapterId, .Identifier = fileUploader.FileChecksum, .LogFilePath = Nothing, .Message = "Upload Failed.", .Object = ProcessError.ErrorObject.Chapter, .StackTrace = String.Empty, .UpdateTime = DateTime.Now}
                Else
                    errorState = New ProcessError With {.ID = chapterId, .Identifier = fileUploader.FileChecksum, .LogFilePath = Nothing, .Message = String.Format("Upload Failed. {0}", exUpload.Message), .Object = ProcessError.ErrorObject.Chapter, .StackTrace = exUpload.StackTrace, .UpdateTime = DateTime.Now}
                End If
                ErrorStateBroadcaster.SendErrorMessage(errorState)
                ProcessErrorStateWriter.Write(errorState)

            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                If fileUploader Is Nothing Then
                    ServiceLog.RecordMessage(ex, "Error occurred while handling upload abort", "{8AA30409-119A-4E66-90B2-3E866856223E}")
                Else
                    ServiceLog.RecordMessage(ex, String.Format("An error occurred while handling upload abort event. Chapter ID: {0}; Chapter Checksum: {1}; File: {2}", fileUploader.FileId, fileUploader.FileChecksum, fileUploader.SourceFilePath), "{33FCE34D-B0C1-4C6F-9372-2AC8C14CAD89}")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Handles a finished upload: confirms the result, records the sync when confirmed, and
        ''' deletes the converted file if it should not be kept.
        ''' </summary>
        Private Sub Uploader_OnUploadFinished(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim finished As Boolean = False
            Dim chapterId As Integer = 0
            Dim fileUploader As AzureUploadProcessor = Nothing

            Dim syncState As CvSyncState = CvSyncState.GetSyncState
            Try
                fileUploader = CType(sender, AzureUploadProcessor)
                chapterId = fileUploader.FileId

                Dim dataMgr As ElvaRia.Upload.Components.Controller.Database.FileSyncManager = Me.GetService(Of ElvaRia.Upload.Components.Controller.Database.FileSyncManager)()
                ' For any destination other than Local, success is confirmed by asking the server,
                ' and a confirmed upload is recorded with SaveDataSyncInfoToXml; for Local, the
                ' existing sync record is read instead.
                If Me.DestinationLocation <> DataLocations.Local Then
                    'Need to check the file status on the server
                    Dim user As ElvaRia.Upload.Components.CvHomeUser = Me.GetService(Of ElvaRia.Upload.Components.CvHomeUser)()
                    Dim _cvHome As ElvaRia.Upload.Components.Net.CvHomeAdmin = Me.GetService(Of ElvaRia.Upload.Components.Net.CvHomeAdmin)()
                    finished = _cvHome.IsDataAvailableInAzureInThread(user.UserName, user.Password, Me.DestinationLocation, fileUploader.FileChecksum)
                    If finished Then
                        dataMgr.SaveDataSyncInfoToXml(fileUploader.FileChecksum, Me.DestinationLocation)
                    End If
                Else
                    finished = dataMgr.IsDataSync(fileUploader.FileChecksum, True, Me.DestinationLocation)
                End If

                If finished Then
                    ServiceLog.RecordMessage(Nothing, String.Format("Upload finished. Chapter ID: {0}; Chapter Checksum: {1}; {2} ({3})", chapterId, fileUploader.FileChecksum, Me.ConversionType, Me.DestinationLocation.ToString()), "{0869D78F-1820-437a-BA15-45B655ECB3A1}")
                    NetworkLog.RecordMessage(Nothing, String.Format("Upload finished. Chapter ID: {0}; Chapter Checksum: {1}; {2} ({3})", chapterId, fileUploader.FileChecksum, Me.ConversionType, Me.DestinationLocation.ToString()), "{38C59CC5-DD1D-485C-9250-B44F0123DB3F}")

                    ' The converted file is removed only after a confirmed upload and only when
                    ' KeepConvertedFile is False; its attributes are reset to Normal first so a
                    ' read-only file can be deleted, and deletion errors are ignored.
                    If syncState.KeepConvertedFile = False Then
                        Try
                            If System.IO.File.Exists(fileUploader.SourceFilePath) Then
                                System.IO.File.SetAttributes(fileUploader.SourceFilePath, IO.FileAttributes.Normal)
                                System.IO.File.Delete(fileUploader.SourceFilePath)
                            End If
                        Catch ex As Exception

                        End Try
                    End If
                Else
                    ' When the upload cannot be confirmed, no sync record is saved and the
                    ' converted file is kept, so a later run sees the chapter as converted but not
                    ' synced and uploads it again.
                    ServiceLog.RecordMessage(Nothing, String.Format("File uploaded successful, but the status cannot be confirmed. Chapter ID: {0}; Chapter Checksum: {1}; {2} ({3})", chapterId, fileUploader.FileChecksum, Me.ConversionType, Me.DestinationLocation.ToString()), "{912615A3-542C-4BE1-94A7-D6707D1F4747}")
                End If

            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                If fileUploader Is Nothing Then
                    ServiceLog.RecordMessage(ex, "Error occurred when video upload finish. There's no upload message sender.", "{345F41E1-D697-463F-8093-B6FA4113E9CA}")
                Else
                    ServiceLog.RecordMessage(ex, String.Format("An error occurred when video upload finish. Chapter ID: {0}; Chapter Checksum: {1} File: {2}", fileUploader.FileId, fileUploader.FileChecksum, fileUploader.SourceFilePath), "{6A7AAA3A-7CFE-4131-AA89-817BE40F88E2}")
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Detaches both upload handlers before disposing, so a disposed uploader keeps no
        ''' reference to this controller.
        ''' </summary>
        Private Sub DisposeUploader(ByVal fileUploader As AzureUploadProcessor)
            Try
                RemoveHandler fileUploader.ProcedureAborted, AddressOf Uploader_OnUploadAborted
                RemoveHandler fileUploader.ProcedureFinished, AddressOf Uploader_OnUploadFinished
                fileUploader.Dispose()

            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{399D0018-7177-483B-98F4-98D3F200714B}")
            End Try
        End Sub

        ''' <summary>
        ''' True only when the converted file exists and is longer than 0 bytes; a zero-length file
        ''' counts as not converted. Any error is logged and treated as False.
        ''' </summary>
        Private Function IsChapterConverted(ByVal chapter As ClkPackage.Chapter) As Boolean
            Try
                Dim strFilePath As String = ElvaRia.Upload.Components.Data.FilePathFinder.GetConvertedFilePath(libInfo.LocalCacheDataPath, chapter.Checksum, Me.DestinationLocation, ClkPackage.ObjectType.Video)
                Dim fileInfo As New System.IO.FileInfo(strFilePath)
                If fileInfo.Exists AndAlso fileInfo.Length > 0 Then
                    Return True
                Else
                    Return False
                End If
            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{1543FAEE-6791-4E2C-9769-343D5649BF0C}")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Handles a failed conversion: logs it, marks a broken source where the exception type
        ''' calls for it, broadcasts the failure, and writes an error state; the Finally block
        ''' releases the waiting conversion loop.
        ''' </summary>
        Protected Overridable Sub Converter_OnProcedureAborted(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim chapterId As Integer = 0
            Dim exConv As System.Exception = Nothing
            Dim converter As CvMediaConverter = Nothing
            Dim clientService As DirectLibraryOnlineServiceDataSource = Nothing
            Dim package As ClkPackage = Nothing
            Try
                converter = CType(sender, CvMediaConverter)
                ' After the Using block has disposed the converter nothing is done, and the
                ' Finally block also skips removing handlers in that case.
                If converter.Disposed Then Exit Sub

                ' Tag was set to the chapter ID when the converter was created.
                chapterId = CInt(converter.Tag)
                clientService = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                ' The chapter is loaded fresh by ID from the library online data source rather
                ' than taken from the package of the conversion pass.
                package = CvLibraryDataSourceQuery.CreateClkPackageByChapterId(clientService, chapterId)
                Dim chapter As ClkPackage.Chapter = package.Chapters.FirstOrDefault(Function(c) c.ID = chapterId)

                If e IsNot Nothing AndAlso TypeOf (e) Is CvEventArgs Then
                    Dim args As CvEventArgs = CType(e, CvEventArgs)
                    exConv = args.Exception
                End If

                ' The conversion log gets the full exception text, and RecordDvrError decides from
                ' the exception type whether the source counts as broken.
                Me.RecordErrorToConversionLog(chapter, exConv)
                Me.RecordDvrError(chapter, exConv)
                ' The failure is broadcast with the progress the converter had reached.
                FileStateBroadcaster.SendFileState(chapter.ID, converter.Progress, "Conversion Failed")

                '# Sending record value if record boundry load was successful.
                Dim uploaded As Boolean = False
                If chapter.Record IsNot Nothing Then
                    uploaded = chapter.Record.Uploaded
                End If

                ' The specific message from GetDvrErrorMessage is used when one exists; otherwise
                ' a generic "Conversion failed." is used, with the exception message appended when
                ' there is one.
                Dim dcErrorState As String = Me.GetDvrErrorMessage(chapter, exConv)
                If String.IsNullOrEmpty(dcErrorState) = True Then
                    If exConv IsNot Nothing Then
                        dcErrorState = String.Format("Conversion failed. {0}", exConv.Message)
                    Else
                        dcErrorState = "Conversion failed."
                    End If
                End If

                Dim errorState As ProcessError = Nothing
                ' Both forms include the converter's log file path; only the second has a stack
                ' trace, since there is no exception without it.
                If exConv Is Nothing Then
                    errorState = New ProcessError With {.ID = chapter.ID, .Identifier = chapter.Checksum, .LogFilePath = converter.LogFilePath, .Message = dcErrorState, .Object = ProcessError.ErrorObject.Chapter, .UpdateTime = DateTime.Now}
                Else
                    errorState = New ProcessError With {.ID = chapter.ID, .Identifier = chapter.Checksum, .LogFilePath = converter.LogFilePath, .Message = dcErrorState, .Object = ProcessError.ErrorObject.Chapter, .StackTrace = exConv.StackTrace, .UpdateTime = DateTime.Now}
                End If
                ErrorStateBroadcaster.SendErrorMessage(errorState)
                ProcessErrorStateWriter.Write(errorState)


            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{17F78D9C-4ABF-43CB-9D0C-5C57DC9D2862}")
            Finally
                ' Queues the temp source copy for deletion and removes the handlers; removing the
                ' handlers sets Finished, which ends the wait in CreateChapterCache.
                If converter IsNot Nothing Then
                    Dim tempFileAdmin As CvTempFileController = Me.GetService(Of CvTempFileController)()
                    If tempFileAdmin IsNot Nothing Then
                        tempFileAdmin.AddToAutoDeleteList(converter.SourceFileFilePath)
                    End If
                    Me.RemoveConverterEventHandlers(converter)
                End If
                ' Both objects created above are disposed here, on success or failure.
                If package IsNot Nothing Then package.Dispose()
                If clientService IsNot Nothing Then clientService.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Handles a completed conversion: logs it, archives the converted file when local caching
        ''' is on, and broadcasts the final state; the Finally block releases the waiting loop.
        ''' </summary>
        Protected Overridable Sub Converter_OnProcedureFinished(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim converter As CvMediaConverter = Nothing
            Try
                ' Unlike the abort handler, this one checks the sender's type before casting, and
                ' leaves at once when the sender is not a live converter.
                If sender IsNot Nothing AndAlso TypeOf (sender) Is CvMediaConverter Then
                    converter = CType(sender, CvMediaConverter)
                End If

                If converter Is Nothing OrElse converter.Disposed Then Exit Sub

                Dim chapterId As Integer = CInt(converter.Tag)
                ServiceLog.RecordMessage(Nothing, String.Format("Conversion completed. {0}", converter.SourceChapterInfo), "{23746F63-DB12-4BB4-BE04-A565F931ED41}")

                ' The converter's output file is archived under the chapter checksum only when the
                ' home user has local caching enabled.
                If Me.libInfo.HomeUser.IsLocalCacheEnabled Then
                    Me.ArchiveFile(converter.DestinationFilePath, converter.ChapterChecksum)
                Else
                    ServiceLog.RecordMessage(Nothing, "Local caching is disabled. So no converted HD file will be saved in local cache.", "{D85903A2-9B99-4F64-9578-1FBE5C4B4DDC}")
                End If

                ' The final file state carries the converter's last progress value and the
                ' conversion type and location.
                FileStateBroadcaster.SendFileState(chapterId, converter.Progress, String.Format("Converted ({0}) for {1}", Me.ConversionType, Me.DestinationLocation.ToString()))

            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{163E3FEF-A341-459B-8BEA-46AD8313E550}")
            Finally
                ' Same release as in the abort handler: the temp copy is queued for deletion and
                ' the handlers are removed, which sets Finished.
                If converter IsNot Nothing Then
                    Dim tempFileAdmin As CvTempFileController = Me.GetService(Of CvTempFileController)()
                    tempFileAdmin.AddToAutoDeleteList(converter.SourceFileFilePath)
                    Me.RemoveConverterEventHandlers(converter)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Forwards each progress event as a file-state broadcast for the chapter ID held in Tag.
        ''' </summary>
        Protected Overridable Sub Converter_OnConversionProgressed(ByVal sender As System.Object, ByVal e As System.EventArgs)
            Dim converter As CvMediaConverter = Nothing
            Try
                converter = CType(sender, CvMediaConverter)
                FileStateBroadcaster.SendFileState(CInt(converter.Tag), converter.Progress, String.Format("Converting for {0}", Me.ConversionType))

            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{A71AD9D0-5187-417C-9453-62F86C92EA77}")
            End Try
        End Sub

        ''' <summary>
        ''' Saves a file's bytes to the cache under the checksum read as a GUID; a checksum that is
        ''' not in GUID format throws and is logged. ICacheDataManager is not registered in the
        ''' constructor, so it is resolved through the parent provider; if neither has it, the call
        ''' fails and is logged.
        ''' </summary>
        Protected Sub ArchiveFile(ByVal filePath As String, ByVal checksum As String)
            Try
                Dim cacheGuid As New Guid(checksum)
                Dim location As DataLocations = Me.DestinationLocation
                Dim cacheDataMgr As ICacheDataManager = Me.GetService(Of ICacheDataManager)()

                ' The stream is opened read-only, and its length is passed along with it to
                ' SaveCacheData.
                Using fsMedia As System.IO.FileStream = FileUtil.GetReadOnlyFileStream(filePath)
                    Dim fsMediaLength As Long = fsMedia.Length
                    cacheDataMgr.SaveCacheData(fsMedia, fsMediaLength, cacheGuid, location)
                End Using

            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As System.Exception
                ServiceLog.RecordMessage(ex, Nothing, "{E52CC167-FE46-4B0B-A266-B05BEE8FF366}")
            End Try
        End Sub
#End Region

#Region "Deal with converter events"
        ''' <summary>
        ''' All three converter events go to this controller's overridable handlers; a Nothing
        ''' converter is ignored.
        ''' </summary>
        Private Sub AddConverterEventHandlers(ByVal converter As CvMediaConverter)
            Try
                If converter Is Nothing Then Exit Sub

                AddHandler converter.ConversionProgressed, AddressOf Converter_OnConversionProgressed
                AddHandler converter.ProcedureAborted, AddressOf Converter_OnProcedureAborted
                AddHandler converter.ProcedureFinished, AddressOf Converter_OnProcedureFinished

            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{1BFC7536-9A23-44F1-A46F-36DF93158805}")
            End Try
        End Sub

        ''' <summary>
        ''' Detaches the three handlers and then sets Finished, which is the flag
        ''' WaitForConverterEventHandled polls; a disposed converter is left untouched.
        ''' </summary>
        Private Sub RemoveConverterEventHandlers(ByVal converter As CvMediaConverter)
            Try
                If converter Is Nothing OrElse converter.Disposed Then Exit Sub

                RemoveHandler converter.ConversionProgressed, AddressOf Converter_OnConversionProgressed
                RemoveHandler converter.ProcedureAborted, AddressOf Converter_OnProcedureAborted
                RemoveHandler converter.ProcedureFinished, AddressOf Converter_OnProcedureFinished
                ' Set only after the handlers are detached, so the waiting loop in
                ' CreateChapterCache ends once no further handler calls can arrive.
                converter.Finished = True

            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{3FDAAB3F-37DE-4CF3-B144-C4D9F0E30D0D}")
            End Try
        End Sub

#End Region


#Region "Conversion Error Handling"
        ''' <summary>
        ''' Turns a conversion exception into a message for the user; it returns Nothing when either
        ''' argument is Nothing or the exception type has no mapping, and the caller then builds a
        ''' generic message.
        ''' </summary>
        Private Function GetDvrErrorMessage(ByVal chapter As ClkPackage.Chapter, ByVal orgEx As Exception) As String
            If chapter Is Nothing OrElse orgEx Is Nothing Then Return Nothing

            Dim dcErrorState As String = Nothing
            If TypeOf (orgEx) Is CaptureAndConvert.MissingComponentException Then
                Dim missingCodecError As CaptureAndConvert.MissingComponentException = CType(orgEx, CaptureAndConvert.MissingComponentException)
                dcErrorState = String.Format("Missing Component: {0}. Please install the missing component/codec.", missingCodecError.MissingComponent)

            ElseIf TypeOf (orgEx) Is CaptureAndConvert.UnsupportedSourceException Then
                Dim unSupportError As CaptureAndConvert.UnsupportedSourceException = CType(orgEx, CaptureAndConvert.UnsupportedSourceException)
                ' The extension is shown without its dot; for example, a chapter path ending in
                ' "clip.avi" gives "avi".
                dcErrorState = String.Format("Conversion failed. File format {0} is not supported. {1}", System.IO.Path.GetExtension(chapter.Path).Trim("."c), unSupportError.Message)



            ElseIf TypeOf (orgEx) Is CaptureAndConvert.RecorderException Then
                Dim progressExp As CaptureAndConvert.RecorderException = CType(orgEx, CaptureAndConvert.RecorderException)
                Dim lcErrorText As String = String.Empty
                ' The message is lower-cased so the keyword tests below ignore case; with no
                ' message, the text stays empty and only the HResult tests can match.
                If (Not String.IsNullOrEmpty(progressExp.Message)) Then lcErrorText = progressExp.Message.ToLower
                ' The first matching branch wins, so the "setrange" keyword is tested before any
                ' HResult value.
                If (lcErrorText.Contains("setrange")) Then
                    dcErrorState = String.Format("Conversion failed. The duration of this video is not available or it is too short. {0}", progressExp.Message)

                ElseIf progressExp.HResult = -2147220985 OrElse (lcErrorText.Contains("source") AndAlso lcErrorText.Contains("avi splitter")) Then
                    dcErrorState = String.Format("Conversion failed. This video doesn't have a valid audio stream. {0}", progressExp.Message)

                ElseIf progressExp.HResult = -2147467259 OrElse (lcErrorText.Contains("output") AndAlso lcErrorText.Contains("pin") AndAlso _
                        lcErrorText.Contains("avi splitter")) Then
                    dcErrorState = String.Format("Conversion failed. This video doesn't have a valid audio stream. {0}", progressExp.Message)

                ElseIf progressExp.HResult = -2147467262 OrElse (lcErrorText.Contains("ifilesinkfilter interface")) Then
                    ' A specific HResult value or the filesink keyword selects the incompatible
                    ' video stream message.
                    dcErrorState = String.Format("Conversion failed. This video doesn't have a compatible video stream. {0}", progressExp.Message)

                End If

                ' A RecorderException that matched none of the cases above still gets a message,
                ' built from its own text.
                If String.IsNullOrEmpty(dcErrorState) Then
                    dcErrorState = String.Format("Conversion failed.{0}", progressExp.Message)
                End If
            ElseIf TypeOf (orgEx) Is AlroTiaError Or TypeOf (orgEx) Is ApplicationException Then
                ' For these two exception types the exception's own message is used as it is.
                dcErrorState = orgEx.Message
            End If

            Return dcErrorState
        End Function

        ''' <summary>
        ''' Writes three lines joined by CRLF to the conversion log: what was aborted, the chapter
        ''' info, and the full exception text. If exCnv is Nothing, building the text throws and the
        ''' error goes to the service log instead.
        ''' </summary>
        Private Sub RecordErrorToConversionLog(ByVal chapter As ClkPackage.Chapter, ByVal exCnv As System.Exception)
            Dim originalMsg As String = Nothing
            Try
                originalMsg = String.Format("Conversion ({0}) for {1} was aborted.", Me.ConversionType, Me.DestinationLocation.ToString())
                originalMsg = String.Format("{0}{1}{2}{1}{3}", originalMsg, vbCrLf, ClkPackageRead.GetInfo(chapter), exCnv.ToString)
                ConversionLog.RecordMessage(Nothing, originalMsg, "{C17318CD-DA10-4629-85D7-24B646E11C78}")
            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{69D1C733-C48D-4640-BF8A-20993E39344A}")
            End Try

        End Sub


        ''' <summary>
        ''' Marks the chapter's source as broken when the exception is one of the listed conversion,
        ''' timeout, application or invalid-data types; any other exception type leaves the chapter
        ''' eligible for a later retry.
        ''' </summary>
        Private Sub RecordDvrError(ByVal chapter As ClkPackage.Chapter, ByVal exCnv As System.Exception)
            Dim isDvrError As Boolean = False
            Try
                'Return if input parameter is invalid.
                If chapter Is Nothing Or exCnv Is Nothing Then Exit Sub

                If TypeOf (exCnv) Is CaptureAndConvert.MissingComponentException Then
                    isDvrError = True

                ElseIf TypeOf (exCnv) Is CaptureAndConvert.UnsupportedSourceException Then
                    isDvrError = True

                ElseIf TypeOf (exCnv) Is CvConversionTimeoutException Then
                    isDvrError = True

                ElseIf TypeOf (exCnv) Is CaptureAndConvert.RecorderException Then
                    isDvrError = True

                ElseIf TypeOf (exCnv) Is ApplicationException Then
                    isDvrError = True

                ElseIf TypeOf (exCnv) Is AlroTiaError Then
                    isDvrError = True

                ElseIf TypeOf (exCnv) Is System.IO.InvalidDataException Then
                    isDvrError = True
                Else
                    isDvrError = False
                End If

                If isDvrError Then
                    ' A broken source is recorded in three places: a conversion error on the
                    ' chapter record, a persistent status in BrokenDataManager, and
                    ' brokenFileList, which is added to only once per checksum.
                    ClkPackageWrite.RecordConversionError(chapter)
                    Dim brokenDataMgr As BrokenDataManager = Me.GetService(Of BrokenDataManager)()
                    brokenDataMgr.SetDataStatus(chapter.Checksum, True)
                    If Not brokenFileList.Contains(chapter.Checksum) Then
                        brokenFileList.Add(chapter.Checksum)
                    End If
                End If

            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while recording dvr error to the database.", "{E2B60F82-B46A-489E-9BE3-1F10F7436691}")
            End Try

        End Sub

        ''' <summary>
        ''' Detaches the handlers before aborting, so the abort does not run
        ''' Converter_OnProcedureAborted; detaching also sets Finished for any waiting loop.
        ''' </summary>
        Protected Sub DisposeConverter(ByVal converter As CvMediaConverter)
            Try
                Me.RemoveConverterEventHandlers(converter)
                converter.Abort()
                converter.Dispose()
            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{CC3C80BA-E4F0-42DA-B8DC-3623D8AD50E3}")
            End Try
        End Sub

        ''' <summary>
        ''' Announces a conversion to the service log, the conversion log and the file-state
        ''' broadcast, starting at progress 0.
        ''' </summary>
        Private Sub SendStartupMessage(ByVal converter As CvMediaConverter)
            Try
                Dim chapterId As Integer = CInt(converter.Tag)
                ServiceLog.RecordMessage(Nothing, String.Format("Starting conversion ({0}) for {1}: {2}", Me.ConversionType, Me.DestinationLocation.ToString(), converter.SourceChapterInfo), "{9BA17ACC-6E2C-48F6-A548-F523E8171C16}")
                ConversionLog.RecordMessage(Nothing, String.Format("Start converting file {0}", converter.SourceChapterInfo), "{7002BACA-E72D-4E9B-8D5E-831006BADF71}")
                Dim fileState As String = Nothing
                fileState = String.Format("Conversion started for {0}", Me.ConversionType)
                FileStateBroadcaster.SendFileState(chapterId, 0, fileState)

            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{C9310213-3340-413B-BCC9-1EE0E304861C}")
            End Try

        End Sub

        ''' <summary>
        ''' Sleeps at least once even if Finished is already set, then polls every 250 ms until
        ''' Finished is True or more than 900000 ms have been counted; on timeout it returns without
        ''' an error.
        ''' </summary>
        Private Sub WaitForConverterEventHandled(ByVal converter As CvMediaConverter)
            Dim elapsed As Integer = 0
            Try
                If converter Is Nothing Then Exit Sub
                Do
                    System.Threading.Thread.Sleep(MEDIA_CONVERSION_EVENT_HANDLING_WAIT_INTERVAL)
                    elapsed += MEDIA_CONVERSION_EVENT_HANDLING_WAIT_INTERVAL
                    If elapsed > MEDIA_CONVERSION_EVENT_HANDLING_TIMEOUT Then Exit Do
                Loop While Not converter.Finished

            Catch tae As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{3627AB16-29F9-47A5-8CE9-FBE6DD9473D8}")
            End Try
        End Sub

#End Region


#Region "Error States"

        ''' <summary>
        ''' Reuses an error state recorded for another chapter with the same checksum. If a state
        ''' for this chapter ID exists, its ID is returned; otherwise the last state in the list is
        ''' copied under this chapter's ID, broadcast, serialized and appended to the cached list.
        ''' For example, with chapters 7 and 12 sharing a checksum and only 7 failed, a call for 12
        ''' copies 7's state and returns 7, and a second call returns 12. The result is 0 when no
        ''' state exists.
        ''' </summary>
        Protected Function TryCopyErrorStateWithSameIdentifier(ByVal chapter As ClkPackage.Chapter) As Integer
            Dim oldErrorStates As List(Of ProcessError) = Me.GetErrorStateByIdentifier(chapter.Checksum)
            If oldErrorStates IsNot Nothing AndAlso oldErrorStates.Count > 0 Then
                Dim oldErrorState As ProcessError = oldErrorStates.FirstOrDefault(Function(s) s.ID = chapter.ID)
                If oldErrorState IsNot Nothing Then
                    Return oldErrorState.ID
                Else
                    oldErrorState = oldErrorStates(oldErrorStates.Count - 1)
                    Dim newErrorState As New ProcessError With {.ID = chapter.ID, .Identifier = oldErrorState.Identifier, .LogFilePath = oldErrorState.LogFilePath, .Message = oldErrorState.Message, .Object = oldErrorState.Object, .Progress = 0, .StackTrace = oldErrorState.StackTrace, .UpdateTime = DateTime.Now}
                    ErrorStateBroadcaster.SendErrorMessage(newErrorState)
                    Dim serializer As New ProcessErrorStateSerializer
                    serializer.SerializeState(newErrorState)
                    ' Appending to the cached list means the next call for this chapter finds the
                    ' state by ID and does not copy it again.
                    oldErrorStates.Add(newErrorState)
                    Return oldErrorState.ID
                End If
            End If
            Return 0
        End Function

#End Region

#Region "Validate Data"

        ''' <summary>
        ''' The checksum check runs first and may run the physical check itself when the checksum is
        ''' empty.
        ''' </summary>
        Protected Function FileStatusValid(ByVal chapter As ClkPackage.Chapter) As Boolean
            If Me.FileChecksumStatusValid(chapter) = False Then Return False
            If Me.PhysicalFileStatusValid(chapter) = False Then Return False
            Return True
        End Function


        ''' <summary>
        ''' Returns False for a chapter flagged for deletion (logged only), for a missing path or
        ''' file (recorded as file not found), for a zero-length file (recorded as length zero), and
        ''' when reading its size fails (logged).
        ''' </summary>
        Protected Function PhysicalFileStatusValid(ByVal chapter As ClkPackage.Chapter) As Boolean
            ' FileStatus is a flag set, so the Deleting bit is tested with a bitwise And.
            If (chapter.FileStatus And ClkPackage.FileStatus.Deleting) > 0 Then
                ServiceLog.RecordMessage(Nothing, String.Format("The physical file is pending for deletion or has been deleted. Chapter ID: {0}", chapter.ID), "{E8E46FA2-BE5E-4C9F-93A5-24BB482DB8E2}")
                Return False
            Else
                If String.IsNullOrEmpty(chapter.Path) OrElse (Not System.IO.File.Exists(chapter.Path)) Then
                    ClkPackageWrite.RecordFileNotFoundError(chapter)
                    Return False
                Else
                    Try
                        Dim fileInfo As New System.IO.FileInfo(chapter.Path)
                        If fileInfo.Length <= 0 Then
                            ClkPackageWrite.RecordFileLengthZeroError(chapter)
                            Return False
                        End If
                    Catch ex As Exception
                        ServiceLog.RecordMessage(ex, Nothing, "{7A290BDD-65F9-4E50-A7BC-6F9B808F4B91}")
                        Return False
                    End Try
                    Return True
                End If
            End If
        End Function


        ''' <summary>
        ''' Returns False for an empty checksum or a known broken checksum, and True otherwise. With
        ''' an empty checksum, a present file is recorded as a database entry not updated, while for
        ''' a missing file the physical check has already recorded its own error.
        ''' </summary>
        Protected Function FileChecksumStatusValid(ByVal chapter As ClkPackage.Chapter) As Boolean
            If String.IsNullOrEmpty(chapter.Checksum) Then
                If Me.PhysicalFileStatusValid(chapter) Then
                    ClkPackageWrite.RecordDatabaseEntryNotUpdatedError(chapter)
                Else
                    'file is not found and can't add an ID. do nothing
                End If
                Return False
            End If

            ' The in-memory list is checked first; only on a miss is BrokenDataManager asked, and
            ' a broken result is then added to the list so the next chapter with the same checksum
            ' stops here.
            If brokenFileList.Contains(chapter.Checksum) Then
                TryCopyErrorStateWithSameIdentifier(chapter)
                ClkPackageWrite.RecordConversionError(chapter)
                Return False
            Else
                Dim dataMgr As BrokenDataManager = Me.GetService(Of BrokenDataManager)()
                If dataMgr.IsDataBroken(chapter.Checksum) Then
                    brokenFileList.Add(chapter.Checksum)
                    ' The broken status is set again in BrokenDataManager even though it already
                    ' reported the data as broken.
                    dataMgr.SetDataStatus(chapter.Checksum, True)
                    TryCopyErrorStateWithSameIdentifier(chapter)
                    ClkPackageWrite.RecordConversionError(chapter)
                    Return False
                Else
                    Return True
                End If
            End If

        End Function

        ''' <summary>
        ''' Returns the chapter error states whose Identifier equals the given checksum, or Nothing
        ''' if the identifier is empty or no state matches. Results are cached in errorStateList,
        ''' and only a non-empty result is cached, so a miss scans the directory again on the next
        ''' call.
        ''' </summary>
        Private Function GetErrorStateByIdentifier(ByVal identifier As String) As List(Of ProcessError)
            If String.IsNullOrEmpty(identifier) Then Return Nothing
            If Me.errorStateList.ContainsKey(identifier) Then Return Me.errorStateList(identifier)

            Dim errStateFilePath As String = ProcessErrorStateSerializer.StorageDirPath

            Dim returnErrorStates As New List(Of ProcessError)
            If String.IsNullOrEmpty(errStateFilePath) = False AndAlso IO.Directory.Exists(errStateFilePath) Then
                ' The pattern is not anchored and its dot matches any character, so a name such as
                ' "15.xml" matches, and so does any name containing digits followed by one
                ' character and "xml".
                Dim strRegEx As String = "[\d]+.xml"
                Dim newRegEx As New Regex(strRegEx)
                Dim errStateDir As New System.IO.DirectoryInfo(errStateFilePath)
                Dim errStateFileInfos = (From errStateFileInfo In errStateDir.GetFiles Where newRegEx.IsMatch(errStateFileInfo.Name) Select errStateFileInfo)

                Dim serializer As New ProcessErrorStateSerializer
                For Each _fileInfo As IO.FileInfo In errStateFileInfos
                    Try
                        ' Files that fail to deserialize are skipped without logging, and only
                        ' chapter-type states with a non-empty matching Identifier are kept.
                        Dim errState As ProcessError = serializer.DeserializeState(_fileInfo.FullName)
                        If errState IsNot Nothing AndAlso errState.Object = ProcessError.ErrorObject.Chapter AndAlso _
                                (Not String.IsNullOrEmpty(errState.Identifier)) AndAlso errState.Identifier = identifier Then
                            returnErrorStates.Add(errState)
                        End If
                    Catch ex As Exception
                        'Do nothing.
                    End Try
                Next
            End If

            If returnErrorStates.Count > 0 Then
                Me.errorStateList.Add(identifier, returnErrorStates)
                Return returnErrorStates
            Else
                Return Nothing
            End If
        End Function


#End Region

#Region "IDisposable Support"
        ''' <summary>
        ''' Set by Dispose(Boolean) after the first call, so later calls do not dispose the service
        ''' container again.
        ''' </summary>
        Private disposedValue As Boolean ' To detect redundant calls
#End Region

    End Class
End Namespace
