' Holds the running state of a sync server along with small console, threading and path helpers.
' SyncServerState keeps the listener socket, its signalling event, the server object, its thread
' and some settings. Its setters raise PropertyChanged only when a value really changes, and
' Dispose releases those resources. ThreadFactory builds threads that carry the caller's culture.
' ConsoleUtil matches typed commands by case-insensitive prefix, prints fixed text blocks and
' keeps recent verbose output in a 60-entry queue. PathUtil loads the binary and database paths
' once, on first use, and creates the standard subfolders under a data path.
Imports System.ServiceProcess
Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports ElvaRia.Data.Local
''' <summary>
''' Dispose closes the listener, signaller, thread and server held here, so handing one of them in
''' through a setter also hands over its release.
''' </summary>
Class SyncServerState
   Implements IDisposable
   Implements INotifyPropertyChanged
   ''' <summary>
   ''' Set only at the end of Dispose; once it is True, later Dispose calls return at once instead
   ''' of closing the resources again.
   ''' </summary>
   Private disposed As Boolean = False
   Protected Overridable Sub Dispose(ByVal disposing As Boolean)
      If Me.disposed Then Exit Sub
      ' Each resource is released in its own Try, and exceptions are swallowed, so a failure in
      ' one step does not stop the others. Each Finally clears the field, so the getters return
      ' Nothing afterwards.
      Try
         If Me.socketListenerSignaller IsNot Nothing Then
            Me.socketListenerSignaller.Close()
            Me.socketListenerSignaller.Dispose()
         End If
      Catch
      Finally
         Me.socketListenerSignaller = Nothing
      End Try
      Try
         If Me.socketListener IsNot Nothing Then SyncServer.CloseSocket(Me.socketListener)
      Catch
      Finally
         Me.socketListener = Nothing
      End Try
      Try
         Me.serverWorkingThread?.Abort()
      Catch
      Finally
         Me.serverWorkingThread = Nothing
      End Try
      Try
         Me.workingServer?.Dispose()
      Catch
      Finally
         Me.workingServer = Nothing
      End Try
      Me.disposed = True
   End Sub
   Public Sub Dispose() Implements IDisposable.Dispose
      Me.Dispose(True)
      GC.SuppressFinalize(Me)
   End Sub
   Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
   ''' <summary>
   ''' RaiseEvent calls the handlers synchronously on the thread running the setter, so bound
   ''' listeners have run before the setter returns.
   ''' </summary>
   Protected Overridable Sub OnPropertyChanged(ByVal propertyName As String)
      RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
   End Sub

   ''' <summary>
   ''' A plain field, unlike the properties below, so assigning it raises no PropertyChanged.
   ''' </summary>
   Public AccessToken As Integer = 0
   Private syncServerMainServer As Boolean
   Public Property MainServer() As Boolean
      Get
         Return syncServerMainServer
      End Get
      Set(ByVal value As Boolean)
         ' Every setter follows this rule: the event fires only when the stored value differs. For
         ' example, setting MainServer to True twice raises the event once.
         If syncServerMainServer <> value Then
            syncServerMainServer = value
            OnPropertyChanged("MainServer")
         End If
      End Set
   End Property

   ''' <summary>
   ''' Unstarted is the first member and so has the value 0, which is what serverRunningStatus holds
   ''' until Status is first set.
   ''' </summary>
   Public Enum ServerStatus
      Unstarted
      Starting
      Running
      Stopping
      Stopped
   End Enum

   Private serverRunningStatus As ServerStatus
   Public Property Status() As ServerStatus
      Get
         Return serverRunningStatus
      End Get
      Set(ByVal value As ServerStatus)
         If serverRunningStatus <> value Then
            serverRunningStatus = value
            OnPropertyChanged("Status")
         End If
      End Set
   End Property

   Private localAddress As IPAddress
   Public Property Address() As IPAddress
      Get
         Return localAddress
      End Get
      Set(ByVal value As IPAddress)
         ' Reference-typed setters treat Nothing specially. From Nothing, only a non-Nothing value
         ' is stored and announced. Otherwise, assigning Nothing always clears and announces, and
         ' a value that Equals judges different replaces the old one. Example: Nothing to Nothing
         ' raises nothing. An address to Nothing raises once. A new IPAddress with the same bytes
         ' counts as equal, so it raises nothing.
         If Me.localAddress Is Nothing Then
            If value IsNot Nothing Then
               Me.localAddress = value
               OnPropertyChanged("Address")
            End If
         Else
            If value Is Nothing OrElse Not Me.localAddress.Equals(value) Then
               Me.localAddress = value
               OnPropertyChanged("Address")
            End If
         End If
      End Set
   End Property

   Private localNicIndex As Integer
   Public Property NicIndex() As Integer
      Get
         Return localNicIndex
      End Get
      Set(ByVal value As Integer)
         If Me.localNicIndex <> value Then
            Me.localNicIndex = value
            OnPropertyChanged("NicIndex")
         End If
      End Set
   End Property

   Private localEndPoint As EndPoint
   Public Property EndPoint() As EndPoint
      Get
         Return localEndPoint
      End Get
      Set(ByVal value As EndPoint)
         If Me.localEndPoint Is Nothing Then
            If value IsNot Nothing Then
               Me.localEndPoint = value
               OnPropertyChanged("EndPoint")
            End If
         Else
            If value Is Nothing OrElse Not Me.localEndPoint.Equals(value) Then
               Me.localEndPoint = value
               OnPropertyChanged("EndPoint")
            End If
         End If
      End Set
   End Property

   ''' <summary>
   ''' Starts from the application setting MaxActiveSockets when the instance is built; the setter
   ''' only changes this field, not the setting.
   ''' </summary>
   Private maxActiveSocketsInSocketListener As Integer = My.Settings.MaxActiveSockets
   Public Property MaxActiveListeners() As Integer
      Get
         Return maxActiveSocketsInSocketListener
      End Get
      Set(ByVal value As Integer)
         If Me.maxActiveSocketsInSocketListener <> value Then
            Me.maxActiveSocketsInSocketListener = value
            OnPropertyChanged("MaxActiveListeners")
         End If
      End Set
   End Property

   ''' <summary>
   ''' The same field that Dispose closes; replacing it through Listener only swaps the reference
   ''' and leaves the old socket open.
   ''' </summary>
   Private socketListener As Sockets.Socket
   Public Property Listener() As Sockets.Socket
      Get
         Return socketListener
      End Get
      Set(ByVal value As Sockets.Socket)
         If Me.socketListener Is Nothing Then
            If value IsNot Nothing Then
               Me.socketListener = value
               OnPropertyChanged("Listener")
            End If
         Else
            If value Is Nothing OrElse Not Me.socketListener.Equals(value) Then
               Me.socketListener = value
               OnPropertyChanged("Listener")
            End If
         End If
      End Set
   End Property

   ''' <summary>
   ''' Created unsignalled, so a first WaitOne blocks until Set is called. An AutoResetEvent
   ''' releases one waiter per Set and then resets. After Dispose the field is Nothing, so
   ''' ListenerSignaller returns Nothing.
   ''' </summary>
   Private socketListenerSignaller As New Threading.AutoResetEvent(False)
   Public ReadOnly Property ListenerSignaller() As Threading.AutoResetEvent
      Get
         Return socketListenerSignaller
      End Get
   End Property

   Private workingServer As SyncServer
   Public Property Server() As SyncServer
      Get
         Return workingServer
      End Get
      Set(ByVal value As SyncServer)
         If Me.workingServer Is Nothing Then
            If value IsNot Nothing Then
               Me.workingServer = value
               OnPropertyChanged("Server")
            End If
         Else
            If value Is Nothing OrElse Not Me.workingServer.Equals(value) Then
               Me.workingServer = value
               OnPropertyChanged("Server")
            End If
         End If
      End Set
   End Property

   Private serverWorkingThread As Threading.Thread
   Public Property ServerThread() As Threading.Thread
      Get
         Return serverWorkingThread
      End Get
      Set(ByVal value As Threading.Thread)
         If Me.serverWorkingThread Is Nothing Then
            If value IsNot Nothing Then
               Me.serverWorkingThread = value
               OnPropertyChanged("ServerThread")
            End If
         Else
            If value Is Nothing OrElse Not Me.serverWorkingThread.Equals(value) Then
               Me.serverWorkingThread = value
               OnPropertyChanged("ServerThread")
            End If
         End If
      End Set
   End Property

   Private registeredEchoGuid As Guid
   Public Property EchoGuid() As Guid
      Get
         Return registeredEchoGuid
      End Get
      Set(ByVal value As Guid)
         ' Guid is a value type, so <> compares contents and, unlike the reference-typed setters,
         ' there is no Nothing case.
         If registeredEchoGuid <> value Then
            registeredEchoGuid = value
            OnPropertyChanged("EchoGuid")
         End If
      End Set
   End Property
