Imports System.Globalization
Imports System.IO
Imports System.Threading

Namespace Log

    ''' <summary>
    ''' File logger behind LoggerManager. A subclass sets DirectoryPath and FilePrefix in its
    ''' constructor; messages go to "&lt;DirectoryPath&gt;&lt;FilePrefix&gt;_&lt;stamp&gt;.log", a new file each day or
    ''' when the current one passes MaximumLogFileSize.
    ''' </summary>
    Public Class LoggerBase
        Implements ILogger, IDisposable

#Region "Member Variables"

        Private blDisposed As Boolean

        Protected intDayOfYear As Integer
        Protected intMaxNumOfLogFiles As Integer
        Protected dblMaxLogFileSize As Double
        Protected blAddToTraceListener As Boolean
        Protected strLogFileTimeStampFormat As String
        Protected strLogDirPath As String
        Protected strLogFilePreFix As String
        Protected strLogFileExtension As String
        Protected strLogFilePath As String
        Protected hdlLogWriter As TextWriterTraceListener
        Protected ReadOnly hdlLock As New Object()

#End Region

#Region "Properties"

        Public Property MaximumLogFileSize() As Double Implements ILogger.MaximumLogFileSize
            Get
                Return Me.dblMaxLogFileSize
            End Get
            Set(ByVal value As Double)
                Me.dblMaxLogFileSize = value
            End Set
        End Property

        ''' <summary>
        ''' The folder of the log files. Callers write Windows paths ("Logs\Name\"); the separators
        ''' are turned into this platform's, and the path always ends with one.
        ''' </summary>
        Public Property DirectoryPath() As String Implements ILogger.DirectoryPath
            Get
                Return Me.strLogDirPath
            End Get
            Set(ByVal value As String)
                SyncLock Me.hdlLock
                    Me.StopLogging()
                    value = value.Replace("\"c, Path.DirectorySeparatorChar)
                    If Not value.EndsWith(Path.DirectorySeparatorChar) Then
                        value &= Path.DirectorySeparatorChar
                    End If
                    Me.strLogDirPath = value
                End SyncLock
            End Set
        End Property

        Public Property FilePrefix() As String Implements ILogger.FilePrefix
            Get
                Return Me.strLogFilePreFix
            End Get
            Set(ByVal value As String)
                SyncLock Me.hdlLock
                    Me.StopLogging()
                    Me.strLogFilePreFix = value
                End SyncLock
            End Set
        End Property

        Public Property AddToTraceListener() As Boolean Implements ILogger.AddToTraceListener
            Get
                Return Me.blAddToTraceListener
            End Get
            Set(ByVal value As Boolean)
                SyncLock Me.hdlLock
                    Me.StopLogging()
                    Me.blAddToTraceListener = value
                End SyncLock
            End Set
        End Property

        ''' <summary>
        ''' The file written now; before the first message it is the file the next message opens.
        ''' </summary>
        Public ReadOnly Property LogFilePath() As String Implements ILogger.LogFilePath
            Get
                If String.IsNullOrEmpty(Me.strLogFilePath) Then
                    Return Me.BuildLogFilePath()
                End If
                Return Me.strLogFilePath
            End Get
        End Property

#End Region

#Region "Public Methods"

        Public Sub New()
            Me.intDayOfYear = -1
            Me.intMaxNumOfLogFiles = 14
            Me.dblMaxLogFileSize = 100
            Me.strLogFileTimeStampFormat = "yyyyMMdd"
            Me.strLogFileExtension = ".log"
            Me.strLogDirPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs") & Path.DirectorySeparatorChar
            Me.strLogFilePreFix = "LogFile"
            Me.strLogFilePath = String.Empty
            Me.hdlLogWriter = Nothing
        End Sub

        Public Sub CloseLog() Implements ILogger.CloseLog
            SyncLock Me.hdlLock
                Me.StopLogging()
            End SyncLock
        End Sub

        Public Sub ResetLog() Implements ILogger.ResetLog
            SyncLock Me.hdlLock
                Me.StopLogging()
                Me.strLogFilePath = String.Empty
                Me.intDayOfYear = -1
            End SyncLock
        End Sub

        ''' <summary>
        ''' Writes the time, the category, the message, the trace code and the exception, each part
        ''' on its own line; a part given as Nothing is left out. Logging never throws.
        ''' </summary>
        Public Sub RecordLogMessage(ByVal lpStrCateName As String, ByVal lpEx As Exception, ByVal lpStrMsg As String, ByVal lpStrTraceCode As String) Implements ILogger.RecordLogMessage
            Try
                SyncLock Me.hdlLock
                    Me.ResetLogIfNeeded()
                    If Me.hdlLogWriter Is Nothing Then
                        Return
                    End If

                    Dim strLogMessageFormatted As String = DateTime.Now.ToString(CultureInfo.InvariantCulture) & Constants.vbCrLf
                    If lpStrMsg IsNot Nothing Then
                        strLogMessageFormatted &= lpStrMsg & Constants.vbCrLf
                    End If
                    If lpStrTraceCode IsNot Nothing Then
                        strLogMessageFormatted &= "Trace Code: " & lpStrTraceCode & Constants.vbCrLf
                    End If
                    If lpEx IsNot Nothing Then
                        strLogMessageFormatted &= lpEx.ToString() & Constants.vbCrLf
                    End If
                    Me.hdlLogWriter.WriteLine(strLogMessageFormatted, lpStrCateName)
                    Me.hdlLogWriter.Flush()
                End SyncLock
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not blDisposed Then
                Me.CloseLog()
            End If
            blDisposed = True
        End Sub

