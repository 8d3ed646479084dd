Imports System.Net.Sockets
Imports System.Net
Imports System.IO
Imports Microsoft.Win32
Imports FenviNor.Log
Imports ElvaRia.Resources
Imports System.Linq
Imports System.ComponentModel.Design
Imports ElvaRia.Upload.Components

''' <summary>
''' Form that also acts as an IServiceProvider, so the data source object configured in btnOK_Click
''' is found through the container built in the constructor.
''' </summary>
Public Class ServerDetails
    Implements IServiceProvider
    ''' <summary>
    ''' False while a worker thread is filling or checking the fields, set back to True in each
    ''' worker's Finally. The TextChanged handlers test it so that text the code writes during a
    ''' refresh does not enable Apply or clear the server name; only edits made after a refresh
    ''' finishes do.
    ''' </summary>
    Private blRefreshDone As Boolean = False
    ''' <summary>
    ''' The server IP shown when the form was filled. Cancel writes it back to LibraryMain.serverIP,
    ''' because updateStatus overwrites that global with an unconfirmed address while it checks a
    ''' server.
    ''' </summary>
    Private originalServerIP As String

    ''' <summary>
    ''' Paths filled from the SyncSocket results in remote-client mode, then copied into the path
    ''' text boxes for display.
    ''' </summary>
    Private dataPath As String
    Private LibraryDatabasePath As String
    ''' <summary>
    ''' Set by updateStatus to whether the TCP connect to the service port succeeded.
    ''' </summary>
    Private isRenvoVelServerOnline As Boolean

    ''' <summary>
    ''' The socket being connected in updateStatus, shared with the ConnectionTimeOutCheck thread so
    ''' that thread can close it; the watcher sets it back to Nothing after closing it.
    ''' </summary>
    Private elvariaSocket As Socket

    'Added to check for local cache
    Private isLocalCacheExisted As Boolean = False
    ''' <summary>
    ''' Local cache path reported by SyncSocket in client mode. The field above is set True only
    ''' when a non-empty cache path is found, and every cache check, save and prompt in this class
    ''' is skipped while it is False.
    ''' </summary>
    Private localCacheDataPath As String = Nothing

    ''' <summary>
    ''' This machine's host name, used to build the default UNC paths and the share paths offered in
    ''' the remote-admin prompts.
    ''' </summary>
    Private ipHostName As String
    Private ipHostInfo As IPHostEntry
    ''' <summary>
    ''' Address chosen from the resolved IPv4 list by LibraryMain.NICindex, shown as the server IP
    ''' in local-manager mode.
    ''' </summary>
    Private ipAddress As IPAddress
    Private localEndPoint As IPEndPoint

    Private isBadConnection As Boolean = False

    ''' <summary>
    ''' The single background worker. StartProcess stops the previous one before assigning a new
    ''' thread here, so at most one refresh runs at a time.
    ''' </summary>
    Private hdlProc As Threading.Thread

    ''' <summary>
    ''' Created in the constructor with the caller's provider as its parent, so lookups this
    ''' container cannot answer fall through to that provider.
    ''' </summary>
    Private services As ServiceContainer

    ''' <summary>
    ''' Returns Nothing when no container has been created; otherwise the container answers or
    ''' defers to its parent provider.
    ''' </summary>
    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        If services Is Nothing Then Return Nothing

        Return services.GetService(serviceType)
    End Function

    ''' <summary>
    ''' InitializeComponent runs first so every control exists before any handler or worker can
    ''' touch it.
    ''' </summary>
    Public Sub New(ByVal parentProvider As IServiceProvider)
        InitializeComponent()
        services = New ServiceContainer(parentProvider)
    End Sub

    ''' <summary>
    ''' The setup work runs on a worker thread because DNS lookups, the ping and the TCP connect can
    ''' block for seconds and would otherwise hold up the form's first paint.
    ''' </summary>
    Private Sub ServerDetails_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
      Handles MyBase.Load
        StartProcess(New Threading.ThreadStart(AddressOf InitializeServerInfo))
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, _
      ByVal e As System.EventArgs) Handles btnOK.Click
        ' Waits for any running refresh so ValidateData reads the fields that refresh has filled
        ' rather than half-cleared ones.
        WaitForRefreshDone()
        If ValidateData() = True Then
            ' The local manager only saves the remote-admin path settings. A remote client saves
            ' the server IP and name and also copies the three paths into the LibraryMain globals
            ' for the rest of the program.
            If LibraryMain.isLocalManager Then
                saveRemotePathData()
            Else
                saveIPAddressData()
                LibraryMain.LibraryDatabasePath = databaseLocationTextBox.Text
                LibraryMain.DataPath = dataLocationTextBox.Text
                LibraryMain.LocalCachePath = txtLocalCacheLocation.Text
            End If
            ' Set in both modes once validation has passed.
            LibraryMain.hasValidDataSource = True

            Try
                Using cvnet As New FenviNor.CvNetEx
                    ' The data source service takes its paths from the CvNetEx getters rather than
                    ' from the text boxes. An empty local cache directory falls back to the binary
                    ' directory. Any exception here, including a missing service, is logged and
                    ' the dialog still closes.
                    With Me.GetService(Of ElvaRia.Data.Local.DirectLibraryDataSource)()
                        .BinaryDirPath = cvnet.GetLibraryServerDataPath
                        .DatabaseFilePath = cvnet.GetLibraryServerDatabasePath
                        .LocalCacheDirPath = cvnet.GetLibraryServerLocalCachePath
                        If (String.IsNullOrEmpty(.LocalCacheDirPath)) Then
                            .LocalCacheDirPath = .BinaryDirPath
                        End If
                    End With
                End Using

            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{13E240B4-A079-4AEC-B1D8-AA852F32FAAD}")
            End Try

            Close()

            Me.DialogResult = DialogResult.OK

        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, _
      ByVal e As System.EventArgs) Handles btnCancel.Click
        ' Only the global IP needs undoing, because the registry and the other LibraryMain values
        ' are written only by OK or Apply.
        LibraryMain.serverIP = originalServerIP
        Close()
    End Sub

    ''' <summary>
    ''' Runs the same check as a server IP change, on a new worker that replaces any refresh still
    ''' running.
    ''' </summary>
    Private Sub updateStatusButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updateStatusButton.Click
        StartProcess(New Threading.ThreadStart(AddressOf RefreshServerInfo))
    End Sub

    ''' <summary>
    ''' Main status check: resets the labels to "?", validates the IP text, pings it, probes the
    ''' service port, then fetches the paths from the server (client mode) or rechecks the local
    ''' share paths (manager mode). Every early Return still passes through the Finally, which
    ''' restores the cursor and sets blRefreshDone back to True.
    ''' </summary>
    Private Sub updateStatus()
        Dim mellaLixIPString As String = Nothing
        Dim mellaLixIPAddress As IPAddress
        Dim renvoVelEndpoint As IPEndPoint
        Dim serviceSocket As Socket

        Dim checkServerThread As Threading.Thread = Nothing
        Try
            blRefreshDone = False
            Me.Cursor = Cursors.WaitCursor

            mellaLixIPString = serverIPAddressTextBox.Text
            mellaLixIPString = mellaLixIPString.Trim

            serverNameErrorPictureBox.Visible = False
            statusLabel.ForeColor = System.Drawing.Color.Black
            statusLabel.Text = String.Format("Ping {0}: ?", mellaLixIPString)
            libraryStatusLabel.ForeColor = System.Drawing.Color.Black
            libraryStatusLabel.Text = "ElvaRia Publisher Service: ?"

            ' In client mode the old paths are cleared first, so paths from a previous server
            ' never remain on screen when a later step returns early.
            If LibraryMain.isLocalManager = False Then
                databaseLocationTextBox.Text = String.Empty
                dataLocationTextBox.Text = String.Empty
                txtLocalCacheLocation.Text = String.Empty
            End If

            Try
                If (mellaLixIPString.Split(New Char() {"."c}).Length <> 4) Then
                    ipAddressErrorPictureBox.Visible = True
                    Return
                End If
                mellaLixIPAddress = IPAddress.Parse(mellaLixIPString)
                ipAddressErrorPictureBox.Visible = False
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{A4631150-DF8D-48AB-B6D1-4454992C550A}")
                ipAddressErrorPictureBox.Visible = True
                Return
            End Try
            Try
                Using pinger As New System.Net.NetworkInformation.Ping
                    ' A failed ping clears the paths and disables the path group, but the method
                    ' still goes on to try the service port.
                    If pinger.Send(mellaLixIPAddress).Status = System.Net.NetworkInformation.IPStatus.Success Then
                        statusLabel.ForeColor = System.Drawing.Color.Green
                        statusLabel.Text = String.Format("Ping {0}: Successful", mellaLixIPString)
                    Else
                        statusLabel.ForeColor = System.Drawing.Color.Red
                        statusLabel.Text = String.Format("Fail to ping server at {0}", mellaLixIPString)
                        databaseLocationTextBox.Text = String.Empty
                        dataLocationTextBox.Text = String.Empty
                        txtLocalCacheLocation.Text = String.Empty
                        networkPathGroupBox.Enabled = False
                    End If
                End Using
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{F8E3C4E6-452B-4225-AEDE-ABA07A1B660A}")
                statusLabel.ForeColor = System.Drawing.Color.Red
                statusLabel.Text = "Ping not permitted with current user account"
            End Try

            Try
                ' The same library server port as in ValidateData and in InitializeServerInfo.
                renvoVelEndpoint = New IPEndPoint(mellaLixIPAddress, CvWebConstants.LIBRARY_SERVER_SERVICE_PORT)

                ' IPv4 TCP socket. These timeouts govern Send and Receive calls. The blocking
                ' Connect below is limited instead by the watcher thread, which closes the socket
                ' if it is still unconnected when its wait ends, so Connect fails and control goes
                ' to the offline branch.
                serviceSocket = New Socket(AddressFamily.InterNetwork, _
                  SocketType.Stream, ProtocolType.IP)

                Try
                    serviceSocket.SetSocketOption(SocketOptionLevel.Socket, _
                      SocketOptionName.SendTimeout, 2000)
                    serviceSocket.SetSocketOption(SocketOptionLevel.Socket, _
                       SocketOptionName.ReceiveTimeout, 2000)

                    ' The socket is stored in elvariaSocket before the watcher starts, so the
                    ' watcher always finds it. The watcher's wait is short, so a server slower
                    ' than that to accept is reported Offline.
                    checkServerThread = New Threading.Thread(AddressOf ConnectionTimeOutCheck)
                    checkServerThread.Priority = System.Threading.ThreadPriority.BelowNormal
                    elvariaSocket = serviceSocket

                    checkServerThread.Start()

                    serviceSocket.Connect(renvoVelEndpoint)
                    ' When Connect returns first, the watcher is aborted before it can close a
                    ' socket that is already connected.
                    checkServerThread.Abort()

                    libraryStatusLabel.ForeColor = System.Drawing.Color.Green
                    libraryStatusLabel.Text = "ElvaRia Publisher Service: Online"
                    isRenvoVelServerOnline = True
                    networkPathGroupBox.Enabled = True

                Catch connectEx As Exception
                    FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(connectEx, , "{5AA2E715-61CB-419B-B678-3A1AADE98921}")

                    libraryStatusLabel.ForeColor = System.Drawing.Color.Red
                    libraryStatusLabel.Text = "ElvaRia Publisher Service: Offline"
                    isRenvoVelServerOnline = False
                    networkPathGroupBox.Enabled = False
                    checkServerThread.Abort()
                    serviceSocket.Close()
                    Return

                End Try
                ' The connection is only a reachability probe; no data is exchanged before it is
                ' closed.
                serviceSocket.Close()

            Catch socketEx As Exception
                ' Failure to build the endpoint or socket is logged and leaves the service label
                ' at "?".
                FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(socketEx, , "{E73B7450-A77E-4A64-B1D3-29165D1192AD}")
                Return

            End Try

            ' The global server IP is set before the SyncSocket calls, which is why
            ' btnCancel_Click restores it.
            If LibraryMain.isLocalManager = False Then
                LibraryMain.serverIP = mellaLixIPString
                Dim sync As SyncSocket = New SyncSocket
                ' The values StartConnection19, StartConnection18 and StartConnection37 return are
                ' used as the data, database and local cache paths. An empty result is handled
                ' below.
                dataPath = sync.StartConnection19
                LibraryDatabasePath = sync.StartConnection18()
                localCacheDataPath = sync.StartConnection37

                databaseLocationTextBox.Text = LibraryDatabasePath
                dataLocationTextBox.Text = dataPath

                ' An empty cache path sets isLocalCacheExisted to False, which turns off the cache
                ' checks in ValidateData and the save of the cache path.
                If String.IsNullOrEmpty(localCacheDataPath) Then
                    txtLocalCacheLocation.Text = String.Empty
                    isLocalCacheExisted = False
                Else
                    isLocalCacheExisted = True
                    lblLocalCachePath.Enabled = True
                    txtLocalCacheLocation.Enabled = True
                    txtLocalCacheLocation.Text = localCacheDataPath
                End If

                ' Both paths empty means the server does not allow remote administration. If only
                ' one is empty, the branch below runs and shows the error icon for the empty one,
                ' because the existence tests return False for an empty path.
                If String.IsNullOrEmpty(dataPath) AndAlso String.IsNullOrEmpty(LibraryDatabasePath) Then
                    networkPathInstructionsLabel.ForeColor = Color.Red
                    networkPathInstructionsLabel.Text = "ElvaRia Publisher Service at the specified address does not currently allow remote administration. Please contact your system administrator if remote access to the ElvaRia Publisher Service is required."
                Else
                    networkPathInstructionsLabel.ForeColor = Color.Black
                    networkPathInstructionsLabel.Text = "The following network paths are used to manage the ElvaRia Publisher Service remotely. These UNC paths must be configured using ElvaRia Publisher to allow remotely access to the video database and binary data repository."

                    If isDataPathAccessible(dataPath) = False Then
                        dataPathErrorPictureBox.Visible = True
                    Else
                        dataPathErrorPictureBox.Visible = False
                    End If
                    If isDatabaseAccessible(LibraryDatabasePath) = False Then
                        databaseErrorPictureBox.Visible = True
                    Else
                        databaseErrorPictureBox.Visible = False
                    End If

                    If (Not String.IsNullOrEmpty(localCacheDataPath)) Then
                        If isDataPathAccessible(localCacheDataPath) = False Then
                            picLocalCachePathError.Visible = True
                        Else
                            picLocalCachePathError.Visible = False
                        End If
                    End If
                End If

                sync = Nothing

            Else
                ' In manager mode the share paths are only rechecked while remote admin is on.
                ' These checks may append "CVDB.mdb" or a trailing "\" to the boxes.
                If allowRemoteAdminCheckBox.Checked Then
                    checkDatabaseLocation()
                    checkDataLocation()
                    CheckLocalCacheLocation()
                End If
            End If

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{2BF5EBB7-4D49-4245-97B6-30849ED28157}")

        Finally
            blRefreshDone = True
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Busy-waits for about 50 ms (500000 ticks at 100 ns each) on a below-normal thread. It then
    ''' closes elvariaSocket if that socket is set and not connected.
    ''' </summary>
    Private Sub ConnectionTimeOutCheck()
        Try
            ' Spins on Date.Now instead of sleeping. updateStatus aborts this thread inside the
            ' loop whenever Connect finishes first.
            Dim dt As Date = Date.Now
            Dim ticksTimeOut As Long = dt.Ticks + 500000

            Do
                dt = Date.Now
            Loop While dt.Ticks < ticksTimeOut

            ' Does nothing when elvariaSocket is Nothing.
            If (Not (elvariaSocket Is Nothing)) Then
                ' A socket that has already connected is left open for updateStatus to close. Only
                ' one still waiting on Connect is closed here.
                If (elvariaSocket.Connected = False) Then
                    elvariaSocket.Close()
                    elvariaSocket = Nothing
                End If
            End If

        Catch exception As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(exception, , "{933C6E02-8D41-42B6-A2B5-34F61766AF57}")
        End Try
    End Sub

    ''' <summary>
    ''' A typed IP change means the displayed server name no longer matches, so the name is cleared.
    ''' During a refresh the flag is False, so when the code fills the IP from a name lookup the
    ''' name is kept.
    ''' </summary>
    Private Sub serverIPAddressTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles serverIPAddressTextBox.TextChanged
        If blRefreshDone Then
            serverNameTextBox.Text = ""
            serverNameLabel.Enabled = False
            applyButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Leaving the IP box starts a new check; StartProcess first stops any check still running.
    ''' </summary>
    Private Sub serverIPAddressTextBox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles serverIPAddressTextBox.Leave
        StartProcess(New Threading.ThreadStart(AddressOf UpdateServerInfoByServerIP))
    End Sub

    ''' <summary>
    ''' Leaving the name box resolves the name to an IP and then checks that IP on a worker thread.
    ''' </summary>
    Private Sub serverNameTextBox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles serverNameTextBox.Leave
        StartProcess(New Threading.ThreadStart(AddressOf UpdateServerInfoByServerName))
    End Sub

    Private Sub serverNameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles serverNameTextBox.TextChanged
        If blRefreshDone Then
            serverNameLabel.Enabled = True
            applyButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Runs the same validation as OK but keeps the dialog open, and disables Apply until the next
    ''' edit. Unlike OK, client mode here does not copy the paths into LibraryMain or set
    ''' hasValidDataSource.
    ''' </summary>
    Private Sub applyButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles applyButton.Click
        WaitForRefreshDone()
        If ValidateData() = True Then
            applyButton.Enabled = False
            If LibraryMain.isLocalManager Then
                ' Save to remote data source path settings to registry
                saveRemotePathData()
            Else
                ' Save IP address and server name settings onto registry
                saveIPAddressData()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Opens the library's HKLM key for writing and stores the name and IP text as typed. Any
    ''' failure shows the permission message and closes the dialog; this includes the case where
    ''' OpenSubKey returns Nothing because the key is absent and SetValue then throws.
    ''' </summary>
    Private Sub saveIPAddressData()
        Dim ipRegKey As RegistryKey = Nothing

        Try
            ipRegKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library", True)
            ipRegKey.SetValue("remoteServerName", serverNameTextBox.Text)
            ipRegKey.SetValue("remoteServerIP", serverIPAddressTextBox.Text)
        Catch ex As Exception
            MsgBox("ElvaRia Publisher was unable to save these details to the Windows system registry as the current user account does not have the required permissions to alter Local Machine registry keys.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            Me.Close()
        Finally
            If ipRegKey IsNot Nothing Then
                ipRegKey.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' Stores the remote-admin paths in the HKLM key. The cache path is written only when a cache
    ''' exists, so no empty cache entry is created.
    ''' </summary>
    Private Sub saveRemotePathData()
        Dim ipRegKey As RegistryKey = Nothing
        Dim allowRemoteAdminStrValue As Integer = 0

        Try
            ipRegKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library", True)
            ipRegKey.SetValue("remoteDatabasePath", databaseLocationTextBox.Text)
            ipRegKey.SetValue("remoteDataPath", dataLocationTextBox.Text)
            If isLocalCacheExisted Then
                ipRegKey.SetValue("remoteLocalCachePath", txtLocalCacheLocation.Text)
            End If

            ' Stored as the text "1" or "0" because InitializeServerInfo compares the value read
            ' back with the string "1".
            If allowRemoteAdminCheckBox.Checked Then
                allowRemoteAdminStrValue = 1
            Else
                allowRemoteAdminStrValue = 0
            End If
            ipRegKey.SetValue("allowRemoteAdmin", allowRemoteAdminStrValue.ToString())

        Catch ex As Exception
            MsgBox("ElvaRia Publisher was unable to access the Windows system registry. Error: -1004" & ControlChars.Cr & ControlChars.Cr & _
              "Please restart ElvaRia Publisher after confirming that you have sufficient security permissions to access the system registry." & ControlChars.Cr & ControlChars.Cr & _
              "Please contact your system administrator." & ControlChars.Cr & ControlChars.Cr & _
              "If this problem persists, please contact ElvaRia.", MsgBoxStyle.Critical, "ElvaRia Publisher")
            ' After a failure the dialog stays open; this call only repaints the refresh button.
            updateStatusButton.Refresh()

        Finally
            If ipRegKey IsNot Nothing Then
                ipRegKey.Close()
            End If
        End Try

    End Sub

    Private Sub databaseLocationButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim fileDialog As OpenFileDialog = New OpenFileDialog

        fileDialog.Multiselect = False
        fileDialog.Filter = "ElvaRia Database (CVDB.mdb)|CVDB.mdb"
        fileDialog.InitialDirectory = databaseLocationTextBox.Text & "CVDB.mdb"

        If fileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            databaseLocationTextBox.Text = fileDialog.FileName
            applyButton.Enabled = True
        End If

    End Sub

    Private Sub dataLocationButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim directorySubFolders As String()
        Dim boolContainsFile As Boolean = False
        Dim boolContainsResource As Boolean = False
        Dim boolContainsAudio As Boolean = False
        Dim boolContainsLearningObject As Boolean = False
        Dim boolContainsImage As Boolean = False
        Dim boolContainsCoverImage As Boolean = False
        Dim directoryBrowser As New FolderBrowserDialog

        directoryBrowser.ShowNewFolderButton = False

        directoryBrowser.SelectedPath = dataLocationTextBox.Text

        If (directoryBrowser.ShowDialog() = Windows.Forms.DialogResult.OK) Then
            directorySubFolders = Directory.GetDirectories(directoryBrowser.SelectedPath)

            For Each subFolder As String In directorySubFolders
                If subFolder.EndsWith("\Files") Then boolContainsFile = True
                If subFolder.EndsWith("\Resources") Then boolContainsResource = True
                If subFolder.EndsWith("\Audio") Then boolContainsAudio = True
                If subFolder.EndsWith("\LearningObjects") Then boolContainsLearningObject = True
                If subFolder.EndsWith("\Images") Then boolContainsImage = True
                If subFolder.EndsWith("\CoverImages") Then boolContainsCoverImage = True
            Next

            If boolContainsFile And boolContainsResource And boolContainsImage And boolContainsAudio And boolContainsLearningObject And boolContainsCoverImage Then
                dataLocationTextBox.Text = directoryBrowser.SelectedPath
                applyButton.Enabled = True
            Else
                Dim errorMsg As String = ""
                If boolContainsFile = False Then errorMsg = errorMsg & "Could not locate the folder: " & dataLocationTextBox.Text & "Files\" & vbCrLf
                If boolContainsResource = False Then errorMsg = errorMsg & "Could not locate the folder: " & dataLocationTextBox.Text & "Resources\" & vbCrLf
                If boolContainsAudio = False Then errorMsg = errorMsg & "Could not locate the folder: " & dataLocationTextBox.Text & "Audio\" & vbCrLf
                If boolContainsLearningObject = False Then errorMsg = errorMsg & "Could not locate the folder: " & dataLocationTextBox.Text & "LearningObjects\" & vbCrLf
                If boolContainsImage = False Then errorMsg = errorMsg & "Could not locate the folder: " & dataLocationTextBox.Text & "Images\" & vbCrLf
                If boolContainsCoverImage = False Then errorMsg = errorMsg & "Could not locate the folder: " & dataLocationTextBox.Text & "CoverImages\" & vbCrLf

                MsgBox("The selected path is not a valid ElvaRia binary data path." & vbCrLf & vbCrLf & errorMsg, , "ElvaRia")
            End If
        End If

    End Sub

    ''' <summary>
    ''' The three path boxes share one rule: only edits made after a refresh finishes enable Apply.
    ''' </summary>
    Private Sub databaseLocationTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles databaseLocationTextBox.TextChanged
        If blRefreshDone Then
            applyButton.Enabled = True
        End If
    End Sub

    Private Sub dataLocationTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dataLocationTextBox.TextChanged
        If blRefreshDone Then
            applyButton.Enabled = True
        End If
    End Sub

    Private Sub txtLocalCacheLocation_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLocalCacheLocation.TextChanged
        If blRefreshDone Then
            applyButton.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Also runs when InitializeServerInfo sets Checked from the registry, because setting Checked
    ''' raises CheckStateChanged. At that moment blRefreshDone is False, so Apply stays disabled,
    ''' but the path checks and share prompts below can still appear during load.
    ''' </summary>
    Private Sub allowRemoteAdminCheckBox_CheckStateChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles allowRemoteAdminCheckBox.CheckStateChanged
        Dim boolDbExists As Boolean
        Dim boolDataExists As Boolean

        If blRefreshDone Then
            applyButton.Enabled = True
        End If

        ' Checked unlocks the path boxes and browse buttons, then checks each path and offers to
        ' create a missing network share. The cache controls unlock only when a cache exists.
        If allowRemoteAdminCheckBox.Checked Then
            databaseLocationTextBox.ReadOnly = False
            dataLocationTextBox.ReadOnly = False
            browseDatabaseButton.Enabled = True
            browseBinaryDataPathButton.Enabled = True
            If isLocalCacheExisted Then
                txtLocalCacheLocation.ReadOnly = False
                btnBrowseLocalCachePath.Enabled = True
            End If

            boolDbExists = checkDatabaseLocation()
            boolDataExists = checkDataLocation()

            If boolDbExists = False Then
                ' The offered share covers the parent folder of LibraryMain.LibraryDatabasePath,
                ' the local database location, not the folder typed in the box. Its name ends in
                ' "$", which makes it a hidden Windows share.
                If MsgBox("Would you like ElvaRia Publisher to create a network share at:" & vbCrLf & vbCrLf & _
                          "  " & Directory.GetParent(LibraryMain.LibraryDatabasePath).FullName() & vbCrLf & vbCrLf & _
                          "with the name:" & vbCrLf & vbCrLf & _
                          "  \\" & ipHostName & "\ElvaRia$", _
                          MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "ElvaRia Publisher") = MsgBoxResult.Yes Then

                    ' A return value of 0 from CreateShare is treated as success. Only then is the
                    ' box set to the new UNC path and rechecked; the data location is checked
                    ' again so the test below uses a fresh result.
                    If NetworkShareHelper.CreateShare(True, "ElvaRia$", Directory.GetParent(LibraryMain.LibraryDatabasePath).FullName()) = 0 Then
                        MsgBox("A new network share has been created at the following location: " & vbCrLf & vbCrLf & _
                                    "  " & Directory.GetParent(LibraryMain.LibraryDatabasePath).FullName() & vbCrLf & vbCrLf & _
                                    "Please use Windows Explorer to restrict read/write access only to ElvaRia Publisher users.", _
                                    MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                        databaseLocationTextBox.Text = "\\" & ipHostName & "\ElvaRia$\CVDB.mdb"
                        checkDatabaseLocation()
                        boolDataExists = checkDataLocation()
                    End If
                    ' Brings the form back to the front after the message boxes.
                    Me.Activate()
                End If
            End If

            If boolDataExists = False Then
                ' Trim("\") strips the backslashes before one is added back, so "D:\Data\" is
                ' shown and shared as "D:\Data".
                If MsgBox("Would you like ElvaRia Publisher to create a network share at:" & vbCrLf & vbCrLf & _
                          "  " & LibraryMain.DataPath.Trim("\") & "\" & vbCrLf & vbCrLf & _
                          "with the name:" & vbCrLf & vbCrLf & _
                          "  \\" & ipHostName & "\ElvaRiaData$", _
                          MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "ElvaRia Publisher") = MsgBoxResult.Yes Then

                    If NetworkShareHelper.CreateShare(True, "ElvaRiaData$", LibraryMain.DataPath.Trim("\")) = 0 Then
                        MsgBox("A new network share has been created at the following location: " & vbCrLf & vbCrLf & _
                                    "  " & LibraryMain.DataPath.Trim("\") & "\" & vbCrLf & vbCrLf & _
                                    "Please use Windows Explorer to restrict read/write access only to ElvaRia Publisher users.", _
                                    MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                        dataLocationTextBox.Text = "\\" & ipHostName & "\ElvaRiaData$"
                        checkDataLocation()
                    End If
                    Me.Activate()
                End If
            End If

            ' Check local cache path
            If isLocalCacheExisted Then
                ' CheckLocalCacheLocation returns False when no cache exists, so the surrounding
                ' isLocalCacheExisted test is what prevents a cache share prompt in that case.
                If CheckLocalCacheLocation() = False Then

                    If MsgBox("Would you like ElvaRia Publisher to create a network share at:" & vbCrLf & vbCrLf & _
                                "  " & LibraryMain.LocalCachePath.Trim("\") & "\" & vbCrLf & vbCrLf & _
                                "with the name:" & vbCrLf & vbCrLf & _
                                "  \\" & ipHostName & "\ElvaRiaLocalCache$", _
                                MsgBoxStyle.YesNo Or MsgBoxStyle.Question, "ElvaRia Publisher") = MsgBoxResult.Yes Then

                        If NetworkShareHelper.CreateShare(True, "ElvaRiaLocalCache$", LibraryMain.LocalCachePath.Trim("\")) = 0 Then
                            MsgBox("A new network share has been created at the following location: " & vbCrLf & vbCrLf & _
                                        "  " & LibraryMain.LocalCachePath.Trim("\") & "\" & vbCrLf & vbCrLf & _
                                        "Please use Windows Explorer to restrict read/write access only to ElvaRia Publisher users.", _
                                        MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                            txtLocalCacheLocation.Text = "\\" & ipHostName & "\ElvaRiaLocalCache$"
                            CheckLocalCacheLocation()
                        End If
                        Me.Activate()
                    End If
                End If
            End If

        Else
            ' Unchecked locks every path control and hides the error icons, because paths that
            ' cannot be edited are not validated.
            databaseLocationTextBox.ReadOnly = True
            dataLocationTextBox.ReadOnly = True
            txtLocalCacheLocation.ReadOnly = True
            browseDatabaseButton.Enabled = False
            browseBinaryDataPathButton.Enabled = False
            btnBrowseLocalCachePath.Enabled = False
            databaseErrorPictureBox.Visible = False
            dataPathErrorPictureBox.Visible = False
            picLocalCachePathError.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' File.Exists returns False for a directory, an empty string or Nothing, so an empty database
    ''' path counts as inaccessible.
    ''' </summary>
    Private Function isDatabaseAccessible(ByVal path As String) As Boolean
        If System.IO.File.Exists(path) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Directory.Exists returns False for a file path, an empty string or Nothing.
    ''' </summary>
    Private Function isDataPathAccessible(ByVal path As String) As Boolean
        If Directory.Exists(path) = True Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The Leave handlers recheck a path only while remote admin is on, the only time the boxes are
    ''' editable.
    ''' </summary>
    Private Sub databaseLocationTextBox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles databaseLocationTextBox.Leave
        If allowRemoteAdminCheckBox.Checked Then
            checkDatabaseLocation()
        End If
    End Sub

    ''' <summary>
    ''' Makes the box end in the database file name, then tests that the file exists and sets the
    ''' error icon to match. The suffix test ignores case. "\\h\share" becomes "\\h\share\CVDB.mdb",
    ''' "\\h\share\" gains only "CVDB.mdb", and "X\cvdb.MDB" is left alone. Changing the box raises
    ''' TextChanged, which enables Apply once no refresh is running.
    ''' </summary>
    Private Function checkDatabaseLocation() As Boolean
        Try
            If databaseLocationTextBox.Text.ToLower.EndsWith("cvdb.mdb") = False Then
                If databaseLocationTextBox.Text.EndsWith("\") Then
                    databaseLocationTextBox.Text = databaseLocationTextBox.Text & "CVDB.mdb"
                Else
                    databaseLocationTextBox.Text = databaseLocationTextBox.Text & "\CVDB.mdb"
                End If
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{93B1E935-76C0-488D-BFB2-92CB94A6F6D0}")
        End Try

        Try
            If System.IO.File.Exists(databaseLocationTextBox.Text) Then
                databaseErrorPictureBox.Visible = False
                Return True
            Else
                databaseErrorPictureBox.Visible = True
                Return False
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{1F4CBBA1-E90D-4F55-B60F-362B2B1EDED2}")
            databaseErrorPictureBox.Visible = True
            Return False
        End Try

    End Function

    Private Sub dataLocationTextBox_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dataLocationTextBox.Leave
        If allowRemoteAdminCheckBox.Checked Then
            checkDataLocation()
        End If
    End Sub

    ''' <summary>
    ''' Adds a trailing "\" and then requires the root, Files, Resources and CoverImages folders.
    ''' This is a lighter test than ValidateData, which also checks Audio, Images and
    ''' LearningObjects. The non-short-circuit And means every Directory.Exists call runs.
    ''' </summary>
    Private Function checkDataLocation() As Boolean

        If dataLocationTextBox.Text.EndsWith("\") = False Then
            dataLocationTextBox.Text = dataLocationTextBox.Text & "\"
        End If

        Try
            If Directory.Exists(dataLocationTextBox.Text) And _
            Directory.Exists(dataLocationTextBox.Text & "\Files\") And _
            Directory.Exists(dataLocationTextBox.Text & "\Resources\") And _
            Directory.Exists(dataLocationTextBox.Text & "\CoverImages\") Then
                dataPathErrorPictureBox.Visible = False
                Return True
            Else
                dataPathErrorPictureBox.Visible = True
                Return False
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{F231BB2D-6B03-4938-99D3-99A737773D0D}")
            dataPathErrorPictureBox.Visible = True
            Return False
        End Try

    End Function

    Private Sub txtLocalCacheLocation_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtLocalCacheLocation.Leave
        If allowRemoteAdminCheckBox.Checked Then
            CheckLocalCacheLocation()
        End If
    End Sub

    ''' <summary>
    ''' Returns False with no side effects when no cache exists. Otherwise it adds a trailing "\"
    ''' and sets the icon by whether the folder exists.
    ''' </summary>
    Private Function CheckLocalCacheLocation() As Boolean
        If Not isLocalCacheExisted Then
            Return False
        End If

        If txtLocalCacheLocation.Text.EndsWith("\") = False Then
            txtLocalCacheLocation.Text = txtLocalCacheLocation.Text & "\"
        End If

        Try
            If Directory.Exists(txtLocalCacheLocation.Text) Then
                picLocalCachePathError.Visible = False
                Return True
            Else
                picLocalCachePathError.Visible = True
                Return False
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{8E5E30F0-EDA9-4C83-8290-3B7DA9C06023}")
            picLocalCachePathError.Visible = True
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Two independent checks. In client mode the first failure shows a message and returns False.
    ''' In manager mode with remote admin on, the paths are normalized and the user is asked to
    ''' confirm any path that cannot be reached. Manager mode without remote admin returns True
    ''' without any checks.
    ''' </summary>
    Private Function ValidateData() As Boolean
        Dim strIPAddress As String = Nothing
        Dim ipaddr As IPAddress
        Dim randomNumber As Int32
        Dim sqlStr As String = Nothing
        Dim conn As System.Data.OleDb.OleDbConnection
        Dim cmd As OleDb.OleDbCommand

        Try
            strIPAddress = serverIPAddressTextBox.Text.Trim()
            If LibraryMain.isLocalManager = False Then
                'Check if the IP address is missing. If so, warn and quit.
                If (String.IsNullOrEmpty(strIPAddress)) Then
                    MsgBox("The IP address of ElvaRia Publisher Service must be valid.", MsgBoxStyle.Information, "ElvaRia Publisher")
                    Return False
                End If

                Try
                    ipaddr = IPAddress.Parse(strIPAddress)
                Catch argEx As Exception
                    MsgBox("The IP address of ElvaRia Publisher Service must be valid.", MsgBoxStyle.Information, "ElvaRia Publisher")
                    Return False
                End Try
                Try
                    ' A plain blocking connect with no watcher thread. It runs on the UI thread,
                    ' so the dialog waits until Connect succeeds or fails.
                    Dim endpt As New IPEndPoint(ipaddr, CvWebConstants.LIBRARY_SERVER_SERVICE_PORT)
                    Dim tmpElvariaSocket As New Socket(AddressFamily.InterNetwork, _
                      SocketType.Stream, ProtocolType.IP)
                    Try
                        tmpElvariaSocket.Connect(endpt)
                    Catch failConnEx As Exception
                        tmpElvariaSocket.Close()
                        MsgBox("Could not connect to ElvaRia Publisher Service." & vbNewLine & vbNewLine & _
                          "Please ensure that it is online.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                        Return False
                    End Try
                    tmpElvariaSocket.Close()

                Catch socketEx As Exception
                    MsgBox("Could not connect to ElvaRia Publisher Service." & vbNewLine & vbNewLine & _
                      "Please ensure that it is online.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False
                End Try

                'Check if database or datapath missing
                If String.IsNullOrEmpty(databaseLocationTextBox.Text) OrElse String.IsNullOrEmpty(dataLocationTextBox.Text.Trim) Then
                    MsgBox("ElvaRia Publisher Service at the specified address does not currently allow remote administration." & vbNewLine & vbNewLine & _
                      "Please contact your system administrator if remote access to the ElvaRia Publisher Service is required.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False
                End If

                ' Check if database file exists
                If System.IO.File.Exists(databaseLocationTextBox.Text) = False Then
                    MsgBox("The following location could not be accessed:" & vbNewLine & vbNewLine & _
                      databaseLocationTextBox.Text, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False
                End If

                ' Check if the data folder path exists
                If System.IO.Directory.Exists(dataLocationTextBox.Text.Trim()) = False Then
                    MsgBox("The following location could not be accessed:" & vbNewLine & vbNewLine & _
                      dataLocationTextBox.Text.Trim(), MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False
                End If

                ' Check if the binary data subfolders exist
                If System.IO.Directory.Exists(dataLocationTextBox.Text.Trim() & "\Files\") = False Then
                    MsgBox("The following directory could not be located:" & vbNewLine & vbNewLine & _
                      dataLocationTextBox.Text.Trim() & "\Files\", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False
                End If
                If System.IO.Directory.Exists(dataLocationTextBox.Text.Trim() & "\Resources\") = False Then
                    MsgBox("The following directory could not be located:" & vbNewLine & vbNewLine & _
                      dataLocationTextBox.Text.Trim() & "\Resources\", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False
                End If
                If System.IO.Directory.Exists(dataLocationTextBox.Text.Trim() & "\Audio\") = False Then
                    MsgBox("The following directory could not be located:" & vbNewLine & vbNewLine & _
                      dataLocationTextBox.Text.Trim() & "\Audio\", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False
                End If
                If System.IO.Directory.Exists(dataLocationTextBox.Text.Trim() & "\Images\") = False Then
                    MsgBox("The following directory could not be located:" & vbNewLine & vbNewLine & _
                      dataLocationTextBox.Text.Trim() & "\Images\", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False
                End If
                If System.IO.Directory.Exists(dataLocationTextBox.Text.Trim() & "\LearningObjects\") = False Then
                    MsgBox("The following directory could not be located:" & vbNewLine & vbNewLine & _
                      dataLocationTextBox.Text.Trim() & "\LearningObjects\", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False
                End If
                If System.IO.Directory.Exists(dataLocationTextBox.Text.Trim() & "\CoverImages\") = False Then
                    MsgBox("The following directory could not be located:" & vbNewLine & vbNewLine & _
                      dataLocationTextBox.Text.Trim() & "\CoverImages\", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False
                End If

                ' Check if the local cache folder path exists
                If isLocalCacheExisted Then
                    If Not System.IO.Directory.Exists(txtLocalCacheLocation.Text.Trim()) Then
                        MsgBox("The following directory could not be located:" & vbNewLine & vbNewLine & _
                          txtLocalCacheLocation.Text.Trim(), MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                        Return False
                    End If
                End If

                'Test write to check the permission is granted or not
                'Create random number between 0 and 10000
                Randomize()
                ' One random name is reused for all six write tests. CInt rounds halves to even,
                ' so Rnd() = 0.12345 gives 1234.5, which becomes 1234, and the test file is
                ' "1234.test" in each folder.
                randomNumber = CInt((Rnd() * 10000))
                Try
                    Dim testwriter As StreamWriter = New StreamWriter(dataLocationTextBox.Text & "\Files\" & _
                      randomNumber.ToString() & ".test")

                    testwriter.Write("Test write")
                    testwriter.Close()
                    ' The attributes are reset to Normal before Delete so a read-only attribute on
                    ' the new file cannot block its removal.
                    System.IO.File.SetAttributes(dataLocationTextBox.Text & "\Files\" & randomNumber.ToString() & ".test", IO.FileAttributes.Normal)
                    System.IO.File.Delete(dataLocationTextBox.Text & "\Files\" & randomNumber.ToString() & ".test")

                Catch writeEx As Exception

                    ' TrimEnd("\") avoids a doubled separator in the message, so "\\h\data\" is
                    ' shown as "\\h\data\Files\".
                    MsgBox("The following location is not writable from this computer:" & vbNewLine & vbNewLine & _
                      dataLocationTextBox.Text.TrimEnd("\") & "\Files\" & vbNewLine & vbNewLine & _
                      "Please ensure that the ElvaRia Publisher PC allows you to write to this remote location." & _
                      vbNewLine & vbNewLine & "For more information please visit " & ElvaRia.Resources.HelpSupport, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False

                End Try

                Try
                    Dim testwriter As StreamWriter = New StreamWriter(dataLocationTextBox.Text & "\Resources\" & _
                      randomNumber.ToString() & ".test")
                    testwriter.Write("Test write")
                    testwriter.Close()

                    System.IO.File.SetAttributes(dataLocationTextBox.Text & "\Resources\" & randomNumber.ToString() & ".test", IO.FileAttributes.Normal)
                    System.IO.File.Delete(dataLocationTextBox.Text & "\Resources\" & randomNumber.ToString() & ".test")

                Catch writeEx As Exception

                    MsgBox("The following location is not writable from this computer:" & vbNewLine & vbNewLine & _
                      dataLocationTextBox.Text.TrimEnd("\") & "\Resources\" & vbNewLine & vbNewLine & _
                      "Please ensure that the ElvaRia Publisher PC allows you to write to this remote location." & _
                      vbNewLine & vbNewLine & "For more information please visit " & ElvaRia.Resources.HelpSupport, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False

                End Try

                Try
                    Dim testwriter As StreamWriter = New StreamWriter(dataLocationTextBox.Text & "\CoverImages\" & _
                      randomNumber.ToString() & ".test")
                    testwriter.Write("Test write")
                    testwriter.Close()

                    System.IO.File.SetAttributes(dataLocationTextBox.Text & "\CoverImages\" & randomNumber.ToString() & ".test", IO.FileAttributes.Normal)
                    System.IO.File.Delete(dataLocationTextBox.Text & "\CoverImages\" & randomNumber.ToString() & ".test")

                Catch writeEx As Exception

                    MsgBox("The following location is not writable from this computer:" & vbNewLine & vbNewLine & _
                      dataLocationTextBox.Text.TrimEnd("\") & "\CoverImages\" & vbNewLine & vbNewLine & _
                      "Please ensure that the ElvaRia Publisher PC allows you to write to this remote location." & _
                      vbNewLine & vbNewLine & "For more information please visit " & ElvaRia.Resources.HelpSupport, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False

                End Try

                Try
                    Dim testwriter As StreamWriter = New StreamWriter(dataLocationTextBox.Text & "\Audio\" & _
                      randomNumber.ToString() & ".test")
                    testwriter.Write("Test write")
                    testwriter.Close()

                    System.IO.File.SetAttributes(dataLocationTextBox.Text & "\Audio\" & randomNumber.ToString() & ".test", IO.FileAttributes.Normal)
                    System.IO.File.Delete(dataLocationTextBox.Text & "\Audio\" & randomNumber.ToString() & ".test")

                Catch writeEx As Exception

                    MsgBox("The following location is not writable from this computer:" & vbNewLine & vbNewLine & _
                      dataLocationTextBox.Text.TrimEnd("\") & "\Audio\" & vbNewLine & vbNewLine & _
                      "Please ensure that the ElvaRia Publisher PC allows you to write to this remote location." & _
                      vbNewLine & vbNewLine & "For more information please visit " & ElvaRia.Resources.HelpSupport, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False

                End Try

                Try
                    Dim testwriter As StreamWriter = New StreamWriter(dataLocationTextBox.Text & "\Images\" & _
                      randomNumber.ToString() & ".test")
                    testwriter.Write("Test write")
                    testwriter.Close()

                    System.IO.File.SetAttributes(dataLocationTextBox.Text & "\Images\" & randomNumber.ToString() & ".test", IO.FileAttributes.Normal)
                    System.IO.File.Delete(dataLocationTextBox.Text & "\Images\" & randomNumber.ToString() & ".test")

                Catch writeEx As Exception

                    MsgBox("The following location is not writable from this computer:" & vbNewLine & vbNewLine & _
                      dataLocationTextBox.Text.TrimEnd("\") & "\Images\" & vbNewLine & vbNewLine & _
                      "Please ensure that the ElvaRia Publisher PC allows you to write to this remote location." & _
                      vbNewLine & vbNewLine & "For more information please visit " & ElvaRia.Resources.HelpSupport, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False

                End Try

                Try

                    Dim testwriter As StreamWriter = New StreamWriter(dataLocationTextBox.Text & "\LearningObjects\" & _
                      randomNumber.ToString() & ".test")
                    testwriter.Write("Test write")
                    testwriter.Close()

                    System.IO.File.SetAttributes(dataLocationTextBox.Text & "\LearningObjects\" & randomNumber.ToString() & ".test", IO.FileAttributes.Normal)
                    System.IO.File.Delete(dataLocationTextBox.Text & "\LearningObjects\" & randomNumber.ToString() & ".test")

                Catch writeEx As Exception

                    MsgBox("The following location is not writable from this computer:" & vbNewLine & vbNewLine & _
                      dataLocationTextBox.Text.TrimEnd("\") & "\LearningObjects\" & vbNewLine & vbNewLine & _
                      "Please ensure that the ElvaRia Publisher PC allows you to write to this remote location." & _
                      vbNewLine & vbNewLine & "For more information please visit " & ElvaRia.Resources.HelpSupport, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False

                End Try

                ' Test update ElvaRia database 
                sqlStr = "UPDATE CV_Options SET OptionValue = OptionValue" & _
                    " WHERE OptionTitle = 'ServerAutoStart';"

                ' This test is a real write. It writes the ServerAutoStart option back with its
                ' current value in the chosen database.
                Dim db As New Database(databaseLocationTextBox.Text)
                ' A Nothing connection is reported as an unreachable database before any command
                ' is built.
                conn = db.GetConnection

                If conn Is Nothing Then
                    MsgBox("ElvaRia database file at the following location is not accessible from this computer:" & vbNewLine & vbNewLine & _
                     databaseLocationTextBox.Text, MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Return False
                End If
                cmd = New OleDb.OleDbCommand(sqlStr, conn)

                Try
                    cmd.Connection.Open()
                    ' Success means only that Open and ExecuteNonQuery did not throw. A table with
                    ' no matching row still passes, because the affected row count is not checked.
                    Dim intAffectedRows As Int32 = cmd.ExecuteNonQuery()

                Catch updateEx As Exception
                    ' On failure the connection is closed and disposed before the message, so the
                    ' database file is not left open.
                    conn.Close()
                    conn.Dispose()

                    MsgBox("ElvaRia database file at the following location is not updatable from this computer:" & vbNewLine & vbNewLine & _
                     databaseLocationTextBox.Text & vbNewLine & vbNewLine & _
                     "Please ensure that the ElvaRia Publisher PC allows you to write to this remote location." & _
                     vbNewLine & vbNewLine & "For more information please visit " & ElvaRia.Resources.HelpSupport, MsgBoxStyle.Exclamation, "ElvaRia Publisher")

                    Return False
                End Try

                cmd.Connection.Close()
                conn.Close()
                conn.Dispose()
            End If

            ' Manager-mode normalization repeats checkDatabaseLocation's suffix rule and
            ' checkDataLocation's trailing "\", so the saved values have the same form as the
            ' boxes after a Leave check.
            If LibraryMain.isLocalManager = True AndAlso allowRemoteAdminCheckBox.Checked Then

                If Not (dataLocationTextBox.Text.EndsWith("\")) Then
                    dataLocationTextBox.Text = dataLocationTextBox.Text & "\"
                End If

                Try
                    If databaseLocationTextBox.Text.ToLower.EndsWith("cvdb.mdb") = False Then
                        If databaseLocationTextBox.Text.EndsWith("\") Then
                            databaseLocationTextBox.Text = databaseLocationTextBox.Text & "CVDB.mdb"
                        Else
                            databaseLocationTextBox.Text = databaseLocationTextBox.Text & "\CVDB.mdb"
                        End If
                    End If
                Catch ex As Exception
                    FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{F189C3DC-EF58-469C-AC88-FBACCCB4B820}")
                End Try


                Try
                    ' The database, data and local cache paths are not required to be accessible here,
                    ' so the user can still save the remote path setting even though those paths
                    ' are not shared correctly.

                    If Not isDatabaseAccessible(databaseLocationTextBox.Text) Then
                        If MsgBox("ElvaRia database could not be accessed at the following location:" & vbNewLine & vbNewLine & _
                                  databaseLocationTextBox.Text & vbNewLine & vbNewLine & _
                                  "Do you still wish to save this location?", _
                                  MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "ElvaRia Publisher") = MsgBoxResult.No Then

                            Return False
                        End If
                    End If
                Catch ex As Exception
                    FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{9CF252B7-BCA3-43CE-B52E-130AA5091DC7}")
                End Try

                Try
                    If Not isDataPathAccessible(dataLocationTextBox.Text) Then
                        If MsgBox("ElvaRia data path could not be accessed at the following location:" & vbNewLine & vbNewLine & _
                                  dataLocationTextBox.Text & vbNewLine & vbNewLine & _
                                  "Do you still wish to save this location?", _
                                  MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "ElvaRia Publisher") = MsgBoxResult.No Then
                            Return False
                        End If
                    End If
                Catch ex As Exception
                    FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{DA3A1444-CC6F-4597-8776-45516811E925}")
                End Try

                If isLocalCacheExisted Then
                    Try
                        If Not isDataPathAccessible(txtLocalCacheLocation.Text) Then
                            If MsgBox("ElvaRia local cache path could not be accessed at the following location:" & vbNewLine & vbNewLine & _
                                      txtLocalCacheLocation.Text & vbNewLine & vbNewLine & _
                                      "Do you still wish to save this location?", _
                                      MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "ElvaRia Publisher") = MsgBoxResult.No Then
                                Return False
                            End If
                        End If
                    Catch ex As Exception
                        FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{A7DA8ED1-4490-42D2-9321-3984E2E89C7A}")
                    End Try
                End If

            End If

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{4E5B112D-FB3E-4DB8-B8F1-FBCAC43ABFC0}")
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Client-mode setup: reads the library key read-only, gets the paths from SyncSocket, and
    ''' fills the server name and IP from the registry. It runs just before updateStatus. Its
    ''' Finally sets blRefreshDone to True, so the flag reads True briefly between the two calls
    ''' until updateStatus clears it again.
    ''' </summary>
    Private Sub UpdateInitial()
        Dim ipRegKey As RegistryKey = Nothing
        Try
            Me.Cursor = Cursors.WaitCursor
            If LibraryMain.isLocalManager = False Then
                Try
                    ipRegKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")
                Catch ex As Exception
                    MsgBox("ElvaRia Publisher was unable to access the Windows system registry. Error: -1004" & ControlChars.Cr & ControlChars.Cr & _
                      "Please restart ElvaRia after confirming that you have sufficient security permissions to access the system registry." & ControlChars.Cr & ControlChars.Cr & _
                      "Please contact your system administrator." & ControlChars.Cr & ControlChars.Cr & _
                      "If this problem persists, please contact ElvaRia.", MsgBoxStyle.Critical, "ElvaRia Publisher")
                    Me.Close()
                End Try

                Dim sync As SyncSocket = New SyncSocket
                ' The database path is requested only when a data path came back; otherwise it is
                ' set empty so the no-remote-admin branch below applies.
                dataPath = sync.StartConnection19

                If String.IsNullOrEmpty(dataPath) Then
                    LibraryDatabasePath = String.Empty
                Else
                    LibraryDatabasePath = sync.StartConnection18()
                End If
                localCacheDataPath = sync.StartConnection37

                If Not (String.IsNullOrEmpty(localCacheDataPath)) Then
                    isLocalCacheExisted = True
                    lblLocalCachePath.Enabled = True
                    txtLocalCacheLocation.Enabled = True
                End If

                sync = Nothing

                ' Besides the warning, this case removes the path boxes from the tab order, since
                ' they have nothing to edit.
                If String.IsNullOrEmpty(dataPath) AndAlso String.IsNullOrEmpty(LibraryDatabasePath) Then
                    networkPathInstructionsLabel.ForeColor = Color.Red
                    networkPathInstructionsLabel.Text = "ElvaRia Publisher Service at the specified address does not currently allow remote administration. " & _
                      "Please contact your system administrator if remote access to ElvaRia Publisher Service is required."
                    databaseLocationTextBox.TabStop = False
                    dataLocationTextBox.TabStop = False

                Else
                    If isDataPathAccessible(dataPath) = False Then
                        dataPathErrorPictureBox.Visible = True
                    End If
                    If isDatabaseAccessible(LibraryDatabasePath) = False Then
                        databaseErrorPictureBox.Visible = True
                    End If
                End If

                ' GetValue returns Nothing for a missing value, which shows as empty text and
                ' greys the name label.
                serverNameTextBox.Text = ipRegKey.GetValue("remoteServerName")
                If serverNameTextBox.Text = "" Then
                    serverNameLabel.Enabled = False
                End If
                serverIPAddressTextBox.Text = ipRegKey.GetValue("remoteServerIP")
                ' The IP read from the registry becomes the value Cancel restores.
                originalServerIP = serverIPAddressTextBox.Text

                databaseLocationTextBox.Text = LibraryDatabasePath
                dataLocationTextBox.Text = dataPath

            End If

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{7028A695-2B8A-41BB-A39E-7F94CF722CF1}")
        Finally
            If ipRegKey IsNot Nothing Then
                ipRegKey.Close()
            End If
            Me.Cursor = Cursors.Default
            blRefreshDone = True
        End Try
    End Sub

    ''' <summary>
    ''' The icon click opens Explorer at the folder holding the database file. The data and cache
    ''' icons open their paths directly. Empty boxes open nothing, and launch errors are only
    ''' logged.
    ''' </summary>
    Private Sub databaseErrorPictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles databaseErrorPictureBox.Click
        Try
            If databaseLocationTextBox.Text <> "" Then
                System.Diagnostics.Process.Start("explorer.exe", System.IO.Path.GetDirectoryName(databaseLocationTextBox.Text))
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{90548613-ABB5-4741-9398-37884316AF3E}")
        End Try
    End Sub

    Private Sub dataPathErrorPictureBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles dataPathErrorPictureBox.Click
        Try
            If dataLocationTextBox.Text <> "" Then
                System.Diagnostics.Process.Start("explorer.exe", dataLocationTextBox.Text)
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{76AB5CC1-0A3A-4C2E-AC00-0F5AE19FA637}")
        End Try
    End Sub

    Private Sub picLocalCachePathError_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles picLocalCachePathError.Click
        Try
            If txtLocalCacheLocation.Text <> "" Then
                System.Diagnostics.Process.Start("explorer.exe", txtLocalCacheLocation.Text)
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{0574BBB0-E9FE-4B38-81F3-07924B1E4445}")
        End Try
    End Sub

    ''' <summary>
    ''' Only UNC paths, those starting with "\\", are accepted. A trailing "\" is added to match the
    ''' form checkDataLocation produces, and a local path leaves the box unchanged.
    ''' </summary>
    Private Sub browseBinaryDataPathButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles browseBinaryDataPathButton.Click

        Dim directoryBrowser As New FolderBrowserDialog

        directoryBrowser.RootFolder = Environment.SpecialFolder.Desktop

        If directoryBrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If directoryBrowser.SelectedPath.StartsWith("\\") Then
                dataLocationTextBox.Text = directoryBrowser.SelectedPath() & "\"
            Else
                MsgBox("The selected Binary Data UNC Network Path is not valid.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                Exit Sub
            End If

        End If

    End Sub

    ''' <summary>
    ''' A chosen file that does not exist is silently ignored. A local, non-UNC file shows a message
    ''' and leaves the box unchanged.
    ''' </summary>
    Private Sub browseDatabaseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles browseDatabaseButton.Click

        Dim fileDialog As OpenFileDialog = New OpenFileDialog

        fileDialog.Filter = "ElvaRia database (CVDB.mdb)|CVDB.mdb"

        If fileDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If System.IO.File.Exists(fileDialog.FileName) Then
                If fileDialog.FileName.StartsWith("\\") Then
                    databaseLocationTextBox.Text = fileDialog.FileName()
                Else
                    MsgBox("The selected ElvaRia database UNC Network Path is not valid.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                    Exit Sub
                End If
            End If

        End If

    End Sub

    ''' <summary>
    ''' Same UNC rule as the data path browser, applied to the cache box.
    ''' </summary>
    Private Sub btnBrowseLocalCachePath_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBrowseLocalCachePath.Click

        Dim directoryBrowser As New FolderBrowserDialog

        directoryBrowser.RootFolder = Environment.SpecialFolder.Desktop

        If directoryBrowser.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If directoryBrowser.SelectedPath.StartsWith("\\") Then
                txtLocalCacheLocation.Text = directoryBrowser.SelectedPath() & "\"
            Else
                MsgBox("The selected Local Cache UNC Network Path is not valid.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
                Exit Sub
            End If

        End If
    End Sub

#Region "Server Info Method"
    ''' <summary>
    ''' First worker run from Load. It picks this machine's IPv4 address, lays out the form for
    ''' manager or client mode, then calls UpdateInitial and updateStatus in that order.
    ''' </summary>
    Private Sub InitializeServerInfo()
        Dim ipRegKey As RegistryKey = Nothing
        Dim allowRemoteAdmin As Boolean

        Try
            blRefreshDone = False
            Me.Cursor = Cursors.WaitCursor

            ipHostName = Dns.GetHostName()
            ipHostInfo = Dns.GetHostEntry(ipHostName)
            Dim addresses As IEnumerable(Of IPAddress) = Nothing
            addresses = _
          From addr In ipHostInfo.AddressList.Where(Function(addr) addr.AddressFamily = AddressFamily.InterNetwork) _
              Select addr

            ' NICindex chooses among the IPv4 addresses only, falling back to the first when it is
            ' out of range. With two addresses, NICindex 1 picks the second and NICindex 2 picks
            ' the first. With no IPv4 address the pick is Nothing, the IPEndPoint constructor
            ' throws, and the rest of setup is skipped after logging.
            If (LibraryMain.NICindex >= addresses.Count) Then
                ipAddress = addresses.ElementAtOrDefault(0)
            Else
                ipAddress = addresses.ElementAtOrDefault(LibraryMain.NICindex)
            End If

            localEndPoint = New IPEndPoint(ipAddress, CvWebConstants.LIBRARY_SERVER_SERVICE_PORT)

            If LibraryMain.isLocalManager Then
                ' In manager mode the checkbox moves 25 pixels down and is brought to the front.
                ' The server fields show this machine and are read-only.
                allowRemoteAdminCheckBox.Location = New System.Drawing.Point(allowRemoteAdminCheckBox.Location.X, allowRemoteAdminCheckBox.Location.Y + 25)
                allowRemoteAdminCheckBox.BringToFront()

                serverNameTextBox.Text = ipHostName
                serverIPAddressTextBox.Text = ipAddress.ToString
                originalServerIP = ipAddress.ToString

                serverNameTextBox.ReadOnly = True
                serverIPAddressTextBox.ReadOnly = True

                allowRemoteAdminCheckBox.Visible = True
                networkPathInstructionsLabel.Visible = True

                Try
                    ipRegKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")
                Catch ex As Exception
                    MsgBox("ElvaRia Publisher was unable to access the Windows system registry. Error: -1004" & ControlChars.CrLf & ControlChars.CrLf & _
                      "Please restart ElvaRia Publisher after confirming that you have sufficient security permissions to access the system registry." & ControlChars.Cr & ControlChars.Cr & _
                      "Please contact your system administrator." & ControlChars.Cr & ControlChars.Cr & _
                      "If this problem persists, please contact ElvaRia.", MsgBoxStyle.Critical, "ElvaRia Publisher")
                    ' Unlike the other registry failures in this class, this one ends the whole
                    ' application.
                    Application.Exit()
                    Return
                End Try

                ' A cache exists when the LocalCachePath value is non-empty. If the key or the
                ' value is missing, the flag keeps its earlier value.
                If Not (ipRegKey Is Nothing) Then
                    Dim regValue As Object
                    regValue = ipRegKey.GetValue("LocalCachePath")
                    If Not (regValue Is Nothing) Then
                        If Not String.IsNullOrEmpty(regValue) Then
                            isLocalCacheExisted = True
                        Else
                            isLocalCacheExisted = False
                        End If
                    End If
                End If

                If isLocalCacheExisted Then
                    lblLocalCachePath.Enabled = True
                    txtLocalCacheLocation.Enabled = True
                    btnBrowseLocalCachePath.Enabled = True
                End If

                allowRemoteAdmin = True
                ' ReadRegValue defaults to "0", so remote admin is off unless "1" was saved by
                ' saveRemotePathData.
                If ReadRegValue(ipRegKey, "allowRemoteAdmin", "0") = "1" Then
                    allowRemoteAdmin = True
                Else
                    allowRemoteAdmin = False
                End If

                ' When the key or value is missing, the defaults are UNC paths on this host built
                ' from ipHostName.
                databaseLocationTextBox.Text = ReadRegValue(ipRegKey, "remoteDatabasePath", "\\" & ipHostName & "\ElvaRia\CVDB.mdb")
                dataLocationTextBox.Text = ReadRegValue(ipRegKey, "remoteDataPath", "\\" & ipHostName & "\ElvaRia\")

                If isLocalCacheExisted Then
                    txtLocalCacheLocation.Text = ReadRegValue(ipRegKey, "remoteLocalCachePath", "\\" & ipHostName & "\ElvaRiaLocalCache\")
                Else
                    txtLocalCacheLocation.Text = String.Empty
                End If

                ' Setting Checked here raises allowRemoteAdminCheckBox_CheckStateChanged, which
                ' may prompt to create shares during load.
                If allowRemoteAdmin Then
                    allowRemoteAdminCheckBox.Checked = True
                    databaseLocationTextBox.ReadOnly = False
                    dataLocationTextBox.ReadOnly = False
                    txtLocalCacheLocation.ReadOnly = False
                    browseDatabaseButton.Enabled = True
                    browseBinaryDataPathButton.Enabled = True
                Else
                    allowRemoteAdminCheckBox.Checked = False
                    databaseLocationTextBox.ReadOnly = True
                    dataLocationTextBox.ReadOnly = True
                    txtLocalCacheLocation.ReadOnly = True
                    browseDatabaseButton.Enabled = False
                    browseBinaryDataPathButton.Enabled = False
                    btnBrowseLocalCachePath.Enabled = False
                End If

            Else
                ' Remote client only
                networkPathInstructionsLabel.Text = "The following network paths are used to remotely manage ElvaRia Publisher Service. " & _
                  "These UNC paths can be configured using ElvaRia Publisher."
                allowRemoteAdminCheckBox.Visible = False
                networkPathInstructionsLabel.Visible = True
                databaseLocationTextBox.ReadOnly = True
                dataLocationTextBox.ReadOnly = True
                txtLocalCacheLocation.ReadOnly = True
                browseDatabaseButton.Enabled = False
                browseBinaryDataPathButton.Enabled = False
                btnBrowseLocalCachePath.Enabled = False
                databaseLocationTextBox.Width = 248
                dataLocationTextBox.Width = 248
                txtLocalCacheLocation.Width = 248
                browseDatabaseButton.Visible = False
                browseBinaryDataPathButton.Visible = False
                btnBrowseLocalCachePath.Visible = False
                allowRemoteAdminCheckBox.Enabled = False

            End If

            ' updateStatus runs after UpdateInitial and, in client mode, clears and refills the
            ' path boxes from the server, so the server's values are the ones left on screen.
            UpdateInitial()
            updateStatus()

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{A6D32309-7A6E-4659-A732-F9034266153B}")
        Finally
            blRefreshDone = True
            If ipRegKey IsNot Nothing Then
                ipRegKey.Close()
            End If

            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Runs when the name box loses focus. Spaces are trimmed, the IP box and path icons are
    ''' cleared, and the name is resolved through DNS; a failed lookup shows the name error icon and
    ''' stops. Otherwise an IPv4 address is chosen by NICindex as in InitializeServerInfo and
    ''' checked with updateStatus. An empty name does nothing.
    ''' </summary>
    Private Sub UpdateServerInfoByServerName()

        Try
            blRefreshDone = False
            Me.Cursor = Cursors.WaitCursor

            serverNameTextBox.Text = serverNameTextBox.Text.Trim(" "c)

            If serverNameTextBox.Text <> "" Then
                Try
                    databaseErrorPictureBox.Visible = False
                    dataPathErrorPictureBox.Visible = False
                    picLocalCachePathError.Visible = False
                    serverIPAddressTextBox.Text = ""

                    Try
                        ipHostInfo = Dns.GetHostEntry(serverNameTextBox.Text)
                    Catch ex As Exception
                        serverNameErrorPictureBox.Visible = True
                        Return
                    End Try

                    Dim addresses As IEnumerable(Of IPAddress) = Nothing
                    addresses = _
                    From addr In ipHostInfo.AddressList.Where(Function(addr) addr.AddressFamily = AddressFamily.InterNetwork) _
                        Select addr

                    ' A name with no IPv4 address leaves ipAddress as Nothing. ToString then
                    ' throws, and the Catch below reports that the server could not be located.
                    If (LibraryMain.NICindex >= addresses.Count) Then
                        ipAddress = addresses.ElementAtOrDefault(0)
                    Else
                        ipAddress = addresses.ElementAtOrDefault(LibraryMain.NICindex)
                    End If
                    serverIPAddressTextBox.Text = ipAddress.ToString()
                    updateStatus()

                Catch ex As Exception
                    statusLabel.ForeColor = System.Drawing.Color.Red
                    statusLabel.Text = "Server could not be located"

                    libraryStatusLabel.ForeColor = System.Drawing.Color.Red
                    libraryStatusLabel.Text = "ElvaRia Publisher Service: Offline"

                    FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{D5DD7C47-672D-44E6-9BED-8DA455F9AD63}")

                End Try
            End If

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{53899978-5371-40E8-A841-9D55F8A943F3}")
        Finally
            Me.Cursor = Cursors.Default
            blRefreshDone = True
        End Try

    End Sub

    ''' <summary>
    ''' Only spaces are trimmed before the check; tabs and other whitespace stay and fail the parse
    ''' in updateStatus.
    ''' </summary>
    Private Sub UpdateServerInfoByServerIP()
        Try
            blRefreshDone = False
            Me.Cursor = Cursors.WaitCursor

            serverIPAddressTextBox.Text = serverIPAddressTextBox.Text.Trim(" "c)

            updateStatus()

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{CE73AACD-EA6F-4A71-8A3B-3B262E6AB738}")
        Finally
            Me.Cursor = Cursors.Default
            blRefreshDone = True
        End Try

    End Sub

    Private Sub RefreshServerInfo()
        Try
            blRefreshDone = False
            Me.Cursor = Cursors.WaitCursor
            updateStatus()
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, , "{E5FFE5B0-29C2-4B87-92BF-262B7F5DBA51}")
        Finally
            Me.Cursor = Cursors.Default
            blRefreshDone = True
        End Try
    End Sub
    ''' <summary>
    ''' Returns the default both when the key is Nothing and when the value is missing, so callers
    ''' never need their own null checks.
    ''' </summary>
    Private Shared Function ReadRegValue(ByVal key As RegistryKey, ByVal name As String, ByVal defaultValue As Object) As Object
        If key Is Nothing Then Return defaultValue
        Return key.GetValue(name, defaultValue)
    End Function
#End Region

#Region "Process Handling"
    ''' <summary>
    ''' Called on the UI thread, so starting a new check can block the form for up to 30 seconds
    ''' while the previous worker is joined.
    ''' </summary>
    Private Sub StartProcess(ByVal threadStartInfo As Threading.ThreadStart)
        StopProcess(True)
        hdlProc = New Threading.Thread(threadStartInfo)
        hdlProc.Start()
    End Sub

    Private Sub StopProcess(ByVal waitForFinish As Boolean)
        Try
            If Not hdlProc Is Nothing Then
                ' ThreadState is a bit field. The worker is aborted only when neither the Stopped
                ' nor the Aborted bit is set.
                If (hdlProc.ThreadState And (Threading.ThreadState.Stopped Or Threading.ThreadState.Aborted)) = 0 Then
                    hdlProc.Abort()

                    ' Joining is skipped when called from the worker itself, since a thread
                    ' waiting on itself would never return.
                    If waitForFinish AndAlso Not hdlProc.Equals(Threading.Thread.CurrentThread) Then
                        hdlProc.Join(30000)
                    End If
                End If
            End If
            ' Unable to kill hdlProc
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Function WaitForRefreshThreadDone() As Boolean
        If Not hdlProc Is Nothing AndAlso IsProcessRunning() AndAlso Not hdlProc.Equals(Threading.Thread.CurrentThread) Then
            Return hdlProc.Join(30000)
        Else
            Return True
        End If
    End Function

    Private Function IsProcessRunning() As Boolean
        If hdlProc Is Nothing Then
            Return False
        ElseIf (hdlProc.ThreadState And (Threading.ThreadState.Unstarted Or Threading.ThreadState.Stopped Or Threading.ThreadState.Aborted)) = 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Polls the flag every 500 ms on the calling UI thread. iTimer reaches 500, 1000, and so on up
    ''' to 5000, which is not yet over the limit, then 5500, so the method returns False after about
    ''' 5.5 seconds.
    ''' </summary>
    Private Function WaitForRefreshDone() As Boolean
        If Not blRefreshDone Then
            Dim iTimeout As Integer = 5000
            Dim iTimer As Integer = 0
            While Not blRefreshDone
                Threading.Thread.Sleep(500)
                iTimer = iTimer + 500
                If iTimer > iTimeout Then
                    Return False
                End If
            End While
        End If

        Return True
    End Function

#End Region

End Class
