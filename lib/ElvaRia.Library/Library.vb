Imports System.Net

Namespace ElvaRia.Library.Components

    ''' <summary>
    ''' HomeStatus bits of a library record as the library application sets them.
    ''' </summary>
    <Flags()>
    Public Enum LibraryRecordStatus As Integer
        None = 0
        ''' <summary>Uploaded and done online: the bit FenviNor.CvDbConstants.HomeStatus.Uploaded.</summary>
        CompleteSuccess = 4
        ''' <summary>The record's files were downloaded into the library.</summary>
        FileDownloaded = 128
    End Enum

    ''' <summary>
    ''' FileStatus bits of a chapter file.
    ''' </summary>
    <Flags()>
    Public Enum LibraryFileStatus As Integer
        Available = 0
        ''' <summary>The library binary may be removed (its copy is online): delete required.</summary>
        BinaryDataRemoved = 1
    End Enum

    ''' <summary>
    ''' Record kinds as stored in CV_Videos.ObjectTypeID.
    ''' </summary>
    Public Enum LibraryAllRecordType As Integer
        Videos = 1
        Audios = 2
    End Enum

End Namespace

Namespace ElvaRia.Library.Api.Client.Interfaces

    ''' <summary>
    ''' The Home REST API as the library uses it.
    ''' </summary>
    Public Interface IHomeApiClient
        Sub UploadSubtitle(ByVal customerId As Integer, ByVal videoGuid As String, ByVal chapterNumber As Integer, ByVal subtitleText As String)
    End Interface

End Namespace

Namespace ElvaRia.Library.Api.Client.Controllers.Factories

    Public Class HomeApiClientFactory
        ''' <summary>
        ''' A client of the API at the appSettings value "HomeApiUrl", through the IWebProxy
        ''' service when there is one.
        ''' </summary>
        Public Shared Function CreateServiceClient(ByVal services As IServiceProvider) As Interfaces.IHomeApiClient
            Dim baseUrl = If(System.Configuration.ConfigurationManager.AppSettings("HomeApiUrl"), "http://localhost/ElvaRiaHome/api/")
            Return New HomeApiClient(baseUrl, TryCast(services?.GetService(GetType(IWebProxy)), IWebProxy))
        End Function

        Private Class HomeApiClient
            Implements Interfaces.IHomeApiClient

            Private ReadOnly baseUrl As String
            Private ReadOnly proxy As IWebProxy

            Public Sub New(ByVal baseUrl As String, ByVal proxy As IWebProxy)
                Me.baseUrl = If(baseUrl.EndsWith("/"), baseUrl, baseUrl & "/")
                Me.proxy = proxy
            End Sub

            Public Sub UploadSubtitle(ByVal customerId As Integer, ByVal videoGuid As String, ByVal chapterNumber As Integer, ByVal subtitleText As String) Implements Interfaces.IHomeApiClient.UploadSubtitle
                Using client As New WebClient() With {.Proxy = proxy, .Encoding = System.Text.Encoding.UTF8}
                    client.Headers(HttpRequestHeader.ContentType) = "text/plain; charset=utf-8"
                    client.UploadString(String.Format("{0}customers/{1}/videos/{2}/chapters/{3}/subtitle", baseUrl, customerId, Uri.EscapeDataString(videoGuid), chapterNumber), "PUT", subtitleText)
                End Using
            End Sub
        End Class
    End Class

End Namespace
