Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading
Imports BrireRen
Imports ElvaRia.Data.Local
Imports Xunit

Public Class BrireRenTests

    ''' <summary>
    ''' Starts one sync server the way Service1.InitiateMainServer does: NIC #0 of this machine, port 9053.
    ''' </summary>
    Private Shared Function StartServer() As SyncServerState
        Dim server As New SyncServer()
        server.InitializeServices(ElvaRia.Library.Components.Host.HostServiceProvider.CreateBasicServices(Nothing))
        Dim state As New SyncServerState() With {.MainServer = True, .NicIndex = 0, .Server = server}
        state.ServerThread = New Thread(Sub() server.StartListening(state)) With {.IsBackground = True}
        state.ServerThread.Start()
        Dim waited As Integer = 0
        While state.Status <> SyncServerState.ServerStatus.Running AndAlso waited < 10000
            Thread.Sleep(50)
            waited += 50
        End While
        Assert.Equal(SyncServerState.ServerStatus.Running, state.Status)
        Return state
    End Function

    Private Shared Sub StopServer(ByVal state As SyncServerState)
        state.Status = SyncServerState.ServerStatus.Stopping
        state.ListenerSignaller.Set()
        SyncServer.CloseSocket(state.Listener)
        state.ServerThread.Join(5000)
    End Sub

    ''' <summary>Sends one request as a client does and reads the reply until the server closes.</summary>
    Private Shared Function Ask(ByVal state As SyncServerState, ByVal request As String) As Byte()
        Using client As New TcpClient()
            client.Connect(state.Address, FenviNor.CvWebConstants.LIBRARY_SERVER_SERVICE_PORT)
            client.ReceiveTimeout = 5000
            Dim stream = client.GetStream()
            Dim bytes = Encoding.ASCII.GetBytes(request)
            stream.Write(bytes, 0, bytes.Length)
            Using reply As New IO.MemoryStream()
                stream.CopyTo(reply)
                Return reply.ToArray()
            End Using
        End Using
    End Function

    ''' <summary>The clients' decryption (SyncSocket.Decrypt): undo the XOR chain.</summary>
    Private Shared Function Decrypt(ByVal bytes As Byte()) As String
        For i As Integer = bytes.Length - 1 To 1 Step -1
            bytes(i) = bytes(i) Xor bytes(i - 1)
        Next
        Return Encoding.ASCII.GetString(bytes)
    End Function

    <Fact>
    Public Sub SyncPort_AnswersCommandsEncryptedAndHttpOnTheSamePort()
        Dim state = StartServer()
        Try
            Dim raw = Ask(state, "Version|1.5")
            Assert.Equal(CByte(Asc("t"c) Xor Asc("|"c)), raw(1))
            Assert.Equal("t|1.3", Decrypt(raw))

            ' An unreadable version number is taken as 0: the client is told it is out of date.
            Assert.Equal("f|1.3", Decrypt(Ask(state, "Version|abc")))

            Dim http = Encoding.ASCII.GetString(Ask(state, "GET / HTTP/1.1" & vbCrLf & "Host: library" & vbCrLf & vbCrLf))
            Assert.StartsWith("HTTP/1.0 404 Not Found", http)
        Finally
            StopServer(state)
        End Try
    End Sub

    Private Shared Function IsListening() As Boolean
        Using client As New TcpClient()
            Try
                client.Connect(SyncServer.GetInterNetworkAddressList()(0), FenviNor.CvWebConstants.LIBRARY_SERVER_SERVICE_PORT)
                Return True
            Catch ex As SocketException
                Return False
            End Try
        End Using
    End Function

    Private Shared ReadOnly ExeDir As String = IO.Path.GetDirectoryName(New Uri(GetType(SyncServer).Assembly.CodeBase).LocalPath)

    ''' <summary>
    ''' Runs BrireRen.exe under mono-service with its own registry (MONO_REGISTRY_PATH) and no database: the
    ''' service starts without one. Hands its folder to body while it runs, then stops it.
    ''' </summary>
    Private Shared Sub UnderMonoService(ByVal arguments As String, ByVal body As Action(Of String))
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "BrireRenTests_" & Guid.NewGuid().ToString("N"))
        Dim keyDir As String = IO.Path.Combine(dir, "LocalMachine", "software", "elvaria", "elvaria library")
        IO.Directory.CreateDirectory(keyDir)
        IO.File.WriteAllText(IO.Path.Combine(keyDir, "values.xml"), String.Format("<values><value name=""remoteDataPath"" type=""string"">{0}/</value>" &
            "<value name=""remoteDatabasePath"" type=""string"">{0}/CVDB.mdb</value></values>", dir))
        Dim lockFile As String = IO.Path.Combine(dir, "BrireRen.lock")
        Dim start As New ProcessStartInfo("mono-service", String.Format("-d:""{0}"" -l:""{1}"" BrireRen.exe{2}", ExeDir, lockFile, arguments)) With {.UseShellExecute = False}
        start.EnvironmentVariables("MONO_REGISTRY_PATH") = dir
        Using service As Process = Process.Start(start)
            Try
                body(dir)
            Finally
                If IO.File.Exists(lockFile) Then Process.GetProcessById(CInt(IO.File.ReadAllText(lockFile).Trim())).Kill()
                If Not service.HasExited Then service.Kill()
                Thread.Sleep(500)
                IO.Directory.Delete(dir, True)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub Service_UnderMonoService_StartsListeningOnlyAfterDelay()
        UnderMonoService(" -delay 3", Sub(dir)
                                          Thread.Sleep(1500)
                                          Assert.False(IsListening())
                                          Dim waited As Integer = 0
                                          While Not IsListening() AndAlso waited < 20000
                                              Thread.Sleep(250)
                                              waited += 250
                                          End While
                                          Assert.True(IsListening())
                                      End Sub)
    End Sub

    <Fact>
    Public Sub Service_StartsTheXmlDataFeederWhichWaitsForTheDatabase()
        UnderMonoService("", Sub(dir)
                                 Dim marker As String = "Data Feeder Service has retrieved the ElvaRia Publisher Database at " & dir & "/CVDB.mdb"
                                 Dim waitsForDatabase As Boolean = False
                                 For waited As Integer = 0 To 80
                                     For Each file In IO.Directory.CreateDirectory(IO.Path.Combine(ExeDir, "Logs", "ElvaRia Publisher Service")).GetFiles("elvariapublisher_*.log")
                                         Using reader As New IO.StreamReader(New IO.FileStream(file.FullName, IO.FileMode.Open, IO.FileAccess.Read, IO.FileShare.ReadWrite))
                                             Dim log As String = reader.ReadToEnd()
                                             waitsForDatabase = waitsForDatabase OrElse (log.Contains(marker) AndAlso log.IndexOf("Data Feeder Service is unable to establish a connection", log.IndexOf(marker)) > 0)
                                         End Using
                                     Next
                                     If waitsForDatabase Then Exit For
                                     Thread.Sleep(250)
                                 Next
                                 Assert.True(waitsForDatabase)
                             End Sub)
    End Sub

    <Fact>
    Public Sub ShowNic_PrintsTheAddressesTheServerCanListenOn()
        Dim output As New IO.StringWriter()
        Dim standard As IO.TextWriter = Console.Out
        Console.SetOut(output)
        Try
            ConsoleUtil.ProcessConsoleCommand("Show Nic")
        Finally
            Console.SetOut(standard)
        End Try
        Dim addresses = SyncServer.GetInterNetworkAddressList()
        Assert.NotEmpty(addresses)
        For i As Integer = 0 To addresses.Count - 1
            Assert.Contains(String.Format("** NIC #{0} - {1}", i, addresses(i)), output.ToString())
        Next
    End Sub
    <Fact>
    Public Sub Search_OverCachedLibraryData_MatchesEveryKeywordInTitleWhateverItsCase()
        Dim datasource As New LibraryDataSource()
        With datasource.RawData
            Dim category = .CV_Categories.NewCV_CategoriesRow()
            category.ID = 1
            category.CategoryTitle = "Science"
            .CV_Categories.AddCV_CategoriesRow(category)
            For Each record In {New With {.ID = 10, .Title = "The Solar System"}, New With {.ID = 11, .Title = "Solar Cooking"}}
                Dim row = .CV_Videos.NewCV_VideosRow()
                row.ID = record.ID
                row.CategoryID = 1
                row.ObjectTypeID = FenviNor.ClkPackage.ObjectType.Video
                row.VideoTitle = record.Title
                .CV_Videos.AddCV_VideosRow(row)
            Next
        End With

        Dim result As New DataSet()
        Data.LibraryDataSourceSearch.AddSearchResultTable(datasource, result, "Videos", Search.CvLibraryContentSearcher.GetSearchKeywordList("SOLAR system"),
                                                          FenviNor.ClkPackage.ObjectType.Video, Search.CvLibraryContentSearcher.GetSearchFieldList(Search.CvSearchFields.Title))

        Assert.Equal({10}, result.Tables("Videos").Rows.Cast(Of DataRow)().Select(Function(r) CInt(r("ID"))).ToArray())
    End Sub

    <Fact>
    Public Sub UnhandledException_WithAnInnerExceptionNeverThrown_IsWrittenToTheLog()
        Dim log As String = IO.Path.GetTempFileName()
        Dim logPath = GetType(Service1).GetField("UnhandledExceptionLogFilePath", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim saved As Object = logPath.GetValue(Nothing)
        logPath.SetValue(Nothing, log)
        Try
            Dim thrown As Exception = Nothing
            Try
                Throw New InvalidOperationException("outer", New TimeoutException("inner never thrown"))
            Catch ex As InvalidOperationException
                thrown = ex
            End Try
            GetType(Service1).GetMethod("AppDomainUnhandledException", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).Invoke(Nothing, {Nothing, New UnhandledExceptionEventArgs(thrown, False)})
            Assert.Contains("message : inner never thrown", IO.File.ReadAllText(log))
        Finally
            logPath.SetValue(Nothing, saved)
            IO.File.Delete(log)
        End Try
    End Sub

    <Fact>
    Public Sub Update_ClientWithTheNewerMinorVersionTen_IsToldItIsUpToDate()
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), "BrireRenTests_" & Guid.NewGuid().ToString("N")) & "/"
        Dim update As String = GetType(Object).Assembly.Location ' stands in for the player; its file version is 4.6 here
        IO.Directory.CreateDirectory(dir & "Updates")
        IO.File.Copy(update, dir & "Updates/ElvaRia.exe")
        Dim saved As String = LibraryInfo.BinaryDirPath
        LibraryInfo.BinaryDirPath = dir
        Dim state = StartServer()
        Try
            Assert.Equal("0", Decrypt(Ask(state, "Update|" & FileVersionInfo.GetVersionInfo(update).FileMajorPart & ".10")))
        Finally
            StopServer(state)
            LibraryInfo.BinaryDirPath = saved
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

End Class
