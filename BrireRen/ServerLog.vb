Imports System.IO
Imports FenviNor.Log

''' <summary>
''' The service's own log: files "elvariapublisher_yyyyMMdd.log" under Logs\ElvaRia Publisher Service
''' beside the executable (where the unhandled-exception file also goes).
''' </summary>
Public Class ServerLogger
    Inherits LoggerBase

    Sub New()
        DirectoryPath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Logs\ElvaRia Publisher Service\")
        FilePrefix = "elvariapublisher"
    End Sub
End Class

''' <summary>
''' Messages of the service. Errors (an exception given) are always written; plain messages only
''' while PerformLogging is on (the detailed-log option of the library, on until it is read).
''' </summary>
Public Class ServerLog

    Public Shared Property PerformLogging As Boolean = True

    Public Shared Sub Log(ByVal message As String)
        If PerformLogging Then
            LoggerManager(Of ServerLogger).RecordMessage(Nothing, message)
        End If
    End Sub

    Public Shared Sub Log(ByVal ex As Exception, ByVal message As String)
        If ex Is Nothing Then
            Log(message)
        Else
            LoggerManager(Of ServerLogger).RecordMessage(ex, message)
        End If
    End Sub

    Public Shared Sub CloseLoggers()
        LoggerManager(Of ServerLogger).CloseLogger()
    End Sub

End Class

''' <summary>
''' The request log RenvoVelRequests.txt in the database folder, one line per client request
''' ("header|d/m/yyyy|time"); the usage report (command 36) sends this file.
''' </summary>
Public Class RequestLog

    Private Shared ReadOnly writeLock As New Object()

    Public Shared Property DetailedLogging As Boolean

    Public Shared Sub DetailedLog(ByVal line As String)
        If Not DetailedLogging Then
            Return
        End If

        Try
            SyncLock writeLock
                File.AppendAllText(Path.Combine(CvLibraryInfo.DatabaseDirPath, "RenvoVelRequests.txt"), line & Environment.NewLine)
            End SyncLock
        Catch ex As Exception
            ServerLog.Log(ex, "Unable to write the request log.")
        End Try
    End Sub

End Class
