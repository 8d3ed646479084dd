' Runs a scheduled background job that collects changed record IDs and pushes each record's online
' status to the remote server through a RecordSyncManager. CvSyncRecordUpdateHost builds the
' controller host, then a schedule configuration holding delegates to its StartSyncRecordUpdate
' and StopSyncRecordUpdate, then an invoker host that starts a schedule-config monitor and a
' record-content-change monitor. Start and stop requests are serialized through one access token
' and start or stop the controller. The controller's Run takes pending IDs from the sync state, or
' every uploaded video when there are none, and refreshes and syncs each one, giving up after
' repeated web failures in a row. Controller events are logged by the task host, and Dispose tears
' down the config, the invoker host and the controller in that order.
Imports System.Net
Imports ElvaRia.Upload.Components.Data.Sync
Imports ElvaRia.Data.Local
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Conversion
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess


Namespace Controller.SyncRecordUpdate

    ''' <summary>
    ''' Controller host that registers the services a sync run needs and overrides Run from
    ''' CvProcessControllerHost with the record update pass.
    ''' </summary>
    Friend Class CvSyncRecordUpdateControllerHost
        Inherits CvProcessControllerHost
        ''' <summary>
        ''' Limit on consecutive WebException failures in VerifyRecordOnlineStatus; after five web
        ''' failures in a row the next record's iteration throws before the record is tried.
        ''' </summary>
        Const MAX_NUMBER_SYNC_TRY As Integer = 5
        ''' <summary>
        ''' Used here only to store the UTC time of the last run that completed without an
        ''' exception.
        ''' </summary>
        Dim syncData As New SyncData

        ''' <summary>
        ''' Constructor
        ''' </summary>
        ''' <param name="parentProvider"></param>
        ''' <remarks></remarks>
        Sub New(parentProvider As IServiceProvider)
            ' The base constructor runs first, so the inherited services container exists for the
            ' registrations below.
            MyBase.New(parentProvider)

            'create CvHomeUser
            Dim objHomeUser As New Components.CvHomeUser
            services.AddService(GetType(Components.CvHomeUser), objHomeUser)

            ' The calculator is built around the same user instance registered just above, so both
            ' share one user object.
            Dim objHomeCalculator As New Components.CvHomeCalculator(objHomeUser)
            services.AddService(GetType(Components.CvHomeCalculator), objHomeCalculator)

            ' The proxy comes from the user settings, and IWebProxy is registered only when one is
            ' set.
            Dim prxy As IWebProxy = objHomeUser.Proxy
            If prxy IsNot Nothing Then
                services.AddService(GetType(IWebProxy), prxy)
            End If

            'create administrator
            Dim objHomeAdmin As New Components.Net.CvHomeAdmin
            ' The admin object gets the same proxy, including Nothing when the user has none.
            objHomeAdmin.Proxy = prxy
            services.AddService(GetType(Components.Net.CvHomeAdmin), objHomeAdmin)

            'record sync manager
            Dim objRecordSyncManager As New ElvaRia.Upload.Components.Controller.Database.RecordSyncManager(Me)
            ' Registered so TrySyncRecord can retrieve it later through GetService; it is
            ' constructed with this host as its provider.
            services.AddService(GetType(ElvaRia.Upload.Components.Controller.Database.RecordSyncManager), objRecordSyncManager)
        End Sub

        ''' <summary>
        ''' Retrieve a list of recordIds (i.e. changed recordIds) to be processed by the RecordSyncManager
        ''' </summary>
        ''' <remarks></remarks>
        Protected Overrides Sub Run()
            Try
                ' Raising this event makes the task host log that sending has started.
                OnProcedureStarted(EventArgs.Empty)
                ' The pending set in the sync state is emptied by this call, so IDs taken here are
                ' not returned by a later call, even if this run ends early.
                Dim dataChanged As List(Of Integer) = GetChangedRecordIdList()

                ' Nothing comes back when GetChangedRecordIdList hit an exception, and an empty
                ' list when nothing was pending; both cases fall back to the full uploaded-video
                ' list.
                If dataChanged Is Nothing OrElse dataChanged.Count = 0 Then
                    'if no data has changed, it could mean that the data has not been synced before
                    'therefore attempt to sync all data - but verify each recordsStatus before syncing

                    Using libraryDataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                        libraryDataSource.LoadRecordBriefContent()
                        ' ToList copies the keys, so the list stays usable after the data source
                        ' is disposed at End Using.
                        dataChanged = libraryDataSource.GetSyncUploadedVideoList.Keys.ToList()
                    End Using
                End If

                VerifyRecordOnlineStatus(dataChanged)
                OnProcedureFinished(EventArgs.Empty)
                ' Reached only when verification returns normally; a retry-limit
                ' OperationCanceledException goes to the general Catch, so the timestamp is not
                ' updated and the aborted event fires instead.
                syncData.WriteLastSyncDateTimeUTC(Date.UtcNow) 'Successfully synced - reset time limit
            Catch ex As Threading.ThreadAbortException
                ' The aborted event is raised before the abort is rethrown, so the host still logs
                ' the abort.
                OnProcedureAborted(New FenviNor.CvEventArgs(Nothing, ex))
                Throw
            Catch ex As Exception
                ' Other exceptions are logged and swallowed after the aborted event, so Run itself
                ' returns normally.
                ServiceLog.RecordMessage(ex, Nothing, "{3234B017-C795-442E-9009-9266C1A4C63C}")
                OnProcedureAborted(New FenviNor.CvEventArgs(Nothing, ex))
            End Try
        End Sub

        ''' <summary>
        ''' Get a list of changed recordIds from SyncState
        ''' </summary>
        ''' <returns>A list of recordIds</returns>
        ''' <remarks>
        ''' Note:
        ''' No interaction with remote server in this function
        ''' - please use multiple threads here
        ''' </remarks>
        Private Function GetChangedRecordIdList() As List(Of Integer)
            ' The values of SyncWithRemoteNeedUpdate are the record IDs; duplicates are dropped in
            ' first-seen order, so values 7, 3, 7 give the list [7, 3].
            Dim recordIdList As New List(Of Integer)
            Dim syncState As CvSyncState = CvSyncState.GetSyncState
            Try
                If syncState.SyncWithRemoteNeedUpdate.Count > 0 Then
                    For Each kvp In syncState.SyncWithRemoteNeedUpdate
                        If recordIdList.Contains(kvp.Value) = False Then
                            recordIdList.Add(kvp.Value)
                        End If
                    Next
                    ' Cleared only after every value has been copied into recordIdList.
                    syncState.SyncWithRemoteNeedUpdate.Clear()
                End If

                Return recordIdList
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{826E959C-3575-4282-B3F6-32E72C2CCCC9}")
                ' Run treats this Nothing the same as an empty list.
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Verify the record's Online status, and sync the record if necessary
        ''' </summary>
        ''' <remarks>Passing in videoList as null or empty skips verification</remarks>
        Private Sub VerifyRecordOnlineStatus(ByVal videoList As List(Of Integer))
            If videoList Is Nothing OrElse videoList.Count = 0 Then
                'Not necessary to verify and sync record
                Return
            Else
                'Running the record update process

                'Verify that an online status exists for each record
                Dim retryCount As Integer = 0
                Dim libraryDataSource As DirectLibraryOnlineServiceDataSource = Nothing
                Try
                    ' One data source serves the whole loop, and all library videos are loaded
                    ' into it once before any record is processed.
                    libraryDataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                    libraryDataSource.LoadAllLibraryVideos()

                    For Each recordId In videoList
                        Try
                            ' Trace: records A to F each throw WebException, which brings the
                            ' count to 5 after E; at F the check throws
                            ' OperationCanceledException, the rethrow below passes it out of the
                            ' loop, and F and later records are skipped.
                            If retryCount >= MAX_NUMBER_SYNC_TRY Then
                                Throw New OperationCanceledException("Max retry is reached. Record update process is stopping.")
                            End If

                            Dim checksum As Guid = TrySyncRecord(recordId, libraryDataSource)

                            ' Guid.Empty means either the refresh failed or SyncRecord returned
                            ' it; the record is only logged, and the loop continues.
                            If checksum = Guid.Empty Then
                                'record sync failed (the record may not be downloaded)
                                ServiceLog.RecordMessage(Nothing, String.Format("Failed to verify record's Online Status. Record ID: {0}", recordId), "{6C8079E9-A1E6-4613-BF38-EFDFC36B61D7}")
                            End If

                            ' A record that ends without exception, even one logged as failed
                            ' above, resets the counter, so only consecutive web failures count;
                            ' for example fail, fail, success leaves 0.
                            retryCount = 0
                        Catch ex As Threading.ThreadAbortException
                            Throw
                        Catch ex As OperationCanceledException
                            ' Rethrown past the handlers below so that cancellation, including the
                            ' retry limit thrown above, ends the whole loop rather than one
                            ' record.
                            Throw
                        Catch ex As WebException
                            ServiceLog.RecordMessage(ex, Nothing, "{F87EA65B-74B4-43D7-BC37-57D691CC4C2D}")
                            ' Only web failures advance the retry counter.
                            retryCount += 1
                        Catch ex As Exception
                            ' Other errors skip just this record and leave the counter unchanged.
                            ServiceLog.RecordMessage(ex, Nothing, "{CF1D1089-8BC4-4C38-B81F-5FAEA562139A}")
                        End Try
                    Next
                Finally
                    ' Runs on both the normal and the exception path, so the data source is
                    ' disposed even when the loop is cancelled.
                    If libraryDataSource IsNot Nothing Then
                        libraryDataSource.Dispose()
                    End If
                End Try
            End If
        End Sub

        ''' <summary>
        ''' Attempt to sync the Online Status for the specified recordId
        ''' </summary>
        ''' <param name="recordId">The recordId to be synced</param>
        ''' <param name="datasource">Datasource to be used to sync the record</param>
        ''' <returns>The chapter checksum</returns>
        ''' <remarks></remarks>
        Private Function TrySyncRecord(ByVal recordId As Integer, ByVal datasource As DirectLibraryOnlineServiceDataSource) As Guid
            ' A record that cannot be refreshed yields Guid.Empty without building a package or
            ' calling the sync manager.
            If False = datasource.TryRefreshRecord(recordId) Then
                Return Guid.Empty
            Else
                ' The package is filled from the refreshed data source and handed to
                ' RecordSyncManager.SyncRecord with False; the Using disposes the package after
                ' SyncRecord's result has been returned.
                Using pkg As New FenviNor.ClkPackage
                    pkg.ReadLibraryRecord(recordId, datasource)

                    Return Me.GetService(Of ElvaRia.Upload.Components.Controller.Database.RecordSyncManager).SyncRecord(pkg, False)
                End Using
            End If
        End Function

        ''' <summary>
        ''' Retrieves a list of data locations from which we could sync to.
        ''' </summary>
        ''' <param name="clkPkg">The record (clkPkg) we are uploading to the server.</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function GetLocations(ByVal clkPkg As FenviNor.ClkPackage) As List(Of Components.Controller.Database.DataLocations)
            ' Locations come from the registered RecordResolutionAnalyzer for this package.
            Dim locations As IEnumerable(Of ElvaRia.Upload.Components.Controller.Database.DataLocations) = Me.GetService(Of ElvaRia.Upload.Components.Conversion.RecordResolutionAnalyzer).GetRecordDataLocations(clkPkg)

            Dim locationList As New List(Of Components.Controller.Database.DataLocations)
            ' Original always comes first; the analyzer's locations follow unchanged, so [Resized]
            ' gives [Original, Resized], Nothing gives [Original], and duplicates are kept.
            locationList.Add(ElvaRia.Upload.Components.Controller.Database.DataLocations.Original)

            If locations IsNot Nothing Then
                locationList.AddRange(locations)
            End If

            Return locationList
        End Function


        ''' <summary>
        ''' Verifies if the chapter needs to be synced to remote server.
        ''' </summary>
        ''' <param name="chapter"></param>
        ''' <param name="checksum"></param>
        ''' <param name="location">The location of the data to sync. Normally, this should be <see>Components.Controller.Database.DataLocations.Resized</see></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function DoesChapterNeedSync(ByVal chapter As FenviNor.ClkPackage.Chapter, ByVal checksum As Guid, ByVal location As ElvaRia.Upload.Components.Controller.Database.DataLocations) As Boolean
            ' The checksum is passed as 32 uppercase hex digits without hyphens ("N" format, then
            ' ToUpper), which is the key form also used by the file path lookups below.
            Return Me.GetService(Of ElvaRia.Upload.Components.Controller.Database.FileSyncManager).IsDataSync(checksum.ToString("N").ToUpper, True, location)
        End Function

        ''' <summary>
        ''' Get the video Location on the disk
        ''' </summary>
        ''' <param name="checksum">The chapter checksum</param>
        ''' <param name="location">From where to get the file (Local Cache or the converted data).</param>
        ''' <returns>
        ''' The file path. A string of path or null if no file is available.
        ''' The file is not encrypted.
        ''' </returns>
        ''' <remarks></remarks>
        Private Function GetConvertedFilePath(ByVal checksum As Guid, ByVal location As ElvaRia.Upload.Components.Controller.Database.DataLocations) As String
            Dim convFilePath As String = Nothing
            Dim convFileInfo As System.IO.FileInfo = Nothing

            Dim sourcePath As String = libInfo.LocalCacheDataPath

            'Compute the converted file path
            Dim tempFileController As FenviNor.CvTempFileController = Me.GetService(Of FenviNor.CvTempFileController)

            ' The converted file is tried first; a missing or zero-length file counts as
            ' unavailable and falls through to the cache.
            convFilePath = ElvaRia.Upload.Components.Data.FilePathFinder.GetConvertedFilePath(sourcePath, checksum.ToString("N").ToUpper, location, FenviNor.ClkPackage.ObjectType.Video)
            convFileInfo = New IO.FileInfo(convFilePath)

            If convFileInfo.Exists AndAlso convFileInfo.Length > 0 Then
                Dim destPath As String = tempFileController.GetTempFile(".mp4", False)
                ' Copying to a new temp .mp4 means the caller gets its own file and the converted
                ' original is left untouched.
                IO.File.Copy(convFilePath, destPath)

                Return destPath
            Else
                ' The fallback is the cached copy at the same location for the same checksum.
                convFilePath = ElvaRia.Upload.Components.Data.FilePathFinder.GetCachedFilePath(sourcePath, checksum.ToString("N").ToUpper, location)
                convFileInfo = New IO.FileInfo(convFilePath)

                If convFileInfo.Exists AndAlso convFileInfo.Length > 0 Then
                    Dim destPath As String = tempFileController.GetTempFile(".mp4", False)
                    IO.File.Copy(convFilePath, destPath)

                    ' Cached data needs decrypting, and it is done on the temp copy, so the cached
                    ' file itself stays as it was.
                    Me.GetService(Of FenviNor.CvCrypto).DecryptFile(destPath)

                    Return destPath
                Else
                    ' Nothing means neither the converted file nor the cached file exists with
                    ' content.
                    Return Nothing
                End If
            End If
        End Function

    End Class

    ''' <summary>
    ''' Schedule invoker that creates the monitors, keeps each of them in controllerList, and
    ''' disposes them all when it is itself disposed.
    ''' </summary>
    Friend Class CvSyncRecordUpdateInvokerHost
        Implements IScheduleInvoker

        Private controllerList As New List(Of IScheduleInvoker)
        Private disposedValue As Boolean

        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            ' StopMonitoring runs only on the first Dispose; later calls only set the flag again.
            If (Not Me.disposedValue) Then
                StopMonitoring()
            End If
            Me.disposedValue = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

        Public Property ProcessHost As CvProcessControllerHost Implements IScheduleInvoker.ProcessHost

        Public Property ScheduleConfig As CvScheduleConfigure Implements IScheduleInvoker.ScheduleConfig

        Public Sub StartMonitoring() Implements IScheduleInvoker.StartMonitoring
            Try
                'Monitoring Schedule Config changes
                Dim scheduleConfigMonitor = CreateScheduleInvoker(Of CvScheduleConfigMonitor)()
                ' CreateScheduleInvoker has already put this monitor in controllerList, so it is
                ' disposed later even if starting it throws.
                scheduleConfigMonitor.StartMonitoring()

                'Monitor record content change
                Dim contentChangeMonitor As New CvRecordContentChangeMonitor(BasicServiceProvider.Services)
                contentChangeMonitor.ProcessHost = ProcessHost
                contentChangeMonitor.ScheduleConfig = ScheduleConfig
                ' Added before it starts, so StopMonitoring still disposes it if StartMonitoring
                ' throws; if the config monitor threw first, this monitor is never created.
                controllerList.Add(contentChangeMonitor)
                contentChangeMonitor.StartMonitoring()
            Catch ex2 As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{71BA37A6-DD11-47AE-AD45-B8EC1FCA1951}")
            End Try
        End Sub

        Private Sub StopMonitoring()
            For Each ctrl In controllerList
                ' Each disposal is guarded separately so one failing monitor does not keep the
                ' others from being disposed; a ThreadAbortException still escapes and leaves the
                ' list uncleared.
                Try
                    ctrl.Dispose()
                Catch ex1 As Threading.ThreadAbortException
                    Throw
                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, Nothing, "{62C75CE8-C495-41C6-91AD-1DCCE89BC8EC}")
                End Try
            Next

            controllerList.Clear()
        End Sub

        Private Function CreateScheduleInvoker(Of T As {IScheduleInvoker, New})() As T
            ' The New constraint guarantees a public parameterless constructor for
            ' Activator.CreateInstance.
            Dim ctrl As T = Activator.CreateInstance(Of T)()
            ctrl.ScheduleConfig = ScheduleConfig
            ctrl.ProcessHost = ProcessHost
            ' Assigning to the function name sets the return value without leaving, so the
            ' registration on the next line still runs.
            CreateScheduleInvoker = ctrl

            controllerList.Add(ctrl)
        End Function

    End Class

    ''' <summary>
    ''' Top-level scheduled task that builds and owns the controller, the schedule configuration and
    ''' the invoker host, and starts or stops the controller through the schedule callbacks.
    ''' </summary>
    Friend Class CvSyncRecordUpdateHost
        Implements IScheduledTaskHost

        ''' <summary>
        ''' Timeout passed to AcquireAccess when start and stop requests compete for
        ''' controllerAccessToken.
        ''' </summary>
        Const CONTROLLER_ACCESS_TIMEOUT As Integer = 30000

        ''' <summary>
        ''' Shared by StartSyncRecordUpdate and StopSyncRecordUpdate so that a start and a stop are
        ''' never carried out at the same time.
        ''' </summary>
        Private controllerAccessToken As Integer
        Private hdlScheduleInvokerHost As CvSyncRecordUpdateInvokerHost
        Private hdlCtrlRecordUpdate As CvSyncRecordUpdateControllerHost
        Private hdlScheduleConfig As CvScheduleConfigure
        Private disposedValue As Boolean

        Sub New()

        End Sub

        Public Sub StartMonitoring() Implements IScheduledTaskHost.StartMonitoring
            Try
                hdlCtrlRecordUpdate = New CvSyncRecordUpdateControllerHost(BasicServiceProvider.Services)
                ' Handlers are attached before the schedule is created, so events from the first
                ' run are logged.
                AddHandler hdlCtrlRecordUpdate.ProcedureStarted, AddressOf Me.CvSyncRecordUpdateControllerHost_OnProcedureStarted
                AddHandler hdlCtrlRecordUpdate.ProcedureAborted, AddressOf Me.CvSyncRecordUpdateControllerHost_OnProcedureAborted
                AddHandler hdlCtrlRecordUpdate.ProcedureFinished, AddressOf Me.CvSyncRecordUpdateControllerHost_OnProcedureFinished

                ' The configuration holds callbacks into this host and points at the controller it
                ' starts and stops.
                hdlScheduleConfig = New CvScheduleConfigure With {.StartSyncScheduleDelegate = AddressOf Me.StartSyncRecordUpdate _
                    , .StopSyncScheduleDelegate = AddressOf Me.StopSyncRecordUpdate _
                    , .ProcessHost = hdlCtrlRecordUpdate}
                ' The invoker gets the same configuration and controller, which it passes on to
                ' each monitor it creates.
                hdlScheduleInvokerHost = New CvSyncRecordUpdateInvokerHost() With {.ScheduleConfig = hdlScheduleConfig, .ProcessHost = hdlCtrlRecordUpdate}
                hdlScheduleInvokerHost.StartMonitoring()
            Catch ex2 As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{4DCFCF82-5683-460F-8C64-35696E0E9CDB}")
            End Try
        End Sub

        ' Dispose to clean up our resources
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                ' Each part is disposed in its own Try so that one failure does not keep the rest
                ' from being disposed; errors go to the console, not to ServiceLog.
                Try
                    If hdlScheduleConfig IsNot Nothing Then
                        hdlScheduleConfig.Dispose()
                    End If
                Catch ex As Exception
                    Console.WriteLine(ex.ToString)
                End Try

                Try
                    If hdlScheduleInvokerHost IsNot Nothing Then
                        hdlScheduleInvokerHost.Dispose()
                    End If
                    hdlScheduleInvokerHost = Nothing
                Catch ex As Exception
                    Console.WriteLine(ex.ToString)
                End Try

                Try
                    If hdlCtrlRecordUpdate IsNot Nothing Then
                        hdlCtrlRecordUpdate.Dispose()
                    End If
                    ' Clearing the field lets a later stop request see Nothing and return without
                    ' using the disposed controller.
                    hdlCtrlRecordUpdate = Nothing
                Catch ex As Exception
                    Console.WriteLine(ex.ToString)
                End Try
            End If
            Me.disposedValue = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            System.GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' Start the process to Update Sync Record updates to remote server
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub StartSyncRecordUpdate()
            Dim isAccessAcquired As Boolean = False
            Try
                ' When the token cannot be obtained within the timeout, the request is dropped
                ' without logging.
                isAccessAcquired = ThreadSafeAccessor.AcquireAccess(controllerAccessToken, CONTROLLER_ACCESS_TIMEOUT)

                If isAccessAcquired = False Then
                    Exit Sub
                End If

                ' A run already in progress is left alone rather than started a second time.
                If Not hdlCtrlRecordUpdate.Running Then
                    hdlCtrlRecordUpdate.Start(Nothing)
                End If
            Catch ex2 As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{17FB10BA-50BC-4873-BF1C-E79F438F3D92}")
            Finally
                If isAccessAcquired Then
                    ' The token is returned only when it was obtained, so a timed-out caller never
                    ' releases a token held by another caller.
                    ThreadSafeAccessor.ReturnAccess(controllerAccessToken)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Stop the process to Update Sync Record updates to remote server
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub StopSyncRecordUpdate()
            Dim isAccessAcquired As Boolean = False
            Try
                isAccessAcquired = ThreadSafeAccessor.AcquireAccess(controllerAccessToken, CONTROLLER_ACCESS_TIMEOUT)

                If isAccessAcquired = False Then
                    Exit Sub
                End If

                ' The null check covers requests that arrive after Dispose has cleared the
                ' controller.
                If hdlCtrlRecordUpdate IsNot Nothing AndAlso hdlCtrlRecordUpdate.Running Then
                    hdlCtrlRecordUpdate.[Stop]()
                End If
            Catch ex2 As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{DF470900-749B-41D7-BE03-67A467C353F7}")
            Finally
                If isAccessAcquired Then
                    ThreadSafeAccessor.ReturnAccess(controllerAccessToken)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Logs the start of the record update process
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CvSyncRecordUpdateControllerHost_OnProcedureStarted(ByVal sender As Object, ByVal e As EventArgs)
            ServiceLog.RecordMessage(Nothing, "Sending video information to remote server...", "{E175586C-0DC2-4700-B77B-08293EC646F6}")
        End Sub

        ''' <summary>
        ''' Logs that the record update process was aborted
        ''' </summary>
        ''' <remarks></remarks>
        Private Sub CvSyncRecordUpdateControllerHost_OnProcedureAborted(ByVal sender As Object, ByVal e As EventArgs)
            Try
                ServiceLog.RecordMessage(Nothing, "The video update process was aborted.", "{D7BC6B03-1CC1-4DF4-B243-113AF46A2B24}")
            Catch ex2 As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{E63F81B0-BEDC-4C0A-9C08-A0E46026F36A}")
            Finally
                ' A full garbage collection is forced after every aborted run, whether or not
                ' logging succeeded.
                GC.Collect()
            End Try
        End Sub

        Private Sub CvSyncRecordUpdateControllerHost_OnProcedureFinished(ByVal sender As Object, ByVal e As EventArgs)
            Try
                ServiceLog.RecordMessage(Nothing, "The video update process has completed.", "{2CF61E8C-42CF-48CD-AE2C-83A07D68A13B}")
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{F5B198A7-90D8-421E-8A12-938DC8204F71}")
            Finally
                ' The same collection is forced after every finished run.
                GC.Collect()
            End Try
        End Sub


    End Class


End Namespace
