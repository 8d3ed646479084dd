' Writes timestamped entries to one text file through a TextWriterTraceListener and echoes each to
' the console. Each entry can carry text, a trace code and exception details. LogInfo opens the
' file lazily by calling StartLogging, which creates the folder and, when the trace flag is set,
' also registers the listener with Trace.Listeners and Logger. StopLogging undoes that
' registration and closes the file, and Dispose runs StopLogging before disposing the listener.
' Subclasses use the protected constructor, then set the path and flag themselves.
Imports System.IO

Imports CaptureAndConvert.Utilities

Namespace Log

    ''' <summary>
    ''' User should faithfully call the cleanup mechanism, the disposing feature should work fine.
    ''' </summary>
    Friend Class AtomLog
        Implements IDisposable

#Region "Resources"

        ''' <summary>
        ''' Set by the first Dispose call; later calls skip StopLogging and listener disposal.
        ''' </summary>
        Private disposedValue As Boolean

        ''' <summary>
        ''' When True, StartLogging shares the listener with Trace and Logger, so other Trace output
        ''' also lands in this file.
        ''' </summary>
        Protected blAddToTraceListener As Boolean
        Protected strLogFilePath As String
        ''' <summary>
        ''' Stays Nothing until StartLogging runs; LogInfo uses that to decide whether to open the
        ''' file.
        ''' </summary>
        Protected hdlLogWriter As TextWriterTraceListener

        Public ReadOnly Property LogFilePath As String
            Get
                Return Me.strLogFilePath
            End Get
        End Property

#End Region

#Region "Initializations"

        Protected Sub New()
            InitializeAttributes()
        End Sub

        Public Sub New(ByVal logFilePath As String)
            InitializeAttributes()
            Me.strLogFilePath = logFilePath
        End Sub

        Public Sub New(ByVal logFilePath As String, ByVal addToTraceListener As Boolean)
            InitializeAttributes()
            Me.strLogFilePath = logFilePath
            Me.blAddToTraceListener = addToTraceListener
        End Sub

        ''' <summary>
        ''' Every constructor calls this first, so the path and flag assigned afterwards override
        ''' these defaults.
        ''' </summary>
        Private Sub InitializeAttributes()
            Me.disposedValue = False
            Me.blAddToTraceListener = False
            Me.strLogFilePath = Nothing
            Me.hdlLogWriter = Nothing
        End Sub

#End Region

        Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
            If Not Me.disposedValue Then
                ' Unregistering first keeps Trace.Listeners and Logger from holding a listener
                ' that is disposed just after.
                Call Me.StopLogging()
                If hdlLogWriter IsNot Nothing Then
                    Call Me.hdlLogWriter.Dispose()
                End If
            End If
            Me.disposedValue = True
        End Sub

        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Call Me.Dispose(True)
            Call GC.SuppressFinalize(Me)
        End Sub

        Public Overridable Sub StartLogging()
            ' With no path set, GetDirectoryName returns Nothing and CreateDirectory throws;
            ' LogInfo's catch then reports it on the console.
            Dim lpStrDir As String = Path.GetDirectoryName(Me.strLogFilePath)
            If Not Directory.Exists(lpStrDir) Then
                Call Directory.CreateDirectory(lpStrDir)
            End If

            Me.hdlLogWriter = New TextWriterTraceListener(Me.strLogFilePath)
            ' The listener is named after the file's base name, e.g. a path ending in 42_Intro.txt
            ' gives 42_Intro.
            Me.hdlLogWriter.Name = Path.GetFileNameWithoutExtension(Me.strLogFilePath)

            If Me.blAddToTraceListener Then
                Call Trace.Listeners.Add(Me.hdlLogWriter)
                ' AutoFlush is a global Trace setting, so it affects every registered listener,
                ' not just this one.
                Trace.AutoFlush = True

                Logger.AddLogFile(Me.hdlLogWriter)
            End If
        End Sub

        Public Overridable Sub StopLogging()
            If Me.hdlLogWriter IsNot Nothing Then
                Logger.CloseLogFileAndRemoveFromTraceListener(Me.hdlLogWriter)
                Trace.Listeners.Remove(Me.hdlLogWriter)
                Call Me.hdlLogWriter.Close()
            End If
        End Sub

        Public Overridable Sub LogInfo(ByVal appEx As Exception, ByVal text As String, ByVal trace As String)
            Dim lpStrMsg As String = String.Empty
            Try
                If hdlLogWriter Is Nothing Then
                    Me.StartLogging()
                End If

                ' Entry layout is a timestamp line, then text, "Trace Code: x" and exception lines
                ' only when given; e.g. text "Upload failed" with trace "T7" gives three lines,
                ' and WriteLine adds a further line break, leaving a blank line between entries.
                lpStrMsg = DateTime.Now.ToString & vbNewLine
                If Not String.IsNullOrEmpty(text) Then
                    lpStrMsg &= text & vbNewLine
                End If
                If Not String.IsNullOrEmpty(trace) Then
                    lpStrMsg &= String.Format("Trace Code: {0}", trace) & vbNewLine
                End If
                If appEx IsNot Nothing Then
                    lpStrMsg &= appEx.ToString & vbNewLine
                End If

                Call Me.hdlLogWriter.WriteLine(lpStrMsg)
                Me.hdlLogWriter.Flush()

                Console.WriteLine(lpStrMsg)

            Catch appTh As Threading.ThreadAbortException

                ' Rethrown explicitly so a thread abort is not reported as a logging failure by
                ' the handler below.
                Throw
            Catch ex As Exception
                ' Any other failure, including one in StartLogging, is only printed; the caller
                ' never sees an exception.
                Console.WriteLine(String.Format("Error occurred while logging message. {0} {1}", "{2E0BCEDF-F618-401a-A20D-D0470A95A6BA}", ex.ToString))
            End Try
        End Sub

        ''' <summary>
        ''' Removing the leading slash and replacing all other invalid filname characters
        ''' with a space character to be suitble when appending text to a log file name.
        ''' </summary>
        Protected Overloads Shared Function FilterIllegalCharacters(ByVal content As String) As String
            ' Get the array of invalid characters.
            Dim invalidFileNameChars() As Char = System.IO.Path.GetInvalidFileNameChars()

            ' Loop on all of the invalid characters.
            For idx As Integer = 0 To invalidFileNameChars.Length - 1
                Dim invalidChar As Char = invalidFileNameChars(idx)

                ' Each invalid character becomes a space, so the length is unchanged: "Part 1/2"
                ' becomes "Part 1 2". A content of Nothing throws here.
                content = content.Replace(invalidChar, " ")
            Next

            content = content.Replace("""", " ")

            Return content
        End Function

    End Class

End Namespace
