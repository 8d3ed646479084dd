' Keeps content licensing of the video library current. A 16-minute polling timer watches the
' licence files for changes, and a one-shot timer fires at the earliest upcoming licence expiry.
' Both paths call StartLicensingSchdule, which re-arms the expiry timer, and
' CvLibraryData.ResetDataSourceData. FilterExpiredLicensedRecords runs a LocalContentValidator
' over a library data set, and its abort or completion handler deletes licensed video rows that no
' unexpired licence covers. Integer flags switched with Interlocked make a concurrent or
' overlapping call return at once instead of running twice.
Imports System.IO
Imports System.Threading
Imports ElvaRia.Data.Local
Imports ElvaRia.License
Imports ElvaRia.License.Validator
Imports BrireRen.Data

Imports FenviNor

''' <summary>
''' All members are Shared, so the timers, flags and snapshot exist once per process.
''' </summary>
Friend Class CvContentLicenceManager

    ''' <summary>
    ''' Used as both the first due time and the period of the file watcher, in milliseconds: 960000
    ''' / 60000 = 16 minutes.
    ''' </summary>
    Private Const LICENCE_WATCH_FREQUENCE As Integer = 960000
    ''' <summary>
    ''' Snapshot from the previous check, replaced only when a change is detected.
    ''' </summary>
    Private Shared lastLicenceFileInfoList As List(Of CvLicenceFileInfo)
    ''' <summary>
    ''' Set to 1 once and never cleared, so the watcher can be set up only once.
    ''' </summary>
    Private Shared licenceFileWatcherInitialized As Integer
    ''' <summary>
    ''' 1 while a watcher tick runs, so a tick that starts during a slow scan returns instead of
    ''' overlapping it.
    ''' </summary>
    Private Shared licenceFileWatcherWorking As Integer
    Private Shared licenceFileWatcher As Threading.Timer
    ''' <summary>
    ''' Reentrancy guard for StartLicensing, the expiry timer's callback.
    ''' </summary>
    Private Shared restartingLicensing As Integer
    ''' <summary>
    ''' Guard for StartLicensingSchdule: a concurrent call returns without scheduling, so its
    ''' request is dropped, not queued.
    ''' </summary>
    Private Shared initializingSchedule As Integer
    ''' <summary>
    ''' One-shot timer aimed at the earliest licence expiry. It is created on first use and
    ''' afterwards reused through Change.
    ''' </summary>
    Private Shared licensingTimer As Threading.Timer
    ''' <summary>
    ''' Cap on the due time: 2^31 - 2 = 2,147,483,646 ms, about 24.8 days.
    ''' </summary>
    Private Shared ReadOnly TIMER_MAX_TIMEOUT As Long = CType((Math.Pow(2, 31) - 2), Long)

    Public Shared Sub InitializeLicenceFileWatcher()
        ' Only the first caller flips the flag from 0 to 1, so later calls create no second timer.
        If Interlocked.CompareExchange(licenceFileWatcherInitialized, 1, 0) <> 0 Then
            Return
        End If

        ' The baseline is taken before the timer starts, so the first tick reports only changes
        ' made after initialization. The expiry timer is not armed here; only
        ' StartLicensingSchdule arms it.
        lastLicenceFileInfoList = GetLicenceFileInfoList()

        licenceFileWatcherWorking = 0
        licenceFileWatcher = New Threading.Timer(AddressOf LicenceFileWatcher_WaitCallbackOrTimeout, Nothing, _
                                                 LICENCE_WATCH_FREQUENCE, LICENCE_WATCH_FREQUENCE)

    End Sub

    ''' <summary>
    ''' Keeps the full path and last-write ticks of each listed file that exists and is non-empty. A
    ''' file truncated to zero bytes therefore drops out, and the comparison treats it as removed.
    ''' </summary>
    Private Shared Function GetLicenceFileInfoList() As List(Of CvLicenceFileInfo)
        Dim licensee As New CustomInfo() With {.SchoolName = GetLibraryLicenceName()}

        Dim local = New LocalLicenceRepository() With {.Licensee = licensee}
        Dim licenceFileList = local.GetFullLicenceFileList()

        Dim licenceFileInfoList As New List(Of CvLicenceFileInfo)()
        For Each filePath In licenceFileList
            Dim fi As New FileInfo(filePath)
            If fi.Exists AndAlso fi.Length > 0 Then
                licenceFileInfoList.Add(New CvLicenceFileInfo() With {.FilePath = fi.FullName,
                                                                      .LastWriteTime = fi.LastWriteTime.Ticks})
            End If
        Next

        Return licenceFileInfoList
    End Function

    ''' <summary>
    ''' Matches snapshot entries by FilePath in three passes and returns True at the first
    ''' difference. E.g. old {a:1, b:2} and new {a:3, c:5}: the first pass finds a's changed
    ''' timestamp. With equal timestamps, the second pass would catch c and the third would catch b.
    ''' </summary>
    Private Shared Function IsLicenceFileChanged(ByVal newLicenceFileList As List(Of CvLicenceFileInfo), _
                                                 ByVal oldLicenceFileList As List(Of CvLicenceFileInfo)) As Boolean

        ' Inner join on path: files in both snapshots whose last-write ticks differ.
        Dim addedLicenceFileCount = (From newLicenceFileInfo In newLicenceFileList _
                                    Join oldLicenceFileInfo In oldLicenceFileList _
                                        On newLicenceFileInfo.FilePath Equals oldLicenceFileInfo.FilePath _
                                    Where newLicenceFileInfo.LastWriteTime <> oldLicenceFileInfo.LastWriteTime _
                                    Select newLicenceFileInfo).Count()

        If addedLicenceFileCount > 0 Then
            Return True
        End If

        ' Left join from new to old: paths present now that the old snapshot lacked.
        Dim deletedLicenceFileCount = (From newLicenceFileInfo In newLicenceFileList _
                                    Group Join oldLicenceFileInfo In oldLicenceFileList _
                                        On newLicenceFileInfo.FilePath Equals oldLicenceFileInfo.FilePath _
                                    Into jointNewLicenceFileInfoGroup = Group _
                                    From jointOldLicenceFileInfo In jointNewLicenceFileInfoGroup.DefaultIfEmpty() _
                                    Where jointOldLicenceFileInfo Is Nothing _
                                    Select newLicenceFileInfo).Count()
        If deletedLicenceFileCount > 0 Then
            Return True
        End If

        ' Left join from old to new: paths that were present before but are now gone or empty.
        Dim modifiedLicenceFileCount = (From oldLicenceFileInfo In oldLicenceFileList _
                                    Group Join newLicenceFileInfo In newLicenceFileList _
                                        On oldLicenceFileInfo.FilePath Equals newLicenceFileInfo.FilePath _
                                    Into jointOldLicenceFileInfoGroup = Group _
                                    From jointNewLicenceFileInfo In jointOldLicenceFileInfoGroup.DefaultIfEmpty() _
                                    Where jointNewLicenceFileInfo Is Nothing _
                                    Select oldLicenceFileInfo).Count()
        If modifiedLicenceFileCount > 0 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Exceptions are logged rather than escaping the timer thread. Finally clears the working
    ''' flag, so a failed tick does not block later ones.
    ''' </summary>
    Private Shared Sub LicenceFileWatcher_WaitCallbackOrTimeout(ByVal state As Object)
        If Interlocked.CompareExchange(licenceFileWatcherWorking, 1, 0) <> 0 Then
            Return
        End If

        Try
            Dim newLicenceFileInfoList = GetLicenceFileInfoList()
            If IsLicenceFileChanged(newLicenceFileInfoList, lastLicenceFileInfoList) Then
                ' The snapshot is replaced before the follow-up calls. If ResetDataSourceData
                ' throws, later ticks treat the change as handled and do not retry it.
                lastLicenceFileInfoList = newLicenceFileInfoList
                StartLicensingSchdule()

                CvLibraryData.ResetDataSourceData()
            End If
        Catch ex As Exception
            ServerLog.Log(ex.ToString())
        Finally
            Interlocked.Exchange(licenceFileWatcherWorking, 0)
        End Try

    End Sub

    ''' <summary>
    ''' Stops the existing timer first. If SetupLicensingSchedule then finds no unexpired licence,
    ''' the timer stays stopped and nothing fires until another call schedules it.
    ''' </summary>
    Public Shared Sub StartLicensingSchdule()
        If Interlocked.CompareExchange(initializingSchedule, 1, 0) <> 0 Then
            Return
        End If

        Try

            If licensingTimer IsNot Nothing Then
                licensingTimer.Change(Threading.Timeout.Infinite, Threading.Timeout.Infinite)
            End If

            SetupLicensingSchedule()

        Catch ex As Exception
            ServerLog.Log(ex.ToString())
        Finally
            Interlocked.Exchange(initializingSchedule, 0)
        End Try

    End Sub

    ''' <summary>
    ''' Considers only activation entries with at least one content licence and one content library.
    ''' Returns True when some licence has not yet expired.
    ''' </summary>
    Private Shared Function SetupLicensingSchedule() As Boolean
        Dim currDateTime = DateTime.Now

        ' The query is deferred and enumerated twice, by Count and Min. The single currDateTime
        ' gives both passes the same cut-off. ExpireDate <> Nothing excludes the default DateTime.
        Dim validLicenceList = (From licenceData In (New LocalLicenceRepository()).GetActivationData() _
                                Where licenceData.ContentLicenses IsNot Nothing AndAlso licenceData.ContentLicenses.Length > 0 AndAlso _
                                      licenceData.ContentLibraries IsNot Nothing AndAlso licenceData.ContentLibraries.Length > 0 _
                                From licence In licenceData.ContentLicenses _
                                Where (
                                    licence.ExpireDate <> Nothing AndAlso licence.ExpireDate >= currDateTime) _
                                Select licence)

        If validLicenceList.Count() > 0 Then
            ' get next licensing datetime
            Dim nextExpireDate = validLicenceList.Min(Function(lic) lic.ExpireDate)
            ' VB's / yields a Double, which is rounded on conversion to Long. Since ExpireDate >=
            ' now, the value is never negative, and 0 fires at once. E.g. 2 hours ahead:
            ' 72,000,000,000 ticks / 10,000 = 7,200,000 ms.
            Dim nextTimer As Long = CType(((nextExpireDate.Ticks - currDateTime.Ticks) / TimeSpan.TicksPerMillisecond), Long)

            ' -1 makes the timer one-shot; each firing reschedules through StartLicensing.
            Dim periodTimer As Long = -1
            ' E.g. an expiry 40 days away is 3,456,000,000 ms, which is above the cap. The timer
            ' fires after about 24.8 days, and that firing recalculates the rest.
            If nextTimer > TIMER_MAX_TIMEOUT Then
                nextTimer = TIMER_MAX_TIMEOUT
            End If

            If licensingTimer Is Nothing Then
                ' create timer
                licensingTimer = New Threading.Timer(Sub()
                                                         StartLicensing()
                                                     End Sub, Nothing, nextTimer, periodTimer)
            Else
                ' update timer
                licensingTimer.Change(nextTimer, periodTimer)
            End If

            ' there are valid licences
            Return True
        End If

        ' no valid licence
        Return False
    End Function

    ''' <summary>
    ''' Calls ResetDataSourceData, then re-arms the timer for the next expiry. If the watcher is
    ''' scheduling at that moment, StartLicensingSchdule's own flag drops this reschedule.
    ''' </summary>
    Private Shared Sub StartLicensing()
        If Interlocked.CompareExchange(restartingLicensing, 1, 0) <> 0 Then
            Return
        End If

        Try

            CvLibraryData.ResetDataSourceData()

            StartLicensingSchdule()

        Catch ex As Exception
            ServerLog.Log(ex.ToString())
        Finally
            Interlocked.Exchange(restartingLicensing, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Uses a fresh validator and repository on every call, so handlers never pile up on one
    ''' instance. All record removal happens in the handlers, which act on the validator's
    ''' DataSource.
    ''' </summary>
    Public Shared Sub FilterExpiredLicensedRecords(ByVal datasource As LibraryDataSource)

        Dim licensee As New CustomInfo() With {.SchoolName = GetLibraryLicenceName()}
        Dim local = New LocalLicenceRepository() With {.Licensee = licensee}

        Dim validator = New LocalContentValidator With {.Licensee = licensee, _
                                                        .DataSource = datasource.RawData, _
                                                        .LicenceRepository = local}
        AddHandler validator.ProcessStarted, AddressOf Validator_ProcessStarted
        AddHandler validator.ProcessAborted, AddressOf Validator_ProcessAborted
        AddHandler validator.ProcessCompleted, AddressOf Validator_ProcessCompleted

        validator.Run()

    End Sub

    Private Shared Sub Validator_ProcessStarted(ByVal sender As Object, ByVal e As EventArgs)

    End Sub

    ''' <summary>
    ''' Ignores an abort with no exception or a ThreadAbortException. Otherwise it logs the error
    ''' and removes every record that requires a licence.
    ''' </summary>
    Private Shared Sub Validator_ProcessAborted(ByVal sender As Object, ByVal e As ContentValidationEventArgs)
        If e.Exception IsNot Nothing AndAlso Not TypeOf (e.Exception) Is Threading.ThreadAbortException Then
            Dim errorMsg As String = Nothing
            ' A LicenseException uses its own message, adding the inner exception only when one
            ' exists. Any other exception gets a generic text.
            If TypeOf e.Exception Is LicenseException Then
                If e.Exception.InnerException Is Nothing Then
                    errorMsg = String.Format("{0} None of the licensed videos will be available to ElvaRia users. ", _
                                             e.Exception.Message())
                Else
                    errorMsg = String.Format("{0} None of the licensed videos will be available to ElvaRia users. Details: {1}", _
                                             e.Exception.Message(), _
                                             e.Exception.InnerException)
                End If
            Else
                errorMsg = String.Format("Error occurred while validating records with licence. None of the licensed videos will be available to ElvaRia users. Details: {0}", _
                                         e.Exception.Message())
            End If

            ServerLog.Log(errorMsg)

            ' delete all records that require a licence
            Dim validator = DirectCast(sender, LocalContentValidator)
            Dim licensedRecordList = LocalLicenceRepository.GetLicensedRecordList(validator.DataSource)
            For Each record In licensedRecordList
                record.Delete()
            Next

            ' Commits the deletions, so the rows leave the data set instead of staying pending as
            ' Deleted.
            validator.DataSource.AcceptChanges()

        End If
    End Sub

    ''' <summary>
    ''' Each later stage has its own Try, so a failure in key refresh or file logging leaves the
    ''' committed filtering in place.
    ''' </summary>
    Private Shared Sub Validator_ProcessCompleted(ByVal sender As Object, ByVal e As ContentValidationEventArgs)
        Try
            Dim validator = DirectCast(sender, LocalContentValidator)

            Dim licensedRecordList = LocalLicenceRepository.GetLicensedRecordList(validator.DataSource)
            Dim validRecordList As New List(Of ElvaRiaVideo.CV_VideosRow)()
            For Each result In e.Results
                If Not result.LicenceExpired AndAlso Not result.Records Is Nothing Then
                    validRecordList.AddRange(result.Records)
                End If
            Next
            ' Distinct uses default equality, so it drops only repeated row objects; the join
            ' below matches by ID anyway.
            Dim distinctValidRecordList = validRecordList.Distinct()

            ' Keeps licensed records with no valid match by ID. E.g. licensed IDs {1, 2, 3} with
            ' valid rows {2, 3, 3}: only record 1 is deleted.
            Dim expiredLicensedRecordList = (From licensedRecord In licensedRecordList _
                                             Group Join validRecord In distinctValidRecordList _
                                                 On licensedRecord.ID Equals validRecord.ID _
                                             Into recordGroup = Group _
                                             From emptyRecord In recordGroup.DefaultIfEmpty() _
                                             Where emptyRecord Is Nothing _
                                             Select licensedRecord)
            For Each record In expiredLicensedRecordList
                record.Delete()
            Next

            ' Commits before RefreshLicenceKeys, so that method gets a data set without the
            ' removed rows.
            validator.DataSource.AcceptChanges()

            Try
                ' Failures here go to the console, not ServerLog, and do not stop the licence-file
                ' logging.
                RefreshLicenceKeys(validator.DataSource)
            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            End Try

            ' log corrupted/invalid licence file(s)
            Try
                ' The cast relies on FilterExpiredLicensedRecords having set a
                ' LocalLicenceRepository.
                Dim licenceRepository = DirectCast(validator.LicenceRepository, LocalLicenceRepository)
                For Each corruptedLicenceFile In licenceRepository.CorruptedLicenceFiles
                    ServerLog.Log(String.Format("Licence file is corrupted: {0}.", corruptedLicenceFile))
                Next
                For Each invalidLicenceFile In licenceRepository.InvalidLicenceFiles
                    ServerLog.Log(String.Format("Licence file format is not valid: {0}.", invalidLicenceFile))
                Next
            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            End Try

            Console.WriteLine("Content licences validated.")

        Catch ex As Exception
            ServerLog.Log(String.Format("Error occurred while filtering licensed record. {0}", ex.ToString()))
        End Try
    End Sub

    ''' <summary>
    ''' Writes the CV_Videos table back to the database file only when LicenseContent returns at
    ''' least one item. Using disposes db afterwards.
    ''' </summary>
    Private Shared Sub RefreshLicenceKeys(ByVal dsLib As FenviNor.ElvaRiaVideo)
        Dim updatedXml = LocalContentLicenser.LicenseContent(GetLibraryLicenceKey(), dsLib)
        If updatedXml.Count() > 0 Then
            Using db As New FenviNor.Database(LibraryInfo.DatabaseFilePath)
                Dim libraryDataSet As DataSet = dsLib
                db.Update(libraryDataSet, "CV_Videos")
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Used as the licensee's SchoolName wherever a repository or validator is built here.
    ''' </summary>
    Private Shared Function GetLibraryLicenceName() As String
        Return RegistryUtil.GetRegistryValue("School Name")
    End Function

    ''' <summary>
    ''' Key passed to LocalContentLicenser in RefreshLicenceKeys.
    ''' </summary>
    Private Shared Function GetLibraryLicenceKey() As String
        Return RegistryUtil.GetRegistryValue("License Key")
    End Function


End Class
