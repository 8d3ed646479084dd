Imports System.Net
Imports System.Net.Sockets
Imports System.IO
Imports System.Threading
Imports FenviNor.Log
Public Class SyncSocket
    Implements IDisposable
#Region "IDisposable Support"
    'To detect redundant calls
    Private disposed As Boolean = False
    Friend Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    'This code added by Visual Basic to correctly implement the disposable pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            Try
                If cntClient IsNot Nothing Then cntClient.Close()
            Catch
            End Try
            cntServerIP = Nothing
            cntClient = Nothing
            disposed = True
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Return code using in checking password
    ''' </summary>
    ''' <remarks>0: Incorrect Password
    ''' 1: Correct Password
    ''' 2: No Lesson Found
    ''' 3: Could not connect to Client</remarks>
    Private Const IncorrectPassword As Integer = 0
    Private Const CorrectPassword As Integer = 1
    Private Const LessonDeleted As Integer = 2
    Private Const CouldNotConnect As Integer = 3

    Private Const DownloadSuccessful As Integer = 4
    Private Const DownloadFailed As Integer = 5
    Private Const NoUpdateAvailable As Integer = 6
    Private Const NoAuthorization As Integer = 7
    Dim cntClient As Socket
    Dim cntServerIP As String
    Public Sub New(ByVal lpServerIP As String)
        cntServerIP = lpServerIP
        cntClient = Nothing
    End Sub

    ''' <summary>
    ''' The data path of the library server is not needed by the connection itself.
    ''' </summary>
    Public Sub New(ByVal lpServerIP As String, ByVal dataPath As String)
        Me.New(lpServerIP)
    End Sub
    Friend Function TestConnection(ByVal lpStrIpAddr As String) As Boolean
        Try
            Dim ip As IPAddress = Nothing
            Dim point As IPEndPoint = Nothing
            cntServerIP = lpStrIpAddr
            ip = IPAddress.Parse(lpStrIpAddr)
            point = New IPEndPoint(ip, 9053)

            cntClient = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            cntClient.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, 1000)
            cntClient.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 1000)
            Dim thConnection As Thread = New Thread(AddressOf ConnectionTimeOutCheck)
            thConnection.Priority = ThreadPriority.Normal

            Try
                thConnection.Start()
                cntClient.Connect(point)
                cntClient.Shutdown(SocketShutdown.Both)
                thConnection.Abort()
            Catch ex As Exception
                thConnection.Abort()
                Return False
            Finally
                cntClient.Close()
            End Try

        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function
    ''' <summary>
    ''' Check Whether Data is up-to-date
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function StartConnection13() As String
        cntClient = ConnectToServer()
        Dim strResult As String = String.Empty
        If cntClient Is Nothing Then Return strResult
        Try
            Dim msg As [Byte]() = Text.Encoding.ASCII.GetBytes("13|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            cntClient.Send(msg)
            Dim buff(102400) As [Byte]
            Dim len As Integer = cntClient.Receive(buff)
            buff = Decrypt(buff, len)
            strResult = Text.Encoding.ASCII.GetString(buff)
            buff = Nothing
            CloseConnection(cntClient)
            Return strResult
        Catch ex As Exception
            CloseConnection(cntClient)
            Return strResult
        End Try
    End Function

    Friend Function StartConnection18() As String
        cntClient = ConnectToServer()
        Dim vsResult As String = ""
        If cntClient Is Nothing Then Return vsResult
        Try
            Dim msg As [Byte]() = Text.Encoding.ASCII.GetBytes("18|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            cntClient.Send(msg)
            Dim buff(102400) As [Byte]
            Dim len As Integer = cntClient.Receive(buff)
            buff = Decrypt(buff, len)
            vsResult = Text.Encoding.ASCII.GetString(buff, 0, len)
            buff = Nothing
            CloseConnection(cntClient)
        Catch ex As Exception
            CloseConnection(cntClient)
            Return vsResult
        End Try
        Return vsResult
    End Function

    Friend Function StartConnection19() As String
        cntClient = ConnectToServer()
        Dim vsResult As String = ""
        If cntClient Is Nothing Then Return vsResult
        Try
            Dim msg As [Byte]() = Text.Encoding.ASCII.GetBytes("19|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            cntClient.Send(msg)
            Dim buff(102400) As [Byte]
            Dim len As Integer = cntClient.Receive(buff)
            buff = Decrypt(buff, len)
            vsResult = Text.Encoding.ASCII.GetString(buff, 0, len)
            buff = Nothing
            CloseConnection(cntClient)
        Catch ex As Exception
            CloseConnection(cntClient)
            Return vsResult
        End Try
        Return vsResult
    End Function
    Public Function StartConnection20() As String
        cntClient = ConnectToServer()
        Dim vsResult As String = ""
        If cntClient Is Nothing Then Return vsResult
        Try
            Dim msg As [Byte]() = Text.Encoding.ASCII.GetBytes("20|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            cntClient.Send(msg)
            Dim buff(102400) As [Byte]
            Dim len As Integer = cntClient.Receive(buff)
            buff = Decrypt(buff, len)
            vsResult = Text.Encoding.ASCII.GetString(buff, 0, len)
            buff = Nothing
            CloseConnection(cntClient)
        Catch ex As Exception
            CloseConnection(cntClient)
            Return vsResult
        End Try
        Return vsResult
    End Function
    Friend Function StartConnection28() As String
        cntClient = ConnectToServer()
        Dim vsResult As String = "0"
        If cntClient Is Nothing Then Return vsResult
        Try
            Dim msg As [Byte]() = Text.Encoding.ASCII.GetBytes("28|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            cntClient.Send(msg)
            Dim buff(102400) As [Byte]
            Dim len As Integer = cntClient.Receive(buff)
            buff = Decrypt(buff, len)
            vsResult = Text.Encoding.ASCII.GetString(buff, 0, len)
            buff = Nothing
            CloseConnection(cntClient)
        Catch ex As Exception
            CloseConnection(cntClient)
            Return vsResult
        End Try
        Return vsResult
    End Function
    Friend Function StartConnection29() As String
        cntClient = ConnectToServer()
        Dim vsResult As String = "0"
        If cntClient Is Nothing Then Return vsResult
        Try
            Dim msg As [Byte]() = Text.Encoding.ASCII.GetBytes("29|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            cntClient.Send(msg)
            Dim buff(102400) As [Byte]
            Dim len As Integer = cntClient.Receive(buff)
            buff = Decrypt(buff, len)
            vsResult = Text.Encoding.ASCII.GetString(buff, 0, len)
            buff = Nothing
            CloseConnection(cntClient)
        Catch ex As Exception
            CloseConnection(cntClient)
            Return vsResult
        End Try
        Return vsResult

    End Function
    Friend Function StartConnection30() As String
        cntClient = ConnectToServer()
        Dim vsResult As String = "0"
        If cntClient Is Nothing Then Return vsResult
        Try
            Dim msg As [Byte]() = Text.Encoding.ASCII.GetBytes("30|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            cntClient.Send(msg)
            Dim buff(102400) As [Byte]
            Dim len As Integer = cntClient.Receive(buff)
            buff = Decrypt(buff, len)
            vsResult = Text.Encoding.ASCII.GetString(buff, 0, len)
            buff = Nothing
            CloseConnection(cntClient)
        Catch ex As Exception
            CloseConnection(cntClient)
            Return vsResult
        End Try
        Return vsResult

    End Function
    Friend Function StartConnection33() As String
        cntClient = ConnectToServer()
        Dim vsResult As String = "0"
        If cntClient Is Nothing Then Return vsResult
        Try
            Dim msg As [Byte]() = Text.Encoding.ASCII.GetBytes("33|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            cntClient.Send(msg)
            Dim buff(102400) As [Byte]
            Dim len As Integer = cntClient.Receive(buff)
            buff = Decrypt(buff, len)
            vsResult = Text.Encoding.ASCII.GetString(buff, 0, len)
            buff = Nothing
            CloseConnection(cntClient)
        Catch ex As Exception
            CloseConnection(cntClient)
            Return vsResult
        End Try
        Return vsResult

    End Function
    Friend Function StartConnection34() As String
        cntClient = ConnectToServer()
        Dim vsResult As String = "0"
        If cntClient Is Nothing Then Return vsResult
        Try
            Dim msg As [Byte]() = Text.Encoding.ASCII.GetBytes("34|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            cntClient.Send(msg)
            Dim buff(102400) As [Byte]
            Dim len As Integer = cntClient.Receive(buff)
            buff = Decrypt(buff, len)
            vsResult = Text.Encoding.ASCII.GetString(buff, 0, len)
            buff = Nothing
            CloseConnection(cntClient)
        Catch ex As Exception
            CloseConnection(cntClient)
            Return vsResult
        End Try
        Return vsResult

    End Function
    Friend Function StartConnection21() As String
        cntClient = ConnectToServer()
        Dim vsResult As String = ""
        If cntClient Is Nothing Then Return vsResult
        Try
            Dim msg As [Byte]() = Text.Encoding.ASCII.GetBytes("21|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            cntClient.Send(msg)
            Dim buff(102400) As [Byte]
            Dim len As Integer = cntClient.Receive(buff)
            buff = Decrypt(buff, len)
            vsResult = Text.Encoding.ASCII.GetString(buff, 0, len)
            buff = Nothing
            CloseConnection(cntClient)
        Catch ex As Exception
            CloseConnection(cntClient)
            Return vsResult
        End Try
        Return vsResult

    End Function
    ''' <summary>
    ''' Check Whether Data is up-to-date
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function StartConnection37() As String
        Dim strResult As String = String.Empty
        cntClient = ConnectToServer()
        If cntClient Is Nothing Then Return strResult
        Try
            Dim msg As [Byte]() = Text.Encoding.ASCII.GetBytes("37|" & Environment.UserDomainName & "\" & Environment.UserName & "@" & Environment.MachineName)
            cntClient.Send(msg)
            Dim buff(102400) As [Byte]
            Dim len As Integer = cntClient.Receive(buff)
            buff = Decrypt(buff, len)
            Dim strConnectionResult As String = Text.Encoding.ASCII.GetString(buff, 0, len)
            If 0 = String.Compare(strConnectionResult, "Not Found", True) Then
                strResult = Nothing
            ElseIf 0 = String.Compare(strConnectionResult, "Empty Value") Then
                strResult = String.Empty
            Else
                strResult = strConnectionResult
            End If
            buff = Nothing
            CloseConnection(cntClient)

        Catch ex As Exception
            CloseConnection(cntClient)
        End Try
        Return strResult
    End Function
    ''' <summary>
    ''' It doesn't work.
    ''' </summary>
    ''' <param name="msg"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Function StartConnectionUpdate_Not_Work(ByVal msg As String) As Integer
        Dim binWriter As BinaryWriter = Nothing
        Dim fstreamUpdate As FileStream = Nothing
        cntClient = ConnectToServer()
        If cntClient Is Nothing Then Return CouldNotConnect
        Try
            Dim szFileName As String = ""
            DeleteFile(szFileName)
            Dim dataSend As [Byte]() = Text.Encoding.ASCII.GetBytes(msg)
            cntClient.Send(dataSend)
            fstreamUpdate = New FileStream(szFileName, FileMode.Create, FileAccess.Write)
            binWriter = New BinaryWriter(fstreamUpdate)
            Dim buff(1024000) As [Byte]
            Dim len As Integer = cntClient.Receive(buff)
            If len <= 100 Then 'This file is too small, it may not be the update file.
                If Not IsNothing(binWriter) Then binWriter.Close()
                DeleteFile(szFileName)
                CloseConnection(cntClient)
                Return NoUpdateAvailable
            End If
            Dim ldwTotalReceived As Long = len
            While len > 0
                binWriter.Write(buff, 0, len)
                ldwTotalReceived += len
                Dim progress As Integer = CInt(ldwTotalReceived / 6144000 * 100)
                len = cntClient.Receive(buff)
            End While

            If Not IsNothing(binWriter) Then binWriter.Close()
            CloseStream(fstreamUpdate)

            fstreamUpdate = Nothing

            buff = Nothing
            CloseConnection(cntClient)
            Return DownloadSuccessful
        Catch ex As Exception
            Dim ex1 As UnauthorizedAccessException = TryCast(ex, UnauthorizedAccessException)
            If Not IsNothing(ex1) Then
                If fstreamUpdate IsNot Nothing Then
                    CloseStream(fstreamUpdate)
                    If Not IsNothing(binWriter) Then binWriter.Close()
                End If
                CloseConnection(cntClient)
                Return NoAuthorization
            Else
                If fstreamUpdate IsNot Nothing Then
                    CloseStream(fstreamUpdate)
                    If Not IsNothing(binWriter) Then binWriter.Close()
                End If
                CloseConnection(cntClient)
                Return DownloadFailed
            End If
        End Try
    End Function
    ''' <summary>
    ''' receive file from socket.
    ''' </summary>
    ''' <param name="lpSrcFile">Source filename.</param>
    ''' <param name="client">The incoming socket.</param>
    ''' <returns>True for successful, False for unsuccessful.</returns>
    ''' <remarks></remarks>
    Friend Function ReceiveDataFile(ByVal lpSrcFile As String, ByVal client As Socket) As Boolean
        Const BUFSIZE As Integer = 102400
        Dim buf(BUFSIZE) As Byte
        Dim ln As Integer = client.Receive(buf)
        If ln = 0 Then    'The connection has been broken
            CloseConnection(client)
            Return False
        End If
        Dim fstream As FileStream = Nothing
        Dim binWriter As BinaryWriter = Nothing
        Dim mstream As New MemoryStream()
        Dim binReader As New BinaryReader(mstream)
        Try
            fstream = New FileStream(lpSrcFile, FileMode.CreateNew, FileAccess.Write)
            binWriter = New BinaryWriter(fstream)
            While ln > 0
                mstream.Write(buf, 0, ln)
                ln = client.Receive(buf)
            End While
            mstream.Seek(0, SeekOrigin.Begin)
            binWriter.Write(Decrypt(binReader.ReadBytes(CInt(mstream.Length)), CInt(mstream.Length)))
            Return True
        Catch e As Exception
            LoggerManager(Of CvLogger).RecordMessage(e, "Error occurred while receiving data file.", "{BB58AB9C-3EC7-49e5-8F73-E937CD564681}")
            Throw
        Finally
            buf = Nothing
            If Not binReader Is Nothing Then binReader.Close()
            If Not mstream Is Nothing Then mstream.Close()
            If Not binWriter Is Nothing Then binWriter.Close()
            If Not fstream Is Nothing Then fstream.Close()
            CloseConnection(client)
        End Try
    End Function

    Private Function ConnectToServer() As Socket
        Dim thConnection As Thread = Nothing
        Try
            Dim ip As IPAddress = IPAddress.Parse(cntServerIP)
            Dim point As New IPEndPoint(ip, 9053)
            cntClient = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            cntClient.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.SendTimeout, 10000)
            cntClient.SetSocketOption(SocketOptionLevel.Socket, SocketOptionName.ReceiveTimeout, 10000)
            thConnection = New Thread(AddressOf ConnectionTimeOutCheck)
            thConnection.Priority = ThreadPriority.Normal
            Try
                thConnection.Start()
                cntClient.Connect(point)
            Catch ex As Exception
                Throw
            End Try

            Return cntClient
        Catch e As Exception
            LoggerManager(Of CvLogger).RecordMessage(e, "Error occurred while connecting to the remote server.", "{7BCA5DA4-01E2-419b-9524-C37E25292E76}")
            If cntClient IsNot Nothing Then cntClient.Close()
            Return Nothing
        Finally
            If Not thConnection Is Nothing Then thConnection.Abort()
        End Try
    End Function

    Private Function Decrypt(ByVal bytes() As [Byte], ByVal length As Integer) As [Byte]()
        Dim index As Integer
        For index = CInt(length - 1) To 1 Step -1
            bytes(index) = CType((bytes(index) Xor bytes(index - 1)), [Byte])
        Next
        Return bytes
    End Function

    Private Sub ConnectionTimeOutCheck()
        Try
            Dim tickTo As Long
            Dim datNow As DateTime = DateTime.Now ' Get the Current time...
            tickTo = datNow.Ticks + 2000000000  'Count the tick... 

            Do
                datNow = DateTime.Now
            Loop While datNow.Ticks < tickTo
            If Not cntClient Is Nothing Then
                If Not cntClient.Connected Then
                    cntClient.Close()
                End If
            End If

        Catch e As Exception
            LoggerManager(Of CvLogger).RecordMessage(e, "Error occurred while checking whether or not the connection is timeout.", "{3F023C4F-B6B5-43bc-96F4-22175F4C2188}")
            Throw
        End Try
    End Sub

    Private Sub CloseConnection(ByRef client As Socket)
        Try
            client.Shutdown(SocketShutdown.Both)
        Catch e As Exception
            LoggerManager(Of CvLogger).RecordMessage(e, "Error occurred while closing the connection.", "{1187BE43-8386-4f00-8358-8EB478CBFB68}")
        Finally
            If Not IsNothing(client) Then client.Close()
        End Try
    End Sub

    Private Sub DeleteFile(ByVal filename As String)
        Try

            If File.Exists(filename) Then
                Dim fiCurrent As New FileInfo(filename)
                fiCurrent.Attributes = FileAttributes.Normal    'Change the attributes in order to delete the file
                fiCurrent.Delete()
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub CloseStream(ByVal sm As System.IO.Stream)
        Try

            If Not sm Is Nothing Then
                sm.Close()

            End If

        Catch ex As Exception

        End Try
    End Sub

End Class
