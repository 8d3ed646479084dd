Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32

''' <summary>
''' Where the library server keeps its data, read from the library registry key
''' (CvRegConstants.LIBRARY_KEY_NAME). On the machine that runs the library server service the
''' local values apply, elsewhere the remote ones; also the proxy the library uses.
''' </summary>
Public Class CvNetEx
    Implements IDisposable

    Private Shared Function GetLibraryValue(ByVal valueName As String) As String
        Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(CvRegConstants.LIBRARY_KEY_NAME, False)
            If regKey Is Nothing Then
                Return String.Empty
            End If
            Return CStr(regKey.GetValue(valueName, String.Empty))
        End Using
    End Function

    ''' <summary>
    ''' True when the library server service is installed on this machine.
    ''' </summary>
    Public Function IsLocalLibraryServer() As Boolean
        Return IsServiceInstalled(CvRegConstants.SERVER_SERVICE_KEY_NAME)
    End Function

    Public Function IsServiceInstalled(ByVal serviceKeyName As String) As Boolean
        Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(serviceKeyName, False)
            Return regKey IsNot Nothing
        End Using
    End Function

    ''' <summary>
    ''' The installed service of that name, Nothing when there is none.
    ''' </summary>
    Public Function GetServiceController(ByVal serviceName As String) As System.ServiceProcess.ServiceController
        For Each service As System.ServiceProcess.ServiceController In System.ServiceProcess.ServiceController.GetServices()
            If String.Equals(service.ServiceName, serviceName, StringComparison.OrdinalIgnoreCase) Then
                Return service
            End If
            service.Dispose()
        Next
        Return Nothing
    End Function

    Public Function GetLibraryServerDatabasePath() As String
        If IsLocalLibraryServer() Then
            Return GetLibraryValue(CvRegConstants.LIBRARY_LOCAL_DATABASE_PATH)
        End If
        Return GetRemoteLibraryServerDatabasePath()
    End Function

    Public Function GetLibraryServerDataPath() As String
        If IsLocalLibraryServer() Then
            Return GetLibraryValue(CvRegConstants.LIBRARY_LOCAL_DATA_PATH)
        End If
        Return GetRemoteLibraryServerDataPath()
    End Function

    Public Function GetLibraryServerLocalCachePath() As String
        If IsLocalLibraryServer() Then
            Return GetLibraryValue(CvRegConstants.LIBRARY_LOCALCACHE_DATA_PATH)
        End If
        Return GetRemoteLibraryServerLocalCacheDataPath()
    End Function

    Public Function GetRemoteLibraryServerDatabasePath() As String
        Return GetLibraryValue(CvRegConstants.LIBRARY_REMOTE_DATABASE_FILE_PATH)
    End Function

    Public Function GetRemoteLibraryServerDataPath() As String
        Return GetLibraryValue(CvRegConstants.LIBRARY_REMOTE_BINARY)
    End Function

    Public Function GetRemoteLibraryServerLocalCacheDataPath() As String
        Return GetLibraryValue(CvRegConstants.LIBRARY_REMOTE_LOCAL_CACHE)
    End Function

    Public Function GetRemoteServerIP() As String
        Return GetLibraryValue(CvRegConstants.LIBRARY_REMOTE_SERVER_IP)
    End Function

    ''' <summary>
    ''' The address of the network card chosen for the server (value NIC), else the first IPv4
    ''' address of this host.
    ''' </summary>
    Public Function GetLocalServerIp() As IPAddress
        Dim address As IPAddress = Nothing
        If IPAddress.TryParse(GetLibraryValue(CvRegConstants.LIBRARY_SERVER_MAIN_NIC), address) Then
            Return address
        End If
        address = Dns.GetHostAddresses(Dns.GetHostName()).FirstOrDefault(Function(a) a.AddressFamily = AddressFamily.InterNetwork)
        If address Is Nothing Then
            address = IPAddress.Loopback
        End If
        Return address
    End Function

    ''' <summary>
    ''' Folder of the library server executable (the service's ImagePath), ending with a separator.
    ''' </summary>
    Public Function GetLibraryServerExecutableDirPath() As String
        Return GetServiceExecutableDirPath(CvRegConstants.SERVER_SERVICE_KEY_NAME)
    End Function

    ''' <summary>
    ''' Folder of the online upload service executable (the service's ImagePath), ending with a separator.
    ''' </summary>
    Public Function GetHomeServiceExecutableDirPath() As String
        Return GetServiceExecutableDirPath(CvRegConstants.HOME_SERVICE_KEY_NAME)
    End Function

    Private Function GetServiceExecutableDirPath(ByVal serviceKeyName As String) As String
        Dim imagePath As String = Nothing
        Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey(serviceKeyName, False)
            If regKey IsNot Nothing Then
                imagePath = CStr(regKey.GetValue(CvRegConstants.SERVICE_IMAGE_PATH, String.Empty)).Trim(""""c)
            End If
        End Using
        Dim dirPath As String = AppDomain.CurrentDomain.BaseDirectory
        If Not String.IsNullOrEmpty(imagePath) Then
            dirPath = Path.GetDirectoryName(imagePath)
        End If
        If Not dirPath.EndsWith(Path.DirectorySeparatorChar) Then
            dirPath &= Path.DirectorySeparatorChar
        End If
        Return dirPath
    End Function

    ''' <summary>
    ''' The library's proxy (values useProxyServer, proxyAddress, proxyPort, with the stored
    ''' credential) when it is switched on, else the system proxy.
    ''' </summary>
    Public Function GetCurrentProxy() As IWebProxy
        Dim strEnabled As String = GetLibraryValue(CvRegConstants.LIBRARY_PROXY_ENABLE)
        Dim strHost As String = GetLibraryValue(CvRegConstants.LIBRARY_PROXY_ADDRESS).Trim()
        If strEnabled <> "1" OrElse strHost.Length = 0 Then
            Return WebRequest.GetSystemWebProxy()
        End If
        Dim strPort As String = GetLibraryValue(CvRegConstants.LIBRARY_PROXY_PORT).Trim()
        If strPort.Length > 0 Then
            strHost = String.Format("{0}:{1}", strHost, strPort)
        End If
        Dim proxy As New WebProxy(strHost, True)
        Using credController As New FenviNor.Security.CvCredentialController()
            proxy.Credentials = credController.GetLibraryPlainCredential()
        End Using
        Return proxy
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
