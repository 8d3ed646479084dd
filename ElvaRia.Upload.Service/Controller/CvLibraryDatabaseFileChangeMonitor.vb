' Watches the library server's database file and starts or stops the sync schedule based on the
' file's last write time and the schedule configuration. StartMonitoring records the file path and
' current write time, then creates a timer that repeats the check every minute by default, and
' runs one check at once. Each check first tries to take an access token, and a tick that does not
' get it does nothing. A check starts sync once a change is followed by a tick with no new change,
' or after ten ticks when RunPeriodically is set. ScheduleConfig and ProcessHost must be assigned
' before StartMonitoring, and Dispose halts the timer and disposes the hosted services.
Imports System.ComponentModel
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Service.Log
Imports System.IO
Imports ElvaRia.Upload.Components.Data.Schedule
Imports FenviNor
Imports System.ComponentModel.Design
Imports System.Threading

Namespace Controller
Friend Class CvLibraryDatabaseFileChangeMonitor
    Implements IDisposable
    Implements IServiceProvider
    Implements IScheduleInvoker

    Private disposed As Boolean
#Region " Services "


    ''' <summary>
    ''' Container for all the services hosted by this object
    ''' </summary>
    Protected services As ServiceContainer


#End Region

    ''' <summary>
    ''' Default timer period in milliseconds, used only when no period has been set.
    ''' </summary>
    Const MONITOR_WAIT_TIME As Integer = 60000
    Protected libInfo As ILibraryServerInfo = CvSyncState.LibraryInfo

    Private _dataAccessToken As Integer
    Private _processTimer As Threading.Timer
    Private _processTimerDueTime As Integer
    Private _processTimerPeriod As Integer

    Private _dbFilePath As String
    Private _dbFileChangeTime As Long
    Private _dbFileChanged As Boolean
    ''' <summary>
    ''' Counts ready ticks that did not start sync, for RunPeriodically; it is reset whenever sync
    ''' starts.
    ''' </summary>
    Private _counter As Integer = 0

#Region "Public Properties"


    Public Property ScheduleConfig As CvScheduleConfigure Implements IScheduleInvoker.ScheduleConfig
    Public Property ProcessHost As CvProcessControllerHost Implements IScheduleInvoker.ProcessHost


    Public Property RunPeriodically As Boolean = False


#End Region


    Public Sub New(parentProvider As IServiceProvider)
        disposed = False
        _dbFileChanged = False
        _dbFileChangeTime = DateTime.MinValue.Ticks
        _dataAccessToken = 0
        ' A value of -1 means unset, so StartMonitoring computes the due time and period itself.
        _processTimerDueTime = -1
        _processTimerPeriod = -1
        Me.services = New ServiceContainer(parentProvider)
    End Sub

    Protected Overridable Sub InitializeDatabaseFileInfo()
        Using c As New CvNetEx
            _dbFilePath = c.GetLibraryServerDatabasePath
            Dim fi As New IO.FileInfo(_dbFilePath)
            _dbFileChangeTime = fi.LastWriteTimeUtc.Ticks
            ' Set to True so the first check with an unchanged write time starts sync at once,
            ' provided the schedule is ready and the host is idle.
            _dbFileChanged = True
        End Using
    End Sub

    ''' <summary>
    ''' Start monitoring.
    ''' </summary>
    Public Overridable Sub StartMonitoring() Implements IScheduleInvoker.StartMonitoring
        Try
            InitializeDatabaseFileInfo()

            If _processTimerPeriod < 0 Then
                _processTimerPeriod = CvLibraryDatabaseFileChangeMonitor.MONITOR_WAIT_TIME
            End If
            If _processTimerDueTime < 0 Then
                ' The first fire is delayed by the current millisecond clock modulo the period; if
                ' that remainder is 25000, the first timed callback comes 25 seconds after start.
                Dim currentTime As Long = CLng(DateTime.Now.Ticks / TimeSpan.TicksPerMillisecond)
                _processTimerDueTime = CInt(currentTime Mod _processTimerPeriod)
            End If

            _processTimer = New Threading.Timer(AddressOf WaitForLibraryFileChangesCallbackOrTimeout, Nothing, _processTimerDueTime, _processTimerPeriod)
            ' Runs one check on the calling thread without waiting for the timer's first fire.
            WaitForLibraryFileChangesCallbackOrTimeout(Nothing)
        Catch ex As Exception
            If Not TypeOf ex Is Threading.ThreadAbortException Then
                ServiceLog.RecordMessage(ex, "An error occurred while starting to monitor database file changes.", "{EEEA0023-413E-4790-9222-0B2003259F34}")
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Stop monitoring.
    ''' </summary>
    Protected Overridable Sub StopMonitoring()
        If _processTimer IsNot Nothing Then
            ' Halts further fires before the timer is disposed.
            _processTimer.Change(-1, -1)
            _processTimer.Dispose()
            _processTimer = Nothing
        End If
    End Sub


#Region " Dispose "

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            ' The timer is stopped before the services are disposed, so no new callbacks are
            ' scheduled after teardown begins.
            StopMonitoring()
            Try
                If services IsNot Nothing Then
                    services.Dispose()
                End If
                services = Nothing
            Catch
            End Try
        End If
    End Sub
#End Region

#Region "IServiceProvider Implementation"

    Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
        ' Returns Nothing once Dispose has cleared the container.
        If services IsNot Nothing Then
            Return services.GetService(serviceType)
        End If
        Return Nothing
    End Function


