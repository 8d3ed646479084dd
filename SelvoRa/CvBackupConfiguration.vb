' Persists backup settings as key=value lines in a text file beside the executable and loads them
' back into the public properties. LoadConfiguration and SaveConfiguration each open a
' machine-wide named mutex through GetGlobalMutex, wait up to ACQUIRE_MUTEX_TIMEOUT for it, do
' their file I/O, and release it only if it was obtained. Load requires the file to exist, which
' DoesConfigurationFileExist lets callers check first. A key that fails to parse leaves its
' property at its current value.
Imports System.IO
Imports System.Threading
Imports System.Security.Principal
Imports System.Security.AccessControl

Imports ElvaRia.CvControls
Imports FenviNor.Log

Public Class CvBackupConfiguration

    ''' <summary>
    ''' The Global\ prefix makes the name visible across all sessions on the machine, so every
    ''' process using it shares one mutex.
    ''' </summary>
    Private Const GLOBAL_MUTEX_ID As String = "Global\{917A5C07-B478-4642-BF8B-9601FCCE404A}"
    Private Const ACQUIRE_MUTEX_TIMEOUT As Integer = 5000 '  Timeout is in milliseconds

    Private Const CONFIGURATION_FILE_NAME As String = "backupconfig.ini"

    Public Property IsScheduled As Boolean = False
    Public Property TargetDirPath As String = String.Empty
    Public Property ScheduleFrequency As String = String.Empty
    ''' <summary>
    ''' Raw schedule time text; Save writes this string rather than ScheduleTime, and only Load
    ''' derives ScheduleTime from it.
    ''' </summary>
    Public Property ScheduleTimeString As String
    Public Property ScheduleTime As Date = Date.MinValue
    ''' <summary>
    ''' Date.MinValue means no completed backup, and Save then omits the BackupLastCompleted line.
    ''' </summary>
    Public Property LastCompleteTime As Date = Date.MinValue

    Public Sub LoadConfiguration()
        Dim configurationPath As String = Nothing
        configurationPath = GetConfigurationFilePath()
        If File.Exists(configurationPath) Then

            '  Read in the contents of the configuration file
            Using configurationMutex As Mutex = GetGlobalMutex()
                Dim hasLock As Boolean = False
                Try
                    ' WaitOne returns False after the timeout without ownership; hasLock records
                    ' whether Finally owes a release.
                    hasLock = configurationMutex.WaitOne(ACQUIRE_MUTEX_TIMEOUT)
                    Using sr As New StreamReader(configurationPath)
                        Dim currentLine As String = Nothing
                        Dim split As String() = Nothing
                        Do
                            currentLine = sr.ReadLine()
                            If currentLine Is Nothing Then
                                Exit Do
                            Else
                                Try
                                    ' Splitting on '=' keeps only the text before any second '=';
                                    ' e.g. "TargetPath = D:\Backups" gives key "TargetPath" and
                                    ' value "D:\Backups" after Trim.
                                    split = currentLine.Split({"="c})
                                    Select Case split(0).Trim
                                        Case "TargetPath"
                                            Try
                                                ' A line with no '=' has no split(1); the
                                                ' IndexOutOfRangeException is caught here and
                                                ' TargetDirPath keeps its value.
                                                TargetDirPath = split(1).Trim
                                            Catch pathEx As Exception

                                            End Try
                                        Case "Schedule"
                                            Try
                                                IsScheduled = CBool(split(1).Trim)
                                            Catch scheduledEx As Exception

                                            End Try
                                        Case "ScheduleFrequency"
                                            Try
                                                ScheduleFrequency = split(1).Trim
                                            Catch freqEx As Exception

                                            End Try
                                        Case "ScheduleTime"
                                            Try
                                                ScheduleTimeString = split(1).Trim
                                                If Not String.IsNullOrEmpty(ScheduleTimeString) Then
                                                    ' Date.Parse follows the current culture; an
                                                    ' unparsable value throws and leaves ScheduleTime
                                                    ' unchanged, while ScheduleTimeString already holds
                                                    ' the raw text.
                                                    ScheduleTime = Date.Parse(ScheduleTimeString)
                                                End If
                                            Catch timeEx As Exception

                                            End Try
                                        Case "BackupLastCompleted"
                                            Try
                                                ' Parses what Save wrote with Date.ToString, both
                                                ' under the current culture, so the round trip holds
                                                ' only when the culture matches.
                                                LastCompleteTime = Date.Parse(split(1).Trim)
                                            Catch dateEx As Exception

                                            End Try
                                    End Select

                                Catch ex As Exception
                                    ' Logs and carries on with the next line, so one bad line does
                                    ' not stop the rest from loading.
                                    LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{274475C1-D189-4E83-8C49-EEA8E8512638}")
                                End Try
                            End If
                        Loop While currentLine IsNot Nothing
                    End Using
                Catch ex As Exception
                    LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{757C3B63-BBFE-4985-AB2D-9D8565767FD8}")
                Finally
                    ' ReleaseMutex throws when the calling thread does not own the mutex, so
                    ' release happens only after a successful WaitOne.
                    If hasLock Then
                        configurationMutex.ReleaseMutex()
                    End If
                End Try
            End Using

        Else
            Throw New System.IO.FileNotFoundException($"Cannot find configuraiton file: {configurationPath}")
        End If

    End Sub

    Public Sub SaveConfiguration()
        Try
            '  Write the contents of the current configuration to disk
            Using configurationMutex As Mutex = GetGlobalMutex()
                Dim hasLock As Boolean = False
                Try
                    hasLock = configurationMutex.WaitOne(ACQUIRE_MUTEX_TIMEOUT)


                    ' append:=False truncates any existing file, so keys not written below are
                    ' dropped from it.
                    Using sw As New StreamWriter(GetConfigurationFilePath(), append:=False)
                        sw.WriteLine("TargetPath=" & TargetDirPath)
                        sw.WriteLine("Schedule=" & IsScheduled)
                        sw.WriteLine("ScheduleFrequency=" & ScheduleFrequency)
                        sw.WriteLine("ScheduleTime=" & ScheduleTimeString)
                        ' For a Date, Nothing is Date.MinValue, so the line is written only once a
                        ' completion time has been set.
                        If LastCompleteTime <> Nothing Then
                            sw.WriteLine("BackupLastCompleted=" & LastCompleteTime.ToString())
                        End If
                    End Using
                Catch ex As Exception
                    LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{CC3D6526-3423-4DF8-9B91-6D26CFD3B29E}")
                Finally
                    If hasLock Then
                        configurationMutex.ReleaseMutex()
                    End If
                End Try
            End Using
        Catch ex As Exception
            ' Reached when GetGlobalMutex itself throws; the inner handler covers errors during
            ' the wait and the write.
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    Shared Function GetConfigurationFilePath() As String
        ' The file sits in the running executable's folder, so each install has its own
        ' configuration.
        Dim di As New FileInfo(System.Windows.Forms.Application.ExecutablePath)
        Return Path.Combine(di.DirectoryName, CONFIGURATION_FILE_NAME)
    End Function

    Shared Function DoesConfigurationFileExist() As Boolean
        Dim path As String = GetConfigurationFilePath()
        If Not String.IsNullOrEmpty(path) AndAlso File.Exists(path) Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Shared Function GetGlobalMutex() As Mutex
        ' Creates the named mutex, or opens it if another process already did; initiallyOwned
        ' False leaves ownership to the caller's WaitOne.
        Dim result As New Mutex(False, GLOBAL_MUTEX_ID)

        '  This code ensure that non-admin users have 
        '  read/write access to the global mutex
        Dim mutexAll As New MutexAccessRule(New SecurityIdentifier(WellKnownSidType.WorldSid, Nothing), MutexRights.FullControl, AccessControlType.Allow)
        Dim msec As New MutexSecurity()
        msec.AddAccessRule(mutexAll)
        Try
            result.SetAccessControl(msec)
        Catch ex As PlatformNotSupportedException
            ' Mutex security exists on Windows only; elsewhere the mutex stays as created.
        Catch
            ' Any other failure closes the handle before rethrowing, since the caller never
            ' receives it to dispose.
            result.Close()
            Throw
        End Try

        Return result
    End Function

End Class
