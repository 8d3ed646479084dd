' Drives the local-cache conversion pass, which walks the queued cache records and starts one
' conversion per uncached video chapter or audio clip, up to a converter limit. Run loops and
' calls ConvertNextChapter, which picks the first queued record not already being worked on and
' either starts a conversion for one chapter or drops the record from
' CvSyncState.CacheRecordOrder. When a converter finishes, Converter_OnProcedureFinished records
' the output, archives it into the cache and checks whether the whole record is now cached. Two
' NumberList fields remember chapter and clip IDs whose file status rules them out, so later
' passes skip them until the lists expire.
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Data
Imports ElvaRia.Upload.Service.Controller.DatabaseAccess
Imports ElvaRia.Upload.Service.Controller.FileAccess
Imports ElvaRia.Upload.Service.Log
Imports ElvaRia.Upload.Service.ServiceIPC
Imports ElvaRia.Upload.Components
Imports ElvaRia.Data.Local
Imports FenviNor
Imports System.IO

Namespace Controller.Conversion
''' <summary>
''' Local-cache variant of the conversion controller; its ConversionType is "cache" and every cached
''' file is placed through ArchiveFile under a checksum and data location.
''' </summary>
Friend Class CvConversionControllerLocal
    Inherits CvConversionController

    ''' <summary>
    ''' Fixed GUIDs that identify the two persisted skip lists, one for video chapters and one for
    ''' audio clips.
    ''' </summary>
    Private Const RECORD_LIST_ID As String = "{8C27DC41-1DD8-4F5A-B4BA-0E844D5519F6}"
    Private Const AUDIO_RECORD_LIST_ID As String = "{50725863-C3A3-45AB-A804-B0D163185EFD}"
    ''' <summary>
    ''' Field initializers run after the base constructor, so the factory calls can use Me.GetType()
    ''' and get the runtime class name.
    ''' </summary>
    Private skipChapterIdList As NumberList = CreateNewChapterIdList()
    Private _skipAudioChapterIdList As NumberList = CreateNewAudioChapterIdList()

    ''' <summary>
    ''' Runs one full caching pass on the calling thread and ends when the queue has nothing left to
    ''' convert, when blStopping is set, or on an error outside the loop.
    ''' </summary>
    Protected Overrides Sub Run()
        Dim maximumNumberofConverters As Integer = 0
        Dim state As CvSyncState = Nothing

        Try
            ' The enabled flag is refreshed from CvHomeUser into the shared server info; if that
            ' read fails it is only logged and the value already held by HomeUser decides whether
            ' the pass goes on.
            Dim server As ILibraryServerInfo = CvSyncState.LibraryInfo
            Try
                Using user As New CvHomeUser()
                    server.HomeUser.IsLocalCacheEnabled = user.IsLocalCacheEnabled
                End Using
            Catch ex As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, , "{23D1FE1E-CBD3-48A2-9337-2E18C8FBC66A}")
            End Try
            If Not server.HomeUser.IsLocalCacheEnabled Then
                ServiceLog.RecordMessage(Nothing, "Local caching is disabled. Caching operation is canceled.", "{14DAD782-1504-4582-9033-BC9E229436E1}")
                ' Returning here skips OnProcedureStarted and OnProcedureFinished, but the outer
                ' Finally still sets SignalHandle.
                Return
            End If

            OnProcedureStarted(EventArgs.Empty)

            ' Lists that have outlived their seven-day ValidPeriod are reset before the pass, so
            ' chapters skipped earlier are tried again.
            If skipChapterIdList.IsExpired Then
                skipChapterIdList.Reset()
            End If
            If _skipAudioChapterIdList.IsExpired Then
                _skipAudioChapterIdList.Reset()
            End If

            ' Read once per pass; the loop compares the live converter count with it on every
            ' turn.
            maximumNumberofConverters = GetMaximumNumberofConverters()

            state = CvSyncState.GetSyncState()
            While Not blStopping
                Dim blConversionSucceeded As Boolean = False
                Try
                    ' Finished converters are disposed first so they stop counting against the
                    ' limit; with the limit reached the loop sleeps 4 seconds and checks again.
                    DisposeFinishedConverters()
                    If GetNumberOfConverters() >= maximumNumberofConverters Then
                        Threading.Thread.Sleep(4000)
                        Continue While
                    End If
                    If state.CacheRecordOrder.Count > 0 Then
                        blConversionSucceeded = ConvertNextChapter()
                    End If
                    ' ConvertNextChapter returns False only when no queued record is free to pick,
                    ' and an empty queue also leaves this False. If records are still being worked
                    ' on the loop waits 4 seconds for them; otherwise nothing is left and the pass
                    ' stops.
                    If Not blConversionSucceeded Then
                        If workingRecordList.Count > 0 Then
                            Threading.Thread.Sleep(4000)
                        Else
                            ServiceLog.RecordMessage(Nothing, "No videos found needing cache conversion. Stopping caching process...", "{FE3A24DE-3C42-48b7-97AE-6483E197C839}")
                            blStopping = True
                        End If
                    End If
                Catch ex As Threading.ThreadAbortException
                    Throw
                Catch ex As Exception
                    ' Errors inside one turn are logged and the loop continues, so one bad record
                    ' does not end the pass.
                    ServiceLog.RecordMessage(ex, "Error occurred in create local cache conversion monitor.", "{6D7A83AC-23E1-444e-AF30-704906735D3F}")
                Finally
                    ' Temporary files are removed after every turn, whether it converted, slept or
                    ' failed.
                    DeleteTemporaryFiles()
                End Try
            End While

            'After finishing the caching process, remove the converted status so that records do not keep appearing as being converted.
            CleanProcessStateList()

            OnProcedureFinished(EventArgs.Empty)
        Catch ex As Threading.ThreadAbortException
            ' Listeners are told of the abort before it is rethrown so the thread still ends.
            OnProcedureAborted(New CvEventArgs(Nothing, ex))
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while monitoring local conversion process.", "{3E841593-1524-4885-9542-DB8DFBD27FF9}")
            OnProcedureAborted(New CvEventArgs(Nothing, ex))
        Finally
            ' SignalHandle is set on every exit path, including the early return and aborts, so
            ' anything waiting on it is released; a failure while setting it is ignored.
            Try
                If SignalHandle IsNot Nothing Then
                    SignalHandle.Set()
                End If
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Looks for a way to cache a video chapter without converting it. It returns True when the
    ''' cached file already exists, when an existing converted file or the source itself is
    ''' archived, and also when caching is disabled. It returns False when none of these apply or on
    ''' error.
    ''' </summary>
    Protected Overrides Function TryToCopyConvertedChapter(ByVal srcFilePath As String, ByVal chapter As ClkPackage.Chapter) As Boolean
        Dim checksum As String = chapter.Checksum
        Dim destinationFilePath As String = String.Empty
        Dim convertedFilePath As String = String.Empty
        Dim cacheFolderPath As String = libInfo.LocalCacheDataPath

        Dim state As CvSyncState = CvSyncState.GetSyncState()
        Dim server As ILibraryServerInfo = CvSyncState.LibraryInfo
        Try
            If Not server.HomeUser.IsLocalCacheEnabled Then
                ServiceLog.RecordMessage(Nothing, "Local caching is disabled. So no converted file will be saved in local cache.", "{22D76031-7F77-41D8-9093-1C79F3B85D7F}")
                Return True
            End If

            Dim requiredRecord As ClkPackage = chapter.Record
            Dim location As DataLocations = state.GetDataLocation(requiredRecord)

            ' The cache path depends on checksum and location, so the same checksum at two
            ' locations gives two different cache files.
            destinationFilePath = FilePathFinder.GetCachedFilePath(cacheFolderPath, checksum, location)
            If File.Exists(destinationFilePath) Then
                Return True
            End If

            ' A converted file left from an earlier run is archived instead of converting again.
            convertedFilePath = FilePathFinder.GetConvertedFilePath(cacheFolderPath, checksum, location, ClkPackage.ObjectType.Video)
            If File.Exists(convertedFilePath) Then
                ArchiveFile(convertedFilePath, chapter.Checksum, location)
                Return True
            End If

            ' The source is archived as is only when it is already H.264 MP4 and lies at the same
            ' data location the record is cached for.
            If VideoUtility.IsH264MP4Video(srcFilePath) AndAlso state.GetVideoFileDataLocation(srcFilePath) = location Then
                ArchiveFile(srcFilePath, chapter.Checksum, location)
                Return True
            End If

            Return False
        Catch ex As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, String.Format("An error occurred while trying to copy the converted video file for local cache process. File: {0}", srcFilePath), "{059C1B98-B1D7-4d28-AEFB-0822757696C5}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Audio always uses the ElvaRia location and has no pass-through of the source file. A clip
    ''' is only taken from the cache or from an existing converted file.
    ''' </summary>
    Protected Overrides Function TryToCopyConvertedAudioChapter(ByVal srcFilePath As String, ByVal chapter As ClkPackage.Audio) As Boolean
        Dim checksum As String = chapter.Checksum
        Dim destinationFilePath As String = String.Empty
        Dim convertedFilePath As String = String.Empty
        Dim cacheFolderPath As String = libInfo.LocalCacheDataPath

        CvSyncState.GetSyncState()
        Dim server As ILibraryServerInfo = CvSyncState.LibraryInfo
        Try
            If Not server.HomeUser.IsLocalCacheEnabled Then
                ServiceLog.RecordMessage(Nothing, "Local caching is disabled. So no converted audio file will be saved in local cache.", "{18E7315A-AD8B-4A88-8B35-1732920943CB}")
                Return True
            End If

            Dim location As DataLocations = DataLocations.ElvaRia

            destinationFilePath = FilePathFinder.GetCachedFilePath(cacheFolderPath, checksum, location)
            If File.Exists(destinationFilePath) Then
                Return True
            End If

            convertedFilePath = FilePathFinder.GetConvertedFilePath(cacheFolderPath, checksum, location, ClkPackage.ObjectType.Audio)
            If File.Exists(convertedFilePath) Then
                ArchiveFile(convertedFilePath, chapter.Checksum, location)
                Return True
            End If

            Return False
        Catch ex As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, String.Format("An error occurred while trying to copy the converted audio file for local cache process. File: {0}", srcFilePath), "{366AEC6E-7801-4DDB-9067-642DF6A8F2C0}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Picks the next record to work on and either starts one conversion or removes the record from
    ''' the queue. It returns False only when every queued record is already in workingRecordList;
    ''' every other outcome, including errors, returns True so Run tries again at once.
    ''' </summary>
    Protected Overrides Function ConvertNextChapter() As Boolean
        Dim workingRecordId As Integer = 0
        Dim workingChapterId As Integer = 0
        Dim state As CvSyncState = CvSyncState.GetSyncState()
        Dim requiredRecord As ClkPackage = Nothing

        Try
            ' workingRecordList is locked for each membership check since it is shared state;
            ' records it holds are passed over, so the first queued record not already in it is
            ' chosen. If none is found workingRecordId stays 0.
            For Each recId As Integer In state.CacheRecordOrder
                SyncLock workingRecordList
                    If Not workingRecordList.Contains(recId) Then
                        workingRecordId = recId
                        Exit For
                    End If
                End SyncLock
            Next recId

            If workingRecordId <= 0 Then
                Return False
            End If

            Dim skipThisRecord As Boolean = False
            ' Video records replace this with the record's own data location below; audio records
            ' keep ConversionDestination.
            Dim location As DataLocations = ConversionDestination

            Dim libraryCacheDataPath As String = libInfo.LocalCacheDataPath
            Dim cacheDataManager As CacheDataManager = Me.GetService(Of CacheDataManager)()

            requiredRecord = New ClkPackage()
            ' An ID that stays 0 after Initialize means the record could not be loaded; it is
            ' marked skipped and then dropped from the queue.
            ClkPackageRead.Initialize(requiredRecord, workingRecordId)
            If requiredRecord.ID > 0 Then
                Dim hotFix As CvHotFix = Me.GetService(Of CvHotFix)()
                If requiredRecord.Package_Type = ClkPackage.ObjectType.Video Then
                    location = state.GetDataLocation(requiredRecord)
                    ' The first chapter that passes every check and has no cache file is chosen.
                    ' Skipped chapters set skipThisRecord but do not end the loop, so with chapter
                    ' A in the skip list and chapter B uncached, B is still converted.
                    For Each chapter As ClkPackage.Chapter In requiredRecord.Chapters
                        Dim checksum As String = chapter.Checksum
                        If skipChapterIdList.Contains(chapter.ID) Then
                            skipThisRecord = True
                        ElseIf Not FileStatusValid(chapter) Then
                            skipThisRecord = True '// Copy to cache does not support CI and StreamIn files
                            ' A chapter with an invalid file status is remembered so later passes
                            ' skip it without checking again until the list expires.
                            skipChapterIdList.Add(chapter.ID)
                        ElseIf hotFix.IsInBadChecksumList(chapter.Checksum) Then
                            skipThisRecord = True '//  Skip checksum that is in bad checksum list. 
                        ElseIf Not cacheDataManager.IsFileCached(libraryCacheDataPath, checksum, location) AndAlso
                               Not File.Exists(FilePathFinder.GetCachedFilePath(libraryCacheDataPath, checksum, location)) Then
                            workingChapterId = chapter.ID
                            Exit For
                        End If
                    Next chapter
                    If requiredRecord.Chapters.Count = 0 Then
                        '//  No chapters in the record
                        skipThisRecord = True
                    End If
                ElseIf requiredRecord.Package_Type = ClkPackage.ObjectType.Audio Then
                    ' Same selection as for video chapters, using the audio skip list and clips.
                    For Each clip As ClkPackage.Audio In requiredRecord.Audios
                        Dim checksum As String = clip.Checksum
                        If _skipAudioChapterIdList.Contains(clip.ID) Then
                            skipThisRecord = True
                        ElseIf Not FileStatusValid(clip) Then
                            skipThisRecord = True '// Copy to cache does not support CI and StreamIn files
                            _skipAudioChapterIdList.Add(clip.ID)
                        ElseIf hotFix.IsInBadChecksumList(clip.Checksum) Then
                            skipThisRecord = True '//  Skip checksum that is in bad checksum list. 
                        ElseIf Not cacheDataManager.IsFileCached(libraryCacheDataPath, checksum, location) AndAlso
                               Not File.Exists(FilePathFinder.GetCachedFilePath(libraryCacheDataPath, checksum, location)) Then
                            workingChapterId = clip.ID
                            Exit For
                        End If
                    Next clip
                    If requiredRecord.Audios.Count = 0 Then
                        '//  No chapters in the record
                        skipThisRecord = True
                    End If
                End If
            Else
                skipThisRecord = True
            End If

            Dim allConversionsFinished As Boolean = False
            ' Every case that chose no chapter ends as finished: for example a record whose
            ' chapters are all cached, or all skipped, is removed from the queue and announced as
            ' "Converted for cache" instead of being picked again.
            If Not skipThisRecord AndAlso workingChapterId <= 0 AndAlso state.CacheRecordOrder.Contains(workingRecordId) Then
                allConversionsFinished = True
            ElseIf workingChapterId > 0 Then
                ' Starts the converter for the chosen chapter; the record stays queued, and later
                ' calls pick its next uncached chapter.
                ConvertChapter(workingRecordId, workingChapterId, location)
            Else
                allConversionsFinished = True
            End If

            If allConversionsFinished Then
                RemoveFromProcessingQueueReal(workingRecordId)
                RecordStateBroadcaster.SendRecordState(workingRecordId, "Converted for cache")
            End If

            Return True
        Catch ex As Threading.ThreadAbortException
            blStopping = True
            Throw
        Catch ex As DBConcurrencyException
            ServiceLog.RecordMessage(ex, , "{500556A3-6B32-4372-846B-747C2A827F76}")
            Return True
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "An error occurred while trying to get next chapter for conversion (local).", "{E8B55F52-F608-46b9-9AEA-0D44294641F2}")
            ' Other errors drop the record from the queue so it cannot fail on every turn; if no
            ' record was chosen yet, workingRecordId is 0.
            RemoveFromProcessingQueueReal(workingRecordId)
            Return True
        Finally
            ' The record is disposed on every path, including the early False return.
            If requiredRecord IsNot Nothing Then
                requiredRecord.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Handles a converter's finish event: records the output, archives it into the cache, removes
    ''' it unless it should be kept, then reports the record once all its files are cached. The base
    ''' handler runs in Finally on every exit, including the early returns.
    ''' </summary>
    Protected Overrides Sub Converter_OnProcedureFinished(ByVal sender As Object, ByVal e As EventArgs)
        Dim recordId As Integer = 0
        Dim chapterId As Integer = 0
        Dim dstPath As String = Nothing
        Dim converter As CvMediaConverter = Nothing
        Dim state As CvSyncState = CvSyncState.GetSyncState()
        Dim server As ILibraryServerInfo = CvSyncState.LibraryInfo

        Try
            ' A sender that is not a CvMediaConverter throws here and is logged by the catch
            ' below.
            converter = CType(sender, CvMediaConverter)
            If converter Is Nothing OrElse converter.Disposed Then Return

            ' The converter's Tag carries the chapter ID; a Tag of Nothing converts to 0 and the
            ' event is ignored.
            chapterId = CType(converter.Tag, Integer)
            If chapterId <= 0 Then Return

            recordId = converter.VideoRecordId
            dstPath = converter.DestinationFilePath

            ' The converted file is registered once per checksum; a second finish for the same
            ' checksum keeps the first entry.
            If Not state.ConvertedFiles.ContainsKey(converter.ChapterChecksum) Then
                Dim convertedFile As ClkPackage.AttachedFile = New ClkPackage.AttachedFile()
                convertedFile.ID = chapterId
                convertedFile.Path = dstPath
                convertedFile.RecordID = converter.VideoRecordId
                state.ConvertedFiles.Add(converter.ChapterChecksum, convertedFile)
            End If

            If server.HomeUser.IsLocalCacheEnabled Then
                ArchiveFile(dstPath, converter.ChapterChecksum, converter.Location)
            Else
                ServiceLog.RecordMessage(Nothing, "The converted file will not be saved in local cache due to local caching being disabled.", "{4BC2FA18-9B21-4132-A573-D4B16F099134}")
            End If

            ' Unless the sync state asks to keep it, the converted file is deleted once archived.
            If Not state.KeepConvertedFile Then
                CvFileController.DeleteFileIfExists(dstPath)
            End If

            ' The record is reread from the library so the completion check sees the current home
            ' status and chapter list.
            Using context As DirectLibraryOnlineServiceDataSource = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
                Using record As New ClkPackage()
                    record.ReadLibraryRecord(recordId, context)
                    Dim homeStatus As Integer = record.HomeStatus
                    Dim srcPath As String = libInfo.BinaryDataPath
                    Dim libraryCacheDataPath As String = libInfo.LocalCacheDataPath

                    Dim cacheDataManager As CacheDataManager = Me.GetService(Of CacheDataManager)()

                    If record.Package_Type = ClkPackage.ObjectType.Video Then
                        ' The cache manager decides from the status, the chapters and both paths
                        ' whether every file of the record is cached; only then is the state
                        ' broadcast.
                        If cacheDataManager.RecordCachingProcessFinished(homeStatus, record.Chapters.AsEnumerable(), srcPath, _
                                                                         converter.Location, libraryCacheDataPath) Then
                            RecordStateBroadcaster.SendRecordState(record.ID, "Video converted for cache")
                        End If
                    ElseIf record.Package_Type = ClkPackage.ObjectType.Audio Then
                        If cacheDataManager.AudioRecordCachingProcessFinished(homeStatus, record.Audios.AsEnumerable(), srcPath, _
                                                                         converter.Location, libraryCacheDataPath) Then
                            RecordStateBroadcaster.SendRecordState(record.ID, "Audio converted for cache")
                        End If
                    End If

                End Using 'record
            End Using 'context
        Catch ex As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            If converter IsNot Nothing Then
                ServiceLog.RecordMessage(ex, String.Format("An error occurred while handling local cache conversion finish event. {0}", converter.SourceChapterInfo), "{F57718B2-DBC9-4ff3-B980-8ECC3252EAB8}")
            Else
                ServiceLog.RecordMessage(ex, "An error occurred while handling local cache conversion finish event. Converter object is empty.", "{EFBB43EE-CE1D-461c-90A0-A32870AC7DED}")
            End If
        Finally
            MyBase.Converter_OnProcedureFinished(sender, e)
        End Try
    End Sub

    ''' <summary>
    ''' ConversionType is set to "cache" for this controller.
    ''' </summary>
    Public Sub New(ByVal parentProvider As IServiceProvider)
        MyBase.New(parentProvider)
        Me.ConversionType = "cache"
    End Sub

    Private Function CreateNewChapterIdList() As NumberList
        ' TimeSpan(7, 0, 0, 0) is seven days, the period before IsExpired lets Run reset the list.
        Return New NumberList(New Guid(RECORD_LIST_ID)) With {.Name = Me.GetType().FullName, .ValidPeriod = New TimeSpan(7, 0, 0, 0)}
    End Function

    Private Function CreateNewAudioChapterIdList() As NumberList
        Return New NumberList(New Guid(AUDIO_RECORD_LIST_ID)) With {.Name = Me.GetType().FullName, .ValidPeriod = New TimeSpan(7, 0, 0, 0)}
    End Function

    ''' <summary>
    ''' Removes a record from the cache queue and only logs errors, so callers, including catch
    ''' blocks, carry on; an ID not in the queue is left alone.
    ''' </summary>
    Private Sub RemoveFromProcessingQueueReal(ByVal recordId As Integer)
        Try
            Dim syncState As CvSyncState = CvSyncState.GetSyncState()
            If syncState.CacheRecordOrder.Contains(recordId) Then
                syncState.CacheRecordOrder.Remove(recordId)
            End If
        Catch ex As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, , "{19A69F55-A61C-455E-9D28-CA6DF73B55B5}")
        End Try
    End Sub

    Private Sub UpdateCacheLinks()
        Try
            Using controller As New CvCacheController(Me)
                controller.UpdateCacheLinks()
            End Using
        Catch ex As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, , "{967D3D18-0BB7-474E-BD70-DFA2A6958D9C}")
        End Try
    End Sub

    ''' <summary>
    ''' Runs after the pass so records whose processing is complete no longer show chapters or clips
    ''' as in progress. It loads every library video, takes the completed list, and removes each
    ''' chapter or clip ID of those records from ProcessStateList.
    ''' </summary>
    Private Sub CleanProcessStateList()
        Dim source As DirectLibraryOnlineServiceDataSource = Nothing

        Try
            source = CvLibraryData.GetLibraryOnlineServiceDataSource(Me)
            source.LoadAllLibraryVideos(ClkPackage.ObjectType.Video, True)
            Dim completedVideoList As Dictionary(Of Integer, CvdbRecord) = source.GetCompletedVideoList()

            ' An empty or missing completed list leaves the state list unchanged; the Finally
            ' still disposes the data source.
            If completedVideoList Is Nothing OrElse completedVideoList.Count <= 0 Then Return

            For Each p As KeyValuePair(Of Integer, CvdbRecord) In completedVideoList
                Using requiredRecord As New ClkPackage

                    requiredRecord.ReadLibraryRecord(p.Key, source)

                    If requiredRecord.Package_Type = ClkPackage.ObjectType.Video Then
                        ' Chapter and clip IDs are removed from the same ProcessStateList, and
                        ' each is checked first so a missing ID is skipped.
                        For Each chapter As ClkPackage.Chapter In requiredRecord.Chapters
                            If ProcessStateListBroadcaster.ProcessStateList.ContainsKey(chapter.ID) Then
                                ProcessStateListBroadcaster.ProcessStateList.Remove(chapter.ID)
                            End If
                        Next chapter
                    ElseIf requiredRecord.Package_Type = ClkPackage.ObjectType.Audio Then
                        For Each an As ClkPackage.Audio In requiredRecord.Audios
                            If ProcessStateListBroadcaster.ProcessStateList.ContainsKey(an.ID) Then
                                ProcessStateListBroadcaster.ProcessStateList.Remove(an.ID)
                            End If
                        Next an
                    End If
                End Using
            Next p

        Catch ex As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, , "{3A28C0BF-BA90-46FC-A5CE-72BD75711B04}")
        Finally
            If source IsNot Nothing Then
                source.Dispose()
            End If
        End Try
    End Sub

End Class
End Namespace
