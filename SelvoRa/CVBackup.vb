' Backs up a library's database and media files to a configured target folder, copying only files
' that are missing there or differ in length. BeginBackup takes a machine-wide named mutex.
' BackupLibraryData then rotates and copies the database, builds per-category file lists from that
' copy and from the local cache folders, checks free disk space, and copies each list while
' reporting counts and a percentage through the progress displayer. DisplayBackupJobDetails runs
' the same list building without copying. Lists, totals, error text and configuration are instance
' fields reset by InitializeAttributes, so each run starts from zero and runs on one instance must
' not overlap.
Imports System.Threading
Imports System.Security.AccessControl
Imports System.Data.OleDb
Imports System.IO
Imports FenviNor
Imports FenviNor.Log


Public Class CVBackup

#Region "Process Events"
    ''' <summary>
    ''' Raised through OnProcedureAborted when a run stops early: mutex timeout, database copy
    ''' failure, too little disk space or an unhandled exception. On the database failure path e is
    ''' a CvBackupEventArgs carrying ErrorMessage; on the other paths it is EventArgs.Empty.
    ''' </summary>
    Public Event ProcedureAborted(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Raised when a run reaches its end: after all lists are copied in BackupLibraryData, or after
    ''' list building in DisplayBackupJobDetails even if that building logged an error.
    ''' </summary>
    Public Event ProcedureFinished(ByVal sender As Object, ByVal e As EventArgs)
    ''' <summary>
    ''' Raised at the start of both DisplayBackupJobDetails and BeginBackup, before the mutex is
    ''' requested, so a listener can see Started followed directly by Aborted when another process
    ''' holds the mutex.
    ''' </summary>
    Public Event ProcedureStarted(ByVal sender As Object, ByVal e As EventArgs)
#End Region

#Region " Global Mutex "

    '''---------------------------------------------------------------------------------------
    ''' <summary>    Global Mutex id (reference to backup process). </summary>                             
    ''' <remarks>    Requires having FullControl permision for the mutex.
    ''' Format for name is
    ''' Global\{GUID} for objects visible for all sesion under the same identity 
    ''' This can be only ANSI text
    ''' </remarks>                                                                  

    Private Const GLOBAL_MUTEX_ID As String = "Global\{F9A6DAC9-5AB1-447F-92C0-05C6CF54E910}"
    ''' <summary>
    ''' Milliseconds to wait for the mutex, both when probing in IsBackupInOtherProcess and when
    ''' starting a backup; after this the caller treats the mutex as held elsewhere.
    ''' </summary>
    Private Const ACQUIRE_MUTEX_TIMEOUT As Integer = 5000

    '''---------------------------------------------------------------------------------------
    ''' <summary> Gets flag telling if backup is running on the other process. </summary>     
    ''' <returns> <c>true</c> if it is in other prcess </returns>                                                                  
    Public Shared Function IsBackupInOtherProcess() As Boolean
        ' The probe tries to take the mutex and gives it back at once. acquired stays False on
        ' timeout, on an abandoned mutex and on any failure opening it, so each of those cases is
        ' reported as a backup running elsewhere.
        Dim acquired As Boolean = False
        Try
            ' GetGlobalMutex opens the existing named mutex or creates it; Using disposes only
            ' this handle, and the named mutex lives on while any other process still holds a
            ' handle to it.
            Using backupMutex As Mutex = GetGlobalMutex()
                Try
                    '5 second timeout on wait for mutex
                    acquired = backupMutex.WaitOne(ACQUIRE_MUTEX_TIMEOUT, False)
                Catch acEx As AbandonedMutexException
                    ' An abandoned wait hands ownership to this thread even though WaitOne threw,
                    ' so the mutex is released here; acquired stays False, which keeps the Finally
                    ' block from releasing it a second time.
                    backupMutex.ReleaseMutex()
                    LoggerManager(Of CvLogger).RecordMessage( _
                       acEx, _
                      Nothing, _
                      "{CBFE79D1-7E97-43EA-8691-0CB640749784}")
                Finally
                    ' The mutex is released straight after probing so the check does not block a
                    ' later BeginBackup. Here it is released only when WaitOne returned True, because
                    ' releasing a mutex this thread does not own throws.
                    If acquired Then backupMutex.ReleaseMutex()
                End Try
            End Using
        Catch ex As Exception
            ' Failures opening or securing the mutex end up here and leave acquired False.
            LoggerManager(Of CvLogger).RecordMessage( _
               ex, _
              Nothing, _
              "{AE0253F2-35E2-482A-A7B6-309FDFA44173}")
        End Try

        ' True means the mutex could not be taken within the timeout or the probe failed; a free
        ' mutex yields False.
        Return Not acquired

    End Function
    '''---------------------------------------------------------------------------------------
    ''' <summary>    Creates access rule for global mutex. </summary>                             
    Private Shared Function GetGlobalMutex() As Mutex

        ' initiallyOwned is False, so the handle is opened or created without ownership and
        ' callers must still call WaitOne before they hold it.
        Dim globalMutex As New Mutex(False, GLOBAL_MUTEX_ID)

        'Adding to the access rule only permissions to the world
        Dim accessRule As New MutexAccessRule _
        (New System.Security.Principal.SecurityIdentifier( _
        System.Security.Principal.WellKnownSidType.WorldSid, Nothing), _
        MutexRights.FullControl, System.Security.AccessControl.AccessControlType.Allow)

        'Creates security for mutex access
        Dim mutexSecurity As New MutexSecurity()
        ' The rule grants FullControl to the world SID so that processes under other accounts and
        ' sessions can open and wait on the same Global mutex.
        mutexSecurity.AddAccessRule(accessRule)
        ' Applying the access list can fail when the current process did not create the mutex and
        ' lacks rights to change its security.
        Try
            globalMutex.SetAccessControl(mutexSecurity)
        Catch ex As PlatformNotSupportedException
            ' Mutex security exists on Windows only; elsewhere the mutex stays as created.
        Catch
            ' On any other failure the handle is closed before rethrowing, because the caller
            ' never receives it and so its Using block cannot dispose it.
            globalMutex.Close()
            Throw
        End Try

        ' The caller owns the returned handle and must dispose it, as both callers do with Using.
        Return globalMutex

    End Function


#End Region

#Region "Declarations and Variables"

    ''' <summary>
    ''' Matches the integer setters of the progress displayer so CopyFiles can report the count
    ''' processed within one section; passing Nothing skips that report.
    ''' </summary>
    Private Delegate Sub SetIntegerValueDelegate(ByVal number As Integer)

    ''' <summary>
    ''' Path of the live library database, copied to the target as CVDB.mdb by CopyDatabase.
    ''' </summary>
    Private databasePath As String
    ''' <summary>
    ''' Root folder of library media; each database-built list holds names relative to one of its
    ''' subfolders such as Files, Audio or Resources.
    ''' </summary>
    Private dataPath As String
    ''' <summary>
    ''' Root for the Cache\Home folders; the constructor falls back to dataPath when the server
    ''' reports no cache path.
    ''' </summary>
    Private _localCachePath As String = Nothing

    ''' <summary>
    ''' Running count of cover images found in the source, shared by the video and audio list
    ''' builders, unlike the chapter counters, which are local to each builder.
    ''' </summary>
    Private totalCoverFiles As Integer
    ''' <summary>
    ''' Running count of resource files found in the source across all four database list builders.
    ''' </summary>
    Private totalResourceFiles As Integer

    ''' <summary>
    ''' Denominator for UpdateTotals, filled by GetTotalFiles from database row counts; UpdateTotals
    ''' does nothing while it is zero.
    ''' </summary>
    Private totalFilesInLibrary As Integer

    ''' <summary>
    ''' Bytes needed by the queued files, summed from source lengths. The database copy is not
    ''' included because it is made before the check. The value is passed as a byte total to
    ''' SetSpaceRequiredInGB and compared in bytes by CheckDiskSpace.
    ''' </summary>
    Private totaldiskspace As Long
    ''' <summary>
    ''' Each list holds file names, relative to its section folder, that are missing from the target
    ''' or differ in length from the target copy; CopyFiles copies them in list order.
    ''' </summary>
    Private chapterFilesForBackUp As New List(Of String)
    Private audioFilesForBackUp As New List(Of String)
    Private imageFilesForBackUp As New List(Of String)
    Private loFilesForBackUp As New List(Of String)
    Private resourceFilesForBackUp As New List(Of String)
    Private coverImageFilesForBackUp As New List(Of String)
    Private subtitleFilesForBackUp As New List(Of String)
    ''' <summary>
    ''' The three cache lists are filled by scanning folders rather than from the database, and only
    ''' the media list has counters on the displayer.
    ''' </summary>
    Private cacheHomeCoverImageFilesForBackup As New List(Of String)
    Private cacheHomeMediaFilesForBackup As New List(Of String)
    Private cacheHomeThumbnailFilesForBackup As New List(Of String)

    ''' <summary>
    ''' Exceptions gathered from database and file copy failures; a non-empty list makes
    ''' TryToLogErrorMessage write a failure entry, after which it is cleared.
    ''' </summary>
    Private copyerr As New List(Of Exception)

    ''' <summary>
    ''' Replaced by a fresh instance in InitializeAttributes, so LoadConfiguration must be called
    ''' after that before TargetDirPath or LastCompleteTime are used.
    ''' </summary>
    Private config As CvBackupConfiguration

    Private _ErrorMessage As String

    Private _ProgressDisplayer As IBackupProgressDisplayer

#End Region

#Region "Properties"

    ''' <summary>
    ''' Set by CopyDatabase and CheckDiskSpace when a run stops; cleared by InitializeAttributes and
    ''' after TryToLogErrorMessage has written it.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            Return _ErrorMessage
        End Get
        Set(ByVal value As String)
            _ErrorMessage = value
        End Set

    End Property

    ''' <summary>
    ''' Receives all status text, counts and percentages. Every method calls it without a null
    ''' check, so it must not be set to Nothing.
    ''' </summary>
    Public Property ProgressDisplayer() As IBackupProgressDisplayer
        Get
            Return _ProgressDisplayer
        End Get
        Set(ByVal value As IBackupProgressDisplayer)
            _ProgressDisplayer = value
        End Set
    End Property

