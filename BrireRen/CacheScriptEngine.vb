Imports System.Net.Sockets
Imports System.Text

''' <summary>
''' The HTTP side of the sync port: GET requests for the home viewer's files go to
''' CvFileRequestHandler (category.xml, videodetails.xml, cache.dat with a query string); any other
''' request gets "404 Not Found".
''' </summary>
Friend Class CacheScriptEngine

    Public Shared Sub SendBinaryHTTPResponse(ByVal socket As Socket, ByVal header As String)
        Dim fileRequest As String = CvFileRequestHandler.GetFileRequestDetails(header)

        If String.IsNullOrEmpty(fileRequest) OrElse fileRequest.IndexOf("?"c) < 0 Then
            SendHTTP404(socket, header)
        Else
            CvFileRequestHandler.SendFileData(socket, fileRequest)
        End If
    End Sub

    Public Shared Sub SendHTTP404(ByVal socket As Socket, ByVal header As String)
        Dim body As Byte() = Encoding.UTF8.GetBytes("<html><body><h1>404 Not Found</h1></body></html>")
        Dim responseHeader As String = "HTTP/1.0 404 Not Found" & vbCrLf &
            "Content-Length: " & body.Length & vbCrLf &
            "Content-Type: text/html" & vbCrLf &
            "Connection: close" & vbCrLf & vbCrLf

        socket.Send(Encoding.UTF8.GetBytes(responseHeader))
        socket.Send(body)
    End Sub

End Class