#End Region

#Region "IScheduleInvoker Implementation"
    ''' <summary>
    ''' Returns True when either list holds an item with no equal in the other, using a left
    ''' anti-join in both directions. Duplicate counts are ignored, so {1,1,2} against {1,2} reports
    ''' no change.
    ''' </summary>
    Protected Shared Function IsListChanged(Of T)(currentList As List(Of T), lastList As List(Of T)) As Boolean


        Dim added = From newItem In currentList Group Join lastItem In lastList On newItem Equals lastItem Into lastItemGroup = Group
                    From lastItemInGroup In lastItemGroup.DefaultIfEmpty() _
                          Where lastItemInGroup Is Nothing _
                          Select newItem

        Dim removed = From lastItem In lastList Group Join newItem In currentList On lastItem Equals newItem Into newItemGroup = Group
                      From newItemInGroup In newItemGroup.DefaultIfEmpty() _
                            Where newItemInGroup Is Nothing _
                            Select lastItem

        If added IsNot Nothing AndAlso added.Any Then
            Return True
        End If

        If removed IsNot Nothing AndAlso removed.Any Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Same two-way anti-join for Long lists, with -1 standing for a missing match.
    ''' </summary>
    Protected Shared Function IsListChanged(currentList As List(Of Long), lastList As List(Of Long)) As Boolean


        Dim added = From newItem In currentList Group Join lastItem In lastList On newItem Equals lastItem Into lastItemGroup = Group
                    From lastItemInGroup In lastItemGroup.DefaultIfEmpty(-1L) _
                          Where lastItemInGroup = -1L _
                          Select newItem

        Dim removed = From lastItem In lastList Group Join newItem In currentList On lastItem Equals newItem Into newItemGroup = Group
                      From newItemInGroup In newItemGroup.DefaultIfEmpty(-1L) _
                            Where newItemInGroup = -1L _
                            Select lastItem

        If added IsNot Nothing AndAlso added.Any Then
            Return True
        End If

        If removed IsNot Nothing AndAlso removed.Any Then
            Return True
        End If

        Return False
    End Function


    Protected Overridable Function TryToStartSyncSchedule() As Boolean
        ' Invokes the start delegate only when the host is idle; it returns True in either case,
        ' so the caller always clears the change flag.
        If ProcessHost.Running = False Then
            ScheduleConfig.StartSyncScheduleDelegate.Invoke()
        End If
        Return True
    End Function

    Protected Overridable Function TryToStopSyncSchedule() As Boolean
        ' Invokes the stop delegate only when the host is running, and always returns True.
        If ProcessHost.Running = True Then
            ScheduleConfig.StopSyncScheduleDelegate.Invoke()
        End If
        Return True
    End Function

#End Region

    Private Sub WaitForLibraryFileChangesCallbackOrTimeout(ByVal state As Object)

        ' A zero wait means an overlapping timer tick skips this check instead of queuing behind
        ' the one in progress.
        Dim haveDataAccess As Boolean = ThreadSafeAccessor.AcquireAccess(_dataAccessToken, 0)
        If haveDataAccess Then

            Dim startSync As Boolean = False
            Dim stopSync As Boolean = False
            Try
                Dim scheduleSetting As ScheduleSettings = ScheduleConfig.ScheduleSettings

                ' File changes are only examined while sync may start and the host is idle;
                ' otherwise the stop condition is checked.
                If ScheduleConfig.IsReadyToStartSync(scheduleSetting) AndAlso ProcessHost.Running = False Then
                    Dim fi As New System.IO.FileInfo(_dbFilePath)
                    Dim LocalDbLastChangeTime As Long = fi.LastWriteTimeUtc.Ticks
                    ' A new write time is recorded but does not start sync yet. Sync starts on a
                    ' later tick that sees the same time, so the file must stay unchanged for one
                    ' period: a write before tick 1 is seen there, and tick 2 starts sync.
                    If _dbFileChangeTime <> LocalDbLastChangeTime Then
                        _dbFileChanged = True
                        _dbFileChangeTime = LocalDbLastChangeTime
                    Else
                        If _dbFileChanged Then
                            startSync = True
                        End If
                    End If
                    If RunPeriodically AndAlso startSync = False Then
                        _counter += 1
                        ' With RunPeriodically set, the tenth ready tick without a start starts
                        ' sync anyway, which is about ten minutes at the default period.
                        If _counter = 10 Then
                            startSync = True
                        End If
                    End If

                ElseIf ScheduleConfig.IsReadyToStopSync(scheduleSetting) Then
                    stopSync = True
                End If

                If startSync Then
                    If TryToStartSyncSchedule() Then
                        _dbFileChanged = False
                    End If
                    ' Any start resets the periodic count, so the next forced start is ten ticks
                    ' away.
                    _counter = 0
                ElseIf stopSync Then
                    TryToStopSyncSchedule()
                End If
            Catch ex As Threading.ThreadAbortException
                ' Thread aborts are rethrown and not logged, and the Finally block still returns
                ' the access token.
                Throw
            Catch ex As Exception

                ServiceLog.RecordMessage(ex, $"An error occurred while handling library database file changes or timeout event. File: {_dbFilePath}", "{91F49831-B5BF-41de-9359-D27AD688CD56}")
            Finally
                If haveDataAccess Then ThreadSafeAccessor.ReturnAccess(_dataAccessToken)
            End Try
        End If

    End Sub

End Class
End Namespace
