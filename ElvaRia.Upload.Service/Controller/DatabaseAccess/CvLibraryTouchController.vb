' Pushes the local library's category structure to the remote home service, and skips the push
' when nothing has changed since the last run. TryToTouchLibrary reads categories, sync videos and
' the video-to-category map from the data source. It hashes them into a stamp and compares that
' stamp with the one kept in the data store. On a change, TouchLibrary takes the server time,
' sends video GUIDs with their category paths in batches, and then asks the server to delete
' videos older than that time. The new stamp is saved only after this finishes without throwing.
Imports System.ComponentModel.Design
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.DataStore
Imports ElvaRia.Upload.Components.DataStore.Models
Imports ElvaRia.Upload.Components.Net
Imports ElvaRia.Upload.Components.au.com.elvaria.home
Imports ElvaRia.Upload.Service.ServiceIPC
Imports ElvaRia.Data.Local
Imports FenviNor

Namespace Controller.DatabaseAccess
    Class CvLibraryTouchController

        Implements IDisposable
        Implements System.IServiceProvider

        Private disposedValue As Boolean ' To detect redundant calls

        ''' <summary>
        ''' Child container whose lookups fall back to the parent provider given to the constructor,
        ''' so services registered higher up resolve here.
        ''' </summary>
        Private ReadOnly _services As ServiceContainer
        ''' <summary>
        ''' Batch size for TouchLibrary: one server call is made each time 100 video entries have
        ''' accumulated.
        ''' </summary>
        Private Const UpdateFrequency As Integer = 100
        ''' <summary>
        ''' Read from CvSyncState when the instance is built; its home user credentials authenticate
        ''' every server call.
        ''' </summary>
        Private ReadOnly _libInfo As ILibraryServerInfo = CvSyncState.LibraryInfo
        Private ReadOnly _fileSyncMgr As FileSyncManager
        Private ReadOnly _recordSyncMgr As RecordSyncManager
        Private ReadOnly _svcHome As CvHomeAdmin
        Private ReadOnly _dataStore As IDataStore

        ' IDisposable
        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not Me.disposedValue Then
                If disposing Then
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
            If (_services IsNot Nothing) Then
                Return _services.GetService(serviceType)
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Throws when the record sync manager, home admin service or data store cannot be
        ''' resolved, so the other methods use these fields without null checks.
        ''' </summary>
        Public Sub New(parentProvider As IServiceProvider)
            _services = New ServiceContainer(parentProvider)
            _recordSyncMgr = Me.GetService(Of RecordSyncManager)()
            If _recordSyncMgr Is Nothing Then
                Throw New Exception("no record sync service is available.")
            End If

            _svcHome = Me.GetService(Of CvHomeAdmin)()
            If _svcHome Is Nothing Then
                Throw New Exception("no home remote serivce is available.")
            End If

            _dataStore = Me.GetService(Of IDataStore)()
            If _dataStore Is Nothing Then
                Throw New Exception("no data store serivce is available.")
            End If
        End Sub

        ''' <summary>
        ''' Returns True both when the touch ran and when it was skipped as unchanged, and False
        ''' when the stamp could not be built or any step threw.
        ''' </summary>
        Public Function TryToTouchLibrary(datasource As DirectLibraryOnlineServiceDataSource) As Boolean
            Try
                Dim categoryList = datasource.GetLibraryCategoryList(Of CvCategory)()
                Dim syncVideoList = datasource.GetSyncVideoList()
                Dim videoCategoryList = datasource.GetVideoCategoryList(categoryList, syncVideoList)

                Dim structureStamp = Me.GetLibraryStructureStamp(categoryList, syncVideoList, videoCategoryList)
                ' GetLibraryStructureStamp returns Nothing after logging its own error, which ends
                ' the run here.
                If String.IsNullOrWhiteSpace(structureStamp) Then
                    Return False
                End If

                If Not Me.IsStructureChanged(structureStamp) Then
                    Log.ServiceLog.RecordMessage(Nothing, "No changes to the library structure are detected. Touch operation is skipped.", "{ABFE8924-4EDC-4A67-BB43-7A0C269E5404}")
                Else
                    Log.ServiceLog.RecordMessage(Nothing, "Changes to the library structure are detected. Touch operation is starting.", "{5870CDEB-D7F1-4A0C-B102-84877E7394BC}")
                    ' TouchLibrary logs failed batches instead of throwing, so the stamp below is
                    ' saved even when some batches were rejected; only an exception skips the save
                    ' and forces a retry next time.
                    Me.TouchLibrary(categoryList, syncVideoList, videoCategoryList)

                    Dim metadata = New StructureSyncMetadata() With {.Checksum = structureStamp}
                    _dataStore.[Set](StructureSyncMetadata.StructureSyncKey, metadata)
                End If

                Return True
            Catch ex As Exception
                Log.ServiceLog.RecordMessage(ex, "An error occurred while doing library structure touch.", "{8B791AC9-C786-44E0-AD54-AFFCAEB79EE0}")
            End Try

            Return False
        End Function

        ''' <summary>
        ''' A missing stored record or a blank stored checksum counts as a change, so the first run
        ''' always touches; otherwise the comparison ignores letter case.
        ''' </summary>
        Private Function IsStructureChanged(structureStamp As String) As Boolean

            Dim item = _dataStore.[Get](Of StructureSyncMetadata)(StructureSyncMetadata.StructureSyncKey)
            If item Is Nothing Then
                Return True
            End If

            If String.IsNullOrWhiteSpace(item.Checksum) Then
                Return True
            End If

            If Not structureStamp.Equals(item.Checksum, StringComparison.OrdinalIgnoreCase) Then
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Builds one line per video from category ID, category path and video GUID, joined by
        ''' pipes and ended by CR LF, then hashes the whole text, so a moved video or renamed
        ''' category path changes the stamp. Videos are left out when their ID is zero or less, when
        ''' they have no mapping, or when their category is absent, which matches what TouchLibrary
        ''' sends. Line order follows the key order of syncVideoList.
        ''' </summary>
        Private Function GetLibraryStructureStamp(categoryList As Dictionary(Of Integer, CvCategory), syncVideoList As Dictionary(Of Integer, CvdbRecord), videoCategoryList As Dictionary(Of Integer, Integer)) As String
            Dim signatureBuilder = String.Empty

            Try

                For Each id As Integer In syncVideoList.Keys
                    Dim categoryId = 0
                    Dim videoGuid = Guid.Empty
                    Dim category As CvCategory = Nothing

                    If id <= 0 OrElse Not videoCategoryList.ContainsKey(id) Then
                        Continue For
                    End If

                    videoGuid = _recordSyncMgr.GetVideoGuid(id)
                    categoryId = videoCategoryList(id)
                    If categoryList.ContainsKey(categoryId) Then
                        category = categoryList(categoryId)
                    End If

                    If category Is Nothing Then
                        Continue For
                    End If

                    signatureBuilder += String.Format("{0}|{1}|{2}|{3}", category.ID, CategorySyncManager.GetCategoryPath(category), videoGuid.ToString(), Chr(13) + Chr(10))
                Next

                Using cv As New CvCalculator()
                    Return cv.Md5CalcStr(signatureBuilder)
                End Using

            Catch ex As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ' Any other failure, including a GUID lookup error for a single video, makes the
                ' whole stamp Nothing, whereas TouchLibrary skips just that video.
                Log.ServiceLog.RecordMessage(ex, "An error occurred while generating library structure change stamp.", "{6E0BEB96-8CAF-408A-8763-C65A41634344}")
            End Try

            Return Nothing
        End Function

        Private Sub TouchLibrary(categoryList As Dictionary(Of Integer, CvCategory), syncVideoList As Dictionary(Of Integer, CvdbRecord), videoCategoryList As Dictionary(Of Integer, Integer))
            ' Maps video GUID to category for the current batch; Add throws on a repeated GUID,
            ' and that exception ends the touch through the catch in TryToTouchLibrary.
            Dim guidCategoryList As New Dictionary(Of Guid, CvCategory)()

            Log.ServiceLog.RecordMessage(Nothing, String.Format("Begin to send video checksums to remote server. Total number of videos: {0}", syncVideoList.Count), "{BA4C35E7-604D-4962-AF58-59FB71CC2D8D}")
            ' Server time is taken before any batch is sent and is later passed to EndTouch, so
            ' the final delete call targets entries older than the start of this run.
            Dim touchTime = Me.BeginTouch()
            ' Counts only videos that pass the ID and mapping checks, because both Continue For
            ' paths jump over the increment at the bottom.
            Dim index = 0

            For Each id As Integer In syncVideoList.Keys
                Dim categoryId = 0
                Dim videoGuid = Guid.Empty
                Dim category As CvCategory = Nothing

                If id <= 0 OrElse Not videoCategoryList.ContainsKey(id) Then
                    Continue For
                End If

                ' A GUID failure skips just this video, and the loop goes on.
                Try
                    videoGuid = _recordSyncMgr.GetVideoGuid(id)
                Catch ex As Exception
                    Log.ServiceLog.RecordMessage(ex, String.Format("Failed to generate record checksum. Record Id: {0}", id), "{76DB0E00-6A7A-4CA2-9761-4F9AAC65A79F}")
                    Continue For
                End Try

                categoryId = videoCategoryList(id)
                If categoryList.ContainsKey(categoryId) Then
                    category = categoryList(categoryId)
                End If

                If category IsNot Nothing Then
                    guidCategoryList.Add(videoGuid, category)
                End If

                ' Every 100 record or at the end of iteration, do database update call.
                If (guidCategoryList.Count Mod UpdateFrequency = 0 OrElse index = syncVideoList.Count - 1) AndAlso guidCategoryList.Count > 0 Then

                    ' Reached when the batch holds exactly 100 entries, or when index is at the
                    ' last key of syncVideoList. Since index does not advance for skipped videos,
                    ' the last-key test may never be met, so a final flush follows the loop.
                    If Not Me.TouchRecords(guidCategoryList) Then
                        Log.ServiceLog.RecordMessage(Nothing, String.Format("Failed to sync library structure for records between {0} and {1}", index - UpdateFrequency, index), "{6AC9271A-5CF9-4C5F-8EA5-57170674F059}")
                    End If

                    guidCategoryList.Clear()
                    ' Integer operands with / give a Double, e.g. index 99 of 300 videos gives
                    ' 33.33, which Math.Ceiling turns into 34; the cap keeps the value at or below
                    ' 100.
                    Dim percentage = (index + 1) * 100 / syncVideoList.Count
                    percentage = Math.Ceiling(percentage)
                    If percentage > 100 Then
                        percentage = 100
                    End If
                    Dim message As String = String.Format("Sending library video signatures to remote server... ({0}%)", percentage)
                    Log.ServiceLog.RecordMessage(Nothing, message, "{273CF57F-621E-4B14-8855-60CB24AE273D}")
                    ServiceStateBroadcaster.SendMessage(message)
                End If

                index += 1
            Next

            ' Send the records that remain after skipped ones.
            If guidCategoryList.Count > 0 Then
                If Not Me.TouchRecords(guidCategoryList) Then
                    Log.ServiceLog.RecordMessage(Nothing, String.Format("Failed to sync library structure for records between {0} and {1}", index - guidCategoryList.Count, index), "{6AC9271A-5CF9-4C5F-8EA5-57170674F059}")
                End If
                guidCategoryList.Clear()
            End If

            ' Runs even when batches failed, using the start time from BeginTouch.
            If Not Me.EndTouch(touchTime) Then
                Log.ServiceLog.RecordMessage(Nothing, String.Format("Failed to soft delete videos that were updated before {0}", touchTime.ToString()), "{00D4A25A-D850-4A29-8E2D-616FDCCD4155}")
            End If

            Log.ServiceLog.RecordMessage(Nothing, "Finished sending video checksums to remote server.", "{CFD4FFA0-6B92-439B-935C-E65D35D465FB}")
        End Sub

        Private Function BeginTouch() As DateTime
            Return _svcHome.FullReSync_GetServerCurrentTime()
        End Function

        ''' <summary>
        ''' Turns each GUID and category pair into a proxy carrying the category path, local
        ''' category ID and the GUID as video checksum. The whole array is sent in one call with the
        ''' library's home user credentials, and the service's result is returned as is; an empty
        ''' batch returns True without a call.
        ''' </summary>
        Private Function TouchRecords(videoGuidCategoryList As Dictionary(Of Guid, CvCategory)) As Boolean
            If videoGuidCategoryList.Count = 0 Then
                Return True
            End If

            Dim proxyList As New List(Of VideoProxyForFullUpdate)()

            For Each kvp In videoGuidCategoryList
                Dim videoGuid = kvp.Key
                Dim category = kvp.Value
                Dim categoryPath = CategorySyncManager.GetCategoryPath(category)
                Dim proxy As New VideoProxyForFullUpdate() With {.CategoryDescription = categoryPath, .LocalCategoryId = category.ID, .VideoChecksum = videoGuid}
                proxyList.Add(proxy)
            Next

            Return _svcHome.FullReSync_GetSendCategoryStructureUpdateInThread(_libInfo.HomeUser.UserName, _libInfo.HomeUser.Password, proxyList.ToArray())
        End Function

        ''' <summary>
        ''' Asks the server to delete videos dated before the given time and returns the service's
        ''' result.
        ''' </summary>
        Private Function EndTouch(beginTime As DateTime) As Boolean
            Return _svcHome.FullReSync_DeleteVideosPriorToDate(_libInfo.HomeUser.UserName, _libInfo.HomeUser.Password, beginTime)
        End Function

    End Class

End Namespace
