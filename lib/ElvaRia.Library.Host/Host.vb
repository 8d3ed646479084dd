Imports System.Threading

Namespace ElvaRia.Library.Components.Host

    ''' <summary>
    ''' The services every library component host has: a displayer (console and trace) and a
    ''' scheduler, and the online links (SSO, online player). The echo service comes from the online host, absent here; the library server adds its content deleter.
    ''' </summary>
    Public Class HostServiceProvider
        Public Shared Function CreateBasicServices(ByVal parentProvider As IServiceProvider) As IServiceProvider
            Dim container As New System.ComponentModel.Design.ServiceContainer(parentProvider)
            container.AddService(GetType(ElvaRia.Upload.Components.IDisplayer), New ConsoleDisplayer())
            container.AddService(GetType(ILibraryScheduler), New TimerScheduler())
            container.AddService(GetType(IOnlineInfoManager), New OnlineInfoManager())
            Return container
        End Function

        Private Class ConsoleDisplayer
            Implements ElvaRia.Upload.Components.IDisplayer
            Private text As String
            Public Property Message As String Implements ElvaRia.Upload.Components.IDisplayer.Message
                Get
                    Return text
                End Get
                Set(ByVal value As String)
                    text = value
                    Console.WriteLine(value)
                    Trace.WriteLine(value)
                End Set
            End Property
        End Class

        Private Class TimerScheduler
            Implements ILibraryScheduler
            Private ReadOnly timers As New List(Of Timer)
            Public Sub Add(ByVal callback As TimerCallback, ByVal state As Object, ByVal dueTime As Integer, ByVal period As Integer) Implements ILibraryScheduler.Add
                SyncLock timers
                    timers.Add(New Timer(callback, state, dueTime, period))
                End SyncLock
            End Sub
        End Class

        ''' <summary>
        ''' The online links as the library server knows them: the SSO login URL from the library key
        ''' (value SsoLoginUrl, beside WebStartURL), a video's online link from the online API by the
        ''' school's customer GUID (as LibraryMain.GenerateOnlineLibraryLink asks it).
        ''' </summary>
        Private Class OnlineInfoManager
            Implements IOnlineInfoManager
            Public Function GetSsoUrl() As SsoUrl Implements IOnlineInfoManager.GetSsoUrl
                Using key As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(FenviNor.CvRegConstants.LIBRARY_KEY_NAME)
                    Dim url As String = If(key Is Nothing, Nothing, CStr(key.GetValue("SsoLoginUrl")))
                    Return If(String.IsNullOrEmpty(url), Nothing, New SsoUrl With {.Url = url, .Available = True})
                End Using
            End Function

            ''' <summary>baseUrl: the tracking code of the video's home link.</summary>
            Public Function GetOnlineUrl(ByVal baseUrl As String) As OnlineUrl Implements IOnlineInfoManager.GetOnlineUrl
                Dim client = ElvaRia.Library.Api.Client.OnlineApiServiceClientFactory.CreateServiceClient(Nothing)
                Dim link = client.GetOnlineLinkByTrackingCode(ElvaRia.Upload.Components.GuidExtension.ToUpper(ElvaRia.Library.DownloadService.Host.HostServiceProvider.CustomerGuid), baseUrl)
                If link Is Nothing Then Return Nothing
                Return New OnlineUrl With {.Url = If(String.IsNullOrEmpty(link.PlayLink), ElvaRia.OnlineLinkUtil.GetOnlineLink(baseUrl), link.PlayLink)}
            End Function
        End Class
    End Class

End Namespace

Namespace ElvaRia.Library.DownloadService.Host
    Public Class ProxyUtil
        ''' <summary>The proxy the library is set to use (CvNetEx.GetCurrentProxy).</summary>
        Public Shared Function GetCurrentProxySettings() As System.Net.IWebProxy
            Using net As New FenviNor.CvNetEx
                Return net.GetCurrentProxy()
            End Using
        End Function
    End Class
    Public Class HostServiceProvider
        Public Shared Property CountryCode As String
        Public Shared Property CustomerGuid As Guid
        Public Shared Function CreateBasicServices(ByVal parentProvider As IServiceProvider) As IServiceProvider
            Return New System.ComponentModel.Design.ServiceContainer(parentProvider)
        End Function
    End Class
End Namespace

Namespace ElvaRia.Library.Components.Client

    ''' <summary>
    ''' The basic services of the library client: the record manager of the records pushed from ElvaRia Online,
    ''' and the online links the library server tells.
    ''' </summary>
    Public NotInheritable Class ClientServiceProvider
        Public Shared Function CreateBasicService(ByVal parentProvider As IServiceProvider) As IServiceProvider
            Dim services = ElvaRia.Library.DownloadService.Ui.Logic.UiServiceProvider.CreateServices(parentProvider)
            services.AddService(GetType(IOnlineInfoManager), New RemoteOnlineInfoManager())
            Return services
        End Function

        ''' <summary>
        ''' Asks the library server on its sync port (commands 38 and 39) and reads the SsoUrl/OnlineUrl it
        ''' writes with XmlFormatter; Nothing when it sends none. A server that cannot be reached throws.
        ''' </summary>
        Private Class RemoteOnlineInfoManager
            Implements IOnlineInfoManager
            Public Function GetSsoUrl() As SsoUrl Implements IOnlineInfoManager.GetSsoUrl
                Return Ask(Of SsoUrl)("38|" & RequestUser())
            End Function

            Public Function GetOnlineUrl(ByVal baseUrl As String) As OnlineUrl Implements IOnlineInfoManager.GetOnlineUrl
                Return Ask(Of OnlineUrl)("39|" & RequestUser() & "|" & baseUrl)
            End Function

            Private Shared Function RequestUser() As String
                Return Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName
            End Function

            Private Shared Function Ask(Of T As Class)(ByVal request As String) As T
                Dim endPoint As System.Net.IPEndPoint = New ElvaRia.Upload.Components.ServerSettingManager().GetServerEndPoint()
                Using client As New System.Net.Sockets.TcpClient()
                    client.ReceiveTimeout = 1000 * 10
                    client.Connect(endPoint)
                    Dim stream = client.GetStream()
                    Dim data() As Byte = System.Text.Encoding.ASCII.GetBytes(request)
                    stream.Write(data, 0, data.Length)
                    Using reply As New System.IO.MemoryStream()
                        stream.CopyTo(reply)
                        If reply.Length = 0 Then Return Nothing
                        reply.Position = 0
                        Return CType(New System.Xml.Serialization.XmlSerializer(GetType(T)).Deserialize(reply), T)
                    End Using
                End Using
            End Function
        End Class
    End Class

End Namespace
