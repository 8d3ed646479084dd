Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Data.Database
Imports ElvaRia.Upload.Components.Schema.ElvaRiaDatabaseSchema
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Controller.DataMedia
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess

Namespace Controller.RecordHdPlusManagement
Friend Class CvSyncRecordMobileControllerHost
    Inherits CvSyncRecordHdPlusControllerHost

    ''' <summary>
    ''' This holds the last-sync time written at the end of each completed run.
    ''' </summary>
    Private syncData As ElvaRia.Upload.Components.Data.Sync.SyncData

    ''' <summary>
    ''' constructor
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal parentProvider As IServiceProvider)
        MyBase.New(parentProvider)
        syncData = New ElvaRia.Upload.Components.Data.Sync.SyncData()
    End Sub
    ''' <summary>
    ''' the worker body, this body function is called in separated thread
    ''' </summary>
    ''' <remarks> 
    ''' </remarks>
    Protected Overrides Sub Run()
        Try
            'this function is called in a background thread
            ' override the run thread to check if there are files that requires
            ' to convert and sync online
            ' if there are files, start or wake up the conversion connection

            Me.OnProcedureStarted(EventArgs.Empty)

            ' The sync state is read once per run. The queue and KeepConvertedFile stay as they
            ' were at the start of the pass.
            Dim currentState As CvSyncState = CvSyncState.GetSyncState
            Dim mobileSyncQueue As List(Of Integer) = currentState.MobileSyncQueue
            Dim syncRecordQueue As New List(Of Integer)
            ' This context is used only to build syncRecordQueue. It is disposed before the loop,
            ' so each later database step opens its own context.
            Using libraryContext As ElvaRia.Data.Local.DirectLibraryOnlineServiceDataSource = DatabaseAccess.CvLibraryData.GetLibraryOnlineServiceDataSource(Nothing)
                libraryContext.LoadAllLibraryVideos(FenviNor.ClkPackage.ObjectType.Video, True)
                Me.SortSyncOrder(libraryContext, mobileSyncQueue, 0, syncRecordQueue)
            End Using



            ' This count is taken after SortSyncOrder filled syncRecordQueue from mobileSyncQueue.
            ServiceLog.RecordMessage(Nothing, $"Total videos that require HD conversions: {syncRecordQueue.Count.ToString()}", "{EB90F5CE-6298-408E-9432-A1F163E43A4D}")

            For Each recordId In syncRecordQueue

                '' checking 240p video files is done in this controller
                Dim locationOfExistingFile As DataLocations = DataLocations.Local_240p
                Using pkg As New FenviNor.ClkPackage()
                    DatabaseAccess.ClkPackageRead.Initialize(pkg, recordId)
                    'step1 convert and publish 240p video files if required
                    locationOfExistingFile = currentState.GetDataLocation(pkg)
                    ' Step 1 is skipped when the record's files already live at 240p, or when
                    ' every 240p chapter checksum is already recorded as synced.
                    If locationOfExistingFile <> DataLocations.Local_240p AndAlso Not IsRecordAllFilesSynced(pkg, DataLocations.Local_240p) Then
                        If Not IsVideoSyncOnline(pkg, DataLocations.Local_240p) Then
                            ServiceLog.RecordMessage(Nothing, $"Start to convert 240p videos in HD Sync process for video ID: {pkg.ID}", "{E0735C00-E0F4-403B-B775-4079EE07E4F8}")
                            ' The controller is disposed as soon as Start returns. The online
                            ' check that follows decides whether the conversion took effect.
                            Using conversionController = New CvConversionControllerMobile(Me) With {.DestinationLocation = DataLocations.Local_240p, .RecordId = recordId}
                                conversionController.Start(Nothing)
                            End Using
                            ' Sync info is saved only if the video is online after conversion.
                            ' Otherwise nothing is recorded and the next run tries again.
                            If IsVideoSyncOnline(pkg, DataLocations.Local_240p) Then
                                Me.TryToSaveFileSyncInfo(pkg, DataLocations.Local_240p)
                            End If
                        Else
                            Me.TryToSaveFileSyncInfo(pkg, DataLocations.Local_240p)
                        End If
                    End If

                    'step2 if video is online, check if cache caching is completed
                    If IsVideoSyncOnline(pkg, locationOfExistingFile) Then

                        Try
                            Dim cacheData As ElvaRia.Upload.Components.Controller.Database.CacheDataManager = CType(Me, IServiceProvider).GetService(Of CacheDataManager)()
                            ' The CacheCreated flag is updated with False only when the package
                            ' claims a cache but caching for this location is not finished.
                            If Not cacheData.RecordCachingProcessFinished(pkg.HomeStatus, pkg.Chapters, Me.libInfo.BinaryDataPath, locationOfExistingFile, Me.libInfo.LocalCacheDataPath) AndAlso pkg.CacheCreated Then
                                Using libraryContext As ElvaRia.Data.Local.DirectLibraryOnlineServiceDataSource = DatabaseAccess.CvLibraryData.GetLibraryOnlineServiceDataSource(Nothing)
                                    libraryContext.UpdateRecordHomeStatus(recordId, FenviNor.ClkPackage.HomeStatuses.CacheCreated, False)
                                End Using
                            End If
                        Catch ex As Exception
                            ' A failed cache check is logged and the loop goes on to the removal
                            ' step, so one record's cache error does not skip the others.
                            ServiceLog.RecordMessage(ex, $"Failed to verify and reset the cache status for video with ID - {recordId}", "{6299B66B-330E-40CE-8772-4233BD736AE7}")
                        End Try
                        'step3 if video is online check if binary data required to be deleted from library
                        If Me.libInfo.HomeUser.IsBinaryDataRemovalEnabled AndAlso (pkg.HomeStatus And FenviNor.ClkPackage.HomeStatuses.RemovedLibraryBinaryChapters) > 0 Then
                            ' flag record for binary data removal
                            Me.FlagVideoForBinaryDataRemoval(recordId)

                            ' The chapters are flagged first and the status update comes after. If
                            ' flagging throws, the run aborts and the status bit is still set for
                            ' the next run.
                            Using libraryContext As ElvaRia.Data.Local.DirectLibraryOnlineServiceDataSource = DatabaseAccess.CvLibraryData.GetLibraryOnlineServiceDataSource(Nothing)
                                libraryContext.UpdateRecordHomeStatus(recordId, FenviNor.ClkPackage.HomeStatuses.RemovedLibraryBinaryChapters, False)
                            End Using

                        End If
                        'step4 if video has already online, update file sync logs if necessary
                        TryToSaveFileSyncInfo(pkg, locationOfExistingFile)
                        ' Videos already online skip reconversion and converted-file cleanup.
                        Continue For
                    End If
                End Using

                ' make sure all the files were synced to the correct destination.  
                ' If not, then just re-run the conversion for this record
                Using conversionController = New CvConversionControllerMobile(Me) With {.DestinationLocation = locationOfExistingFile, .RecordId = recordId}
                    ' Only videos not online at the location found above reach this conversion.
                    conversionController.Start(Nothing)
                End Using

                ' The package is read again because the earlier instance was disposed and the
                ' conversion may have changed its status.
                Using pkg As New FenviNor.ClkPackage()
                    DatabaseAccess.ClkPackageRead.Initialize(pkg, recordId)
                    If IsVideoSyncOnline(pkg, locationOfExistingFile) Then
                        'step3 if video is online check if binary data required to be deleted from library
                        If Me.libInfo.HomeUser.IsBinaryDataRemovalEnabled AndAlso (pkg.HomeStatus And FenviNor.ClkPackage.HomeStatuses.RemovedLibraryBinaryChapters) > 0 Then
                            ' flag record for binary data removal
                            Me.FlagVideoForBinaryDataRemoval(recordId)

                            Using libraryContext As ElvaRia.Data.Local.DirectLibraryOnlineServiceDataSource = DatabaseAccess.CvLibraryData.GetLibraryOnlineServiceDataSource(Nothing)
                                libraryContext.UpdateRecordHomeStatus(recordId, FenviNor.ClkPackage.HomeStatuses.RemovedLibraryBinaryChapters, False)
                            End Using

                        End If
                        'step4 if video has already online, update file sync logs if necessary
                        Me.TryToSaveFileSyncInfo(pkg, locationOfExistingFile)
                        ' Converted files are cleaned only after the sync info is saved, and only
                        ' for records converted in this pass.
                        If Not currentState.KeepConvertedFile Then
                            Me.CleanConvertedFiles(pkg, locationOfExistingFile)
                        End If
                    End If
                End Using
            Next

            Me.OnProcedureFinished(EventArgs.Empty)

            ' The last-sync time is written only when the whole queue was processed. An aborted
            ' run leaves the previous time in place.
            Me.syncData.WriteLastSyncDateTimeUTC(DateTime.UtcNow)

        Catch ex As System.Threading.ThreadAbortException
            ' Listeners get the abort before it propagates, so the host logs it even though the
            ' thread is ending.
            Me.OnProcedureAborted(New FenviNor.CvEventArgs(Nothing, ex))
            Throw ex
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{BD225B68-DB2B-4BE5-9739-1E60FD751949}")
            ' Other failures are logged and reported as an abort, but not rethrown. The worker
            ' ends quietly, with no last-sync time written.
            Me.OnProcedureAborted(New FenviNor.CvEventArgs(Nothing, ex))
        End Try
    End Sub
    ''' <summary>
    ''' try to save file sync log in local database if it has not been saved before
    ''' </summary>
    ''' <param name="package"></param>
    ''' <remarks></remarks>
    Private Sub TryToSaveFileSyncInfo(ByVal package As FenviNor.ClkPackage, ByVal location As DataLocations)
        Dim recordSyncManager As RecordSyncManager = Me.GetService(Of RecordSyncManager)()
        Dim recordId As Integer = package.ID
        ' Checksums are ordered by chapter number, the same order IsRecordAllFilesSynced uses, so
        ' both compare the same list. For example, chapters stored as 2, 1 give [checksum of 1,
        ' checksum of 2].
        Dim checksums As String() = (From chapter In package.Chapters Order By chapter.Number Select chapter.Checksum).ToArray
        ' Saving only when no matching entry exists keeps repeated runs from writing duplicate
        ' sync entries.
        If Not recordSyncManager.IsRecordFileSync(recordId, checksums, location) Then
            recordSyncManager.SaveRecordFileSyncInfo(recordId, checksums, location)
        End If
    End Sub

    ''' <summary>
    ''' Checks if all the chapter files are synced i.e. uploaded to files DB
    ''' </summary>
    ''' <param name="package">The ElvaRia package.</param>
    ''' <param name="location">The location where files are present.</param>
    ''' <returns>True if all chapter files are synced to the given location; False otherwise</returns>
    ''' <remarks></remarks>
    Private Function IsRecordAllFilesSynced(ByVal package As FenviNor.ClkPackage, ByVal location As DataLocations) As Boolean
        Dim recordSyncManager As RecordSyncManager = Me.GetService(Of RecordSyncManager)()
        ' A missing package or chapter list counts as not synced, so step 1 falls through to the
        ' online check and conversion.
        If package Is Nothing OrElse package.Chapters Is Nothing Then
            Return False
        End If
        Dim checksums As String() = (From chapter In package.Chapters Order By chapter.Number Select chapter.Checksum).ToArray
        Return recordSyncManager.IsRecordFileSync(package.ID, checksums, location)
    End Function

    ''' <summary>
    ''' Flags the recordId in the local library to either remove the binary data from their folders.
    ''' </summary>
    ''' <param name="recordId">The record ID which flags changes to be reflected.</param>
    ''' <remarks></remarks>
    Private Sub FlagVideoForBinaryDataRemoval(recordId As Integer)
        Using libraryContext As ElvaRia.Data.Local.DirectLibraryOnlineServiceDataSource = DatabaseAccess.CvLibraryData.GetLibraryOnlineServiceDataSource(Nothing)
            ' The writer opens the same library database file as the context and resolves chapter
            ' files against its binary directory.
            Using db As New FenviNor.CvdbWriter(libraryContext.DatabaseFilePath)
                db.AcceptConcurrencyIssue = True
                db.BinaryDataPath = libraryContext.BinaryDirPath
                db.UpdateChapterFileStatus(recordId, FenviNor.ClkPackage.ChapterFileStatuses.Removed)
            End Using
        End Using
    End Sub

End Class
End Namespace
