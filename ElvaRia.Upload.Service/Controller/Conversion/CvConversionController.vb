' Runs one kind of media conversion as a background procedure and tracks the converters it
' launches. Start runs the subclass's Run loop on its own thread. That loop calls ConvertChapter,
' which loads the package from the database, copies the chosen video or audio item to a temp file
' and validates it. If no converted copy exists yet, it starts a CvMediaConverter. Converter
' events then report progress, completion or failure; a failure is recorded in both logs, the
' database, the broken-data service and persisted ProcessError state. converterList,
' workingRecordList and brokenFileList are shared across threads under SyncLock, and error states
' are cached per checksum.
Imports CaptureAndConvert
Imports System.IO
Imports System.Threading

Imports ElvaRia.Upload.Service.Controller.DatabaseAccess
Imports ElvaRia.Upload.Service.ServiceIPC
Imports ElvaRia.Upload.Service.Log

Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.IPC.ServiceIPC
Imports ElvaRia.Upload.Accelerate
Imports System.ComponentModel.Design
Imports ElvaRia.Upload.Accelerate.Services
Imports ElvaRia.Upload.Service.Controller.FileAccess
Imports ElvaRia.Upload.Components.Conversion
Imports ElvaRia.Upload.Components.Controller
Imports Microsoft.Win32
Imports System.Text.RegularExpressions
Imports FenviNor

Namespace Controller.Conversion
    ''' <summary>
    ''' Subclasses supply ConversionType, the Run loop and the "already converted" checks; this base
    ''' class owns the thread, the converters and the failure bookkeeping.
    ''' </summary>
    Friend MustInherit Class CvConversionController
        Inherits CvController
        Implements IProcedureController
        Implements IServiceProvider

#Region "Variables"

        ''' <summary>
        ''' Built in the constructor with the caller's provider as parent, so lookups for services
        ''' not registered here (BrokenDataManager, ICacheDataManager) fall through to that parent;
        ''' Dispose sets it to Nothing.
        ''' </summary>
        Protected services As ServiceContainer
        ''' <summary>
        ''' Record IDs that have a converter started for them; kept free of duplicates and
        ''' non-positive IDs by AddToWorkingList, emptied per record by DisposeFinishedConverters.
        ''' </summary>
        Protected workingRecordList As New List(Of Integer)
        ''' <summary>
        ''' Checksums known to be broken in this process, checked by FileChecksumStatusValid before
        ''' asking BrokenDataManager; filled by RecordDvrError and by promotions from
        ''' BrokenDataManager.
        ''' </summary>
        Protected brokenFileList As New List(Of String)
        ''' <summary>
        ''' Cache of persisted error states keyed by chapter checksum, filled lazily by
        ''' GetErrorStateByIdentifier; only non-empty lists are stored.
        ''' </summary>
        Protected errorStateList As New Dictionary(Of String, List(Of ProcessError))
        ''' <summary>
        ''' Captured once at construction; its LocalCacheDataPath becomes every converter's
        ''' LocalCacheRootDirPath.
        ''' </summary>
        Protected libInfo As ILibraryServerInfo = CvSyncState.LibraryInfo

#End Region

#Region "IServiceProvider Implementation--Scenario for multiple inheritance"
        ''' <summary>
        ''' Returns Nothing once Dispose has cleared the container; otherwise ServiceContainer
        ''' answers from its own registrations and then asks the parent provider.
        ''' </summary>
        Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
            If services Is Nothing Then
                Return Nothing
            Else
                Return services.GetService(serviceType)
            End If
        End Function

#End Region

#Region "IProcedureController Implementation"

        Public Event ProcedureAborted(ByVal sender As Object, ByVal e As System.EventArgs) Implements IProcedureController.ProcedureAborted
        Public Event ProcedureFinished(ByVal sender As Object, ByVal e As System.EventArgs) Implements IProcedureController.ProcedureFinished
        Public Event ProcedureStarted(ByVal sender As Object, ByVal e As System.EventArgs) Implements IProcedureController.ProcedureStarted

        ''' <summary>
        ''' Every converter started by ConvertVideoChapter or ConvertAudioChapter stays here until
        ''' DisposeFinishedConverters or DisposeConverters removes it; the list itself is the lock
        ''' object for all access.
        ''' </summary>
        Private converterList As List(Of CvMediaConverter) = Nothing
        ''' <summary>
        ''' Thread running Run; StopProcedure clears it after aborting, and Running reads its state.
        ''' </summary>
        Dim thdProc As Thread = Nothing

        ''' <summary>
        ''' The subclass's work loop; it runs on thdProc at lowest priority and is expected to call
        ''' ConvertChapter and the converter housekeeping methods.
        ''' </summary>
        Protected MustOverride Sub Run()

        ''' <summary>
        ''' Called with the freshly made temp copy; returning True means converted output already
        ''' exists, so no converter is started and the copy is deleted.
        ''' </summary>
        Protected MustOverride Function TryToCopyConvertedChapter(ByVal srcFilePath As String, ByVal chapter As FenviNor.ClkPackage.Chapter) As Boolean
        Protected MustOverride Function TryToCopyConvertedAudioChapter(ByVal srcFilePath As String, ByVal chapter As FenviNor.ClkPackage.Audio) As Boolean
        Protected MustOverride Function ConvertNextChapter() As Boolean

        ''' <summary>
        ''' parameter is ignored. The sync state is refreshed and blStopping cleared before the
        ''' thread starts, so Run sees current state. A failure while starting sets blStopping,
        ''' raises ProcedureAborted and rethrows; only non-abort failures are logged.
        ''' </summary>
        Public Sub Start(ByVal parameter As Object) Implements ElvaRia.Upload.Components.Controller.IProcedureController.Start
            Try
                CvSyncState.GetSyncState()
                blStopping = False

                thdProc = New Thread(AddressOf Run)
                ' Lowest priority so the conversion loop gives way to other work in the service.
                thdProc.Priority = ThreadPriority.Lowest
                thdProc.Start()

            Catch ex As ThreadAbortException
                blStopping = True
                Me.OnProcedureAborted(New CvEventArgs(Nothing, ex))
                Throw
            Catch ex As Exception
                blStopping = True
                ServiceLog.RecordMessage(ex, String.Format("(Conversion Type: {0}) Failed to start the conversion process.", Me.ConversionType), "{90B5D6C9-7A00-4a7b-8D47-67653B2ADF5E}")

                Me.OnProcedureAborted(New CvEventArgs(Nothing, ex))
                Throw
            End Try
        End Sub

        ''' <summary>
        ''' Aborts the worker thread without waiting for it to end.
        ''' </summary>
        Public Sub Abort() Implements IProcedureController.Abort
            Me.StopProcedure(False)
        End Sub

        ''' <summary>
        ''' Aborts the worker thread and waits up to 10 seconds for it to end.
        ''' </summary>
        Public Sub [Stop]() Implements IProcedureController.Stop
            Me.StopProcedure(True)
        End Sub

        Protected Overridable Sub OnProcedureStarted(ByVal e As EventArgs)
            RaiseEvent ProcedureStarted(Me, e)
        End Sub

        Protected Overridable Sub OnProcedureAborted(ByVal e As EventArgs)
            RaiseEvent ProcedureAborted(Me, e)
        End Sub

        Protected Overridable Sub OnProcedureFinished(ByVal e As EventArgs)
            RaiseEvent ProcedureFinished(Me, e)
        End Sub

        ''' <summary>
        ''' Always sets blStopping, but aborts only a thread that has started and not yet ended.
        ''' ThreadState is a flag set, so the mask is Unstarted(8) Or Stopped(16) Or Aborted(256) =
        ''' 280; a sleeping thread (WaitSleepJoin, 32) gives 32 And 280 = 0 and is aborted, while a
        ''' finished one (16) is skipped. Abort failures other than ThreadAbortException are logged,
        ''' not thrown.
        ''' </summary>
        Protected Overridable Sub StopProcedure(ByVal wait As Boolean)
            Try
                blStopping = True

                If thdProc IsNot Nothing AndAlso (thdProc.ThreadState And (ThreadState.Unstarted Or ThreadState.Stopped Or ThreadState.Aborted)) = 0 Then
                    thdProc.Abort()
                    If wait Then
                        thdProc.Join(10 * 1000) 'wait 10 seconds
                    End If
                    ' Cleared even if Join timed out, so later Running and StopProcedure calls no
                    ' longer see that thread.
                    thdProc = Nothing
                End If
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, String.Format("(Conversion Type: {0}) Failed to stop the conversion process.", Me.ConversionType), "{6CA14457-DAE2-4295-92AD-9079F10DB9E6}")
            End Try
        End Sub

        ''' <summary>
        ''' Empty hook that subclasses may override; Converter_OnProcedureAborted calls it from its
        ''' Finally block, so it can receive 0 when the guards there returned early.
        ''' </summary>
        Protected Overridable Sub RemoveFromProcessingQueue(ByVal recordId As Integer)

        End Sub

        ''' <summary>
        ''' Unlike StopProcedure, Unstarted is not masked out: a created but not yet started thread
        ''' (8 And (16 Or 256) = 0) counts as running.
        ''' </summary>
        Public ReadOnly Property Running() As Boolean
            Get
                If thdProc IsNot Nothing AndAlso (thdProc.ThreadState And (ThreadState.Stopped Or ThreadState.Aborted)) = 0 Then
                    Return True
                End If

                Return False
            End Get
        End Property

