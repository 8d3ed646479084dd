' Stand-in for the maker's online ElvaRia Exchange service and its sign-in (OAuth) server, which
' cannot be reached from here. It listens on loopback, keeps the master lists it is given and
' records what a client contributes. Sign-in is refused unless the run's own call added the
' account (AddAccount / --account); the browser sign-in page always answers "not signed in".
Imports System.IO
Imports System.Net
Imports System.Runtime.Serialization.Json
Imports System.Text
Imports System.Threading
Imports ElvaRia.Exchange.Client.Component.Models
Imports ElvaRia.Library.Api.Client.Models
Imports ElvaRia.Library.Api.Client.Models.Authorization.Client

Public Class ExchangeServer
    Implements IDisposable

    Private ReadOnly _listener As New HttpListener()
    Private ReadOnly _lock As New Object()
    Private ReadOnly _accounts As New Dictionary(Of String, String)
    Private ReadOnly _tokens As New HashSet(Of String)

    Public ReadOnly Property Categories As New List(Of NewHomeCategory)
    Public ReadOnly Property Channels As New List(Of MediaChannel)
    Public ReadOnly Property Ratings As New List(Of VideoRating)
    Public ReadOnly Property Series As New List(Of VideoSeries)
    ''' <summary>The videos contributed, in the order received.</summary>
    Public ReadOnly Property Videos As New List(Of LSMasterVideo)
    ''' <summary>Each contribution's request body as received ("POST path body").</summary>
    Public ReadOnly Property Received As New List(Of String)
    Public Property Log As TextWriter = TextWriter.Null

    Public Sub New(ByVal prefix As String)
        _listener.Prefixes.Add(prefix)
    End Sub

    Public Sub AddAccount(ByVal userName As String, ByVal password As String)
        SyncLock _lock
            _accounts(userName) = password
        End SyncLock
    End Sub

    Public Sub Start()
        _listener.Start()
        Dim worker As New Thread(AddressOf Listen) With {.IsBackground = True}
        worker.Start()
    End Sub

    Private Sub Listen()
        While _listener.IsListening
            Dim context As HttpListenerContext
            Try
                context = _listener.GetContext()
            Catch ex As Exception
                Return
            End Try
            Try
                Handle(context)
            Catch ex As Exception
                Log.WriteLine("error: " & ex.Message)
                ' Once the reply has begun (e.g. the client went away while it was written), the
                ' status can no longer be set; the listener goes on with the next request.
                Try
                    context.Response.StatusCode = 500
                Catch
                End Try
            End Try
            context.Response.Close()
        End While
    End Sub

    Private Sub Handle(ByVal context As HttpListenerContext)
        Dim request = context.Request
        Dim path As String = request.Url.AbsolutePath.TrimEnd("/"c)
        Dim body As String = New StreamReader(request.InputStream, Encoding.UTF8).ReadToEnd()
        Log.WriteLine("{0} {1}", request.HttpMethod, request.Url.PathAndQuery)
        If path = "/oauth/token" Then
            Dim form = System.Web.HttpUtility.ParseQueryString(body)
            Dim token As New CvTokenResponse()
            Dim password As String = Nothing
            SyncLock _lock
                If form("grant_type") = "password" AndAlso _accounts.TryGetValue(If(form("username"), ""), password) AndAlso password = form("password") Then
                    token.access_token = Guid.NewGuid().ToString("N")
                    token.refresh_token = Guid.NewGuid().ToString("N")
                    _tokens.Add(token.access_token)
                Else
                    token.error = "invalid_grant"
                    context.Response.StatusCode = 400
                End If
            End SyncLock
            Reply(context, token)
        ElseIf path = "/oauth/authorize" Then
            Reply(context, "<html><body>Not signed in. Browser sign-in is not available here.</body></html>", "text/html")
        ElseIf path.StartsWith("/api/") Then
            Dim authorization As String = If(request.Headers("Authorization"), "")
            SyncLock _lock
                If Not authorization.StartsWith("Bearer ") OrElse Not _tokens.Contains(authorization.Substring(7)) Then
                    context.Response.StatusCode = 401
                    Return
                End If
                HandleApi(context, request.HttpMethod, path.Substring(5), body)
            End SyncLock
        Else
            Reply(context, "<html><body>ElvaRia Exchange (stand-in)</body></html>", "text/html")
        End If
    End Sub

    Private Sub HandleApi(ByVal context As HttpListenerContext, ByVal method As String, ByVal path As String, ByVal body As String)
        If method = "POST" Then
            Received.Add(String.Format("POST {0} {1}", path, body))
            Log.WriteLine("received: " & body)
        End If
        Select Case True
            Case path = "categories"
                Reply(context, Categories)
            Case path = "channels"
                Reply(context, Channels)
            Case path = "ratings"
                Reply(context, Ratings)
            Case path = "series" AndAlso method = "POST"
                Dim added = New VideoSeries With {.Id = CULng(Series.Count + 1001), .Name = FromJson(Of LSMasterSeries)(body).Name}
                Series.Add(added)
                Reply(context, added)
            Case path = "series"
                Dim name = context.Request.QueryString("name")
                Reply(context, Series.Where(Function(s) name Is Nothing OrElse String.Compare(s.Name, name, True) = 0).ToList())
            Case path = "videos" AndAlso method = "POST"
                Dim video = FromJson(Of LSMasterVideo)(body)
                Videos.Add(video)
                Reply(context, video)
            Case path.StartsWith("videos/")
                Dim video = Videos.FirstOrDefault(Function(v) v.TrackingCode = Uri.UnescapeDataString(path.Substring(7)))
                If video Is Nothing Then
                    context.Response.StatusCode = 404
                Else
                    Reply(context, video)
                End If
            Case Else
                context.Response.StatusCode = 404
        End Select
    End Sub

    Private Shared Function FromJson(Of T)(ByVal json As String) As T
        Using stream As New MemoryStream(Encoding.UTF8.GetBytes(json))
            Return CType(New DataContractJsonSerializer(GetType(T)).ReadObject(stream), T)
        End Using
    End Function

    Private Shared Sub Reply(Of T)(ByVal context As HttpListenerContext, ByVal value As T)
        Using stream As New MemoryStream()
            Call New DataContractJsonSerializer(GetType(T)).WriteObject(stream, value)
            Reply(context, Encoding.UTF8.GetString(stream.ToArray()), "application/json")
        End Using
    End Sub

    Private Shared Sub Reply(ByVal context As HttpListenerContext, ByVal text As String, ByVal contentType As String)
        Dim bytes = Encoding.UTF8.GetBytes(text)
        context.Response.ContentType = contentType
        context.Response.OutputStream.Write(bytes, 0, bytes.Length)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _listener.Close()
    End Sub
End Class