End Class

Public Class ThreadFactory
   ' Private Constructor to avoid instanced creation
   Private Sub New()
   End Sub
   ' Function to create threads with enhanced functionalities
   Public Shared Function CreateThread(ByVal start As Threading.ThreadStart) As Threading.Thread
      ' Copies the calling thread's CurrentCulture and CurrentUICulture so formatting and resource
      ' lookups in the worker match the caller; the thread is returned unstarted, and the caller
      ' must call Start.
      Return New Threading.Thread(start) With {.CurrentCulture = System.Threading.Thread.CurrentThread.CurrentCulture, .CurrentUICulture = System.Threading.Thread.CurrentThread.CurrentUICulture}
   End Function
End Class

Public Class ConsoleUtil
  ''' <summary>
  ''' When False, both WriteLine overloads do nothing: nothing is printed or queued. Direct
  ''' Console.WriteLine calls in the display methods ignore this flag.
  ''' </summary>
  Public Shared verbose As Boolean = True
  ''' <summary>
  ''' Non-generic queue of recent messages, oldest first, which WriteLine trims to at most 60
  ''' entries.
  ''' </summary>
  Public Shared last_outputs As Collections.Queue = New Collections.Queue()
  Public Shared Sub ProcessConsoleCommand(ByVal command As String)
    Try
      ' Each test lowercases and trims the command and checks a lowercase prefix, and the first
      ' match wins. For example, "  SHOW nic 3" becomes "show nic 3" and prints the NIC list,
      ' while "Show Connections" matches none and prints the unknown-request block. A Nothing
      ' command throws inside the Try and is reported through WriteLine(ex).
      If command.ToLower().Trim().StartsWith("Help".ToLower()) Then
        ProcessConsoleHelpRequest()
      Else
        If command.ToLower().Trim().StartsWith("Show DataPath".ToLower()) Then
          ProcessConsoleShowDataPathRequest()
        Else
          If command.ToLower().Trim().StartsWith("Show DBPath".ToLower()) Then
            ProcessConsoleShowDBPathRequest()
          Else
            If command.ToLower().Trim().StartsWith("Show Nic".ToLower()) Then
              ProcessConsoleNicDetailsRequest()
            Else
              ' Exit only prints a message; nothing in this method stops the program.
              If command.ToLower().Trim().StartsWith("Exit".ToLower()) Then
                WriteLine("** Exiting")
              Else
                ProcessConsoleUnknownRequest()
              End If
            End If
          End If
        End If
      End If
    Catch ex As Exception
      ' Failures from any handler, such as a non-numeric NIC registry value, appear as an error
      ' block only while verbose is on.
      WriteLine(ex)
    End Try
  End Sub

  Public Shared Sub StartUpMsg()
    Console.WriteLine("*************************************************************************")
    Console.WriteLine("** Starting ElvaRia Exchange in console mode")
    Console.WriteLine("** ")
    console.writeline("** Type 'exit' to terminate this application")
    Console.WriteLine("** ")
    Console.WriteLine("** Type 'help' for more options")
    Console.WriteLine("*************************************************************************")
    Console.WriteLine("")
    Console.WriteLine("")
  End Sub

  ''' <summary>
  ''' Writes with Console.WriteLine directly, as the other display methods do, so the output ignores
  ''' verbose and stays out of last_outputs.
  ''' </summary>
  Public Shared Sub ProcessConsoleHelpRequest()
    Console.WriteLine("")
    Console.WriteLine("")
    Console.WriteLine("*************************************************************************")
    Console.WriteLine("** Help options and commands available for ElvaRia Exchange Port 80")
    Console.WriteLine("** ")
    Console.WriteLine("** Help              : Show this information")
    Console.WriteLine("** Show DataPath     : Display current binary storage path")
    Console.WriteLine("** Show DBPath       : Display current database path")
    Console.WriteLine("** Show Nic          : Display details on the bound network interface")
    Console.WriteLine("** Show Connections  : Display active Exchange server connections")
    Console.WriteLine("** Show Uptime       : Display system uptime stats")
    Console.WriteLine("** Install Service   : Installs the Exchange Port 80 Windows Service")
    Console.WriteLine("** UnInstall Service : Uninstalls the Exchange Port 80 Windows Service")
    Console.WriteLine("** Enable Verbose    : Display details on status changes as they happen")
    Console.WriteLine("** Disable Verbose   : Disable details of connections and status changes")
    Console.WriteLine("** Exit              : Quit ElvaRia Exchange Server Port 80")

    Console.WriteLine("*************************************************************************")
    Console.WriteLine("")
    Console.WriteLine("")
  End Sub

  Public Shared Sub ProcessConsoleShowDataPathRequest()
    Console.WriteLine("")
    Console.WriteLine("")
    Console.WriteLine("*************************************************************************")
    Console.WriteLine("** Current Binary Data Path")
    Console.WriteLine("** " & ElvaRia.Data.Local.LibraryInfo.BinaryDirPath)
    Console.WriteLine("*************************************************************************")
    Console.WriteLine("")
    Console.WriteLine("")
  End Sub

  Public Shared Sub ProcessConsoleShowDBPathRequest()
    Console.WriteLine("")
    Console.WriteLine("")
    Console.WriteLine("*************************************************************************")
    Console.WriteLine("** Current Database Path")
    Console.WriteLine("** " & CvLibraryInfo.DatabaseDirPath)
    Console.WriteLine("*************************************************************************")
    Console.WriteLine("")
    Console.WriteLine("")
  End Sub

  Public Shared Sub ProcessConsoleUnknownRequest()
    Console.WriteLine("")
    Console.WriteLine("")
    Console.WriteLine("*************************************************************************")
    Console.WriteLine("** Unknown request")
    Console.WriteLine("*************************************************************************")
    Console.WriteLine("")
    Console.WriteLine("")
  End Sub

  Public Shared Sub ProcessConsoleNicDetailsRequest()
    ' The bound index comes from the registry value NIC, defaulting to "0". CInt throws on a
    ' non-numeric value, and ProcessConsoleCommand catches that.
    Dim nicIndex As Integer = CInt(RegistryUtil.GetRegistryValue("NIC", "0"))
    Dim addresses As List(Of System.Net.IPAddress) = SyncServer.GetInterNetworkAddressList()
    Console.WriteLine("")
    Console.WriteLine("")
    Console.WriteLine("*************************************************************************")
    Console.WriteLine("** Network Interfaces (NIC #" & nicIndex & " is bound)")
    ' The printed number is the list position. An empty list runs no iterations, leaving only the
    ' header and frame lines.
    For i As Integer = 0 To addresses.Count - 1
      Console.WriteLine("** NIC #" & i & " - " & addresses(i).ToString())
    Next
    Console.WriteLine("*************************************************************************")
    Console.WriteLine("")
    Console.WriteLine("")
  End Sub

  Public Shared Sub WriteLine(ByVal Msg As String)
    If verbose Then
      Try
        ' Do not log repetitive utility display messages into memory
        If Not (Msg.IndexOf("SendHtmlServerStatus") > -1 Or Msg.IndexOf("SendHtmlServerRecentRequest") > -1) Then
          last_outputs.Enqueue(msg)
        End If
        ' Checked on every call, so once 60 entries are kept, the 61st enqueue pushes out the
        ' oldest. Skipped messages leave the count unchanged.
        If last_outputs.Count > 60 Then last_outputs.Dequeue()
            Catch ex As Exception

            End Try
      Try
        Console.WriteLine(Msg)
      Catch ex As Exception
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Goes through the string overload, so each of the 11 lines takes its own queue slot under the
  ''' same filter and limit. Only Message and StackTrace are printed, not inner exceptions.
  ''' </summary>
  Public Shared Sub WriteLine(ByVal ex As Exception)
    If verbose Then
      WriteLine("")
      WriteLine("")
      WriteLine("*************************************************************************")
      WriteLine("** An Error Occurred")
      WriteLine("-------------------------------------------------------------------------")
      WriteLine(ex.Message)
      WriteLine("-------------------------------------------------------------------------")
            WriteLine(ex.StackTrace)
            WriteLine("*************************************************************************")
            WriteLine("")
            WriteLine("")
        End If
    End Sub
