Imports System.IO

Namespace CalbeVex
    ''' <summary>
    ''' Hands out the 24-7 utility singleton. A module, so that both CalbeVex.Instance() (the
    ''' namespace, whose modules lend it their members) and CalbeVex.CalbeVex.Instance() bind.
    ''' </summary>
    Public Module CalbeVex
        Public Function Instance() As OBLETRA.Utility.CalbeVex
            Return OBLETRA.Utility.CalbeVex.Instance()
        End Function

        ''' <summary>
        ''' Opens (appending) the log file, creating its folder, and adds it to the trace
        ''' listeners; the listener is named by the file so it is added once.
        ''' </summary>
        Public Function CreateLogFileAndAddToTraceListener(ByVal logFileName As String) As TextWriterTraceListener
            Dim folder As String = Path.GetDirectoryName(logFileName)
            If Not String.IsNullOrEmpty(folder) AndAlso Not Directory.Exists(folder) Then
                Directory.CreateDirectory(folder)
            End If
            Dim listener As TextWriterTraceListener = TryCast(Trace.Listeners(logFileName), TextWriterTraceListener)
            If listener Is Nothing Then
                listener = New TextWriterTraceListener(New StreamWriter(logFileName, True), logFileName)
                Trace.Listeners.Add(listener)
            End If
            Trace.AutoFlush = True
            Return listener
        End Function

        Public Sub CloseLogFileAndRemoveFromTraceListener(ByVal logWriter As TextWriterTraceListener)
            If logWriter Is Nothing Then Return
            Trace.Listeners.Remove(logWriter)
            logWriter.Close()
            logWriter.Dispose()
        End Sub

    End Module
End Namespace