#End Region

        Private _ConversionType As String
        ''' <summary>
        ''' Label placed in log and broadcast messages; PhysicalFileStatusValid also compares it
        ''' case-insensitively with "cache" to enable the deleted-file check.
        ''' </summary>
        Protected Property ConversionType() As String
            Get
                Return Me._ConversionType
            End Get
            Set(ByVal value As String)
                Me._ConversionType = value
            End Set
        End Property

        Private _ConversionDestination As DataLocations
        ''' <summary>
        ''' Set to DataLocations.Server by the constructor.
        ''' </summary>
        Protected Property ConversionDestination() As DataLocations
            Get
                Return Me._ConversionDestination
            End Get
            Set(ByVal value As DataLocations)
                Me._ConversionDestination = value
            End Set
        End Property

#Region "Constructor"

        ''' <summary>
        ''' converterList is created before InitializeServices, which hands Me to CvHotFix.
        ''' </summary>
        Protected Sub New(ByVal parentProvider As IServiceProvider)
            converterList = New List(Of CvMediaConverter)()
            ConversionDestination = DataLocations.Server
            InitializeServices(parentProvider)
        End Sub

#End Region

#Region "Dispose"

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        ''' <summary>
        ''' The managed cleanup runs on every call, whatever blDisposed or disposing hold. The
        ''' worker thread is aborted without waiting, then every converter is disposed. Errors from
        ''' disposing the container are swallowed, so base cleanup always runs.
        ''' </summary>
        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If Not blDisposed Then
                'Dispose of unmanaged resources.
            End If

            'Dispose of managed resources.
            Me.Abort()
            Me.DisposeConverters()

            Try
                If Me.services IsNot Nothing Then
                    Me.services.Dispose()
                End If
                Me.services = Nothing
            Catch ex As Exception
            End Try

            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>
        ''' Repeatedly takes the first element instead of using For Each, because the list shrinks
        ''' inside the loop. DisposeConverter logs its own failures, so Remove always runs and the
        ''' loop ends.
        ''' </summary>
        Protected Sub DisposeConverters()
            Try
                SyncLock converterList
                    Dim converter As CvMediaConverter = converterList.FirstOrDefault()
                    While converter IsNot Nothing
                        Me.DisposeConverter(converter)
                        converterList.Remove(converter)
                        converter = converterList.FirstOrDefault()
                    End While
                End SyncLock

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{99EC4025-39B6-49D2-A8A5-ABA68D2FD3B9}")

            End Try
        End Sub

#End Region

#Region "Services"

        ''' <summary>
        ''' Registers a file copier, a temp-file controller and CvHotFix. GetType() returns the
        ''' concrete subclass, so each controller type gets its own temp folder,
        ''' CommonApplicationData\ElvaRia\ElvaRia Online\Service\&lt;full type name&gt;.
        ''' </summary>
        Private Sub InitializeServices(ByVal parentProvider As IServiceProvider)
            Me.services = New ServiceContainer(parentProvider)

            Dim fileCopier As CvFileCopier = New CvFileCopier()
            Me.services.AddService(GetType(CvFileCopier), fileCopier)

            Dim tempFileController As CvTempFileController = New CvTempFileController(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ElvaRia\ElvaRia Online\Service\" & MyBase.GetType().FullName)
            Me.services.AddService(GetType(CvTempFileController), tempFileController)

            Dim hotFix As CvHotFix = New CvHotFix(Me)
            Me.services.AddService(GetType(CvHotFix), hotFix)
        End Sub

#End Region

#Region "Chapter Conversion"

        ''' <summary>
        ''' Loads the package for recordId and sends chapterId to the video or audio path according
        ''' to Package_Type. The result is False for any other package type (the function falls off
        ''' the end), for a missing item, or for a logged exception. An abort sets blStopping and
        ''' propagates.
        ''' </summary>
        Protected Function ConvertChapter(ByVal recordId As Integer, ByVal chapterId As Integer, ByVal location As DataLocations) As Boolean
            Dim chapter As FenviNor.ClkPackage.Chapter = Nothing
            Dim pkg As FenviNor.ClkPackage = Nothing

            Try
                pkg = New FenviNor.ClkPackage()
                Controller.DatabaseAccess.ClkPackageRead.Initialize(pkg, recordId)

                If pkg.Package_Type = FenviNor.ClkPackage.ObjectType.Chapter Then
                    chapter = pkg.Chapters.FirstOrDefault(Function(c As FenviNor.ClkPackage.Chapter) c.ID = chapterId)
                    Return ConvertVideoChapter(recordId, chapter, location)
                ElseIf pkg.Package_Type = FenviNor.ClkPackage.ObjectType.Audio Then
                    Dim objAudio As FenviNor.ClkPackage.Audio = pkg.Audios.FirstOrDefault(Function(c As FenviNor.ClkPackage.Audio) c.ID = chapterId)
                    Return ConvertAudioChapter(recordId, objAudio, location)
                End If

            Catch ex As ThreadAbortException
                blStopping = True
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, String.Format("(Conversion Type: {0}) An error occurred while converting a chapter. Chapter ID: {1}", Me.ConversionType, chapterId), "{BED6E143-D5CE-4cea-ACB6-B7AE5656F629}")
                Return False
            Finally
                ' The package is disposed after the converter has started; the converter keeps
                ' only values copied from it, and the event handlers reload the package when they
                ' need it.
                If pkg IsNot Nothing Then
                    pkg.Dispose()
                    pkg = Nothing
                End If
            End Try
        End Function

        ''' <summary>
        ''' Returns False only when chapter is Nothing. True means the chapter was handled:
        ''' validation failure recorded, existing output reused, or converter started. Exceptions
        ''' from copying, validation or TryToCopyConvertedChapter delete the temp copy and propagate
        ''' to ConvertChapter, which logs them and returns False.
        ''' </summary>
        Private Function ConvertVideoChapter(ByVal recordId As Integer, ByVal chapter As FenviNor.ClkPackage.Chapter, location As DataLocations) As Boolean
            Dim chapterCopyPath As String = Nothing

            If chapter Is Nothing Then
                ServiceLog.RecordMessage(Nothing, String.Format("(Conversion Type: {0}) No video chapter info is found. Record ID: {1}", Me.ConversionType, recordId), "{EA2162BA-D0BC-489F-ADAA-8677C0E2E72E}")
                Return False
            End If

            ServiceLog.RecordMessage(Nothing, String.Format("(Conversion Type: {0}) A video chapter file selected for conversion: {1}.", Me.ConversionType, Controller.DatabaseAccess.ClkPackageRead.GetInfo(chapter)), "{C32FD0A9-AE29-4662-9546-293B6904C7F1}")
            ' The temp file keeps the chapter's extension; the converter reads this copy, and the
            ' converter event handlers delete it in their Finally blocks.
            chapterCopyPath = Me.GetService(Of CvTempFileController)().GetTempFile(chapter.Extension, False)

            Dim alreadyConverted As Boolean = False
            Try
                chapter.CopyTo(chapterCopyPath)

                ' Validation compares the copied file against the chapter's metadata (size and
                ' duration).
                Dim validationStatus As VideoValidationStatus = VideoUtility.ValidateVideo(chapter, chapterCopyPath)
                If validationStatus <> VideoValidationStatus.Normal Then
                    ' For any non-Normal status other than the two handled below, ex2 stays
                    ' Nothing. RecordDvrError then still marks the checksum broken but sends no
                    ' record-state message, because TypeOf Nothing Is InvalidDataException is
                    ' False.
                    Dim ex2 As InvalidDataException = Nothing

                    If validationStatus = VideoValidationStatus.IncorrectFileSize Then
                        ex2 = New InvalidDataException(String.Format("Wrong chapter file size in database. Error: The chapter '{0}' has mismatched file size between physical file and chapter metadata.", chapter.Title))
                    ElseIf validationStatus = VideoValidationStatus.IncorrectDuration Then
                        ex2 = New InvalidDataException(String.Format("Wrong chapter duration in database. Error: The chapter '{0}' has mismatched duration between physical file and chapter metadata.", chapter.Title))
                    End If

                    Me.RecordDvrError(chapter, ex2)
                    FileAccess.CvFileController.DeleteFileIfExists(chapterCopyPath)
                    ' Returns True so the caller treats the broken chapter as handled and does not
                    ' log a conversion error.
                    Return True
                End If

                alreadyConverted = Me.TryToCopyConvertedChapter(chapterCopyPath, chapter)
            Catch ex As Exception
                FileAccess.CvFileController.DeleteFileIfExists(chapterCopyPath)
                Throw
            End Try

            If alreadyConverted Then
                ServiceLog.RecordMessage(Nothing, String.Format("(Conversion Type: {0}) Chapter has already been converted: {1}", Me.ConversionType, Controller.DatabaseAccess.ClkPackageRead.GetInfo(chapter)), "{C2216A67-6D29-48cf-9A1D-D6A410ADDFD9}")
                FileAccess.CvFileController.DeleteFileIfExists(chapterCopyPath)
            Else
                ServiceLog.RecordMessage(Nothing, String.Format("(Conversion Type: {0}) Preparing for conversion: {1}.", Me.ConversionType, Controller.DatabaseAccess.ClkPackageRead.GetInfo(chapter)), "{017E682A-7C59-4602-B179-4EEC752330F2}")

                ' Tag carries the chapter ID that the event handlers read back with CInt;
                ' VideoRecordId lets DisposeFinishedConverters clear the working list;
                ' SourceChapterInfo is the text used in the failure logs.
                Dim converter As CvMediaConverter = New CvMediaConverter(Me)
                converter.SourceFileFilePath = chapterCopyPath
                converter.LocalCacheRootDirPath = Me.libInfo.LocalCacheDataPath
                converter.ChapterChecksum = chapter.Checksum
                converter.Location = location
                converter.SourceChapterInfo = Controller.DatabaseAccess.ClkPackageRead.GetInfo(chapter)
                converter.VideoRecordId = recordId
                converter.Tag = chapter.ID
                converter.MediaType = FenviNor.ClkPackage.ObjectType.Chapter

                ' The converter is listed and its handlers attached before Start, so events raised
                ' during Start reach this controller and disposal can find it.
                SyncLock converterList
                    converterList.Add(converter)
                End SyncLock
                Me.AddConverterEventHandlers(converter)

                Me.SendStartupMessage(chapter)
                Me.AddToWorkingList(recordId)
                converter.Start(Nothing)
            End If

            Return True
        End Function

        ''' <summary>
        ''' Same flow as ConvertVideoChapter for an audio item: ValidateAudio,
        ''' TryToCopyConvertedAudioChapter, and MediaType set to Audio.
        ''' </summary>
        Private Function ConvertAudioChapter(ByVal recordId As Integer, ByVal chapter As FenviNor.ClkPackage.Audio, location As DataLocations) As Boolean
            Dim chapterCopyPath As String = Nothing

            If chapter Is Nothing Then
                ServiceLog.RecordMessage(Nothing, String.Format("(Conversion Type: {0}) No audio chapter info is found. Record ID: {1}", Me.ConversionType, recordId), "{20553D18-02D9-4F4F-AC67-E896389172E5}")
                Return False
            End If

            ServiceLog.RecordMessage(Nothing, String.Format("(Conversion Type: {0}) An audio chapter file selected for conversion: {1}.", Me.ConversionType, Controller.DatabaseAccess.ClkPackageRead.GetInfo(chapter)), "{01A66DBC-266F-4638-AD0D-BCE5F4551534}")
            chapterCopyPath = Me.GetService(Of CvTempFileController)().GetTempFile(chapter.Extension, False)

            Dim alreadyConverted As Boolean = False
            Try
                chapter.CopyTo(chapterCopyPath)

                Dim validationStatus As VideoValidationStatus = VideoUtility.ValidateAudio(chapter, chapterCopyPath)
                If validationStatus <> VideoValidationStatus.Normal Then
                    Dim ex2 As InvalidDataException = Nothing

                    If validationStatus = VideoValidationStatus.IncorrectFileSize Then
                        ex2 = New InvalidDataException(String.Format("Wrong chapter file size in database. Error: The chapter '{0}' has mismatched file size between physical file and chapter metadata.", chapter.Title))
                    ElseIf validationStatus = VideoValidationStatus.IncorrectDuration Then
                        ex2 = New InvalidDataException(String.Format("Wrong chapter duration in database. Error: The chapter '{0}' has mismatched duration between physical file and chapter metadata.", chapter.Title))
                    End If

                    ' As in the video path, a status other than the two handled ones leaves ex2
                    ' Nothing, so the checksum is marked broken without a record-state broadcast.
                    Me.RecordDvrError(chapter, ex2)

                    FileAccess.CvFileController.DeleteFileIfExists(chapterCopyPath)
                    Return True
                End If

                alreadyConverted = Me.TryToCopyConvertedAudioChapter(chapterCopyPath, chapter)
            Catch ex As Exception
                FileAccess.CvFileController.DeleteFileIfExists(chapterCopyPath)
                Throw
            End Try

            If alreadyConverted Then
                ServiceLog.RecordMessage(Nothing, String.Format("(Conversion Type: {0}) The audio chapter has already been converted: {1}", Me.ConversionType, Controller.DatabaseAccess.ClkPackageRead.GetInfo(chapter)), "{C70025B7-3250-4108-8E0D-D547C667376D}")
                FileAccess.CvFileController.DeleteFileIfExists(chapterCopyPath)
            Else
                ServiceLog.RecordMessage(Nothing, String.Format("(Conversion Type: {0}) Preparing for conversion: {1}.", Me.ConversionType, Controller.DatabaseAccess.ClkPackageRead.GetInfo(chapter)), "{0E61008B-FB18-49EC-AF79-D389A076E3A8}")

                Dim converter As CvMediaConverter = New CvMediaConverter(Me)
                converter.SourceFileFilePath = chapterCopyPath
                converter.LocalCacheRootDirPath = Me.libInfo.LocalCacheDataPath
                converter.ChapterChecksum = chapter.Checksum
                converter.Location = location
                converter.SourceChapterInfo = Controller.DatabaseAccess.ClkPackageRead.GetInfo(chapter)
                converter.VideoRecordId = recordId
                converter.Tag = chapter.ID
                converter.MediaType = FenviNor.ClkPackage.ObjectType.Audio

                SyncLock converterList
                    converterList.Add(converter)
                End SyncLock
                Me.AddConverterEventHandlers(converter)

                Me.SendStartupMessage(chapter)
                Me.AddToWorkingList(recordId)
                converter.Start(Nothing)
            End If

            Return True
        End Function

#End Region

#Region "Converter"

        ''' <summary>
        ''' Counts converters that have finished but not yet been removed by
        ''' DisposeFinishedConverters, so call that first for a live count.
        ''' </summary>
        Protected Function GetNumberOfConverters() As Integer
            SyncLock converterList
                Return converterList.Count
            End SyncLock
        End Function

        ''' <summary>
        ''' Any registry value whose text parses as a positive Int32 is used; a DWORD 4 or the
        ''' string "4" gives 4. A missing key or value, "0", "-1" or "abc" gives
        ''' ServiceConstants.MAX_NUM_CONVERTERS, and so does a registry error, which is logged.
        ''' </summary>
        Protected Function GetMaximumNumberofConverters() As Integer
            Try
                Using regHKLM As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Home", False)
                    Dim numOfConverters As Integer = 0

                    If regHKLM IsNot Nothing Then
                        Dim value As Object = regHKLM.GetValue("MaxNumberOfConverters")
                        If (value IsNot Nothing AndAlso Int32.TryParse(value.ToString(), numOfConverters)) AndAlso numOfConverters > 0 Then
                            Return numOfConverters
                        End If
                    End If
                End Using

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{26428EA3-AAE6-41A6-B777-6016A3811758}")
            End Try

            Return ServiceConstants.MAX_NUM_CONVERTERS
        End Function

        ''' <summary>
        ''' Handlers are removed before Abort, so a ProcedureAborted raised by aborting no longer
        ''' reaches Converter_OnProcedureAborted and is not recorded as a conversion failure;
        ''' removal also sets Finished.
        ''' </summary>
        Protected Sub DisposeConverter(ByVal converter As CvMediaConverter)
            Try
                RemoveConverterEventHandlers(converter)
                converter.Abort()
                converter.Dispose()

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{7E76FF3E-2EBC-4E9F-9634-96ADA3A48BA6}")
            End Try
        End Sub

        ''' <summary>
        ''' Finished is set by RemoveConverterEventHandlers, which both completion handlers call in
        ''' Finally, so this sweeps converters that have ended. Each one's record ID leaves the
        ''' working list before the converter is disposed and dropped from converterList.
        ''' </summary>
        Protected Sub DisposeFinishedConverters()
            Try
                SyncLock converterList
                    Dim converter As CvMediaConverter = converterList.FirstOrDefault(Function(ByVal existingConverter As CvMediaConverter) existingConverter.Finished)
                    While converter IsNot Nothing
                        Me.RemoveFromWorkingList(converter.VideoRecordId)
                        Me.DisposeConverter(converter)
                        converterList.Remove(converter)

                        converter = converterList.FirstOrDefault(Function(ByVal existingConverter As CvMediaConverter) existingConverter.Finished)
                    End While
                End SyncLock

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{A915BBF5-7A58-45E3-B4B8-D233A1CA7C6C}")
            End Try
        End Sub

#End Region

#Region "Working List"

        ''' <summary>
        ''' IDs of 0 or less are logged and ignored; an ID already present is not added again, so
        ''' the list behaves as a set.
        ''' </summary>
        Protected Sub AddToWorkingList(ByVal recordId As Integer)
            Try
                If recordId <= 0 Then
                    ServiceLog.RecordMessage(Nothing, String.Format("(Conversion Type: {0}) Failed to add to conversion processing list due to an invalid record ID of {1}.", Me.ConversionType, recordId), "{153482C0-096D-4EB7-BA5F-4B92741B0890}")
                    Return
                End If

                SyncLock workingRecordList
                    If Not workingRecordList.Contains(recordId) Then
                        workingRecordList.Add(recordId)
                    End If
                End SyncLock

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, String.Format("Conversion Type: {0}", Me.ConversionType), "{A98904EC-4D0B-487C-99D8-390B3A0E0357}")
            End Try
        End Sub

        ''' <summary>
        ''' Same guard as AddToWorkingList; removing an ID that is not present does nothing.
        ''' </summary>
        Protected Sub RemoveFromWorkingList(ByVal recordId As Integer)
            Try
                If recordId <= 0 Then
                    ServiceLog.RecordMessage(Nothing, String.Format("(Conversion Type: {0}) Failed to remove a video from conversion processing list due to an invalid video ID of {1}.", Me.ConversionType, recordId), "{4C2C4A2F-7111-4B12-84D1-91859917A4F2}")
                    Return
                End If

                SyncLock workingRecordList
                    If workingRecordList.Contains(recordId) Then
                        workingRecordList.Remove(recordId)
                    End If
                End SyncLock

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, String.Format("Conversion Type: {0}", Me.ConversionType), "{14605750-5195-46DD-B312-2E85B7CAAA30}")
            End Try
        End Sub

