Imports System.IO
Imports System.Configuration
Imports System.Data.OleDb
Imports System.Net.Sockets
Imports System.Net
Imports System.Threading
Imports System.Text
Imports ElvaRia.Data.Local
Imports FenviNor
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Library.Components.Host
Imports ElvaRia.Library.DownloadService.Host
Imports ElvaRia.Library.Components
Imports System.ComponentModel.Design
Imports BrireRen.Data


''' <summary>
''' Runs a TCP request server on one IPv4 address of this host. StartListening binds the listener
''' and queues a thread-pool worker to block in Accept, then queues the next worker once that one
''' has a connection. ProcessRequest reads a single request from each accepted socket and answers
''' it, after which the socket is closed. A request goes to an optional IRequestSocketHandler, to
''' the script engine if it is HTTP text, or is split on '|' into a numbered command handled by one
''' method, which replies through SendDataSet, SendPlainData or short ASCII values.
''' InitializeServices must run first, because every service lookup goes through its container.
''' </summary>
Class SyncServer
    Implements IDisposable, IServiceProvider
    ''' <summary>
    ''' Guards Dispose so the service container is released once; any later call finds this flag set
    ''' and does nothing.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Built by InitializeServices around a parent provider. Until that runs, and again after
    ''' Dispose, every GetService lookup returns Nothing.
    ''' </summary>
    Private services As ServiceContainer

    ''' <summary>
    ''' Equals Int32.MaxValue. It is the upper bound accepted for the registry chunk size and the
    ''' read cap in GetDataSetDataInByte.
    ''' </summary>
    Private Const MAX_SEND_BUFFER_SIZE As Integer = 2147483647
    ''' <summary>
    ''' Smallest chunk size SendPlainData will use. The constructor also falls back to it when the
    ''' registry value is too small.
    ''' </summary>
    Private Const MIN_SEND_BUFFER_SIZE As Integer = 65536

    ''' <summary>
    ''' Chunk size for every raw send done by SendPlainData (files, SSO and online-link XML). It is
    ''' fixed once in the constructor.
    ''' </summary>
    Private plainDataBufferSize As Integer
    Private timeList As New List(Of Long)
    ''' <summary>
    ''' Shared, so one lock covers all SyncServer instances in the process while
    ''' ProcessLessonDetails picks a free newlessonN.xml number and writes that file.
    ''' </summary>
    Private Shared ReadOnly newLessonFileLock As New Object

    ''' <summary>
    ''' Dispose unmanaged resources. Public method.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Dispose unmanaged resources
        Dispose(True)

        ' Dispose(True) has already released the container, so a finalizer would have nothing left
        ' to do.
        System.GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Dispose unmanaged resources.
    ''' </summary>
    ''' <param name="disposing"></param>
    ''' <remarks></remarks>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' A second Dispose call skips everything, because the flag was set by the first.
        If Not Me.disposed Then
            ' Release object references of the managed code.
            Try
                ' Errors while disposing the container are swallowed, so the instance is still
                ' marked disposed below.
                If services IsNot Nothing Then
                    services.Dispose()
                End If
                ' With the field cleared, GetService returns Nothing from now on, and so do the
                ' displayer and echo lookups in the other methods.
                services = Nothing
            Catch ex As Exception
                ' ignorable
            End Try

            Me.disposed = True
        End If
    End Sub

    ''' <summary>
    ''' Get the specified service of the custom services list. 
    ''' </summary>
    ''' <param name="serviceType"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
        ' ServiceContainer first checks the services added to it, then asks the parent provider
        ' given to InitializeServices.
        If services IsNot Nothing Then
            Return services.GetService(serviceType)
        Else
            ' Reached before InitializeServices has run or after Dispose.
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Set by the host. When it is Nothing, command 41 replies "-1" instead of a health status.
    ''' </summary>
    Public Property LibraryServiceHealthManager As LibraryServiceHealthCheckManager
    Private Const LIBRARY_REG_KEY As String = "Software\\ElvaRia\\ElvaRia Library"


    ''' <summary>
    ''' Initializes a new instance of the SyncServer class.
    ''' </summary>
    ''' <remarks></remarks>
    Shared Sub New()
        ' A shared constructor runs once per process, before the first instance is built. The pool
        ' settings are process-wide, so they also affect every other thread-pool user. Raising the
        ' minimum lets the acceptor and request work items get threads without the pool's gradual
        ' thread injection.
        ThreadPool.SetMinThreads(150, 150)
        ' Caps the worker and completion-port threads of the pool for the whole process.
        ThreadPool.SetMaxThreads(200, 200)
    End Sub

    Public Sub New()
        ' Chunk size for raw sends, read from the registry through RegistryUtil.
        plainDataBufferSize = RegistryUtil.GetSendBufferSize()

        ' Any value below 65536 (4096, 0 or a negative number) is replaced by 65536, the floor.
        If plainDataBufferSize < MIN_SEND_BUFFER_SIZE OrElse plainDataBufferSize > MAX_SEND_BUFFER_SIZE Then
            plainDataBufferSize = MIN_SEND_BUFFER_SIZE
        End If
    End Sub


    ''' <summary>
    ''' Listen to incoming connections using specified network connection parameters.
    ''' </summary>
    ''' <param name="serverState">The network connection parameters.</param>
    ''' <remarks></remarks>
    Public Sub StartListening(ByVal serverState As SyncServerState)
        ' Acquire access to the file
        If ThreadSafeAccessor.AcquireAccess(serverState.AccessToken, 10000) = False Then
            ' AcquireAccess waits up to 10000 ms. On failure nothing runs, and ReturnAccess is not
            ' called, because the Try that holds it begins below.
            Return
        End If

        ' Status text for the host goes to the IDisplayer service found through the container set
        ' up by InitializeServices.
        Dim displayer As IDisplayer = Me.GetService(Of IDisplayer)()

        Try
            ' Running, Starting and Stopping each leave with a message. Stopped, or a status not
            ' listed here, falls through and starts the server.
            If (serverState.Status = SyncServerState.ServerStatus.Running) Then
                displayer.Message = "Server is running."
                Return
            ElseIf (serverState.Status = SyncServerState.ServerStatus.Starting) Then
                displayer.Message = "Server is stating"
                Return
            ElseIf (serverState.Status = SyncServerState.ServerStatus.Stopped) Then
            ElseIf (serverState.Status = SyncServerState.ServerStatus.Stopping) Then
                displayer.Message = "Server is stopping. It is unable to start listening."
                Return
            End If

            ' Starting covers the creation of the endpoint, the listener and the echo
            ' registration. Running is set only after all three have succeeded.
            serverState.Status = SyncServerState.ServerStatus.Starting

            ServerLog.Log("ElvaRia Publisher Service has started listening for incoming requests.")

            ' Order matters: the endpoint has to exist before CreateLocalListener binds to it and
            ' before RegisterEchoRequest passes it to the echo service.
            CreateLocalEndPoint(serverState)
            ServerLog.Log(String.Format("ElvaRia Publisher Service is currently listening on NIC #{0} - {1}", serverState.NicIndex, serverState.Address.ToString()))

            ' create local listener
            CreateLocalListener(serverState)

            ' The Guid stored by this registration is what UnregisterEchoRequest uses in the
            ' Finally below.
            RegisterEchoRequest(serverState)

            ' Status changes to Running only here, after the listener socket is bound and
            ' listening.
            ServerLog.Log("Waiting for requests ...")
            serverState.Status = SyncServerState.ServerStatus.Running
            ' Each pass queues one acceptor work item, then blocks on ListenerSignaller until
            ' AcceptConnection sets it, either just after Accept returns a socket or in its
            ' Finally after a failed Accept. A new acceptor therefore starts only when the
            ' previous one has stopped waiting in Accept, while earlier acceptors go on serving
            ' their requests.
            While True
                ' Stopping is checked only after a wake-up, so a stop request takes effect the
                ' next time the signaller is set.
                If (serverState.Status = SyncServerState.ServerStatus.Stopping) Then
                    displayer.Message = "Server is stopping. Stop waiting for new request."
                    Exit While
                End If

                Try
                    ' The listening thread's culture and AboveNormal priority are handed to the
                    ' pool thread, which AcceptConnectionWithParameter applies before accepting.
                    Dim connPara As ConnectionParameters = New ConnectionParameters() With {.State = serverState, .ThreadCulture = Thread.CurrentThread.CurrentCulture, .ThreadPriority = ThreadPriority.AboveNormal}
                    Dim delegateAccept As WaitCallback = New WaitCallback(AddressOf AcceptConnectionWithParameter)
                    ThreadPool.QueueUserWorkItem(delegateAccept, connPara)
                    ' Blocks the listening thread. Without a Set from AcceptConnection the loop
                    ' never comes back to the Stopping check.
                    serverState.ListenerSignaller.WaitOne()
                Catch ex As Exception
                    ' An error in one pass is shown and the loop carries on with the next pass
                    ' instead of shutting the server down.
                    displayer.Message = String.Format("Error occurred in wait for request cycle. {0}", ex.ToString())
                End Try
            End While
        Catch ex As Exception
            ' Exceptions from CreateLocalEndPoint and CreateLocalListener land here. The Finally
            ' then tears everything down.
            Dim msg As String = String.Format("Error occurred while listening to incoming request. {0}", ex.Message)
            ServerLog.Log(msg)
            displayer.Message = msg
        Finally
            Try
                ' Tear-down order: unregister the echo request, close the listener (a worker still
                ' blocked in Accept then gets an exception), mark the state Stopped, and hand back
                ' the access token last.
                UnregisterEchoRequest(serverState)
            Catch
                ' ignorable
            End Try

            ' close the listener socket.
            CloseSocket(serverState.Listener)

            ' Set before ReturnAccess, so the next caller that acquires the token finds Stopped
            ' and is allowed to start.
            serverState.Status = SyncServerState.ServerStatus.Stopped

            ' Release the file handle
            ThreadSafeAccessor.ReturnAccess(serverState.AccessToken)
        End Try
    End Sub

    Private Sub AcceptConnectionWithParameter(ByVal connPara As ConnectionParameters)
        ' Pool threads are reused, so the culture and priority set here stay on this thread for
        ' later work items as well.
        Dim currentThread As Thread = Thread.CurrentThread
        currentThread.CurrentCulture = connPara.ThreadCulture
        currentThread.Priority = connPara.ThreadPriority

        Dim state As SyncServerState = connPara.State
        ' The work item has no result. Everything, including error logging, happens inside
        ' AcceptConnection.
        AcceptConnection(state)
    End Sub

    Private Sub AcceptConnection(ByVal serverState As SyncServerState)
        ' Fetched once per connection. It is Nothing when the container has no IDisplayer.
        Dim displayer As IDisplayer = Me.GetService(Of IDisplayer)()

        Dim listener As Socket = serverState.Listener
        Dim handler As Socket = Nothing

        Try
            'Set the event so that the system can process more accept.
            handler = listener.Accept()
            ' Set straight after Accept, so the listening loop can queue the next acceptor while
            ' this thread handles the request; a slow request does not hold up new connections.
            serverState.ListenerSignaller.Set()

            ' Runs on this pool thread. The handler socket is closed in the Finally once this
            ' returns, so every reply must be sent before ProcessRequest returns.
            ProcessRequest(handler)
        Catch ex As Threading.ThreadAbortException
            ' ignorable
        Catch ex As Exception
            ServerLog.Log("AcceptConnection error: " & ex.Message)
            ServerLog.Log("AcceptConnection error: " & ex.StackTrace)
        Finally
            ' When Accept itself failed while the server is Running, the listening loop is still
            ' waiting; setting the signaller here lets it queue a replacement acceptor. While
            ' stopping, no Set happens, so the loop is not woken again here.
            If handler Is Nothing AndAlso serverState.Status = SyncServerState.ServerStatus.Running Then
                serverState.ListenerSignaller?.Set()
            End If
            ' CloseSocket accepts Nothing, so a failed Accept needs no separate check.
            CloseSocket(handler)
        End Try
    End Sub

    Private Sub ProcessRequest(ByVal socket As Socket)
        ' 1024 * 100 + 1 = 102401 bytes. Only one Receive is made, so a request is seen only as
        ' far as the bytes that call returns.
        Dim dataBufferSize As Integer = 1024 * 100 + 1
        Dim byteData(dataBufferSize - 1) As Byte
        Dim intReceivedBytes As Integer

        Try
            Try
                ' Blocks until the client sends data or closes. A result of 0 means the peer
                ' closed, and the request is skipped.
                intReceivedBytes = socket.Receive(byteData)
            Catch receiveException As Exception
                ServerLog.Log("ERROR on receiving a client request: " + receiveException.Message)
                Return
            End Try

            ' With no bytes received nothing is sent back, and AcceptConnection closes the socket.
            If intReceivedBytes > 0 Then
                ' The whole request is treated as UTF-8 text. For commands it is pipe-delimited;
                ' for the HTTP branches it is the raw request header.
                Dim strHeader As String = System.Text.Encoding.UTF8.GetString(byteData, 0, intReceivedBytes)

                ' A registered IRequestSocketHandler gets the first chance. If it accepts the
                ' request, none of the built-in handling below runs.
                Dim requestHandler As IRequestSocketHandler = Me.GetService(Of IRequestSocketHandler)()

                If requestHandler IsNot Nothing Then
                    Dim state As RequestSocketState = HttpWebRequestUtil.GetState(socket, strHeader)

                    ' CanHandle decides from the state built from this socket and header.
                    ' Returning False hands the request on to the built-in branches.
                    If requestHandler.CanHandle(state) Then
                        requestHandler.Handle(state)
                        Exit Sub
                    End If
                End If

                ' GET requests are not written to ServerLog; everything else is, with
                ' password-bearing commands masked by GetLoggableHeader.
                If strHeader.TrimStart(" "c).StartsWith("GET") = False Then
                    ServerLog.Log(GetLoggableHeader(strHeader))
                End If

                ' Order of tests: POST and GET prefixes go to the script engine even though they
                ' contain "HTTP/1.". Only other requests that start with "OPTIONS /" or contain
                ' "HTTP/1." get a 404.
                If strHeader.TrimStart(" "c).StartsWith("POST") Then
                    CacheScriptEngine.SendBinaryHTTPResponse(socket, strHeader)
                ElseIf strHeader.TrimStart(" "c).StartsWith("GET") Then
                    CacheScriptEngine.SendBinaryHTTPResponse(socket, strHeader)
                ElseIf strHeader.TrimStart(" "c).StartsWith("OPTIONS /") OrElse strHeader.IndexOf("HTTP/1.") > -1 Then
                    CacheScriptEngine.SendHTTP404(socket, strHeader)
                Else
                    Dim arrData() As String = strHeader.Split("|"c)
                    Dim command As String = arrData(0)

                    ' Date is written as day/month/year without zero padding, followed by the
                    ' short local time.
                    RequestLog.DetailedLog(String.Format("{0}|{1}/{2}/{3}|{4}", GetLoggableHeader(strHeader).Replace(vbNewLine, " "), Date.Today.Day, Date.Today.Month, Date.Today.Year, Date.Now.ToShortTimeString()))

                    ' Console echo happens only in an interactive session, not when the process
                    ' runs as a service.
                    If Environment.UserInteractive Then
                        Console.WriteLine("Read {0} bytes from socket. {1} Data : {2}", strHeader.Length, vbCr, GetLoggableHeader(strHeader))
                        Console.WriteLine("Sending instruction {0} with Thread: {1}", command, Thread.CurrentThread.Name)
                    End If

                    ' Command text is matched exactly, and an unknown command gets no reply. The
                    ' handlers' return values are ignored; the socket is closed by
                    ' AcceptConnection once this method returns.
                    Select Case command
                        Case "0"
                            SendAllVidData(socket, arrData)

                        Case "1"
                            SendBinary(socket, arrData)

                        Case "2"
                            SendIndividualVidData(socket, arrData)

                        Case "3"
                            SendResourceFile(socket, arrData)

                        Case "4"
                            SendLessonFile(socket, arrData)

                        Case "5"
                            SendVideoImage(socket, arrData)

                        Case "6"
                            SendLessonDetails(socket, arrData)

                        Case "7"
                            ProcessLessonDetails(socket, arrData)

                        Case "8"
                            RemoveLesson(socket, arrData)

                        Case "9"
                            RestartLesson(socket, arrData)

                        Case "10"
                            ValidatePassword(socket, arrData)

                        Case "11"
                            ProcessSearchRequest(socket, arrData)

                        Case "12"
                            SendLessonUserRoles(socket, arrData)

                        Case "13"
                            SendRegistrationInformation(socket, arrData)

                        Case "14"
                            AuthenticateStaffPassword(socket, arrData)

                        Case "15"
                            ValidateVideoPassword(socket, arrData)

                        Case "16"
                            ProcessAdvancedSearchRequest(socket, arrData)

                        Case "17"
                            MoveLesson(socket, arrData)

                        Case "18"
                            SendDatabasePath(socket, arrData)

                        Case "19"
                            SendDataPath(socket, arrData)

                        Case "20"
                            SendAvailableDiskSpace(socket, arrData)

                        Case "21"
                            SendLibraryServerLicenceKey(socket, arrData)

                        Case "22"
                            SendIndividualAudioData(socket, arrData)

                        Case "23"
                            SendIndividualImageCollectionData(socket, arrData)

                        Case "24"
                            SendIndividualLearningObjectData(socket, arrData)

                        Case "25"
                            SendAudioChapterBinary(socket, arrData)

                        Case "26"
                            SendImageBinary(socket, arrData)

                        Case "27"
                            SendLearningObjectBinary(socket, arrData)

                        Case "28"
                            RequestSupportAudio(socket, arrData)

                        Case "29"
                            RequestSupportImageCollections(socket, arrData)

                        Case "30"
                            RequestSupportLearningObjects(socket, arrData)

                        Case "31"
                            SendWebStartURL(socket, arrData)

                        Case "32"
                            SendIndividualPodcastData(socket, arrData)

                        Case "33"
                            RequestSupportPodcasts(socket, arrData)

                        Case "34"
                            IsLDAPEnabled(socket, arrData)

                        Case "35"
                            SendVideoSubtitle(socket, arrData)

                        Case "36"
                            SendUsageReport(socket, arrData)

                        Case "37"
                            SendLocalCacheDataPath(socket, arrData)

                        Case "38"
                            SendSsoUrl(socket, arrData)
                        Case "39"
                            SendOnlineLink(socket, arrData)

                        Case "40"
                            RequestBinaryDataRemovalFlag(socket, arrData)
                        Case "41"
                            SendServiceHealthStatus(socket, arrData)
                        Case "42"
                            SendLocalCacheEnableStatus(socket, arrData)

                        ' 5000 and 5001 send profile data without passing it through Encrypt,
                        ' unlike most numbered replies.
                        Case "5000"
                            SendProfileFile(socket, arrData)
                        Case "5001"
                            SendCurrentProfileName(socket)

                        ' These word commands compare the client's major.minor version with the
                        ' update file on disk and reply either "0" or the file itself.
                        Case "Update"
                            SendPlayerUpdate(socket, arrData)

                        Case "UpdateLibrary"
                            SendLibraryUpdate(socket, arrData)

                        Case "Version"
                            SendVersionNumber(socket, arrData)
                    End Select
                End If
            End If
        Catch ex As Exception
            ' Catches whatever a handler did not catch itself, such as an index error from a
            ' request with too few fields, so the worker thread ends normally.
            ServerLog.Log(ex, "Error occurs while processing the request")
        End Try
    End Sub

    ''' <summary>
    ''' Get the request text for logging, with the arguments of password requests hidden.
    ''' </summary>
    ''' <param name="header">The request text.</param>
    ''' <returns>The text to log.</returns>
    ''' <remarks></remarks>
    Private Function GetLoggableHeader(ByVal header As String) As String
        ' With no pipe in the header, Split returns the whole header as the command.
        Dim command As String = header.Split("|"c)(0)
        ' Commands 7, 10, 14 and 15 carry passwords or lesson details, so only the command is
        ' kept: "10|42|secret" logs as "10|***". Other headers are logged as they are.
        If command = "7" OrElse command = "10" OrElse command = "14" OrElse command = "15" Then
            Return command & "|***"
        End If

        Return header
    End Function

    ''' <summary>
    ''' Get a SQL filter given a list of values
    ''' </summary>
    ''' <param name="variable">String containing the variable name to compared with the list of values</param>
    ''' <param name="values">ArrayList of values to loop through</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetSQLFilter(ByVal variable As String, ByVal values As ArrayList) As String
        Dim filter As String
        Dim item As Object

        ' An empty list gives an empty string, so the caller can append the result with no WHERE
        ' clause.
        If values.Count < 1 Then
            Return ""
        Else
            filter = ""
            ' Each value is appended straight after the variable, so the variable must carry its
            ' own operator. Variable "ID=" with values 3 and 5 gives " AND ID=3 AND ID=5".
            For Each item In values
                filter = filter & " AND " & variable & item
            Next
            If filter.Length > 0 Then
                ' Substring(5) drops the leading " AND ", so the example becomes "WHERE ID=3 AND
                ' ID=5".
                filter = "WHERE " & filter.Substring(5, filter.Length - 5)
            End If
        End If

        Return filter
    End Function

    Private Sub CreateLocalEndPoint(ByVal serverState As SyncServerState)
        ' NicIndex is a position in the IPv4 list from GetInterNetworkAddressList, which keeps the
        ' order of the DNS result.
        Dim nicIndex As Integer = serverState.NicIndex
        Dim addressList As List(Of IPAddress) = GetInterNetworkAddressList()
        ' With two addresses, indexes 0 and 1 work and 2 throws here. A negative index is not
        ' caught by this test and fails in the list indexer instead.
        If nicIndex >= addressList.Count Then
            Throw New IndexOutOfRangeException(String.Format("NIC index is our of the IP address range. NIC #{0}", nicIndex))
        End If

        ' The chosen address is stored on the state so StartListening can log which NIC it listens
        ' on.
        Dim selectedAddress As IPAddress = addressList(nicIndex)
        serverState.Address = selectedAddress

        ' The port is the fixed library service port. Only the address varies with NicIndex.
        Dim localEndPoint As New IPEndPoint(selectedAddress, CvWebConstants.LIBRARY_SERVER_SERVICE_PORT)
        serverState.EndPoint = localEndPoint
    End Sub

    Private Sub CreateLocalListener(ByVal serverState As SyncServerState)
        Dim listener As Socket = Nothing

        Dim displayer As IDisplayer = Me.GetService(Of IDisplayer)()

        Dim localEndPoint As EndPoint = serverState.EndPoint
        ' Used as the backlog for Listen: the number of pending connections the operating system
        ' queues before Accept picks them up.
        Dim MaxActiveListeners As Integer = serverState.MaxActiveListeners

        Try
            listener = New Socket(AddressFamily.InterNetwork, SocketType.Stream, ProtocolType.Tcp)
            listener.Bind(localEndPoint)
            ' Listen must follow Bind. The socket goes into the state only after both succeed.
            listener.Listen(MaxActiveListeners)

            serverState.Listener = listener

        Catch ex As Exception
            ' Setting Stopping and then rethrowing lets StartListening's Catch log the error. Its
            ' Finally then marks the state Stopped.
            serverState.Status = SyncServerState.ServerStatus.Stopping
            ServerLog.Log("ElvaRia Publisher Service was unable to create a network socket. Error: -1280")

            displayer.Message = String.Format("ElvaRia Publisher Service was unable to create a network socket. Error: -1280 {0}", ex.Message)

            ' Closes a socket that was created but failed to bind or listen, so it does not stay
            ' open.
            CloseSocket(listener)

            Throw
        End Try
    End Sub

    Private Function SendAllVidData(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Dim destDsLib As New DataSet

        ' Get the library data source
        Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()
        ' In this method the data-source check comes before the cache lookup, so without a data
        ' source nothing is sent, not even cached data, and -1 is returned.
        If datasource Is Nothing Then
            Return -1
        End If

        ' Field 0 is reused as the cache key. Field 1 is required, so a request with fewer than
        ' two fields throws here and is logged by ProcessRequest.
        Dim cmd As Integer = CInt(instruction(0))
        Dim itemId As String = instruction(1)
        ' Field 2 gives the user name, reduced by GetUsernameNormal. It stays Nothing when the
        ' request has fewer than three fields.
        Dim username As String = GetUsernameNormal(instruction)

        Dim requirePermission As Nullable(Of Boolean) = Me.PermissionRequired(username)

        ' A cache hit sends the stored bytes and skips building the data set and saving it again.
        If SendCachedXmlData(handler, cmd, itemId, username, requirePermission) Then
            Return 0
        End If


        ' SchoolName has to be present before FilterRecordByLDAP runs, because that method
        ' rewrites the first row of this table.
        AddSchoolInfoTable(destDsLib)

        AddProxyInfoTable(destDsLib)

        AddWebStartPlusTable(destDsLib)

        ' Order of tables in the XML follows these calls. Audio, ImageCollections, LearningObjects
        ' and PodcastChannels are added only when the option reader enables them.
        AddCategoryTable(destDsLib, datasource)
        AddSeriesTable(destDsLib, datasource)
        AddTagTable(destDsLib, datasource)
        AddTagMapTable(destDsLib, datasource)
        AddVideoTable(destDsLib, datasource)
        AddAudioTable(destDsLib, datasource)
        AddImageCollectionTable(destDsLib, datasource)
        AddLearningObjectTable(destDsLib, datasource)
        AddPodcastTable(destDsLib, datasource)

        ' Filtering happens before the set is sent and cached, so the cache holds the filtered
        ' form.
        Me.FilterRecordByLDAP(destDsLib, username, requirePermission)

        ' Added after filtering, so the details table is kept even when FilterRecordByLDAP removes
        ' the record tables.
        AddVideoAdditionalDetails(destDsLib, datasource)

        ' SendDataSet logs its own failures instead of throwing, so the set is cached below even
        ' if the send failed.
        SendDataSet(handler, destDsLib)

        ' The cache key is the command, the item id and the permission value derived from
        ' requirePermission.
        SaveCachedXmlData(destDsLib, cmd, itemId, username, requirePermission)

        Console.WriteLine("All data sent.")
        Return 0
    End Function

    Private Sub AddVideoAdditionalDetails(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection)
        ' Any failure leaves the data set without the details table. The caller still sends what
        ' it has.
        Try
            Using videoDetailsAdapter As New CvVideoDetailsAdapter(dbConn)
                videoDetailsAdapter.Fill(destDsLib)
            End Using
        Catch ex As Exception
            ' ignorable
        End Try
    End Sub

    Private Sub AddVideoAdditionalDetails(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource)
        ' Same as the OleDbConnection overload above, but the adapter is built from the library
        ' data source.
        Try
            Using videoDetailsAdapter As New CvVideoDetailsAdapter(datasource)
                videoDetailsAdapter.Fill(destDsLib)
            End Using
        Catch ex As Exception
            ' ignorable
        End Try
    End Sub

    Private Function GetUsernameNormal(ByVal instruction() As String) As String
        Try
            ' The user is in field 2, so fewer than three fields means there is no user and
            ' Nothing is returned.
            If instruction Is Nothing OrElse instruction.Length < 3 Then
                Return Nothing
            End If

            Dim normalizedUsername As String = instruction(2).Split("@"c)(0).ToString()
            ' With three or more backslash parts the second one is returned: "a\b\c" gives "b".
            If normalizedUsername.Split("\"c).Length > 1 Then
                Return normalizedUsername.Split("\"c)(1)
            Else
                Return normalizedUsername
            End If
        Catch ex As Exception
            ' Any parsing error is written to the console, and the request is treated as having no
            ' user.
            Console.WriteLine(ex.ToString())
            Return Nothing
        End Try
    End Function

    Private Function GetUsernameFromSearchString(ByVal instruction() As String) As String
        Try
            ' Search requests put the keyword in field 2, so the user moves to field 3 and at
            ' least four fields are needed.
            If instruction Is Nothing OrElse instruction.Length < 4 Then
                Return Nothing
            End If

            Dim normalizedUsername As String = instruction(3).Split("@"c)(0).ToString()
            If normalizedUsername.Split("\"c).Length > 1 Then
                Return normalizedUsername.Split("\"c)(1)
            Else
                Return normalizedUsername
            End If
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            Return Nothing
        End Try
    End Function

    Private Function GetDomain(ByVal instruction() As String) As String
        Dim normalizedUsername As String = instruction(2).Split("@"c)(0).ToString()
        If normalizedUsername.Split("\"c).Length > 1 Then
            Return normalizedUsername.Split("\"c)(0)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Unlike SendAllVidData, the cache is checked before the data source, so a cached lesson list
    ''' is served even when no data source is available.
    ''' </summary>
    Private Function SendLessonFile(ByVal handler As Socket, ByVal instruction() As String) As Integer
        ' Get the lesson
        Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()

        Dim cmd As Integer = CInt(instruction(0))
        Dim itemId As String = instruction(1)
        Dim username As String = GetUsernameNormal(instruction)

        Dim requirePermission As Nullable(Of Boolean) = Me.PermissionRequired(username)

        If SendCachedXmlData(handler, cmd, itemId, username, requirePermission) Then
            Return 0
        End If

        ' On a cache miss without a data source, the error is logged and nothing is sent, though 0
        ' is still returned.
        If datasource Is Nothing Then
            ServerLog.Log("ERROR while attempting to open a database connection.")
            Return 0
        End If

        Dim destDsLib As New DataSet

        ' The categories table comes before the lessons table in the XML sent to the client.
        AddLessonCategoryTable(destDsLib, datasource)
        AddLessonTable(destDsLib, datasource)

        SendDataSet(handler, destDsLib)

        SaveCachedXmlData(destDsLib, cmd, itemId, username, requirePermission)

        Return 0
    End Function

    ''' <summary>
    ''' Serves a file named "&lt;id&gt;.&lt;extension&gt;" in field 1 from the Files folder under
    ''' the binary directory. When it is absent and the extension is mp4, the copy in the local
    ''' cache is found by chapter checksum instead.
    ''' </summary>
    Private Sub SendBinary(ByVal handler As Socket, ByVal instruction() As String)
        Dim fileName As String = Nothing
        Dim chapter As ClkPackage.Chapter = Nothing

        Try
            Dim requestedFilePath = instruction(1)

            Dim username = GetUsernameNormal(instruction)
            Dim requirePermission As Nullable(Of Boolean) = Me.PermissionRequired(username)

            ' No permission value means nothing is sent; the connection just closes.
            If Not requirePermission.HasValue Then
                Return
            End If

            ' When permission is required, the chapter id (the number before the first dot) must
            ' resolve to a chapter, or nothing is sent.
            If requirePermission Then
                Dim chapterId As Integer = CInt(requestedFilePath.Split("."c)(0))
                chapter = GetChapter(chapterId)

                If chapter Is Nothing Then
                    Return
                End If
            End If

            ' The parts are joined without a separator, so BinaryDirPath is expected to end with a
            ' backslash.
            fileName = String.Format("{0}{1}{2}", LibraryInfo.BinaryDirPath, "Files\", requestedFilePath)
            ' Containment is checked before any existence test, so a name that resolves outside
            ' Files gets no reply and no lookup.
            If Not IsPathInsideFolder(String.Format("{0}{1}", LibraryInfo.BinaryDirPath, "Files\"), fileName) Then
                Return
            End If
            ' Only when the file is missing from Files is the chapter cache consulted.
            If Not File.Exists(fileName) Then
                ' "12.mp4" splits into {"12", "mp4"} and gives id 12. A name without a dot fails
                ' at pathParts(1), and the Catch logs it.
                Dim pathParts() As String = requestedFilePath.Split("."c)
                Dim id As Integer = CInt(pathParts(0))

                ' The extension test ignores case, so "12.MP4" also takes the cache route. Any
                ' other extension is logged and gets no reply.
                If String.Compare(pathParts(1), "mp4", True) = 0 Then
                    ' A chapter already loaded by the permission check is reused here instead of
                    ' being looked up again.
                    If chapter Is Nothing Then
                        chapter = GetChapter(id)

                        If chapter IsNot Nothing Then
                            ' The cached file is located from the chapter checksum, not from the
                            ' requested name.
                            fileName = GetChapterCachedFilePath(chapter.Checksum)

                            If String.IsNullOrEmpty(fileName) Then
                                ServerLog.Log(String.Format("The requested file ({0}) could not be located in local cache.", requestedFilePath))
                                Return
                            End If
                        End If
                    End If
                Else
                    ServerLog.Log(String.Format("The requested file ({0}) is a non-MP4 file and could not be located in local cache.", requestedFilePath))
                    Return
                End If
            End If
            ' If the chapter lookup returned Nothing, fileName still names the missing Files path.
            ' SendFileData then fails to open it and logs the error, so nothing is sent.
            SendFileData(handler, fileName)
        Catch ex As Exception
            ServerLog.Log(String.Format("SendBinary error: {0}", ex.ToString()))
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is no data source or the lookup throws; the error is logged, not
    ''' passed on.
    ''' </summary>
    Private Function GetChapter(chapterId As Integer) As ClkPackage.Chapter
        Dim chapter As ClkPackage.Chapter = Nothing
        Dim datasource As LibraryDataSource = Nothing

        Try
            datasource = CvLibraryData.GetLibraryDataSource()

            If datasource IsNot Nothing Then
                chapter = LibraryDataSourceGetData.GetVideoChapter(Of ClkPackage.Chapter)(datasource, chapterId)
            End If
        Catch ex As Exception
            ServerLog.Log(String.Format("Failed to get chapter details: {0}", ex.ToString()))
        End Try

        Return chapter
    End Function

    Private Function GetChapterCachedFilePath(chapterChecksum As String) As String
        Dim foundFilePath As String = Nothing

        ' Walks the DataLocations values as Enum.GetValues returns them, sorted by value, skipping
        ' 0. The first location whose file exists wins, and Nothing is returned when none does.
        For Each location As Integer In [Enum].GetValues(GetType(DataLocations))
            If location = 0 Then
                Continue For
            End If

            Dim locationFilePath As String = Nothing
            ' The local cache folder takes priority when it is configured. Otherwise the same
            ' search runs under the binary directory.
            If String.IsNullOrEmpty(LibraryInfo.LocalCacheDirPath) Then
                locationFilePath = ElvaRia.Upload.Components.Data.FilePathFinder.GetCachedFilePath(LibraryInfo.BinaryDirPath, chapterChecksum, CType(location, DataLocations))
            Else
                locationFilePath = ElvaRia.Upload.Components.Data.FilePathFinder.GetCachedFilePath(LibraryInfo.LocalCacheDirPath, chapterChecksum, CType(location, DataLocations))
            End If
            ' Existence is checked on every candidate, so a later location is tried only when the
            ' earlier ones have no file.
            If File.Exists(locationFilePath) Then
                foundFilePath = locationFilePath
                Exit For
            End If
        Next

        Return foundFilePath
    End Function

    ''' <summary>
    ''' Serves a file from the Subtitles folder named by field 1. With permission required, its
    ''' leading number must resolve through GetVideoChapter first.
    ''' </summary>
    Private Sub SendVideoSubtitle(ByVal handler As Socket, ByVal instruction() As String)
        Try
            Dim requestFilePath = instruction(1)

            Dim username = GetUsernameNormal(instruction)
            Dim requirePermission As Nullable(Of Boolean) = Me.PermissionRequired(username)

            If Not requirePermission.HasValue Then
                Return
            End If

            ' The check runs only when permission is required. Then both a data source and a
            ' matching chapter are needed before anything is sent.
            If requirePermission Then
                Dim videoId As Integer = CInt(requestFilePath.Split("."c)(0))
                Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()

                If datasource Is Nothing Then
                    Return
                End If

                Dim chapter As ClkPackage.Chapter = LibraryDataSourceGetData.GetVideoChapter(Of ClkPackage.Chapter)(datasource, videoId)
                If chapter Is Nothing Then
                    Return
                End If
            End If

            ' Same layout rule as the other file commands: the folder name is appended directly to
            ' BinaryDirPath.
            Dim fileName = String.Format("{0}{1}{2}", LibraryInfo.BinaryDirPath, "Subtitles\", requestFilePath)
            If Not IsPathInsideFolder(String.Format("{0}{1}", LibraryInfo.BinaryDirPath, "Subtitles\"), fileName) Then
                Return
            End If
            If Not File.Exists(fileName) Then
                Return
            End If

            SendFileData(handler, fileName)
        Catch ex As Exception
            ServerLog.Log("SendBinary error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Takes no request fields. It streams a fixed file from the database folder raw, or sends
    ''' nothing when the file is absent.
    ''' </summary>
    Private Sub SendUsageReport(ByVal handler As Socket, ByVal instruction() As String)
        Try
            Dim fileName = String.Format("{0}{1}", CvLibraryInfo.DatabaseDirPath, "RenvoVelRequests.txt")
            If Not File.Exists(fileName) Then
                Return
            End If

            SendFileData(handler, fileName)
        Catch ex As Exception
            ServerLog.Log("SendBinary error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Serves a file from the Resources folder named by field 1. With permission required, its
    ''' leading number must resolve through GetResourceFile first.
    ''' </summary>
    Private Sub SendResourceFile(ByVal handler As Socket, ByVal instruction() As String)
        Try
            Dim requestFilePath = instruction(1)

            Dim username = GetUsernameNormal(instruction)
            Dim requirePermission As Nullable(Of Boolean) = Me.PermissionRequired(username)

            If Not requirePermission.HasValue Then
                Return
            End If

            If requirePermission Then
                Dim resourceid As Integer = CInt(requestFilePath.Split("."c)(0))
                Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()
                If datasource Is Nothing Then
                    Return
                End If

                Dim resource As ClkPackage.Resource = LibraryDataSourceGetData.GetResourceFile(Of ClkPackage.Resource)(datasource, resourceid)
                If resource Is Nothing Then
                    Return
                End If
            End If

            Dim fileName = String.Format("{0}{1}{2}", LibraryInfo.BinaryDirPath, "Resources\", requestFilePath)
            If Not IsPathInsideFolder(String.Format("{0}{1}", LibraryInfo.BinaryDirPath, "Resources\"), fileName) Then
                Return
            End If
            If Not File.Exists(fileName) Then
                Return
            End If

            SendFileData(handler, fileName)
        Catch ex As Exception
            ServerLog.Log("ERROR while sending a resource file" & ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Replies with the configured server profile as its numeric enum value.
    ''' </summary>
    Private Sub SendCurrentProfileName(ByVal handler As Socket)
        Try
            ' BitConverter gives four bytes in machine byte order, sent without Encrypt. On a
            ' little-endian machine, value 2 goes out as 02 00 00 00.
            Dim binaryData As Byte() = BitConverter.GetBytes(CInt(ElvaRia.Components.ProfileManager.Configuration.ServerProfile))

            handler.Send(binaryData)
        Catch ex As Exception
            ServerLog.Log("ERROR while sending a profile settings " & ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Sends the whole settings file of a profile, without Encrypt or chunking.
    ''' </summary>
    Private Sub SendProfileFile(ByVal handler As Socket, ByVal instruction() As String)
        Dim profileType As ElvaRia.Components.ProfileManager.Profiles

        ' Field 1 may hold a profile name or its number, as Enum.Parse accepts both; an empty
        ' field falls back to the server profile. This code is outside any Try, so a bad name or a
        ' missing field is logged by ProcessRequest.
        If Not String.IsNullOrEmpty(instruction(1)) Then
            profileType = CInt([Enum].Parse(GetType(ElvaRia.Components.ProfileManager.Profiles), instruction(1)))
        Else
            profileType = ElvaRia.Components.ProfileManager.Configuration.ServerProfile
        End If

        Dim baseInstallPath As String = ""

        Try
            ' The install folder is taken from the entry assembly's location. If that fails,
            ' baseInstallPath stays empty and the profile path below becomes relative to the
            ' current directory.
            Dim appAssembly As Uri = New Uri(System.Reflection.Assembly.GetEntryAssembly().CodeBase)
            baseInstallPath = System.IO.Path.GetDirectoryName(appAssembly.LocalPath) & "\"
        Catch ex As Exception
            ServerLog.Log("ERROR while reading registry settings for profile" & ex.Message.ToString())
        End Try

        Try
            Dim fileName As String = Path.Combine(baseInstallPath, "Profiles\" & ElvaRia.Components.ProfileManager.ProfilesExtension.GetFileName(profileType))

            If Not File.Exists(fileName) Then
                Return
            End If

            ' The whole file is loaded into one buffer sized from the stream length, then sent in
            ' one call.
            Dim fileStream As FileStream = New FileStream(fileName, FileMode.Open, FileAccess.Read)
            Dim binaryData As Byte() = Array.CreateInstance(GetType(Byte), fileStream.Length)
            fileStream.Read(binaryData, 0, fileStream.Length)
            fileStream.Close()

            handler.Send(binaryData)
        Catch ex As Exception
            ServerLog.Log("ERROR while sending a profile settings" & ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Sends a record's cover image from the CoverImages folder. The file name comes from the
    ''' record found through the data source, or from a CV_Videos query when there is none.
    ''' </summary>
    Private Function SendVideoImage(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Dim coverImageFilePath As String = Nothing

        Try
            Dim recordID As Integer = CInt(instruction(1))
            Dim conn As OleDbConnection = Nothing

            Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()
            ' Without a data source, a connection is opened only to test it and is closed again.
            ' OleDbDataAdapter.Fill in AddDataTable later opens the closed connection itself.
            If datasource Is Nothing Then
                Dim db As New Database
                conn = db.GetConnection()
                Try
                    conn.Open()
                Catch ex As Exception
                    ' If the database cannot be opened, -1 is returned and nothing is sent.
                    Return -1
                Finally
                    conn.Close()
                End Try
            End If

            ' Same test as above: the OleDb path runs only when no data source was returned.
            If datasource Is Nothing Then
                Dim destDsLib As New DataSet
                AddVideoDetailsTable(destDsLib, conn, recordID)
                ' If the record is missing or the query failed, Tables or Rows(0) throws, and the
                ' Catch below returns -1.
                Dim coverFilename As String = destDsLib.Tables("VideoDetails").Rows(0).Item("CoverImageFile").ToString()

                If String.IsNullOrEmpty(coverFilename) Then
                    Return -1
                Else
                    coverImageFilePath = String.Format("{0}CoverImages\{1}", LibraryInfo.BinaryDirPath, coverFilename)
                End If
            Else
                Dim record As CvdbRecord = LibraryDataSourceGetData.GetRecord(Of CvdbRecord)(datasource, recordID)
                If record IsNot Nothing Then
                    coverImageFilePath = String.Format("{0}CoverImages\{1}", LibraryInfo.BinaryDirPath, record.CoverImageFileName)
                End If
            End If

            If Not String.IsNullOrEmpty(coverImageFilePath) AndAlso File.Exists(coverImageFilePath) Then
                SendFileData(handler, coverImageFilePath)
            End If

            ' Returns 0 even when no file was found to send.
            Return 0
        Catch ex As Exception
            ServerLog.Log("SendVideoImage error: " & ex.Message.ToString())

            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Replies with a record's chapters and resources; item id must be numeric. The cache lookup
    ''' happens before any database access.
    ''' </summary>
    Private Function SendIndividualVidData(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Try
            Dim cmd As Integer = CInt(instruction(0))
            Dim itemId As String = instruction(1)
            Dim username As String = GetUsernameNormal(instruction)

            Dim requirePermission As Nullable(Of Boolean) = Me.PermissionRequired(username)

            ' A cache hit returns before the item id is converted, so a cached reply is served
            ' without the CInt below running.
            If SendCachedXmlData(handler, cmd, itemId, username, requirePermission) Then
                Return 0
            End If


            Dim conn As OleDbConnection = Nothing
            Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()
            Dim recordID As Integer = CInt(itemId)
            Dim interfaceResult As DataSet

            ' Same connection test as SendVideoImage: opened and closed once, then passed closed
            ' to the table helpers, whose Fill reopens it.
            If datasource Is Nothing Then
                Dim db As New Database
                conn = db.GetConnection()
                Try
                    conn.Open()
                Catch ex As Exception
                    ServerLog.Log("ERROR while attempting to open a database connection - " & ex.Message.ToString())
                    Return 0
                Finally
                    conn.Close()
                End Try
            End If

            ' Tables VideoChapters and Resources come from the data source when present, else from
            ' direct queries on the connection.
            interfaceResult = New DataSet
            If datasource Is Nothing Then
                AddVideoChapterTable(interfaceResult, conn, recordID)
            Else
                AddVideoChapterTable(interfaceResult, datasource, recordID)
            End If

            If datasource Is Nothing Then
                AddResourceTable(interfaceResult, conn, recordID)
            Else
                AddResourceTable(interfaceResult, datasource, recordID)
            End If

            ' Sent before saving, so a cache failure never delays or blocks the reply.
            SendDataSet(handler, interfaceResult)
            SaveCachedXmlData(interfaceResult, cmd, itemId, username, requirePermission)
            Return 0
        Catch ex As Exception
            ServerLog.Log("SendIndividualVidData error: " & ex.Message.ToString())

            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Without a data source nothing is sent. Errors are swallowed and the result is False in every
    ''' case.
    ''' </summary>
    Private Function SendLessonDetails(ByVal handler As Socket, ByVal instruction() As String) As Boolean
        Try
            Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()

            If datasource IsNot Nothing Then
                SendLessonDetails_Cache(handler, instruction, datasource)
            End If
        Catch ex As Exception
            ' ignorable
        End Try

        ' The caller ignores this value.
        Return False
    End Function

    ''' <summary>
    ''' Builds the lesson reply: series, tags and tag maps, the lesson's resources and remote
    ''' resources, and per-type chapter and record tables.
    ''' </summary>
    Private Function SendLessonDetails_Cache(ByVal handler As Socket, ByVal instruction() As String, ByVal datasource As LibraryDataSource) As Integer
        Try
            Dim cmd As Integer = CInt(instruction(0))
            Dim itemId As String = instruction(1)
            Dim username As String = GetUsernameNormal(instruction)

            Dim requirePermission As Nullable(Of Boolean) = Me.PermissionRequired(username)

            If SendCachedXmlData(handler, cmd, itemId, username, requirePermission) Then
                Return 0
            End If

            Dim lessonID As Integer = CInt(itemId)

            Dim destDsLib As New DataSet

            ' The series and tag tables are included whole, not limited to the lesson.
            AddSeriesTable(destDsLib, datasource)
            AddTagTable(destDsLib, datasource)
            AddTagMapTable(destDsLib, datasource)
            ' These two tables are named "Resources" and "RemoteResources" and hold only the rows
            ' for this lesson.
            LibraryDataSourceFillTable.AddLessonResourceTable(datasource, destDsLib, "Resources", lessonID)
            LibraryDataSourceFillTable.AddLessonRemoteResourceTable(datasource, destDsLib, "RemoteResources", lessonID)
            ' Each per-type helper swallows its own errors. The non-video ones are also skipped
            ' when the type is turned off, so a reply can lack some tables.
            AddLessonVideoTables(destDsLib, datasource, lessonID)
            AddLessonAudioTables(destDsLib, datasource, lessonID)
            AddLessonPodcastTables(destDsLib, datasource, lessonID)
            AddLessonImageCollectionTables(destDsLib, datasource, lessonID)
            AddLessonLearningObjectTables(destDsLib, datasource, lessonID)

            ' Sent and then cached under the lesson id; any exception while building returns -1
            ' with nothing sent.
            SendDataSet(handler, destDsLib)
            SaveCachedXmlData(destDsLib, cmd, itemId, username, requirePermission)

            Return 0
        Catch ex As Exception
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Saves lesson details sent as XML in fields 1 onwards. It writes them to a numbered file,
    ''' reads that file into a DataSet, creates or updates CV_Lessons and its contents, then
    ''' replaces the remote resource rows. The client gets four encrypted bytes: 01 00 01 00 on
    ''' success, four zeros on any failure.
    ''' </summary>
    Private Sub ProcessLessonDetails(ByVal handler As Socket, ByVal instruction() As String)
        ' Starts at 1 to skip the command in field 0.
        Dim iCount As Integer = 1
        Dim count As Integer = 0
        Dim lessonID As Integer = 0
        Dim categoryID As Integer = 0

        Dim ds As New DataSet
        Dim dtTable As DataTable
        Dim dRow As DataRow
        Dim strQuery As String

        Dim db As Database
        Dim conn As OleDbConnection

        Try
            'Create a new file
            SyncLock newLessonFileLock
                ' Finds the lowest unused number from 0: with newlesson0.xml and newlesson1.xml
                ' present, count becomes 2. The shared lock stops two requests in this process
                ' from claiming the same number.
                While (File.Exists(LibraryInfo.BinaryDirPath & "Files\newlesson" & count & ".xml"))
                    count += 1
                End While

                ' The file is created while the lock is still held, so its existence claims the
                ' number for later requests.
                Using sr As New StreamWriter(LibraryInfo.BinaryDirPath & "Files\newlesson" & count & ".xml")
                    While (iCount < instruction.Length)
                        ' ProcessRequest split the whole request on '|', which also cuts any '|'
                        ' inside the XML. Rejoining fields 1 onwards with '|' restores the text:
                        ' "7|<a>x|y</a>" gives {"7", "<a>x", "y</a>"} and writes "<a>x|y</a>".
                        If iCount > 1 Then
                            sr.Write("|")
                        End If
                        sr.Write(instruction(iCount))
                        iCount += 1
                    End While
                End Using
            End SyncLock
        Catch ex As Exception
            ServerLog.Log("ERROR while writing the lesson details to disk - " & ex.Message.ToString())

            ' Encrypt leaves an all-zero array unchanged, so the failure reply is four zero bytes.
            Dim resultMsg(3) As Byte
            handler.Send(Encrypt(resultMsg))

            Return
        End Try

        'Read the details
        Try
            ' DTDs are rejected and no external resources are resolved while the file is read.
            Dim readerSettings As New Xml.XmlReaderSettings() With {.DtdProcessing = Xml.DtdProcessing.Prohibit, .XmlResolver = Nothing}
            Using reader As Xml.XmlReader = Xml.XmlReader.Create(LibraryInfo.BinaryDirPath & "Files\newlesson" & count & ".xml", readerSettings)
                ' ReadXml infers tables from the element names. LessonDetails is required, while
                ' LessonContents and RemoteResources are optional.
                ds.ReadXml(reader)
            End Using
        Catch ex As Exception
            ServerLog.Log("ERROR while reading the lesson details from disk - " & ex.Message.ToString())

            Dim resultMsg(3) As Byte
            handler.Send(Encrypt(resultMsg))

            Return
        End Try

        ' This is outside any Try here: a file without a LessonDetails row throws, and
        ' ProcessRequest logs it, so no failure reply is sent.
        dtTable = ds.Tables("LessonDetails")
        dRow = dtTable.Rows(0)

        Try
            ' A missing or non-numeric ID leaves lessonID at 0, which makes this an insert below.
            lessonID = dRow("ID")
        Catch ex As Exception
        End Try

        Try
            ' A missing or unconvertible category falls back to 0; the string "0" is converted on
            ' assignment.
            categoryID = dRow("categoryID")
        Catch
            ' The string "0" is converted to the Integer 0 when assigned to categoryID.
            categoryID = "0"
        End Try

        db = New Database
        conn = Nothing

        Try
            conn = db.GetConnection()
            conn.Open()

            ' A positive ID updates that lesson in place; 0 creates a new one.
            If (lessonID > 0) Then
                ' Single quotes in text fields are doubled so they stay inside their SQL literals.
                ' The IP address comes from the connected socket, not from the XML.
                strQuery = "UPDATE CV_Lessons SET Name='" & Replace(dRow("Name").ToString(), "'", "''") & "', Owner='" & Replace(dRow("Owner").ToString(), "'", "''") & "', IPAddress='" & DirectCast(handler.RemoteEndPoint, IPEndPoint).Address.ToString() & "', Message='" & Replace(dRow("Message").ToString(), "'", "''") & "', categoryID=" & categoryID & " WHERE LessonID = " & lessonID & ";"
            Else
                ' DateCreated is written as day/month/year text without zero padding, from the
                ' server's clock.
                strQuery = "INSERT INTO CV_Lessons (Name, Owner, DateCreated, IPAddress, Message, [Password], categoryID) VALUES ('" & Replace(dRow("Name").ToString(), "'", "''") & "','" & Replace(dRow("Owner").ToString(), "'", "''") & "','" & Date.Today.Day & "/" & Date.Today.Month & "/" & Date.Today.Year & "','" & DirectCast(handler.RemoteEndPoint, IPEndPoint).Address.ToString() & "','" & Replace(dRow("Message").ToString(), "'", "''") & "','" & Replace(dRow("Password").ToString(), "'", "''") & "', " & categoryID & ");"
            End If

            ' ExecuteNonQueryUnsafe returns -1 only when the command throws, so any other result
            ' counts as success here.
            If ExecuteNonQueryUnsafe(conn, strQuery) < 0 Then
                Throw New InvalidOperationException("The lesson details could not be saved.")
            End If

            ' @@IDENTITY gives the last identity value generated on this same connection. It is
            ' read for updates too, but only the insert path uses it.
            strQuery = "SELECT @@IDENTITY;"
            ' ExecuteScalarUnsafe returns 0 for Nothing, for DBNull or on any error, and the check
            ' below treats 0 as a failed insert.
            Dim newLessonId As Integer = ExecuteScalarUnsafe(Of Integer)(conn, strQuery)

            If (lessonID > 0) Then
                ' On update the old content rows are deleted first, and then every row from the
                ' XML is inserted again.
                strQuery = "DELETE FROM CV_LessonContent WHERE LessonID = " & lessonID & ";"
                If ExecuteNonQueryUnsafe(conn, strQuery) < 0 Then
                    Throw New InvalidOperationException("The lesson contents could not be saved.")
                End If
            Else
                ' After an insert, the new identity becomes the lesson id used for the content
                ' rows and for AddRemoteResource.
                If newLessonId <= 0 Then
                    Throw New InvalidOperationException("The lesson details could not be saved.")
                End If
                lessonID = newLessonId
            End If

            dtTable = ds.Tables("LessonContents")
            ' Without a LessonContents table the lesson ends up with no content rows, including
            ' after the deletion done for an update.
            If dtTable IsNot Nothing Then
                Dim arrRows As DataRow() = dtTable.Select()
                For Each dRow In arrRows
                    ' Quotes in ContentID and Type are doubled like the lesson fields; LessonID is
                    ' written as quoted text.
                    strQuery = "INSERT INTO CV_LessonContent (LessonID, ContentID, Type) VALUES ('" & lessonID & "','" & Replace(dRow("ContentID").ToString(), "'", "''") & "','" & Replace(dRow("Type").ToString(), "'", "''") & "');"
                    If ExecuteNonQueryUnsafe(conn, strQuery) < 0 Then
                        Throw New InvalidOperationException("The lesson contents could not be saved.")
                    End If
                Next
            End If
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())

            ' Reached by any database failure above. The four zero bytes tell the client the save
            ' did not complete.
            Dim resultMsg(3) As Byte
            handler.Send(Encrypt(resultMsg))
            Return
        Finally
            ' The connection is closed on both paths. A failure to close is ignored so it cannot
            ' replace the original error.
            Try
                If conn IsNot Nothing Then
                    conn.Close()
                End If
            Catch
            End Try
        End Try

        Try
            'Remove the file from lessons folder
            AddRemoteResource(ds, lessonID, DirectCast(handler.RemoteEndPoint, IPEndPoint).Address.ToString())

            ' The attributes are reset first so a read-only flag cannot block the delete. Only
            ' this path removes the file; the earlier failure returns leave it, and later requests
            ' then take higher numbers.
            File.SetAttributes(LibraryInfo.BinaryDirPath & "Files\newlesson" & count & ".xml", FileAttributes.Normal)
            File.Delete(LibraryInfo.BinaryDirPath & "Files\newlesson" & count & ".xml")
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())

            Dim resultMsg(3) As Byte
            handler.Send(Encrypt(resultMsg))
            Return
        End Try

        Try
            'Report Success
            Dim resultMsg(3) As Byte
            ' Four 1 bytes go through Encrypt, so the client receives 01 00 01 00.
            resultMsg(0) = 1
            resultMsg(1) = 1
            resultMsg(2) = 1
            resultMsg(3) = 1
            ' A failure to send the success reply is only logged; the lesson is already saved.
            handler.Send(Encrypt(resultMsg))
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Deletes a lesson's content rows, the lesson row and its remote resources, in that order. No
    ''' reply is sent and errors are dropped.
    ''' </summary>
    Private Sub RemoveLesson(ByVal handler As Socket, ByVal instruction() As String)
        Dim strQuery As String

        Dim db As New Database
        Dim conn As OleDbConnection = Nothing

        Try
            conn = db.GetConnection()
            conn.Open()
            ' CInt rejects a non-numeric id before any SQL runs, and the Catch then swallows that
            ' error.
            strQuery = "DELETE FROM CV_LessonContent WHERE LessonID = " & CInt(instruction(1)) & ";"
            ExecuteNonQueryUnsafe(conn, strQuery)

            strQuery = "DELETE FROM CV_Lessons WHERE LessonID = " & CInt(instruction(1)) & ";"
            ExecuteNonQueryUnsafe(conn, strQuery)

            'Remove the remote resource
            strQuery = "DELETE FROM CV_RemoteResources WHERE LessonID = " & CInt(instruction(1)) & ";"
            ExecuteNonQueryUnsafe(conn, strQuery)
        Catch ex As Exception
        Finally
            Try
                conn.Close()
            Catch
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Points a lesson's IPAddress at the requesting client. No reply is sent.
    ''' </summary>
    Private Sub RestartLesson(ByVal handler As Socket, ByVal instruction() As String)
        Try
            Dim strQuery As String
            ' The address comes from the connected socket, so the update follows whoever sent the
            ' request.
            Dim IPAddress As String = DirectCast(handler.RemoteEndPoint, IPEndPoint).Address.ToString()
            'Get the record
            Dim db As New Database
            Dim conn As OleDbConnection = db.GetConnection()
            Try
                conn.Open()
                'Set the record ip address to the ip address
                strQuery = "UPDATE CV_Lessons SET IPAddress='" & IPAddress & "' WHERE LessonID = " & CInt(instruction(1)) & ";"
                ExecuteNonQueryUnsafe(conn, strQuery)
            Finally
                conn.Close()
            End Try
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Replies with one byte: 2 when the lesson is not found, 1 when field 2 matches the stored
    ''' password, 0 otherwise. Without a data source nothing is sent.
    ''' </summary>
    Private Sub ValidatePassword(ByVal handler As Socket, ByVal instruction() As String)
        Try
            Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()
            If datasource Is Nothing Then
                Return
            End If

            Dim responseCode As Integer = 0
            Dim lessonID As Integer = CInt(instruction(1))
            Dim password As String = instruction(2)
            Dim lesson As CvLesson = LibraryDataSourceGetData.GetLessonDetails(Of CvLesson)(datasource, lessonID)
            If lesson Is Nothing Then
                responseCode = 2 'File missing
            Else
                ' Plain string equality between the stored lesson password and field 2.
                If lesson.Password = password Then
                    responseCode = 1 'Success
                Else
                    responseCode = 0 'Failure
                End If
            End If

            ' SendInteger sends a single byte, so codes must stay within 0 to 255.
            SendInteger(handler, responseCode)
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' Same reply codes as ValidatePassword, checked against the record's ProtectedKey instead of a
    ''' lesson password.
    ''' </summary>
    Private Sub ValidateVideoPassword(ByVal handler As Socket, ByVal instruction() As String)
        Try
            Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()
            If datasource Is Nothing Then
                Return
            End If

            Dim responseCode As Integer = 0
            Dim videoID As Integer = CInt(instruction(1))
            Dim password As String = instruction(2)
            Dim record As CvdbRecord = LibraryDataSourceGetData.GetRecord(Of CvdbRecord)(datasource, videoID)

            If record Is Nothing Then
                responseCode = 2 'File missing
            ElseIf String.IsNullOrEmpty(record.ProtectedKey) Then
                responseCode = 0 'Failure
            ElseIf record.ProtectedKey = password Then
                responseCode = 1 'Success
            Else
                responseCode = 0 'Failure
            End If

            ' One byte is sent, which Encrypt leaves unchanged.
            SendInteger(handler, responseCode)
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The result of the search is ignored, and the reply to the dispatcher is False in every case.
    ''' </summary>
    Private Function ProcessAdvancedSearchRequest(ByVal handler As Socket, ByVal instruction() As String) As Boolean
        ProcessAdvancedSearchRequest_Cache(handler, instruction)

        Return False
    End Function

    Private Function ProcessAdvancedSearchRequest_Cache(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Try
            ' Needs at least three fields and a non-empty keyword. Otherwise nothing is sent and 0
            ' is returned.
            If instruction Is Nothing OrElse instruction.Length < 3 OrElse String.IsNullOrEmpty(instruction(2)) Then
                Return 0
            End If

            Dim cmd As Integer = CInt(instruction(0))
            ' Field 1 is used both as the cache item id and, through CInt below, as the selector
            ' for the search fields.
            Dim itemId As String = instruction(1)
            Dim username As String = GetUsernameFromSearchString(instruction)
            Dim requirePermission As Nullable(Of Boolean) = Me.PermissionRequired(username)

            Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()
            Dim contentSet As Search.CvLibraryIndexedContentSet = Search.CvLibraryContentIndexer.IndexedContent


            Dim destDsLib As New DataSet
            Dim searchKeyword As String = instruction(2)
            ' A non-numeric field 1 throws here, and the outer Catch returns -1 with nothing sent.
            Dim searchFieldList As List(Of Search.CvSearchFields) = Search.CvLibraryContentSearcher.GetSearchFieldList(CInt(instruction(1)))
            Dim searchKeywordList As List(Of String) = Search.CvLibraryContentSearcher.GetSearchKeywordList(searchKeyword)
            Dim keywordList As List(Of String) = Search.CvLibraryContentIndexer.TransformContentToKeywordList(searchKeyword)
            ' Fixed to True, so the cached keyword search below is the path that runs.
            Dim useCache As Boolean = True

            If useCache Then
                ' The search cache is keyed by the keyword and field lists, not by the item id.
                If SendCachedSearchXmlData(handler, cmd, itemId, username, requirePermission, searchKeywordList, searchFieldList) Then
                    Return 0
                End If

                ' Videos are searched in every request. The other types are searched only when the
                ' option reader enables them, each into its own named table.
                LibraryDataSourceSearch.AddSearchResultTable(datasource, destDsLib, "Videos", searchKeywordList, ClkPackage.ObjectType.Video, searchFieldList)

                If CVOptionReader.LibrarySupportAudio() Then
                    LibraryDataSourceSearch.AddSearchResultTable(datasource, destDsLib, "Audio", searchKeywordList, ClkPackage.ObjectType.Audio, searchFieldList)
                End If

                If CVOptionReader.LibrarySupportImageCollection() Then
                    LibraryDataSourceSearch.AddSearchResultTable(datasource, destDsLib, "ImageCollections", searchKeywordList, ClkPackage.ObjectType.ImageCollection, searchFieldList)
                End If

                If CVOptionReader.LibrarySupportPodcast() Then
                    LibraryDataSourceSearch.AddSearchResultTable(datasource, destDsLib, "Podcast", searchKeywordList, ClkPackage.ObjectType.Podcast, searchFieldList)
                End If

                If CVOptionReader.LibrarySupportLearningObject() Then
                    LibraryDataSourceSearch.AddSearchResultTable(datasource, destDsLib, "LearningObjects", searchKeywordList, ClkPackage.ObjectType.LearningObject, searchFieldList)
                End If
            Else
                If SendIndexSearchXmlData(handler, cmd, itemId, username, requirePermission, keywordList, searchFieldList) Then
                    Return 0
                End If

                Search.CvLibraryIndexedContentSearcher.SearchContent(datasource, contentSet, keywordList, searchFieldList, destDsLib, username)
            End If

            Try
                ' This runs after searching: without a permission value, -1 is returned and the
                ' results are never sent.
                If Not requirePermission.HasValue Then
                    Return -1
                End If
            Catch ex As Exception
                ServerLog.Log("LDAP Filter Error: " + ex.ToString())
            End Try

            ' Sent before being cached, just like the library and lesson replies.
            SendDataSet(handler, destDsLib)

            If useCache Then
                SaveCachedSearchXmlData(destDsLib, cmd, itemId, username, requirePermission, searchKeywordList, searchFieldList)
            Else
                SaveIndexSearchXmlData(destDsLib, cmd, itemId, username, requirePermission, keywordList, searchFieldList)
            End If

            Return 0
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())

            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Logs the row count of a named table, or 0 when the table is absent.
    ''' </summary>
    Private Sub PrintSearchResultsWithLDAPDebug(ByRef DS As DataSet, ByVal tableName As String, ByVal msg As String)
        If DS.Tables.Contains(tableName) Then
            ServerLog.Log(msg & " " & tableName & " Objects: " & DS.Tables(tableName).Rows.Count.ToString())
        Else
            ServerLog.Log(msg & " " & tableName & " Objects: 0")
        End If
    End Sub

    ''' <summary>
    ''' Free-text video search that queries CV_Videos directly through OLE DB, without the data
    ''' source or the cache.
    ''' </summary>
    Private Function ProcessSearchRequest(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Dim conn As OleDbConnection = Nothing
        Try
            Dim db As New Database
            conn = db.GetConnection()

            Try
                conn.Open()
            Catch ex As Exception
                ServerLog.Log("ERROR while attempting to open a database connection - " & ex.Message.ToString())
                Return 0
            End Try

            Dim myAdapter As OleDbDataAdapter
            Dim myCommand As OleDbCommand
            Dim binaryData As Byte()

            ' Field 1 is changed in place: carriage returns, line feeds and ChrW(20) are removed
            ' before splitting.
            instruction(1) = Replace(instruction(1), vbCr, "")
            instruction(1) = Replace(instruction(1), vbLf, "")
            instruction(1) = Replace(instruction(1), ChrW(20), "")

            ' Splits on single spaces. "cat dog" gives two keywords, and a double space adds an
            ' empty keyword that matches '%%'.
            Dim keywords As String() = Trim(Replace(instruction(1), vbNewLine, "")).Split(" "c)
            Dim count As Integer = 0
            Dim sqlFilters As String = String.Empty
            For Each keyword As String In keywords
                ' Each keyword must appear in at least one of title, description, chapter title or
                ' resource title. The per-keyword groups are joined with AND, and quotes are
                ' doubled inside the LIKE patterns.
                sqlFilters &= " AND ((A.VideoTitle LIKE '%" & Replace(keywords(count), "'", "''") & "%') OR (A.Description LIKE '%" & Replace(keywords(count), "'", "''") & "%') OR (CV_VideoChapters.ChapterTitle LIKE '%" & Replace(keywords(count), "'", "''") & "%') OR (CV_Resources.ResourceTitle LIKE '%" & Replace(keywords(count), "'", "''") & "%'))"
                count += 1
            Next

            ' Right keeps all but the first five characters, removing the leading " AND " so the
            ' filter can follow WHERE.
            sqlFilters = Right(sqlFilters, sqlFilters.Length - 5)

            Dim dt As New DataSet
            ' The joins give one row per chapter or resource, so DISTINCT on the ID folds them
            ' back to one row per record. Rows titled '-1' and rows whose ObjectTypeID is not 1
            ' are excluded.
            Dim Query As String = "SELECT DISTINCT (A.ID) AS DummyVal, A.ID AS ID, A.VideoTitle, A.GradeLevel, A.Duration, A.CategoryID FROM (CV_Videos AS A LEFT OUTER JOIN CV_VideoChapters ON A.ID = CV_VideoChapters.VideoID) LEFT OUTER JOIN CV_Resources ON (A.ID = CV_Resources.VideoID) WHERE " & sqlFilters & " AND A.VideoTitle <> '-1' AND A.ObjectTypeID=1 ORDER BY A.VideoTitle;"

            myCommand = New OleDbCommand(Query, conn)
            ' Thirty seconds before the command times out and the Catch logs the error.
            myCommand.CommandTimeout = 30

            myAdapter = New OleDbDataAdapter
            myAdapter.SelectCommand = myCommand
            ' The results form the "Videos" table, which is what the XML below carries.
            myAdapter.Fill(dt, "Videos")

            Dim stream As New IO.MemoryStream
            dt.WriteXml(stream)

            myAdapter.Dispose()
            dt.Dispose()
            myCommand.Connection.Close()
            conn.Close()

            stream.Seek(0, IO.SeekOrigin.Begin)

            Dim br As IO.BinaryReader = New IO.BinaryReader(stream)
            ' Reads at most 10240000 bytes, so longer XML is cut off at that length.
            binaryData = br.ReadBytes(10240000)
            br.Close()

            ' Sent in one call after Encrypt; the method returns 0 whether or not this succeeded.
            handler.Send(Encrypt(binaryData))
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        Finally
            If conn IsNot Nothing Then
                conn.Close()
            End If
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Replies with the StaffGroupFolder registry value as ASCII and returns the number of bytes
    ''' sent, or -1 on error.
    ''' </summary>
    Private Function SendLessonUserRoles(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Try
            Dim result As String = Nothing
            ' CreateSubKey opens the key for writing and creates it if it is missing.
            Using RegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(LIBRARY_REG_KEY)
                If RegKey IsNot Nothing Then
                    Try
                        ' The value is trimmed. A read error makes it Nothing, which the check
                        ' below turns into "Nobody".
                        result = RegKey.GetValue("StaffGroupFolder", String.Empty)
                        result = result.Trim()
                    Catch ex As Exception
                        result = Nothing
                    End Try
                End If
            End Using

            ' A missing or empty value is sent as "Nobody", so the reply is never empty.
            If String.IsNullOrEmpty(result) Then
                result = "Nobody"
            End If

            ' ASCII encoding turns every non-ASCII character into '?'.
            Dim resultBytes() As Byte = Encoding.ASCII.GetBytes(result)
            handler.Send(Encrypt(resultBytes))

            ' Returns the byte count before Encrypt, which Encrypt does not change.
            Return resultBytes.Length
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            ServerLog.Log(ex.Message.ToString())

            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Replies "day/month/year|school" from the license data, or a message after a leading '|' when
    ''' no key exists. Errors send nothing.
    ''' </summary>
    Private Function SendRegistrationInformation(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Try
            Dim result As String = ""

            ' Only an existing license key leads to the expiry date lookup below.
            If LicenseKeyCheck.LicenseKeyExists() Then
                Dim expiryDate As Date = LicenseKeyCheck.GetLicenseExpiryDate(LicenseKeyCheck.GetLicenseKey(), LicenseKeyCheck.GetSchoolName())
                ' Date parts are not zero-padded: day 5 of month 3 starts the reply with "5/3/",
                ' then the year.
                result = expiryDate.Day & "/" & expiryDate.Month & "/" & expiryDate.Year & "|" & LicenseKeyCheck.GetSchoolName()
            Else
                ' The leading '|' leaves the date field empty, so the client still finds the
                ' message in field 1.
                result = "|This installation of ElvaRia Library is not registered."
            End If

            Dim byteData() As Byte = System.Text.Encoding.ASCII.GetBytes(result)
            handler.Send(Encrypt(byteData))
        Catch ex As Exception
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Replies "key|school" when a license key exists. Otherwise the string is empty, so Send
    ''' carries no bytes.
    ''' </summary>
    Private Function SendLibraryServerLicenceKey(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Try
            Dim result As String = ""

            ' Without a key, no '|' is sent at all, unlike SendRegistrationInformation.
            If LicenseKeyCheck.LicenseKeyExists() Then
                result = LicenseKeyCheck.GetLicenseKey() & "|" & LicenseKeyCheck.GetSchoolName()
            Else
                result = ""
            End If

            Dim byteData() As Byte = System.Text.Encoding.ASCII.GetBytes(result)
            handler.Send(Encrypt(byteData))
        Catch ex As Exception
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Compares field 1 with the StaffPassword registry value and replies with one byte, 1 for a
    ''' match and 0 otherwise.
    ''' </summary>
    Private Sub AuthenticateStaffPassword(ByVal handler As Socket, ByVal instruction() As String)
        Try
            Dim RegKey As Microsoft.Win32.RegistryKey
            RegKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(LIBRARY_REG_KEY)

            Dim IsValid As Integer
            ' When the value is missing, GetValue returns Nothing and ToString throws, so the
            ' Catch logs it and no reply is sent.
            Dim regPassword As String = RegKey.GetValue("StaffPassword").ToString()

            RegKey.Close()

            ' A blank or all-space stored password gives 0 whatever the client sent.
            If regPassword.Trim(" "c) = "" Then
                'No password is set, so password authentication is disabled
                IsValid = 0
            ElseIf regPassword = instruction(1) Then
                'Password is correct
                IsValid = 1
            Else
                'Password is incorrect
                IsValid = 0
            End If

            ' One byte, which Encrypt leaves unchanged.
            Dim Data() As Byte = {CByte(IsValid)}
            handler.Send(Encrypt(Data))
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Replies "t|1.3" or "f|1.3" after comparing field 1 with 1.3.
    ''' </summary>
    Private Function SendVersionNumber(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Try
            Dim versionNumber As Single
            Try
                ' CSng follows the current culture. An unparseable value leaves versionNumber at
                ' 0, which leads to "f|1.3".
                versionNumber = CSng(instruction(1))
            Catch ex As Exception
            End Try

            Dim result As String
            ' The reply's second field is the fixed number 1.3, whichever branch is taken.
            If versionNumber >= 1.3 Then
                result = "t|1.3"
            Else
                result = "f|1.3"
            End If

            Dim byteData() As Byte = System.Text.Encoding.ASCII.GetBytes(result)
            handler.Send(Encrypt(byteData))
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try

        Return 0
    End Function


    ''' <summary>
    ''' Send LOR content database path to client
    ''' </summary>
    ''' <param name="handler">Client socket to send content database path</param>
    ''' <param name="instruction">Command array send from client</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function SendDataPath(ByVal handler As Socket, ByVal instruction() As String) As Integer
        ' Replies with remoteDataPath when remote administration is allowed, and with an empty
        ' string otherwise.
        Try
            Dim RegKey As Microsoft.Win32.RegistryKey

            Try
                ' A registry error returns 0 before anything is sent.
                RegKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(LIBRARY_REG_KEY)
            Catch ex As Exception
                Return 0
            End Try

            Dim result As String
            ' allowRemoteAdmin defaults to 0 when absent, so only a value equal to "1" opens this
            ' branch; otherwise the reply is empty and Send carries no bytes.
            If RegKey.GetValue("allowRemoteAdmin", 0) = "1" Then
                Try
                    ' A missing remoteDataPath gives Nothing, so GetBytes throws below, the outer
                    ' Catch logs it, and nothing is sent.
                    result = RegKey.GetValue("remoteDataPath")
                Catch ex As Exception
                    Return 0
                End Try
            Else
                result = ""
            End If
            RegKey.Close()

            ' ASCII encoding turns non-ASCII path characters into '?'.
            Dim Data() As Byte = System.Text.Encoding.ASCII.GetBytes(result)
            handler.Send(Encrypt(Data))
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Replies with remoteLocalCachePath, or with a placeholder text, when remote administration is
    ''' allowed.
    ''' </summary>
    Private Function SendLocalCacheDataPath(ByVal handler As Socket, ByVal instruction() As String) As Integer
        ' Sent as it is when remote administration is off, or when remoteLocalCachePath is absent
        ' while LocalCachePath exists.
        Dim Result As String = "Empty Value"
        Try
            Dim RegKey As Microsoft.Win32.RegistryKey
            Try
                RegKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(LIBRARY_REG_KEY)
            Catch ex As Exception
                Return 0
            End Try


            ' Same allowRemoteAdmin test as SendDataPath, but the default text replaces the empty
            ' reply.
            If RegKey.GetValue("allowRemoteAdmin", 0) = "1" Then
                Try
                    ' Presence is tested on LocalCachePath, while the value sent comes from
                    ' remoteLocalCachePath.
                    If RegKey.GetValue("LocalCachePath") IsNot Nothing Then
                        Dim ResultValue = RegKey.GetValue("remoteLocalCachePath")
                        If ResultValue IsNot Nothing Then
                            Result = CStr(ResultValue)
                        End If
                    Else
                        ' Sent when LocalCachePath does not exist at all.
                        Result = "Not Found"
                    End If
                Catch ex As Exception
                    Return 0
                End Try
            End If
            RegKey.Close()

            Dim Data() As Byte = System.Text.Encoding.ASCII.GetBytes(Result)
            handler.Send(Encrypt(Data))
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Replies with the SSO URL from IOnlineInfoManager as XML, sent raw through SendPlainData
    ''' without Encrypt. Returns -1 without sending when the service or URL is missing.
    ''' </summary>
    Private Function SendSsoUrl(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Try
            Dim onlineInfoManager As IOnlineInfoManager = Me.GetService(Of IOnlineInfoManager)()
            If onlineInfoManager Is Nothing Then
                Return -1
            End If

            ' The service may return Nothing, which is checked before any XML is written.
            Dim ssoUrl As SsoUrl = onlineInfoManager.GetSsoUrl()

            If ssoUrl Is Nothing Then
                Return -1
            End If

            Using ms As New MemoryStream()
                ' The object is serialised into memory first, so the reply size is known before
                ' sending.
                ElvaRia.Library.Components.Controllers.XmlFormatter.Save(ssoUrl, ms)

                ' SendPlainData counts bytes from the stream length but reads from the current
                ' position, so the stream must be rewound to 0 first.
                ms.Position = 0
                Using br As New BinaryReader(ms)
                    Me.SendPlainData(handler, br)
                End Using
            End Using


            Return 0
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())

            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Looks up an online URL for the tracking code derived from field 2 and sends it as raw XML. A
    ''' missing service, code or URL returns -1 with nothing sent.
    ''' </summary>
    Private Function SendOnlineLink(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Try
            Dim onlineInfoManager As IOnlineInfoManager = Me.GetService(Of IOnlineInfoManager)()
            If onlineInfoManager Is Nothing Then
                Return -1
            End If

            ' Field 2 is required; with fewer than three fields the index error is caught and -1
            ' is returned.
            Dim baseUrl As String = ElvaRia.Upload.Components.Data.LinkController.GetTrackingCode(instruction(2))

            If String.IsNullOrEmpty(baseUrl) Then
                Return -1
            End If

            Dim onlineUrl As OnlineUrl = onlineInfoManager.GetOnlineUrl(baseUrl)

            ' A URL object with an empty Url counts as not found.
            If onlineUrl Is Nothing OrElse String.IsNullOrEmpty(onlineUrl.Url) Then
                Return -1
            End If

            Using ms As New MemoryStream()
                ElvaRia.Library.Components.Controllers.XmlFormatter.Save(onlineUrl, ms)

                ms.Position = 0
                Using br As New BinaryReader(ms)
                    Me.SendPlainData(handler, br)
                End Using
            End Using

            Return 0
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())

            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as SendDataPath, using the remoteDatabasePath value.
    ''' </summary>
    Private Function SendDatabasePath(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Try
            Dim RegKey As Microsoft.Win32.RegistryKey
            Try
                RegKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(LIBRARY_REG_KEY)
            Catch ex As Exception
                Return 0
            End Try

            Dim Result As String
            ' Only a value equal to "1" allows the path to be sent; otherwise an empty reply
            ' carries no bytes.
            If RegKey.GetValue("allowRemoteAdmin", 0) = "1" Then
                Try
                    Result = RegKey.GetValue("remoteDatabasePath")
                Catch ex As Exception
                    Return 0
                End Try
            Else
                Result = ""
            End If
            RegKey.Close()

            Dim Data() As Byte = System.Text.Encoding.ASCII.GetBytes(Result)
            handler.Send(Encrypt(Data))
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Replies with the WebStartURL registry value, or the LinkStart resource when that value is
    ''' absent.
    ''' </summary>
    Private Sub SendWebStartURL(ByVal handler As Socket, ByVal instruction() As String)
        Dim result As String = String.Empty

        Try
            ' Resource culture is set before LinkStart is read, so the default URL comes from the
            ' matching resource set.
            ElvaRia.Resources.InitializeCultureInfo(False)
            Try
                Using regkey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(LIBRARY_REG_KEY)
                    If regkey IsNot Nothing Then
                        ' If the registry read throws, result stays empty, and the empty reply
                        ' below carries no bytes.
                        result = regkey.GetValue("WebStartURL", ElvaRia.Resources.LinkStart)
                    End If
                End Using
            Catch ex As Exception
                ServerLog.Log(ex.Message.ToString())
            End Try
            ' ASCII encoding turns non-ASCII URL characters into '?'.
            Dim byteData() As Byte = System.Text.Encoding.ASCII.GetBytes(result)
            handler.Send(Encrypt(byteData))
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Replies "1" when audio is enabled and "0" otherwise. The three commands below follow the
    ''' same pattern for their types.
    ''' </summary>
    Private Sub RequestSupportAudio(ByVal handler As Socket, ByVal instruction() As String)
        Dim result As String = "0"

        Try
            If CVOptionReader.LibrarySupportAudio() Then
                result = "1"
            End If
            ' A one-byte reply passes through Encrypt unchanged.
            Dim byteData() As Byte = System.Text.Encoding.ASCII.GetBytes(result)
            handler.Send(Encrypt(byteData))
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try
    End Sub

    Private Sub RequestSupportImageCollections(ByVal handler As Socket, ByVal instruction() As String)
        Dim result As String = "0"

        Try
            If CVOptionReader.LibrarySupportImageCollection() Then
                result = "1"
            End If
            Dim byteData() As Byte = System.Text.Encoding.ASCII.GetBytes(result)
            handler.Send(Encrypt(byteData))
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try
    End Sub

    Private Sub RequestSupportLearningObjects(ByVal handler As Socket, ByVal instruction() As String)
        Dim result As String = "0"

        Try
            If CVOptionReader.LibrarySupportLearningObject() Then
                result = "1"
            End If
            Dim byteData() As Byte = System.Text.Encoding.ASCII.GetBytes(result)
            handler.Send(Encrypt(byteData))
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try
    End Sub

    Private Sub RequestSupportPodcasts(ByVal handler As Socket, ByVal instruction() As String)
        Dim result As String = "0"

        Try
            If CVOptionReader.LibrarySupportPodcast() Then
                result = "1"
            End If
            Dim byteData() As Byte = System.Text.Encoding.ASCII.GetBytes(result)
            handler.Send(Encrypt(byteData))
        Catch ex As Exception
            ServerLog.Log(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' CStr of a Boolean gives "True" or "False". Through Encrypt, "True" (84 114 117 101) goes out
    ''' as 84 38 83 54.
    ''' </summary>
    Private Sub RequestBinaryDataRemovalFlag(ByVal handler As Socket, ByVal instruction() As String)
        Try
            Dim conf As Boolean = CVOptionReader.LibraryAllowBinaryDataRemoval()
            ' The text goes through ASCII encoding before Encrypt.
            Dim byteData() As Byte = System.Text.Encoding.ASCII.GetBytes(CStr(conf))
            handler.Send(Encrypt(byteData))
        Catch ex As Exception
            ServerLog.Log(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Replies with the health status as decimal text, or "-1" when no health manager was set.
    ''' </summary>
    Private Sub SendServiceHealthStatus(ByVal handler As Socket, ByVal instruction() As String)
        Try
            Dim result As Integer = -1
            If LibraryServiceHealthManager IsNot Nothing Then
                result = LibraryServiceHealthManager.GetHealthStatus()
            End If
            ' "-1" is two bytes, 45 and 49, which Encrypt turns into 45 and 28.
            Dim byteData() As Byte = System.Text.Encoding.ASCII.GetBytes(CStr(result))
            handler.Send(Encrypt(byteData))
        Catch ex As Exception
            ServerLog.Log(ex, "Error occurs while sending the service health status")
        End Try
    End Sub

    ''' <summary>
    ''' Replies "True" or "False" for whether the local cache is enabled.
    ''' </summary>
    Private Sub SendLocalCacheEnableStatus(ByVal handler As Socket, ByVal instruction() As String)
        Try
            Dim conf As Boolean = CVOptionReader.LocalCacheEnabledFlag()
            Dim byteData() As Byte = System.Text.Encoding.ASCII.GetBytes(CStr(conf))
            handler.Send(Encrypt(byteData))
        Catch ex As Exception
            ServerLog.Log(ex, "Error occurs while sending the local cache enable status")
        End Try
    End Sub

    ''' <summary>
    ''' Replaces a lesson's remote resource rows with those in the RemoteResources table of the
    ''' submitted XML.
    ''' </summary>
    Private Function AddRemoteResource(ByVal ds As DataSet, ByVal lessonID As String, ByVal IpAddress As String) As Boolean
        Dim strQuery As String
        Dim dtTable As DataTable = ds.Tables("RemoteResources")

        Try
            Dim db As New Database
            Dim conn As OleDbConnection = db.GetConnection()
            Try
                conn.Open()
                ' Existing rows are removed first, so resubmitting a lesson does not duplicate
                ' them.
                strQuery = "DELETE FROM CV_RemoteResources WHERE LessonID = " & lessonID & ";"
                ExecuteNonQueryUnsafe(conn, strQuery)

                ' With no RemoteResources table the lesson ends up with no remote resources.
                If dtTable Is Nothing Then
                    Return True
                End If

                Dim arrRows As DataRow() = dtTable.Select()
                For Each dRow As DataRow In arrRows
                    ' The IP comes from the caller's socket and lessonID from
                    ' ProcessLessonDetails. Text from the XML has its quotes doubled.
                    strQuery = "INSERT INTO CV_RemoteResources (LessonID, IPAddress, Filename, VideoID, ResourceTitle) VALUES ('" & lessonID & "','" & IpAddress & "','" & Replace(dRow("Filename").ToString(), "'", "''") & "','" & Replace(dRow("VideoID").ToString(), "'", "''") & "','" & Replace(dRow("ResourceTitle").ToString(), "'", "''") & "');"
                    ExecuteNonQueryUnsafe(conn, strQuery)
                Next

            Catch ex As Exception
                If conn IsNot Nothing Then
                    conn.Close()
                End If
            Finally
                conn.Close()
            End Try

        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Sets the category in field 2 for the lesson in field 1. No reply is sent.
    ''' </summary>
    Private Sub MoveLesson(ByVal handler As Socket, ByVal instruction() As String)
        Dim strQuery As String
        Try
            Dim db As New Database
            Dim conn As OleDbConnection = db.GetConnection()
            Try
                conn.Open()
                ' Both fields go through CInt, so non-numeric input throws before any SQL runs.
                strQuery = "UPDATE CV_Lessons SET CategoryID=" & CInt(instruction(2)) & " WHERE LessonID = " & CInt(instruction(1)) & ";"
                ExecuteNonQueryUnsafe(conn, strQuery)
            Catch ex As Exception
            Finally
                conn.Close()
            End Try
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Replies with the free bytes of the drive that holds the binary directory, as decimal text.
    ''' </summary>
    Private Sub SendAvailableDiskSpace(ByVal handler As Socket, ByVal instruction() As String)
        Try

            ' The first two characters of BinaryDirPath are the drive: "D:\Lib\" gives "D:". A UNC
            ' path yields "\\", which WMI cannot match, and the error is logged.
            Dim Disk As Management.ManagementObject = _
                               New Management.ManagementObject( _
                                 "win32_logicaldisk.deviceid=""" + LibraryInfo.BinaryDirPath.Substring(0, 2) + """")
            Disk.Get()
            ' FreeSpace is a byte count, turned into decimal digits.
            Dim result As String = Convert.ToString(Disk("FreeSpace"))


            Dim Data() As Byte = System.Text.Encoding.ASCII.GetBytes(result)
            handler.Send(Encrypt(Data))
        Catch ex As Exception
            ServerLog.Log("Get Disk Space Error: " + ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Replies "1" when the LDAP license validates and "0" otherwise, including when validation
    ''' throws.
    ''' </summary>
    Private Function IsLDAPEnabled(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Try
            Dim result As String = "0"
            Dim licenseFlag As LDAPLicenseKeyCheck = New LDAPLicenseKeyCheck()
            Try
                ' Any exception from the validation becomes "0" rather than no reply.
                If licenseFlag.validateElvaRiaLDAPLicense() Then
                    result = "1"
                Else
                    result = "0"
                End If
            Catch ex As Exception
                result = "0"
            End Try
            Dim Data() As Byte = System.Text.Encoding.ASCII.GetBytes(result)
            handler.Send(Encrypt(Data))
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try

        Return 0
    End Function

    ''' <summary>
    ''' Changes the array in place and returns the same array. Each byte from index 1 on is XORed
    ''' with the already changed byte before it, so output byte i is the XOR of input bytes 0 to i:
    ''' {1, 2, 3} becomes {1, 3, 0}. Arrays of zero or one byte come back unchanged.
    ''' </summary>
    Public Shared Function Encrypt(ByVal byteData() As Byte) As Byte()
        ' The original bytes come back by XORing each output byte with the output byte before it:
        ' 3 Xor 1 = 2, 0 Xor 3 = 3.
        For i As Integer = 1 To byteData.Length - 1
            byteData(i) = byteData(i) Xor byteData(i - 1)
        Next

        Return byteData
    End Function

    ''' <summary>
    ''' Sends the player executable from Updates when the client's major.minor version in field 1 is
    ''' older. Otherwise the reply is an encrypted "0".
    ''' </summary>
    Private Sub SendPlayerUpdate(ByVal handler As Socket, ByVal instruction() As String)
        Try
            ' GetProductExecutable maps the player name to its file name in the Updates folder.
            Dim filePath As String = LibraryInfo.BinaryDirPath & "Updates\" & GetProductExecutable("ElvaRia Player")
            Dim fileVerInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(filePath)
            ' Only the major and minor parts are compared; build and revision are ignored.
            Dim fileVersion As Version = New Version(fileVerInfo.FileMajorPart, fileVerInfo.FileMinorPart)
            Dim requestVersionParts As String() = instruction(1).Split("."c)
            ' Field 1 must have at least two dot-separated integers. "4" alone fails at index 1,
            ' and the Catch logs it.
            Dim requestVersion As Version = New Version(Integer.Parse(requestVersionParts(0), Globalization.CultureInfo.InvariantCulture), Integer.Parse(requestVersionParts(1), Globalization.CultureInfo.InvariantCulture))

            ' With the file at 4.2, a client sending "4.1" gets the file, while "4.2.7" uses 4 and
            ' 2, compares equal and gets "0".
            If requestVersion >= fileVersion Then
                Dim binaryData As Byte() = System.Text.Encoding.ASCII.GetBytes("0")
                handler.Send(Encrypt(binaryData))

                Return
            End If

            If Not File.Exists(filePath) Then
                Return
            End If

            ' The executable is sent raw through SendFileData, in chunks and without Encrypt.
            SendFileData(handler, filePath)
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Same as SendPlayerUpdate but for the library executable in the database folder.
    ''' </summary>
    Private Sub SendLibraryUpdate(ByVal handler As Socket, ByVal instruction() As String)
        Try
            ' The path is fixed: the database folder plus the executable name.
            Dim filePath As String = CvLibraryInfo.DatabaseDirPath & "MellaLix.exe"

            Dim fileVerInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(filePath)
            Dim fileVersion As Version = New Version(fileVerInfo.FileMajorPart, fileVerInfo.FileMinorPart)
            Dim requestVersionParts As String() = instruction(1).Split("."c)
            Dim requestVersion As Version = New Version(Integer.Parse(requestVersionParts(0), Globalization.CultureInfo.InvariantCulture), Integer.Parse(requestVersionParts(1), Globalization.CultureInfo.InvariantCulture))

            ' Same major.minor comparison as the player update: an equal or newer client version
            ' gets "0".
            If requestVersion >= fileVersion Then
                Dim binaryData As Byte() = System.Text.Encoding.ASCII.GetBytes("0")
                handler.Send(Encrypt(binaryData))

                Return
            End If

            If Not File.Exists(filePath) Then
                Return
            End If

            SendFileData(handler, filePath)
        Catch ex As Exception
            ServerLog.Log(ex.Message.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Only the player name is mapped. Any other name returns Nothing.
    ''' </summary>
    Private Function GetProductExecutable(ByVal name As String) As String
        If name.Equals("ElvaRia Player") Then
            Return "ElvaRia.exe"
        Else
            Return Nothing
        End If
    End Function


    ''' <summary>
    ''' Replies with a record's podcast episodes and resources; item id must be numeric. Same
    ''' cache-then-build pattern as SendIndividualVidData.
    ''' </summary>
    Private Function SendIndividualPodcastData(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Try
            Dim cmd As Integer = CInt(instruction(0))
            Dim itemId As String = instruction(1)
            Dim username As String = GetUsernameNormal(instruction)

            Dim requirePermission As Nullable(Of Boolean) = Me.PermissionRequired(username)

            If SendCachedXmlData(handler, cmd, itemId, username, requirePermission) Then
                Return 0
            End If


            Dim recordID As Integer = CInt(itemId)
            Dim conn As OleDbConnection = Nothing

            Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()
            If datasource Is Nothing Then
                Dim db As New Database
                conn = db.GetConnection()
                Try
                    conn.Open()
                Catch ex As Exception
                    ServerLog.Log("ERROR while attempting to open a database connection - " & ex.Message.ToString())
                    Return 0
                Finally
                    conn.Close()
                End Try
            End If

            Dim interfaceResult As New DataSet
            If datasource Is Nothing Then
                ' Episodes are in the "PodcastEpisode" table, newest publish date first on the
                ' direct-query path.
                AddPodcastEpisodeTable(interfaceResult, conn, recordID)
            Else
                AddPodcastEpisodeTable(interfaceResult, datasource, recordID)
            End If

            If datasource Is Nothing Then
                AddResourceTable(interfaceResult, conn, recordID)
            Else
                AddResourceTable(interfaceResult, datasource, recordID)
            End If

            SendDataSet(handler, interfaceResult)
            SaveCachedXmlData(interfaceResult, cmd, itemId, username, requirePermission)

            Return 0
        Catch ex As Exception
            ServerLog.Log("SendIndividualPodcastData error: " & ex.Message.ToString())

            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Audio counterpart of SendIndividualVidData, filling AudioChapters and Resources. Here the
    ''' Catch returns 0 rather than -1.
    ''' </summary>
    Private Function SendIndividualAudioData(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Try
            Dim cmd As Integer = CInt(instruction(0))
            Dim itemId As String = instruction(1)
            Dim username As String = GetUsernameNormal(instruction)

            Dim requirePermission As Nullable(Of Boolean) = Me.PermissionRequired(username)

            If SendCachedXmlData(handler, cmd, itemId, username, requirePermission) Then
                Return 0
            End If

            Dim recordID As Integer = CInt(itemId)
            Dim conn As OleDbConnection = Nothing

            Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()
            If datasource Is Nothing Then
                Dim db As New Database
                conn = db.GetConnection()
                Try
                    conn.Open()
                Catch ex As Exception
                    ServerLog.Log("ERROR while attempting to open a database connection - " & ex.Message.ToString())
                    Return 0
                Finally
                    conn.Close()
                End Try
            End If

            Dim interfaceResult As New DataSet
            If datasource Is Nothing Then
                ' Chapters come from the data source when present, else from CV_AudioChapters on
                ' the tested connection.
                AddAudioChapterTable(interfaceResult, conn, recordID)
            Else
                AddAudioChapterTable(interfaceResult, datasource, recordID)
            End If

            If datasource Is Nothing Then
                AddResourceTable(interfaceResult, conn, recordID)
            Else
                AddResourceTable(interfaceResult, datasource, recordID)
            End If

            SendDataSet(handler, interfaceResult)
            SaveCachedXmlData(interfaceResult, cmd, itemId, username, requirePermission)

            Return 0
        Catch ex As Exception
            ServerLog.Log("SendIndividualAudioData error: " & ex.Message.ToString())

            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Image collection counterpart, filling ImageFiles and Resources for a numeric item id.
    ''' </summary>
    Private Function SendIndividualImageCollectionData(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Try
            Dim cmd As Integer = CInt(instruction(0))
            Dim itemId As String = instruction(1)
            Dim username As String = GetUsernameNormal(instruction)

            Dim requirePermission As Nullable(Of Boolean) = Me.PermissionRequired(username)

            If SendCachedXmlData(handler, cmd, itemId, username, requirePermission) Then
                Return 0
            End If

            Dim recordID As Integer = CInt(itemId)
            Dim conn As OleDbConnection = Nothing

            Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()
            If datasource Is Nothing Then
                Dim db As New Database
                conn = db.GetConnection()
                Try
                    conn.Open()
                Catch ex As Exception
                    ServerLog.Log("ERROR while attempting to open a database connection - " & ex.Message.ToString())
                    Return 0
                Finally
                    conn.Close()
                End Try
            End If

            Dim interfaceResult As New DataSet
            If datasource Is Nothing Then
                ' Images are ordered by ImageNumber, then ID, on the direct-query path.
                AddImageFileTable(interfaceResult, conn, recordID)
            Else
                AddImageFileTable(interfaceResult, datasource, recordID)
            End If

            If datasource Is Nothing Then
                AddResourceTable(interfaceResult, conn, recordID)
            Else
                AddResourceTable(interfaceResult, datasource, recordID)
            End If

            SendDataSet(handler, interfaceResult)
            SaveCachedXmlData(interfaceResult, cmd, itemId, username, requirePermission)

            Return 0
        Catch ex As Exception
            ServerLog.Log("SendIndividualImageCollectionData error: " & ex.Message.ToString())

            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Learning object counterpart, filling LearningObjectFiles and Resources for a numeric item
    ''' id.
    ''' </summary>
    Private Function SendIndividualLearningObjectData(ByVal handler As Socket, ByVal instruction() As String) As Integer
        Try
            Dim cmd As Integer = CInt(instruction(0))
            Dim itemId As String = instruction(1)
            Dim username As String = GetUsernameNormal(instruction)

            Dim requirePermission As Nullable(Of Boolean) = Me.PermissionRequired(username)

            If SendCachedXmlData(handler, cmd, itemId, username, requirePermission) Then
                Return 0
            End If

            Dim recordID As Integer = CInt(itemId)
            Dim conn As OleDbConnection = Nothing

            Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()
            If datasource Is Nothing Then
                Dim db As New Database
                conn = db.GetConnection()
                Try
                    conn.Open()
                Catch ex As Exception
                    ServerLog.Log("ERROR while attempting to open a database connection - " & ex.Message.ToString())
                    Return 0
                Finally
                    conn.Close()
                End Try
            End If

            Dim interfaceResult As New DataSet
            If datasource Is Nothing Then
                ' The direct query has no ORDER BY, so the row order is whatever the database
                ' returns.
                AddLearningObjectFileTable(interfaceResult, conn, recordID)
            Else
                AddLearningObjectFileTable(interfaceResult, datasource, recordID)
            End If

            If datasource Is Nothing Then
                AddResourceTable(interfaceResult, conn, recordID)
            Else
                AddResourceTable(interfaceResult, datasource, recordID)
            End If

            SendDataSet(handler, interfaceResult)
            SaveCachedXmlData(interfaceResult, cmd, itemId, username, requirePermission)

            Return 0
        Catch ex As Exception
            ServerLog.Log("SendIndividualLearningObjectData error: " & ex.Message.ToString())

            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Serves a file from the Audio folder named by field 1, after the optional audio chapter
    ''' check.
    ''' </summary>
    Private Sub SendAudioChapterBinary(ByVal handler As Socket, ByVal instruction() As String)
        Try
            Dim requestFilePath = instruction(1)

            Dim username = GetUsernameNormal(instruction)
            Dim requirePermission As Nullable(Of Boolean) = Me.PermissionRequired(username)

            If Not requirePermission.HasValue Then
                Return
            End If

            ' When permission is required, the leading number must resolve to an audio chapter, or
            ' nothing is sent.
            If requirePermission Then
                Dim audioid As Integer = CInt(requestFilePath.Split("."c)(0))
                Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()
                If datasource Is Nothing Then
                    Return
                End If

                Dim audio As ClkPackage.Audio = LibraryDataSourceGetData.GetAudioChapter(Of ClkPackage.Audio)(datasource, audioid)
                If audio Is Nothing Then
                    Return
                End If
            End If

            Dim fileName = String.Format("{0}{1}{2}", LibraryInfo.BinaryDirPath, "Audio\", requestFilePath)
            If Not IsPathInsideFolder(String.Format("{0}{1}", LibraryInfo.BinaryDirPath, "Audio\"), fileName) Then
                Return
            End If
            If Not File.Exists(fileName) Then
                Return
            End If

            SendFileData(handler, fileName)
        Catch ex As Exception
            ServerLog.Log("SendAudioChapterBinary error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Serves a file from the Images folder named by field 1, after the optional image check.
    ''' </summary>
    Private Sub SendImageBinary(ByVal handler As Socket, ByVal instruction() As String)
        Try
            Dim requestFilePath = instruction(1)

            ' Parsed before the permission check, so a name without a numeric prefix is rejected
            ' even when no permission is required.
            Dim imageid As Integer = CInt(requestFilePath.Split("."c)(0))
            Dim username = GetUsernameNormal(instruction)
            Dim requirePermission As Nullable(Of Boolean) = Me.PermissionRequired(username)

            If Not requirePermission.HasValue Then
                Return
            End If

            If requirePermission Then
                Dim datasource As LibraryDataSource = CvLibraryData.GetLibraryDataSource()
                If datasource Is Nothing Then
                    Return
                End If

                Dim image As ClkPackage.Image = LibraryDataSourceGetData.GetImageFile(Of ClkPackage.Image)(datasource, imageid)
                If image Is Nothing Then
                    Return
                End If
            End If

            Dim fileName = String.Format("{0}{1}{2}", LibraryInfo.BinaryDirPath, "Images\", requestFilePath)
            If Not IsPathInsideFolder(String.Format("{0}{1}", LibraryInfo.BinaryDirPath, "Images\"), fileName) Then
                Return
            End If
            If Not File.Exists(fileName) Then
                ServerLog.Log("Could not find the images file: " & fileName)
                Return
            End If

            SendFileData(handler, fileName)
        Catch ex As Exception
            ServerLog.Log("SendImageBinary error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Serves a file from the LearningObjects folder. Only containment and existence are checked;
    ''' there is no data-source lookup.
    ''' </summary>
    Private Sub SendLearningObjectBinary(ByVal handler As Socket, ByVal instruction() As String)
        Try
            Dim requestFilePath = instruction(1)

            ' Field 1 may contain sub-folders, as long as the resolved path stays inside
            ' LearningObjects.
            Dim fileName = String.Format("{0}{1}{2}", LibraryInfo.BinaryDirPath, "LearningObjects\", requestFilePath)
            If Not IsPathInsideFolder(String.Format("{0}{1}", LibraryInfo.BinaryDirPath, "LearningObjects\"), fileName) Then
                Return
            End If

            If Not File.Exists(fileName) Then
                ServerLog.Log("Could not find the images file: " & fileName)
                Return
            End If

            SendFileData(handler, fileName)
        Catch ex As Exception
            ServerLog.Log("SendLearningObjectBinary error: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Returns True when filePath resolves to a location under folderPath.
    ''' </summary>
    Private Function IsPathInsideFolder(ByVal folderPath As String, ByVal filePath As String) As Boolean
        ' GetFullPath resolves "." and ".." segments, so "C:\Lib\Files\..\x.txt" becomes
        ' "C:\Lib\x.txt" before the comparison.
        Dim fullFolder As String = Path.GetFullPath(folderPath)
        ' The trailing separator stops a sibling such as "C:\Lib\Files2\a" from matching the
        ' folder "C:\Lib\Files".
        If Not fullFolder.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
            fullFolder &= Path.DirectorySeparatorChar
        End If

        Dim fullFile As String = Path.GetFullPath(filePath)
        ' The comparison ignores case, matching Windows path rules.
        Return fullFile.StartsWith(fullFolder, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' Sends a value as one byte; anything outside 0 to 255 makes CByte throw an OverflowException,
    ''' which the caller's Catch handles.
    ''' </summary>
    Private Sub SendInteger(ByVal handler As Socket, ByVal intValue As Integer)
        ' A single byte passes through Encrypt unchanged.
        Dim byteValues() As Byte = {CByte(intValue)}
        handler.Send(Encrypt(byteValues))
    End Sub


    ''' <summary>
    ''' Streams the reader's data in chunks of plainDataBufferSize, without Encrypt. With a
    ''' 150000-byte stream and a 65536-byte chunk size, the sends are 65536, 65536 and 18928 bytes.
    ''' </summary>
    Private Sub SendPlainData(ByVal handler As Socket, ByVal reader As BinaryReader)
        ' The total comes from the stream length, not the position, so the stream must be at its
        ' start when passed in.
        Dim bytesToSend As Long = reader.BaseStream.Length
        Dim byteData As Byte() = Nothing

        While bytesToSend > 0
            ' Chunks are counted by the amount requested, so the loop still ends even when
            ' ReadBytes returns fewer bytes.
            If bytesToSend > plainDataBufferSize Then
                byteData = reader.ReadBytes(plainDataBufferSize)
                bytesToSend -= plainDataBufferSize
            Else
                byteData = reader.ReadBytes(CInt(bytesToSend))
                bytesToSend -= bytesToSend
            End If

            ' Each chunk is a separate Send call. The client sees one continuous byte stream,
            ' ended when the socket closes.
            handler.Send(byteData)
        End While
    End Sub

    ''' <summary>
    ''' Serialises the whole DataSet, tables in order, as XML into memory and returns the bytes.
    ''' </summary>
    Private Function GetDataSetDataInByte(ByVal destDsLib As DataSet) As Byte()
        Using stream As New MemoryStream
            ' WriteXml writes data only, not the schema, so the client infers the tables from the
            ' element names.
            destDsLib.WriteXml(stream)
            ' The stream is rewound so ReadBytes starts at the first byte of the XML.
            stream.Seek(0, SeekOrigin.Begin)

            Using br As New BinaryReader(stream)
                If stream.Length > Int32.MaxValue Then
                    Return br.ReadBytes(MAX_SEND_BUFFER_SIZE)
                Else
                    Return br.ReadBytes(CInt(stream.Length))
                End If
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Sends the DataSet's XML in one call after Encrypt, so the whole reply is held in memory
    ''' first.
    ''' </summary>
    Private Sub SendDataSet(ByVal handler As Socket, ByVal destDsLib As DataSet)
        Try
            Dim byteData As Byte() = GetDataSetDataInByte(destDsLib)

            ' Errors are logged here and not rethrown, so callers go on to cache the set even when
            ' the send failed.
            handler.Send(Encrypt(byteData))
        Catch ex As Exception
            ServerLog.Log(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Opens the file read-only and streams it through SendPlainData; open or read errors are
    ''' logged and nothing is sent.
    ''' </summary>
    Private Sub SendFileData(ByVal handler As Socket, ByVal filePath As String)
        Try
            ' Both the stream and the reader are disposed when sending ends or fails.
            Using fstream As New FileStream(filePath, FileMode.Open, FileAccess.Read)
                Using br As New BinaryReader(fstream)
                    SendPlainData(handler, br)
                End Using
            End Using
        Catch ex As Exception
            ServerLog.Log("SendFileData error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Sends cached XML for a command and item and returns True only when cached bytes existed and
    ''' Send did not throw.
    ''' </summary>
    Private Function SendCachedXmlData(ByVal handler As Socket, ByVal cmd As Integer, ByVal itemId As String, ByVal username As String, ByVal required As Nullable(Of Boolean)) As Boolean
        Try
            Dim permissionValue As Integer = 0
            If required.HasValue Then
                permissionValue = 0
            End If

            ' The cache key is the command, the item id and the permission value.
            Dim xmlData As Byte() = Data.CvLibraryXmlCache.GetCachedLibraryXml(cmd, itemId, permissionValue)
            If xmlData IsNot Nothing Then
                ' The bytes go out as the cache returns them; Encrypt is not applied here.
                handler.Send(xmlData)

                Return True
            Else
                Return False
            End If
        Catch
            ' Any error counts as a miss, so the caller builds and sends a fresh reply.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Search variant keyed by command, permission value, keyword list and field list; the item id
    ''' is not part of the key.
    ''' </summary>
    Private Function SendCachedSearchXmlData(ByVal handler As Socket, ByVal cmd As Integer, ByVal itemId As String, ByVal username As String, ByVal required As Nullable(Of Boolean), ByVal searchKeywordList As List(Of String), ByVal searchFieldList As List(Of Search.CvSearchFields)) As Boolean
        Try
            Dim permissionValue As Integer = 0
            If required.HasValue Then
                permissionValue = 0
            End If

            ' Returns False on a miss or an error, and the caller then runs the search.
            Dim xmlData As Byte() = Data.CvLibraryXmlCache.GetCachedSearchXml(cmd, permissionValue, searchKeywordList, searchFieldList)
            If xmlData IsNot Nothing Then
                handler.Send(xmlData)

                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Index-search variant. When ranking is enabled the user name becomes part of the key, so each
    ''' user has separate cached results.
    ''' </summary>
    Private Function SendIndexSearchXmlData(ByVal handler As Socket, ByVal cmd As Integer, ByVal itemId As String, ByVal username As String, ByVal required As Nullable(Of Boolean), ByVal searchKeywordList As List(Of String), ByVal searchFieldList As List(Of Search.CvSearchFields)) As Boolean
        Try
            Dim permissionValue As Integer = 0
            If required.HasValue Then
                permissionValue = 0
            End If

            Dim xmlData As Byte() = Nothing

            ' The same RankingEnabled test is made when saving, so lookups and saves use matching
            ' keys.
            If Search.CvLibraryContentUsageManager.RankingEnabled Then
                xmlData = Data.CvLibraryXmlCache.GetIndexSearchXml(cmd, permissionValue, username, searchKeywordList, searchFieldList)
            Else
                xmlData = Data.CvLibraryXmlCache.GetIndexSearchXml(cmd, permissionValue, searchKeywordList, searchFieldList)
            End If
            If xmlData IsNot Nothing Then
                handler.Send(xmlData)

                Return True
            Else
                Return False
            End If
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stores the reply set under the same key SendCachedXmlData reads. Errors are ignored because
    ''' the reply has already been sent.
    ''' </summary>
    Private Sub SaveCachedXmlData(ByVal destDsLib As DataSet, ByVal cmd As Integer, ByVal itemId As String, ByVal username As String, ByVal required As Nullable(Of Boolean))
        Try
            Dim permissionValue As Integer = 0
            If required.HasValue Then
                permissionValue = 0
            End If

            ' The cache receives the DataSet itself, not the bytes that were sent.
            Data.CvLibraryXmlCache.SetCachedLibraryXml(cmd, itemId, permissionValue, destDsLib)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Search counterpart, keyed by the keyword and field lists. Errors are ignored.
    ''' </summary>
    Private Sub SaveCachedSearchXmlData(ByVal destDsLib As DataSet, ByVal cmd As Integer, ByVal itemId As String, ByVal username As String, ByVal required As Nullable(Of Boolean), ByVal searchKeywordList As List(Of String), ByVal searchFieldList As List(Of Search.CvSearchFields))
        Try
            Dim permissionValue As Integer = 0
            If required.HasValue Then
                permissionValue = 0
            End If

            Data.CvLibraryXmlCache.SetCachedSearchXml(cmd, permissionValue, searchKeywordList, searchFieldList, destDsLib)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Index-search counterpart; the user name is part of the key only when ranking is enabled.
    ''' </summary>
    Private Sub SaveIndexSearchXmlData(ByVal destDsLib As DataSet, ByVal cmd As Integer, ByVal itemId As String, ByVal username As String, ByVal required As Nullable(Of Boolean), ByVal searchKeywordList As List(Of String), ByVal searchFieldList As List(Of Search.CvSearchFields))
        Try
            Dim permissionValue As Integer = 0
            If required.HasValue Then
                permissionValue = 0
            End If

            ' Must use the same RankingEnabled test as SendIndexSearchXmlData, or cached entries
            ' would not be found.
            If Search.CvLibraryContentUsageManager.RankingEnabled Then
                Data.CvLibraryXmlCache.SetIndexSearchXml(cmd, permissionValue, username, searchKeywordList, searchFieldList, destDsLib)
            Else
                Data.CvLibraryXmlCache.SetIndexSearchXml(cmd, permissionValue, searchKeywordList, searchFieldList, destDsLib)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' When the permission value is missing, strips the record tables and puts a notice in the
    ''' school name. With a value present the set is left as it is.
    ''' </summary>
    Private Sub FilterRecordByLDAP(ByVal destDsLib As DataSet, ByVal username As String, ByVal required As Nullable(Of Boolean))
        Try
            ' An absent value is the signal here; True and False both leave the data untouched.
            If Not required.HasValue Then
                'If username has no permission on the records
                'Remove all the records
                ServerLog.Log("LDAP Server is offline")

                If destDsLib IsNot Nothing Then
                    ' Categories is only cleared, so its table and columns stay, while the five
                    ' record tables are removed entirely.
                    If destDsLib.Tables("Categories") IsNot Nothing Then
                        destDsLib.Tables("Categories").Clear()
                    End If
                    If destDsLib.Tables("Videos") IsNot Nothing Then
                        destDsLib.Tables.Remove("Videos")
                    End If
                    If destDsLib.Tables("Audio") IsNot Nothing Then
                        destDsLib.Tables.Remove("Audio")
                    End If
                    If destDsLib.Tables("ImageCollections") IsNot Nothing Then
                        destDsLib.Tables.Remove("ImageCollections")
                    End If
                    If destDsLib.Tables("LearningObjects") IsNot Nothing Then
                        destDsLib.Tables.Remove("LearningObjects")
                    End If
                    If destDsLib.Tables("PodcastChannels") IsNot Nothing Then
                        destDsLib.Tables.Remove("PodcastChannels")
                    End If
                End If

                ' Needs a SchoolName table with a row, which AddSchoolInfoTable adds. Without it
                ' the exception is logged and the notice is not set.
                destDsLib.Tables("SchoolName").Rows(0).Item(0) = "LDAP Server is offline"
                ' AcceptChanges makes the edits final, so the written XML holds the new values
                ' only.
                destDsLib.AcceptChanges()
            End If
        Catch ex As Exception
            ServerLog.Log(ex.ToString())
        End Try
    End Sub


    ''' <summary>
    ''' Check to see if the name is in the permission list
    ''' </summary>
    ''' <param name="username"></param>
    ''' <returns>True if that video is not accessible to the user</returns>
    ''' <remarks></remarks>
    Private Function PermissionRequired(ByVal username As String) As Nullable(Of Boolean)
        Return New Nullable(Of Boolean)(False)
    End Function

    ''' <summary>
    ''' Adds a one-row SchoolName table from the license, and FilterRecordByLDAP may later overwrite
    ''' that row.
    ''' </summary>
    Private Sub AddSchoolInfoTable(ByVal destDsLib As DataSet)
        Dim schoolInfoTable As New DataTable("SchoolName")
        schoolInfoTable.Columns.Add("Name")
        Dim schoolInfoRow As DataRow = schoolInfoTable.NewRow()

        Dim schoolName As String = LicenseKeyCheck.GetSchoolName()
        If String.IsNullOrEmpty(schoolName) Then
            ' Used when the license has no school name.
            schoolName = "Digital Library"
        End If
        schoolInfoRow(0) = schoolName
        schoolInfoTable.Rows.Add(schoolInfoRow)
        destDsLib.Tables.Add(schoolInfoTable)
    End Sub

    ''' <summary>
    ''' Adds a one-row Proxy table holding the configured proxy address, user name and password.
    ''' </summary>
    Private Sub AddProxyInfoTable(ByVal destDsLib As DataSet)
        Dim proxyTable As New DataTable("Proxy")
        proxyTable.Columns.Add("IPAddress")
        proxyTable.Columns.Add("Username")
        proxyTable.Columns.Add("Password")
        Dim proxyRow As DataRow = proxyTable.NewRow()
        proxyRow(0) = CVOptionReader.GetProxyIP()
        proxyRow(1) = CVOptionReader.GetProxyUsername()
        proxyRow(2) = CVOptionReader.GetProxyPassword()
        proxyTable.Rows.Add(proxyRow)
        destDsLib.Tables.Add(proxyTable)
    End Sub

    ''' <summary>
    ''' Adds a one-row WebStartPlus table with "1" or "0". Any error leaves the table out.
    ''' </summary>
    Private Sub AddWebStartPlusTable(ByVal destDsLib As DataSet)
        Try
            Dim webStartPlusTable As New DataTable("WebStartPlus")
            webStartPlusTable.Columns.Add("Available")
            Dim webStartPlusRow As DataRow = webStartPlusTable.NewRow()

            Dim webStartPlusAvailableFlag As Integer = 0
            ' The flag is read from Service1.
            If Service1.WebStartPlusAvailable Then webStartPlusAvailableFlag = 1
            webStartPlusRow(0) = webStartPlusAvailableFlag.ToString()
            webStartPlusTable.Rows.Add(webStartPlusRow)
            destDsLib.Tables.Add(webStartPlusTable)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Each table helper has two overloads: one runs a query on an OleDbConnection through
    ''' AddDataTable, the other fills the same table name from the library data source.
    ''' </summary>
    Private Sub AddCategoryTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection)
        Dim tableName As String = "Categories"
        Dim Query As String = "SELECT * from CV_Categories ORDER BY CategoryTitle;"

        AddDataTable(destDsLib, dbConn, Query, tableName)
    End Sub

    ''' <summary>
    ''' The table name becomes the element name in the XML sent to clients.
    ''' </summary>
    Private Sub AddCategoryTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource)
        Dim tableName As String = "Categories"

        LibraryDataSourceFillTable.AddCategoryTable(datasource, destDsLib, tableName)
    End Sub

    ''' <summary>
    ''' Ordered by ID so the series rows come in a stable order.
    ''' </summary>
    Private Sub AddSeriesTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection)
        Dim tableName As String = "CV_Series"
        Dim Query As String = "SELECT * FROM CV_Series ORDER BY ID ASC "

        AddDataTable(destDsLib, dbConn, Query, tableName)
    End Sub

    Private Sub AddSeriesTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource)
        Dim tableName As String = "CV_Series"

        LibraryDataSourceFillTable.AddSeriesTable(datasource, destDsLib, tableName)
    End Sub

    Private Sub AddTagTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection)
        Dim tableName As String = "CV_Tags"
        Dim Query As String = "SELECT * FROM CV_Tags ORDER BY ID ASC;"

        AddDataTable(destDsLib, dbConn, Query, tableName)
    End Sub

    Private Sub AddTagTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource)
        Dim tableName As String = "CV_Tags"

        LibraryDataSourceFillTable.AddTagTable(datasource, destDsLib, tableName)
    End Sub

    Private Sub AddTagMapTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection)
        Dim tableName As String = "CV_TagMaps"
        Dim Query As String = "SELECT * FROM CV_TagMaps ORDER BY VideoID, TagID ASC;"

        AddDataTable(destDsLib, dbConn, Query, tableName)
    End Sub

    Private Sub AddTagMapTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource)
        Dim tableName As String = "CV_TagMaps"

        LibraryDataSourceFillTable.AddTagMapTable(datasource, destDsLib, tableName)
    End Sub

    ''' <summary>
    ''' Query version only; SendVideoImage reads CoverImageFile from the first row of the
    ''' VideoDetails table.
    ''' </summary>
    Private Sub AddVideoDetailsTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection, ByVal recordID As Integer)
        Dim tableName As String = "VideoDetails"
        Dim Query As String = String.Format("SELECT * FROM CV_Videos WHERE ID={0} ORDER BY VideoTitle;", recordID)

        AddDataTable(destDsLib, dbConn, Query, tableName)
    End Sub

    ''' <summary>
    ''' Errors are swallowed, so a failure leaves the set without a Videos table.
    ''' </summary>
    Private Sub AddVideoTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource)
        Try
            Dim tableName As String = "Videos"

            LibraryDataSourceFillTable.AddVideoTable(datasource, destDsLib, tableName)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Selects CV_Videos rows with ObjectTypeID 3, only when audio is enabled; errors leave the
    ''' table out.
    ''' </summary>
    Private Sub AddAudioTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection)
        Try
            Dim tableName As String = "Audio"
            If CVOptionReader.LibrarySupportAudio() Then
                ' The image collection, learning object and podcast versions below differ only in
                ' ObjectTypeID (4, 5 and 6) and table name.
                Dim Query As String = "SELECT * FROM CV_Videos WHERE ObjectTypeID=3 ORDER BY VideoTitle;"
                AddDataTable(destDsLib, dbConn, Query, tableName)
            End If
        Catch
        End Try
    End Sub

    Private Sub AddAudioTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource)
        Try
            Dim tableName As String = "Audio"

            If CVOptionReader.LibrarySupportAudio() Then
                LibraryDataSourceFillTable.AddAudioTable(datasource, destDsLib, tableName)
            End If
        Catch
        End Try
    End Sub

    Private Sub AddImageCollectionTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection)
        Try
            Dim tableName As String = "ImageCollections"

            If CVOptionReader.LibrarySupportImageCollection() Then
                Dim Query As String = "SELECT * FROM CV_Videos WHERE ObjectTypeID=4 ORDER BY VideoTitle;"

                AddDataTable(destDsLib, dbConn, Query, tableName)
            End If
        Catch
        End Try
    End Sub

    Private Sub AddImageCollectionTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource)
        Try
            Dim tableName As String = "ImageCollections"

            If CVOptionReader.LibrarySupportImageCollection() Then
                LibraryDataSourceFillTable.AddImageCollectionTable(datasource, destDsLib, tableName)
            End If
        Catch
        End Try
    End Sub

    Private Sub AddLearningObjectTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection)
        Try
            Dim tableName As String = "LearningObjects"

            If CVOptionReader.LibrarySupportLearningObject() Then
                Dim Query As String = "SELECT * FROM CV_Videos WHERE ObjectTypeID=5 ORDER BY VideoTitle;"

                AddDataTable(destDsLib, dbConn, Query, tableName)
            End If
        Catch
        End Try
    End Sub

    Private Sub AddLearningObjectTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource)
        Try
            Dim tableName As String = "LearningObjects"

            If CVOptionReader.LibrarySupportLearningObject() Then
                LibraryDataSourceFillTable.AddLearningObjectTable(datasource, destDsLib, tableName)
            End If
        Catch
        End Try
    End Sub

    Private Sub AddPodcastTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection)
        Try
            Dim tableName As String = "PodcastChannels"
            If CVOptionReader.LibrarySupportPodcast() Then
                Dim Query As String = "SELECT * FROM CV_Videos WHERE ObjectTypeID=6 ORDER BY VideoTitle;"

                AddDataTable(destDsLib, dbConn, Query, tableName)
            End If
        Catch
        End Try
    End Sub

    Private Sub AddPodcastTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource)
        Try
            Dim tableName As String = "PodcastChannels"

            If CVOptionReader.LibrarySupportPodcast() Then
                LibraryDataSourceFillTable.AddPodcastTable(datasource, destDsLib, tableName)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Chapters of one record ordered by ChapterNumber, then ID.
    ''' </summary>
    Private Sub AddVideoChapterTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection, ByVal recordID As Integer)
        Dim tableName As String = "VideoChapters"
        ' recordID is an Integer, so only digits reach the query text.
        Dim Query As String = String.Format("SELECT * from CV_VideoChapters WHERE VideoId={0} ORDER BY ChapterNumber, ID;", recordID)

        AddDataTable(destDsLib, dbConn, Query, tableName)
    End Sub

    Private Sub AddVideoChapterTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource, ByVal recordID As Integer)
        Dim tableName As String = "VideoChapters"

        LibraryDataSourceFillTable.AddVideoChapterTable(datasource, destDsLib, tableName, recordID)
    End Sub

    Private Sub AddAudioChapterTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection, ByVal recordID As Integer)
        Dim tableName As String = "AudioChapters"
        Dim Query As String = String.Format("SELECT * from CV_AudioChapters WHERE AudioId={0} ORDER BY ChapterNumber, ID;", recordID)

        AddDataTable(destDsLib, dbConn, Query, tableName)
    End Sub

    Private Sub AddAudioChapterTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource, ByVal recordID As Integer)
        Dim tableName As String = "AudioChapters"

        LibraryDataSourceFillTable.AddAudioChapterTable(datasource, destDsLib, tableName, recordID)
    End Sub

    Private Sub AddImageFileTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection, ByVal recordID As Integer)
        Dim tableName As String = "ImageFiles"
        Dim Query As String = String.Format("SELECT * from CV_ImageFiles WHERE ImageID={0} ORDER BY ImageNumber, ID;", recordID)

        AddDataTable(destDsLib, dbConn, Query, tableName)
    End Sub

    Private Sub AddImageFileTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource, ByVal recordID As Integer)
        Dim tableName As String = "ImageFiles"

        LibraryDataSourceFillTable.AddImageFileTable(datasource, destDsLib, tableName, recordID)
    End Sub

    Private Sub AddLearningObjectFileTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection, ByVal recordID As Integer)
        Dim tableName As String = "LearningObjectFiles"
        Dim Query As String = String.Format("SELECT * from CV_LearningObjectFiles WHERE LearningObjectID={0};", recordID)

        AddDataTable(destDsLib, dbConn, Query, tableName)
    End Sub

    Private Sub AddLearningObjectFileTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource, ByVal recordID As Integer)
        Dim tableName As String = "LearningObjectFiles"

        LibraryDataSourceFillTable.AddLearningObjectFileTable(datasource, destDsLib, tableName, recordID)
    End Sub

    Private Sub AddPodcastEpisodeTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection, ByVal recordID As Integer)
        Dim tableName As String = "PodcastEpisode"
        ' Episodes are ordered newest first by PublishDate.
        Dim Query As String = String.Format("SELECT * from CV_PodcastEpisodes WHERE VideoId={0} ORDER BY PublishDate DESC;", recordID)

        AddDataTable(destDsLib, dbConn, Query, tableName)
    End Sub

    Private Sub AddPodcastEpisodeTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource, ByVal recordID As Integer)
        Dim tableName As String = "PodcastEpisode"

        LibraryDataSourceFillTable.AddPodcastEpisodeTable(datasource, destDsLib, tableName, recordID)
    End Sub

    Private Sub AddResourceTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection, ByVal recordID As Integer)
        Dim tableName As String = "Resources"
        ' Resources of one record ordered by ResourceOrder, then ID.
        Dim Query As String = String.Format("SELECT * from CV_Resources WHERE VideoId={0} ORDER BY ResourceOrder, ID;", recordID)

        AddDataTable(destDsLib, dbConn, Query, tableName)
    End Sub

    Private Sub AddResourceTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource, ByVal recordID As Integer)
        Dim tableName As String = "Resources"

        LibraryDataSourceFillTable.AddResourceTable(datasource, destDsLib, tableName, recordID)
    End Sub

    Private Sub AddLessonTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource)
        Dim tableName As String = "Lessons"

        LibraryDataSourceFillTable.AddLessonTable(datasource, destDsLib, tableName)
    End Sub

    Private Sub AddLessonCategoryTable(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource)
        Dim tableName As String = "LessonCategories"

        LibraryDataSourceFillTable.AddLessonCategoryTable(datasource, destDsLib, tableName)
    End Sub

    ''' <summary>
    ''' When audio is enabled, adds the lesson's audio chapter rows, then a details table for
    ''' records found through lesson resources (for the values 2 and 22) and child records. Errors
    ''' leave the tables out.
    ''' </summary>
    Private Sub AddLessonAudioTables(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource, ByVal lessonID As Integer)
        Try
            If CVOptionReader.LibrarySupportAudio() Then
                Dim tableName As String = "AudioChapterDetails"
                LibraryDataSourceFillTable.AddLessonAudioChapterTable(datasource, destDsLib, tableName, lessonID)

                Dim recordIDList As New List(Of Integer)
                ' The three ID lists are concatenated without removing repeats before
                ' AddRecordTable runs.
                recordIDList.AddRange(LibraryDataSourceGetData.GetLessonResourceRecordIDList(datasource, lessonID, 2, ClkPackage.ObjectType.Audio))
                recordIDList.AddRange(LibraryDataSourceGetData.GetLessonResourceRecordIDList(datasource, lessonID, 22, ClkPackage.ObjectType.Audio))
                recordIDList.AddRange(LibraryDataSourceGetData.GetLessonChildRecordIDList(datasource, lessonID, ClkPackage.ObjectType.Audio))

                Dim recordTable As String = "AudioDetails"
                LibraryDataSourceFillTable.AddRecordTable(datasource, destDsLib, recordTable, recordIDList)
            End If
        Catch
        End Try
    End Sub

    Private Sub AddLessonImageCollectionTables(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource, ByVal lessonID As Integer)
        Try
            If CVOptionReader.LibrarySupportImageCollection() Then
                Dim tableName As String = "ImageFileDetails"
                LibraryDataSourceFillTable.AddLessonImageFileTable(datasource, destDsLib, tableName, lessonID)

                Dim recordIDList As New List(Of Integer)
                recordIDList.AddRange(LibraryDataSourceGetData.GetLessonResourceRecordIDList(datasource, lessonID, 2, ClkPackage.ObjectType.ImageCollection))
                recordIDList.AddRange(LibraryDataSourceGetData.GetLessonResourceRecordIDList(datasource, lessonID, 22, ClkPackage.ObjectType.ImageCollection))
                recordIDList.AddRange(LibraryDataSourceGetData.GetLessonChildRecordIDList(datasource, lessonID, ClkPackage.ObjectType.ImageCollection))

                Dim recordTable As String = "ImageCollectionDetails"
                LibraryDataSourceFillTable.AddRecordTable(datasource, destDsLib, recordTable, recordIDList)
            End If
        Catch
        End Try
    End Sub

    Private Sub AddLessonLearningObjectTables(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource, ByVal lessonID As Integer)
        Try
            If CVOptionReader.LibrarySupportLearningObject() Then
                Dim tableName As String = "LearningObjectFileDetails"
                LibraryDataSourceFillTable.AddLessonLearningObjectFileTable(datasource, destDsLib, tableName, lessonID)

                Dim recordIDList As New List(Of Integer)
                recordIDList.AddRange(LibraryDataSourceGetData.GetLessonResourceRecordIDList(datasource, lessonID, 2, ClkPackage.ObjectType.LearningObject))
                recordIDList.AddRange(LibraryDataSourceGetData.GetLessonResourceRecordIDList(datasource, lessonID, 22, ClkPackage.ObjectType.LearningObject))
                recordIDList.AddRange(LibraryDataSourceGetData.GetLessonChildRecordIDList(datasource, lessonID, ClkPackage.ObjectType.LearningObject))

                Dim recordTable As String = "LearningObjectDetails"
                LibraryDataSourceFillTable.AddRecordTable(datasource, destDsLib, recordTable, recordIDList)
            End If
        Catch
        End Try
    End Sub

    Private Sub AddLessonPodcastTables(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource, ByVal lessonID As Integer)

        Try
            If CVOptionReader.LibrarySupportPodcast() Then
                Dim tableName As String = "PodcastEpisodeDetails"
                LibraryDataSourceFillTable.AddLessonPodcastEpisodeTable(datasource, destDsLib, tableName, lessonID)

                Dim recordIDList As New List(Of Integer)
                recordIDList.AddRange(LibraryDataSourceGetData.GetLessonResourceRecordIDList(datasource, lessonID, 2, ClkPackage.ObjectType.Podcast))
                recordIDList.AddRange(LibraryDataSourceGetData.GetLessonResourceRecordIDList(datasource, lessonID, 22, ClkPackage.ObjectType.Podcast))
                recordIDList.AddRange(LibraryDataSourceGetData.GetLessonChildRecordIDList(datasource, lessonID, ClkPackage.ObjectType.Podcast))

                Dim recordTable As String = "PodcastDetails"
                LibraryDataSourceFillTable.AddRecordTable(datasource, destDsLib, recordTable, recordIDList)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Video counterpart of AddLessonAudioTables. It has no option check, so the video tables are
    ''' attempted for every lesson.
    ''' </summary>
    Private Sub AddLessonVideoTables(ByVal destDsLib As DataSet, ByVal datasource As LibraryDataSource, ByVal lessonID As Integer)

        Try
            Dim tableName As String = "ChapterDetails"
            LibraryDataSourceFillTable.AddLessonVideoChapterTable(datasource, destDsLib, tableName, lessonID)

            Dim recordIDList As New List(Of Integer)
            recordIDList.AddRange(LibraryDataSourceGetData.GetLessonResourceRecordIDList(datasource, lessonID, 2, ClkPackage.ObjectType.Video))
            recordIDList.AddRange(LibraryDataSourceGetData.GetLessonResourceRecordIDList(datasource, lessonID, 22, ClkPackage.ObjectType.Video))
            recordIDList.AddRange(LibraryDataSourceGetData.GetLessonChildRecordIDList(datasource, lessonID, ClkPackage.ObjectType.Video))

            Dim recordTable As String = "VideoDetails"
            LibraryDataSourceFillTable.AddRecordTable(datasource, destDsLib, recordTable, recordIDList)
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Runs a query into a named table of the set. Errors are swallowed, so a failed query leaves
    ''' no table.
    ''' </summary>
    Private Sub AddDataTable(ByVal destDsLib As DataSet, ByVal dbConn As OleDbConnection, ByVal sql As String, ByVal tableName As String)
        Try
            ' Thirty seconds before the command times out.
            Using myCommand = New OleDbCommand(sql, dbConn)
                myCommand.CommandTimeout = 30

                Using myAdapter = New OleDbDataAdapter()
                    myAdapter.SelectCommand = myCommand
                    ' Fill opens a closed connection itself and closes it afterwards, which is why
                    ' the callers may pass a connection they have already closed.
                    myAdapter.Fill(destDsLib, tableName)
                End Using
            End Using
        Catch
        End Try
    End Sub


    ''' <summary>
    ''' Builds a one-row table named tableName with the record columns as strings, with ID "-1",
    ''' CategoryID "0", PermissionValue "0" and other fields empty.
    ''' </summary>
    Private Function CreateDummyTable(ByVal tableName As String) As DataTable
        Dim dta As DataTable
        Dim dr As DataRow

        dta = New DataTable(tableName)
        dta.Columns.Add("ID")
        dta.Columns.Add("CategoryID")
        dta.Columns.Add("VideoTitle")
        dta.Columns.Add("CoverImageFile")
        dta.Columns.Add("Duration")
        dta.Columns.Add("ProdYear")
        dta.Columns.Add("ItemCode")
        dta.Columns.Add("Description")
        dta.Columns.Add("GradeLevel")
        dta.Columns.Add("PermissionValue")

        dr = dta.NewRow
        ' The -1 ID marks this row as a placeholder record.
        dr(0) = "-1"
        dr(1) = "0"
        dr(2) = ""
        dr(3) = ""
        dr(4) = ""
        dr(5) = ""
        dr(6) = ""
        dr(7) = ""
        dr(8) = ""
        dr(9) = "0"
        dta.Rows.Add(dr)
        dta.AcceptChanges()

        Return dta
    End Function


    ''' <summary>
    ''' Get a list of IPv4 addresses.
    ''' </summary>
    ''' <returns>A list of IPv4 addresses.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetInterNetworkAddressList() As List(Of IPAddress)
        ' Lists this host's IPv4 addresses in the order DNS returns them; NicIndex in
        ' CreateLocalEndPoint indexes this list.
        Dim ipHostInfo As IPHostEntry = Dns.GetHostEntry(Dns.GetHostName())

        'default Ethernet connection will be the first in the list
        Dim ipAddressQuery As IEnumerable(Of IPAddress) = Nothing
        ' Only InterNetwork (IPv4) addresses are kept; IPv6 entries are dropped.
        ipAddressQuery = From addr In ipHostInfo.AddressList Where addr.AddressFamily = Sockets.AddressFamily.InterNetwork Select addr

        If ipAddressQuery Is Nothing Then
            Return New List(Of IPAddress)
        End If

        ' The list is a copy, so later changes to the DNS data do not affect it.
        Return ipAddressQuery.ToList()
    End Function

    ''' <summary>
    ''' A sub to close a socket connection. It try to terminate incoming packets and stops the receiving
    ''' thread before closing the socket connection.
    ''' </summary>
    ''' <param name="socket"></param>
    ''' <remarks></remarks>
    Public Shared Sub CloseSocket(ByVal socket As Socket)
        ' Shutdown, Close and Dispose each run in their own Try, so a failure in one, such as
        ' Shutdown on a listener that was never connected, does not skip the others. Nothing is
        ' ignored.
        Try
            If socket IsNot Nothing Then
                socket.Shutdown(SocketShutdown.Both)
            End If
        Catch
        End Try

        Try
            If socket IsNot Nothing Then
                socket.Close()
            End If
        Catch
        End Try

        ' Dispose runs even after Close has already released the socket, and any error it raises
        ' is swallowed.
        Try
            If socket IsNot Nothing Then
                socket.Dispose()
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Initialize the additional services.
    ''' </summary>
    ''' <param name="parentProvider">The parent service provider.</param>
    ''' <remarks></remarks>
    Public Sub InitializeServices(ByVal parentProvider As IServiceProvider)
        ' Must run before StartListening. Calling it again replaces the container without
        ' disposing the previous one.
        services = New ServiceContainer(parentProvider)
    End Sub

    ''' <summary>
    ''' Execute a non-query database command. Return number if success, -1 if exception occurs.
    ''' </summary>
    ''' <param name="dbConn"></param>
    ''' <param name="query"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function ExecuteNonQueryUnsafe(ByVal dbConn As OleDbConnection, ByVal query As String) As Integer
        ' Returns the affected row count, or -1 when the command throws; the error goes to the
        ' console only.
        Try
            Using command = New OleDbCommand(query, dbConn)
                command.CommandTimeout = 30

                ' The command is disposed on both the normal and the exception path.
                Return command.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Console.WriteLine(ex.ToString())

            ' Callers treat a negative result as failure.
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Execute a non-query database command and return a value. 
    ''' </summary>
    ''' <typeparam name="TRETURN">The return typer.</typeparam>
    ''' <param name="dbConn">The database connection.</param>
    ''' <param name="query">The query command.</param>
    ''' <returns>The result value.</returns>
    ''' <remarks></remarks>
    Private Function ExecuteScalarUnsafe(Of TRETURN)(ByVal dbConn As OleDbConnection, ByVal query As String) As TRETURN
        ' Runs a query and converts the first column of the first row to TRETURN.
        Try
            Using command = New OleDbCommand(query, dbConn)
                command.CommandTimeout = 30

                Dim result As Object = command.ExecuteScalar()

                ' No result row returns the default of TRETURN, which is 0 for Integer.
                If result Is Nothing Then
                    Return Nothing
                Else
                    ' A DBNull result cannot convert to Integer, so CType throws and the Catch
                    ' returns 0 as well.
                    Return CType(result, TRETURN)
                End If
            End Using
        Catch ex As Exception
            Console.WriteLine(ex.ToString())

            Return Nothing
        End Try
    End Function

    Private Sub RegisterEchoRequest(ByVal serverState As SyncServerState)
        Dim echoService As IEchoService = Me.GetService(Of IEchoService)()

        If echoService IsNot Nothing Then
            ' Registers the listening endpoint with the echo service, with a TimeSpan of one
            ' minute. The returned Guid is kept on the state for unregistering.
            Dim guid As Guid = echoService.Register(serverState.EndPoint, New TimeSpan(0, 1, 0))
            serverState.EchoGuid = guid
        End If
    End Sub

    ''' <summary>
    ''' Called from StartListening's Finally. It does nothing when no echo service is registered.
    ''' </summary>
    Private Sub UnregisterEchoRequest(ByVal serverState As SyncServerState)
        Dim echoService As IEchoService = Me.GetService(Of IEchoService)()

        If echoService IsNot Nothing Then
            Dim guid As Guid = serverState.EchoGuid

            ' Uses the Guid stored by RegisterEchoRequest on the same state object.
            echoService.Unregister(guid)
        End If
    End Sub
End Class
