' Shows a form whose button opens a modal ShowFinder dialog for a fixed recording tag, and
' provides synchronized logging methods. The constructor creates a log file in a Logs folder under
' the application base directory and keeps its trace listener in LogWriter. Each logging method
' writes to that listener and flushes it. When LogWriter is Nothing, the message goes to the hosts
' in CV247HostList instead.
Imports System.IO
Imports System.Runtime.CompilerServices
Imports CaptureAndConvert
Imports CalbeVex

Public Class ShowFinderTestForm

    Property LogWriter As Diagnostics.TextWriterTraceListener
    Private _startupLogFile As String
    Private _CV247HostList As List(Of CV247Host) = Nothing
    Private Property CV247HostList As List(Of CV247Host)
        Get
            Return _CV247HostList
        End Get
        Set(ByVal value As List(Of CV247Host))
            _CV247HostList = value
        End Set
    End Property


    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        StartupLogging()

    End Sub

    ''' <summary>
    ''' Falls back to the base directory when the Logs subfolder cannot be created or any step
    ''' throws, so callers get a directory path instead of an exception.
    ''' </summary>
    Private Function GetLogDirectory() As String
        Dim logDirectory As String = AppDomain.CurrentDomain.BaseDirectory

        Try
            logDirectory = String.Format("{0}Logs\ElvaRia 24-7\", AppDomain.CurrentDomain.BaseDirectory)
            If Not IO.Directory.Exists(logDirectory) Then
                If IO.Directory.CreateDirectory(logDirectory) Is Nothing Then
                    logDirectory = AppDomain.CurrentDomain.BaseDirectory
                End If
            End If
        Catch ex As Exception
            logDirectory = AppDomain.CurrentDomain.BaseDirectory
        End Try
        Return logDirectory
    End Function

    ''' <summary>
    ''' Exceptions are swallowed, so a failure leaves LogWriter as Nothing and later log calls fall
    ''' through to the host list.
    ''' </summary>
    Private Sub StartupLogging()
        Try
            _startupLogFile = String.Format("{0}NorvoTixLog.txt", GetLogDirectory)
            LogWriter = Utilities.Logger.CreateANewLogFileAndAddToTraceListener(_startupLogFile)

        Catch ex As Exception
        End Try
    End Sub

    Private Sub RedirectLogging(ByVal server As CV247Host)
        Try
            Dim deviceLog As Diagnostics.TextWriterTraceListener = Utilities.Logger.CreateANewLogFileAndAddToTraceListener(String.Format("{0}NorvoTixLog{1}.txt", GetLogDirectory, server.HostIP))
            server.LogWriter = deviceLog
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' An index outside the list throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Function GetDeviceLog(ByVal deviceIndex As Integer) As Object
        Return CV247HostList(deviceIndex).LogWriter
    End Function

    ''' <summary>
    ''' Synchronized locks on the form instance, so concurrent log calls cannot interleave their
    ''' writes. The full exception text, including the stack trace, is written without a timestamp.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Sub LogException(ByVal ex As Exception)
        If Not IsNothing(ex) Then
            If Not IsNothing(Me.LogWriter) Then
                Me.LogWriter.WriteLine(ex.ToString)
                ' Flushing after each entry sends it to the file at once instead of leaving it in
                ' the buffer.
                Me.LogWriter.Flush()

            ElseIf Not IsNothing(CV247HostList) Then
                For Each host As CV247Host In CV247HostList
                    If Not IsNothing(host) Then
                        host.LogException(ex)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the time string as a prefix, then the message, on one line. A Nothing message is
    ''' ignored.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Sub Log(ByVal msg As String)
        If Not IsNothing(msg) Then
            If Not IsNothing(LogWriter) Then
                LogWriter.WriteLine(CalbeVex.Instance().NowTimeString & msg)
                LogWriter.Flush()

            ElseIf Not IsNothing(CV247HostList) Then
                For Each host As CV247Host In CV247HostList
                    If Not IsNothing(host) Then
                        host.Log(msg)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes the message raw, with no timestamp and no line break, so successive calls continue
    ''' the same line.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Sub Log2(ByVal msg As String)
        If Not IsNothing(msg) Then
            If Not IsNothing(LogWriter) Then
                LogWriter.Write(msg)
                LogWriter.Flush()

            ElseIf Not IsNothing(CV247HostList) Then
                For Each host As CV247Host In CV247HostList
                    host.Log2(msg)
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' The leading CR LF ends any line left open by Log2 before the timestamped entry is written.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Sub LnLog(ByVal msg As String)
        If Not IsNothing(msg) Then
            If Not IsNothing(LogWriter) Then
                LogWriter.WriteLine(Chr(13) & Chr(10) & CalbeVex.Instance().NowTimeString & msg)
                LogWriter.Flush()

            ElseIf Not IsNothing(CV247HostList) Then
                For Each host As CV247Host In CV247HostList
                    If Not IsNothing(host) Then
                        host.LnLog(msg)
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' The trailing CR LF plus WriteLine's own newline leaves a blank line after the entry.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Public Sub LogLn(ByVal msg As String)
        If Not IsNothing(msg) Then
            If Not IsNothing(LogWriter) Then
                LogWriter.WriteLine(CalbeVex.Instance().NowTimeString & msg & Chr(13) & Chr(10))
                LogWriter.Flush()

            ElseIf Not IsNothing(CV247HostList) Then
                For Each host As CV247Host In CV247HostList
                    If Not IsNothing(host) Then
                        host.LogLn(msg)
                    End If
                Next
            End If
        End If

    End Sub


    ''' <summary>
    ''' Builds a host and tag that share this form's writer, then shows ShowFinder modally in
    ''' recording mode. Errors only reach the console.
    ''' </summary>
    Private Sub Button1_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim showFinderForm As ShowFinder = Nothing
        Try
            Dim cv247Host As CV247Host = New CV247Host()
            cv247Host.LogWriter = LogWriter

            ' The tag takes the host created above as its last argument.
            Dim eqTag As EQTag = New EQTag(1, "\\devpc.example\TalmeNexT1\2014.12.19-Friday 19 December 2014(2).wtv", 635545928656581022, 0, 635545928656581022, cv247Host)
            showFinderForm = New ShowFinder(Nothing, eqTag, "7 Digital")
            showFinderForm.LogWriter = LogWriter
            showFinderForm.IsRecording = True
            showFinderForm.ShowDialog()
            showFinderForm.Dispose()

            Application.DoEvents()
        Catch ex As Exception
            Console.WriteLine(ex.ToString)

        Finally
            ' Runs on success and on failure, so a ShowFinder created before an exception is still
            ' disposed.
            If Not IsNothing(showFinderForm) Then
                showFinderForm.Dispose()
            End If
        End Try

    End Sub
End Class
