' Decides from a weekly schedule file whether a sync process should be running now, and starts or
' stops it through delegates supplied by the caller. The file path is resolved first, and a
' default file is written when the recorded one is missing. The settings are then loaded lazily
' and cached. ConfigureFileUpToDate compares a fresh look at the file with the cached FileInfo, so
' UpdateScheduleSettings reloads only after the file appears, moves or changes. IsReadyToStartSync
' and IsReadyToStopSync test the current local time against today's window and against the part of
' yesterday's window that runs past midnight, and UpdateSyncState acts on their answers.
Imports System.IO
Imports ElvaRia.Upload.Components.Data.Schedule
Imports ElvaRia.Upload.Service.Log

Class CvScheduleConfigure
    Implements IDisposable

    ''' <summary>
    ''' Upper bound of 30 seconds that ConfigureFileUpToDate waits for the mutex before giving up
    ''' and reporting the file as up to date.
    ''' </summary>
    Private Const MAX_CONFIGURE_ACCESS_WAIT = 30000 'millisecond

    Private blDisposed As Boolean = False
    ''' <summary>
    ''' Unnamed and created unowned, so it serializes file checks only among threads of this
    ''' process; it is closed in Dispose.
    ''' </summary>
    Private hdlMutexAccess As New Threading.Mutex(False)
    ''' <summary>
    ''' Backing field for ScheduleSettings; Nothing means not loaded yet, and both the getter and
    ''' UpdateScheduleSettings treat that as a reason to load.
    ''' </summary>
    Private settings As ScheduleSettings

    ''' <summary>
    ''' Snapshot of the schedule file as last loaded; FileInfo keeps the Exists and LastWriteTime it
    ''' first read until Refresh is called, which is what lets ConfigureFileUpToDate detect later
    ''' edits.
    ''' </summary>
    Public Property ConfigureFileInfo As FileInfo
    Public Property ProcessHost As CvProcessControllerHost
    ''' <summary>
    ''' UpdateSyncState invokes these delegates and reads ProcessHost's type name for its log, so
    ''' all three must be assigned before it runs.
    ''' </summary>
    Public Property StartSyncScheduleDelegate As Action
    Public Property StopSyncScheduleDelegate As Action

    ''' <summary>
    ''' Gets or sets the schedule settings. When no value is set, the settings are loaded from the schedule file.
    ''' </summary>
    ''' <value>The settings.</value>
    Public Property ScheduleSettings As ScheduleSettings
        Get
            ' The first read triggers a load through UpdateScheduleSettings; later reads return
            ' the cached object, even after the file changes, until UpdateScheduleSettings is
            ' called again.
            If settings Is Nothing Then
                UpdateScheduleSettings()
            End If
            Return settings
        End Get
        Set(ByVal value As ScheduleSettings)
            settings = value
        End Set
    End Property

    Public ReadOnly Property Disposed As Boolean
        Get
            Return blDisposed
        End Get
    End Property

    Public Sub New()
        ' Resolving the path may write a default schedule file, so constructing this object can
        ' touch the disk.
        Dim configFilePath As String = CreateConfigureFileIfNotExists()
        ConfigureFileInfo = New FileInfo(configFilePath)
    End Sub

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal blDisposing As Boolean)
        ' A second call skips closing the mutex, and any failure while closing is swallowed so
        ' disposal runs to the end.
        If Not blDisposed Then
            Try
                If hdlMutexAccess IsNot Nothing Then
                    hdlMutexAccess.Close()
                End If
            Catch
                'vb does not need to handle throw exceptions
            End Try
        End If
        blDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(Boolean disposing) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Function ConfigureFileUpToDate() As Boolean
        Dim uptodate As Boolean = True
        Dim configFilePath As String = Nothing
        Dim configFileInfo As FileInfo = Nothing

        Try
            ' If the mutex is not acquired within the wait, uptodate stays True and the file is
            ' treated as unchanged.
            If hdlMutexAccess.WaitOne(MAX_CONFIGURE_ACCESS_WAIT, False) Then
                Try
                    ' A new FileInfo reads the file's current state, unlike the cached
                    ' ConfigureFileInfo; the path is resolved again because the recorded location
                    ' may differ from the one loaded.
                    configFilePath = CreateConfigureFileIfNotExists()
                    configFileInfo = New FileInfo(configFilePath)

                    ' A file now exists where the cached snapshot saw none.
                    If configFileInfo.Exists And (Not ConfigureFileInfo.Exists) Then
                        uptodate = False
                        Exit Try
                    End If

                    If configFileInfo.FullName <> ConfigureFileInfo.FullName Then
                        uptodate = False
                        Exit Try
                    End If

                    ' With the same path and existence, an edit is detected only through a changed
                    ' last-write time.
                    If configFileInfo.LastWriteTime <> ConfigureFileInfo.LastWriteTime Then
                        uptodate = False
                        Exit Try
                    End If

                Finally
                    ' Exit Try still passes through Finally, so the mutex is released on every
                    ' early exit.
                    hdlMutexAccess.ReleaseMutex()
                End Try
            End If
            Return uptodate
        Catch ex As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while checking whether the config file is up to date or not.", "{524C9FC2-3586-45e4-B1E0-DA8E46B064AB}")
            ' On error the file is reported up to date, so the cached settings stay in use.
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Returns the schedule file path to use. With no recorded path, the default path is returned,
    ''' and it is recorded only if a file already exists there; no file is created, so the caller
    ''' can receive a path to a missing file. With a recorded path whose file is missing, the
    ''' predefined default settings are written there and the path is recorded again.
    ''' </summary>
    Private Function CreateConfigureFileIfNotExists() As String
        Dim configFilePath As String = ScheduleManager.GetScheduleFilePath()

        If String.IsNullOrEmpty(configFilePath) Then
            configFilePath = ScheduleManager.GetDefaultScheduleFilePath()
            If File.Exists(configFilePath) Then
                ScheduleManager.SetScheduleFilePath(configFilePath)
            End If
        ElseIf Not File.Exists(configFilePath) Then
            Dim defaultSettings As ScheduleSettings = PredefinedScheduleSettings.GetScheduleSetting(PredefinedScheduleSettings.DefaultOption)

            Using manager As New ScheduleManager
                manager.SetScheduleSettings(defaultSettings, configFilePath)
            End Using

            ScheduleManager.SetScheduleFilePath(configFilePath)
        End If

        Return configFilePath
    End Function

    Public Sub DisplayNextScheduleTime(ByVal syncSettings As ScheduleSettings)

    End Sub

    ''' <summary>
    ''' Returns True when the current local time lies in today's window [start, start + Duration
    ''' hours), or, before today's start, in the part of yesterday's window that runs past midnight.
    ''' Start times use only hour and minute, and Duration is in hours. Errors are logged and give
    ''' False, so a failure never starts the sync.
    ''' </summary>
    Public Function IsReadyToStartSync(ByVal syncSettings As ScheduleSettings) As Boolean
        Dim currentTime As DateTime = DateTime.Now
        Dim currentTimeSpan As System.TimeSpan
        Dim scheduleItemForToday As ScheduleItem

        Try
            If syncSettings Is Nothing Then
                Return False
            End If

            If syncSettings.Frequency = ScheduleFrequency.Never Then
                Return False
            End If

            ' WeekDay never starts on Saturday or Sunday, and DayOff starts only on those two
            ' days, whatever the items say.
            If syncSettings.Frequency = ScheduleFrequency.WeekDay Then
                If currentTime.DayOfWeek = DayOfWeek.Sunday OrElse currentTime.DayOfWeek = DayOfWeek.Saturday Then
                    Return False
                End If
            ElseIf syncSettings.Frequency = ScheduleFrequency.DayOff Then
                If Not (currentTime.DayOfWeek = DayOfWeek.Sunday OrElse currentTime.DayOfWeek = DayOfWeek.Saturday) Then
                    Return False
                End If
            End If

            scheduleItemForToday = Nothing
            ' A day without an entry of its own returns False here, even when yesterday's window
            ' spills into it.
            If syncSettings.ScheduleItems Is Nothing Then
                Return False
            ElseIf syncSettings.ScheduleItems.ContainsKey(currentTime.DayOfWeek) = False Then
                Return False
            Else
                scheduleItemForToday = syncSettings.ScheduleItems(currentTime.DayOfWeek)
            End If

            'Step 1: check whether it is within period
            currentTimeSpan = TimeSpan.FromSeconds(currentTime.Hour * 3600 + currentTime.Minute * 60 + currentTime.Second)
            ' Example: StartTime 22:00 with Duration 4 gives a start of 1320 minutes and an end of
            ' 1560 minutes (26:00), so at 23:30 (84600 s) the test below is True.
            Dim scheduleStartTimeSpan As TimeSpan = TimeSpan.FromMinutes(scheduleItemForToday.StartTime.Hour * 60 + scheduleItemForToday.StartTime.Minute)
            Dim scheduleEndTimeSpan As TimeSpan = TimeSpan.FromMinutes(scheduleStartTimeSpan.TotalMinutes + scheduleItemForToday.Duration * 60)

            ' Half-open here: the end second itself lies outside the window, while
            ' IsReadyToStopSync counts it as inside, so at that exact second neither start nor
            ' stop is reported.
            If scheduleStartTimeSpan.TotalSeconds <= currentTimeSpan.TotalSeconds AndAlso currentTimeSpan.TotalSeconds < scheduleEndTimeSpan.TotalSeconds Then
                Return True
            ElseIf scheduleStartTimeSpan.TotalSeconds > currentTimeSpan.TotalSeconds Then
                Dim scheduleItemForPreviousDay As ScheduleItem = Nothing
                ' Adding 7 before subtracting keeps the result non-negative: Sunday (0) gives
                ' Saturday (6).
                Dim previousDayOfWeek As DayOfWeek = (currentTime.DayOfWeek + 7 - 1) Mod 7

                ' Carry-over from the previous day is honored for WeekDay only when today is
                ' Tuesday to Friday, and for DayOff only on Sunday, from Saturday.
                If syncSettings.Frequency = ScheduleFrequency.WeekDay Then
                    If currentTime.DayOfWeek = DayOfWeek.Sunday OrElse currentTime.DayOfWeek = DayOfWeek.Monday Then
                        Return False
                    End If
                ElseIf syncSettings.Frequency = ScheduleFrequency.DayOff Then
                    If currentTime.DayOfWeek <> DayOfWeek.Sunday Then
                        Return False
                    End If
                End If

                If syncSettings.ScheduleItems.ContainsKey(previousDayOfWeek) Then
                    scheduleItemForPreviousDay = syncSettings.ScheduleItems(previousDayOfWeek)
                Else
                    Return False
                End If

                scheduleEndTimeSpan = TimeSpan.FromMinutes(scheduleItemForPreviousDay.StartTime.Hour * 60 + scheduleItemForPreviousDay.StartTime.Minute + scheduleItemForPreviousDay.Duration * 60)

                ' Continuing the example: at 01:00 (3600 s), with yesterday's window ending at
                ' 93600 s, 93600 - 86400 = 7200 > 3600, so the sync starts. The test is strictly
                ' greater, so the spill-over's end second is excluded.
                If scheduleEndTimeSpan.TotalSeconds - TimeSpan.FromDays(1).TotalSeconds > currentTimeSpan.TotalSeconds Then
                    Return True
                End If
            End If

            Return False
        Catch ex As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while checking whether or not the sync schedule should start immediately.", "{9E6FE881-1ABC-4c26-AC04-369FC4AA972B}")
            Return False
        End Try
    End Function

    Public Function IsReadyToStartSync() As Boolean
        Dim currentScheduleSettings As ScheduleSettings = ScheduleSettings
        Return IsReadyToStartSync(currentScheduleSettings)
    End Function

    ''' <summary>
    ''' Returns True when the sync should stop: no settings, Never, a day the frequency excludes, no
    ''' item for today, or a time outside both today's window and yesterday's spill-over. Errors
    ''' return False, so a failure never stops a running sync.
    ''' </summary>
    Public Function IsReadyToStopSync(ByVal syncSettings As ScheduleSettings) As Boolean
        Dim currentTime As DateTime = DateTime.Now
        Dim currentTimeSpan As System.TimeSpan
        ' Computed before the Try, as in IsReadyToStartSync: Sunday yields Saturday.
        Dim previousDayOfWeek As DayOfWeek = (currentTime.DayOfWeek + 7 - 1) Mod 7
        Dim scheduleItemForToday As ScheduleItem

        Try
            If syncSettings Is Nothing Then
                Return True
            End If

            If syncSettings.Frequency = ScheduleFrequency.Never Then
                Return True
            End If

            ' WeekDay stops outright only on Sunday, and DayOff only on Tuesday to Friday; the
            ' other days go on to the window checks below.
            If syncSettings.Frequency = ScheduleFrequency.WeekDay Then
                If currentTime.DayOfWeek = DayOfWeek.Sunday Then
                    Return True
                End If
            ElseIf syncSettings.Frequency = ScheduleFrequency.DayOff Then
                If currentTime.DayOfWeek <> DayOfWeek.Sunday AndAlso currentTime.DayOfWeek <> DayOfWeek.Monday AndAlso currentTime.DayOfWeek <> DayOfWeek.Saturday Then
                    Return True
                End If
            End If

            ' Missing items, or no entry for today, mean stop, even when yesterday's window spills
            ' into today.
            If syncSettings.ScheduleItems Is Nothing Then
                Return True
            End If

            If syncSettings.ScheduleItems.ContainsKey(currentTime.DayOfWeek) = False Then
                Return True
            Else
                scheduleItemForToday = syncSettings.ScheduleItems(currentTime.DayOfWeek)
            End If

            'Check whether it is within period
            currentTimeSpan = TimeSpan.FromSeconds(currentTime.Hour * 3600 + currentTime.Minute * 60 + currentTime.Second)
            Dim scheduleStartTimeSpan As TimeSpan = TimeSpan.FromMinutes(scheduleItemForToday.StartTime.Hour * 60 + scheduleItemForToday.StartTime.Minute)
            Dim scheduleEndTimeSpan As TimeSpan = TimeSpan.FromMinutes(scheduleStartTimeSpan.TotalMinutes + scheduleItemForToday.Duration * 60)

            ' Closed interval: the end second still counts as running.
            If scheduleStartTimeSpan.TotalSeconds <= currentTimeSpan.TotalSeconds AndAlso currentTimeSpan.TotalSeconds <= scheduleEndTimeSpan.TotalSeconds Then
                Return False
            ElseIf scheduleStartTimeSpan.TotalSeconds > currentTimeSpan.TotalSeconds Then
                ' Yesterday's spill-over keeps the sync running only when yesterday is Monday to
                ' Thursday for WeekDay, or Saturday for DayOff; any other previous day means stop.
                If syncSettings.Frequency = ScheduleFrequency.WeekDay Then
                    If previousDayOfWeek < DayOfWeek.Monday OrElse previousDayOfWeek >= DayOfWeek.Friday Then
                        Return True
                    End If
                ElseIf syncSettings.Frequency = ScheduleFrequency.DayOff Then
                    If previousDayOfWeek <> DayOfWeek.Saturday Then
                        Return True
                    End If
                End If

                If syncSettings.ScheduleItems.ContainsKey(previousDayOfWeek) = False Then
                    Return True
                End If

                Dim scheduleItemForPreviousDay As ScheduleItem = syncSettings.ScheduleItems(previousDayOfWeek)
                scheduleEndTimeSpan = TimeSpan.FromMinutes(scheduleItemForPreviousDay.StartTime.Hour * 60 + scheduleItemForPreviousDay.StartTime.Minute + scheduleItemForPreviousDay.Duration * 60)

                ' Same test as in IsReadyToStartSync: with yesterday's window ending at 26:00, the
                ' sync keeps running until 02:00 today.
                If scheduleEndTimeSpan.TotalSeconds - TimeSpan.FromDays(1).TotalSeconds > currentTimeSpan.TotalSeconds Then
                    Return False
                End If
            End If

            ' Reached after today's window has ended, or before today's start when no spill-over
            ' covers the current time.
            Return True
        Catch ex As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ServiceLog.RecordMessage(ex, "Error occurred while checking whether it should stop the sync or not.", "{7D0D48F7-6711-452d-9F56-5D5DB3E333E7}")
            Return False
        End Try
    End Function

    Public Function IsReadyToStopSync() As Boolean
        Dim currentScheduleSettings As ScheduleSettings = ScheduleSettings
        Return IsReadyToStopSync(currentScheduleSettings)
    End Function

    ''' <summary>
    ''' Start takes priority, and stop is considered only when start is not reported; when neither
    ''' holds, nothing is invoked. Each matching call invokes the delegate again, so start can be
    ''' requested while the process is already running.
    ''' </summary>
    Public Sub UpdateSyncState(ByVal syncSettings As ScheduleSettings)
        If IsReadyToStartSync(syncSettings) Then
            ServiceLog.RecordMessage(Nothing, String.Format("Attempting to start process - {0} ...", ProcessHost.GetType.Name), "{5A24E728-A14B-4031-A8DE-CF04EDB9EA93}")
            StartSyncScheduleDelegate.Invoke()
        ElseIf IsReadyToStopSync(syncSettings) Then
            ServiceLog.RecordMessage(Nothing, String.Format("Attempting to stop process - {0} ...", ProcessHost.GetType.Name), "{0445DFC2-2E3A-43be-BDAC-E1ED01507BDB}")
            StopSyncScheduleDelegate.Invoke()

            'Whenever it stop sync, it will display nextsync time
            DisplayNextScheduleTime(syncSettings)
        End If
    End Sub

    ''' <summary>
    ''' Reloads the settings from disk when the file appeared, moved or changed, or when nothing is
    ''' cached yet; otherwise the cached settings are left as they are.
    ''' </summary>
    Public Sub UpdateScheduleSettings()
        Dim reload As Boolean = False

        If Not ConfigureFileUpToDate() Then
            Dim configFilePath As String = CreateConfigureFileIfNotExists()
            ConfigureFileInfo = New FileInfo(configFilePath)
            ' Refresh captures the file's current attributes, so the next ConfigureFileUpToDate
            ' compares against the file just loaded.
            ConfigureFileInfo.Refresh()
            reload = True
        End If

        If settings Is Nothing OrElse reload Then
            Using manager As New ScheduleManager
                settings = manager.GetScheduleSettings(ConfigureFileInfo.FullName)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' Builds twelve-hour text with zero-padded fields: 09:30 gives 09:30 AM, and 14:05 gives 02:05
    ''' PM.
    ''' </summary>
    Private Function ConvertTimeToString(ByVal time As DateTime) As String
        Dim strTime As String = String.Empty
        Dim hour As Integer = 0
        Dim minute As Integer = 0

        hour = time.Hour
        minute = time.Minute

        If hour >= 0 And hour < 12 Then
            strTime = Convert.ToString(hour).PadLeft(2, "0"c) & ":" & Convert.ToString(minute).PadLeft(2, "0"c) & " AM"
        Else
            strTime = Convert.ToString(hour - 12).PadLeft(2, "0"c) & ":" & Convert.ToString(minute).PadLeft(2, "0"c) & " PM"
        End If

        Return strTime
    End Function

    ''' <summary>
    ''' Duration is in hours; a duration of 24 hours or more is cut by 30 minutes, so 24 becomes
    ''' (1440 - 30) / 60 = 23.5, while shorter ones are returned unchanged. A non-positive result
    ''' falls back to the input.
    ''' </summary>
    Private Function AddMinGapToDuration(ByVal dblDuration As Double) As Double
        Dim dblReducedDuration As Double = 0.0

        dblReducedDuration = dblDuration

        If dblDuration * 60 >= 24 * 60 Then
            dblReducedDuration = (dblDuration * 60 - 30) / 60
        End If

        If dblReducedDuration <= 0 Then
            dblReducedDuration = dblDuration
        End If

        Return dblReducedDuration
    End Function

    ''' <summary>
    ''' True when the frequency allows the day and the day's entry starts, in minutes since
    ''' midnight, at or after the given time's hour and minute; seconds are ignored. Example: a
    ''' start of 08:30 (510) against 08:45 (525) gives False. ScheduleItems must not be Nothing.
    ''' Never, and a WeekDay or DayOff day outside its range, fall through to False.
    ''' </summary>
    Private Function ThereIsSchedule(ByVal syncSettings As ScheduleSettings, ByVal day As System.DayOfWeek, ByVal time As DateTime) As Boolean
        Dim dayItem As ScheduleItem = Nothing

        If syncSettings.ScheduleItems.ContainsKey(day) = False Then
            Return False
        End If

        If syncSettings.Frequency = ScheduleFrequency.EveryDay OrElse syncSettings.Frequency = ScheduleFrequency.Custom Then
            dayItem = syncSettings.ScheduleItems(day)

            Dim itemMinute As Integer = (60 * dayItem.StartTime.Hour + dayItem.StartTime.Minute)
            Dim timeMinute As Integer = (60 * time.Hour + time.Minute)

            If itemMinute < timeMinute Then
                Return False
            Else
                Return True
            End If
        ElseIf syncSettings.Frequency = ScheduleFrequency.WeekDay Then
            If day >= DayOfWeek.Monday AndAlso day <= DayOfWeek.Friday Then
                dayItem = syncSettings.ScheduleItems(day)

                Dim itemMinute As Integer = (60 * dayItem.StartTime.Hour + dayItem.StartTime.Minute)
                Dim timeMinute As Integer = (60 * time.Hour + time.Minute)

                If itemMinute < timeMinute Then
                    Return False
                Else
                    Return True
                End If
            End If
        ElseIf syncSettings.Frequency = ScheduleFrequency.DayOff Then
            If day < DayOfWeek.Monday OrElse day > DayOfWeek.Friday Then
                dayItem = syncSettings.ScheduleItems(day)

                Dim itemMinute As Integer = (60 * dayItem.StartTime.Hour + dayItem.StartTime.Minute)
                Dim timeMinute As Integer = (60 * time.Hour + time.Minute)

                If itemMinute >= timeMinute Then
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Finds the next day on which the frequency schedules. EveryDay and Custom wrap from Saturday
    ''' to Sunday. WeekDay sends Friday, Saturday and Sunday to Monday. DayOff goes from Friday to
    ''' Saturday and from Saturday to Sunday, and sends Sunday through Thursday to Saturday. Never
    ''' returns Sunday.
    ''' </summary>
    Private Function GetNextDayOfWeek(ByVal syncSettings As ScheduleSettings, ByVal day As DayOfWeek) As DayOfWeek
        Dim nextDay As DayOfWeek = DayOfWeek.Sunday

        If syncSettings.Frequency = ScheduleFrequency.EveryDay OrElse syncSettings.Frequency = ScheduleFrequency.Custom Then
            nextDay = (day + 1) Mod 7
        ElseIf syncSettings.Frequency = ScheduleFrequency.WeekDay Then
            If day >= DayOfWeek.Monday AndAlso day <= DayOfWeek.Thursday Then
                nextDay = (day + 1) Mod 7
            Else
                nextDay = DayOfWeek.Monday
            End If
        ElseIf syncSettings.Frequency = ScheduleFrequency.DayOff Then
            If day >= DayOfWeek.Friday AndAlso day <= DayOfWeek.Saturday Then
                nextDay = (day + 1) Mod 7
            Else
                nextDay = DayOfWeek.Saturday
            End If
        End If

        Return nextDay
    End Function

End Class