#End Region

#Region "Protected Methods"

        Protected Overridable Sub AssignAdditionalLogWriter()
            ' default behavior is to do nothing
        End Sub

        Protected Function BuildLogFilePath() As String
            Return String.Format("{0}{1}_{2}{3}", Me.strLogDirPath, Me.strLogFilePreFix,
                                 DateTime.Now.ToString(Me.strLogFileTimeStampFormat, CultureInfo.InvariantCulture),
                                 Me.strLogFileExtension)
        End Function

        ''' <summary>
        ''' Opens a new file on the first message, on a new day, or when the current file has
        ''' grown past MaximumLogFileSize (MB).
        ''' </summary>
        Protected Sub ResetLogIfNeeded()
            Dim blTooBig As Boolean = False
            If Me.hdlLogWriter IsNot Nothing AndAlso Me.dblMaxLogFileSize > 0 Then
                Dim fileLog As New FileInfo(Me.strLogFilePath)
                blTooBig = fileLog.Exists AndAlso fileLog.Length > Me.dblMaxLogFileSize * 1024 * 1024
            End If
            If Me.hdlLogWriter Is Nothing OrElse Me.intDayOfYear <> DateTime.Today.DayOfYear OrElse blTooBig Then
                Me.StopLogging()
                Me.CleanUpLog()
                Me.StartLogging()
            End If
        End Sub

        Protected Sub StartLogging()
            Try
                If Me.hdlLogWriter Is Nothing Then
                    Me.intDayOfYear = DateTime.Today.DayOfYear
                    If Not Directory.Exists(Me.strLogDirPath) Then
                        Directory.CreateDirectory(Me.strLogDirPath)
                    End If
                    Me.strLogFilePath = Me.BuildLogFilePath()
                    Me.hdlLogWriter = New TextWriterTraceListener(Me.strLogFilePath)
                    Me.hdlLogWriter.Name = Path.GetFileNameWithoutExtension(Me.strLogFilePath)
                    If Me.blAddToTraceListener Then
                        Trace.Listeners.Add(Me.hdlLogWriter)
                    End If
                    Me.AssignAdditionalLogWriter()
                End If
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                Me.hdlLogWriter = Nothing
            End Try
        End Sub

        Protected Sub StopLogging()
            Try
                If Me.hdlLogWriter IsNot Nothing Then
                    Trace.Listeners.Remove(Me.hdlLogWriter)
                    Me.hdlLogWriter.Close()
                    Me.hdlLogWriter.Dispose()
                    Me.hdlLogWriter = Nothing
                End If
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Keeps the newest intMaxNumOfLogFiles files of this prefix and deletes the older ones.
        ''' </summary>
        Protected Sub CleanUpLog()
            Try
                Dim dirLog As New DirectoryInfo(Me.strLogDirPath)
                If Not dirLog.Exists Then
                    Return
                End If
                Dim oldFiles = dirLog.GetFiles(Me.strLogFilePreFix & "_*" & Me.strLogFileExtension) _
                                     .OrderByDescending(Function(f) f.Name).Skip(Me.intMaxNumOfLogFiles)
                For Each fileLog As FileInfo In oldFiles
                    Try
                        fileLog.Delete()
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                Next
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End Sub

#End Region

    End Class

End Namespace
