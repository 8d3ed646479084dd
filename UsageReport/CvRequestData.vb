' Keeps shared in-memory lists of detail, binary and search requests from the library request log,
' clearing them and calling the parser only when the log's last write time changes, with a mutex
' serializing refreshes.
Imports System.IO
Imports System.Threading

Public Class CvRequestData
    Private Const ACCESS_WAIT_TIMEOUT = 2 * 60 * 1000   '2 minutes

    Public Shared Property DetailRequest As New List(Of CvDetailRequest)
    Public Shared Property BinaryRequest As New List(Of CvBinaryRequest)
    Public Shared Property SearchRequest As New List(Of CvSearchRequest)
    Public Shared Property LastWriteTime As Long

    Private Shared accessLock As New Mutex(False)

    Public Shared Sub Refresh()
        ' If the lock isn't obtained within two minutes, Refresh returns without error and the
        ' lists keep their old contents.
        If accessLock.WaitOne(ACCESS_WAIT_TIMEOUT, False) Then
            Try
                If Not IO.File.Exists(CvLibraryServerInfo.RequestLogFilePath) Then
                    Throw New FileNotFoundException(String.Format("Cannot find library request log. {0}", CvLibraryServerInfo.RequestLogFilePath))
                Else
                    Dim fi As New FileInfo(CvLibraryServerInfo.RequestLogFilePath)
                    If fi.LastWriteTime.Ticks <> LastWriteTime Then
                        DetailRequest.Clear()
                        BinaryRequest.Clear()
                        SearchRequest.Clear()
                        CvRequestDataParser.ParseRequest()
                        ' Stored only after parsing succeeds, so a parse that throws is retried on
                        ' the next call.
                        LastWriteTime = fi.LastWriteTime.Ticks
                    End If
                End If
            Finally
                accessLock.ReleaseMutex()
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Doesn't take the lock or reset LastWriteTime, so a later Refresh leaves these lists empty
    ''' until the log file changes.
    ''' </summary>
    Public Shared Sub ReleaseResources()
        DetailRequest = New List(Of CvDetailRequest)
        BinaryRequest = New List(Of CvBinaryRequest)
        SearchRequest = New List(Of CvSearchRequest)
    End Sub
End Class