#End Region

#Region "Constructors"
    Public Sub New()

        ' Set first so that every displayer call has a target even if the caller never assigns its
        ' own displayer.
        ProgressDisplayer = New BackupProgressDisplayerTrivial()

        ' The server object is used only to read the three paths and is disposed right after.
        Using cvnet As New CvNetEx
            databasePath = cvnet.GetLibraryServerDatabasePath
            dataPath = cvnet.GetLibraryServerDataPath
            _localCachePath = cvnet.GetLibraryServerLocalCachePath()
            ' An empty or missing cache path makes the Cache\Home folders be looked for under the
            ' data folder instead.
            If String.IsNullOrEmpty(_localCachePath) Then
                _localCachePath = dataPath
            End If
        End Using

        ' This instance is replaced again by InitializeAttributes at the start of every run.
        config = New CvBackupConfiguration
    End Sub

#End Region

#Region "Internal Methods"

    Private Sub InitializeAttributes()

        ' Resets every counter, list and message of the previous run and pushes zeros to the
        ' displayer, so totals from one run do not add onto the next. Lists are replaced with new
        ' instances rather than cleared.
        totalFilesInLibrary = 0

        ProgressDisplayer.SetTotalNumberOfAudioChapters(0)
        ProgressDisplayer.SetNumberOfAudioChaptersProcessed(0)
        audioFilesForBackUp = New List(Of String)
        ' Each to-back-up count is read from the new empty list, so it is zero here.
        ProgressDisplayer.SetNumberOfAudioChaptersToBackup(audioFilesForBackUp.Count)


        totalCoverFiles = 0
        ProgressDisplayer.SetTotalNumberOfCoverImages(totalCoverFiles)
        ProgressDisplayer.SetNumberOfCoverImagesProcessed(0)
        coverImageFilesForBackUp = New List(Of String)
        ProgressDisplayer.SetNumberOfCoverImagesToBackup(coverImageFilesForBackUp.Count)

        ProgressDisplayer.SetTotalNumberOfImageCollectionFiles(0)
        ProgressDisplayer.SetNumberOfImageCollectionFilesProcessed(0)
        imageFilesForBackUp = New List(Of String)
        ProgressDisplayer.SetNumberOfImageCollectionFilesToBackup(imageFilesForBackUp.Count)

        ProgressDisplayer.SetTotalNumberOfLearningObjects(0)
        ProgressDisplayer.SetNumberOfLearningObjectsProcessed(0)
        loFilesForBackUp = New List(Of String)
        ProgressDisplayer.SetNumberOfLearningObjectsToBackup(loFilesForBackUp.Count)

        totalResourceFiles = 0
        ProgressDisplayer.SetTotalNumberOfResourceFiles(totalResourceFiles)
        ProgressDisplayer.SetNumberOfResourceFilesProcessed(0)
        resourceFilesForBackUp = New List(Of String)
        ProgressDisplayer.SetNumberOfResourceFilesToBackup(resourceFilesForBackUp.Count)

        ProgressDisplayer.SetTotalNumberOfSubtitleFiles(0)
        ProgressDisplayer.SetNumberOfSubtitleFilesProcessed(0)
        subtitleFilesForBackUp = New List(Of String)
        ProgressDisplayer.SetNumberOfSubtitleFilesToBackup(subtitleFilesForBackUp.Count)

        ProgressDisplayer.SetTotalNumberOfVideoChapters(0)
        ProgressDisplayer.SetNumberOfVideoChaptersProcessed(0)
        chapterFilesForBackUp = New List(Of String)
        ProgressDisplayer.SetNumberOfVideoChaptersToBackup(chapterFilesForBackUp.Count)

        ' The cache cover image and thumbnail lists have no displayer counters, so only the shared
        ' local cache totals are reset for the cache.
        cacheHomeCoverImageFilesForBackup = New List(Of String)
        ProgressDisplayer.SetTotalNumberOfLocalCacheFiles(0)
        ProgressDisplayer.SetNumberOfLocalCacheFilesProcessed(0)
        cacheHomeMediaFilesForBackup = New List(Of String)
        ProgressDisplayer.SetNumberOfLocalCacheChaptersToBackup(cacheHomeMediaFilesForBackup.Count)
        cacheHomeThumbnailFilesForBackup = New List(Of String)

        totaldiskspace = 0
        ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)

        ' Cleared in place, unlike the file lists, which are replaced.
        copyerr.Clear()
        ErrorMessage = String.Empty

        ' Discards any configuration loaded earlier; both callers follow this call with
        ' LoadConfiguration.
        config = New CvBackupConfiguration
    End Sub

    Public Sub DisplayBackupJobDetails()
        ' Builds the same file lists and counts as a backup but copies nothing, so the displayer
        ' shows how many files and bytes a backup would copy to the current target. It does not
        ' take the mutex.
        Try
            OnProcedureStarted(EventArgs.Empty)
            ProgressDisplayer.SetProgress(0)
            InitializeAttributes()
            ' Must come after InitializeAttributes, which replaced config with an unloaded
            ' instance.
            config.LoadConfiguration()

            ProgressDisplayer.SetStatusText("Verifying data ...")
            ' GetTotalFiles counts rows in the CVDB.mdb already at the target, while the lists
            ' below are read from the live database at databasePath. Any exception from it reaches
            ' the outer Catch and aborts the run.
            totalFilesInLibrary = GetTotalFiles()
            ProgressDisplayer.SetStatusText("Verifying database ...")

            Dim db As New Database(databasePath)

            ' Errors while listing are only logged here, so ProcedureFinished is still raised with
            ' whatever lists were built up to that point.
            Try
                ' One connection is shared by the four list builders and is closed before the
                ' folder-based cache scan, which needs none.
                Using cn As OleDbConnection = db.GetConnection()
                    ProgressDisplayer.SetStatusText("Verifying video file backup ...")
                    PrepareVideoBackupList(cn)
                    ProgressDisplayer.SetStatusText("Verifying audio file backup ...")
                    PrepareAudioBackupList(cn)
                    ProgressDisplayer.SetStatusText("Verifying image collection file backup ...")
                    PrepareImageBackupList(cn)
                    ProgressDisplayer.SetStatusText("Verifying learning object backup ...")
                    PrepareLOBackupList(cn)

                    ' Resets the percentage that UpdateTotals raised while listing.
                    ProgressDisplayer.SetProgress(0)

                End Using
                ProgressDisplayer.SetStatusText("Verifying local cache backup ...")

                PrepareCacheBackupList()
            Catch ex As Exception
                LoggerManager(Of CvLogger).RecordMessage( _
                        ex, _
                        Nothing, _
                        "{59860562-ECAD-4E1B-90A9-CA912AABE4D9}")

            End Try

            ProgressDisplayer.SetStatusText(String.Empty)
            OnProcedureFinished(EventArgs.Empty)
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage( _
                ex, _
                Nothing, _
                "{34942EB6-C82E-43FB-BF68-3C949EF61E40}")
            ' Only errors outside the inner Try, such as a failing configuration load or file
            ' count, lead here.
            OnProcedureAborted(EventArgs.Empty)
        End Try
    End Sub

#End Region

