''' <summary>
''' Adapts the accelerator library's log-writer interface onto the service log, passing errors
''' through with their exception and trace code, and recording formatted lines with neither.
''' </summary>
Class AcceleratorLogWriter
    Implements Accelerate.ILogWriter

    Public Sub WriteError(ex As Exception, message As String, traceCode As String) Implements Accelerate.ILogWriter.WriteError
        Log.ServiceLog.RecordMessage(ex, message, traceCode)
    End Sub

    Public Sub WriteLine(format As String, ParamArray args() As Object) Implements Accelerate.ILogWriter.WriteLine
        Dim line = String.Format(format, args)
        Log.ServiceLog.RecordMessage(Nothing, line, Nothing)
    End Sub
End Class
