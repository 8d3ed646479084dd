' StartLogging must run before RecordMessage can write. Until the listener exists, RecordMessage
' fails on Nothing, the error is swallowed and the message is lost. The listener is also passed to
' CaptureAndConvert.Utilities.Logger.AddLogFile. ResetLog calls stop, size check and start in that
' order, so the file is closed before it may be deleted and then reopened. Each method with a Try
' drops its errors, except ThreadAbortException.
#Region " Imports "

Imports System.Globalization
Imports System.IO

Imports FenviNor

#End Region

''' <summary>
''' Writes all messages through one shared trace listener to Logs\DorvoVelLog.txt under the
''' application directory.
''' </summary>
Friend Class CvLog

#Region " Class Member Declarations "

    Private Shared cntCulture As CultureInfo = Nothing
    Private Shared cntLogWriter As TextWriterTraceListener = Nothing

#End Region

#Region " Class Methods "

    Friend Shared Sub StartLogging()
        Dim strLogDirPath As String = String.Empty
        Dim strLogFilePath As String = String.Empty

        Try
            ' Path.Combine keeps the trailing separator of "Logs\", so the file name can be joined
            ' by plain concatenation.
            strLogDirPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs\")
            If Not Directory.Exists(strLogDirPath) Then
                Directory.CreateDirectory(strLogDirPath)
            End If

            strLogFilePath = strLogDirPath & CvConstants.EDITOR_LOG_NAME
            cntLogWriter = New TextWriterTraceListener(strLogFilePath)
            CaptureAndConvert.Utilities.Logger.AddLogFile(cntLogWriter)
            Trace.Listeners.Add(cntLogWriter)
            ' AutoFlush pushes each Trace write to the file at once, and RecordMessage also
            ' flushes explicitly.
            Trace.AutoFlush = True
            cntCulture = CultureInfo.CurrentCulture

            CvLog.RecordMessage(Nothing, "Log started.", "{8FF4B158-50A9-4758-9B56-1AFABDC4D8EC}")
        Catch thrdEx As System.Threading.ThreadAbortException
            Throw thrdEx
        Catch ex As Exception
        Finally
        End Try
    End Sub

    Friend Shared Sub StopLogging()
        Try
            If cntLogWriter IsNot Nothing Then
                CvLog.RecordMessage(Nothing, "Log stopped.", "{3086EFDB-7CF3-4eb0-8128-4CEADA762647}")
                cntLogWriter.Flush()
                cntLogWriter.Close()
                ' Removing the closed listener keeps later Trace output away from it, though the
                ' field still refers to it.
                Trace.Listeners.Remove(cntLogWriter)
            End If
        Catch thrdEx As System.Threading.ThreadAbortException
            Throw thrdEx
        Catch ex As Exception
        End Try
    End Sub

    Friend Shared Sub CleanUpLog()
        Dim strLogDirPath As String = String.Empty
        Dim fleLog As FileInfo = Nothing
        Dim cdxNet As CvNetEx = Nothing

        Try
            cdxNet = New CvNetEx
            strLogDirPath = cdxNet.GetLibraryServerExecutableDirPath() & "Logs\"
            fleLog = New FileInfo(strLogDirPath & CvConstants.EDITOR_LOG_NAME)
            ' A missing log makes Length throw, which is swallowed, so nothing is deleted.
            If fleLog.Length > CvConstants.MAX_LOG_FILE_SIZE Then
                fleLog.Delete()
            End If
        Catch thrdEx As System.Threading.ThreadAbortException
            Throw thrdEx
        Catch ex As Exception
        Finally
            If Not cdxNet Is Nothing Then
                cdxNet.Dispose()
            End If
        End Try
    End Sub

    Friend Shared Sub ResetLog()
        CvLog.StopLogging()
        CvLog.CleanUpLog()
        CvLog.StartLogging()
    End Sub

    Friend Shared Sub RecordMessage(ByVal lpEx As Exception, ByVal lpMsg As String, ByVal lpTraceCode As String)
        Dim strMessage As String = String.Empty

        Try
            ' Each entry is a block: the timestamp in the culture captured at start, then the
            ' message, trace code and exception text when given, each on its own line. The closing
            ' vbCrLf plus WriteLine leaves a blank line between entries.
            strMessage = strMessage & DateTime.Now.ToString(cntCulture) & vbCrLf
            If lpMsg IsNot Nothing Then
                strMessage = strMessage & lpMsg & vbCrLf
            End If
            If lpTraceCode IsNot Nothing Then
                strMessage = strMessage & "Trace Code: " & lpTraceCode & vbCrLf
            End If
            If lpEx IsNot Nothing Then
                strMessage = strMessage & lpEx.ToString() & vbCrLf
            End If

            cntLogWriter.WriteLine(strMessage)
            cntLogWriter.Flush()
        Catch thrdEx As System.Threading.ThreadAbortException
            Throw thrdEx
        Catch ex As Exception
        End Try
    End Sub

#End Region

End Class