#End Region

#Region "Logging"

        ''' <summary>
        ''' Writes the start to both the main and the conversion log, broadcasts the file at
        ''' progress 0 and marks the record "Processing...". The file notification is requested only
        ''' when the record is known and not yet uploaded; a Nothing Record gives no notification.
        ''' </summary>
        Private Sub SendStartupMessage(ByVal chapter As FenviNor.ClkPackage.Chapter)
            Try
                If chapter Is Nothing Then Return

                ServiceLog.RecordMessage(Nothing, String.Format("Starting video conversion({0}): {1}", Me.ConversionType, Controller.DatabaseAccess.ClkPackageRead.GetInfo(chapter)), "{98A52FFF-00D1-4E45-8AAD-AD14F96F3F21}")
                FenviNor.Log.LoggerManager(Of ConversionLogger).RecordMessage(Nothing, String.Format("Starting video conversion({0}): {1}", Me.ConversionType, Controller.DatabaseAccess.ClkPackageRead.GetInfo(chapter)), "{90F2A1E5-E15C-4BB2-9721-833D6658B1A4}")
                Dim processMessage As String = Nothing

                processMessage = String.Format("Conversion started for {0}", Me.ConversionType)
                FileStateBroadcaster.SendFileState(chapter.ID, 0.0, processMessage)

                Dim withFileNotification As Boolean = False
                If chapter.Record IsNot Nothing AndAlso Not chapter.Record.Uploaded Then
                    withFileNotification = True
                End If
                RecordStateBroadcaster.SendRecordState(chapter.RecordID, "Processing...", withFileNotification)

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, String.Format("Conversion Type: {0}", Me.ConversionType), "{638F9E2A-BCAC-421F-9C83-1A030EFBE09A}")
            End Try
        End Sub

        ''' <summary>
        ''' Audio twin of the video overload, with the same broadcasts and notification rule.
        ''' </summary>
        Private Sub SendStartupMessage(ByVal chapter As FenviNor.ClkPackage.Audio)
            Try
                If chapter Is Nothing Then Return

                ServiceLog.RecordMessage(Nothing, String.Format("Starting audio conversion({0}): {1}", Me.ConversionType, Controller.DatabaseAccess.ClkPackageRead.GetInfo(chapter)), "{A6D04750-7E90-4045-854D-08F38A04D6EE}")
                FenviNor.Log.LoggerManager(Of ConversionLogger).RecordMessage(Nothing, String.Format("Starting audio conversion({0}): {1}", Me.ConversionType, Controller.DatabaseAccess.ClkPackageRead.GetInfo(chapter)), "{9ED43833-4269-4A93-87BD-E45347CC3CE5}")

                Dim processMessage As String = Nothing

                processMessage = String.Format("Conversion started for {0}", Me.ConversionType)
                FileStateBroadcaster.SendFileState(chapter.ID, 0.0, processMessage)

                Dim withFileNotification As Boolean = False
                If chapter.Record IsNot Nothing AndAlso Not chapter.Record.Uploaded Then
                    withFileNotification = True
                End If
                RecordStateBroadcaster.SendRecordState(chapter.RecordID, "Processing...", withFileNotification)

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, String.Format("Conversion Type: {0}", Me.ConversionType), "{5162B0F6-7C08-430E-9BDA-CCC29EA05B08}")
            End Try
        End Sub

        ''' <summary>
        ''' A null exception and a ThreadAbortException both log only the message, so aborts appear
        ''' without exception detail; any other exception is logged with it.
        ''' </summary>
        Private Sub RecordErrorToMainLog(ByVal chapterMetadataInfo As String, ByVal exCnv As Exception)
            Dim errMsg As String = Nothing
            Try
                errMsg = String.Format("Conversion({0}) was stopped. File: {1}", Me.ConversionType, chapterMetadataInfo)

                If exCnv Is Nothing Then
                    ServiceLog.RecordMessage(Nothing, errMsg, "{1B420E45-CD23-4a89-B7FD-D000843FB8EC}")

                ElseIf TypeOf exCnv Is ThreadAbortException Then
                    ServiceLog.RecordMessage(Nothing, errMsg, "{86992BCF-CB9B-460c-AFB4-60774BC98E3C}")

                Else
                    ServiceLog.RecordMessage(exCnv, errMsg, "{46C2F4E1-8C54-4beb-BB99-0B013A0DF460}")

                End If

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{D5DAA475-35D5-4e69-9781-F00E25763B6E}")
            End Try
        End Sub

        ''' <summary>
        ''' Builds CRLF-separated lines: "Conversion(X) was aborted.", then the chapter info, then
        ''' exCnv.ToString() when an exception is given.
        ''' </summary>
        Private Sub RecordErrorToConversionLog(ByVal chapterMetadataInfo As String, ByVal exCnv As Exception)
            Dim errMsg As String = Nothing
            Try
                errMsg = String.Format("Conversion({0}) was aborted.", Me.ConversionType)

                If exCnv Is Nothing Then
                    errMsg = String.Format("{0}{1}{2}", errMsg, vbCrLf, chapterMetadataInfo)

                Else
                    errMsg = String.Format("{0}{1}{2}{1}{3}", errMsg, vbCrLf, chapterMetadataInfo, exCnv.ToString())

                End If

                FenviNor.Log.LoggerManager(Of ConversionLogger).RecordMessage(Nothing, errMsg, "{9C107393-87E4-48D7-A9D1-92A0107C8A1B}")

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{5CB7B328-B627-4b4d-B1BF-43829B04DE3C}")
            End Try
        End Sub

