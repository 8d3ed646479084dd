Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Json
Imports System.Threading
Imports System.Windows.Forms

Namespace ElvaRia.Library.Api.Client

    ''' <summary>The ElvaRia Online API: the online library link of a video by its tracking code.</summary>
    Public Interface IOnlineApiClient
        Function GetOnlineLinkByTrackingCode(ByVal customerId As String, ByVal trackingCode As String) As OnlineLink
    End Interface

    <DataContract()>
    Public Class OnlineLink
        <DataMember()> Public Property TrackingCode As String
        ''' <summary>The short link that plays the video online.</summary>
        <DataMember()> Public Property PlayLink As String
    End Class

    ''' <summary>The common service of ElvaRia Online: it records which software a school runs.</summary>
    Public Interface IOnlineCommonService
        ''' <summary>True when the service recorded the installation.</summary>
        Function LogInstall(ByVal install As SoftwareInstall) As Boolean
    End Interface

    Public Enum Product
        Library = 1
        Manager = 2
    End Enum

    ''' <summary>An installation of the library software as ElvaRia Online records it.</summary>
    <DataContract()>
    Public Class SoftwareInstall
        <DataMember()> Public Property CustomerId As Guid
        <DataMember()> Public Property CrmId As Integer
        <DataMember()> Public Property CountryCode As String
        <DataMember()> Public Property Version As String
        <DataMember()> Public Property LicenceKey As String
        <DataMember()> Public Property Product As Product
        <DataMember()> Public Property OsVersion As String
    End Class

    ''' <summary>JSON over HTTP to the address of an appSettings key; no address, no call.</summary>
    Public MustInherit Class OnlineJsonClient
        Protected ReadOnly BaseUrl As String

        Protected Sub New(ByVal baseUrlSetting As String)
            BaseUrl = System.Configuration.ConfigurationManager.AppSettings(baseUrlSetting)
        End Sub

        Protected Function Send(Of T)(ByVal method As String, ByVal relativePath As String, ByVal body As Object) As T
            If String.IsNullOrEmpty(BaseUrl) Then Return Nothing
            Dim request As HttpWebRequest = CType(WebRequest.Create(BaseUrl.TrimEnd("/"c) & "/" & relativePath), HttpWebRequest)
            request.Method = method
            request.Accept = "application/json"
            If body IsNot Nothing Then
                request.ContentType = "application/json"
                Using stream As Stream = request.GetRequestStream()
                    Dim serializer As New DataContractJsonSerializer(body.GetType())
                    serializer.WriteObject(stream, body)
                End Using
            End If
            Using response As WebResponse = request.GetResponse()
                Using stream As Stream = response.GetResponseStream()
                    Return CType(New DataContractJsonSerializer(GetType(T)).ReadObject(stream), T)
                End Using
            End Using
        End Function
    End Class

    Public Class OnlineApiServiceClientFactory
        ''' <summary>The client for the address in the appSettings key "OnlineApiBaseUrl" of the host's config.</summary>
        Public Shared Function CreateServiceClient(ByVal services As IServiceProvider) As IOnlineApiClient
            Return New OnlineApiClient()
        End Function

        Private Class OnlineApiClient
            Inherits OnlineJsonClient
            Implements IOnlineApiClient

            Public Sub New()
                MyBase.New("OnlineApiBaseUrl")
            End Sub

            ''' <summary>GET {base}/customers/{customerId}/links/{trackingCode}; Nothing when no address is set.</summary>
            Public Function GetOnlineLinkByTrackingCode(ByVal customerId As String, ByVal trackingCode As String) As OnlineLink Implements IOnlineApiClient.GetOnlineLinkByTrackingCode
                Return Send(Of OnlineLink)("GET", String.Format("customers/{0}/links/{1}", Uri.EscapeDataString(customerId), Uri.EscapeDataString(trackingCode)), Nothing)
            End Function
        End Class
    End Class

    Public Class OnlineCommonServiceClientFactory
        ''' <summary>The client for the address in the appSettings key "OnlineCommonServiceBaseUrl" of the host's config.</summary>
        Public Shared Function CreateServiceClient(ByVal services As IServiceProvider) As IOnlineCommonService
            Return New OnlineCommonServiceClient()
        End Function

        Private Class OnlineCommonServiceClient
            Inherits OnlineJsonClient
            Implements IOnlineCommonService

            Public Sub New()
                MyBase.New("OnlineCommonServiceBaseUrl")
            End Sub

            ''' <summary>POST {base}/installs; False when no address is set.</summary>
            Public Function LogInstall(ByVal install As SoftwareInstall) As Boolean Implements IOnlineCommonService.LogInstall
                If String.IsNullOrEmpty(BaseUrl) Then Return False
                Return Send(Of Boolean)("POST", "installs", install)
            End Function
        End Class
    End Class

    ''' <summary>
    ''' The library utility service: the latest library software version (appSettings
    ''' "LibraryUtilityServiceBaseUrl", GET {base}/library/version answering the version as JSON text).
    ''' </summary>
    Public Class LibraryUtilityServiceApiClient
        Inherits OnlineJsonClient

        Private ReadOnly services As IServiceProvider

        Public Sub New(ByVal services As IServiceProvider)
            MyBase.New("LibraryUtilityServiceBaseUrl")
            Me.services = services
        End Sub

        ''' <summary>The version of the running program.</summary>
        Public Shared Function GetCurrentAssemblyVersion() As Version
            Dim entry As Assembly = If(Assembly.GetEntryAssembly(), Assembly.GetExecutingAssembly())
            Return entry.GetName().Version
        End Function

        ''' <summary>The latest version ElvaRia Online offers; Nothing when it cannot be asked.</summary>
        Public Function GetLatestLibrarySoftwareVersion() As Version
            Dim text As String = Send(Of String)("GET", "library/version", Nothing)
            Return If(String.IsNullOrEmpty(text), Nothing, New Version(text))
        End Function

        ''' <summary>
        ''' Compares the running version with the latest one on a background thread. Silent, it
        ''' speaks only when a newer version exists; otherwise it also tells when the program is up
        ''' to date or the check failed.
        ''' </summary>
        Public Sub BeginCheckLatestLibrarySoftwareVersion(ByVal silent As Boolean)
            ThreadPool.QueueUserWorkItem(Sub() CheckLatestLibrarySoftwareVersion(silent))
        End Sub

        Private Sub CheckLatestLibrarySoftwareVersion(ByVal silent As Boolean)
            Const title As String = "ElvaRia Publisher"
            Dim latest As Version = Nothing
            Try
                latest = GetLatestLibrarySoftwareVersion()
            Catch ex As Exception
                Console.WriteLine(ex.ToString())
            End Try
            Dim current As Version = GetCurrentAssemblyVersion()
            If latest IsNot Nothing AndAlso latest > current Then
                MessageBox.Show(String.Format("A newer version of ElvaRia Publisher ({0}) is available. You are running version {1}.", latest, current), title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            ElseIf silent Then
                Return
            ElseIf latest Is Nothing Then
                MessageBox.Show("Unable to check for the latest version of ElvaRia Publisher. Please try again later.", title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show(String.Format("ElvaRia Publisher is up to date (version {0}).", current), title, MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Sub
    End Class

End Namespace
