Imports System.Net.Sockets
Imports FenviNor.Log

Public Class SyncSocket
    Public CVVideoForm As Object
    Private RequestType As String
    Private videoid As String
    Private client As Socket
    Private m_IsConnected As Boolean = False
    Private Shared port As Integer = 9053
    Private Shared AppPath As String = LibraryMain.DataPath
    Private _serverIP As String = LibraryMain.serverIP
    Private fileLength As Integer

    Public Property LibraryServerIP As String
        Get
            Return _serverIP
        End Get
        Set(ByVal value As String)
            _serverIP = value
        End Set
    End Property

    Private Shared Function readRegistry() As String
        Dim mvarIPs As String
        Dim regHKLM As Microsoft.Win32.RegistryKey

        Try
            regHKLM = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia")
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{31876D58-A57E-4930-B331-92FB94E77CE6}")
        End Try

        If regHKLM Is Nothing Then
            Try
                regHKLM = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia")
            Catch ex As Exception
                LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{AA903584-67D2-47A6-9DF2-220647DE77CA}")
            End Try

        End If

        Try
            If regHKLM Is Nothing = False Then
                mvarIPs = regHKLM.GetValue("ServerIP")
            End If
        Catch ex As Exception
            MsgBox("ElvaRia encountered an error while accessing the IP address. Error: -2161" & Chr(13) & Chr(13) & "Please contact your system administrator." & Chr(13) & Chr(13) & "For more information please visit " & ElvaRia.Resources.HelpSupport, MsgBoxStyle.Critical, "ElvaRia")
        Finally
            If regHKLM IsNot Nothing Then
                regHKLM.Close()
            End If
        End Try
        Return mvarIPs
    End Function

    Private Sub ConnectionTimeOutCheck()
        Try
            Dim endTime As Long = DateTime.Now.Ticks + (200000000 * 10)
            While DateTime.Now.Ticks < endTime

                If m_IsConnected Then Exit While
            End While
            If (m_IsConnected = False) AndAlso (Not client Is Nothing) AndAlso (Not (client.Connected)) Then
                client.Close()
                client = Nothing
            End If
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{2DC68578-2FB5-48DE-A004-C87B481AC1AB}")
        End Try
    End Sub

    Private Function ConnectToServer(ByVal serverIp) As Socket
        Try

            Dim hostip As System.Net.IPAddress = System.Net.IPAddress.Parse(serverIp)

            Dim hostEP As New System.Net.IPEndPoint(hostip, port)
            If client IsNot Nothing Then
                CloseConnection(client)
            End If
            client = New Socket(System.Net.Sockets.AddressFamily.InterNetwork, System.Net.Sockets.SocketType.Stream, System.Net.Sockets.ProtocolType.Tcp)

            client.SetSocketOption(System.Net.Sockets.SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.SendTimeout, 1000 * 10)
            client.SetSocketOption(System.Net.Sockets.SocketOptionLevel.Socket, System.Net.Sockets.SocketOptionName.ReceiveTimeout, 1000 * 10)

            m_IsConnected = False

            Dim t As New Threading.Thread(AddressOf ConnectionTimeOutCheck)
            t.Priority = Threading.ThreadPriority.Normal

            Try
                t.Start()

                client.Connect(hostEP)
                m_IsConnected = True
            Catch ex As Exception
                LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{03E570BD-B483-4608-BF76-3D914B1B2338}")
                t.Abort()
                If client IsNot Nothing Then
                    client.Close()
                    client = Nothing
                End If
                Return Nothing
            End Try

        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{5CA7754B-4F03-45B4-BD00-B3DBFC53D667}")
            Return Nothing
        End Try
        Return client
    End Function

    Private Sub CloseConnection(ByRef client As Socket)
        Try
            If Not client Is Nothing Then
                client.Shutdown(SocketShutdown.Both)
                client.Close()
                client = Nothing
            End If
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{1AAD227E-07E6-4022-AB5B-9AE2A89478C3}")
        End Try
    End Sub
    'First check the server to see if the update is available
    Public Function StartConnection13() As String
        Dim username As String

        client = ConnectToServer(LibraryMain.serverIP)

        Dim myserver As Object
        Dim data As String = ""
        If client Is Nothing Then
            Return data
        End If
        Try

            Dim ReadData() As Byte
            Dim bytesSnt As Integer
            ReadData = System.Text.Encoding.ASCII.GetBytes("13" & "|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            bytesSnt = client.Send(ReadData)
            ReadData = New Byte(102400) {}
            Dim bytes As Integer = client.Receive(ReadData)
            ReadData = Decrypt(ReadData, bytes)
            data = System.Text.Encoding.ASCII.GetString(ReadData)
            ReadData = Nothing

            CloseConnection(client)
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{3A3335BF-5F56-4752-8595-CD5E22A03439}")
            CloseConnection(client)
            Return data
        End Try
        Return data
    End Function
    'Second check the server to see if the update is available
    Public Function StartConnection18() As String
        Dim username As String

        client = ConnectToServer(LibraryMain.serverIP)

        Dim myserver As Object
        Dim data As String = ""
        If client Is Nothing Then
            Return data
        End If
        Try

            Dim ReadData() As Byte
            Dim bytesSnt As Integer
            ReadData = System.Text.Encoding.ASCII.GetBytes("18" & "|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            bytesSnt = client.Send(ReadData)
            ReadData = New Byte(102400) {}
            Dim bytes As Integer = client.Receive(ReadData)
            ReadData = Decrypt(ReadData, bytes)
            data = System.Text.Encoding.ASCII.GetString(ReadData, 0, bytes)
            ReadData = Nothing

            CloseConnection(client)
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{CD0CD8F4-E902-43E8-829F-25371D754336}")
            CloseConnection(client)
            Return data
        End Try
        Return data
    End Function
    'Last check the server to see if the update is "Forced"
    Public Function StartConnection19() As String
        Dim username As String

        Dim myserver As Object
        Dim data As String = ""

        client = ConnectToServer(LibraryMain.serverIP)
        If client Is Nothing Then
            Return ""
        End If
        Try
            Dim ReadData() As Byte
            Dim bytesSnt As Integer
            ReadData = System.Text.Encoding.ASCII.GetBytes("19" & "|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            bytesSnt = client.Send(ReadData)
            ReadData = New Byte(102400) {}
            Dim bytes As Integer = client.Receive(ReadData)
            ReadData = Decrypt(ReadData, bytes)

            data = System.Text.Encoding.ASCII.GetString(ReadData, 0, bytes)
            ReadData = Nothing
            CloseConnection(client)

        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{0A5CDA69-BC0C-40B2-A85B-C47C6C068739}")
            CloseConnection(client)
            Return data
        End Try
        Return data
    End Function
    'Updates variables that check if a schools lessons have been created / or students answers have been uploaded to the server
    Public Function StartConnection20() As String
        Dim username As String

        Dim myserver As Object
        Dim data As String = ""

        client = ConnectToServer(LibraryMain.serverIP)
        If client Is Nothing Then
            Return data
        End If
        Try
            Dim ReadData() As Byte
            Dim bytesSnt As Integer
            ReadData = System.Text.Encoding.ASCII.GetBytes("20" & "|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            bytesSnt = client.Send(ReadData)
            ReadData = New Byte(102400) {}
            Dim bytes As Integer = client.Receive(ReadData)
            ReadData = Decrypt(ReadData, bytes)
            data = System.Text.Encoding.ASCII.GetString(ReadData, 0, bytes)
            ReadData = Nothing
            CloseConnection(client)

        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{D3A30D1E-0208-4EBF-AC33-AE9ACF8814F0}")
            CloseConnection(client)
            Return data
        End Try
        Return data
    End Function
    'Check available updates for classic library
    Public Function StartConnection28() As String
        Dim username As String
        Dim version As String

        Dim myserver As Object
        Dim data As String = "0"

        client = ConnectToServer(LibraryMain.serverIP)
        If client Is Nothing Then
            Return data
        End If
        Try
            Dim ReadData() As Byte
            Dim bytesSnt As Integer
            ReadData = System.Text.Encoding.ASCII.GetBytes("28" & "|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            bytesSnt = client.Send(ReadData)
            ReadData = New Byte(102400) {}
            Dim bytes As Integer = client.Receive(ReadData)
            ReadData = Decrypt(ReadData, bytes)
            data = System.Text.Encoding.ASCII.GetString(ReadData, 0, bytes)
            ReadData = Nothing
            CloseConnection(client)
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{BA609878-4042-45DB-9876-61EB04F46205}")
            CloseConnection(client)
            Return data
        End Try
        Return data
    End Function
    'Check available updates for performance library
    Public Function StartConnection29() As String
        Dim username As String
        Dim version As String
        Dim myserver As Object
        Dim data As String = "0"

        client = ConnectToServer(LibraryMain.serverIP)
        If client Is Nothing Then
            Return data
        End If
        Try
            Dim ReadData() As Byte
            Dim bytesSnt As Integer
            ReadData = System.Text.Encoding.ASCII.GetBytes("29" & "|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            bytesSnt = client.Send(ReadData)
            ReadData = New Byte(102400) {}
            Dim bytes As Integer = client.Receive(ReadData)
            ReadData = Decrypt(ReadData, bytes)
            data = System.Text.Encoding.ASCII.GetString(ReadData, 0, bytes)
            ReadData = Nothing
            CloseConnection(client)
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{38BDC119-4958-481C-9CD1-66CF369E4D4E}")
            CloseConnection(client)
            Return data
        End Try
        Return data
    End Function
    'Check available updates for player uninstall ONLY
    Public Function StartConnection30() As String
        Dim myserver As Object
        Dim data As String = "0"

        client = ConnectToServer(LibraryMain.serverIP)
        If client Is Nothing Then
            Return data
        End If
        Try
            Dim ReadData() As Byte
            Dim bytesSnt As Integer
            ReadData = System.Text.Encoding.ASCII.GetBytes("30" & "|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            bytesSnt = client.Send(ReadData)
            ReadData = New Byte(102400) {}
            Dim bytes As Integer = client.Receive(ReadData)
            ReadData = Decrypt(ReadData, bytes)
            data = System.Text.Encoding.ASCII.GetString(ReadData, 0, bytes)
            ReadData = Nothing
            CloseConnection(client)

        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{DDA1DC0E-CEA5-498F-ADEF-891ACE733715}")
            CloseConnection(client)
            Return data
        End Try
        Return data
    End Function
    'If server error check updates are not running
    Public Function StartConnection33() As String
        Dim username As String
        Dim myserver As Object
        Dim data As String = "0"

        client = ConnectToServer(LibraryMain.serverIP)
        If client Is Nothing Then
            Return data
        End If
        Try
            Dim ReadData() As Byte
            Dim bytesSnt As Integer
            ReadData = System.Text.Encoding.ASCII.GetBytes("33" & "|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            bytesSnt = client.Send(ReadData)
            ReadData = New Byte(102400) {}
            Dim bytes As Integer = client.Receive(ReadData)
            ReadData = Decrypt(ReadData, bytes)
            data = System.Text.Encoding.ASCII.GetString(ReadData, 0, bytes)
            ReadData = Nothing
            CloseConnection(client)
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{F794A790-A9F5-4125-AC7C-3D129009F9D0}")
            CloseConnection(client)
            Return data
        End Try
        Return data
    End Function
    'get last uploaded date
    Public Function StartConnection34() As String
        Dim username As String

        Dim myserver As Object
        Dim data As String = "0"

        client = ConnectToServer(LibraryMain.serverIP)
        If client Is Nothing Then
            Return data
        End If
        Try
            Dim ReadData() As Byte
            Dim bytesSnt As Integer
            ReadData = System.Text.Encoding.ASCII.GetBytes("34" & "|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            bytesSnt = client.Send(ReadData)
            ReadData = New Byte(102400) {}
            Dim bytes As Integer = client.Receive(ReadData)
            ReadData = Decrypt(ReadData, bytes)
            data = System.Text.Encoding.ASCII.GetString(ReadData, 0, bytes)
            ReadData = Nothing
            CloseConnection(client)

        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{E0B325EC-9E8B-4DBA-99E1-AA61F1A9F0B5}")
            CloseConnection(client)
            Return data
        End Try
        Return data
    End Function
    'get server time
    Public Function StartConnection21() As String
        Dim username As String

        Dim ipArray As Array
        Dim IP As String
        Dim myserver As Object
        Dim data As String = ""
        client = ConnectToServer(LibraryMain.serverIP)
        If client Is Nothing Then
            Return data
        End If
        Try
            Dim ReadData() As Byte
            Dim bytesSnt As Integer
            ReadData = System.Text.Encoding.ASCII.GetBytes("21" & "|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            bytesSnt = client.Send(ReadData)
            ReadData = New Byte(102400) {}
            Dim bytes As Integer = client.Receive(ReadData)
            ReadData = Decrypt(ReadData, bytes)
            data = System.Text.Encoding.ASCII.GetString(ReadData, 0, bytes)
            ReadData = Nothing
            CloseConnection(client)

        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{2065F959-61B8-4D2C-83ED-127C5CE75A85}")
            CloseConnection(client)
            Return data
        End Try
        Return data
    End Function

    Friend Function StartConnection37() As String
        Dim username As String
        Dim myserver As Object
        Dim data As String = String.Empty

        client = ConnectToServer(LibraryMain.serverIP)
        If client Is Nothing Then
            Return data
        End If
        Try
            Dim ReadData() As Byte
            Dim bytesSnt As Integer
            ReadData = System.Text.Encoding.ASCII.GetBytes("37" & "|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            bytesSnt = client.Send(ReadData)
            ReadData = New Byte(102400) {}
            Dim bytes As Integer = client.Receive(ReadData)
            ReadData = Decrypt(ReadData, bytes)
            Dim retString As String = System.Text.Encoding.ASCII.GetString(ReadData, 0, bytes)
            If String.Compare(retString, "Not Found", True) = 0 Then
                data = Nothing
            Else
                If String.Compare(retString, "Empty Value") = 0 Then
                    data = String.Empty
                Else
                    data = retString
                End If
            End If
            ReadData = Nothing
            CloseConnection(client)

        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{6E1B7C42-3F9A-4D85-B0C7-2A94E1D3F86B}")
            CloseConnection(client)
            Return data
        End Try

        Return data

    End Function

    Public Function StartConnection40() As String
        Dim dataServer As String = "0"
        Dim username As String
        Dim ReadData() As Byte = Nothing
        Dim data(102400) As Byte

        Try
            client = ConnectToServer(LibraryMain.serverIP)

            If client Is Nothing Then
                Return dataServer
            End If
            ReadData = System.Text.Encoding.ASCII.GetBytes("40" & "|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            client.Send(ReadData)

            Dim bytes As Integer = client.Receive(data)
            data = Decrypt(data, bytes)
            ' The server answers its flag as "True"/"False"; the caller tests for "1".
            dataServer = If(CBool(System.Text.Encoding.ASCII.GetString(data, 0, bytes)), "1", "0")
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{C025D5C2-A6F3-4DCC-B8F2-5AD92207864F}")
        Finally
            CloseConnection(client)
            data = Nothing
        End Try

        Return dataServer
    End Function

    Public Function StartConnection41() As Integer
        Const ERROR_CODE_SERVER_TO_CLIENT_CONV_FAILED As Integer = -2
        Const ERROR_CODE_CLIENT_TO_SERVER_CONV_FAILED As Integer = -3

        '0 = failure
        '1 = success
        Dim dataServer As Integer = ERROR_CODE_SERVER_TO_CLIENT_CONV_FAILED
        Dim username As String
        Dim ReadData() As Byte = Nothing
        Dim dataReturnedFromServer(1024) As Byte

        Try
            client = ConnectToServer(_serverIP)

            If client Is Nothing Then
                Return dataServer
            End If

            ReadData = System.Text.Encoding.ASCII.GetBytes("41|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            client.Send(ReadData)

            Dim bytesRead As Integer = client.Receive(dataReturnedFromServer)
            dataReturnedFromServer = Decrypt(dataReturnedFromServer, bytesRead)

            Dim data As String = System.Text.Encoding.ASCII.GetString(dataReturnedFromServer, 0, bytesRead)
            If String.IsNullOrEmpty(data) Then
                If data IsNot Nothing Then
                    dataServer = ERROR_CODE_CLIENT_TO_SERVER_CONV_FAILED
                End If
            Else
                dataServer = CInt(data)
                'server converted to server2, we are good
            End If

        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{EFD13D32-B4EE-42F2-B90A-70E1D2171896}")
            'old sync server
        Finally
            CloseConnection(client)
            dataReturnedFromServer = Nothing
        End Try

        Return dataServer
    End Function


    Public Function StartConnection42() As Integer
        '0 = failure
        '1 = success
        Dim dataServer As Integer = 1
        Dim ReadData() As Byte = Nothing
        Dim dataReturnedFromServer(1024) As Byte

        Try
            client = ConnectToServer(_serverIP)

            If client Is Nothing Then
                'sync server is 3.1 and below
                LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Unable to connect to the library server service. The local cache is enabled by default.", "{CEB096A4-FFC3-44B8-8332-72FF4E7DE5FD}")
                Return dataServer
            End If

            ReadData = System.Text.Encoding.ASCII.GetBytes("42|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            client.Send(ReadData)

            Dim bytesRead As Integer = client.Receive(dataReturnedFromServer)
            dataReturnedFromServer = Decrypt(dataReturnedFromServer, bytesRead)

            Dim data As String = System.Text.Encoding.ASCII.GetString(dataReturnedFromServer, 0, bytesRead)
            If String.IsNullOrEmpty(data) Then
                If data IsNot Nothing Then
                    LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "This current ElvaRia Publisher instance is connected to an older version of library server service that does not support this feature. The local cache is enabled by default.", "{30FCFAAE-E2F3-4D6E-A96A-0728BA35778A}")
                End If
            Else
                ' The server answers its flag as "True"/"False".
                dataServer = If(CBool(data), 1, 0)
                'sync server is 3.2, we are good
            End If

        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{647BC783-EAE4-487A-A8BD-995E19158742}")
            'old sync server
        Finally
            CloseConnection(client)
            dataReturnedFromServer = Nothing
        End Try

        Return dataServer
    End Function

    'for updates through direct calling
    Public Function StartConnectionUpdate(ByVal msg As String) As Integer
        Dim writer As System.IO.BinaryWriter
        Dim myfile As System.IO.FileStream

        client = ConnectToServer(LibraryMain.serverIP)
        If client Is Nothing Then
            Return 3
        End If
        Dim bytes As Integer
        Try
            System.IO.Directory.CreateDirectory(System.Windows.Forms.Application.StartupPath & "\ElvaRiaUpdate")

            Dim receiveFile As String = System.Windows.Forms.Application.StartupPath & "\ElvaRiaUpdate\TEMPRenvoVel.exe"
            DeleteFile(receiveFile)

            Dim ReadData() As Byte
            Dim bytesSnt As Integer
            ReadData = System.Text.Encoding.ASCII.GetBytes(msg)
            bytesSnt = client.Send(ReadData)
            myfile = New System.IO.FileStream(receiveFile, System.IO.FileMode.Create, System.IO.FileAccess.Write)
            writer = New System.IO.BinaryWriter(myfile)
            ReadData = New Byte(1024000) {}
            bytes = client.Receive(ReadData)
            If bytes <= 100 Then
                writer.Close()
                DeleteFile(receiveFile)
                CloseConnection(client)
                Return 6
            End If
            Dim totalBytes As Long = bytes
            Dim percentage As Integer
            While bytes > 0
                writer.Write(ReadData, 0, bytes)
                totalBytes = totalBytes + bytes
                percentage = CInt(totalBytes / (1024 * 1000 * 6) * 100)
                bytes = client.Receive(ReadData)
            End While
            writer.Close()
            CloseStream(myfile)
            myfile = Nothing
            ReadData = Nothing
            CloseConnection(client)

        Catch ex As UnauthorizedAccessException
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{CB4EDF52-B8FB-4BD9-B527-61EC53BFD334}")
            If myfile IsNot Nothing Then
                CloseStream(myfile)
                writer.Close()
            End If
            CloseConnection(client)
            Return 7
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{DEB8BA40-8494-44D6-B11A-CEC081995A9E}")
            If myfile IsNot Nothing Then
                CloseStream(myfile)
                writer.Close()
            End If
            CloseConnection(client)
            Return 5
        End Try
        Return 4

    End Function


    Private Sub DeleteFile(ByVal filename As String)
        Try
            If System.IO.File.Exists(filename) = True Then
                System.IO.File.SetAttributes(filename, System.IO.FileAttributes.Normal)
                System.IO.File.Delete(filename)
            End If

        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{46D45F90-3DFC-4BA5-9A6B-D8B79D4F7ABD}")
        End Try
    End Sub

    Public Const IncorrectPassword As Integer = 0
    Public Const CorrectPassword As Integer = 1
    Public Const LessonDeleted As Integer = 2
    Public Const CouldNotConnect As Integer = 3
    Public Const DownloadSuccessful As Integer = 4
    Public Const DownloadFailed As Integer = 5
    Public Const NoUpdateAvailable As Integer = 6
    Public Const NoAuthorization As Integer = 7

    Private Function Decrypt(ByVal bytes() As Byte, ByVal length As Integer) As Byte()
        For i As Integer = length - 1 To 1 Step -1
            bytes(i) = bytes(i) Xor bytes(i - 1)
        Next
        Return bytes
    End Function

    Private Sub CloseStream(ByVal sm As System.IO.Stream)
        Try
            If Not sm Is Nothing Then
                sm.Close()
            End If
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{B94C4127-A66C-45E3-92A4-E63E62F1573E}")
        End Try
    End Sub


    'Recive video uploads
    Public Function ReceiveDataFile(ByVal filename As String, ByVal client As Socket) As Boolean
        Dim readBuf(102400) As Byte
        Dim buf As IO.MemoryStream
        Dim bin As IO.BinaryReader
        Dim output As System.IO.FileStream
        Dim writer As System.IO.BinaryWriter
        Dim bytes As Integer = client.Receive(readBuf, 65536, SocketFlags.None)
        If bytes = 0 Then
            CloseConnection(client)
            Return False
        End If
        output = New System.IO.FileStream(filename, System.IO.FileMode.CreateNew, System.IO.FileAccess.Write)
        Try
            writer = New System.IO.BinaryWriter(output)
            buf = New IO.MemoryStream
            bin = New IO.BinaryReader(buf)
            While bytes > 0

                buf.Write(readBuf, 0, bytes)
                bytes = client.Receive(readBuf, 65536, SocketFlags.None)
            End While
            buf.Seek(0, IO.SeekOrigin.Begin)
            writer.Write(Decrypt(bin.ReadBytes(buf.Length), buf.Length))
        Catch
            CloseStream(output)
            DeleteFile(filename)
            CloseConnection(client)
            Throw
        End Try
        CloseStream(output)
        CloseStream(buf)
        readBuf = Nothing

        CloseConnection(client)

        Return True
    End Function

End Class