#End Region

#Region "Conversion Error Handling"

        ''' <summary>
        ''' Records the conversion error in the database and marks the checksum broken in
        ''' BrokenDataManager and brokenFileList, so FileChecksumStatusValid rejects the same
        ''' content later. If BrokenDataManager is not available, the resulting exception is logged
        ''' after the database write and the checksum is not added to the list.
        ''' </summary>
        Private Sub RecordDvrError(ByVal chapter As FenviNor.ClkPackage.Chapter, ByVal exCnv As Exception)
            Try
                If chapter Is Nothing Then Return
                ClkPackageWrite.RecordConversionError(chapter)

                Dim brokenDataMgr As BrokenDataManager = Me.GetService(Of BrokenDataManager)()
                brokenDataMgr.SetDataStatus(chapter.Checksum, True)
                SyncLock brokenFileList
                    If Not brokenFileList.Contains(chapter.Checksum) Then
                        brokenFileList.Add(chapter.Checksum)
                    End If
                End SyncLock

                ' Only InvalidDataException, as built by the validation step, pushes its message
                ' to the record state with notification.
                If TypeOf exCnv Is InvalidDataException Then
                    RecordStateBroadcaster.SendRecordState(chapter.RecordID, exCnv.Message, True)
                End If

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "An error occurred while saving DVR error status to database.", "{7F8BFC5E-5B2D-4f35-8339-CFE41ECA4E19}")
            End Try
        End Sub

        ''' <summary>
        ''' Audio overload of RecordDvrError with identical steps.
        ''' </summary>
        Private Sub RecordDvrError(ByVal chapter As FenviNor.ClkPackage.Audio, ByVal exCnv As Exception)
            Try
                If chapter Is Nothing Then Return
                ClkPackageWrite.RecordConversionError(chapter)

                Dim brokenDataMgr As BrokenDataManager = Me.GetService(Of BrokenDataManager)()
                brokenDataMgr.SetDataStatus(chapter.Checksum, True)
                SyncLock brokenFileList
                    If Not brokenFileList.Contains(chapter.Checksum) Then
                        brokenFileList.Add(chapter.Checksum)
                    End If
                End SyncLock

                If TypeOf exCnv Is InvalidDataException Then
                    RecordStateBroadcaster.SendRecordState(chapter.RecordID, exCnv.Message, True)
                End If

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "An error occurred while saving DVR error status to database.", "{95998EBE-C693-427B-8D3C-D5556952CE94}")
            End Try
        End Sub

#End Region

#Region "Converter Event Handlers"

        ''' <summary>
        ''' Handles a converter failure. A disposed converter, a record ID of 0 or less, or a Tag of
        ''' 0 or less returns early, but Finally still calls RemoveFromProcessingQueue, detaches
        ''' handlers and deletes the temp copy. Otherwise the package is reloaded, because
        ''' ConvertChapter already disposed its copy. The failure is logged twice, marked broken,
        ''' broadcast as file, record and error state, and persisted as a ProcessError.
        ''' </summary>
        Protected Overridable Sub Converter_OnProcedureAborted(ByVal sender As Object, ByVal e As EventArgs)
            Dim recordId As Integer = 0
            Dim chapterId As Integer = 0

            Dim originalEx As Exception = Nothing
            Dim converter As CvMediaConverter = Nothing
            Dim pkg As FenviNor.ClkPackage = Nothing

            Try
                converter = DirectCast(sender, CvMediaConverter)
                If converter.Disposed Then Return

                recordId = converter.VideoRecordId
                If recordId <= 0 Then Return

                chapterId = CInt(converter.Tag)
                If chapterId <= 0 Then Return

                pkg = New FenviNor.ClkPackage()
                Controller.DatabaseAccess.ClkPackageRead.Initialize(pkg, recordId)

                ' Only CvEventArgs carries the failure exception; other event args leave
                ' originalEx Nothing, which selects the plain "Conversion failed." message and a
                ' ProcessError without StackTrace.
                If e IsNot Nothing AndAlso TypeOf e Is CvEventArgs Then
                    originalEx = CType(e, CvEventArgs).Exception
                End If

                'Error should be reported to main log file and conversion log file.
                Me.RecordErrorToMainLog(converter.SourceChapterInfo, originalEx)
                Me.RecordErrorToConversionLog(converter.SourceChapterInfo, originalEx)

                If pkg.Package_Type = FenviNor.ClkPackage.ObjectType.Chapter Then
                    Dim chapter As FenviNor.ClkPackage.Chapter = pkg.Chapters.FirstOrDefault(Function(c As FenviNor.ClkPackage.Chapter) c.ID = chapterId)
                    RecordDvrError(chapter, originalEx)
                ElseIf pkg.Package_Type = FenviNor.ClkPackage.ObjectType.Audio Then
                    Dim audio As FenviNor.ClkPackage.Audio = pkg.Audios.FirstOrDefault(Function(c As FenviNor.ClkPackage.Audio) c.ID = chapterId)
                    RecordDvrError(audio, originalEx)
                End If

                ' Reports the progress the converter had reached when it failed.
                FileStateBroadcaster.SendFileState(chapterId, converter.Progress, "Conversion Failed")

                Dim withNotification As Boolean = False
                If Not pkg.Uploaded Then
                    withNotification = True
                End If

                RecordStateBroadcaster.SendRecordState(recordId, "Conversion failed", withNotification)
                ' Returns Nothing for a null exception or an unrecognized type; the fallback below
                ' then uses the exception message or the plain text.
                Dim errorMessage As String = Me.GetDvrErrorMessage(converter.SourceFileFilePath, originalEx)

                If String.IsNullOrEmpty(errorMessage) Then
                    If originalEx IsNot Nothing Then
                        errorMessage = String.Format("Conversion failed. {0}", originalEx.Message)
                    Else
                        errorMessage = "Conversion failed."
                    End If
                End If

                Dim processError As ProcessError = Nothing
                If originalEx Is Nothing Then
                    processError = New ProcessError() With {.ID = chapterId, _
                                                            .Identifier = converter.ChapterChecksum, _
                                                            .LogFilePath = converter.LogFilePath, _
                                                            .Message = errorMessage, _
                                                            .Object = IIf(pkg.Package_Type = FenviNor.ClkPackage.ObjectType.Chapter, ProcessError.ErrorObject.Chapter, ProcessError.ErrorObject.Audio), _
                                                            .UpdateTime = DateTime.Now()}
                Else
                    processError = New ProcessError() With {.ID = chapterId, _
                                                            .Identifier = converter.ChapterChecksum, _
                                                            .LogFilePath = converter.LogFilePath, _
                                                            .Message = errorMessage, _
                                                            .Object = IIf(pkg.Package_Type = FenviNor.ClkPackage.ObjectType.Chapter, ProcessError.ErrorObject.Chapter, ProcessError.ErrorObject.Audio), _
                                                            .StackTrace = originalEx.StackTrace, _
                                                            .UpdateTime = DateTime.Now()}
                End If

                ErrorStateBroadcaster.SendErrorMessage(processError)
                ProcessErrorStateWriter.Write(processError)

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{85E8B913-437C-4525-A4BD-19FE3939BDDE}")
            Finally
                ' Runs on every exit, including the early returns above, so the temp copy is
                ' always deleted and Finished is set (unless the converter was already disposed).
                Me.RemoveFromProcessingQueue(recordId)
                If converter IsNot Nothing Then
                    Me.RemoveConverterEventHandlers(converter)
                    FileAccess.CvFileController.DeleteFileIfExists(converter.SourceFileFilePath)
                End If

                If pkg IsNot Nothing Then
                    pkg.Dispose()

                End If
            End Try
        End Sub

        ''' <summary>
        ''' Logs completion and sends the final progress. Finally detaches handlers, which sets
        ''' Finished for DisposeFinishedConverters, and deletes the temp source copy. The
        ''' working-list entry is removed later by that sweep, not here.
        ''' </summary>
        Protected Overridable Sub Converter_OnProcedureFinished(ByVal sender As Object, ByVal e As EventArgs)
            Dim converter As CvMediaConverter = Nothing
            Dim chapterId As Integer = 0

            Try
                converter = DirectCast(sender, CvMediaConverter)
                If converter.Disposed Then Return

                chapterId = CInt(converter.Tag)
                If chapterId <= 0 Then Return

                ServiceLog.RecordMessage(Nothing, String.Format("Finished online conversion for file, {0}.", converter.SourceChapterInfo), "{5AB80B2E-B362-44b9-946A-8F8857EF8FA5}")
                FenviNor.Log.LoggerManager(Of ConversionLogger).RecordMessage(Nothing, String.Format("Conversion completed. {0}", converter.SourceChapterInfo), "{9E1C2CF2-2EFE-49eb-88C5-4B24B699F949}")
                FileStateBroadcaster.SendFileState(chapterId, converter.Progress, String.Format("Converted for {0}", Me.ConversionType))

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{AC8F1527-DECF-49ba-AC19-3A0ED097ACF2}")
            Finally
                If converter IsNot Nothing Then
                    Me.RemoveConverterEventHandlers(converter)
                    FileAccess.CvFileController.DeleteFileIfExists(converter.SourceFileFilePath)
                End If
            End Try
        End Sub

        ''' <summary>
        ''' Tag is converted back to the chapter ID so the progress is broadcast against that file.
        ''' </summary>
        Protected Overridable Sub Converter_OnConversionProgressed(ByVal sender As Object, ByVal e As EventArgs)
            Dim converter As CvMediaConverter = Nothing

            Try
                converter = DirectCast(sender, CvMediaConverter)
                FileStateBroadcaster.SendFileState(CInt(converter.Tag), converter.Progress, String.Format("Converting for {0}", Me.ConversionType))

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, "Error occurred while updating the conversion progress.", "{337192D8-D18D-4079-99D4-6480547E8476}")
            End Try
        End Sub

        ''' <summary>
        ''' Pairs with RemoveConverterEventHandlers, which must remove the same three delegates.
        ''' </summary>
        Private Sub AddConverterEventHandlers(ByVal converter As CvMediaConverter)
            Try
                If converter IsNot Nothing Then
                    AddHandler converter.ConversionProgressed, AddressOf Converter_OnConversionProgressed
                    AddHandler converter.ProcedureAborted, AddressOf Converter_OnProcedureAborted
                    AddHandler converter.ProcedureFinished, AddressOf Converter_OnProcedureFinished
                End If

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, String.Format("Conversion Type: {0}", Me.ConversionType), "{94ABA7D9-EAEA-4FEB-8B3B-21C37C0B2CA3}")
            End Try
        End Sub

        ''' <summary>
        ''' Skipped for a disposed converter, so Finished is then not set by this call. Setting
        ''' Finished here is what marks the converter for DisposeFinishedConverters.
        ''' </summary>
        Private Sub RemoveConverterEventHandlers(ByVal converter As CvMediaConverter)
            Try
                If converter IsNot Nothing AndAlso Not converter.Disposed Then
                    RemoveHandler converter.ConversionProgressed, AddressOf Converter_OnConversionProgressed
                    RemoveHandler converter.ProcedureAborted, AddressOf Converter_OnProcedureAborted
                    RemoveHandler converter.ProcedureFinished, AddressOf Converter_OnProcedureFinished
                    converter.Finished = True
                End If

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, String.Format("Conversion Type: {0}", Me.ConversionType), "{7F28E917-9701-4fb3-973C-5CBEE4FF9567}")
            End Try
        End Sub

#End Region

#Region "Helpers"

        ''' <summary>
        ''' Maps known exception types to user-facing text, and returns Nothing for a null exception
        ''' or any other type. For RecorderException, the message is lowercased once and tested
        ''' branch by branch, so "setrange" wins over the others. Example: "Failed to connect output
        ''' pin of AVI Splitter" contains "output", "pin" and "avi splitter" and gives the
        ''' audio-stream message.
        ''' </summary>
        Private Function GetDvrErrorMessage(ByVal originalChapterFilePath As String, ByVal orgEx As Exception) As String
            If orgEx Is Nothing Then
                Return Nothing
            End If

            Dim errorMessage As String = Nothing
            If TypeOf orgEx Is MissingComponentException Then
                Dim mcEx As MissingComponentException = CType(orgEx, MissingComponentException)
                errorMessage = String.Format("Missing Component: {0}. Please install the missing component/codec.", mcEx.MissingComponent)

            ElseIf TypeOf orgEx Is UnsupportedSourceException Then
                Dim usEx As UnsupportedSourceException = CType(orgEx, UnsupportedSourceException)
                ' The extension is taken from the temp copy's path with its dots trimmed; "a.wmv"
                ' gives "wmv".
                errorMessage = String.Format("Conversion failed. File format {0} is not supported. {1}", Path.GetExtension(originalChapterFilePath).Trim("."c), usEx.Message)

            ElseIf TypeOf orgEx Is RecorderException Then
                Dim rcdrEx As RecorderException = CType(orgEx, RecorderException)

                Dim recErrorMessage As String = String.Empty
                If Not String.IsNullOrEmpty(rcdrEx.Message) Then
                    recErrorMessage = rcdrEx.Message.ToLower()
                End If

                If recErrorMessage.Contains("setrange") Then
                    errorMessage = String.Format("Conversion failed. The duration of this video is not available or it is too short. {0}", rcdrEx.Message)

                ElseIf rcdrEx.HResult = -2147220985 OrElse (recErrorMessage.Contains("source") AndAlso recErrorMessage.Contains("avi splitter")) Then
                    errorMessage = String.Format("Conversion failed. This video doesn't have a valid audio stream. {0}", rcdrEx.Message)

                ElseIf rcdrEx.HResult = -2147467259 OrElse (recErrorMessage.Contains("output") AndAlso recErrorMessage.Contains("pin") AndAlso recErrorMessage.Contains("avi splitter")) Then
                    errorMessage = String.Format("Conversion failed. This video doesn't have a valid audio stream. {0}", rcdrEx.Message)

                ElseIf rcdrEx.HResult = -2147467262 OrElse recErrorMessage.Contains("ifilesinkfilter interface") Then
                    errorMessage = String.Format("Conversion failed. This video doesn't have a compatible video stream. {0}", rcdrEx.Message)

                End If

                ' A RecorderException that matched no branch still gets a message built from its
                ' own text.
                If String.IsNullOrEmpty(errorMessage) Then
                    errorMessage = String.Format("Conversion failed.{0}", rcdrEx.Message)
                End If

            ElseIf TypeOf orgEx Is AlroTiaError Or TypeOf orgEx Is ApplicationException Then
                errorMessage = orgEx.Message

            End If

            Return errorMessage
        End Function