End Class

Public Class PathUtil
    Private Shared _BinaryDirPath As String
    Public Shared Property BinaryDirPath() As String
        Get
            Return _BinaryDirPath
        End Get
        Set(ByVal value As String)
            _BinaryDirPath = value
        End Set
    End Property

    Private Shared _DatabaseFilePath As String
    Public Shared Property DatabaseFilePath() As String
        Get
            Return _DatabaseFilePath
        End Get
        Set(ByVal value As String)
            _DatabaseFilePath = value
        End Set
    End Property
    ''' <summary>
    ''' Runs once, before the first use of any PathUtil member. If CvNetEx throws, the error is
    ''' printed, both paths stay Nothing, and the type still initializes.
    ''' </summary>
    Shared Sub New()

        Try
            Using cv As New FenviNor.CvNetEx()
                BinaryDirPath = cv.GetLibraryServerDataPath
                DatabaseFilePath = cv.GetLibraryServerDatabasePath
            End Using
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub
    Public Shared Sub CheckApplicationFolders(ByVal dataPath As String)


        ' Path.Combine runs outside the Try, so a Nothing dataPath throws to the caller instead of
        ' being logged.
        Dim filesPath As String = Path.Combine(dataPath, "Files")
        Dim audioPath As String = Path.Combine(dataPath, "Audio")
        Dim resourceFolderPath As String = Path.Combine(dataPath, "Resources")
        Dim coverImagePath As String = Path.Combine(dataPath, "CoverImages")
        Dim imagesPath As String = Path.Combine(dataPath, "Images")
        Dim loFolderPath As String = Path.Combine(dataPath, "LearningObjects")
        Dim subtitleFolderPath As String = Path.Combine(dataPath, "Subtitles")
        ' A single Try covers all seven folders, so the first failure skips the rest and is logged
        ' once. Folders already made remain, and calling again skips any that exist.
        Try
            If Not Directory.Exists(filesPath) Then Directory.CreateDirectory(filesPath)
            If Not Directory.Exists(audioPath) Then Directory.CreateDirectory(audioPath)
            If Not Directory.Exists(resourceFolderPath) Then Directory.CreateDirectory(resourceFolderPath)
            If Not Directory.Exists(coverImagePath) Then Directory.CreateDirectory(coverImagePath)
            If Not Directory.Exists(imagesPath) Then Directory.CreateDirectory(imagesPath)
            If Not Directory.Exists(loFolderPath) Then Directory.CreateDirectory(loFolderPath)
            If Not Directory.Exists(subtitleFolderPath) Then Directory.CreateDirectory(subtitleFolderPath)
        Catch ex As Exception
            ServerLog.Log(ex, "Failed to create application data folder.")
        End Try
    End Sub
End Class
