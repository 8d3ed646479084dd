' Periodically copies the library server's database, uploads it to an online container and keeps a
' rotating set of local copies. The constructor clamps the backup interval and registers a
' thread-pool wait on an AutoResetEvent, so DoDatabaseOnlineBackupCallBack runs at each interval
' and whenever DoBackupNow sets the event. A background task retries fetching the customer
' identity and requests a backup once it succeeds. Each callback runs BackupDatabase with retries;
' that method skips unchanged files, uploads through FileUploadProcessor, reads the outcome from
' its events and rotates local copies only after a finished upload.
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.au.com.elvaria.home
Imports ElvaRia.Upload.Service.Log
Imports System.Threading
Imports System.IO

Public Class OnlineBackupManager
    Private Shared DEFAULT_CVDB_ONLINE_BACKUP_CONTAINER As String = "customercvdbbackup"
    Private Shared DEFAULT_MAX_BACKUP_FREQUENCY As Integer = 86400000 '1 day
    Private Shared DEFAULT_BACKUP_FREQUENCY As Integer = 14400000 '4 hours
    Private Shared MAX_RETRY_COUNT As Integer = 3
    Private _waitObject As AutoResetEvent = Nothing
    Private _waitHandle As RegisteredWaitHandle = Nothing
    Private _homeUser As Components.CvHomeUser = Nothing
    Private _customerInfo As CustomerInfo = Nothing
    ''' <summary>
    ''' Starts True and is set False only by the uploader's ProcedureFinished event. BackupDatabase
    ''' reads it after the upload and resets it to True, so an upload that raises neither event
    ''' counts as failed.
    ''' </summary>
    Private _onlineBackupAborted As Boolean = True
    Private _maxBackupCopy As Integer = 10
    Private _backupFrequency As Integer = 14400000
    ''' <summary>
    ''' Guards against overlapping callbacks: a signal that arrives while a backup and its retries
    ''' are still running is logged and skipped.
    ''' </summary>
    Private _backupInProgress As Boolean = False

    Public Sub New()

        _waitObject = New AutoResetEvent(False)
        ' The setting is in minutes, so 240 gives 240 * 60000 = 14400000 ms. Zero or less falls
        ' back to four hours, and anything over 1440 minutes is capped at one day.
        _backupFrequency = My.Settings.DatabaseOnlineBackupFrequency * 60000
        If _backupFrequency <= 0 Then
            _backupFrequency = DEFAULT_BACKUP_FREQUENCY
        ElseIf _backupFrequency > DEFAULT_MAX_BACKUP_FREQUENCY Then
            _backupFrequency = DEFAULT_MAX_BACKUP_FREQUENCY
        End If

        _maxBackupCopy = My.Settings.MaxCopyOfDatabaseLocalBackup
        If _maxBackupCopy <= 0 Then _maxBackupCopy = 10

        _homeUser = New Components.CvHomeUser
        ' The wait is registered before customer info is loaded. A backup of a changed file that
        ' fires before then finds no identity and returns False, and the callback retries it.
        _waitHandle = ThreadPool.RegisterWaitForSingleObject(_waitObject, AddressOf DoDatabaseOnlineBackupCallBack, New Object, _backupFrequency, False)
        LoadCustomerInfoAsync()
    End Sub

    Public Function DoBackupNow() As Boolean
        ' Returns the result of AutoResetEvent.Set; the backup itself runs later on a thread-pool
        ' thread.
        Return _waitObject.Set()
    End Function

    Private Sub DoDatabaseOnlineBackupCallBack(state As Object, [timeout] As Boolean)
        Dim retryCount As Integer = 0, backupResult As Boolean = False, ownsBackup As Boolean = False

        Try
            If _backupInProgress Then
                ServiceLog.RecordMessage(Nothing, "The previous backup operation is still in progress and the current backup operation is skipped.", "{4FC42967-FDD1-4346-8B93-BD984F3EDB20}")
            Else
                _backupInProgress = True
                ownsBackup = True
                backupResult = BackupDatabase()
                ' There is one initial attempt plus up to MAX_RETRY_COUNT retries a minute apart,
                ' so with 3 BackupDatabase runs at most four times. An exception from any attempt
                ' ends the retries through the Catch below.
                Do While Not backupResult
                    retryCount += 1
                    If retryCount > MAX_RETRY_COUNT Then
                        Exit Do
                    Else
                        ServiceLog.RecordMessage(Nothing, "Attempting to backup the database file again in 1 minute.", "{1AEC6EE9-AA7E-4E44-B5EF-9F1CC51E6591}")
                        Thread.Sleep(60000)
                        backupResult = BackupDatabase()
                    End If
                Loop
            End If
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while backing up the database file.", "{F62FD255-CAF4-4F4E-A5BF-7B8C21897A16}")
        Finally
            ' Only the invocation that set the flag clears it, so a skipped callback cannot
            ' release a backup that is still in progress.
            If ownsBackup Then _backupInProgress = False
        End Try
    End Sub

    Private Sub LoadCustomerInfoAsync()
        Task.Factory.StartNew(Sub()
                                  ' Polls every five minutes until an identity is returned, then
                                  ' triggers an immediate backup. The loop has no other exit.
                                  Do
                                      _customerInfo = LoadCustomerInfo()
                                      If _customerInfo Is Nothing Then
                                          Thread.Sleep(300000) '5 mins
                                      Else
                                          DoBackupNow()
                                      End If
                                  Loop While _customerInfo Is Nothing
                              End Sub)
    End Sub

    Private Function LoadCustomerInfo() As CustomerInfo
        Dim custInfo As CustomerInfo = Nothing
        Try
            If Not _homeUser Is Nothing Then
                _homeUser.Proxy = CommonUtility.GetCurrentProxySettings()
                custInfo = _homeUser.GetCustomerInfo()
                If Not custInfo Is Nothing Then
                    ' An empty CustomerGuid is treated as no identity, so the polling loop keeps
                    ' retrying. Any exception is logged and also yields Nothing.
                    If custInfo.CustomerGuid = Guid.Empty Then
                        custInfo = Nothing
                    End If
                End If
            End If
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurs while loading the school's identity.", "{BA07CFA6-C693-40D4-89A8-D52C3DF565E7}")
        End Try

        Return custInfo
    End Function

    Private Function BackupDatabase() As Boolean
        Dim backupResult As Boolean = False, databaseFilePath As String = Nothing, cvBinaryDataPath As String = Nothing,
            newDatabaseFilePath As String = Nothing, backupDirPath As String = Nothing, isFileChanged As Boolean = False

        Using netEx As New FenviNor.CvNetEx
            databaseFilePath = netEx.GetLibraryServerDatabasePath()
            cvBinaryDataPath = netEx.GetLibraryServerDataPath()
        End Using

        ' Missing paths throw; the callback logs the exception and makes no further retries for
        ' that signal.
        If String.IsNullOrEmpty(databaseFilePath) Then Throw New Exception("Invalid database file path!")
        If String.IsNullOrEmpty(cvBinaryDataPath) Then Throw New Exception("Invalid binary data path!")

        Dim cvLogDirPath As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ElvaRia\ElvaRia Online\Service\")
        If Not Directory.Exists(cvLogDirPath) Then Directory.CreateDirectory(cvLogDirPath)
        backupDirPath = Path.Combine(cvBinaryDataPath, "Temp\Backup")
        If Not Directory.Exists(backupDirPath) Then Directory.CreateDirectory(backupDirPath)
        ' The database is first copied under the common application data folder, overwriting any
        ' earlier copy. That copy is what gets hashed, uploaded and stored locally.
        newDatabaseFilePath = Path.Combine(cvLogDirPath, Path.GetFileName(databaseFilePath))
        File.Copy(databaseFilePath, newDatabaseFilePath, True)

        ' The reference is the latest local copy in Temp\Backup, which is refreshed only after a
        ' successful upload. A matching hash therefore means nothing has changed since the last
        ' successful backup, and that case returns True without uploading.
        Dim cvdbBackupInLogFolder As String = Path.Combine(backupDirPath, Path.GetFileName(databaseFilePath))
        If File.Exists(cvdbBackupInLogFolder) Then
            Dim oldFileMD5 As String = Nothing, newFileMD5 As String = Nothing
            Using calculator As New FenviNor.CvCalculator
                oldFileMD5 = calculator.MD5CalcFile(newDatabaseFilePath)
                newFileMD5 = calculator.MD5CalcFile(cvdbBackupInLogFolder)
            End Using

            If String.Compare(oldFileMD5, newFileMD5, True) = 0 Then
                ServiceLog.RecordMessage(Nothing, "No change to the database since last backup and the current backup is skipped.", "{25A408E4-55A7-4462-9ECE-A2AC9231B600}")
            Else
                isFileChanged = True
            End If
        Else
            isFileChanged = True
        End If

        If isFileChanged Then
            If _customerInfo Is Nothing Then
                ServiceLog.RecordMessage(Nothing, "The school's identity cannot be identified and the backup operation is skipped.", "{E61176B1-053B-459B-99F9-FDAE7F938659}")
                Return backupResult
            End If

            ' The remote name is CVDB_ followed by the customer GUID in upper case and .mdb, the
            ' same name for every upload of that customer.
            Dim remoteCVDBFileIdentifier As String = [String].Format("CVDB_{0}.mdb", _customerInfo.CustomerGuid.ToString().ToUpper())
            Dim processor As Files.FileUploadProcessor = New Files.FileUploadProcessor(Nothing)
            processor.TargetContainer = DEFAULT_CVDB_ONLINE_BACKUP_CONTAINER
            processor.FileIdentifier = remoteCVDBFileIdentifier
            processor.SourceFilePath = newDatabaseFilePath

            AddHandler processor.ProcedureAborted, AddressOf FileUploader_OnUploadAborted
            AddHandler processor.ProcedureFinished, AddressOf FileUploader_OnUploadFinished

            ServiceLog.RecordMessage(Nothing, "Start uploading CVDB database file.", "{EFAB0E0A-74E9-4A37-9EFF-242A5B59B8EF}")

            ' Reading _onlineBackupAborted right after StartWithoutThread returns depends on the
            ' uploader having raised its events by then.
            processor.StartWithoutThread()
            If _onlineBackupAborted = False Then
                _onlineBackupAborted = True
                DoCVDBLocalBackup(newDatabaseFilePath, backupDirPath)
                backupResult = True
            End If
        Else
            backupResult = True
        End If

        Return backupResult
    End Function

    Private Sub FileUploader_OnUploadAborted(sender As Object, e As EventArgs)
        _onlineBackupAborted = True
        ServiceLog.RecordMessage(Nothing, "CVDB database file uploading operation is aborted.", "{A5CBC671-76F7-4437-B4B8-3DD7DC103755}")
    End Sub

    Private Sub FileUploader_OnUploadFinished(sender As Object, e As EventArgs)
        _onlineBackupAborted = False
    End Sub

    Private Sub DoCVDBLocalBackup(sourceCVDBFile As String, backupDirPath As String)
        Dim backupCVDBPath As String = Nothing

        Try
            backupCVDBPath = Path.Combine(backupDirPath, Path.GetFileName(sourceCVDBFile))
            If File.Exists(backupCVDBPath) Then
                Dim backupCount As Integer = 1, oldestCopyNumber As Integer = 1, backupTime As DateTime = DateTime.MinValue
                ' Slots CVDB1.mdb through CVDB{_maxBackupCopy}.mdb are scanned. The first missing
                ' slot receives the previous latest copy by a move, and the new copy then becomes
                ' the latest, stamped with the current time. Exit Do leaves backupCount at that
                ' slot, so the branch below is skipped.
                Do While backupCount < (_maxBackupCopy + 1)
                    Dim oldBackupCopy As String = Path.Combine(backupDirPath, [String].Format("CVDB{0}.mdb", backupCount))
                    If Not File.Exists(oldBackupCopy) Then
                        File.Move(backupCVDBPath, oldBackupCopy)
                        File.Copy(sourceCVDBFile, backupCVDBPath, True)
                        File.SetLastWriteTime(backupCVDBPath, DateTime.Now)
                        Exit Do
                    Else
                        Dim backupFileInfo As FileInfo = New FileInfo(oldBackupCopy)
                        ' Tracks the slot with the earliest LastWriteTime. The first slot seeds
                        ' it, and on ties the lower number wins, because only a strictly older
                        ' time replaces it.
                        If backupTime = DateTime.MinValue Then
                            backupTime = backupFileInfo.LastWriteTime
                        ElseIf backupTime > backupFileInfo.LastWriteTime Then
                            backupTime = backupFileInfo.LastWriteTime
                            oldestCopyNumber = backupCount
                        End If
                    End If
                    backupCount += 1
                Loop

                ' All slots exist, so the previous latest copy overwrites the oldest slot. For
                ' example, with three slots written at 10:00, 06:00 and 08:00, slot 2 is chosen
                ' and CVDB2.mdb is replaced.
                If backupCount = _maxBackupCopy + 1 Then
                    Dim oldestBackupCopy As String = Path.Combine(backupDirPath, [String].Format("CVDB{0}.mdb", oldestCopyNumber))
                    File.Copy(backupCVDBPath, oldestBackupCopy, True)
                    File.Copy(sourceCVDBFile, backupCVDBPath, True)
                    File.SetLastWriteTime(backupCVDBPath, DateTime.Now)
                End If
            Else
                File.Copy(sourceCVDBFile, backupCVDBPath, True)
                File.SetLastWriteTime(backupCVDBPath, DateTime.Now)
            End If
        Catch ex As Exception
            ' Local backup failures are only logged; BackupDatabase still returns True because the
            ' upload finished.
            ServiceLog.RecordMessage(ex, [String].Format("Failed to do CVDB database file local backup at {0}.", backupCVDBPath) _
          , "{69F10DC8-3EEE-435C-83B3-476599CB5F61}")
        End Try
    End Sub
End Class
