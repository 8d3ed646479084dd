' Periodically checks the library server over a socket and passes the result on as the service
' health status. The constructor picks the local or remote server IP. It then registers a
' thread-pool wait on an auto-reset event, so the callback runs every 30 seconds, or at once when
' CheckLibraryServiceStatus signals the event. The callback logs any exception instead of letting
' it escape onto the thread pool.
Imports System.Threading
Imports ElvaRia.Library.DownloadService.Client
Imports ElvaRia.Upload.Components

Public Class LibraryServiceHealthChecker
    Const DEFAULT_INTERVAL As Integer = 30000
    Private _waitObject As AutoResetEvent = Nothing
    Private _waitHandle As RegisteredWaitHandle = Nothing
    Private _libraryTcpServer As SyncSocket = Nothing
    Sub New()
        Me._libraryTcpServer = New SyncSocket
        Using cvNetEx = New FenviNor.CvNetEx
            If cvNetEx.IsLocalLibraryServer Then
                Me._libraryTcpServer.LibraryServerIP = cvNetEx.GetLocalServerIp.ToString
            Else
                Me._libraryTcpServer.LibraryServerIP = cvNetEx.GetRemoteServerIP
            End If
        End Using
        Me._waitObject = New AutoResetEvent(False)
        ' With executeOnlyOnce set to False the registration keeps repeating, and each timeout or
        ' Set runs the callback once; the AutoResetEvent resets itself after releasing the wait.
        Me._waitHandle = ThreadPool.RegisterWaitForSingleObject(Me._waitObject, New WaitOrTimerCallback(AddressOf Me.CheckLibraryServiceHealthCallBack), New Object, DEFAULT_INTERVAL, False)
    End Sub

    ''' <summary>
    ''' Set the control to check the library service status now.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckLibraryServiceStatus() As Boolean
        ' Returns the result of Set, True when the event was signalled.
        Return Me._waitObject.Set
    End Function

    Private Sub CheckLibraryServiceHealthCallBack(ByVal state As Object, ByVal timeout As Boolean)
        Try
            If Me._libraryTcpServer IsNot Nothing Then
                RecordItemCollectionModelController.SetServiceHealthStatus(Me._libraryTcpServer.StartConnection41)
            End If
        Catch ex As Exception
            GeneralLog.RecordMessage(ex, "Error occurred while handling WaitForAutoSaveSignalOrTimeout.", "{3C525D41-B7AE-4AC5-9E06-927B6F0F6BF6}")
        End Try
    End Sub
End Class
