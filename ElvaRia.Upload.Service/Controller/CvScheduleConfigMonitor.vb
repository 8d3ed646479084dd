' Keeps a schedule configuration in step with its file on disk. StartMonitoring registers a
' thread-pool wait on the inherited signal, starts a FileSystemWatcher on the file's directory and
' applies the current settings once. A change or deletion of that exact file sets the signal; the
' callback then reloads the settings and sync state while holding a machine-wide named mutex, so
' two holders of that mutex cannot update at the same time. Dispose unregisters the wait, stops
' the watcher and closes the mutex.
Imports FenviNor
Imports System.IO
Imports System.Threading
Imports ElvaRia.Upload.Service.Log

Namespace Controller
Friend Class CvScheduleConfigMonitor

    Inherits CvController
    Implements IScheduleInvoker

    ''' <summary>
    ''' The Global\ prefix puts the mutex in the machine-wide namespace, so it is shared across
    ''' sessions and not only within this process.
    ''' </summary>
    Private Const GLOBAL_MUTEX_ID As String = "Global\{132A75AB-8EA3-4993-995A-0BD329AF4703}"
    Private Const MAX_MUTEX_WAIT As Integer = 5000

    ''' <summary>
    ''' True while one Changed handler is in its two-second delay. Changed events that arrive in
    ''' that window are dropped.
    ''' </summary>
    Private blSignaling As Boolean = False

    Private hdlConfigWatcher As FileSystemWatcher
    Private hdlProcessLock As Mutex

    Public Property ScheduleConfig As CvScheduleConfigure = Nothing Implements IScheduleInvoker.ScheduleConfig

    Public Property ProcessHost As CvProcessControllerHost Implements IScheduleInvoker.ProcessHost

    Public Sub New()

        hdlProcessLock = New Mutex(False, GLOBAL_MUTEX_ID)
    End Sub

    Public Sub Disposing() Implements IDisposable.Dispose

        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        ' The wait is unregistered and the watcher stopped before ScheduleConfig is cleared and
        ' the mutex closed. An error while closing the mutex is ignored.
        If Not Me.blDisposed Then
            StopMonitoring()
            EndConfigWatching()
            ScheduleConfig = Nothing
            Try

                If Not hdlProcessLock Is Nothing Then hdlProcessLock.Close()
            Catch
            End Try
        End If
        MyBase.Dispose(disposing)
    End Sub

    Public Sub StartMonitoring() Implements IScheduleInvoker.StartMonitoring

        Try
            ' With an infinite timeout the callback runs only when the signal is set, and
            ' executeOnlyOnce False keeps the registration for every later signal. ScheduleConfig
            ' must already be assigned; otherwise the updates below fail and are only logged.
            Me.RegisteredWaitHandle = ThreadPool.RegisterWaitForSingleObject(Me.SignalHandle, AddressOf WaitForConfigMonitorCallbackOrTimeout, Me.ScheduleConfig, System.Threading.Timeout.Infinite, False)
            BeginConfigWatching()
            ScheduleConfig.UpdateScheduleSettings()
            ScheduleConfig.UpdateSyncState(ScheduleConfig.ScheduleSettings)
        Catch tae As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, , "{58C3C7FC-BF87-44C0-B879-FAD4B807044B}")
        End Try
    End Sub

    Private Sub StopMonitoring()

        Try
            Me.RegisteredWaitHandle.Unregister(Nothing)
        Catch tae As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, , "{39492024-D5C7-4877-8396-865FA62FA727}")
        End Try
    End Sub

    Private Sub BeginConfigWatching()

        Try
            ' Any existing watcher is torn down first, so a repeated call leaves one watcher
            ' rather than two. With no configuration or an empty path, no watcher is created.
            EndConfigWatching()
            If Not ScheduleConfig Is Nothing _
                AndAlso Not String.IsNullOrEmpty(ScheduleConfig.ConfigureFileInfo.FullName) Then

                hdlConfigWatcher = New FileSystemWatcher
                hdlConfigWatcher.Path = Path.GetDirectoryName(ScheduleConfig.ConfigureFileInfo.FullName)
                hdlConfigWatcher.NotifyFilter = NotifyFilters.FileName Or NotifyFilters.LastWrite Or NotifyFilters.CreationTime
                ' The filter narrows events by extension only. For example, D:\Data\sched.cfg
                ' gives Path D:\Data and Filter *.cfg, so any .cfg file there raises events, and
                ' the handlers compare the full path.
                hdlConfigWatcher.Filter = "*" & Path.GetExtension(ScheduleConfig.ConfigureFileInfo.FullName)
                AddHandler hdlConfigWatcher.Changed, AddressOf OnConfigFileChanged
                AddHandler hdlConfigWatcher.Deleted, AddressOf OnConfigFileDeleted
                hdlConfigWatcher.EnableRaisingEvents = True
            End If
        Catch tae As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while beginning config watching.", "{F98F9335-BF83-4bf7-BD6E-F2A8366673E9}")
        End Try
    End Sub

    Private Sub EndConfigWatching()

        Try
            If Not hdlConfigWatcher Is Nothing Then
                hdlConfigWatcher.EnableRaisingEvents = False
                RemoveHandler hdlConfigWatcher.Changed, AddressOf OnConfigFileChanged
                RemoveHandler hdlConfigWatcher.Deleted, AddressOf OnConfigFileDeleted
                hdlConfigWatcher.Dispose()
                hdlConfigWatcher = Nothing
            End If
        Catch tae As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while ending config watching.", "{14DE7BC3-EC79-474a-A5DF-0FB94E3B7000}")
        End Try
    End Sub

    Private Sub OnConfigFileChanged(ByVal sender As System.Object, ByVal e As System.IO.FileSystemEventArgs)

        ' The earlier flag value is kept so that only the invocation that set blSignaling clears
        ' it in Finally; a skipped invocation leaves the flag alone.
        Dim blOldSignaling As Boolean = blSignaling
        Try
            If Not blSignaling And Not blDisposed Then

                blSignaling = True
                ' A single save can raise several Changed events. Sleeping two seconds with the
                ' flag set absorbs those repeats before the signal is raised once.
                Thread.Sleep(2000)

                ' The comparison ignores case, and events for other files with the same extension
                ' are ignored.
                If String.Compare(Me.ScheduleConfig.ConfigureFileInfo.FullName, e.FullPath, True) = 0 Then hdlSignal.Set()
            End If
        Catch tae As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while configuring schedule when configure file is changed.", "{8693A723-1711-4f8b-8036-891948F48D36}")
        Finally
            If Not blOldSignaling Then blSignaling = False
        End Try
    End Sub

    Private Sub OnConfigFileDeleted(ByVal sender As System.Object, ByVal e As System.IO.FileSystemEventArgs)

        Try
            If String.Compare(Me.ScheduleConfig.ConfigureFileInfo.FullName, e.FullPath, True) = 0 Then SignalHandle.Set()
        Catch tae As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while configuring schedule when config file is deleted.", "{7F5C7DAE-9F69-4322-9B58-B1F71B95DEC7}")
        End Try
    End Sub

    Private Sub WaitForConfigMonitorCallbackOrTimeout(ByVal state As Object, ByVal [timeout] As Boolean)

        Dim blLockMutex As Boolean = False
        Try
            ' Waits up to MAX_MUTEX_WAIT, 5000 ms. If the mutex is not obtained in that time, the
            ' callback returns without updating anything.
            blLockMutex = hdlProcessLock.WaitOne(MAX_MUTEX_WAIT, False)
            If Not blLockMutex Then Return
            Try
                ScheduleConfig.UpdateScheduleSettings()
                If Not [timeout] Then
                    ScheduleConfig.UpdateSyncState(Me.ScheduleConfig.ScheduleSettings)
                End If
            Finally
                ' The mutex is released only when it was acquired, because releasing a mutex that
                ' is not owned throws.
                If blLockMutex Then Me.hdlProcessLock.ReleaseMutex()
            End Try
        Catch tae As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while handling the main monitor process callback or timeout signal." & vbNewLine &
                                     "Timeout: " & CStr([timeout]), "{B0A5F0DB-78A4-4a9b-B528-A17027A21226}")
        End Try
    End Sub
End Class
End Namespace
