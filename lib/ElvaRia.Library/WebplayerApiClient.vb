Imports System.IO
Imports System.Net
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json

Namespace ElvaRia.Library.Api.Client

    ''' <summary>
    ''' The ElvaRia Online web player API: video metadata by tracking code.
    ''' </summary>
    Public Interface IWebplayerApiClient
        Function GetVideoMetadataByTrackingCode(ByVal trackingCode As String) As Video
    End Interface

    <DataContract()>
    Public Class Video
        <DataMember()> Public Property Title As String
        <DataMember()> Public Property TrackingCode As String
        <DataMember()> Public Property Chapters As VideoChapter()
    End Class

    ''' <summary>
    ''' A chapter of an online video: its checksum and a download link per resolution.
    ''' </summary>
    <DataContract()>
    Public Class VideoChapter
        <DataMember()> Public Property CheckSum As String
        <DataMember()> Public Property Has240p As Boolean
        <DataMember()> Public Property Url240p As String
        <DataMember()> Public Property Has360p As Boolean
        <DataMember()> Public Property Url360p As String
        <DataMember()> Public Property Has480p As Boolean
        <DataMember()> Public Property Url480p As String
        <DataMember()> Public Property Has720p As Boolean
        <DataMember()> Public Property Url720p As String
        <DataMember()> Public Property Has1080p As Boolean
        <DataMember()> Public Property Url1080p As String
    End Class

    Public Class WebplayerApiServiceClientFactory
        ''' <summary>
        ''' The client for the address in the appSettings key "WebplayerApiBaseUrl" of the host's config.
        ''' </summary>
        Public Shared Function CreateServiceClient(ByVal services As IServiceProvider) As IWebplayerApiClient
            Return New WebplayerApiClient(System.Configuration.ConfigurationManager.AppSettings("WebplayerApiBaseUrl"))
        End Function

        Private Class WebplayerApiClient
            Implements IWebplayerApiClient

            Private ReadOnly _baseUrl As String

            Public Sub New(ByVal baseUrl As String)
                _baseUrl = baseUrl
            End Sub

            ''' <summary>
            ''' GET {base}/videos/{trackingCode} answered as JSON; Nothing when no address is set.
            ''' </summary>
            Public Function GetVideoMetadataByTrackingCode(ByVal trackingCode As String) As Video Implements IWebplayerApiClient.GetVideoMetadataByTrackingCode
                If String.IsNullOrEmpty(_baseUrl) Then Return Nothing
                Dim request As HttpWebRequest = CType(WebRequest.Create(String.Format("{0}/videos/{1}", _baseUrl.TrimEnd("/"c), Uri.EscapeDataString(trackingCode))), HttpWebRequest)
                request.Accept = "application/json"
                Using response As WebResponse = request.GetResponse()
                    Using stream As Stream = response.GetResponseStream()
                        Return CType(New DataContractJsonSerializer(GetType(Video)).ReadObject(stream), Video)
                    End Using
                End Using
            End Function
        End Class
    End Class

End Namespace