#Region "Backup Process"

    Public Sub BeginBackup()

        ' Runs a full backup only while holding the machine-wide mutex, so another process waiting
        ' on the same mutex does not copy at the same time. All outcomes are reported through the
        ' events rather than thrown to the caller.
        Try

            OnProcedureStarted(EventArgs.Empty)

            Using backupMutex As Mutex = GetGlobalMutex()
                ' Tracks ownership so the Finally block releases only a mutex this thread holds.
                Dim acquired As Boolean = False
                Try
                    Try
                        '5 second timeout on wait for mutex
                        acquired = backupMutex.WaitOne(ACQUIRE_MUTEX_TIMEOUT, False)
                        ' After the timeout the run stops; Exit Sub still runs the Finally block,
                        ' which does nothing because acquired is False.
                        If Not acquired Then

                            LoggerManager(Of CvLogger).RecordMessage( _
                                     Nothing, _
                                     "Backup process is performing by other process.", _
                                    "{C850724F-76A1-4975-A7D3-68E7E01971A2}")
                            OnProcedureAborted(EventArgs.Empty)
                            Exit Sub
                        End If

                    Catch acEx As AbandonedMutexException
                        ' WaitOne grants ownership even when it throws for an abandoned mutex, so
                        ' the run continues and the Finally block must release it.
                        acquired = True
                        LoggerManager(Of CvLogger).RecordMessage( _
                                   acEx, _
                                  "Global mutex for backup process is abandoned. Backup continues.", _
                                  "{CBFE79D1-7E97-43EA-8691-0CB640749784}")
                    End Try

                    ' Runs while the mutex is held; its own early exits raise ProcedureAborted
                    ' themselves and return normally.
                    BackupLibraryData()

                Catch ex As Exception
                    LoggerManager(Of CvLogger).RecordMessage( _
                          ex, _
                          Nothing, _
                          "{C6602567-03EC-474F-9D99-CD098E509DAF}")

                    ' Exceptions from BackupLibraryData, such as the missing target folder
                    ' reported by PrepareDirectories, are logged and reported as an abort; the
                    ' mutex is still released below.
                    OnProcedureAborted(EventArgs.Empty)
                Finally
                    ' Releasing in Finally frees the mutex on every path after it was taken,
                    ' including exceptions.
                    If acquired Then backupMutex.ReleaseMutex()
                End Try

            End Using    'Support for backupMutex


        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage( _
                  ex, _
                  Nothing, _
                  "{A1A54E10-A8B8-4AC5-8305-60E30DB02999}")

            ' Reached when the mutex itself cannot be opened or secured.
            OnProcedureAborted(EventArgs.Empty)
        End Try

    End Sub

    Private Sub BackupLibraryData()

        Dim sourceDB As Database = Nothing


        ' Steps run in a fixed order: reset, load configuration, copy the database, count, create
        ' folders, list, check space, copy, record completion. Each later step reads the target
        ' folder from config and the lists built before it.
        InitializeAttributes()
        ProgressDisplayer.SetProgress(0)

        LoggerManager(Of CvLogger).RecordMessage( _
                  Nothing, _
                  "Backup process started.", _
                 "{B7332204-3D62-407F-BB11-835CE71529DD}")



        ' Loads the target path and other settings into the fresh instance created by
        ' InitializeAttributes.
        config.LoadConfiguration()


        ProgressDisplayer.SetStatusText("Copying database ...")

        ' The database is copied first; if that fails, nothing is listed or copied.
        If Not CopyDatabase() Then

            If Not String.IsNullOrEmpty(ErrorMessage) Then
                LoggerManager(Of CvLogger).RecordMessage( _
                       Nothing, _
                       ErrorMessage, _
                       "{3416D672-BF90-48C2-9E5C-0EF35E71B09C}")

            End If

            ProgressDisplayer.SetProgress(0)
            ProgressDisplayer.SetStatusText(String.Empty)
            ' Carries ErrorMessage to listeners; TryToLogErrorMessage then writes it together with
            ' copyerr and clears both.
            OnProcedureAborted(New CvBackupEventArgs(ErrorMessage))
            Me.TryToLogErrorMessage()

            Exit Sub
        End If

        ' Counted from the CVDB.mdb just copied to the target, so it reflects the live database as
        ' it was at the copy.
        totalFilesInLibrary = GetTotalFiles()

        ' Throws if the target folder is gone; BeginBackup catches that and aborts.
        PrepareDirectories()

        LoggerManager(Of CvLogger).RecordMessage( _
                      Nothing, _
                      "Preparing backup file list ...", _
                     "{E02A6CDD-17E4-406D-B078-5A620386DF5F}")
        ProgressDisplayer.SetStatusText("Preparing backup file list ...")


        ' Lists are read from the fresh copy at the target rather than the live database, so rows
        ' added after the copy are not listed in this run.
        sourceDB = New Database(config.TargetDirPath & "\CVDB.mdb")

        ' The connection to the target copy is closed before the disk check and copy phase start.
        Using cn As OleDbConnection = sourceDB.GetConnection()
            ProgressDisplayer.SetStatusText("Preparing video backup file list ...")
            PrepareVideoBackupList(cn)
            ProgressDisplayer.SetStatusText("Preparing audio backup file list ...")
            PrepareAudioBackupList(cn)
            ProgressDisplayer.SetStatusText("Preparing image collection backup file list ...")
            PrepareImageBackupList(cn)
            ProgressDisplayer.SetStatusText("Preparing learning object backup file list ...")
            PrepareLOBackupList(cn)
            ProgressDisplayer.SetStatusText("Preparing local cache backup file list ...")
            PrepareCacheBackupList()

        End Using

        ' Listing raised the percentage through UpdateTotals; it is set to 100 before the copy
        ' phase resets it to 0.
        ProgressDisplayer.SetProgress(100)

        ' Uses the byte total of all queued files; if the free space cannot be read the check
        ' passes and copying goes ahead.
        If Not CheckDiskSpace() Then
            LoggerManager(Of CvLogger).RecordMessage( _
                Nothing, _
                ErrorMessage, _
                "{E16F6116-580D-4493-844F-346425F31B7F}")

            ProgressDisplayer.SetProgress(0)
            ProgressDisplayer.SetStatusText(String.Empty)
            ' Unlike the database failure path, no registry entry is written here; the message
            ' only goes to the log.
            OnProcedureAborted(EventArgs.Empty)
            Exit Sub
        End If

        ' Passed ByRef to every CopyFiles call so the percentage runs once from 0 to 100 across
        ' all sections.
        Dim currentProgress As Integer = 0
        ' Sum of all ten lists, used as the shared denominator in CopyFiles. For example, 120
        ' video, 30 audio and 50 other files give 200, so finishing the video section shows 60
        ' percent.
        Dim totalLibraryFilesToBackup As Integer = 0

        totalLibraryFilesToBackup = totalLibraryFilesToBackup + chapterFilesForBackUp.Count
        totalLibraryFilesToBackup = totalLibraryFilesToBackup + audioFilesForBackUp.Count
        totalLibraryFilesToBackup = totalLibraryFilesToBackup + imageFilesForBackUp.Count
        totalLibraryFilesToBackup = totalLibraryFilesToBackup + loFilesForBackUp.Count
        totalLibraryFilesToBackup = totalLibraryFilesToBackup + resourceFilesForBackUp.Count
        totalLibraryFilesToBackup = totalLibraryFilesToBackup + coverImageFilesForBackUp.Count
        totalLibraryFilesToBackup = totalLibraryFilesToBackup + subtitleFilesForBackUp.Count
        totalLibraryFilesToBackup = totalLibraryFilesToBackup + cacheHomeCoverImageFilesForBackup.Count
        totalLibraryFilesToBackup = totalLibraryFilesToBackup + cacheHomeMediaFilesForBackup.Count
        totalLibraryFilesToBackup = totalLibraryFilesToBackup + cacheHomeThumbnailFilesForBackup.Count

        ProgressDisplayer.SetStatusText("Copying data ...")
        ProgressDisplayer.SetProgress(0)

        LoggerManager(Of CvLogger).RecordMessage( _
                      Nothing, _
                      "Copying video files...", _
                     "{27644CC2-164E-4F3F-A544-525594783EC3}")
        ProgressDisplayer.SetStatusText("Copying video files...")
        ' The section folders here must match those created by PrepareDirectories and checked by
        ' the list builders. AddressOf binds to the displayer assigned now, so replacing
        ' ProgressDisplayer during the copy does not redirect these counts.
        CopyFiles(dataPath, chapterFilesForBackUp, totalLibraryFilesToBackup, "Files\", currentProgress, AddressOf ProgressDisplayer.SetNumberOfVideoChaptersProcessed)

        LoggerManager(Of CvLogger).RecordMessage( _
                      Nothing, _
                      "Copying audio files...", _
                     "{EBB3D585-8CCE-471A-926B-688ADFA249CD}")
        ProgressDisplayer.SetStatusText("Copying audio files...")
        CopyFiles(dataPath, audioFilesForBackUp, totalLibraryFilesToBackup, "Audio\", currentProgress, AddressOf ProgressDisplayer.SetNumberOfAudioChaptersProcessed)

        LoggerManager(Of CvLogger).RecordMessage( _
                     Nothing, _
                      "Copying image collections...", _
                     "{AD3D125D-3A7F-4256-B3CF-371A2DD2730E}")
        ProgressDisplayer.SetStatusText("Copying image collections...")
        CopyFiles(dataPath, imageFilesForBackUp, totalLibraryFilesToBackup, "Images\", currentProgress, AddressOf ProgressDisplayer.SetNumberOfImageCollectionFilesProcessed)

        LoggerManager(Of CvLogger).RecordMessage( _
                     Nothing, _
                       "Copying learning objects...", _
                     "{82912C97-6BB9-4778-B7F2-712DAC1FC227}")
        ProgressDisplayer.SetStatusText("Copying learning objects...")
        CopyFiles(dataPath, loFilesForBackUp, totalLibraryFilesToBackup, "LearningObjects\", currentProgress, AddressOf ProgressDisplayer.SetNumberOfLearningObjectsProcessed)

        LoggerManager(Of CvLogger).RecordMessage( _
                      Nothing, _
                      "Copying resource files...", _
                     "{0D41FB51-B06A-4B61-9813-5D60DC1826F7}")
        ProgressDisplayer.SetStatusText("Copying resource files...")
        CopyFiles(dataPath, resourceFilesForBackUp, totalLibraryFilesToBackup, "Resources\", currentProgress, AddressOf ProgressDisplayer.SetNumberOfResourceFilesProcessed)

        LoggerManager(Of CvLogger).RecordMessage( _
                      Nothing, _
                     "Copying cover images...", _
                    "{42D9AB87-40DB-4C08-B71F-EF07EA3E03A4}")
        ProgressDisplayer.SetStatusText("Copying cover images...")
        CopyFiles(dataPath, coverImageFilesForBackUp, totalLibraryFilesToBackup, "CoverImages\", currentProgress, AddressOf ProgressDisplayer.SetNumberOfCoverImagesProcessed)

        LoggerManager(Of CvLogger).RecordMessage( _
                      Nothing, _
                     "Copying subtitle files...", _
                    "{3012BA85-6014-458D-BA5F-1CE0EC19730D}")
        ProgressDisplayer.SetStatusText("Copying subtitle files...")

        CopyFiles(dataPath, subtitleFilesForBackUp, totalLibraryFilesToBackup, "Subtitles\", currentProgress, AddressOf ProgressDisplayer.SetNumberOfSubtitleFilesProcessed)

        LoggerManager(Of CvLogger).RecordMessage( _
                     Nothing, _
                     "Copying local cache files...", _
                    "{5E7D2227-E010-4F1F-AFEE-7A5F88718206}")

        ProgressDisplayer.SetStatusText("Copying local cache files...")

        ' Cache sections are read from _localCachePath instead of dataPath. Cover images and
        ' thumbnails pass Nothing because the displayer has no counters for them.
        CopyFiles(_localCachePath, cacheHomeCoverImageFilesForBackup, totalLibraryFilesToBackup, "Cache\Home\CoverImages\", currentProgress, Nothing)

        CopyFiles(_localCachePath, cacheHomeMediaFilesForBackup, totalLibraryFilesToBackup, "Cache\Home\Media\", currentProgress, AddressOf ProgressDisplayer.SetNumberOfLocalCacheFilesProcessed)

        CopyFiles(_localCachePath, cacheHomeThumbnailFilesForBackup, totalLibraryFilesToBackup, "Cache\Home\Thumbnails\", currentProgress, Nothing)

        ' Writes one failure entry if any copy failed; individual copy errors do not stop the run
        ' or prevent ProcedureFinished.
        TryToLogErrorMessage()

        ' Stored and saved even when some files failed to copy.
        config.LastCompleteTime = Now
        config.SaveConfiguration()
        ProgressDisplayer.SetProgress(100)

        ProgressDisplayer.SetStatusText("Backup is now complete")

        LoggerManager(Of CvLogger).RecordMessage( _
                     Nothing, _
                     "Backup Complete", _
                    "{61BDCC56-B004-47A6-B9D2-E15839941900}")

        OnProcedureFinished(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' To add the ErrorMessage into the System Registry which is for an unexpected termination of Backup Process.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TryToLogErrorMessage()
        ' Writes a failure text to the BackupFailed registry value when there is an error message
        ' or at least one collected exception, then clears both so a second call in the same run
        ' writes nothing.
        Try
            If Not String.IsNullOrEmpty(ErrorMessage) OrElse copyerr.Count > 0 Then
                Dim emailMessage As String = String.Empty
                ' The text opens with today's date and two line breaks, then the error message,
                ' which is empty when only file copies failed.
                emailMessage = String.Format("Scheduled backup ({0}) encountered error :{1}{1}{2}", _
                                             DateTime.Today.ToString(), _
                                             ControlChars.NewLine, _
                                             ErrorMessage)
                ' Individual exceptions are not written; the text points to the log file path
                ' instead.
                If copyerr.Count > 0 Then
                    emailMessage += String.Format("{0}{0}Details in log file {1}", _
                                                  ControlChars.NewLine, _
                                                  LoggerManager(Of CvLogger).Logger.LogFilePath)
                End If

                ' CreateSubKey opens the key or creates it. Writing under LocalMachine normally
                ' needs administrative rights, and a refusal lands in the general Catch and is
                ' only logged.
                Using objReg As Microsoft.Win32.RegistryKey = _
                    Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\\ElvaRia\\ElvaRia Library")
                    objReg.SetValue("BackupFailed", emailMessage)
                End Using
                ' Cleared only after the write succeeds, so a failed write leaves both for a later
                ' call.
                ErrorMessage = String.Empty
                copyerr.Clear()
            End If
        Catch tex As ThreadAbortException
            ' A ThreadAbortException is raised again automatically at the end of this block, so
            ' printing it does not stop the abort.
            Console.WriteLine(tex.ToString)
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage( _
               ex, _
              Nothing, _
              "{29ADB75D-0571-4F99-A468-742353C5F700}")
        End Try
    End Sub


    Private Function CheckDiskSpace() As Boolean

        ' Compares the queued byte total with the free space on the target drive and returns False
        ' with a user message when it does not fit. Any failure reading the free space, including
        ' a target path shorter than two characters, returns True, so the backup goes ahead
        ' unchecked.
        Try

            ' The drive is taken as the first two characters of the target path, so D:\Backup
            ' gives D:. For a UNC path these two characters are not a drive letter.
            Dim mgmt As New System.Management.ManagementObject("win32_logicaldisk.deviceid=""" & config.TargetDirPath.Substring(0, 2) & """")
            mgmt.Get()

            ' FreeSpace is read as text and converted to a byte count.
            Dim availSpace As Long = CLng(mgmt("FreeSpace").ToString())
            If totaldiskspace > availSpace Then
                ' Sizes are shown in whole megabytes by integer division, so 5,368,709,120 bytes
                ' become 5120 MB.
                ErrorMessage = String.Format("There is not enough space to back up ElvaRia data " & _
                                             "(free space: {0} MB; required space: {1} MB).{2}{2}" & _
                                             "Please ensure that you have enough space available on the selected disk or choose another location for your backup.", _
                                             availSpace \ 1024 \ 1024, _
                                             totaldiskspace \ 1024 \ 1024, _
                                             ControlChars.NewLine)
                Return False
            End If
        Catch tex As ThreadAbortException
            Console.WriteLine(tex.ToString)
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage( _
               ex, _
              Nothing, _
              "{D3119492-E03B-4B64-9C15-6F3FF3FDE5FC}")
        End Try

        Return True


    End Function

    Private Function CopyDatabase() As Boolean
        ' Copies the live database to CVDB.mdb in the target and keeps up to ten earlier copies as
        ' CVDB0.mdb to CVDB9.mdb. Returns False, with ErrorMessage set and an exception added to
        ' copyerr, when the source or target is missing or any file step throws.
        Try
            If File.Exists(databasePath) Then

                ' The database is the first thing written to the target, so a missing target
                ' folder is caught here; PrepareDirectories never creates the target folder
                ' itself.
                If Not Directory.Exists(config.TargetDirPath) Then
                    copyerr.Add(New DirectoryNotFoundException( _
                       String.Format("The backup path ""{0}"" could not be found.", config.TargetDirPath)))

                    ErrorMessage = String.Format( _
                       "The backup path ""{0}"" could not be found. " & _
                        "Please ensure that the path is correct and try again. " & _
                        "If it is a mapped drive path, please use the full UNC path instead.", _
                        config.TargetDirPath)

                    Return False

                Else
                    ' With an existing CVDB.mdb, the previous copy is kept before the new one is
                    ' written.
                    If File.Exists(config.TargetDirPath & "\CVDB.mdb") Then
                        Dim dbiter As Integer = 0
                        Dim datetimeprev As DateTime
                        Dim dbprevindex As Integer
                        ' Looks for the first free slot from 0 to 9 while remembering the oldest
                        ' slot seen. If CVDB0 and CVDB1 exist but CVDB2 does not, the current
                        ' CVDB.mdb is renamed to CVDB2.mdb and the loop ends with dbiter at 2.
                        While dbiter < 10
                            If Not File.Exists(config.TargetDirPath & "\CVDB" & dbiter & ".mdb") Then
                                'does not exist rename
                                File.Move(config.TargetDirPath & "\CVDB.mdb", config.TargetDirPath & "\CVDB" & dbiter & ".mdb")
                                'copy the new file
                                File.Copy(databasePath, config.TargetDirPath & "\CVDB.mdb", True)
                                ' File.Copy on Windows keeps the source's last write time, so it
                                ' is set to now; the rotation below picks the slot to replace by
                                ' this time.
                                File.SetLastWriteTime(config.TargetDirPath & "\CVDB.mdb", DateTime.Now)
                                Exit While
                            Else
                                ' file exists lets do these
                                Dim fl As New FileInfo(config.TargetDirPath & "\CVDB" & dbiter & ".mdb")
                                ' datetimeprev starts at its default value, so the first existing
                                ' slot seeds it while dbprevindex stays at its default of 0; later
                                ' slots replace both only when older.
                                If datetimeprev = Nothing Then
                                    datetimeprev = fl.LastWriteTime
                                ElseIf datetimeprev > fl.LastWriteTime Then
                                    datetimeprev = fl.LastWriteTime
                                    dbprevindex = dbiter
                                End If
                                dbiter += 1
                            End If

                        End While
                        ' dbiter reaches 10 only when all ten slots exist. Example: if CVDB3.mdb
                        ' has the earliest write time, the current CVDB.mdb is copied over
                        ' CVDB3.mdb and the live database is then copied to CVDB.mdb.
                        If dbiter = 10 Then ' we identified which is the oldest db file 
                            ' Normal attributes clear any read-only flag, since File.Copy cannot
                            ' overwrite a read-only destination.
                            File.SetAttributes(config.TargetDirPath & "\CVDB" & dbprevindex & ".mdb", FileAttributes.Normal)
                            File.SetAttributes(config.TargetDirPath & "\CVDB.mdb", FileAttributes.Normal)
                            File.Copy(config.TargetDirPath & "\CVDB.mdb", config.TargetDirPath & "\CVDB" & dbprevindex & ".mdb", True)
                            File.Copy(databasePath, config.TargetDirPath & "\CVDB.mdb", True)
                            File.SetLastWriteTime(config.TargetDirPath & "\CVDB.mdb", DateTime.Now)
                        End If
                    Else
                        ' First backup to this target, so no rotation is needed.
                        File.Copy(databasePath, config.TargetDirPath & "\CVDB.mdb", True)
                        File.SetLastWriteTime(config.TargetDirPath & "\CVDB.mdb", DateTime.Now)
                    End If

                End If

            Else

                ' A missing live database stops the run before any folder is created.
                ErrorMessage = "ElvaRia database could not be found at the following location:" _
                    & ControlChars.NewLine _
                    & ControlChars.NewLine _
                    & databasePath

                copyerr.Add(New FileNotFoundException( _
                            String.Format("Cannot find database file {0}", databasePath)))


                Return False

            End If
            Return True
        Catch ex As Exception
            ' Any I/O failure above, including one part way through the rotation, ends here with
            ' the exception text in ErrorMessage.
            ErrorMessage = String.Format("Cannot backup database {0}. Details: {1}", databasePath, ex.Message)
            copyerr.Add(ex)

            LoggerManager(Of CvLogger).RecordMessage( _
                 ex, _
                Nothing, _
                "{03B7023F-E63C-412C-BE43-5D341F1BAFAE}")
            Return False
        End Try
    End Function

    Private Sub PrepareDirectories()

        ' Creates each section folder that CopyFiles writes into, including the three Cache\Home
        ' folders; existing folders are left as they are.
        If Directory.Exists(config.TargetDirPath) Then
            If Not Directory.Exists(config.TargetDirPath & "\Files\") Then
                Directory.CreateDirectory(config.TargetDirPath & "\Files\")
            End If

            If Not Directory.Exists(config.TargetDirPath & "\Audio\") Then
                Directory.CreateDirectory(config.TargetDirPath & "\Audio\")
            End If

            If Not Directory.Exists(config.TargetDirPath & "\Images\") Then
                Directory.CreateDirectory(config.TargetDirPath & "\Images\")
            End If

            If Not Directory.Exists(config.TargetDirPath & "\LearningObjects\") Then
                Directory.CreateDirectory(config.TargetDirPath & "\LearningObjects\")
            End If

            If Not Directory.Exists(config.TargetDirPath & "\Resources\") Then
                Directory.CreateDirectory(config.TargetDirPath & "\Resources\")
            End If

            If Not Directory.Exists(config.TargetDirPath & "\CoverImages\") Then
                Directory.CreateDirectory(config.TargetDirPath & "\CoverImages\")
            End If

            If Not Directory.Exists(config.TargetDirPath & "\Subtitles\") Then
                Directory.CreateDirectory(config.TargetDirPath & "\Subtitles\")
            End If

            If Not Directory.Exists(config.TargetDirPath & "\Cache\") Then
                Directory.CreateDirectory(config.TargetDirPath & "\Cache\")
            End If

            If Not Directory.Exists(config.TargetDirPath & "\Cache\Home\") Then
                Directory.CreateDirectory(config.TargetDirPath & "\Cache\Home\")
            End If

            If Not Directory.Exists(config.TargetDirPath & "\Cache\Home\CoverImages\") Then
                Directory.CreateDirectory(config.TargetDirPath & "\Cache\Home\CoverImages\")
            End If

            If Not Directory.Exists(config.TargetDirPath & "\Cache\Home\Media\") Then
                Directory.CreateDirectory(config.TargetDirPath & "\Cache\Home\Media\")
            End If

            If Not Directory.Exists(config.TargetDirPath & "\Cache\Home\Thumbnails\") Then
                Directory.CreateDirectory(config.TargetDirPath & "\Cache\Home\Thumbnails\")
            End If

        Else
            ' Thrown rather than returned, so BeginBackup's handler aborts the run.
            Throw New DirectoryNotFoundException(String.Format("Cannot find target directory {0}", config.TargetDirPath))
        End If

    End Sub

    Private Function GetTotalFiles() As Integer

        ProgressDisplayer.SetStatusText("Calculating total number of library files ...")

        ' Adds seven row counts from the CVDB.mdb in the target folder. For example, 40 chapters,
        ' 10 audio chapters, 0 image files, 5 learning object files, 3 resources, 12 rows with a
        ' cover file and 8 subtitled chapters give 78.
        Dim iTotalVideoChapters As Integer = 0
        Dim dbLibrary As Database
        dbLibrary = New Database(config.TargetDirPath & "\CVDB.mdb")
        ' Queries for the video chapters, audio chapters, image files,
        ' learning object files, resources, cover images and subtitles
        Dim strQueries(6) As String
        strQueries(0) = "SELECT COUNT(ID) FROM CV_VideoChapters;"
        strQueries(1) = "SELECT COUNT(ID) FROM CV_AudioChapters;"
        strQueries(2) = "SELECT COUNT(ID) FROM CV_ImageFiles;"
        strQueries(3) = "SELECT COUNT(ID) FROM CV_LearningObjectFiles;"
        strQueries(4) = "SELECT COUNT(ID) FROM CV_Resources;"
        ' Counts rows of every object type that name a cover file.
        strQueries(5) = "SELECT COUNT(ID) FROM CV_Videos WHERE CoverImageFile <> '' AND CoverImageFile IS NOT NULL;"
        ' Uses the same SubtitleAvailable = 1 test as the subtitle check in
        ' PrepareVideoBackupList.
        strQueries(6) = "SELECT COUNT(ID) FROM CV_VideoChapters WHERE SubtitleAvailable = 1;"
        For i As Integer = 0 To strQueries.Length - 1
            Dim filesCount As Integer = 0
            ' Counts come from the database, not the disk, so rows whose file is missing still add
            ' to the total.
            filesCount = dbLibrary.ExecuteScalar(strQueries(i))
            iTotalVideoChapters += filesCount
        Next

        Return iTotalVideoChapters

    End Function

    Private Sub UpdateTotals()

        ' Shows listing progress as queued files over library file count; for example, 39 queued
        ' of 78 gives 50 percent. It is a share of files queued, not of files examined, so a
        ' target that is already up to date stays near zero.
        Try

            If totalFilesInLibrary > 0 Then

                Dim totalFilesBackedup As Integer = 0

                totalFilesBackedup = totalFilesBackedup + audioFilesForBackUp.Count
                totalFilesBackedup = totalFilesBackedup + chapterFilesForBackUp.Count
                totalFilesBackedup = totalFilesBackedup + loFilesForBackUp.Count
                totalFilesBackedup = totalFilesBackedup + imageFilesForBackUp.Count
                totalFilesBackedup = totalFilesBackedup + resourceFilesForBackUp.Count
                totalFilesBackedup = totalFilesBackedup + coverImageFilesForBackUp.Count
                totalFilesBackedup = totalFilesBackedup + cacheHomeCoverImageFilesForBackup.Count
                totalFilesBackedup = totalFilesBackedup + cacheHomeMediaFilesForBackup.Count
                totalFilesBackedup = totalFilesBackedup + cacheHomeThumbnailFilesForBackup.Count


                ' The / operator divides as Double and CInt rounds to the nearest integer with
                ' halves going to the even number, so 1 of 3 gives 33 and 1 of 8 (12.5) gives 12.
                Dim percentCompleted As Integer = CInt((totalFilesBackedup * 100) / totalFilesInLibrary)
                ProgressDisplayer.SetProgress(percentCompleted)

            End If

        Catch tex As ThreadAbortException
            Console.WriteLine(tex.ToString)
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage( _
               ex, _
              Nothing, _
              "{6486E7EC-FBB7-4F3E-8588-529A62E95921}")
        End Try

    End Sub

    Private Sub PrepareVideoBackupList(ByVal cn As OleDbConnection)
        ' For each row of object type 1, queues its cover image, chapter files, subtitle files and
        ' resource files. A file is considered only if it exists under dataPath; it is queued when
        ' the target copy is missing or has a different length, and its source length is then
        ' added to totaldiskspace. Files of equal length are not compared further.
        Try
            Dim connect As New Database
            ' The Database instance serves as a helper here; the queries run on the connection
            ' passed in by the caller.
            Dim ds As DataSet = connect.GetData("SELECT * FROM CV_Videos WHERE ObjectTypeID=1;", "Videos", cn)
            Dim dsVideos As DataTable = ds.Tables("Videos")
            Dim videoChapterCount As Integer = 0
            Dim subtitleCount As Integer = 0
            For Each dr As DataRow In dsVideos.Rows
                ' Each row has its own Try, so a failure on one row skips the rest of that row
                ' while the loop continues with the next.
                Try
                    If File.Exists(dataPath & "\CoverImages\" & dr("CoverImageFile")) Then
                        'cover image is available
                        If Not File.Exists(config.TargetDirPath & "\CoverImages\" & dr("CoverImageFile")) Then
                            ' A cover file named by two rows is queued, counted and copied twice.
                            coverImageFilesForBackUp.Add(dr("CoverImageFile"))
                            ProgressDisplayer.SetNumberOfCoverImagesToBackup(coverImageFilesForBackUp.Count)
                            Dim fl As New FileInfo(dataPath & "\CoverImages\" & dr("CoverImageFile"))
                            totaldiskspace += fl.Length
                            ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                        Else
                            Dim sourceFile As New FileInfo(dataPath & "\CoverImages\" & dr("CoverImageFile"))
                            Dim targetFile As New FileInfo(config.TargetDirPath & "\CoverImages\" & dr("CoverImageFile"))
                            If sourceFile.Length <> targetFile.Length Then
                                coverImageFilesForBackUp.Add(dr("CoverImageFile"))
                                ProgressDisplayer.SetNumberOfCoverImagesToBackup(coverImageFilesForBackUp.Count)
                                Dim fl As New FileInfo(dataPath & "\CoverImages\" & dr("CoverImageFile"))
                                totaldiskspace += fl.Length
                                ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                            End If
                        End If


                        ' Counted whether queued or not, so it reflects covers present in the
                        ' source.
                        totalCoverFiles += 1
                        ProgressDisplayer.SetTotalNumberOfCoverImages(totalCoverFiles)
                        UpdateTotals()

                    End If


                    ' Chapter rows are selected by this item's ID, joined into the SQL text.
                    Dim ds2 As DataSet = connect.GetData("SELECT * FROM CV_VideoChapters WHERE VideoID = " & dr("ID") & ";", "Chapters", cn)
                    Dim dsChapters2 As DataTable = ds2.Tables("Chapters")
                    Dim filename As String

                    filename = ""
                    Try
                        For Each dr3 As DataRow In dsChapters2.Rows
                            Try
                                ' Chapter files are stored as ID plus extension, so ID 57 with
                                ' .mp4 gives 57.mp4.
                                filename = dr3("ID") & dr3("FileExtension")
                                'check file exists

                                If File.Exists(dataPath & "\Files\" & filename) Then
                                    ' file exists, add it to the backup list
                                    If Not File.Exists(config.TargetDirPath & "\Files\" & filename) Then
                                        chapterFilesForBackUp.Add(filename)
                                        ProgressDisplayer.SetNumberOfVideoChaptersToBackup(chapterFilesForBackUp.Count)
                                        Dim fl As New FileInfo(dataPath & "\Files\" & filename)
                                        totaldiskspace += fl.Length
                                        ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                    Else

                                        Dim sourceFile As New FileInfo(dataPath & "\Files\" & filename)
                                        Dim targetFile As New FileInfo(config.TargetDirPath & "\Files\" & filename)
                                        If sourceFile.Length <> targetFile.Length Then
                                            chapterFilesForBackUp.Add(filename)
                                            ProgressDisplayer.SetNumberOfVideoChaptersToBackup(chapterFilesForBackUp.Count)
                                            Dim fl As New FileInfo(dataPath & "\Files\" & filename)
                                            totaldiskspace += fl.Length
                                            ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                        End If
                                    End If

                                    ' Declared outside the row loop, so it counts source chapters
                                    ' across all video rows.
                                    videoChapterCount += 1
                                    ProgressDisplayer.SetTotalNumberOfVideoChapters(videoChapterCount)
                                    UpdateTotals()
                                End If

                            Catch ex As Exception

                            End Try
                            ' dont have to check on audio chapters here .. its being done below
                            Try
                                'check if subtitles can be copied

                                If dr3("SubtitleAvailable") = 1 And File.Exists(dataPath & "\Subtitles\" & dr3("ID") & ".srt") Then
                                    ' Subtitles are stored as the chapter ID plus .srt, for
                                    ' example 57.srt, in the Subtitles folder.
                                    If Not File.Exists(config.TargetDirPath & "\Subtitles\" & dr3("ID") & ".srt") Then

                                        subtitleFilesForBackUp.Add(dr3("ID") & ".srt")
                                        ProgressDisplayer.SetNumberOfSubtitleFilesToBackup(subtitleFilesForBackUp.Count)
                                        Dim fl As New FileInfo(dataPath & "\Subtitles\" & dr3("ID") & ".srt")
                                        totaldiskspace += fl.Length
                                        ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                    Else
                                        Dim sourceFile As New FileInfo(dataPath & "\Subtitles\" & dr3("ID") & ".srt")
                                        Dim targetFile As New FileInfo(config.TargetDirPath & "\Subtitles\" & dr3("ID") & ".srt")
                                        If sourceFile.Length <> targetFile.Length Then
                                            subtitleFilesForBackUp.Add(dr3("ID") & ".srt")
                                            ProgressDisplayer.SetNumberOfSubtitleFilesToBackup(subtitleFilesForBackUp.Count)
                                            Dim fl As New FileInfo(dataPath & "\Subtitles\" & dr3("ID") & ".srt")
                                            totaldiskspace += fl.Length
                                            ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                        End If
                                    End If

                                    subtitleCount += 1
                                    ProgressDisplayer.SetTotalNumberOfSubtitleFiles(subtitleCount)
                                    UpdateTotals()

                                End If
                            Catch ex As Exception
                            End Try


                        Next
                    Catch ex As Exception

                    End Try

                    ' need to check files for resources and then prepare the list for copy
                    Dim ds3 As DataSet = connect.GetData("SELECT * FROM CV_Resources WHERE VideoID = " & dr("ID") & ";", "Resources", cn)
                    ' Resources are looked up by the VideoID column for every object type, here
                    ' and in the other builders.
                    Dim dsResources As DataTable = ds3.Tables("Resources")

                    Try
                        For Each dr3 As DataRow In dsResources.Rows
                            ' resources also need to be prepared
                            Try
                                ' Resource files are stored as ID followed by the stored file
                                ' name, so ID 12 with notes.pdf gives 12notes.pdf.
                                filename = dr3("ID") & dr3("Filename")
                                If File.Exists(dataPath & "\Resources\" & filename) Then
                                    If Not File.Exists(config.TargetDirPath & "\Resources\" & filename) Then
                                        resourceFilesForBackUp.Add(filename)
                                        ProgressDisplayer.SetNumberOfResourceFilesToBackup(resourceFilesForBackUp.Count)
                                        Dim fl As New FileInfo(dataPath & "\Resources\" & filename)
                                        totaldiskspace += fl.Length
                                        ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                    Else
                                        Dim sourceFile As New FileInfo(dataPath & "\Resources\" & filename)
                                        Dim targetFile As New FileInfo(config.TargetDirPath & "\Resources\" & filename)
                                        If sourceFile.Length <> targetFile.Length Then
                                            resourceFilesForBackUp.Add(filename)
                                            ProgressDisplayer.SetNumberOfResourceFilesToBackup(resourceFilesForBackUp.Count)
                                            Dim fl As New FileInfo(dataPath & "\Resources\" & filename)
                                            totaldiskspace += fl.Length
                                            ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                        End If
                                    End If

                                    ' The field keeps growing across the audio, image and learning
                                    ' object builders that run after this one.
                                    totalResourceFiles += 1
                                    ProgressDisplayer.SetTotalNumberOfResourceFiles(totalResourceFiles)
                                    UpdateTotals()
                                End If

                            Catch ex As Exception

                                'to avoid an exception in case resource file is not present while running 

                            End Try


                        Next
                    Catch ex As Exception
                    End Try

                Catch ex As Exception

                End Try

            Next
        Catch ex As Exception

        End Try


    End Sub
    Overloads Sub PrepareVideoBackupListTest(ByVal cn As OleDbConnection)
        Dim connect As New Database
        Dim ds As DataSet = connect.GetData("SELECT Top 10 ID FROM CV_Videos WHERE ObjectTypeID=1;", "Videos", cn)
        Dim dsVideos As DataTable = ds.Tables("Videos")

        'query for every 10 objects
        For Each dr As DataRow In dsVideos.Rows

            Exit For
        Next

    End Sub
    Private Sub PrepareAudioBackupList(ByVal cn As OleDbConnection)
        ' Applies the same queuing rules as the video builder to object type 3: cover images,
        ' audio chapters from CV_AudioChapters under Audio, and resources. Subtitles are not
        ' listed for audio.
        Try

            Dim connect As New Database
            Dim ds As DataSet = connect.GetData("SELECT * FROM CV_Videos WHERE ObjectTypeID=3;", "Videos", cn)
            Dim dsVideos As DataTable = ds.Tables("Videos")


            For Each dr As DataRow In dsVideos.Rows
                Try


                    If File.Exists(dataPath & "\CoverImages\" & dr("CoverImageFile")) Then

                        'cover image is available
                        If Not File.Exists(config.TargetDirPath & "\CoverImages\" & dr("CoverImageFile")) Then
                            coverImageFilesForBackUp.Add(dr("CoverImageFile"))
                            ProgressDisplayer.SetNumberOfCoverImagesToBackup(coverImageFilesForBackUp.Count)
                            Dim fl As New FileInfo(dataPath & "\CoverImages\" & dr("CoverImageFile"))
                            totaldiskspace += fl.Length
                            ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                        Else
                            Dim sourceFile As New FileInfo(dataPath & "\CoverImages\" & dr("CoverImageFile"))
                            Dim targetFile As New FileInfo(config.TargetDirPath & "\CoverImages\" & dr("CoverImageFile"))
                            If sourceFile.Length <> targetFile.Length Then
                                coverImageFilesForBackUp.Add(dr("CoverImageFile"))
                                ProgressDisplayer.SetNumberOfCoverImagesToBackup(coverImageFilesForBackUp.Count)
                                Dim fl As New FileInfo(dataPath & "\CoverImages\" & dr("CoverImageFile"))
                                totaldiskspace += fl.Length
                                ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                            End If
                        End If
                        totalCoverFiles += 1
                        ProgressDisplayer.SetTotalNumberOfCoverImages(totalCoverFiles)
                        UpdateTotals()

                    End If


                    ' Audio chapters are matched by their AudioID column to this item's ID.
                    Dim ds2 As DataSet = connect.GetData("SELECT * FROM CV_AudioChapters WHERE AudioID = " & dr("ID") & ";", "Chapters", cn)
                    Dim dsChapters2 As DataTable = ds2.Tables("Chapters")
                    Dim filename As String

                    filename = ""

                    Try
                        ' Declared inside the row's Try, so it starts from zero for each audio
                        ' item and the total sent to the displayer is that item's chapter count.
                        Dim audiochaptercount As Integer = 0
                        For Each dr3 As DataRow In dsChapters2.Rows
                            Try
                                ' Named like video chapters, ID plus extension, but looked for
                                ' under Audio.
                                filename = dr3("ID") & dr3("FileExtension")

                                If File.Exists(dataPath & "\Audio\" & filename) Then
                                    ' file exists so add it to the backup list

                                    If Not File.Exists(config.TargetDirPath & "\Audio\" & filename) Then
                                        audioFilesForBackUp.Add(filename)

                                        ProgressDisplayer.SetNumberOfAudioChaptersToBackup(audioFilesForBackUp.Count)
                                        Dim fl As New FileInfo(dataPath & "\Audio\" & filename)
                                        totaldiskspace += fl.Length
                                        ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                    Else
                                        Dim sourceFile As New FileInfo(dataPath & "\Audio\" & filename)
                                        Dim targetFile As New FileInfo(config.TargetDirPath & "\Audio\" & filename)
                                        If sourceFile.Length <> targetFile.Length Then
                                            audioFilesForBackUp.Add(filename)

                                            ProgressDisplayer.SetNumberOfAudioChaptersToBackup(audioFilesForBackUp.Count)
                                            Dim fl As New FileInfo(dataPath & "\Audio\" & filename)
                                            totaldiskspace += fl.Length
                                            ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                        End If
                                    End If
                                    audiochaptercount += 1

                                    ProgressDisplayer.SetTotalNumberOfAudioChapters(audiochaptercount)
                                    UpdateTotals()

                                End If


                            Catch ex As Exception

                            End Try
                        Next

                    Catch ex As Exception
                    End Try


                    ' need to check files for resources and then prepare the list for copy

                    Dim ds3 As DataSet = connect.GetData("SELECT * FROM CV_Resources WHERE VideoID = " & dr("ID") & ";", "Resources", cn)
                    Dim dsResources As DataTable = ds3.Tables("Resources")

                    Try
                        For Each dr3 As DataRow In dsResources.Rows

                            Try
                                filename = dr3("ID") & dr3("Filename")
                                If File.Exists(dataPath & "\Resources\" & filename) Then
                                    If Not File.Exists(config.TargetDirPath & "\Resources\" & filename) Then
                                        resourceFilesForBackUp.Add(filename)
                                        ProgressDisplayer.SetNumberOfResourceFilesToBackup(resourceFilesForBackUp.Count)
                                        Dim fl As New FileInfo(dataPath & "\Resources\" & filename)
                                        totaldiskspace += fl.Length
                                        ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                    Else
                                        Dim sourceFile As New FileInfo(dataPath & "\Resources\" & filename)
                                        Dim targetFile As New FileInfo(config.TargetDirPath & "\Resources\" & filename)
                                        If sourceFile.Length <> targetFile.Length Then
                                            resourceFilesForBackUp.Add(filename)
                                            ProgressDisplayer.SetNumberOfResourceFilesToBackup(resourceFilesForBackUp.Count)
                                            Dim fl As New FileInfo(dataPath & "\Resources\" & filename)
                                            totaldiskspace += fl.Length
                                            ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                        End If
                                    End If

                                    totalResourceFiles += 1
                                    ProgressDisplayer.SetTotalNumberOfResourceFiles(totalResourceFiles)
                                    UpdateTotals()

                                End If

                            Catch ex As Exception
                                ' to avoid crash when a resource file is not present
                            End Try

                        Next
                    Catch ex As Exception
                    End Try

                Catch ex As Exception

                End Try

            Next

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' For object type 4, queues image files from CV_ImageFiles under Images, then the item's
    ''' resources; cover images are not queued here.
    ''' </summary>
    Private Sub PrepareImageBackupList(ByVal cn As OleDbConnection)
        Try
            Dim connect As New Database
            Dim ds As DataSet = connect.GetData("SELECT * FROM CV_Videos WHERE ObjectTypeID=4;", "Videos", cn)
            Dim dsVideos As DataTable = ds.Tables("Videos")
            Dim imgCtr As Integer = 0
            For Each dr As DataRow In dsVideos.Rows


                ' Unlike the video and audio builders, the queries run outside a per-row Try, so a
                ' failing query ends the whole method through the outer Catch.
                Dim ds2 As DataSet = connect.GetData("SELECT * FROM CV_ImageFiles WHERE ImageID = " & dr("ID") & ";", "Chapters", cn)
                Dim dsChapters2 As DataTable = ds2.Tables("Chapters")
                Dim filename As String
                filename = ""

                Try
                    For Each dr3 As DataRow In dsChapters2.Rows
                        Try
                            filename = dr3("ID") & dr3("FileExtension")
                            If File.Exists(dataPath & "\Images\" & filename) Then
                                If Not File.Exists(config.TargetDirPath & "\Images\" & filename) Then
                                    imageFilesForBackUp.Add(filename)
                                    ProgressDisplayer.SetNumberOfImageCollectionFilesToBackup(imageFilesForBackUp.Count)
                                    Dim fl As New FileInfo(dataPath & "\Images\" & filename)
                                    totaldiskspace += fl.Length
                                    ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                Else
                                    Dim sourceFile As New FileInfo(dataPath & "\Images\" & filename)
                                    Dim targetFile As New FileInfo(config.TargetDirPath & "\Images\" & filename)
                                    If sourceFile.Length <> targetFile.Length Then
                                        imageFilesForBackUp.Add(filename)
                                        ProgressDisplayer.SetNumberOfImageCollectionFilesToBackup(imageFilesForBackUp.Count)
                                        Dim fl As New FileInfo(dataPath & "\Images\" & filename)
                                        totaldiskspace += fl.Length
                                        ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                    End If
                                End If

                                ' Counts image files present in the source across all image items.
                                imgCtr += 1
                                ProgressDisplayer.SetTotalNumberOfImageCollectionFiles(imgCtr)
                                UpdateTotals()
                            End If
                        Catch ex As Exception
                            ' to avoid crash
                        End Try

                    Next
                Catch ex As Exception
                    'ignore this
                End Try


                Dim ds3 As DataSet = connect.GetData("SELECT * FROM CV_Resources WHERE VideoID = " & dr("ID") & ";", "Resources", cn)
                Dim dsResources As DataTable = ds3.Tables("Resources")

                Try
                    For Each dr3 As DataRow In dsResources.Rows

                        Try
                            filename = dr3("ID") & dr3("Filename")
                            If File.Exists(dataPath & "\Resources\" & filename) Then
                                If Not File.Exists(config.TargetDirPath & "\Resources\" & filename) Then

                                    resourceFilesForBackUp.Add(filename)
                                    ProgressDisplayer.SetNumberOfResourceFilesToBackup(resourceFilesForBackUp.Count)
                                    Dim fl As New FileInfo(dataPath & "\Resources\" & filename)
                                    totaldiskspace += fl.Length
                                    ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)

                                Else
                                    Dim sourceFile As New FileInfo(dataPath & "\Resources\" & filename)
                                    Dim targetFile As New FileInfo(config.TargetDirPath & "\Resources\" & filename)
                                    If sourceFile.Length <> targetFile.Length Then
                                        resourceFilesForBackUp.Add(filename)
                                        ProgressDisplayer.SetNumberOfResourceFilesToBackup(resourceFilesForBackUp.Count)
                                        Dim fl As New FileInfo(dataPath & "\Resources\" & filename)
                                        totaldiskspace += fl.Length
                                        ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)

                                    End If
                                End If


                                totalResourceFiles += 1
                                ProgressDisplayer.SetTotalNumberOfResourceFiles(totalResourceFiles)
                                UpdateTotals()
                            End If

                        Catch ex As Exception

                        End Try

                    Next
                Catch ex As Exception
                End Try

            Next

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' For object type 5, queues files from CV_LearningObjectFiles under LearningObjects, then the
    ''' item's resources.
    ''' </summary>
    Private Sub PrepareLOBackupList(ByVal cn As OleDbConnection)
        Try
            Dim connect As New Database
            Dim ds As DataSet = connect.GetData("SELECT * FROM CV_Videos WHERE ObjectTypeID=5;", "Videos", cn)
            Dim dsVideos As DataTable = ds.Tables("Videos")
            Dim imgCtr As Integer = 0
            For Each dr As DataRow In dsVideos.Rows
                ' As in the image builder, a failing query here ends the whole method.
                Dim ds2 As DataSet = connect.GetData("SELECT * FROM CV_LearningObjectFiles WHERE LearningObjectID = " & dr("ID") & ";", "Chapters", cn)
                Dim dsChapters2 As DataTable = ds2.Tables("Chapters")
                Dim filename As String
                filename = ""
                Try
                    For Each dr3 As DataRow In dsChapters2.Rows
                        Try
                            filename = dr3("ID") & dr3("FileExtension")

                            If File.Exists(dataPath & "\LearningObjects\" & filename) Then

                                If Not File.Exists(config.TargetDirPath & "\LearningObjects\" & filename) Then
                                    loFilesForBackUp.Add(filename)
                                    ProgressDisplayer.SetNumberOfLearningObjectsToBackup(loFilesForBackUp.Count)
                                    Dim fl As New FileInfo(dataPath & "\LearningObjects\" & filename)
                                    totaldiskspace += fl.Length
                                    ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                Else
                                    Dim sourceFile As New FileInfo(dataPath & "\LearningObjects\" & filename)
                                    Dim targetFile As New FileInfo(config.TargetDirPath & "\LearningObjects\" & filename)
                                    If sourceFile.Length <> targetFile.Length Then
                                        loFilesForBackUp.Add(filename)
                                        ProgressDisplayer.SetNumberOfLearningObjectsToBackup(loFilesForBackUp.Count)
                                        Dim fl As New FileInfo(dataPath & "\LearningObjects\" & filename)
                                        totaldiskspace += fl.Length
                                        ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                    End If

                                End If

                                ' Here imgCtr counts learning object files present in the source.
                                imgCtr += 1
                                ProgressDisplayer.SetTotalNumberOfLearningObjects(imgCtr)
                                UpdateTotals()
                            End If
                        Catch ex As Exception

                        End Try

                    Next
                Catch ex As Exception

                End Try
                ' resources
                Dim ds3 As DataSet = connect.GetData("SELECT * FROM CV_Resources WHERE VideoID = " & dr("ID") & ";", "Resources", cn)
                Dim dsResources As DataTable = ds3.Tables("Resources")

                Try
                    For Each dr3 As DataRow In dsResources.Rows

                        Try
                            filename = dr3("ID") & dr3("Filename")
                            If File.Exists(dataPath & "\Resources\" & filename) Then
                                If Not File.Exists(config.TargetDirPath & "\Resources\" & filename) Then
                                    resourceFilesForBackUp.Add(filename)
                                    ProgressDisplayer.SetNumberOfResourceFilesToBackup(resourceFilesForBackUp.Count)
                                    Dim fl As New FileInfo(dataPath & "\Resources\" & filename)
                                    totaldiskspace += fl.Length
                                    ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)

                                Else
                                    Dim sourceFile As New FileInfo(dataPath & "\Resources\" & filename)
                                    Dim targetFile As New FileInfo(config.TargetDirPath & "\Resources\" & filename)
                                    If sourceFile.Length <> targetFile.Length Then
                                        resourceFilesForBackUp.Add(filename)
                                        ProgressDisplayer.SetNumberOfResourceFilesToBackup(resourceFilesForBackUp.Count)
                                        Dim fl As New FileInfo(dataPath & "\Resources\" & filename)
                                        totaldiskspace += fl.Length
                                        ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                                    End If

                                End If


                                totalResourceFiles += 1
                                ProgressDisplayer.SetTotalNumberOfResourceFiles(totalResourceFiles)
                                UpdateTotals()

                            End If

                        Catch ex As Exception

                        End Try

                    Next
                Catch ex As Exception
                End Try
            Next

        Catch ex As Exception
        End Try
    End Sub
    Private Sub PrepareCacheBackupList()

        ' coveritems counts only the media files; cover image and thumbnail files are listed
        ' without a displayer total.
        Dim coveritems As Integer = 0

        ' Each of the three folders is scanned in its own Try, so a failure in one still lets the
        ' others be listed. Files come from the top level of the folder listing rather than from
        ' the database.
        Try

            ' The trailing backslash kept by Path.Combine lets sourceDir & filename form a full
            ' path below.
            Dim sourceDir As String = Path.Combine(_localCachePath, "Cache\Home\CoverImages\")
            Dim targetDir As String = Path.Combine(config.TargetDirPath, "Cache\Home\CoverImages\")

            ' A missing cache folder leaves its list empty without an error.
            If Directory.Exists(sourceDir) Then

                Dim files As String() = Directory.GetFiles(sourceDir)

                For Each filePath As String In files

                    ' Get file name
                    Dim inputFileInfo As New FileInfo(filePath)
                    Dim filename As String = inputFileInfo.Name

                    'check file exists

                    If File.Exists(sourceDir & filename) Then
                        ' file exists, add it to the backup list
                        If Not File.Exists(targetDir & filename) Then
                            ' Same rule as the database lists: queued when missing in the target
                            ' or of a different length.
                            cacheHomeCoverImageFilesForBackup.Add(filename)
                            Dim fl As New FileInfo(sourceDir & filename)
                            totaldiskspace += fl.Length
                            ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)

                        Else
                            Dim sourceFile As New FileInfo(sourceDir & filename)
                            Dim targetFile As New FileInfo(targetDir & filename)
                            If sourceFile.Length <> targetFile.Length Then
                                cacheHomeCoverImageFilesForBackup.Add(filename)
                                Dim fl As New FileInfo(sourceDir & filename)
                                totaldiskspace += fl.Length
                                ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                            End If
                        End If

                        ' Progress is refreshed even though no cover image total is kept.
                        UpdateTotals()

                    End If

                Next

            End If

        Catch tex As ThreadAbortException
            Console.WriteLine(tex.ToString)
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage( _
               ex, _
              Nothing, _
              "{6B7A8015-683E-421F-928E-C07599732CBC}")
        End Try

        Try

            Dim sourceDir As String = Path.Combine(_localCachePath, "Cache\Home\Media\")
            Dim targetDir As String = Path.Combine(config.TargetDirPath, "Cache\Home\Media\")

            If Directory.Exists(sourceDir) Then

                Dim files As String() = Directory.GetFiles(sourceDir)

                For Each filePath As String In files

                    ' Get file name
                    Dim inputFileInfo As New FileInfo(filePath)
                    Dim filename As String = inputFileInfo.Name

                    'check file exists

                    If File.Exists(sourceDir & filename) Then
                        ' file exists, add it to the backup list
                        If Not File.Exists(targetDir & filename) Then
                            ' Only this cache list reports its queued count to the displayer.
                            cacheHomeMediaFilesForBackup.Add(filename)
                            ProgressDisplayer.SetNumberOfLocalCacheChaptersToBackup(cacheHomeMediaFilesForBackup.Count)
                            Dim fl As New FileInfo(sourceDir & filename)
                            totaldiskspace += fl.Length
                            ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                        Else
                            Dim sourceFile As New FileInfo(sourceDir & filename)
                            Dim targetFile As New FileInfo(targetDir & filename)
                            If sourceFile.Length <> targetFile.Length Then
                                cacheHomeMediaFilesForBackup.Add(filename)
                                ProgressDisplayer.SetNumberOfLocalCacheChaptersToBackup(cacheHomeMediaFilesForBackup.Count)
                                Dim fl As New FileInfo(sourceDir & filename)
                                totaldiskspace += fl.Length
                                ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                            End If
                        End If

                        coveritems += 1
                        ProgressDisplayer.SetTotalNumberOfLocalCacheFiles(coveritems)
                        UpdateTotals()

                    End If

                Next

            End If

        Catch tex As ThreadAbortException
            Console.WriteLine(tex.ToString)
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage( _
               ex, _
              Nothing, _
              "{F5205E83-9597-4C79-A313-B20DA61CB277}")
        End Try

        Try

            Dim sourceDir As String = Path.Combine(_localCachePath, "Cache\Home\Thumbnails\")
            Dim targetDir As String = Path.Combine(config.TargetDirPath, "Cache\Home\Thumbnails\")

            If Directory.Exists(sourceDir) Then

                Dim files As String() = Directory.GetFiles(sourceDir)

                For Each filePath As String In files

                    ' Get file name
                    Dim inputFileInfo As New FileInfo(filePath)
                    Dim filename As String = inputFileInfo.Name

                    'check file exists

                    If File.Exists(sourceDir & filename) Then
                        ' file exists, add it to the backup list
                        If Not File.Exists(targetDir & filename) Then
                            ' Thumbnails follow the same rule as the cache cover images, with no
                            ' displayer counts.
                            cacheHomeThumbnailFilesForBackup.Add(filename)
                            Dim fl As New FileInfo(sourceDir & filename)
                            totaldiskspace += fl.Length
                            ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                        Else
                            Dim sourceFile As New FileInfo(sourceDir & filename)
                            Dim targetFile As New FileInfo(targetDir & filename)
                            If sourceFile.Length <> targetFile.Length Then
                                cacheHomeThumbnailFilesForBackup.Add(filename)
                                Dim fl As New FileInfo(sourceDir & filename)
                                totaldiskspace += fl.Length
                                ProgressDisplayer.SetSpaceRequiredInGB(totaldiskspace)
                            End If
                        End If

                        UpdateTotals()

                    End If

                Next

            End If


        Catch tex As ThreadAbortException
            Console.WriteLine(tex.ToString)
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage( _
               ex, _
              Nothing, _
              "{220A73D7-6640-4B98-B02A-4398C4E1AC98}")
        End Try

    End Sub

    '******* <summary>
    '******* Copies files from root dir to target dir
    '******* </summary>
    '******* <param name="rootDirPath">Source root dir path</param>
    '******* <param name="filesForBackUp">Files relative paths to copy</param>
    '******* <param name="totalFilesForBackupInSection">Total files in the section</param>
    '******* <param name="folder">Section relative path</param>
    '******* <param name="accumulatedProgressInSection">Current progress count within section</param>
    '******* <param name="subtotalUpdateDelegate">Delegate to update current files in section progress</param>
    Private Sub CopyFiles(ByVal rootDirPath As String, _
       ByVal filesForBackUp As List(Of String), _
       ByVal totalFilesForBackupInSection As Integer, _
       ByVal folder As String, _
       ByRef accumulatedProgressInSection As Integer, _
       ByVal subtotalUpdateDelegate As SetIntegerValueDelegate)

        ' Both roots use the same section folder, so each item lands at the same relative path in
        ' the target as in the source.
        Dim sourceRootDir As String = Path.Combine(rootDirPath, folder)
        Dim targetRootDir As String = Path.Combine(config.TargetDirPath, folder)

        ' An empty list does nothing. Otherwise the shared total, the sum of all lists, is at
        ' least this list's count, so the division below never divides by zero.
        For index As Integer = 0 To filesForBackUp.Count - 1

            Dim item As String = filesForBackUp(index)

            ' Copy file and update progress
            Try

                Dim targetfilename As String
                Dim sourcefilename As String

                sourcefilename = Path.Combine(sourceRootDir, item)
                targetfilename = Path.Combine(targetRootDir, item)
                ' Overwrite True replaces a target copy of different length.
                File.Copy(sourcefilename, targetfilename, True)

            Catch ex As Exception
                ' A failed copy is recorded and the loop moves on; the file still counts toward
                ' progress.
                copyerr.Add(ex)
            End Try


            If Not subtotalUpdateDelegate Is Nothing Then
                ' Reports the count within this section, starting at 1 for the first file, whether
                ' or not its copy succeeded.
                subtotalUpdateDelegate.Invoke(index + 1)
            End If

            ' ByRef, so the caller's running count carries into the next section.
            accumulatedProgressInSection += 1

            ' Example: with 200 files in all and 120 already done, the next file gives 121 * 100 /
            ' 200 = 60.5, which CInt rounds to 60.
            Dim percentCompleted As Integer = CInt(accumulatedProgressInSection * 100 / totalFilesForBackupInSection)
            ProgressDisplayer.SetProgress(percentCompleted)

        Next

    End Sub

#End Region

#Region " Process Event Handlers "

    ''' <summary>
    ''' Overridable so a derived class can act before or instead of raising the event; RaiseEvent
    ''' does nothing when no handler is attached.
    ''' </summary>
    Protected Overridable Sub OnProcedureAborted(ByVal e As EventArgs)
        RaiseEvent ProcedureAborted(Me, e)
    End Sub

    ''' <summary>
    ''' Same pattern for the finished event; a derived class that overrides it without calling the
    ''' base keeps listeners from being told.
    ''' </summary>
    Protected Overridable Sub OnProcedureFinished(ByVal e As EventArgs)
        RaiseEvent ProcedureFinished(Me, e)
    End Sub

    ''' <summary>
    ''' Same pattern for the started event, called before any work or mutex request.
    ''' </summary>
    Protected Overridable Sub OnProcedureStarted(ByVal e As EventArgs)
        RaiseEvent ProcedureStarted(Me, e)
    End Sub

#End Region

End Class