#End Region

        ''' <summary>
        ''' The checksum must parse as a Guid (32 hex digits, with or without hyphens and braces),
        ''' because the cache stores data under that Guid. Otherwise, or if the cache service is
        ''' missing, the exception is logged and nothing is archived. The file is streamed read-only
        ''' into the cache for the given location.
        ''' </summary>
        Protected Sub ArchiveFile(ByVal filePath As String, ByVal checksum As String, ByVal location As DataLocations)
            Try
                Dim uid As Guid = New Guid(checksum)
                Dim cache As ICacheDataManager = Me.GetService(Of ICacheDataManager)()

                Using fsSrc As FileStream = FileUtil.GetReadOnlyFileStream(filePath)
                    Dim fileLen As Long = fsSrc.Length
                    cache.SaveCacheData(fsSrc, fileLen, uid, location)
                End Using

            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ServiceLog.RecordMessage(ex, Nothing, "{CB8853D0-B992-4E7F-81EA-BBB7907BA547}")
            End Try
        End Sub


#Region " Temporary File Functions "
        ''' <summary>
        ''' Empties the temp folder this controller type was given in InitializeServices.
        ''' </summary>
        Protected Sub DeleteTemporaryFiles()
            Me.GetService(Of CvTempFileController)().ClearTempFiles()
        End Sub
#End Region

#Region "Error State Handling"

        ''' <summary>
        ''' Shares an existing error state for the same content with this chapter. If one already
        ''' has chapterId, its ID is returned. Otherwise the latest state is cloned for this chapter
        ''' at progress 0, broadcast, serialized and appended to the cached list, and the source
        ''' state's ID is returned. Example: states for chapters 12 and 15, called with 20, clones
        ''' 15 and returns 15; called again with 20, it returns 20. Returns 0 when no state exists.
        ''' </summary>
        Protected Function TryCopyErrorStateWithSameIdentifier(ByVal chapterId As Integer, ByVal chapterChecksum As String) As Integer
            Dim errorStates As List(Of ProcessError) = Me.GetErrorStateByIdentifier(chapterChecksum)
            If errorStates IsNot Nothing AndAlso errorStates.Count > 0 Then

                Dim chapterErrState As ProcessError = errorStates.FirstOrDefault(Function(s As ProcessError) s.ID = chapterId)
                If chapterErrState IsNot Nothing Then
                    Return chapterErrState.ID

                Else
                    ' The last element counts as the latest: after a fresh load it is the last
                    ' matching file in enumeration order, and afterwards any clone appended below.
                    Dim latestErrState As ProcessError = errorStates(errorStates.Count - 1)
                    Dim newErrState As ProcessError = New ProcessError() With {.ID = chapterId, _
                                                        .Identifier = latestErrState.Identifier, _
                                                        .LogFilePath = latestErrState.LogFilePath, _
                                                        .Message = latestErrState.Message, _
                                                        .Object = latestErrState.Object, _
                                                        .Progress = 0, _
                                                        .StackTrace = latestErrState.StackTrace, _
                                                        .UpdateTime = DateTime.Now()}

                    ErrorStateBroadcaster.SendErrorMessage(newErrState)
                    Dim errSerializer As StateSerializer(Of ProcessError) = New ProcessErrorStateSerializer()
                    errSerializer.SerializeState(newErrState)
                    ' errorStates is the instance cached in errorStateList, so this Add also
                    ' updates the cache.
                    errorStates.Add(newErrState)

                    Return latestErrState.ID
                End If
            End If

            Return 0
        End Function

        ''' <summary>
        ''' Checksum checks run before physical checks; every rejecting path records its cause in
        ''' the database before returning False.
        ''' </summary>
        Protected Function FileStatusValid(ByVal chapter As FenviNor.ClkPackage.Chapter) As Boolean
            If Not Me.FileChecksumStatusValid(chapter) Then
                Return False
            End If

            If Not Me.PhysicalFileStatusValid(chapter) Then
                Return False
            End If

            Return True
        End Function

        Protected Function FileStatusValid(ByVal chapter As FenviNor.ClkPackage.Audio) As Boolean
            If Not Me.FileChecksumStatusValid(chapter) Then
                Return False
            End If

            If Not Me.PhysicalFileStatusValid(chapter) Then
                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' For the "cache" conversion type, a Deleted bit in the FileStatus flags rejects the
        ''' chapter. A blank or missing path, or an empty file, is rejected for every type, each
        ''' with a specific error plus the generic conversion error.
        ''' </summary>
        Protected Function PhysicalFileStatusValid(ByVal chapter As FenviNor.ClkPackage.Chapter) As Boolean
            If String.Compare(Me.ConversionType, "cache", True) = 0 AndAlso (chapter.FileStatus And FenviNor.ClkPackage.AttachedFile.eFileStatus.Deleted) > 0 Then
                ServiceLog.RecordMessage(Nothing, String.Format("(File validation for Cache conversion) Chapter file is not available for conversion as it has been deleted: {0}. File status: {1}", Controller.DatabaseAccess.ClkPackageRead.GetInfo(chapter), chapter.FileStatus), "{3D21B711-B569-4F8C-AC4E-E4F08029ECCF}")
                ClkPackageWrite.RecordConversionError(chapter)

                Return False
            End If

            If String.IsNullOrWhiteSpace(chapter.Path) OrElse Not IO.File.Exists(chapter.Path) Then
                ClkPackageWrite.RecordFileNotFoundError(chapter)
                ClkPackageWrite.RecordConversionError(chapter)

                Return False
            End If

            Dim fileInfo As FileInfo = New FileInfo(chapter.Path)
            If fileInfo.Length <= 0 Then
                ClkPackageWrite.RecordFileLengthZeroError(chapter)
                ClkPackageWrite.RecordConversionError(chapter)

                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' The audio variant has no deleted-status check and tests the path with IsNullOrEmpty; a
        ''' whitespace path still fails, because File.Exists returns False for it.
        ''' </summary>
        Protected Function PhysicalFileStatusValid(ByVal chapter As FenviNor.ClkPackage.Audio) As Boolean
            If String.IsNullOrEmpty(chapter.Path) OrElse Not IO.File.Exists(chapter.Path) Then
                ClkPackageWrite.RecordFileNotFoundError(chapter)
                ClkPackageWrite.RecordConversionError(chapter)

                Return False
            End If

            Dim fileInfo As FileInfo = New FileInfo(chapter.Path)
            If fileInfo.Length <= 0 Then
                ClkPackageWrite.RecordFileLengthZeroError(chapter)
                ClkPackageWrite.RecordConversionError(chapter)

                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' An empty checksum always fails. When the file itself passes PhysicalFileStatusValid, a
        ''' "database entry not updated" error is also written; when it fails, that call has already
        ''' recorded the physical error. A known broken checksum fails and has its error state
        ''' shared with this chapter.
        ''' </summary>
        Protected Function FileChecksumStatusValid(ByVal chapter As FenviNor.ClkPackage.Chapter) As Boolean
            If String.IsNullOrEmpty(chapter.Checksum) Then
                If Me.PhysicalFileStatusValid(chapter) Then
                    ClkPackageWrite.RecordDatabaseEntryNotUpdatedError(chapter)
                End If

                Return False
            End If

            Dim isKnownBroken As Boolean
            SyncLock brokenFileList
                isKnownBroken = brokenFileList.Contains(chapter.Checksum)
            End SyncLock
            If isKnownBroken Then
                Me.TryCopyErrorStateWithSameIdentifier(chapter.ID, chapter.Checksum)
                ClkPackageWrite.RecordConversionError(chapter)

                Return False
            End If

            Dim brokenDataMgr As BrokenDataManager = Me.GetService(Of BrokenDataManager)()
            ' A checksum that BrokenDataManager reports as broken is copied into brokenFileList,
            ' so later checks are answered from the list without calling the manager.
            If brokenDataMgr IsNot Nothing AndAlso brokenDataMgr.IsDataBroken(chapter.Checksum) Then
                SyncLock brokenFileList
                    brokenFileList.Add(chapter.Checksum)
                End SyncLock
                brokenDataMgr.SetDataStatus(chapter.Checksum, True)

                Me.TryCopyErrorStateWithSameIdentifier(chapter.ID, chapter.Checksum)
                ClkPackageWrite.RecordConversionError(chapter)

                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Audio twin of the chapter checksum check, with the same order of checks and the same
        ''' error recording.
        ''' </summary>
        Protected Function FileChecksumStatusValid(ByVal chapter As FenviNor.ClkPackage.Audio) As Boolean
            If String.IsNullOrEmpty(chapter.Checksum) Then
                If Me.PhysicalFileStatusValid(chapter) Then
                    ClkPackageWrite.RecordDatabaseEntryNotUpdatedError(chapter)
                End If

                Return False
            End If

            Dim isKnownBroken As Boolean
            SyncLock brokenFileList
                isKnownBroken = brokenFileList.Contains(chapter.Checksum)
            End SyncLock
            If isKnownBroken Then
                Me.TryCopyErrorStateWithSameIdentifier(chapter.ID, chapter.Checksum)
                ClkPackageWrite.RecordConversionError(chapter)

                Return False
            End If

            Dim brokenDataMgr As BrokenDataManager = Me.GetService(Of BrokenDataManager)()

            If brokenDataMgr IsNot Nothing AndAlso brokenDataMgr.IsDataBroken(chapter.Checksum) Then
                SyncLock brokenFileList
                    brokenFileList.Add(chapter.Checksum)
                End SyncLock
                brokenDataMgr.SetDataStatus(chapter.Checksum, True)

                Me.TryCopyErrorStateWithSameIdentifier(chapter.ID, chapter.Checksum)
                ClkPackageWrite.RecordConversionError(chapter)

                Return False
            End If

            Return True
        End Function

        ''' <summary>
        ''' Returns the cached list when present. Otherwise it scans the error-state storage folder
        ''' and returns Nothing for an empty identifier, a missing folder or no match. An empty
        ''' result is not cached, so the next call scans the folder again.
        ''' </summary>
        Private Function GetErrorStateByIdentifier(ByVal identifier As String) As List(Of ProcessError)
            If String.IsNullOrEmpty(identifier) Then
                Return Nothing
            End If

            If Me.errorStateList.ContainsKey(identifier) Then
                Return Me.errorStateList(identifier)
            End If

            Dim errStateStorageDirPath As String = ElvaRia.Upload.Components.IPC.ServiceIPC.StateSerializer(Of ProcessError).StorageDirPath
            Dim errStates As New List(Of ProcessError)

            If Not String.IsNullOrEmpty(errStateStorageDirPath) AndAlso IO.Directory.Exists(errStateStorageDirPath) Then
                ' The pattern is unanchored and "." matches any character, so any name containing
                ' digits followed by one character and "xml" qualifies: "42.xml", "error_42.xml"
                ' and "42.xml.bak" all match.
                Dim filePattern As String = "[\d]+.xml"
                Dim regexp As Regex = New Regex(filePattern)

                Dim dirInfo As DirectoryInfo = New DirectoryInfo(errStateStorageDirPath)
                Dim queryErrStateFiles = From errStateFileInfo As FileInfo In dirInfo.GetFiles() Where regexp.IsMatch(errStateFileInfo.Name)

                Dim queryList = From errStateFileInfo In queryErrStateFiles
                                Select errStateFileInfo

                Dim errDeserializer As ProcessErrorStateSerializer = New ProcessErrorStateSerializer()
                For Each errStateFileInfo In queryList
                    Try
                        Dim errorState As ProcessError = errDeserializer.DeserializeState(errStateFileInfo.FullName)
                        ' Keeps only states whose Object is Chapter and whose Identifier equals
                        ' the checksum in a case-sensitive comparison, so audio error states are
                        ' never returned here.
                        If errorState IsNot Nothing AndAlso errorState.Object = ProcessError.ErrorObject.Chapter AndAlso Not String.IsNullOrEmpty(errorState.Identifier) AndAlso String.Compare(errorState.Identifier, identifier) = 0 Then
                            errStates.Add(errorState)
                        End If

                    Catch ex As Exception

                    End Try
                Next
            End If

            If errStates.Count > 0 Then
                Me.errorStateList.Add(identifier, errStates)
                Return errStates
            End If

            Return Nothing
        End Function

#End Region
    End Class

End Namespace
