' Keeps three fixed-name text logs, General, Conversion and Upload, in a Logs folder under the
' service executable directory. A new listener is opened and closed for every write. The shared
' constructor fills two dictionaries keyed by BriefLogType: one holds file paths, the other
' per-type message counters. AppendMessage writes raw text, BeginAppendMessage adds a timestamp
' prefix, EndAppendMessage adds a line break, and RecordMessage caps messages per counter.
' ResetLogs rotates oversized logs into dated copies and prunes old copies. Because Obsolete is
' set with True, any reference to this class fails to compile.
Imports System.IO
Imports FenviNor
Imports FenviNor.Configuration

Namespace Log
    ''' <summary>
    ''' The purpose of this class is to:
    ''' Capture 1024 KBs of logs to be helpful when such capture is needed.
    ''' </summary>
    <Obsolete("This log stopped using, due to the information there is not sufficient to identify any problem during the process. 2012/06/28", True)>
    Friend Class ServiceBriefLog
        ''' <summary>
        ''' Serves two purposes: the number of files ClearSingleLog keeps, and the per-type message
        ''' cap in RecordMessage.
        ''' </summary>
        Private Const MAX_NUMBER_OF_LOG_FILES As Integer = 3

        '--- Declaration of resources
        Private Shared blDisableLog As Boolean
        ''' <summary>
        ''' Ends with a backslash, because log file paths are formed by plain concatenation.
        ''' </summary>
        Private Shared strLibraryLogDirPath As String
        ''' <summary>
        ''' Culture used for timestamps; BeginAppendMessage fills it again if setup never assigned
        ''' it.
        ''' </summary>
        Private Shared hdlCntCulture As System.Globalization.CultureInfo
        ''' <summary>
        ''' Holds file paths, not writers; a listener is created per write from these paths.
        ''' </summary>
        Private Shared hdlHashLogWriters As Dictionary(Of BriefLogType, String)
        ''' <summary>
        ''' Counts messages per BriefLogType. Unknown never gets an entry, so calls using the
        ''' default error type are not counted.
        ''' </summary>
        Private Shared hdlHashLogErrCount As Dictionary(Of BriefLogType, Integer)

        ''' <summary>
        ''' Unknown is the error type the short overloads pass. It has no file path, so a message
        ''' sent to Unknown is dropped.
        ''' </summary>
        Public Enum BriefLogType As Integer
            Unknown = 0
            General
            Conversion
            Upload
        End Enum

        ''' <summary>
        ''' Runs before the first member access. A failure inside SetupLogFilePaths is only printed
        ''' and can leave the dictionaries partly filled.
        ''' </summary>
        Shared Sub New()
            '--- This flag is set here to give developer ability to disable the logging mechanism by 
            '     only change this single line.
            ServiceBriefLog.blDisableLog = False
            ServiceBriefLog.strLibraryLogDirPath = String.Empty
            ServiceBriefLog.hdlCntCulture = Nothing
            ServiceBriefLog.hdlHashLogWriters = New Dictionary(Of BriefLogType, String)
            ServiceBriefLog.hdlHashLogErrCount = New Dictionary(Of BriefLogType, Integer)

            Call ServiceBriefLog.SetupLogFilePaths()
        End Sub

        ''' <summary>
        ''' A log above HOME_SERVICE_LOG_MAX_SIZE (1 MiB) is renamed to "&lt;base&gt;
        ''' &lt;yyyyMMdd&gt;.txt" in the same folder, and old copies are then pruned. Smaller or
        ''' missing files are left alone.
        ''' </summary>
        Private Shared Sub CleanUpLog(ByVal logFilePath As String)
            Dim lpFiLog As FileInfo = Nothing
            Try
                lpFiLog = New FileInfo(logFilePath)
                If lpFiLog.Exists AndAlso lpFiLog.Length > ServiceConstants.HOME_SERVICE_LOG_MAX_SIZE Then
                    Dim oNewFileName As String = String.Format("{0} {1}{2}", Path.GetFileNameWithoutExtension(lpFiLog.Name), DateTime.Now.ToString(ServiceConstants.HOME_SERVICE_LOG_TIME_STAMP_FORMAT), ServiceConstants.TEXT_FILE_EXTENSION)
                    Dim lpStrDestFilePath As String = Path.Combine(lpFiLog.DirectoryName, oNewFileName)
                    Try
                        ' A same-day archive is deleted first so MoveTo does not fail on an
                        ' existing target.
                        If File.Exists(lpStrDestFilePath) Then
                            File.SetAttributes(lpStrDestFilePath, FileAttributes.Normal)
                            File.Delete(lpStrDestFilePath)
                        End If
                        ' ClearSingleLog below receives the live log path, so its base name
                        ' matches every dated archive of this log.
                        lpFiLog.MoveTo(lpStrDestFilePath)

                    Catch exAsk As Exception
                        ' A failed move is only printed; pruning still runs below.
                        Console.WriteLine(exAsk.ToString)
                    End Try

                    ClearSingleLog(logFilePath)

                End If

            Catch exAsk As Exception
                Console.WriteLine(exAsk.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Rotates each registered path in turn and skips empty ones.
        ''' </summary>
        Private Shared Sub CleanUpLogs()
            Try
                For Each lpHashLogWriter As KeyValuePair(Of BriefLogType, String) In ServiceBriefLog.hdlHashLogWriters
                    If Not String.IsNullOrEmpty(lpHashLogWriter.Value) Then
                        Call CleanUpLog(lpHashLogWriter.Value)
                    End If
                Next

            Catch appTh As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                Console.WriteLine(ex.ToString & vbNewLine & "{8D5374E6-B5AE-4456-A1AC-BECB9BF6A458}")
            End Try
        End Sub

        ''' <summary>
        ''' Removes the older log files that belong to the given log file.
        ''' </summary>
        ''' <param name="logFilePath">Location of the log file whose older copies are removed.</param>
        Private Shared Sub ClearSingleLog(ByVal logFilePath As String)
            ' The base name comes from the live log, e.g. "ElvaRiaOnlineGeneralLog".
            Dim lpStrFileFolder As String = String.Empty
            Dim lpStrFileName As String = String.Empty
            Dim lpHdlArrLogFiles As ArrayList = Nothing
            Try

                lpStrFileName = Path.GetFileNameWithoutExtension(logFilePath)
                ' Trimming, then adding one separator, guarantees exactly one trailing separator.
                lpStrFileFolder = Path.GetDirectoryName(logFilePath).TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
                Dim lpCtrDirInfo As DirectoryInfo = New DirectoryInfo(lpStrFileFolder)

                lpHdlArrLogFiles = New ArrayList()
                Dim lpAryFiInfs() As FileInfo = lpCtrDirInfo.GetFiles("*.txt")
                ' Sorted ordinally ignoring case. A space sorts before a dot, so dated copies
                ' ("Log 2...") come before the live "Log.txt", and yyyyMMdd stamps sort oldest
                ' first.
                Array.Sort(lpAryFiInfs, Function(a As FileInfo, b As FileInfo) String.Compare(a.Name, b.Name, StringComparison.OrdinalIgnoreCase))
                For Each lpCtrFileInfo As FileInfo In lpAryFiInfs
                    Try
                        ' StartsWith matches the live file and its dated copies. A name that
                        ' merely contains the base name elsewhere, such as "Old
                        ' ElvaRiaOnlineGeneralLog.txt", is deleted outright.
                        If lpCtrFileInfo.Name.StartsWith(lpStrFileName) Then
                            lpHdlArrLogFiles.Add(lpCtrFileInfo)
                        Else
                            If lpCtrFileInfo.Name.Contains(lpStrFileName) Then
                                '--- We will physically delete non-qualified files
                                lpCtrFileInfo.Delete()
                            End If
                        End If

                    Catch appTh As Threading.ThreadAbortException
                        Throw
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                Next

                '--- Reversing array will assist in finding the oldest at the top of the array
                lpHdlArrLogFiles.Reverse()

                ' After the reverse, the live file (if present) and the newest copies are at the
                ' front, and indexes 3 and up are deleted. E.g. five copies A to E, oldest first,
                ' become E,D,C,B,A, so B and A are removed. With three or fewer files nothing is
                ' deleted; the i < Count check covers the final pass, where i equals Count.
                For i As Integer = MAX_NUMBER_OF_LOG_FILES To lpHdlArrLogFiles.Count '--- Note index starts from 0
                    Try
                        '--- We will start cleaning up the files after the MAX index
                        If i < lpHdlArrLogFiles.Count Then
                            CType(lpHdlArrLogFiles.Item(i), FileInfo).Delete()
                        End If

                    Catch appTh As Threading.ThreadAbortException
                        Throw
                    Catch ex As Exception
                        Console.WriteLine(ex.ToString)
                    End Try
                Next

            Catch appTh As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End Sub

        Private Shared Sub SetupLogFilePaths()
            Try
                ServiceBriefLog.hdlCntCulture = System.Globalization.CultureInfo.CurrentCulture

                '--- Initializing the folder path that all log files stay, 
                '     also checks to see if all required folders exist
                Using lpCtrNetEx As New CvNetEx
                    Dim lpStrCaptureToolLogDirPath As String = String.Empty
                    ' The returned directory must end with a separator, because "Logs\" is
                    ' appended directly.
                    ServiceBriefLog.strLibraryLogDirPath = lpCtrNetEx.GetHomeServiceExecutableDirPath & "Logs\"

                    '--- Check to see if log file directory exists
                    If Not Directory.Exists(ServiceBriefLog.strLibraryLogDirPath) Then
                        Call Directory.CreateDirectory(ServiceBriefLog.strLibraryLogDirPath)
                    End If
                End Using

                '--- Initializing the log file writers
                ServiceBriefLog.hdlHashLogWriters.Clear()
                ServiceBriefLog.hdlHashLogErrCount.Clear()

                '--- General
                Dim lpStrGeneralFilePath As String = strLibraryLogDirPath & ServiceConstants.HOME_SERVICE_GENERAL_LOG_FILE
                ServiceBriefLog.hdlHashLogWriters.Add(BriefLogType.General, lpStrGeneralFilePath)
                ServiceBriefLog.hdlHashLogErrCount.Add(BriefLogType.General, 0)

                '--- Conversion
                Dim lpStrConvFilePath As String = strLibraryLogDirPath & ServiceConstants.HOME_SERVICE_CONVERSION_LOG_FILE
                ServiceBriefLog.hdlHashLogWriters.Add(BriefLogType.Conversion, lpStrConvFilePath)
                ServiceBriefLog.hdlHashLogErrCount.Add(BriefLogType.Conversion, 0)

                '--- Upload
                Dim lpStrUplFilePath As String = strLibraryLogDirPath & ServiceConstants.HOME_SERVICE_UPLOAD_LOG_FILE
                ServiceBriefLog.hdlHashLogWriters.Add(BriefLogType.Upload, lpStrUplFilePath)
                ServiceBriefLog.hdlHashLogErrCount.Add(BriefLogType.Upload, 0)

            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Rotates logs at the current paths, rebuilds the paths with counters reset, then rotates
        ''' at the rebuilt paths. When the paths are unchanged, the second pass usually finds the
        ''' logs already moved.
        ''' </summary>
        Public Shared Sub ResetLogs()
            Call CleanUpLogs()
            Call SetupLogFilePaths()
            Call CleanUpLogs()
        End Sub

        ''' <summary>
        ''' Increments the intErrType counter without using it to filter. The message is written
        ''' exactly as given, with no timestamp or line break added.
        ''' </summary>
        Public Shared Sub AppendMessage(ByVal lpStrCustomizedMessage As String, ByVal intDesType As BriefLogType, ByVal intErrType As BriefLogType)
            Dim lpHdlTextWriter As TextWriterTraceListener = Nothing
            Dim lpIntErrCount As Integer = 0
            Dim lpStrMsgErrCount As String = String.Empty
            Try
                ' Exit Try skips everything to the outer End Try, so nothing is counted or
                ' written.
                If blDisableLog Then Exit Try

                Try
                    If ServiceBriefLog.hdlHashLogErrCount.ContainsKey(intErrType) Then
                        lpIntErrCount = ServiceBriefLog.hdlHashLogErrCount.Item(intErrType)
                        ServiceBriefLog.hdlHashLogErrCount.Item(intErrType) = lpIntErrCount + 1
                    End If

                Catch appTh As Threading.ThreadAbortException
                    Throw
                Catch ex As Exception
                    Console.WriteLine(ex.ToString & vbNewLine & "{90870EA9-7B79-4682-AE58-7C878F83729C}")
                End Try

                Try
                    If ServiceBriefLog.hdlHashLogWriters.ContainsKey(intDesType) Then
                        Dim lpStrLogPath As String = ServiceBriefLog.hdlHashLogWriters.Item(intDesType)
                        ' The Using block closes the file after each message, so it is never held
                        ' open between writes.
                        Using lpHdlWriter As New TextWriterTraceListener(ServiceBriefLog.hdlHashLogWriters.Item(intDesType))
                            lpHdlWriter.Name = Path.GetFileNameWithoutExtension(lpStrLogPath)
                            lpHdlWriter.Write(lpStrCustomizedMessage)

                            lpHdlWriter.Flush()
                        End Using

                    End If

                Catch appTh As Threading.ThreadAbortException
                    Throw
                Catch ex As Exception
                    Console.WriteLine(ex.ToString & vbNewLine & "{8FAA4684-9C59-4108-9718-9FCD7DB0988F}")
                End Try

            Catch appTh As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                Console.WriteLine(ex.ToString & vbNewLine & "{5C2975BD-D0BF-4677-9A1C-99F2A2E33EDD}")
            End Try
        End Sub

        Public Shared Sub AppendMessage(ByVal lpStrCustomizedMessage As String, ByVal intDesType As BriefLogType)
            ' Unknown has no counter entry, so messages through this overload are not counted.
            AppendMessage(lpStrCustomizedMessage, intDesType, BriefLogType.Unknown)
        End Sub

        ''' <summary>
        ''' Writes "&lt;time&gt; | message" with no line break, so an EndAppendMessage call finishes
        ''' the line. E.g. Begin("Converting") then End(" done") gives "&lt;time&gt; | Converting
        ''' done". A Nothing message is skipped, and errors are swallowed.
        ''' </summary>
        Public Shared Sub BeginAppendMessage(ByVal lpStrCustomizedMessage As String, ByVal intDesType As BriefLogType, ByVal intErrType As BriefLogType)
            Dim lpStrMessage As String = String.Empty
            Try
                If blDisableLog Then Exit Try
                If lpStrCustomizedMessage Is Nothing Then Exit Try
                If ServiceBriefLog.hdlCntCulture Is Nothing Then ServiceBriefLog.hdlCntCulture = System.Globalization.CultureInfo.CurrentCulture

                ServiceBriefLog.AppendMessage(DateTime.Now.ToString(ServiceBriefLog.hdlCntCulture) & " | " & lpStrCustomizedMessage, intDesType, intErrType)

            Catch appTh As Threading.ThreadAbortException
                Throw
            Catch ex As Exception

            End Try
        End Sub

        Public Shared Sub BeginAppendMessage(ByVal lpStrCustomizedMessage As String, ByVal intDesType As BriefLogType)
            BeginAppendMessage(lpStrCustomizedMessage, intDesType, BriefLogType.Unknown)
        End Sub

        Public Shared Sub EndAppendMessage(ByVal lpStrCustomizedMessage As String, ByVal intDesType As BriefLogType, ByVal intErrType As BriefLogType)
            Dim lpStrMessage As String = String.Empty
            Try
                ' VB's & treats Nothing as empty, so a Nothing message still writes a bare line
                ' break. The disable flag is checked inside AppendMessage.
                AppendMessage(lpStrCustomizedMessage & vbNewLine, intDesType, intErrType)
            Catch appTh As Threading.ThreadAbortException
                Throw
            Catch ex As Exception

            End Try
        End Sub

        Public Shared Sub EndAppendMessage(ByVal lpStrCustomizedMessage As String, ByVal intDesType As BriefLogType)
            EndAppendMessage(lpStrCustomizedMessage, intDesType, BriefLogType.Unknown)
        End Sub

        ''' <summary>
        ''' Timestamps each message and caps output per error type. Counts 1 to 3 are written as
        ''' given, count 4 is replaced by a "Too many error messages" notice, and later messages are
        ''' dropped until ResetLogs zeroes the counters. A type with no counter stays at 0, so its
        ''' messages are always written.
        ''' </summary>
        Public Shared Sub RecordMessage(ByVal lpStrCustomizedMessage As String, ByVal intDesType As BriefLogType, ByVal intErrType As BriefLogType)
            Dim lpBlRun As Boolean = False
            Dim lpIntErrCount As Integer = 0
            Dim lpStrMessage As String = String.Empty
            Try
                If blDisableLog Then Exit Try
                If lpStrCustomizedMessage Is Nothing Then Exit Try

                Try
                    If ServiceBriefLog.hdlHashLogErrCount.ContainsKey(intErrType) Then
                        lpIntErrCount = ServiceBriefLog.hdlHashLogErrCount.Item(intErrType)
                        lpIntErrCount += 1
                        ServiceBriefLog.hdlHashLogErrCount.Item(intErrType) = lpIntErrCount
                    End If

                Catch appTh As Threading.ThreadAbortException
                    Throw
                Catch ex As Exception

                End Try

                Try
                    If lpIntErrCount <= MAX_NUMBER_OF_LOG_FILES Then
                        ' If hdlCntCulture is still Nothing, DateTime.ToString uses the current
                        ' culture.
                        lpStrMessage &= DateTime.Now.ToString(ServiceBriefLog.hdlCntCulture)
                        If lpStrCustomizedMessage IsNot Nothing Then
                            lpStrMessage &= " | " & lpStrCustomizedMessage & vbNewLine
                        End If

                        lpBlRun = True

                    ElseIf lpIntErrCount = MAX_NUMBER_OF_LOG_FILES + 1 Then
                        lpStrMessage &= DateTime.Now.ToString(ServiceBriefLog.hdlCntCulture)
                        If lpStrCustomizedMessage IsNot Nothing Then
                            lpStrMessage &= " | Too many error messages, please review the detailed log file for more information." & vbNewLine
                        End If

                        lpBlRun = True
                    End If

                    If lpBlRun Then
                        ' The two-argument overload passes Unknown, so this write is not counted a
                        ' second time.
                        ServiceBriefLog.AppendMessage(lpStrMessage, intDesType)
                    End If

                Catch ex As Exception

                End Try

            Catch appTh As Threading.ThreadAbortException
                Throw
            Catch ex As Exception

            End Try
        End Sub

        Public Shared Sub RecordMessage(ByVal lpStrCustomizedMessage As String, ByVal intDesType As BriefLogType)
            RecordMessage(lpStrCustomizedMessage, intDesType, BriefLogType.Unknown)
        End Sub

    End Class
End Namespace
