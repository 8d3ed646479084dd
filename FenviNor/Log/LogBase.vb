' Writes timestamped entries to a dated text file through a Trace listener, using one shared
' instance that RecordMessage creates on first use. Before each write, RecordLogMessage checks
' whether the calendar day has changed. If it has, ResetLog runs under a named mutex: it closes
' the current listener, prunes old files and opens a file named from the directory, prefix and
' date. The CateName, DirectoryPath and FilePrefix setters take the same mutex, close the writer
' and set the day marker to -1, so the next write reopens the file with the new settings. Nearly
' every method rethrows ThreadAbortException and swallows all other exceptions.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Diagnostics
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports ElvaRia.Base
Imports ElvaRia.Base.Logging


Namespace Log

    ''' <summary>
    ''' The error flag is True, so any code outside this class that references it fails to compile.
    ''' </summary>
    <Obsolete("This class is marked as having design issue. Please use LoggerBase and LoggerManager instead.", True)>
    Public Class LogBase
        Implements IDisposable


#Region "Member Variables"

        ''' <summary>
        ''' Shared instance built by RecordMessage; StopLog and ResetLogs do nothing until it
        ''' exists.
        ''' </summary>
        Protected Shared hdlLogger As LogBase

        Private blDisposed As Boolean

        ''' <summary>
        ''' 0 or 1 flag, swapped with Interlocked in ResetLogIfNewDay so that only one caller runs
        ''' ResetLog for a given day change.
        ''' </summary>
        Protected intNewDayCheckingLock As Integer
        ''' <summary>
        ''' Day of year when the current file was opened; -1 can never equal DayOfYear (1 to 366),
        ''' so it forces a reopen on the next write.
        ''' </summary>
        Protected intDayOfYear As Integer
        ''' <summary>
        ''' CleanUpLog keeps this many of the newest files whose names start with the prefix.
        ''' </summary>
        Protected intMaxNumOfLogFiles As Integer
        ''' <summary>
        ''' Milliseconds to wait for the reset mutex; it is narrowed with CInt at every WaitOne.
        ''' </summary>
        Protected lngMaxResetLogWaitingTime As Long
        Protected strLogCateName As String
        Protected strLogFileTimeStampFormat As String
        Protected strLogDirPath As String
        Protected strLogFilePreFix As String
        Protected strLogFileExtension As String
        Protected strLogFilePath As String
        Protected hdlCulture As CultureInfo
        Protected hdlLogWriter As TextWriterTraceListener
        ''' <summary>
        ''' Named after the runtime type's Name, so every holder of that mutex name, including other
        ''' processes, serialises resets through it.
        ''' </summary>
        Protected hdlMutexResetLog As Mutex

#End Region

#Region "Properties"

        Public Property CateName() As String
            Get
                Return Me.strLogCateName
            End Get
            Set(ByVal value As String)
                ' If the mutex is not acquired within the wait time, the new value is silently
                ' discarded.
                If Me.hdlMutexResetLog.WaitOne(CInt(Me.lngMaxResetLogWaitingTime), False) Then
                    Try
                        Me.StopLogging()
                        ' Setting -1 makes the next RecordLogMessage see a day mismatch and call
                        ' ResetLog, which opens a file under the new settings.
                        Me.intDayOfYear = -1
                        Me.strLogCateName = value
                    Finally
                        Me.hdlMutexResetLog.ReleaseMutex()
                    End Try
                End If
            End Set
        End Property

        Public Property DirectoryPath() As String
            Get
                Return Me.strLogDirPath
            End Get
            Set(ByVal value As String)
                If Me.hdlMutexResetLog.WaitOne(CInt(Me.lngMaxResetLogWaitingTime), False) Then
                    Try
                        Me.StopLogging()
                        Me.intDayOfYear = -1
                        ' Only the directory part is kept: "C:\Logs\" gives "C:\Logs", but
                        ' "C:\Logs" gives "C:\", so callers must pass a trailing separator or a
                        ' path to a file inside the folder.
                        Me.strLogDirPath = Path.GetDirectoryName(value)
                        Me.CreateDirectoryIfNotExists(Me.strLogDirPath)
                    Finally
                        Me.hdlMutexResetLog.ReleaseMutex()
                    End Try
                End If
            End Set
        End Property

        Public Property FilePrefix() As String
            Get
                Return Me.strLogFilePreFix
            End Get
            Set(ByVal value As String)
                If Me.hdlMutexResetLog.WaitOne(CInt(Me.lngMaxResetLogWaitingTime), False) Then
                    Try
                        Me.StopLogging()
                        Me.intDayOfYear = -1
                        Me.strLogFilePreFix = value
                    Finally
                        Me.hdlMutexResetLog.ReleaseMutex()
                    End Try
                End If
            End Set
        End Property

        Public ReadOnly Property LogFilePath() As String
            Get
                ' Stays empty until StartLogging first builds a file name.
                Return Me.strLogFilePath
            End Get
        End Property

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Protected, so instances come only from RecordMessage or subclasses; no file is opened
        ''' until the first write triggers a reset.
        ''' </summary>
        Protected Sub New()
            Try
                blDisposed = False
                Me.intNewDayCheckingLock = 0
                Me.intDayOfYear = -1 'default value
                Me.intMaxNumOfLogFiles = 14
                Me.lngMaxResetLogWaitingTime = 30000L
                Me.strLogCateName = "ElvaRia Log"
                Me.strLogFileTimeStampFormat = "yyyyMMdd"
                Me.strLogFileExtension = ".txt"
                ' StartLogging joins the directory and the prefix with Path.Combine, so a
                ' trailing separator is optional.
                Me.strLogDirPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs\")
                Me.strLogFilePreFix = "LogFile"
                Me.strLogFilePath = String.Empty
                Me.hdlCulture = CultureInfo.CurrentCulture
                ' Created without initial ownership; the first WaitOne takes it.
                Me.hdlMutexResetLog = New Mutex(False, Me.GetType().Name)
                Me.hdlLogWriter = Nothing
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ' Reports through the separate LoggerManager logger, because this instance cannot
                ' log yet, then rethrows.
                LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{E6876971-3824-4385-8E39-68A56356075B}")
                Throw 'throw exception so the program will stop running
            End Try
        End Sub


        ''' <summary>
        ''' Only the first call stops logging and closes the mutex; the disposing argument does not
        ''' change what is released.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If (Not blDisposed) Then
                StopLogging()
                CloseResetMutex()
            End If
            blDisposed = True
        End Sub

        ''' <summary>
        ''' Close Reset Mutex. It is banned to Log Exception
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub CloseResetMutex()
            Try
                If Me.hdlMutexResetLog IsNot Nothing Then
                    Me.hdlMutexResetLog.Close()
                    Me.hdlMutexResetLog = Nothing
                End If
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{46C8B3E3-BE01-4309-A4B9-B1D3A04AE994}")
            End Try
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Public Overloads Shared Sub StopLog()
            If hdlLogger IsNot Nothing Then
                hdlLogger.StopLogging()
            End If
        End Sub

        ''' <summary>
        ''' Forces a stop, cleanup and reopen now, without waiting for a day change.
        ''' </summary>
        Public Overloads Shared Sub ResetLogs()
            If hdlLogger IsNot Nothing Then
                hdlLogger.ResetLog()
            End If
        End Sub

        ''' <summary>
        ''' Double-checked creation: the outer test skips the lock once the instance exists, and the
        ''' inner test stops two racing threads from both constructing it. All non-abort failures
        ''' are swallowed, so logging never throws to the caller.
        ''' </summary>
        Public Overloads Shared Sub RecordMessage(ByVal lpEx As Exception, ByVal lpStrMsg As String, ByVal lpStrTraceCode As String)
            Try
                If hdlLogger Is Nothing Then
                    SyncLock GetType(LogBase)
                        If hdlLogger Is Nothing Then
                            hdlLogger = New LogBase()
                        End If
                    End SyncLock
                End If

                hdlLogger.RecordLogMessage(lpEx, lpStrMsg, lpStrTraceCode)
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' An entry is a local timestamp line followed by optional lines for the message, "Trace
        ''' Code: " plus the code, and the exception text, each ending in CRLF. For example, message
        ''' "Saved" with code "X1" and no exception produces three lines.
        ''' </summary>
        Protected Sub RecordLogMessage(ByVal lpEx As Exception, ByVal lpStrMsg As String, ByVal lpStrTraceCode As String)
            Dim strLogMessageFormatted As String = String.Empty
            Try
                ' record log message
                Me.ResetLogIfNewDay()

                strLogMessageFormatted = DateTime.Now.ToString() & Constants.vbCrLf
                If lpStrMsg IsNot Nothing Then
                    strLogMessageFormatted = strLogMessageFormatted & lpStrMsg & Constants.vbCrLf
                End If

                If lpStrTraceCode IsNot Nothing Then
                    strLogMessageFormatted = strLogMessageFormatted & "Trace Code: " + lpStrTraceCode & Constants.vbCrLf
                End If

                If lpEx IsNot Nothing Then
                    strLogMessageFormatted = strLogMessageFormatted & lpEx.ToString & Constants.vbCrLf
                End If
                ' Locks on the same object as StopLogging, so the listener cannot be closed while
                ' it is being written.
                SyncLock Me
                    ' The two-argument WriteLine writes the category name before the message. If
                    ' no listener is open, the call throws and the empty Catch below drops the
                    ' entry.
                    Me.hdlLogWriter.WriteLine(strLogMessageFormatted, Me.strLogCateName)
                End SyncLock
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Start Logging, 
        ''' This method should not throw any exception, otherwise ResetLog method will fail too.
        ''' Note that: If throw exception here, the Reset Log Mutex will not be released, and another
        ''' thread cannot reset this log writer anymore!!!
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub StartLogging()
            Try
                ' create new log file
                If Me.hdlLogWriter Is Nothing Then
                    ' Records the day that ResetLogIfNewDay compares against on later writes.
                    Me.intDayOfYear = DateTime.Today.DayOfYear
                    Me.CreateDirectoryIfNotExists(Me.strLogDirPath)
                    ' Gives the directory plus prefix, a space, today's date in yyyyMMdd form and
                    ' the extension, for example "LogFile yyyyMMdd.txt" with the digits filled in.
                    ' One file per day sorts by date when names are compared.
                    Me.strLogFilePath = String.Format("{0} {1}{2}", _
                                                        Path.Combine(Me.strLogDirPath, Me.strLogFilePreFix), _
                                                        DateTime.Now.ToString(Me.strLogFileTimeStampFormat), _
                                                        Me.strLogFileExtension)
                    Me.hdlLogWriter = New TextWriterTraceListener(Me.strLogFilePath)
                    Me.hdlLogWriter.Name = Path.GetFileNameWithoutExtension(Me.strLogFilePath)
                    ' Added to the global Trace.Listeners, so other Trace output in the process
                    ' also goes to this file.
                    Trace.Listeners.Add(Me.hdlLogWriter)
                    Me.hdlLogWriter.WriteLine("log writer created.")

                    ' Subclass hook, called only when a new listener has just been opened.
                    AssignAdditionalLogWriter()
                End If
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
            End Try
        End Sub

        Protected Overridable Sub AssignAdditionalLogWriter()
            ' default behavior is to do nothing
        End Sub

        ''' <summary>
        ''' Closes, disposes and unregisters the listener, then clears the field so that the next
        ''' StartLogging sees Nothing and opens a new one.
        ''' </summary>
        Protected Sub StopLogging()
            Try
                SyncLock Me
                    If Me.hdlLogWriter IsNot Nothing Then
                        Me.hdlLogWriter.Close()
                        Me.hdlLogWriter.Dispose()
                        Trace.Listeners.Remove(Me.hdlLogWriter)
                        Me.hdlLogWriter = Nothing
                    End If
                End SyncLock
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Clean up the existing log files
        ''' Note: This method must not raise any exceptions. Otherwise Reset Log method will fail.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub CleanUpLog()
            Dim arrLogFiles As ArrayList = Nothing
            Dim strLogDirInfo As DirectoryInfo = Nothing
            Try
                strLogDirInfo = New DirectoryInfo(Me.strLogDirPath)
                If strLogDirInfo.Exists Then
                    arrLogFiles = New ArrayList()
                    ' Only files with the log extension are considered. Sorting by name puts
                    ' prefix-named files in date order, because the date follows the fixed prefix.
                    Dim arrDirFiles As FileInfo() = strLogDirInfo.GetFiles("*" & Me.strLogFileExtension)
                    Array.Sort(arrDirFiles, Function(a As FileInfo, b As FileInfo) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))
                    For Each logFileInfo As FileInfo In arrDirFiles
                        If logFileInfo.Name.StartsWith(Me.strLogFilePreFix) Then
                            arrLogFiles.Add(logFileInfo)
                        Else
                            ' delete old log files
                            If logFileInfo.Name.Contains(Me.strLogFilePreFix) Then
                                Try
                                    logFileInfo.Delete()
                                Catch ex As Exception
                                    Console.WriteLine(ex.ToString)
                                End Try
                            End If
                        End If
                    Next
                    ' After the reverse the newest file is at index 0, so the indices to delete
                    ' are exactly the oldest ones.
                    arrLogFiles.Reverse()

                    ' With 16 prefixed files and a limit of 14, indices 14 and 15, the two oldest,
                    ' are deleted. With 14 or fewer files the loop never runs.
                    For i As Integer = Me.intMaxNumOfLogFiles To arrLogFiles.Count - 1
                        Dim tempLogFileInfo As FileInfo = Nothing
                        Try
                            If (i < arrLogFiles.Count) Then
                                tempLogFileInfo = DirectCast(arrLogFiles(i), FileInfo)
                                If tempLogFileInfo.Exists Then
                                    tempLogFileInfo.Delete()
                                End If
                            End If
                        Catch ex As ThreadAbortException
                            Throw
                        Catch ex As Exception
                            Console.WriteLine(ex.ToString)
                        End Try
                    Next
                End If
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' The order matters: stop first so the current file handle is released, prune, then open
        ''' the new day's file. When ResetLogIfNewDay calls this while already holding the mutex,
        ''' the nested WaitOne succeeds because a Mutex is reentrant for its owning thread, and the
        ''' matching ReleaseMutex keeps the ownership count balanced.
        ''' </summary>
        Protected Sub ResetLog()
            Try
                If Me.hdlMutexResetLog.WaitOne(CInt(Me.lngMaxResetLogWaitingTime), False) Then
                    Try
                        Try
                            Me.StopLogging()
                            Me.CleanUpLog()
                            Me.StartLogging()
                        Catch ex As ThreadAbortException
                            Throw
                        Catch ex As Exception
                            ' no throw exception no matter what
                        End Try
                    Finally
                        Me.hdlMutexResetLog.ReleaseMutex()
                    End Try
                End If
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                ' no exception here. 
            End Try
        End Sub

        ''' <summary>
        ''' Reset Log Internals
        ''' Note: If Reset Log Mutex is OK, this method will throw no exceptions.
        ''' </summary>
        ''' <remarks></remarks>
        Protected Sub ResetLogIfNewDay()
            ' The day is checked once outside the mutex to keep ordinary writes cheap, and again
            ' inside it because another thread may have finished the reset while this one waited.
            Try
                If Me.intDayOfYear <> DateTime.Today.DayOfYear Then     ' day of year not equal to the time that logger initiated
                    If Me.hdlMutexResetLog.WaitOne(CInt(Me.lngMaxResetLogWaitingTime), False) Then
                        Try
                            Try
                                If Me.intDayOfYear <> DateTime.Today.DayOfYear Then
                                    ' ensure only one thread call ResetLog() for same new day 
                                    If Interlocked.CompareExchange(Me.intNewDayCheckingLock, 1, 0) = 0 Then
                                        Try
                                            Me.ResetLog()
                                        Finally
                                            ' this MUST be reset to 0! Otherwise, no more LogWriter will be created ever!!!
                                            Interlocked.Exchange(Me.intNewDayCheckingLock, 0)
                                        End Try
                                    End If
                                End If
                            Catch ex As ThreadAbortException
                                Throw
                            Catch ex As Exception
                                ' no exception here.
                            End Try
                        Finally
                            Me.hdlMutexResetLog.ReleaseMutex()
                        End Try
                    End If
                End If
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                'no exception here
            End Try
        End Sub


        ''' <summary>
        ''' None exception method. If lpStrDirPath is null, nothing will happen.
        ''' </summary>
        ''' <param name="lpStrDirPath"></param>
        ''' <remarks></remarks>
        Protected Sub CreateDirectoryIfNotExists(ByVal lpStrDirPath As String)
            ' A null path does nothing; errors from the Directory calls are not caught here and
            ' reach the caller.
            If lpStrDirPath IsNot Nothing Then
                If Not Directory.Exists(lpStrDirPath) Then
                    Directory.CreateDirectory(lpStrDirPath)
                End If
            End If
        End Sub

#End Region

    End Class

End Namespace
