Imports System.IO
Imports System.Threading
Imports System.Security.Principal
Imports FenviNor.Log
Imports SelvoRa

''' <summary>
''' Controls over all backup operations.
''' </summary>
''' <remarks></remarks>
Friend Class BackupController
    Implements IDisposable

    ''' <summary>
    ''' Checks if there is any schedule every 30 mins or when config file changes.
    ''' </summary>
    ''' 
    Private Const SCHEDULE_CHECK_FREQUENCY As Integer = 30 * 60 * 1000
    ''' <summary>
    ''' Delay 10 minus to start. 
    ''' </summary>
    ''' 
    Private Const DEFAULT_DELAY_START As Integer = 10 * 60 * 1000
    ''' <summary>
    ''' Prevent duplicate access to start backup process.
    ''' </summary>
    ''' <remarks></remarks>
    Private procLock As Integer = 0
    ''' <summary>
    ''' Timer for checking backup schedule.
    ''' </summary>
    ''' 
    Private procTimer As Threading.Timer = Nothing
    ''' <summary>
    ''' Thread for running backup process.
    ''' </summary>
    ''' 
    Private procThread As Thread = Nothing
    ''' <summary>
    ''' Config file changed synchronization.
    ''' </summary>
    ''' <remarks></remarks>
    Private configFileChanged As Boolean = True    'always get config first time
    ''' <summary>
    ''' Synchronization lock of the config file change event.
    ''' </summary>
    ''' <remarks></remarks>
    Private configAccessLock As Integer = 0
    ''' <summary>
    ''' Configuration file path.
    ''' </summary>
    Private configFilePath As String = Nothing
    ''' <summary>
    ''' Watches the configuration file change events
    ''' </summary>
    ''' <remarks></remarks>
    Private configFileWatcher As FileSystemWatcher = Nothing

    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The watcher is stopped first so no config event can restart the timer or a backup thread
        ' during teardown. Later calls do nothing.
        If Not Me.disposedValue Then
            StopConfigurationFileWatcher()
            StopTimer()
            TryToStopBackupProcess()
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    ''' <summary>
    ''' Initialseds backup process.
    ''' </summary>
    ''' 
    Public Sub InitializeBackupProcess()
        Try
            ' StopTimer always leaves procTimer as Nothing, so calling it again is harmless.
            StopTimer() 'Just in case there is an old timer running

            ' Sets the calling thread's principal to the Windows account the process runs under.
            Thread.CurrentPrincipal = New WindowsPrincipal(WindowsIdentity.GetCurrent)

            ' Initializes the configuration file watcher
            InitializeConfigurationFileWatcher()

            ' The first check waits for the computed delay, then repeats every 30 minutes on a
            ' thread-pool thread.
            procTimer = New Threading.Timer(AddressOf TryToStartBackupProcessInThread, Nothing, GetDelayStartTime(), SCHEDULE_CHECK_FREQUENCY)
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Calculates delay start information. If config file or scheduled time has been changed, delay start time will be updated.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDelayStartTime() As Integer
        Try
            'Check config file
            If CvBackupConfiguration.DoesConfigurationFileExist Then
                Dim config As SelvoRa.CvBackupConfiguration = New SelvoRa.CvBackupConfiguration()
                config.LoadConfiguration()
                If config.IsScheduled Then
                    If config.ScheduleTime > Date.Now Then
                        ' Time left until ScheduleTime in milliseconds, modulo the check interval,
                        ' so that one of the later 30-minute ticks lands on the scheduled moment.
                        ' For example, 75 minutes to go gives 75 mod 30 = 15, so the ticks fall at
                        ' 15, 45 and 75 minutes. The result is always below
                        ' SCHEDULE_CHECK_FREQUENCY, so it fits in an Integer.
                        Return CType(((New Date(config.ScheduleTime.Ticks - Date.Now.Ticks)).Ticks / TimeSpan.TicksPerMillisecond Mod (SCHEDULE_CHECK_FREQUENCY)), Integer)
                    End If
                    ' The scheduled time has already passed, so the first check fires at once.
                    Return 0
                End If
            End If
            ' There is no config file or no schedule, so the first check waits the default 10
            ' minutes.
            Return DEFAULT_DELAY_START

        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{9DC95689-DEFB-4589-A28E-AB16C76BF194}")
            Return DEFAULT_DELAY_START
        End Try
    End Function

    ''' <summary>
    ''' Stops the timer.
    ''' </summary>
    Private Sub StopTimer()
        Try
            If procTimer IsNot Nothing Then
                procTimer.Dispose()
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        Finally
            procTimer = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Updates the timer.
    ''' </summary>
    ''' 
    Private Sub UpdateTimer()
        'Update the timer
        Try
            ' Recomputes the first-check delay from the reloaded config. If no timer exists, the
            ' exception is caught and logged to the console.
            procTimer.Change(GetDelayStartTime(), SCHEDULE_CHECK_FREQUENCY)
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Initializes the logger
    ''' </summary>
    Private Sub InitializeLogger()
        Try
            Dim logfile As CvLog = New CvLog()
            LoggerManager(Of CvLogger).InitializeLogger()
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Initializes the configuration file watcher
    ''' </summary>
    Private Sub InitializeConfigurationFileWatcher()
        Try
            configFilePath = CvBackupConfiguration.GetConfigurationFilePath
            ' The watcher covers every file with the config's extension in its folder, so each
            ' handler compares FullPath with configFilePath before acting.
            configFileWatcher = New FileSystemWatcher(Path.GetDirectoryName(configFilePath), String.Format("*{0}", Path.GetExtension(configFilePath)))
            AddHandler configFileWatcher.Changed, AddressOf OnConfigurationDirectoryChanged
            AddHandler configFileWatcher.Deleted, AddressOf OnConfigurationDirectoryDeleted
            AddHandler configFileWatcher.Created, AddressOf OnConfigurationDirectoryCreated
            AddHandler configFileWatcher.Renamed, AddressOf OnConfigurationDirectoryRenamed
            configFileWatcher.IncludeSubdirectories = False
            configFileWatcher.EnableRaisingEvents = True
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Handles the method that when the configuration file is changed.
    ''' </summary>
    ''' <param name="sender">Event source.</param>
    ''' <param name="e">Event arg.</param>
    ''' <remarks></remarks>
    Private Sub OnConfigurationDirectoryChanged(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        ' The gate drops a Changed event that arrives while another is being handled, instead of
        ' queuing it. It is released in Finally even on failure.
        If e.ChangeType = WatcherChangeTypes.Changed AndAlso e.FullPath = configFilePath AndAlso
            Interlocked.CompareExchange(configAccessLock, 1, 0) = 0 Then
            Try
                configFileChanged = True
                ' Nothing means no backup is due now. Unless the last run finished within the last
                ' 30 minutes, any running backup thread is aborted, and the timer is realigned to
                ' the new schedule.
                If GetBackupProcessor() Is Nothing Then ' Neet to be performed
                    If Not DidScheduleJustFinish() Then ' Rescheduled
                        TryToStopBackupProcess()
                    End If
                    UpdateTimer()
                Else
                    ' A backup is due now, so it goes through the same procLock gate as the timer.
                    TryToStartBackupProcessInThread(Nothing)
                End If
            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            Finally
                Interlocked.Exchange(configAccessLock, 0)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Handles the method when the configuration file is created.
    ''' </summary>
    ''' <param name="sender">Event frouce.</param>
    ''' <param name="e">Event arg.</param>
    ''' <remarks></remarks>
    Private Sub OnConfigurationDirectoryCreated(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        Try
            If e.ChangeType = WatcherChangeTypes.Created AndAlso e.FullPath = configFilePath AndAlso
                Interlocked.CompareExchange(configAccessLock, 1, 0) = 0 Then
                Try
                    configFileChanged = True
                    If GetBackupProcessor() Is Nothing Then ' Neet to be performed
                        TryToStopBackupProcess()
                        UpdateTimer()
                    Else
                        TryToStartBackupProcessInThread(Nothing)
                    End If
                Catch ex As Exception
                    Console.WriteLine(ex.ToString())
                Finally
                    Interlocked.Exchange(configAccessLock, 0)
                End Try
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Handles the method when the configuration file is deleted.
    ''' </summary>
    ''' <param name="sender">Event frouce.</param>
    ''' <param name="e">Event arg.</param>
    ''' <remarks></remarks>
    Private Sub OnConfigurationDirectoryDeleted(ByVal sender As Object, ByVal e As FileSystemEventArgs)
        Try
            If e.ChangeType = WatcherChangeTypes.Deleted AndAlso e.FullPath = configFilePath Then
                ' Sets the flag so the next check reports the missing file.
                configFileChanged = True 'Next start, load again
                TryToStopBackupProcess()
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Handles the method when the configuration file is renamed.
    ''' </summary>
    ''' <param name="sender">Event frouce.</param>
    ''' <param name="e">Event arg.</param>
    ''' <remarks></remarks>
    Private Sub OnConfigurationDirectoryRenamed(ByVal sender As Object, ByVal e As RenamedEventArgs)
        Try
            If e.ChangeType = WatcherChangeTypes.Renamed Then
                ' Renaming the config file away is handled like deletion, and renaming a file onto
                ' its path like creation.
                If e.OldFullPath = configFilePath Then
                    configFileChanged = True  'Isn't the config file anymore
                    TryToStopBackupProcess()
                ElseIf e.FullPath = configFilePath Then
                    configFileChanged = True
                    If Interlocked.CompareExchange(configAccessLock, 1, 0) = 0 Then
                        Try
                            If GetBackupProcessor() Is Nothing Then ' Neet to be performed
                                TryToStopBackupProcess()
                                UpdateTimer()
                            Else
                                TryToStartBackupProcessInThread(Nothing)
                            End If
                        Catch ex As Exception

                            Console.WriteLine(ex.ToString())
                        Finally
                            Interlocked.Exchange(configAccessLock, 0)
                        End Try


                    End If
                End If
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Disposes configuration file watcher.
    ''' </summary>
    Private Sub StopConfigurationFileWatcher()
        Try
            If configFileWatcher IsNot Nothing Then
                configFileWatcher.Dispose()
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Handles the timer callback.
    ''' </summary>
    ''' <param name="state">Timer state.</param>
    ''' <remarks></remarks>
    Private Sub TryToStartBackupProcessInThread(ByVal state As Object)
        Try
            ' Only one start thread may run at a time. Timer ticks and config events that arrive
            ' while it runs are ignored.
            If Interlocked.CompareExchange(procLock, 1, 0) = 0 Then
                procThread = New Thread(AddressOf TryToStartBackupProcess)
                procThread.Start()
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            ' Releases the gate when the thread could not be started, since
            ' TryToStartBackupProcess will never release it.
            Interlocked.Exchange(procLock, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Try to start backup process.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TryToStartBackupProcess()
        Dim backupProcessor As CVBackup = Nothing
        Try
            backupProcessor = GetBackupProcessor()


            If backupProcessor IsNot Nothing Then

                ' Handlers are attached before BeginBackup so the Started event is not missed.
                AddHandler backupProcessor.ProcedureAborted, AddressOf OnBackupAborted

                AddHandler backupProcessor.ProcedureFinished, AddressOf OnBackupFinished

                AddHandler backupProcessor.ProcedureStarted, AddressOf OnBackupStarted

                backupProcessor.BeginBackup()
            End If

        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        Finally
            ' Released once BeginBackup returns or throws, so the next tick or config event can
            ' try again.
            Interlocked.Exchange(procLock, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Tries to stop any operation on the backup processor.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub TryToStopBackupProcess()
        Try
            If procThread IsNot Nothing Then
                ' Abort raises ThreadAbortException in the backup thread. The field is cleared
                ' even if Abort throws.
                procThread.Abort()
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        Finally
            procThread = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Check if backup daemon is required to peroform an backup operation.
    ''' </summary>
    Private Function GetBackupProcessor() As CVBackup
        Dim scheduledTime As Date = Date.MinValue
        Dim configFilePath As String = Nothing
        Dim config As CvBackupConfiguration = Nothing
        Try
            configFilePath = CvBackupConfiguration.GetConfigurationFilePath()
            ' A missing path or file is logged only on the first check after a change, because the
            ' flag is cleared below whether or not anything was loaded.
            If configFileChanged AndAlso String.IsNullOrEmpty(configFilePath) Then
                LoggerManager(Of CvLogger).RecordMessage(Nothing, "Cannot get configuration file path info.", "{74C097F0-A628-4D96-8A64-E4EE32BDCB9A}")
            ElseIf configFileChanged AndAlso Not File.Exists(configFilePath) Then
                LoggerManager(Of CvLogger).RecordMessage(Nothing, String.Format("Cannot find configuration file path {0}", configFilePath), "{1BCE1519-CFA9-4683-935A-9F01F3334868}")
            Else
                config = New CvBackupConfiguration()
                config.LoadConfiguration()
            End If
            ' Cleared even when loading was skipped, so each config change is reported once.
            configFileChanged = False

            If config Is Nothing Then
                Return Nothing
            End If

            If Not config.IsScheduled Then
                Return Nothing
            End If

            'Daily/Weekly/Monthly at ScheduleTime
            If config.LastCompleteTime = Date.MinValue AndAlso config.ScheduleTime <> Date.MinValue Then 'Unfinished, restart then
                If Not IsTimeToStart(config.ScheduleTime) Then 'too early
                    Return Nothing
                End If

                Return New CVBackup()
            Else
                'Major function now determines if this time the operation is triggered by the dispatcher
                If config.ScheduleFrequency = "Daily" Then
                    scheduledTime = config.LastCompleteTime.AddDays(1)
                ElseIf config.ScheduleFrequency = "Weekly" Then
                    scheduledTime = config.LastCompleteTime.AddDays(7)
                ElseIf config.ScheduleFrequency = "Monthly" Then
                    scheduledTime = config.LastCompleteTime.AddMonths(1)
                End If

                ' The date comes from the next due day and the time of day from ScheduleTime. For
                ' example, last completed on day 3 at 23:40, Weekly, schedule 02:00 gives day 10
                ' at 02:00. AddMonths clamps to the month end, so the 31st becomes the 30th in a
                ' 30-day month.
                scheduledTime = New Date(scheduledTime.Year, scheduledTime.Month, scheduledTime.Day, config.ScheduleTime.Hour, config.ScheduleTime.Minute, config.ScheduleTime.Second)

                If scheduledTime <= Date.Now Then
                    Return New CVBackup()
                End If
            End If

        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            Return Nothing

        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Checks if it is time to start. 
    ''' </summary>
    ''' <param name="targetTime">The scheduled time.</param>
    ''' <returns>True if it is starting time; otherwise false.</returns>
    Private Function IsTimeToStart(ByVal targetTime As Date) As Boolean

        ' A target time that is now or already past starts the backup.
        If targetTime <= Date.Now Then
            Return True

        Else
            Dim fire As Date = targetTime.AddDays(-1)
            fire = fire.AddMilliseconds(SCHEDULE_CHECK_FREQUENCY)
            If fire >= Date.Now Then
                Return True
            Else
                Return False
            End If
        End If

    End Function

    ''' <summary>
    ''' Checks if a backup schedule time has finished.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function DidScheduleJustFinish() As Boolean
        Dim config As CvBackupConfiguration = New CvBackupConfiguration()
        Try
            config.LoadConfiguration()
            If config.IsScheduled Then
                ' A completion within the last 30 minutes counts as just finished, so a config
                ' change in that window does not abort the backup thread.
                If config.LastCompleteTime <> Date.MinValue AndAlso config.LastCompleteTime.AddMilliseconds(SCHEDULE_CHECK_FREQUENCY) > Date.Now Then 'last operation completed successfully, and it was just finished
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Handles the event when backup started.
    ''' </summary>
    ''' <param name="sender">Event source.</param>
    ''' <param name="e">Event arg.</param>
    ''' <remarks></remarks>
    Private Sub OnBackupStarted(ByVal sender As Object, ByVal e As EventArgs)
        LoggerManager(Of CvLogger).RecordMessage(Nothing, "Backup started.", "{C0064119-3BE5-4AD4-8092-82258B3777C9}")
    End Sub

    ''' <summary>
    ''' Handles the event when backup aborted.
    ''' </summary>
    ''' <param name="sender">Event source.</param>
    ''' <param name="e">Event arg.</param>
    ''' <remarks></remarks>
    Private Sub OnBackupAborted(ByVal sender As Object, ByVal e As EventArgs)
        LoggerManager(Of CvLogger).RecordMessage(Nothing, String.Format("Backup aborted. Details in {0}", LoggerManager(Of CvLogger).Logger.LogFilePath), "{3DA4ABA1-9BDB-4D9D-B809-787365D84206}")
    End Sub

    ''' <summary>
    ''' Handles the event when backup finished.
    ''' </summary>
    ''' <param name="sender">Event source.</param>
    ''' <param name="e">Event arg.</param>
    ''' <remarks></remarks>
    Private Sub OnBackupFinished(ByVal sender As Object, ByVal e As EventArgs)
        LoggerManager(Of CvLogger).RecordMessage(Nothing, "Backup finished.", "{7A9F171E-0AEC-443C-83E8-72D28F13A920}")
    End Sub

End Class
