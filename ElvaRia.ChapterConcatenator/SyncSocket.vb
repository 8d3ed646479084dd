Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Threading
Imports System.Data.SqlClient
Imports Microsoft.Win32
Imports System.Text

Public Class SyncSocket
    Public CVVideoForm
    Private RequestType As String
    Private videoid As String
    Private client As Socket
    Private m_IsConnected As Boolean = False
    Private Shared port As Integer = 9053
    Private Shared AppPath As String = MainForm.DataPath
    Private _serverIP As String = MainForm.serverIP 'serverIP stores the library server ip
    Private fileLength As Integer
    Public Const IncorrectPassword = 0
    Public Const CorrectPassword = 1
    Public Const LessonDeleted = 2
    Public Const CouldNotConnect = 3
    Public Const DownloadSuccessful = 4
    Public Const DownloadFailed = 5
    Public Const NoUpdateAvailable = 6
    Public Const NoAuthorization = 7

    Public Property LibraryServerIP() As String
        Get
            Return _serverIP
        End Get
        Set(ByVal value As String)
            _serverIP = value
        End Set
    End Property

    Public Sub New()

    End Sub


    Private Shared Function readRegistry() As String
        ' read registry entry
        Dim regKey As RegistryKey = Nothing
        Try
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia")
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{31876D58-A57E-4930-B331-92FB94E77CE6}")
        End Try

        If regKey Is Nothing Then
            Try
                regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia")
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{AA903584-67D2-47A6-9DF2-220647DE77CA}")
            End Try
        End If

        Try
            If Not regKey Is Nothing Then

                Return CType(Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia").GetValue("ServerIP"), String)
            End If
        Catch ex As Exception
            MsgBox("ElvaRia encountered an error while accessing the IP address. Error: -2161" & Chr(13) & Chr(13) & "Please contact your system administrator." & Chr(13) & Chr(13) & "For more information please visit: http://" & Resources.LocalWebSite & "/support/", MsgBoxStyle.Critical, "ElvaRia")
        End Try

        Return Nothing
    End Function


    Private Sub ConnectionTimeOutCheck()
        Try
            Dim lngEndTime As Long = Date.Now.Ticks + 2000000000

            While Date.Now.Ticks < lngEndTime
                If (m_IsConnected = True) Then
                    Exit While
                End If
            End While

            If m_IsConnected = False Then
                If Not client Is Nothing AndAlso Not client.Connected Then
                    client.Close()
                    client = Nothing
                End If
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{2DC68578-2FB5-48DE-A004-C87B481AC1AB}")
        End Try

    End Sub


    Private Function ConnectToServer(ByVal serverIp) As Socket
        Try
            Dim ServerEndPoint As IPEndPoint 'the endpoint is nothing but combination of ip and port

            Dim address As IPAddress = IPAddress.Parse(serverIp)
            ServerEndPoint = New IPEndPoint(address, port)

            If Not client Is Nothing Then
                CloseConnection(client)

            End If

            client = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)

            client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, 10000)
            client.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 10000)


            m_IsConnected = False
            Dim thTimeout As Thread = New Thread(New ThreadStart(AddressOf ConnectionTimeOutCheck))

            thTimeout.Priority = ThreadPriority.Normal

            Try
                thTimeout.Start()
                client.Connect(ServerEndPoint) 'when server is connected it posts the Accept
                m_IsConnected = True
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{03E570BD-B483-4608-BF76-3D914B1B2338}")
                thTimeout.Abort()
                Return Nothing
            End Try

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{5CA7754B-4F03-45B4-BD00-B3DBFC53D667}")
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
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{1AAD227E-07E6-4022-AB5B-9AE2A89478C3}")
        End Try
    End Sub

    Public Function StartConnection13() As String
        client = ConnectToServer(MainForm.serverIP)
        Dim InComming As String = ""
        If Not client Is Nothing Then
            Try
                Dim Buffer As Byte()
                Dim bytesRec As Integer
                Dim command As String = "13|" + System.Environment.UserDomainName + "\" + System.Environment.UserName + "@" + System.Environment.MachineName

                Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(command)
                Dim bytesSend As Integer = client.Send(msg)

                Buffer = New Byte(102400) {}

                bytesRec = client.Receive(Buffer)
                Buffer = Decrypt(Buffer, bytesRec)
                InComming = System.Text.Encoding.ASCII.GetString(Buffer, 0, bytesRec)

                Buffer = Nothing
                CloseConnection(client)
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{3A3335BF-5F56-4752-8595-CD5E22A03439}")
                CloseConnection(client)
                Return InComming
            End Try
        Else
            Return InComming
        End If


        Return InComming
    End Function

    Public Function StartConnection18() As String
        client = ConnectToServer(MainForm.serverIP)
        Dim InComming As String = ""
        If Not client Is Nothing Then
            Try

                Dim Buffer As Byte()
                Dim bytesRec As Integer
                Dim command As String = "18|" + System.Environment.UserDomainName + "\" + System.Environment.UserName + "@" + System.Environment.MachineName

                Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(command)
                Dim bytesSend As Integer = client.Send(msg)
                Buffer = New Byte(102400) {}
                bytesRec = client.Receive(Buffer)
                Buffer = Decrypt(Buffer, bytesRec)
                InComming = System.Text.Encoding.ASCII.GetString(Buffer, 0, bytesRec)

                Buffer = Nothing
                CloseConnection(client)
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{CD0CD8F4-E902-43E8-829F-25371D754336}")
                CloseConnection(client)
                Return InComming
            End Try
        Else
            Return InComming
        End If

        Return InComming
    End Function

    Public Function StartConnection19() As String
        Dim InComming As String = ""
        client = ConnectToServer(MainForm.serverIP)
        If client Is Nothing Then
            Return ""
        End If
        Try

            Dim Buffer As Byte()
            Dim bytesRec As Integer
            Dim command As String = "19|" + System.Environment.UserDomainName + "\" + System.Environment.UserName + "@" + System.Environment.MachineName

            Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(command)
            Dim bytesSend As Integer = client.Send(msg)

            Buffer = New Byte(102400) {}
            bytesRec = client.Receive(Buffer)
            Buffer = Decrypt(Buffer, bytesRec)
            InComming = System.Text.Encoding.ASCII.GetString(Buffer, 0, bytesRec)

            Buffer = Nothing
            CloseConnection(client)
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{0A5CDA69-BC0C-40B2-A85B-C47C6C068739}")
            CloseConnection(client)
            Return InComming
        End Try

        Return InComming

    End Function

    Public Function StartConnection20() As String
        client = ConnectToServer(MainForm.serverIP)
        Dim InComming As String = ""
        If Not client Is Nothing Then
            Try


                Dim Buffer As Byte()
                Dim bytesRec As Integer

                Dim command As String = "20|" + System.Environment.UserDomainName + "\" + System.Environment.UserName + "@" + System.Environment.MachineName

                Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(command)
                Dim bytesSend As Integer = client.Send(msg)


                Buffer = New Byte(102400) {}
                bytesRec = client.Receive(Buffer)
                Buffer = Decrypt(Buffer, bytesRec)
                InComming = System.Text.Encoding.ASCII.GetString(Buffer, 0, bytesRec)

                Buffer = Nothing
                CloseConnection(client)
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{D3A30D1E-0208-4EBF-AC33-AE9ACF8814F0}")
                CloseConnection(client)
                Return InComming
            End Try
        Else
            Return InComming
        End If


        Return InComming

    End Function

    Public Function StartConnection28() As String
        client = ConnectToServer(MainForm.serverIP)
        Dim InComming As String = "0" 'if not connected pass 0 means do not display update button on home page
        If Not client Is Nothing Then
            Try


                Dim Buffer As Byte()
                Dim bytesRec As Integer

                'to get the client version.
                Dim command As String = "28|" + System.Environment.UserDomainName + "\" + System.Environment.UserName + "@" + System.Environment.MachineName

                Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(command)
                Dim bytesSend As Integer = client.Send(msg)


                Buffer = New Byte(102400) {}
                bytesRec = client.Receive(Buffer)
                Buffer = Decrypt(Buffer, bytesRec)
                InComming = System.Text.Encoding.ASCII.GetString(Buffer, 0, bytesRec)

                Buffer = Nothing
                CloseConnection(client)
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{BA609878-4042-45DB-9876-61EB04F46205}")
                CloseConnection(client)
                Return InComming
            End Try
        Else
            Return InComming
        End If


        Return InComming


    End Function

    Public Function StartConnection29() As String
        client = ConnectToServer(MainForm.serverIP)
        Dim InComming As String = "0" 'if not connected pass 0 means do not display update button on home page
        If Not client Is Nothing Then
            Try


                Dim Buffer As Byte()
                Dim bytesRec As Integer

                Dim command As String = "29|" + System.Environment.UserDomainName + "\" + System.Environment.UserName + "@" + System.Environment.MachineName

                Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(command)
                Dim bytesSend As Integer = client.Send(msg)


                Buffer = New Byte(102400) {}
                bytesRec = client.Receive(Buffer)
                Buffer = Decrypt(Buffer, bytesRec)
                InComming = System.Text.Encoding.ASCII.GetString(Buffer, 0, bytesRec)

                Buffer = Nothing
                CloseConnection(client)
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{38BDC119-4958-481C-9CD1-66CF369E4D4E}")
                CloseConnection(client)
                Return InComming
            End Try
        Else
            Return InComming
        End If


        Return InComming


    End Function

    Public Function StartConnection30() As String
        client = ConnectToServer(MainForm.serverIP)
        Dim InComming As String = "0" 'to get lessonupdatefolder
        If Not client Is Nothing Then
            Try


                Dim Buffer As Byte()
                Dim bytesRec As Integer

                Dim command As String = "30|" + System.Environment.UserDomainName + "\" + System.Environment.UserName + "@" + System.Environment.MachineName
                Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(command)
                Dim bytesSend As Integer = client.Send(msg)


                Buffer = New Byte(102400) {}
                bytesRec = client.Receive(Buffer)
                Buffer = Decrypt(Buffer, bytesRec)
                InComming = System.Text.Encoding.ASCII.GetString(Buffer, 0, bytesRec)

                Buffer = Nothing
                CloseConnection(client)
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{DDA1DC0E-CEA5-498F-ADEF-891ACE733715}")
                CloseConnection(client)
                Return InComming
            End Try
        Else
            Return InComming
        End If


        Return InComming


    End Function

    Public Function StartConnection33() As String
        client = ConnectToServer(MainForm.serverIP)
        Dim InComming As String = "0" 'if not connected pass 0 means do not display city port button on segmenting page.
        If Not client Is Nothing Then
            Try


                Dim Buffer As Byte()
                Dim bytesRec As Integer

                'to get the city port versin
                Dim command As String = "33|" + System.Environment.UserDomainName + "\" + System.Environment.UserName + "@" + System.Environment.MachineName

                Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(command)
                Dim bytesSend As Integer = client.Send(msg)


                Buffer = New Byte(102400) {}
                bytesRec = client.Receive(Buffer)
                Buffer = Decrypt(Buffer, bytesRec)
                InComming = System.Text.Encoding.ASCII.GetString(Buffer, 0, bytesRec)

                Buffer = Nothing
                CloseConnection(client)
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{F794A790-A9F5-4125-AC7C-3D129009F9D0}")
                CloseConnection(client)
                Return InComming
            End Try
        Else
            Return InComming
        End If


        Return InComming


    End Function

    Public Function StartConnection34() As String
        client = ConnectToServer(MainForm.serverIP)
        Dim InComming As String = "0" 'If not connected then pass 0 means do not display segment and create chapter button
        If Not client Is Nothing Then
            Try


                Dim Buffer As Byte()
                Dim bytesRec As Integer

                'to get the segmenting version of client 
                Dim command As String = "34|" + System.Environment.UserDomainName + "\" + System.Environment.UserName + "@" + System.Environment.MachineName

                Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(command)
                Dim bytesSend As Integer = client.Send(msg)

                Buffer = New Byte(102400) {}
                bytesRec = client.Receive(Buffer)
                Buffer = Decrypt(Buffer, bytesRec)
                InComming = System.Text.Encoding.ASCII.GetString(Buffer, 0, bytesRec)

                Buffer = Nothing
                CloseConnection(client)
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{E0B325EC-9E8B-4DBA-99E1-AA61F1A9F0B5}")
                CloseConnection(client)
                Return InComming
            End Try
        Else
            Return InComming
        End If


        Return InComming


    End Function

    Public Function StartConnection21() As String
        client = ConnectToServer(MainForm.serverIP)
        Dim InComming As String = ""
        If Not client Is Nothing Then
            Try


                Dim Buffer As Byte()
                Dim bytesRec As Integer

                Dim command As String = "21|" + System.Environment.UserDomainName + "\" + System.Environment.UserName + "@" + System.Environment.MachineName

                Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(command)
                Dim bytesSend As Integer = client.Send(msg)


                Buffer = New Byte(102400) {}
                bytesRec = client.Receive(Buffer)
                Buffer = Decrypt(Buffer, bytesRec)
                InComming = System.Text.Encoding.ASCII.GetString(Buffer, 0, bytesRec)

                Buffer = Nothing
                CloseConnection(client)
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{2065F959-61B8-4D2C-83ED-127C5CE75A85}")
                CloseConnection(client)
                Return InComming
            End Try
        Else
            Return InComming
        End If


        Return InComming

    End Function

    Friend Function StartConnection37() As String
        Dim InComming As String = String.Empty
        client = ConnectToServer(MainForm.serverIP)
        If Not client Is Nothing Then
            Try


                Dim Buffer As Byte()
                Dim bytesRec As Integer

                Dim command As String = "37|" + System.Environment.UserDomainName + "\" + System.Environment.UserName + "@" + System.Environment.MachineName

                Dim msg As Byte() = System.Text.Encoding.ASCII.GetBytes(command)
                Dim bytesSend As Integer = client.Send(msg)


                Buffer = New Byte(102400) {}
                bytesRec = client.Receive(Buffer)
                Buffer = Decrypt(Buffer, bytesRec)
                Dim res As String = System.Text.Encoding.ASCII.GetString(Buffer, 0, bytesRec)
                If String.Compare(res, "Not Found", True) = 0 Then
                    InComming = Nothing
                ElseIf String.Compare(res, "Empty Value") = 0 Then
                    InComming = String.Empty
                Else : InComming = res
                End If
                Buffer = Nothing
                CloseConnection(client)
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{6E1B7C42-3F9A-4D85-B0C7-2A94E1D3F86B}")
                CloseConnection(client)
            End Try
        End If


        Return InComming

    End Function

    Public Function StartConnection40() As String
        Dim res As String = "0"
        Dim req As Byte() = Nothing
        Dim buff() As Byte = New Byte(102400) {}
        Try

            client = ConnectToServer(MainForm.serverIP)
            If client Is Nothing Then
                Return res
            End If
            Dim bytesSend As Integer
            Dim bytesRec As Integer

            Dim command As String = "40|" + System.Environment.UserDomainName + "\" + System.Environment.UserName + "@" + System.Environment.MachineName

            req = System.Text.Encoding.ASCII.GetBytes(command)
            bytesSend = client.Send(req)


            bytesRec = client.Receive(buff)
            buff = Decrypt(buff, bytesRec)
            res = System.Text.Encoding.ASCII.GetString(buff, 0, bytesRec)
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{C025D5C2-A6F3-4DCC-B8F2-5AD92207864F}")
        Finally
            CloseConnection(client)
            buff = Nothing
        End Try

        Return res

    End Function

    Public Function StartConnection41() As Integer
        Dim res As Integer = -2
        Dim req As Byte() = Nothing
        Dim buff() As Byte = New Byte(1024) {}
        Dim buffMsg As String

        Try

            client = ConnectToServer(_serverIP)
            If client Is Nothing Then
                Return res
            End If
            Dim bytesSend As Integer
            Dim bytesRec As Integer

            Dim command As String = "41|" + System.Environment.UserDomainName + "\" + System.Environment.UserName + "@" + System.Environment.MachineName

            req = System.Text.Encoding.ASCII.GetBytes(command)
            bytesSend = client.Send(req)


            bytesRec = client.Receive(buff)
            buff = Decrypt(buff, bytesRec)
            buffMsg = System.Text.Encoding.ASCII.GetString(buff, 0, bytesRec)
            If String.IsNullOrEmpty(buffMsg) = False Then
                res = CInt(buffMsg)
            ElseIf Not buffMsg Is Nothing Then
                res = -3
            End If

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{EFD13D32-B4EE-42F2-B90A-70E1D2171896}")
        Finally
            CloseConnection(client)
            buff = Nothing
        End Try

        Return res

    End Function

    Public Function StartConnection42() As Integer
        Dim res As Integer = 1
        Dim req As Byte() = Nothing
        Dim buff() As Byte = New Byte(1024) {}
        Dim buffMsg As String

        Try

            client = ConnectToServer(_serverIP)
            If client Is Nothing Then
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Unable to connect to the library server service. The local cache is enabled by default.", "{CEB096A4-FFC3-44B8-8332-72FF4E7DE5FD}")
                Return res
            End If
            Dim bytesSend As Integer
            Dim bytesRec As Integer

            Dim command As String = "42|" + System.Environment.UserDomainName + "\" + System.Environment.UserName + "@" + System.Environment.MachineName

            req = System.Text.Encoding.ASCII.GetBytes(command)
            bytesSend = client.Send(req)


            bytesRec = client.Receive(buff)
            buff = Decrypt(buff, bytesRec)
            buffMsg = System.Text.Encoding.ASCII.GetString(buff, 0, bytesRec)
            If String.IsNullOrEmpty(buffMsg) = False Then
                res = CInt(buffMsg)
            ElseIf Not buffMsg Is Nothing Then
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "This current ElvaRia Publisher instance is connected to an older version of library server service that does not support this feature. The local cache is enabled by default.", "{30FCFAAE-E2F3-4D6E-A96A-0728BA35778A}")
            End If

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{647BC783-EAE4-487A-A8BD-995E19158742}")
        Finally
            CloseConnection(client)
            buff = Nothing
        End Try

        Return res

    End Function

    Public Function StartConnectionUpdate(ByVal msg As String) As Integer
        Dim fs As FileStream = Nothing
        Dim bw As BinaryWriter = Nothing
        client = ConnectToServer(MainForm.serverIP)
        If client Is Nothing Then
            Return CouldNotConnect
        End If
        Try


            Dim Buffer As Byte()
            Dim bytesRec As Integer

            Directory.CreateDirectory(Application.StartupPath & "\ElvaRiaUpdate")
            Dim strPath As String = Application.StartupPath & "\ElvaRiaUpdate\TEMPRenvoVel.exe"

            DeleteFile(strPath)

            Dim dia As Byte() = System.Text.Encoding.ASCII.GetBytes(msg)
            Dim bytesSend As Integer = client.Send(dia)


            fs = New FileStream(strPath, FileMode.Create, FileAccess.Write)
            bw = New BinaryWriter(fs)
            Buffer = New Byte(1024000) {}
            bytesRec = client.Receive(Buffer)
            If bytesRec <= 100 Then
                bw.Close()
                DeleteFile(strPath)
                CloseConnection(client)
                Return NoUpdateAvailable
            End If
            Dim iBytesReceived As Long = bytesRec
            Dim i As Integer = 0
            Dim ipercentComplete As Integer = 0
            While bytesRec > 0

                bw.Write(Buffer, 0, bytesRec)
                iBytesReceived += bytesRec

                ipercentComplete = CInt(iBytesReceived / 6144000 * 100)

                If ipercentComplete > 100 Then


                    ipercentComplete = 100


                End If


                bytesRec = client.Receive(Buffer)
            End While

            bw.Close()
            CloseStream(fs)
            fs = Nothing
            Buffer = Nothing
            CloseConnection(client)

        Catch exUnauthorized As UnauthorizedAccessException

            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(exUnauthorized, Nothing, "{CB4EDF52-B8FB-4BD9-B527-61EC53BFD334}")
            If Not fs Is Nothing Then
                CloseStream(fs)
            End If

            If Not IsNothing(bw) Then
                bw.Close()
            End If

            CloseConnection(client)
            Return NoAuthorization
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{DEB8BA40-8494-44D6-B11A-CEC081995A9E}")
            If Not fs Is Nothing Then
                CloseStream(fs)
                bw.Close()
            End If
            CloseConnection(client)
            Return DownloadFailed
        End Try

        Return DownloadSuccessful

    End Function

    Private Sub DeleteFile(ByVal filename As String)
        Try
            If File.Exists(filename) Then
                File.SetAttributes(filename, FileAttributes.Normal)
                File.Delete(filename)
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{46D45F90-3DFC-4BA5-9A6B-D8B79D4F7ABD}")
        End Try
    End Sub

    Private Function Decrypt(ByVal bytes() As Byte, ByVal length As Integer) As Byte()
        'the decryption ( rule 3.3 version 1)
        For i As Integer = length - 1 To 1 Step -1
            bytes(i) = bytes(i) Xor bytes(i - 1)
        Next i
        Return bytes
    End Function

    Private Sub CloseStream(ByVal sm As Stream)
        Try
            If Not sm Is Nothing Then
                sm.Close()
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{B94C4127-A66C-45E3-92A4-E63E62F1573E}")
        End Try
    End Sub

    Public Function ReceiveDataFile(ByVal filename As String, ByVal client As Socket) As Boolean
        Dim data() As Byte
        data = New Byte(102400) {}
        Dim rc As Integer = client.Receive(data, 65536, SocketFlags.None)
        If rc = 0 Then
            CloseConnection(client)
            Return False
        End If

        Dim fs As FileStream = New FileStream(filename, FileMode.CreateNew, FileAccess.Write)
        Try
        Dim writer As BinaryWriter = New BinaryWriter(fs)
        Dim br As BinaryReader
        Dim ms As MemoryStream = New MemoryStream
        br = New BinaryReader(ms)
        Dim n As Integer = 0
        While rc > 0
            ms.Write(data, 0, rc)
            rc = client.Receive(data, 65536, SocketFlags.None)
        End While

        ms.Seek(0, SeekOrigin.Begin)
        writer.Write(Decrypt(br.ReadBytes(CInt(ms.Length)), CInt(ms.Length)))

        CloseStream(ms)
        Finally
            CloseStream(fs)
        End Try

        data = Nothing
        CloseConnection(client)

        Return True
    End Function

End Class
