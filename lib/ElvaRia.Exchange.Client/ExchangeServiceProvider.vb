Imports System.Configuration
Imports System.IO
Imports System.Net
Imports System.Runtime.Serialization.Json
Imports System.Text
Imports ElvaRia.Exchange.Client.Component.Models
Imports ElvaRia.Library.Api.Client.Controllers
Imports ElvaRia.Library.Api.Client.Models
Imports ElvaRia.Library.Api.Client.Models.Authorization.Client

Namespace ElvaRia.Exchange.Client.Component

    ''' <summary>
    ''' The one exchange client of the process: sign-in (AuthorizationManager) and the exchange's
    ''' video API (ExchangeVideoManager), at the addresses in appSettings "ExchangeAuthorityUrl" (the
    ''' sign-in server) and "ExchangeApiUrl". Instance is Nothing when the client cannot be created.
    ''' </summary>
    Public NotInheritable Class ExchangeServiceProvider
        Private Shared ReadOnly _instance As ExchangeServiceProvider = Create()

        Public ReadOnly Property AuthorizationManager As AuthorizationManager
        Public ReadOnly Property ExchangeVideoManager As ExchangeVideoManager

        Public Shared ReadOnly Property Instance As ExchangeServiceProvider
            Get
                Return _instance
            End Get
        End Property

        Private Sub New()
            AuthorizationManager = New AuthorizationManager() With {.ServiceUrl = ConfigurationManager.AppSettings("ExchangeAuthorityUrl")}
            ExchangeVideoManager = New ExchangeVideoManager(AuthorizationManager) With {.ServiceUrl = ConfigurationManager.AppSettings("ExchangeApiUrl")}
        End Sub

        Private Shared Function Create() As ExchangeServiceProvider
            Try
                Return New ExchangeServiceProvider()
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Failed to create the exchange client.")
                Return Nothing
            End Try
        End Function
    End Class

    ''' <summary>
    ''' JSON over HTTP as the exchange and its sign-in server speak it.
    ''' </summary>
    Friend Module ExchangeHttp
        Friend Function ToJson(Of T)(ByVal value As T) As Byte()
            Using stream As New MemoryStream()
                Call New DataContractJsonSerializer(GetType(T)).WriteObject(stream, value)
                Return stream.ToArray()
            End Using
        End Function

        Friend Function FromJson(Of T)(ByVal stream As Stream) As T
            Return CType(New DataContractJsonSerializer(GetType(T)).ReadObject(stream), T)
        End Function

        ''' <summary>
        ''' Sends the request (body as given, when there is one) and reads the JSON answer.
        ''' </summary>
        Friend Function Send(Of T)(ByVal method As String, ByVal url As String, ByVal accessToken As String, ByVal contentType As String, ByVal body As Byte()) As T
            Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
            request.Method = method
            request.Accept = "application/json"
            If Not String.IsNullOrEmpty(accessToken) Then
                request.Headers(HttpRequestHeader.Authorization) = "Bearer " & accessToken
            End If
            If body IsNot Nothing Then
                request.ContentType = contentType
                request.ContentLength = body.Length
                Using requestStream As Stream = request.GetRequestStream()
                    requestStream.Write(body, 0, body.Length)
                End Using
            End If
            Using response As WebResponse = request.GetResponse()
                Using responseStream As Stream = response.GetResponseStream()
                    Return FromJson(Of T)(responseStream)
                End Using
            End Using
        End Function
    End Module

    ''' <summary>
    ''' The user's sign-in: an authorization code from the browser sign-in, or user name and
    ''' password, exchanged at "&lt;authority&gt;/oauth/token" for the access token the exchange API takes.
    ''' </summary>
    Public Class AuthorizationManager
        Private ReadOnly _tokenLock As New Object()
        Private _accessToken As String = String.Empty
        Private _refreshToken As String = String.Empty

        Public Property AuthorizationCode As String
        Public Property UserName As String
        Public Property Password As String

        ''' <summary>The sign-in server's address.</summary>
        Public Property ServiceUrl As String

        Public Function GetAccessToken() As String
            SyncLock _tokenLock
                Return _accessToken
            End SyncLock
        End Function

        ''' <summary>
        ''' Keeps the tokens of a successful sign-in; False when the response holds no access token.
        ''' </summary>
        Public Function SaveAuthToken(ByVal tokenResponse As CvTokenResponse) As Boolean
            If tokenResponse Is Nothing OrElse String.IsNullOrEmpty(tokenResponse.access_token) Then
                Return False
            End If
            SyncLock _tokenLock
                _accessToken = tokenResponse.access_token
                _refreshToken = If(tokenResponse.refresh_token, String.Empty)
            End SyncLock
            Return True
        End Function

        Public Function ObtainAuthorizationTokenByPassword() As CvTokenResponse
            Return RequestToken(String.Format("grant_type=password&username={0}&password={1}&scope=read+openid+offline_access",
                                              Uri.EscapeDataString(UserName), Uri.EscapeDataString(Password)))
        End Function

        Public Function ObtainAuthorizationTokenByCode() As CvTokenResponse
            Return RequestToken(String.Format("grant_type=authorization_code&code={0}&redirect_uri={1}",
                                              Uri.EscapeDataString(AuthorizationCode), Uri.EscapeDataString(AuthorizationClient.RedirectUrl)))
        End Function

        ''' <summary>
        ''' The server's answer, also when it refuses (error set); Nothing when it cannot be reached.
        ''' </summary>
        Private Function RequestToken(ByVal form As String) As CvTokenResponse
            Dim tokenResponse As CvTokenResponse = Nothing
            Try
                tokenResponse = Send(Of CvTokenResponse)("POST", ServiceUrl.TrimEnd("/"c) & "/oauth/token", Nothing, "application/x-www-form-urlencoded", Encoding.UTF8.GetBytes(form))
            Catch ex As WebException When ex.Response IsNot Nothing
                Try
                    Using errorStream As Stream = ex.Response.GetResponseStream()
                        tokenResponse = FromJson(Of CvTokenResponse)(errorStream)
                    End Using
                Catch parseEx As Exception
                    CvLog.RecordMessage(ex, "The sign-in server refused the token request.")
                End Try
            Catch ex As Exception
                CvLog.RecordMessage(ex, "The token request failed.")
            End Try
            SaveAuthToken(tokenResponse)
            Return tokenResponse
        End Function
    End Class

    ''' <summary>
    ''' The exchange's video API: master lists, series and contributed videos. Every call carries
    ''' the signed-in user's access token; a failed call is logged and answers Nothing (False).
    ''' </summary>
    Public Class ExchangeVideoManager
        Private ReadOnly _authorization As AuthorizationManager

        ''' <summary>The exchange API's address.</summary>
        Public Property ServiceUrl As String

        Public Sub New(ByVal authorization As AuthorizationManager)
            _authorization = authorization
        End Sub

        Private ReadOnly Property _apiUrl As String
            Get
                Return ServiceUrl.TrimEnd("/"c) & "/"
            End Get
        End Property

        Private Function [Get](Of T)(ByVal path As String) As T
            Try
                Return Send(Of T)("GET", _apiUrl & path, _authorization.GetAccessToken(), Nothing, Nothing)
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Exchange request failed: GET " & path)
                Return Nothing
            End Try
        End Function

        Private Function Post(Of TBody, TResult)(ByVal path As String, ByVal body As TBody) As TResult
            Return Send(Of TResult)("POST", _apiUrl & path, _authorization.GetAccessToken(), "application/json", ToJson(body))
        End Function

        Public Function GetBroadcastChannels() As IEnumerable(Of MediaChannel)
            Return [Get](Of List(Of MediaChannel))("channels")
        End Function

        ''' <summary>
        ''' Divisions and their categories in one list; a category's name is shown under its
        ''' division's ("Division - Category").
        ''' </summary>
        Public Function GetAllFormattedCategories() As IEnumerable(Of NewHomeCategory)
            Dim categories = [Get](Of List(Of NewHomeCategory))("categories")
            If categories Is Nothing Then
                Return Nothing
            End If
            Dim divisions = categories.Where(Function(c) c.ParentId = 0).ToDictionary(Function(c) c.Id)
            For Each category In categories
                Dim division As NewHomeCategory = Nothing
                If category.ParentId <> 0 AndAlso divisions.TryGetValue(category.ParentId, division) Then
                    category.Name = division.Name & " - " & category.Name
                End If
            Next
            Return categories.OrderBy(Function(c) c.Name).ToList()
        End Function

        Public Function GetVideoRatings() As List(Of VideoRating)
            Return [Get](Of List(Of VideoRating))("ratings")
        End Function

        Public Function GetVideoSeries() As IEnumerable(Of VideoSeries)
            Return [Get](Of List(Of VideoSeries))("series")
        End Function

        Public Function SearchVideoSeries(ByVal seriesName As String) As IEnumerable(Of VideoSeries)
            Return [Get](Of List(Of VideoSeries))("series?name=" & Uri.EscapeDataString(seriesName))
        End Function

        ''' <summary>
        ''' True when the exchange already holds a video with the tracking code, False when not,
        ''' Nothing when it cannot tell.
        ''' </summary>
        Public Function VideoUploaded(ByVal trackingCode As String) As Boolean?
            Try
                Send(Of LSMasterVideo)("GET", _apiUrl & "videos/" & Uri.EscapeDataString(trackingCode), _authorization.GetAccessToken(), Nothing, Nothing)
                Return True
            Catch ex As WebException When TypeOf ex.Response Is HttpWebResponse AndAlso CType(ex.Response, HttpWebResponse).StatusCode = HttpStatusCode.NotFound
                Return False
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Failed to read the exchange status of video " & trackingCode)
                Return Nothing
            End Try
        End Function

        Public Function AddSeriesToExchange(ByVal series As LSMasterSeries) As VideoSeries
            Try
                Return Post(Of LSMasterSeries, VideoSeries)("series", series)
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Failed to add the series to the exchange.")
                Return Nothing
            End Try
        End Function

        Public Function AddVideoToExchange(ByVal video As LSMasterVideo) As Boolean
            Try
                Post(Of LSMasterVideo, LSMasterVideo)("videos", video)
                Return True
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Failed to add the video to the exchange.")
                Return False
            End Try
        End Function
    End Class

End Namespace
