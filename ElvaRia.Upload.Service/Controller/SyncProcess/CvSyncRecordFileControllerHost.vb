' Uploads the files that belong to library video records (cover image, chapter thumbnails and
' resources) to a remote service, one record at a time. Run resets the skip list and the service
' flags once the list has expired, asks GetSyncRecordList for the sorted record ids, and passes
' them to SyncRecordFiles. For each record, a Sync method reads a ClkPackage and registers it as a
' service, so that the uploader and this class's event handlers can find it, then starts the
' uploader and removes the package again. The handlers fill Shared success and skip lists that
' later passes consult. They can also switch off a service flag or rethrow web errors, which count
' toward a consecutive-failure limit.
Imports System.Net
Imports ElvaRia.Data.Local
Imports ElvaRia.Data.Local.Controllers
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Files
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Conversion
Imports ElvaRia.Upload.Components.Data.Sync
Imports ElvaRia.Upload.Components.Net
Imports ElvaRia.Upload.Components.Net.Upload
Imports FenviNor
Imports System.Threading
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess
Imports ElvaRia.Upload.Service.Log
Imports System.IO

Namespace Controller.SyncProcess
''' <summary>
''' Every Sync method registers its ClkPackage under the same service type, so each one removes it
''' in its Finally block before the next uploader starts.
''' </summary>
Friend Class CvSyncRecordFileControllerHost
    Inherits CvProcessControllerHost

    ''' <summary>
    ''' Used only to store the time of a run that got through without an exception.
    ''' </summary>
    Private syncData As New SyncData
    Private Const SKIP_LIST_ID As String = "{1E730C03-DE8E-49E9-8850-56EEB8CEB0B7}"
    ''' <summary>
    ''' These Shared lists live for the whole process and are seen by every instance; the shown code
    ''' only adds to them, and it writes to each one under a SyncLock on the list itself.
    ''' </summary>
    Private Shared successRecordIdList As New List(Of Integer)
    Private Shared successRecordChapterList As New List(Of Integer)
    Private Shared successRecordResourceList As New List(Of Integer)

    ''' <summary>
    ''' Holds chapter ids whose thumbnail capture failed with a recorder error;
    ''' FilterChapterWithRecorderError removes those chapters from each package.
    ''' </summary>
    Private Shared skippedRecordChapterList As New List(Of Integer)
    Private Shared skippedRecordResourceList As New List(Of Integer)
    ''' <summary>
    ''' Limit on consecutive WebExceptions: after five records in a row fail, the sixth record
    ''' cancels the whole loop before it is synced.
    ''' </summary>
    Private Const MAX_NUMBER_SYNC_TRY As Integer = 5

    ''' <summary>
    ''' Per-instance switches. The abort handlers clear them when the remote service reports that it
    ''' is not available, and only the skip-list expiry in Run restores them, so a disabled service
    ''' stays off until then.
    ''' </summary>
    Private coverImageServiceAvailable As Boolean = True
    Private thumbnailServiceAvailable As Boolean = False
    Private resourceServiceAvailable As Boolean = True

    ''' <summary>
    ''' SyncRecordFiles adds every visited record to this list whatever the outcome, so a record is
    ''' attempted at most once until Run resets the expired list.
    ''' </summary>
    Private skipList As NumberList = CreateSkippedRecordIdList()

    ''' <summary>
    ''' A ThreadAbortException is reported and then rethrown; any other exception is logged and
    ''' reported as an abort but not rethrown, and the last sync time is then not written.
    ''' </summary>
    Protected Overrides Sub Run()
        Try
            OnProcedureStarted(EventArgs.Empty)

            ' The reset happens before the record list is built, so a fresh period starts with
            ' every record eligible again and the service flags back at their defaults.
            If (skipList.IsExpired) Then
                skipList.Reset()

                coverImageServiceAvailable = True
                thumbnailServiceAvailable = False
                resourceServiceAvailable = True
            End If

            Dim sortedRecordList As List(Of Integer) = GetSyncRecordList()
            ' GetSyncRecordList rethrows a load error, so the run then aborts and the last sync
            ' time is not recorded.
            If (sortedRecordList IsNot Nothing AndAlso sortedRecordList.Count > 0) Then
                ' A null or empty list skips syncing, but the procedure still finishes and the
                ' sync time is still recorded.
                SyncRecordFiles(sortedRecordList)
            End If

            OnProcedureFinished(EventArgs.Empty)

            ' Reached only when nothing before it threw, so the stored time marks the last run
            ' that walked the whole list.
            syncData.WriteLastSyncDateTimeUTC(DateTime.UtcNow)
        Catch ex As ThreadAbortException
            OnProcedureAborted(New CvEventArgs(Nothing, ex))
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{45B0DFED-3244-42E2-8531-B3A3A6A7EC88}")
            OnProcedureAborted(New CvEventArgs(Nothing, ex))
        End Try
    End Sub

    ''' <summary>
    ''' Services are registered right after base construction, so they are available to everything
    ''' that runs later.
    ''' </summary>
    Public Sub New(ByVal parentProvider As IServiceProvider)
        MyBase.New(parentProvider)
        InitializeServices()
    End Sub

    Private Sub InitializeServices()
        ' The temp folder path includes this type's full name, which keeps this host's temp files
        ' apart; ReleaseResource clears them after each record.
        Dim tempFileController As New CvTempFileController("ElvaRia\ElvaRia Online\Service\" & Me.GetType().FullName)
        services.AddService(GetType(CvTempFileController), tempFileController)

        Dim coUser As New CvHomeUser
        Me.services.AddService(GetType(CvHomeUser), coUser)

        ' The order matters: the calculator takes the user, and the admin takes the user's proxy.
        Dim coCalculator As New CvHomeCalculator(coUser)
        Me.services.AddService(GetType(CvHomeCalculator), coCalculator)

        Dim coProxy As IWebProxy = coUser.Proxy
        ' IWebProxy is registered only when the user supplies one.
        If (coProxy IsNot Nothing) Then
            Me.services.AddService(GetType(IWebProxy), coProxy)
        End If
        Dim coServerAdmin As New CvHomeAdmin() With {.Proxy = coProxy}
        Me.services.AddService(GetType(CvHomeAdmin), coServerAdmin)

        ' The two sync managers receive the service container itself, while the converter and the
        ' file sync controller receive this host.
        Dim cvSyncManager As New FileSyncManager(services)
        services.AddService(GetType(FileSyncManager), cvSyncManager)

        Dim imageConverter As New CvImageConverter(Me)
        services.AddService(GetType(CvImageConverter), imageConverter)

        Dim syncController As New FileSyncController(Me)
        services.AddService(GetType(FileSyncController), syncController)

        Dim recordSyncManager As New RecordSyncManager(services)
        services.AddService(GetType(RecordSyncManager), recordSyncManager)
    End Sub

    ''' <summary>
    ''' The list is identified by a fixed Guid and named after this type; Run resets it when it
    ''' reports IsExpired, and its ValidPeriod is set here to 24 hours.
    ''' </summary>
    Private Function CreateSkippedRecordIdList() As NumberList
        Dim listId As New Guid(SKIP_LIST_ID)
        Dim listName As String = Me.GetType().FullName
        Dim validPeriod As New TimeSpan(24, 0, 0)
        Return New NumberList(listId) With {.Name = listName, .ValidPeriod = validPeriod}
    End Function

    ''' <summary>
    ''' Loads all library videos, takes the keys of the sync video dictionary and sorts them in
    ''' ascending order, so keys 42, 7 and 19 become 7, 19 and 42. The data source is disposed
    ''' before SyncRecordFiles opens its own.
    ''' </summary>
    Private Function GetSyncRecordList() As List(Of Integer)
        Try
            Using datasource As DirectLibraryOnlineServiceDataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                datasource.LoadAllLibraryVideos(ClkPackage.ObjectType.Video, True)

                Dim videoList As Dictionary(Of Integer, CvdbRecord).KeyCollection = datasource.GetSyncVideoList().Keys
                Dim sortedRecordList As List(Of Integer) = videoList.OrderBy(Function(p) p).ToList()

                Return sortedRecordList
            End Using
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{F9652682-F6E1-4CB9-8B46-47CFA12E2476}")
            Throw
        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' One data source serves the whole loop and is passed to every Sync method.
    ''' </summary>
    Private Sub SyncRecordFiles(ByVal sortedRecordList As List(Of Integer))
        Dim recordWebFailureCount As Integer = 0
        Using datasource As DirectLibraryOnlineServiceDataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
            datasource.LoadAllLibraryVideos(ClkPackage.ObjectType.Video, True)

            Dim recordList As New YieldList(Of Integer)(sortedRecordList)
            Dim recordId As Integer = recordList.GetNextItem()
            ' The loop runs while GetNextItem yields a positive id; a zero or negative id stops
            ' it.
            Do While recordId > 0

                Try
                    ' The limit is checked before any work on the record. The
                    ' OperationCanceledException thrown here passes the other catch blocks and
                    ' reaches Run's general catch.
                    If (recordWebFailureCount < MAX_NUMBER_SYNC_TRY) Then
                        ' A record already in skipList does nothing here but still falls through
                        ' to the counter reset below, so it breaks a run of failures.
                        If (Not skipList.Contains(recordId)) Then
                            If (coverImageServiceAvailable) Then
                                SyncRecordCoverImage(recordId, datasource)
                            End If

                            If thumbnailServiceAvailable Then
                                SyncRecordThumbnailImages(recordId, datasource)
                            End If

                            If resourceServiceAvailable Then
                                SyncRecordResource(recordId, datasource)
                            End If
                        End If

                        ' Reached only when no exception occurred. For example, fail, fail,
                        ' success leaves the count at 0 rather than 2.
                        recordWebFailureCount = 0
                    Else : Throw New OperationCanceledException("Maximum number of web exception is reached. Sync record file process is stopping.")
                    End If
                Catch ex As ThreadAbortException
                    Throw
                Catch ex As OperationCanceledException
                    Throw
                Catch ex As WebException
                    ServiceLog.RecordMessage(ex, Nothing, "{2709BA9F-5F93-4672-907D-FD52AC51795D}")
                    recordWebFailureCount += 1
                Catch ex As Exception
                    ServiceLog.RecordMessage(ex, Nothing, "{B985203C-5A15-4286-BB7D-BACBAE410274}")
                Finally
                    If (Not skipList.Contains(recordId)) Then
                        skipList.Add(recordId)
                    End If

                    ReleaseResource()
                    recordId = recordList.GetNextItem()
                End Try
            Loop
        End Using
    End Sub

    ''' <summary>
    ''' Returns True only when the cover image has a path to an existing file and the package id is
    ''' not in successRecordIdList.
    ''' </summary>
    Private Function NeedCoverImageSync(ByVal clkPkg As ClkPackage) As Boolean
        If clkPkg.CoverImage IsNot Nothing AndAlso _
            Not String.IsNullOrEmpty(clkPkg.CoverImage.Path) AndAlso _
            File.Exists(clkPkg.CoverImage.Path) AndAlso _
            Not successRecordIdList.Contains(clkPkg.ID) Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns True as soon as one chapter id is missing from the success list; a null or empty
    ''' chapter collection gives False.
    ''' </summary>
    Private Function NeedThumbnailImageSync(ByVal clkPkg As ClkPackage) As Boolean
        If (clkPkg.Chapters IsNot Nothing AndAlso clkPkg.Chapters.Count > 0) Then
            For Each chapter As ClkPackage.Chapter In clkPkg.Chapters
                If Not successRecordChapterList.Contains(chapter.ID) Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Returns True as soon as one resource id is missing from the success list; a null or empty
    ''' resource collection gives False.
    ''' </summary>
    Private Function NeedResourceSync(ByVal clkPkg As ClkPackage) As Boolean
        If (clkPkg.Resources IsNot Nothing AndAlso clkPkg.Resources.Count > 0) Then
            For Each Resource As ClkPackage.Resource In clkPkg.Resources
                If Not successRecordResourceList.Contains(Resource.ID) Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    ''' <summary>
    ''' Unlike the other two Sync methods, this one runs no need check, so the cover is uploaded for
    ''' every record whose read yields a positive ID.
    ''' </summary>
    Private Sub SyncRecordCoverImage(ByVal id As Integer, ByVal datasource As ICvdbReader)
        Using clkPkg As New ClkPackage
            Try
                clkPkg.ReadLibraryRecord(id, datasource)

                ' A non-positive ID means the read produced no record. Exit Sub still runs the
                ' Finally block and disposes the package.
                If (clkPkg.ID <= 0) Then
                    Exit Sub
                End If

                ' The uploader is built with this host as its provider, and the handlers look the
                ' package up through GetService.
                services.AddService(GetType(ClkPackage), clkPkg)

                ' A new uploader and a new set of handlers are used for each record, and the Using
                ' block disposes the uploader afterwards.
                Using imgUploader As New RecordCoverImageUploader(Me)
                    AddHandler imgUploader.ProcessStarted, AddressOf RecordCoverImageUploader_ProcessStarted
                    AddHandler imgUploader.ProcessCompleted, AddressOf RecordCoverImageUploader_ProcessCompleted
                    AddHandler imgUploader.ProcessAborted, AddressOf RecordCoverImageUploader_ProcessAborted

                    imgUploader.Start(True)
                End Using
            Finally
                ' Checking first means removal happens only when registration did, for example not
                ' after an early exit.
                If Me.GetService(Of ClkPackage)() IsNot Nothing Then
                    services.RemoveService(GetType(ClkPackage))
                End If
            End Try
        End Using
    End Sub

    Private Sub SyncRecordThumbnailImages(ByVal id As Integer, ByVal datasource As ICvdbReader)
        Using clkPkg As New ClkPackage
            Try
                clkPkg.ReadLibraryRecord(id, datasource)

                If (clkPkg.ID <= 0) Then
                    Exit Sub
                End If

                ' Filtering comes before the need check. With chapters 3, 4 and 5, chapter 4 in
                ' the skipped list, and 3 and 5 already in the success list, nothing is left to
                ' upload and the method exits.
                FilterChapterWithRecorderError(clkPkg)

                If Not NeedThumbnailImageSync(clkPkg) Then
                    Exit Sub
                End If

                services.AddService(GetType(ClkPackage), clkPkg)

                Using thumbUploader As New RecordThumbnailImageUploader(Me)
                    AddHandler thumbUploader.ProcessStarted, AddressOf RecordThumbnailImageUploader_ProcessStarted
                    AddHandler thumbUploader.ProcessCompleted, AddressOf RecordThumbnailImageUploader_ProcessCompleted
                    AddHandler thumbUploader.ProcessAborted, AddressOf RecordThumbnailImageUploader_ProcessAborted

                    thumbUploader.Start(True)
                End Using
            Finally
                If Me.GetService(Of ClkPackage)() IsNot Nothing Then
                    services.RemoveService(GetType(ClkPackage))
                End If
            End Try
        End Using
    End Sub

    Private Sub SyncRecordResource(ByVal id As Integer, ByVal datasource As ICvdbReader)
        Using clkPkg As New ClkPackage
            Try
                clkPkg.ReadLibraryRecord(id, datasource)

                If (clkPkg.ID <= 0) Then
                    Exit Sub
                End If

                ' Uploads only when at least one resource has not yet been marked as succeeded.
                If Not NeedResourceSync(clkPkg) Then
                    Exit Sub
                End If

                services.AddService(GetType(ClkPackage), clkPkg)

                Using resourceUploader As New RecordResourceUploader(Me)
                    AddHandler resourceUploader.ProcessStarted, AddressOf RecordResourceUploader_ProcessStarted
                    AddHandler resourceUploader.ProcessCompleted, AddressOf RecordResourceUploader_ProcessCompleted
                    AddHandler resourceUploader.ProcessAborted, AddressOf RecordResourceUploader_ProcessAborted

                    resourceUploader.Start(True)
                End Using
            Finally
                If Me.GetService(Of ClkPackage)() IsNot Nothing Then
                    services.RemoveService(GetType(ClkPackage))
                End If
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' Chapter in skippedRecordChapterList should be not uploaded to elvaria site(webtv).
    ''' </summary>
    Private Sub FilterChapterWithRecorderError(ByVal clkPkg As ClkPackage)
        ' Iterates over a copy because removing items from Chapters while enumerating it would
        ' invalidate the enumerator.
        Dim chapterArray() As ClkPackage.Chapter = clkPkg.Chapters.ToArray()

        For Each chapter As ClkPackage.Chapter In chapterArray
            If skippedRecordChapterList.Contains(chapter.ID) Then
                clkPkg.Chapters.Remove(chapter)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs inside the loop's Finally block, so cleanup errors are only logged and never replace
    ''' the record's own exception or stop the loop.
    ''' </summary>
    Private Sub ReleaseResource()
        Try
            Dim tempFileController As CvTempFileController = Me.GetService(Of CvTempFileController)()
            If (tempFileController IsNot Nothing) Then
                tempFileController.ClearTempFiles()
            End If
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{8101D0EE-F091-4E5C-8EF6-DEE766D19D35}")
        End Try
    End Sub

    Private Sub RecordCoverImageUploader_ProcessStarted(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    Private Sub RecordCoverImageUploader_ProcessCompleted(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Turns the cover flag off only when a LibraryRecordException with record type thumbnailImages
    ''' wraps a SoapException whose lowercased message contains "service is not available".
    ''' </summary>
    Private Sub RecordCoverImageUploader_ProcessAborted(ByVal sender As Object, ByVal e As ProcessAbortedEventArgs)
        Try
            Dim logMessage As String = String.Format("Error occurred while uploading record cover image.")

            Dim clkPkg As ClkPackage = Me.GetService(Of ClkPackage)()
            If (clkPkg IsNot Nothing) Then
                logMessage = String.Format("{0}. {1}({2})", logMessage, clkPkg.Title, clkPkg.ID)

                If TypeOf (e.Exception) Is LibraryRecordException Then
                    Dim recordException As LibraryRecordException = CType(e.Exception, LibraryRecordException)
                    If (recordException.RecordType = RecordTypes.thumbnailImages) AndAlso TypeOf (recordException.InnerException) Is System.Web.Services.Protocols.SoapException Then
                        Dim soapEx As System.Web.Services.Protocols.SoapException = CType(recordException.InnerException, System.Web.Services.Protocols.SoapException)

                        Dim message As String = soapEx.Message
                        If (Not String.IsNullOrEmpty(message)) AndAlso (message.ToLower().Contains("service is not available")) Then
                            coverImageServiceAvailable = False
                        End If
                    End If
                End If
            End If
            ServiceLog.RecordMessage(e.Exception, (logMessage), "{44561F82-D5B7-404D-B463-3AAA46D355A3}")
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while handling cover image upload process aborted event.", "{A7CB683A-9920-4AEA-A9DE-32A3DE82A1E9}")
        End Try

        ' Rethrown outside the logging Try so that block cannot swallow it; a WebException goes
        ' back to the code that raised the event.
        If (TypeOf (e.Exception) Is WebException) Then
            Throw e.Exception
        End If
    End Sub

    Private Sub RecordThumbnailImageUploader_ProcessStarted(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Marks every chapter still in the registered package as succeeded; chapters already filtered
    ''' out for recorder errors are not in the package, so they are never marked.
    ''' </summary>
    Private Sub RecordThumbnailImageUploader_ProcessCompleted(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim clkPkg As ClkPackage = Me.GetService(Of ClkPackage)()

            If (clkPkg IsNot Nothing AndAlso clkPkg.Chapters IsNot Nothing AndAlso clkPkg.Chapters.Count > 0) Then
                SyncLock successRecordChapterList
                    For Each chapter As ClkPackage.Chapter In clkPkg.Chapters
                        If Not successRecordChapterList.Contains(chapter.ID) Then
                            successRecordChapterList.Add(chapter.ID)
                        End If
                    Next
                End SyncLock
            End If
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{B253C77A-98F4-494B-81B0-F131953E1B9B}")
        End Try
    End Sub

    Private Sub RecordThumbnailImageUploader_ProcessAborted(ByVal sender As Object, ByVal e As ProcessAbortedEventArgs)
        Try
            Dim logMessage As String = String.Format("Error occurred while uploading record thumbnail images.")

            Dim clkPkg As ClkPackage = Me.GetService(Of ClkPackage)()
            If (clkPkg IsNot Nothing) Then
                logMessage = String.Format("{0}. {1}({2})", logMessage, clkPkg.Title, clkPkg.ID)

                If TypeOf (e.Exception) Is LibraryRecordException Then
                    Dim recordException As LibraryRecordException = CType(e.Exception, LibraryRecordException)
                    If (recordException.RecordType = RecordTypes.thumbnailImages) Then
                        If TypeOf (recordException.InnerException) Is CaptureAndConvert.RecorderException Then ' skip the failed chapter
                            ' The failed chapter is identified by the exception's RecordId, and
                            ' filtering by that id drops the chapter on later passes.
                            Dim failedChapterId As Integer = recordException.RecordId
                            SyncLock skippedRecordChapterList
                                If Not skippedRecordChapterList.Contains(failedChapterId) Then
                                    skippedRecordChapterList.Add(failedChapterId)
                                End If
                            End SyncLock
                        ElseIf TypeOf (recordException.InnerException) Is System.Web.Services.Protocols.SoapException Then
                            Dim soapEx As System.Web.Services.Protocols.SoapException = CType(recordException.InnerException, System.Web.Services.Protocols.SoapException)

                            Dim message As String = soapEx.Message
                            If (Not String.IsNullOrEmpty(message)) AndAlso (message.ToLower().Contains("service is not available")) Then
                                ServiceLog.RecordMessage(Nothing, "Thumbnail remote service is not available. Stop thumbnail upload process.", "{E90B1C3F-9E18-457D-B72A-55B8253C441E}")
                                ' Thumbnails then stay off for this instance until the skip list
                                ' expires.
                                thumbnailServiceAvailable = False
                            End If
                        End If
                    End If
                End If
            End If
            ServiceLog.RecordMessage(e.Exception, (logMessage), "{661AA82B-B3F7-442C-AAF1-C89EBF3EA516}")
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while handling thumbnail image upload process aborted event.", "{69B1AE17-5C3E-45B1-9FBD-9E14A9404BD2}")
        End Try

        If (TypeOf (e.Exception) Is WebException) Then
            Throw e.Exception
        End If
    End Sub

    Private Sub RecordResourceUploader_ProcessStarted(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Marks every resource of the registered package as succeeded, so NeedResourceSync skips the
    ''' record on later passes.
    ''' </summary>
    Private Sub RecordResourceUploader_ProcessCompleted(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Dim clkPkg As ClkPackage = Me.GetService(Of ClkPackage)()

            If (clkPkg IsNot Nothing AndAlso clkPkg.Resources IsNot Nothing AndAlso clkPkg.Resources.Count > 0) Then
                SyncLock successRecordResourceList
                    For Each Resource As ClkPackage.Resource In clkPkg.Resources
                        If Not successRecordResourceList.Contains(Resource.ID) Then
                            successRecordResourceList.Add(Resource.ID)
                        End If
                    Next
                End SyncLock
            End If
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, Nothing, "{D92E7B22-9D39-496A-9D73-6875AC637F08}")
        End Try
    End Sub


    ''' <summary>
    ''' Only logs and rethrows WebExceptions; no service flag changes here, so resource uploads stay
    ''' enabled.
    ''' </summary>
    Private Sub RecordResourceUploader_ProcessAborted(ByVal sender As Object, ByVal e As ProcessAbortedEventArgs)
        Try
            Dim logMessage As String = String.Format("Error occurred while uploading record resources.")

            Dim clkPkg As ClkPackage = Me.GetService(Of ClkPackage)()
            If (clkPkg IsNot Nothing) Then
                logMessage = String.Format("{0}. record {1}({2})", logMessage, clkPkg.Title, clkPkg.ID)
            End If
            ServiceLog.RecordMessage(e.Exception, (logMessage), "{C866481D-41BA-4E9F-81A5-9DC002113071}")
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while handling upload record resource process aborted event.", "{AAD02A48-C9CB-4399-880A-13A87538CB8D}")
        End Try

        If (TypeOf (e.Exception) Is WebException) Then
            Throw e.Exception
        End If
    End Sub
End Class
End Namespace
