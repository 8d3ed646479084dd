Imports System.Net
Imports System.Net.Sockets
Imports Microsoft.Win32
Imports FenviNor

Namespace ElvaRia.Upload.Components

    ''' <summary>Where the library server this program works with is, and whether it answers.</summary>
    Public Interface IServerSettingManager
        Function GetServerEndPoint() As IPEndPoint
        Function IsConnectable(ByVal endPoint As IPEndPoint) As Boolean
    End Interface

    ''' <summary>
    ''' The library server's sync port (9053) at the remote server address of the library registry
    ''' key (remoteServerIP), or at this machine when it runs the library server.
    ''' </summary>
    Public Class ServerSettingManager
        Implements IServerSettingManager

        Public Const SyncPort As Integer = 9053
        Public Property ConnectTimeout As Integer = 3000

        Public Function GetServerEndPoint() As IPEndPoint Implements IServerSettingManager.GetServerEndPoint
            Using net As New CvNetEx()
                If net.IsLocalLibraryServer() Then Return New IPEndPoint(net.GetLocalServerIp(), SyncPort)
                Dim address As IPAddress = Nothing
                Dim serverIp As String = net.GetRemoteServerIP()
                If Not IPAddress.TryParse(serverIp, address) Then address = Dns.GetHostAddresses(serverIp).First(Function(a) a.AddressFamily = AddressFamily.InterNetwork)
                Return New IPEndPoint(address, SyncPort)
            End Using
        End Function

        ''' <summary>True when a TCP connection to the end point opens within ConnectTimeout.</summary>
        Public Function IsConnectable(ByVal endPoint As IPEndPoint) As Boolean Implements IServerSettingManager.IsConnectable
            Using client As New TcpClient()
                Try
                    Return client.ConnectAsync(endPoint.Address, endPoint.Port).Wait(ConnectTimeout) AndAlso client.Connected
                Catch ex As AggregateException
                    Return False
                End Try
            End Using
        End Function

        ''' <summary>Saves the remote library server's address and paths to the library registry key.</summary>
        Public Shared Sub SaveRemoteServerSetting(ByVal serverIp As String, ByVal dataPath As String, ByVal databaseFilePath As String, ByVal localCachePath As String)
            Using key As RegistryKey = Registry.LocalMachine.CreateSubKey(CvRegConstants.LIBRARY_KEY_NAME)
                key.SetValue(CvRegConstants.LIBRARY_REMOTE_SERVER_IP, serverIp)
                key.SetValue(CvRegConstants.LIBRARY_REMOTE_BINARY, dataPath)
                key.SetValue(CvRegConstants.LIBRARY_REMOTE_DATABASE_FILE_PATH, databaseFilePath)
                key.SetValue(CvRegConstants.LIBRARY_REMOTE_LOCAL_CACHE, localCachePath)
            End Using
        End Sub
    End Class

End Namespace
