' Runs the library server as a Windows service, or as a console program when started
' interactively. OnStart hands all start-up to DelayStart on the thread pool. DelayStart prepares
' folders, database, licensing and library data, then starts one listening SyncServer thread per
' configured network interface and queues background tasks such as the download service, heartbeat
' and database file monitor. The serverStates list, guarded by a token through ThreadSafeAccessor,
' is shared by start-up, the five-second IP check timer and shutdown, which rebuild or tear down
' the listeners. Hourly and daily timers check registration and refresh podcasts, and OnStop stops
' the download service, listener threads and timers before closing the loggers.
Imports Microsoft.Win32
Imports System.ComponentModel.Design
Imports System.Configuration
Imports System.Configuration.Install
Imports System.Data.OleDb
Imports System.IO
Imports System.Management
Imports System.Net
Imports System.Net.Sockets
Imports System.Reflection
Imports System.Reflection.Emit
Imports System.ServiceProcess
Imports System.Text
Imports System.Threading
Imports System.Xml
Imports System.Xml.XPath

Imports ElvaRia.Data.Local
Imports ElvaRia.Upload.Components
Imports ElvaRia.Library.DownloadService.Host
Imports ElvaRia.Library.Components.Host
Imports ElvaRia.Library.Components
Imports FenviNor

''' <summary>
''' Derives from ServiceBase so the service control manager drives it through OnStart, OnStop and
''' the power and shutdown overrides; the designer-created timers are enabled as soon as an instance
''' is built, before OnStart runs.
''' </summary>
Public Class Service1
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Shared and computed once when the type's shared fields initialise: the log sits under Logs
    ''' in the folder of the running executable, so the handler can write it without any instance or
    ''' configuration being available.
    ''' </summary>
    Private Shared UnhandledExceptionLogFilePath As String = _
        String.Format("{0}\Logs\ElvaRia Publisher Service\elvariapublisher.unhandled.txt", IO.Path.GetDirectoryName(System.Windows.Forms.Application.ExecutablePath))

    ''' <summary>
    ''' Token passed to ThreadSafeAccessor around changes of serverStates; start-up and the IP check
    ''' timer both take it, so a listener restart cannot run while start-up is still filling the
    ''' list.
    ''' </summary>
    Private serverStatesAccessToken As Integer
    ''' <summary>
    ''' Wait limit in milliseconds, both for that token and for joining a stopping listener thread;
    ''' the constructor sets it to 60000, one minute.
    ''' </summary>
    Private serverStatesAccessTimeout As Integer

    ' Contains the state of the top-level server thread.
    Private serverStates As List(Of SyncServerState)

    ' Variables used for incremental backup
    Private ctrlBackup As BackupController = New BackupController

    ''' <summary>
    ''' Runs on its own background thread, started by InitDataExporter; this class never joins or
    ''' stops that thread.
    ''' </summary>
    Private DataExporter As ElvaRiaDataExporterService
    Private DataExporterThread As Thread

    ''' <summary>
    ''' Built on the first StartDownloadService call that gets past the customer lookup and reused
    ''' on later calls; StopDownloadService disposes it after the host manager.
    ''' </summary>
    Private downloadServiceProvider As ServiceContainer
    Private downloadServiceHostMgr As DownloadServiceLocalHostManager

    ''' <summary>
    ''' Set by StartDatabaseFileMonitor and left Nothing if creation fails, which
    ''' StopDatabaseFileMonitor checks before unhooking.
    ''' </summary>
    Private databaseFileMonitor As IDataChangeMonitor

#Region "from Library Server4.0"
    ''' <summary>
    ''' Wait between attempts to fetch customer details in StartHeartbeatManager and
    ''' StartDownloadService; RETRY_INTERVAL * 60 * 1000 turns the 5 minutes into 300000 ms.
    ''' </summary>
    Private Const RETRY_INTERVAL As Integer = 5 ' In minutes
#End Region

    ''' <summary>
    ''' Created early in DelayStart; every later use checks for Nothing because a failing
    ''' constructor is only logged.
    ''' </summary>
    Private _healthStatusManager As LibraryServiceHealthCheckManager = Nothing

    ''' <summary>
    ''' Created once by StartHeartbeatManager after customer details arrive; Nothing until then.
    ''' </summary>
    Private _heartbeatManager As ElvaRia.Heartbeat.HeartbeatManager = Nothing

    ''' <summary>
    ''' Filled by the obsolete ValidateLicensedVideos with record IDs whose key check fails; cleared
    ''' at the start of each run.
    ''' </summary>
    Public Shared Property InvalidVideos As New List(Of Integer)
    Public Shared WebStartPlusAvailable As Boolean
    ''' <summary>
    ''' Once any registration message is logged this stays True, so CheckRegistration writes at most
    ''' one such message in the life of the process, however many hourly checks follow.
    ''' </summary>
    Public Shared registrationInfoPrintedToLog As Boolean = False
    ''' <summary>
    ''' Taken from the clock when the type's shared fields initialise, not when OnStart runs.
    ''' </summary>
    Public Shared ServiceUptime As DateTime = DateTime.Now()
    ''' <summary>
    ''' Set by StartLibraryComponentService and read by InitiateMainServer, InitiateServer, the IP
    ''' check handler and the content deleter callbacks, so it has to be assigned before any
    ''' listener starts.
    ''' </summary>
    Public Shared LibraryComponentServiceProvider As ServiceContainer

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Only builds the designer timers and an empty server list; all real start-up work happens
    ''' later in DelayStart.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ' This call is required by the Component Designer.
        Me.InitializeComponent()

        serverStates = New List(Of SyncServerState)()

        serverStatesAccessTimeout = 60000
        serverStatesAccessToken = 0

    End Sub

    ''' <summary>
    ''' Overrides dispose. 
    ''' </summary>
    ''' 
    ''' <param name="disposing">if set to <c>true</c> dispose managed and unmanaged resources; otherwise, disposes 
    ''' only un-managed resources.</param>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Clean up any components being used.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If

            ' Indexer, backup controller and file monitor are stopped only for managed disposal; a
            ' call with disposing False leaves them running.
            BrireRen.Search.CvLibraryContentIndexer.StopIndexing()

            'Clean up for incremental backup process
            If Not (ctrlBackup Is Nothing) Then
                ctrlBackup.Dispose()
            End If

            ' stop database file monitor
            StopDatabaseFileMonitor()

        End If

        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Turns an unhandled exception into one text block: a header with origin and time, then for an
    ''' Exception every level of the InnerException chain with its standard fields and extra
    ''' properties, each level indented four spaces further.
    ''' </summary>
    Private Shared Sub AppDomainUnhandledException(sender As Object, e As UnhandledExceptionEventArgs)
        Dim sbExceptionDetail As StringBuilder = New StringBuilder()
        ' An ExceptionObject that is not an Exception is labelled "Native" and written with
        ' ToString only, with no chain walk.
        Dim isClrTerminating As Boolean = TypeOf e.ExceptionObject Is System.Exception

        sbExceptionDetail.AppendFormat("An {0} unhandled exception occurs at {1}." & vbCrLf, _
            IIf(isClrTerminating, "CLR", "Native"), _
            Date.Now)

        ' IsTerminating True means the process ends once this handler returns, so this file may be
        ' the only record of the failure.
        If e.IsTerminating Then
            sbExceptionDetail.AppendLine("CLR is terminating.")
        End If

        If isClrTerminating Then
            Dim nextEx As System.Exception = e.ExceptionObject
            Dim separator As String = vbCrLf

            While Not nextEx Is Nothing
                sbExceptionDetail.AppendFormat(separator + "type: {0}", nextEx.GetType().AssemblyQualifiedName)
                sbExceptionDetail.AppendFormat(separator + "message : {0}", nextEx.Message)
                sbExceptionDetail.AppendFormat(separator + "source : {0}", nextEx.Source)
                sbExceptionDetail.AppendFormat(separator + "targetSite : {0}", nextEx.TargetSite)
                sbExceptionDetail.AppendFormat(separator + "stackTrace : {0}", nextEx.StackTrace)
                sbExceptionDetail.AppendFormat(separator + "helpLink : {0}", nextEx.HelpLink)

                ' Reflection adds properties a derived type declares, for example NativeErrorCode
                ' on a Win32Exception; properties declared on Exception itself are skipped, and
                ' indexers are skipped because GetValue with no index arguments would throw.
                For Each Prop As PropertyInfo In nextEx.GetType().GetProperties()
                    If Equals(Prop.DeclaringType, GetType(System.Exception)) Then
                        Continue For
                    End If

                    If Prop.GetIndexParameters().Length > 0 Then
                        Continue For
                    End If

                    sbExceptionDetail.AppendFormat(separator + "{0} : {1}", Prop.Name, Prop.GetValue(nextEx, Nothing))
                Next

                ' Moving to InnerException ends the loop after the innermost exception; the
                ' InnerException label is written only when another level follows.
                nextEx = nextEx.InnerException
                If nextEx IsNot Nothing Then
                    sbExceptionDetail.AppendLine(separator + "InnerException:")
                End If
                ' Example: the outer exception's fields each start on a new line with no indent,
                ' its inner exception's with four spaces, the next level's with eight.
                separator += "    "
            End While
        Else
            sbExceptionDetail.AppendLine(e.ExceptionObject.ToString())
        End If

        ' Each unhandled exception appends one block followed by a blank line. The Logs\ElvaRia
        ' Publisher Service folder must already exist, or AppendAllText throws inside this
        ' handler.
        File.AppendAllText(UnhandledExceptionLogFilePath, sbExceptionDetail.ToString() + vbCrLf)
    End Sub

    ''' <summary>
    ''' The main entry point for the process
    ''' </summary>
    <MTAThread()> _
    Public Shared Sub Main()

        ' Registered before any service object exists so exceptions thrown later on start-up
        ' threads, including DelayStart's thread-pool work, are logged.
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf AppDomainUnhandledException

        Dim ServicesToRun As System.ServiceProcess.ServiceBase()

        ' More than one user Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Service1}

        ' Interactive runs bypass the service control manager: OnStart is called directly, console
        ' lines are read until "exit" in any letter case, and OnStop runs before the process exits
        ' with code 0.
        If Environment.UserInteractive Then

            Dim service As Service1 = CType(ServicesToRun(0), Service1)
            ' OnStart only queues DelayStart, so the console loop is already reading commands
            ' while start-up is still in progress.
            service.OnStart(Nothing)

            Dim cmd As String = ""
            While cmd.ToLower() <> "exit"
                cmd = Console.ReadLine()

                ' The exit line itself is still passed to ConsoleUtil before the loop condition
                ' ends the loop.
                ConsoleUtil.ProcessConsoleCommand(cmd)
            End While

            service.OnStop()
            System.Environment.Exit(0)
        Else
            ' Blocks until every service in the array has stopped.
            System.ServiceProcess.ServiceBase.Run(ServicesToRun)
        End If

    End Sub

    ' NOTE: The following procedure is required by the Component Designer
    ' It can be modified using the Component Designer.  Do not modify it
    ' using the code editor.
    Private WithEvents IPAddressCheck As System.Timers.Timer


    ''' <summary>
    ''' Hourly timer, 3600000 ms, that drives CheckRegistration.
    ''' </summary>
    Private WithEvents RegistrationCheckTimer As System.Timers.Timer


    ''' <summary>
    ''' Daily timer: 86400000 ms is 24 hours between podcast refreshes.
    ''' </summary>
    Private WithEvents PodcastUpdateTimer As System.Timers.Timer


    ''' <summary>
    ''' Required method for Designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.IPAddressCheck = New System.Timers.Timer
        Me.RegistrationCheckTimer = New System.Timers.Timer
        Me.PodcastUpdateTimer = New System.Timers.Timer
        CType(Me.IPAddressCheck, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.RegistrationCheckTimer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PodcastUpdateTimer, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'IPAddressCheck
        '
        Me.IPAddressCheck.Enabled = True
        Me.IPAddressCheck.Interval = 5000.0R
        '
        'RegistrationCheckTimer
        '
        Me.RegistrationCheckTimer.Enabled = True
        Me.RegistrationCheckTimer.Interval = 3600000.0R
        '
        'PodcastUpdateTimer
        '
        Me.PodcastUpdateTimer.Enabled = True
        Me.PodcastUpdateTimer.Interval = 86400000
        '
        'Service1
        '
        Me.CanHandlePowerEvent = True
        Me.CanPauseAndContinue = True
        Me.CanShutdown = True
        Me.ServiceName = "ElvaRia Library Server"
        CType(Me.IPAddressCheck, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.RegistrationCheckTimer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PodcastUpdateTimer, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub



    ''' <summary>
    ''' Sleeps before start-up when the command line holds -delay in any letter case, using the next
    ''' argument as seconds. Example: "-delay 45" sleeps 45 s, while "-delay" as the last argument,
    ''' "-delay abc" or "-delay -5" fall back to 30 s. Only the first -delay counts.
    ''' </summary>
    Private Sub Delay()
        Dim args As String() = Environment.GetCommandLineArgs()
        For i As Integer = 0 To args.Length - 1
            If String.Equals(args(i), "-delay", StringComparison.OrdinalIgnoreCase) Then
                Const DEFAULT_DELAY As Integer = 30
                Dim delaySeconds As Integer = DEFAULT_DELAY
                Dim delayParm As Integer
                ' The upper bound, Integer.MaxValue \ 1000 = 2147483, keeps 1000 * delaySeconds
                ' within Integer range; a larger value such as 3000000 falls back to the default
                ' instead of overflowing.
                If ((args.Length - (1 + i)) >= 1) AndAlso Integer.TryParse(args(1 + i), delayParm) AndAlso delayParm >= 0 AndAlso delayParm <= Integer.MaxValue \ 1000 Then
                    delaySeconds = delayParm
                End If
                Thread.Sleep(1000 * delaySeconds)
                Exit For
            End If
        Next
    End Sub

    'Checks to ensure that there is not more than one instance of the service running
    Private Sub DelayStart(ByVal seconds As Object)

        ' Sets the resource culture for the entire application based on the registry key ( English or German )
        ElvaRia.Resources.InitializeCultureInfo(False)

        ' Runs after the culture is set but before the first log line, so a delayed start shows
        ' nothing in the log until the sleep ends.
        Delay()

        ServerLog.Log("Starting ElvaRia Publisher Service...")

        Try
            ' Failure to record the base directory is ignored and start-up carries on.
            ElvaRia.Components.Configuration.CConfig.Library.LibraryServerAppPath = AppDomain.CurrentDomain.BaseDirectory()
        Catch
        End Try

        ' A repeated DelayStart, for example after a second OnStart, does nothing further once the
        ' server list is non-empty.
        If serverStates.Count > 0 Then
            Exit Sub
        End If

        'Checks if the binary directory exists. If it doesn't, creates it

        ServerLog.Log("ElvaRia Publisher binary data path: " + ElvaRia.Data.Local.LibraryInfo.BinaryDirPath)

        ' Makes sure the binary data folders exist before anything below writes to them.
        PathUtil.CheckApplicationFolders(ElvaRia.Data.Local.LibraryInfo.BinaryDirPath)

        ' Created before the permission checks and the download service so both can record health
        ' statuses; if construction fails, those steps simply skip reporting.
        Try
            ' Initialize health status manager as early as possible
            _healthStatusManager = New LibraryServiceHealthCheckManager()
        Catch ex As Exception
            ServerLog.Log("Cannot start access manager updater." + vbCrLf + ex.ToString())
        End Try

        ' Check media types support
        setSupportedMediaTypes()

        ' Check database and LDAP connections 
        CheckDBandLdapConnections()

        ' Start the Database Upgrade
        DbUpgradeAll.UpgradeLibraryServerDataBase()

        ' Database Updater 
        Dim updater As New CVDBUpdater()
        ' Runs after the schema upgrade above, so the updater works on the upgraded database.
        updater.update()


        ' Initiate the InitializeBackupProcess for incremental backup
        ctrlBackup.InitializeBackupProcess()

        ' Start the XML data feeder (FeedXML, FeedXMLPath)
        InitDataExporter()

#Region "Initialize LibraryDataSource here"
        Console.WriteLine("Initializing library data...")
        ' Loads library data once at start-up; OnDatabaseFileChanged repeats the same call
        ' whenever the database file changes. A failure is logged and start-up continues.
        Try
            BrireRen.Data.CvLibraryData.GetLibraryDataSource()
        Catch ex As Exception
            ServerLog.Log("Error occurred while initializing library data. " + ex.ToString())
        End Try
#End Region

        'Checks the registration info of the server
        Try
            ' Each licence step has its own Try, so a failing file watcher does not keep the
            ' licensing schedule from starting.
            CvContentLicenceManager.InitializeLicenceFileWatcher()
        Catch ex As Exception
            ServerLog.Log(ex.ToString())
        End Try

        ' Start the license schedule (cvcontents.clf)
        Try
            CvContentLicenceManager.StartLicensingSchdule()
        Catch ex As Exception
            ServerLog.Log(ex.ToString())
        End Try

        ' The token is held across creating the component services and every listener so the IP
        ' check timer cannot rebuild servers half-way. If it is not obtained within 60 seconds,
        ' the exception escapes this thread-pool work item, reaches AppDomainUnhandledException
        ' and, as the runtime does for unhandled thread-pool exceptions, ends the process.
        Dim isSyncStateLockSuccess As Boolean = ThreadSafeAccessor.AcquireAccess(serverStatesAccessToken, serverStatesAccessTimeout)
        If isSyncStateLockSuccess = False Then
            Throw New Exception("Unable acquire access to start main server.")
        End If
        Try
            ' StartLibraryComponentService has to run first: both Initiate calls hand
            ' LibraryComponentServiceProvider to each new SyncServer.
            StartLibraryComponentService()
            InitiateMainServer()
            InitiateMultiHomedServerThreads()
        Finally
            ' Returned in Finally so a failing listener start cannot leave the token held and
            ' block every later IP check tick.
            ThreadSafeAccessor.ReturnAccess(serverStatesAccessToken)
        End Try

        ' The four tasks below are skipped entirely when any folder permission check fails; the
        ' file monitor and heartbeat are still queued.
        If DoesServiceHaveSufficientIoPermission() Then
            '  throw this off onto another thread
            ThreadPool.QueueUserWorkItem(AddressOf StartRequestLogFileHotFix)

            ' throw this off onto ThreadPool
            ThreadPool.QueueUserWorkItem(AddressOf InitializeHomeService)

            ThreadPool.QueueUserWorkItem(AddressOf WriteVersionInfo)

            ' start new download service (ICE)
            ThreadPool.QueueUserWorkItem(AddressOf StartDownloadService)

        End If

        ' start database file monitor
        ThreadPool.QueueUserWorkItem(AddressOf StartDatabaseFileMonitor)

        ' Queued last and run on a pool thread because it may loop for hours waiting for customer
        ' details.
        ThreadPool.QueueUserWorkItem(AddressOf StartHeartbeatManager)

        ServerLog.Log("ElvaRia Library Server Service Started")

    End Sub

#Region "Library Heartbeat Manager Go"


    ''' <summary>
    ''' Retries every RETRY_INTERVAL minutes until customer details arrive, then builds a heartbeat
    ''' manager from the library paths, the product version and the main listener's address and
    ''' starts it. The loop ends after the first success; any exception ends the attempt for this
    ''' run with a log entry.
    ''' </summary>
    Private Sub StartHeartbeatManager(state As Object)
        'initialize
        Try
            Using hu As New CvHomeUser
                Dim customerInfo As au.com.elvaria.home.CustomerInfo = Nothing


                'retrieve customer info
                Do While (customerInfo Is Nothing)
                    customerInfo = hu.GetCustomerInfo()
                    If (customerInfo IsNot Nothing) Then

                        Dim binaryDirPath As String = ElvaRia.Data.Local.LibraryInfo.BinaryDirPath
                        ' The manager is only created when none exists, so another call after
                        ' success does not start a second instance.
                        If (_heartbeatManager Is Nothing) Then
                            Dim serviceProvider = ElvaRia.Heartbeat.HeartbeatManager.CreateBasicServices(Nothing)
                            Dim dataSource As New DirectLibraryDataSource(serviceProvider) With
                                {
                                    .BinaryDirPath = ElvaRia.Data.Local.LibraryInfo.BinaryDirPath,
                                    .DatabaseFilePath = ElvaRia.Data.Local.LibraryInfo.DatabaseFilePath,
                                    .LocalCacheDirPath = ElvaRia.Data.Local.LibraryInfo.LocalCacheDirPath
                                }

                            'initialize
                            _heartbeatManager = New ElvaRia.Heartbeat.HeartbeatManager(serviceProvider, customerInfo.CustomerCrmId, GetApplicationVersion(), binaryDirPath, New ElvaRia.Upload.Components.Data.Schedule.ScheduleManager, New ElvaRia.Upload.Components.Data.Sync.SyncData, GetMainServerIP(), dataSource)
                            _heartbeatManager.Start()

                            ServerLog.Log(Nothing, "ElvaRia Heartbeat instance has started.")

                        End If

                    Else
                        ' A Nothing result is treated as a passing outage: the thread sleeps
                        ' 300000 ms and tries again, with no limit on attempts.
                        ServerLog.Log(Nothing, String.Format("Unable to retrieve the customer details due to possible network or service outage and attempt to retrieve it in {0} minutes...", RETRY_INTERVAL))

                        'sleep
                        Thread.Sleep(RETRY_INTERVAL * 60 * 1000)
                    End If
                Loop
            End Using


        Catch ex As Exception
            ServerLog.Log(ex, "An error occurred while starting ElvaRia Heartbeat Manager")

        End Try

    End Sub

    ''' <summary>
    ''' Returns the primary listener's address as text, or Nothing when no main server is listed or
    ''' reading it fails; it reads serverStates without taking the access token.
    ''' </summary>
    Private Function GetMainServerIP() As String
        Dim mainIpAddress As String = Nothing
        Try
            Dim primaryServer As SyncServerState = serverStates.FirstOrDefault(Function(s) s.MainServer)

            If primaryServer IsNot Nothing Then
                mainIpAddress = primaryServer.Address.ToString()
            End If

        Catch ex As Exception

        End Try

        Return mainIpAddress
    End Function

    ''' <summary>
    ''' Reads the product version from the file of the executing assembly, falling back to "n/a"
    ''' only when no assembly is returned.
    ''' </summary>
    Private Function GetApplicationVersion() As String
        Dim appVersion As String = "n/a"
        Dim appAssembly = Assembly.GetExecutingAssembly()

        If (appAssembly IsNot Nothing) Then
            appVersion = FileVersionInfo.GetVersionInfo(appAssembly.Location).ProductVersion

        End If

        Return appVersion
    End Function
#End Region

    ''' <summary>
    ''' Checks folder permissions in a fixed order, data path, local cache, database, and returns
    ''' False at the first failure after setting the matching health status; True only when all
    ''' three pass. Failing to read the paths returns False with no health status set.
    ''' </summary>
    Private Function DoesServiceHaveSufficientIoPermission() As Boolean

        Dim dataPath As String = Nothing
        Dim databasePath As String = Nothing
        Dim localCachePath As String = Nothing

        'verify current user identity (perfect for WinNT and above. Not Win2000)
        'http://stackoverflow.com/questions/74374/accessing-sharepoint-list-from-service-account
        Try
            ' Identity analysis only informs the log: a failure is recorded and the permission
            ' checks still run.
            EnvironmentAnalyst.AnalyzeAuthenticationInfo()

        Catch ex As Exception
            ServerLog.Log(ex, "Failed to retrieve current Windows Identity.")

        End Try

        Try
            Using cvnet As New CvNetEx
                dataPath = cvnet.GetLibraryServerDataPath()
                databasePath = cvnet.GetLibraryServerDatabasePath()
                localCachePath = cvnet.GetLibraryServerLocalCachePath()
            End Using

            'in case localcache is not defined in the registry, use datapath instead
            If (String.IsNullOrWhiteSpace(localCachePath)) Then
                ' Example: when the cache path comes back empty or blank and the data path is
                ' D:\Data, D:\Data is checked twice, once as data folder and once as cache folder.
                localCachePath = dataPath
            End If

        Catch ex As Exception
            ServerLog.Log(ex, "Failed to retrieve the path information for data path and local cache path as well as database path.")

            Return False

        End Try

        'check permission for dataPath
        Try

            EnvironmentAnalyst.AnalyzeFolderPermissionsBinaryDirPath(dataPath)

        Catch ex As Exception
            If (_healthStatusManager IsNot Nothing) Then
                _healthStatusManager.SetHealthStatus(ElvaRia.Upload.Components.Models.LibraryServiceHealthStatus.BadFolderPermissionsBinaryDataPath)

            End If

            ServerLog.Log(ex, "The service did not have sufficient I/O permission to access the binary data directory.")
            Return False
        End Try


        'check permission for local cache path
        Try

            EnvironmentAnalyst.AnalyzeFolderPermissionsLocalCacheDirPath(localCachePath)

        Catch ex As Exception
            If (_healthStatusManager IsNot Nothing) Then
                _healthStatusManager.SetHealthStatus(ElvaRia.Upload.Components.Models.LibraryServiceHealthStatus.BadFolderPermissionsLocalCachePath)

            End If

            ServerLog.Log(ex, "The service did not have sufficient I/O permission to access the local cache directory.")
            Return False
        End Try


        'check permission for database path
        Try

            EnvironmentAnalyst.AnalyzeFolderPermissionsDatabaseFileDirPath(databasePath)

        Catch ex As Exception
            If (_healthStatusManager IsNot Nothing) Then
                _healthStatusManager.SetHealthStatus(ElvaRia.Upload.Components.Models.LibraryServiceHealthStatus.BadFolderPermissionsDatabaseFilePath)

            End If

            ServerLog.Log(ex, "The service did not have sufficient I/O permission to access the database directory.")
            Return False
        End Try

        ServerLog.Log(Nothing, "Folder permission validation is completed successfully.")

        Return True
    End Function

    ''' <summary>
    ''' Starts the home service if available and then saves its settings; the inner Catch logs and
    ''' rethrows so a failed start skips SaveSettingsToXml, and the outer Catch only writes the
    ''' error to the console.
    ''' </summary>
    Private Sub InitializeHomeService()
        Try
            Using hsc As New CvHomeServiceController
                Try
                    'initialize home service 
                    hsc.StartServiceIfAvailable()

                Catch ex As Exception
                    ServerLog.Log(ex, "unable to start ElvaRia Online Service.")

                    Throw
                End Try


                hsc.SaveSettingsToXml()

            End Using


        Catch ex As Exception
            Console.WriteLine(ex.ToString())

        End Try
    End Sub

    ''' <summary>
    ''' Records component versions on a pool thread; any failure is dropped without a log entry.
    ''' </summary>
    Private Sub WriteVersionInfo()
        Try
            Dim componentVersionRecorder As New ComponentVersionRecorder

            componentVersionRecorder.Record()
        Catch
            'no op
        End Try
    End Sub

    ''' <summary>
    ''' Returns at once and leaves all work to DelayStart on the thread pool, so the start request
    ''' completes even while DelayStart sleeps for -delay or waits on the database.
    ''' </summary>
    Protected Overrides Sub OnStart(ByVal args() As String)
        ThreadPool.QueueUserWorkItem(AddressOf Me.DelayStart, Nothing)
    End Sub

    ''' <summary>
    ''' The download service and listener threads go down before the timers, and the loggers close
    ''' last so the stop message is still written.
    ''' </summary>
    Protected Overrides Sub OnStop()
        StopDownloadService()

        ' Aborts listener threads without the cooperative steps of StopServerThreads and leaves
        ' serverStates as it is.
        ForceStopServerThreads()
        StopAllTimers()
        ServerLog.Log("ElvaRia Publisher Service Stopped")

        ServerLog.CloseLoggers()

    End Sub

    ''' <summary>
    ''' Every 5 seconds compares the primary listener's address with the address now at the
    ''' registry's NIC index and, when they differ, stops and rebuilds every listener. Until
    ''' start-up has added a main server it exits at once, so early ticks do nothing.
    ''' </summary>
    Private Sub Timer1_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles IPAddressCheck.Elapsed


        ' Skips the tick when the token is busy, for example while DelayStart is still starting
        ' servers.
        If ThreadSafeAccessor.AcquireAccess(serverStatesAccessToken, serverStatesAccessTimeout) = False Then Exit Sub
        Try
            Dim primaryServer As SyncServerState = serverStates.FirstOrDefault(Function(s) s.MainServer)

            If primaryServer Is Nothing Then Exit Sub

            Dim oldIPAddress As IPAddress = primaryServer.Address
            If oldIPAddress Is Nothing Then Exit Sub

            Dim oldInterfaceNum As Integer = primaryServer.NicIndex

            Dim ipAddresses = SyncServer.GetInterNetworkAddressList()

            Dim newIPAddress As IPAddress = Nothing

            Dim nicIndex As Integer = GetMainServerNic()

            ' Example: NIC set to 2 with only two addresses, indexes 0 and 1, throws here; the
            ' empty Catch below swallows it and the Finally still returns the token.
            If nicIndex >= ipAddresses.Count Then
                Throw New IndexOutOfRangeException(String.Format("NIC index is our of the IP address range. NIC #{0}", nicIndex))
            End If

            newIPAddress = ipAddresses(nicIndex)

            ' A loopback address at that index is ignored, so listeners are never moved onto
            ' 127.0.0.1.
            If String.Compare(newIPAddress.ToString(), "127.0.0.1", True) = 0 Then
                Exit Sub
            End If

            ' Addresses are compared as text; a changed NIC number with the same address does not
            ' trigger a restart.
            If newIPAddress.ToString() <> oldIPAddress.ToString() Then
                Dim displayer As IDisplayer = LibraryComponentServiceProvider.GetService(Of IDisplayer)()
                Dim sMessage As String = String.Format("The listening IP address has changed to: {0} on NIC #{1}", newIPAddress.ToString(), nicIndex)
                ServerLog.Log(sMessage)
                displayer.Message = sMessage

                ' Runs while the token is still held, so the rebuild cannot interleave with
                ' another tick or with start-up.
                StopServerThreads()
                InitiateMainServer()
                InitiateMultiHomedServerThreads()
            End If

        Catch
            'Error flag - NA
        Finally
            ThreadSafeAccessor.ReturnAccess(serverStatesAccessToken)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the registry value NIC, defaulting to 0; CInt throws when the stored text is not a
    ''' number.
    ''' </summary>
    Private Function GetMainServerNic() As Integer
        Return CInt(RegistryUtil.GetRegistryValue("NIC", "0"))
    End Function

    ''' <summary>
    ''' Reads NIC1, NIC2 and so on; the default -1 marks an unset slot, which
    ''' InitiateMultiHomedServerThreads skips.
    ''' </summary>
    Private Function GetAdditionalServerNic(InterfaceNumber As Integer) As Integer
        Return CInt(RegistryUtil.GetRegistryValue("NIC" & InterfaceNumber.ToString(), "-1"))
    End Function

    ''' <summary>
    ''' Sets LicenseKey to the record ID for type-1 records that have an item code or positive
    ''' GlobalID, no usable key, and a LocationRef not divisible by 8379. Returns the rows changed,
    ''' or -1 when no connection is available or any error occurs; a thread abort is rethrown
    ''' instead of becoming -1.
    ''' </summary>
    Private Function FlagInvalidLicensedRecordsToRelicense() As Integer
        Dim rowsAffected As Integer = 0
        Dim sql As String = Nothing

        Dim oleDbConnection As OleDbConnection = Nothing
        Dim command As OleDbCommand = Nothing

        Try
            sql = String.Format("UPDATE CV_Videos SET LicenseKey = ID " & _
                                "WHERE ((LocationRef MOD 8379) > 0) " & _
                                "AND (LicenseKey IS NULL OR LicenseKey = '0' OR LicenseKey = '') " & _
                                "AND ((ItemCode IS NOT NULL AND ItemCode <> '') " & _
                                "OR GlobalID > 0) " & _
                                "AND ObjectTypeID = 1")

            Dim db As New Database()
            oleDbConnection = db.GetConnection()
            If oleDbConnection Is Nothing Then
                Return -1
            End If

            command = New OleDbCommand(sql, oleDbConnection)
            oleDbConnection.Open()

            Try
                rowsAffected = command.ExecuteNonQuery()

            Finally
                ' Closed in its own Finally so a failed update still closes the connection before
                ' the outer Finally disposes it.
                oleDbConnection.Close()

            End Try

            Return rowsAffected

        Catch ex1 As ThreadAbortException
            Throw

        Catch ex As Exception
            Return -1

        Finally
            If command IsNot Nothing Then
                command.Dispose()
            End If

            If oleDbConnection IsNot Nothing Then
                oleDbConnection.Dispose()
            End If

        End Try

    End Function

    ''' <summary>
    ''' Marked obsolete with the error flag, so any call to it fails to compile. It rebuilds
    ''' InvalidVideos from image-collection records whose key check fails and filters those IDs out
    ''' of the data source; any error is logged with a fixed message and the exception itself
    ''' dropped.
    ''' </summary>
    <Obsolete("Use CvContentLicenceManager.FilterExpiredLicensedRecords(ByVal datasource As LibraryDataSource) instead", True)> _
    <CLSCompliant(False)> _
    Public Shared Sub ValidateLicensedVideos(ByVal datasource As LibraryDataSource)
        ServerLog.Log("Compile a list of invalid videos")

        Try

            Dim sCurrentLicenseKey As String = BrireRen.LicenseKeyCheck.GetLicenseKey()

            Dim cvdbRecords As List(Of CvdbRecord) = BrireRen.Data.LibraryDataSourceGetData.GetAllRecords(Of CvdbRecord)(datasource)

            InvalidVideos.Clear()

            For Each record As CvdbRecord In cvdbRecords
                ' Records of every package type other than ImageCollection skip the check.
                If (record.Package_Type <> FenviNor.ClkPackage.ObjectType.ImageCollection) Then
                    Continue For
                End If

                'if the video is a licensed object (video), validate the license key
                If ValidateVideo(record.LocationReference, record.LicenseKey, sCurrentLicenseKey, record.ID) = False Then
                    InvalidVideos.Add(record.ID)
                End If
            Next

            'remove the invalid videos
            BrireRen.Data.LibraryDataSourceFillTable.FilterInvalidVideos(datasource, InvalidVideos)

        Catch ex As Exception
            ServerLog.Log("ElvaRia Library Server was unable to validate the licensed videos within your ElvaRia Library Server database")
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when the check applies and the software key is empty or the computed key
    ''' differs; it applies when locationRef is 0 or divisible by neither 7856 nor 8379. Any
    ''' exception inside, such as a key shorter than 20 characters, leads to True.
    ''' </summary>
    Private Shared Function ValidateVideo(locationRef As Long, videoLicenseKey As String, softwareLicenseKey As String, videoID As Integer) As Boolean
        Try

            If locationRef = 0 Or Not (locationRef Mod 7856 = 0 Or locationRef Mod 8379 = 0) Then
                Dim calculatedVideoLicenseKey As String

                If String.IsNullOrEmpty(softwareLicenseKey) Then
                    Return False
                End If

                ' Mod binds more loosely than *, so this is (remainder * videoID) Mod 1432.
                ' Example: a remainder of 10 and videoID 200 give 2000 Mod 1432 = 568, stored as
                ' the text "568".
                calculatedVideoLicenseKey = returnRemainder(softwareLicenseKey, 1764) * videoID Mod 1432
                ' The text is converted back to a number, multiplied by the key's remainder for
                ' videoID and stored as text again for the string comparison below; with videoID 0
                ' that remainder divides by zero and the Catch yields True.
                calculatedVideoLicenseKey = calculatedVideoLicenseKey * returnRemainder(softwareLicenseKey, videoID)

                If videoLicenseKey <> calculatedVideoLicenseKey Then
                    Return False
                End If
            End If

        Catch
            'no op
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Splits the first 20 characters into two 10-digit numbers, scales the first by 10^10, and
    ''' returns the sum of both remainders reduced by moddedby once more. Example with moddedby 7,
    ''' first ten digits reading 1 and next ten reading 2: 10^10 Mod 7 = 4, 2 Mod 7 = 2, result 6.
    ''' Non-numeric or shorter text throws.
    ''' </summary>
    Private Shared Function returnRemainder(ByVal licenseKey As String, ByVal moddedby As Integer) As Integer
        Dim part1 As Double
        Dim part2 As Long
        part1 = CDbl(licenseKey.Substring(0, 10)) * 10000000000
        part2 = licenseKey.Substring(10, 10)
        Return (part1 Mod moddedby + part2 Mod moddedby) Mod moddedby
    End Function

    ''' <summary>
    ''' Creates the shared component service provider, primes the SSO URL, registers a content
    ''' deleter and schedules two callbacks on the library scheduler; failures in the SSO step or
    ''' the scheduling are swallowed.
    ''' </summary>
    Private Sub StartLibraryComponentService()
        Dim serviceProvider As IServiceProvider = ElvaRia.Library.Components.Host.HostServiceProvider.CreateBasicServices(Nothing)
        LibraryComponentServiceProvider = serviceProvider

        'initializes and figures out the server-side sso url and the other variable 
        Try
            serviceProvider.GetService(Of IOnlineInfoManager)().GetSsoUrl()
        Catch
            'no op

        End Try

        Try
            ' First run 30 seconds after start; by default the start callback then repeats every 8
            ' hours, 28800000 ms.
            Dim dueTime As Integer = 30000
            Dim period As Integer = 8 * 60 * 60 * 1000

            Dim removeBinaryDataScheduleIntervalMinutes As Integer = My.Settings.RemoveBinaryDataScheduleIntervalMinutes

            'set the next schedule time.
            If removeBinaryDataScheduleIntervalMinutes > 0 Then
                ' A positive setting replaces the default; example: 30 minutes gives 60000 * 30 =
                ' 1800000 ms. Zero or negative keeps 8 hours.
                period = 60000 * removeBinaryDataScheduleIntervalMinutes

            End If

            Using cvnet As New CvNetEx
                ' The deleter gets its own data source on the same database and data paths; the
                ' lambda re-reads the removal option on every call instead of fixing it at
                ' start-up.
                LibraryComponentServiceProvider.AddService(GetType(ILibraryContentDeleter), New LibraryContentDeleter(New DirectLibraryDataSource() With {.DatabaseFilePath = cvnet.GetLibraryServerDatabasePath(), .BinaryDirPath = cvnet.GetLibraryServerDataPath()}, Function() CVOptionReader.LibraryAllowBinaryDataRemoval() > 0))
            End Using

            Dim scheduler As ILibraryScheduler = serviceProvider.GetService(Of ILibraryScheduler)()
            scheduler.Add(AddressOf LibraryContentDeleterStartScheduleCallback, Nothing, dueTime, period)

            period = 600000 '10 minute
            ' The stop callback uses a fixed 10-minute period, so after the removal option is
            ' switched off EndDeletion is called within about ten minutes.
            scheduler.Add(AddressOf LibraryContentDeleterStopScheduleCallback, Nothing, dueTime, period)

        Catch
            'no-op
        End Try

    End Sub

    ''' <summary>
    ''' Runs deletion only while the removal option is above zero, continuing from the deleter's
    ''' saved state or from a new state when none exists.
    ''' </summary>
    Private Sub LibraryContentDeleterStartScheduleCallback(ByVal state As Object)
        Dim libraryContentDeleter As ILibraryContentDeleter = LibraryComponentServiceProvider.GetService(Of ILibraryContentDeleter)()

        If (libraryContentDeleter Is Nothing) OrElse (CVOptionReader.LibraryAllowBinaryDataRemoval() <= 0) Then
            Return
        End If

        If (libraryContentDeleter IsNot Nothing) Then
            Dim deletionState As LibraryContentDeletionState = libraryContentDeleter.GetState()

            If deletionState Is Nothing Then
                deletionState = New LibraryContentDeletionState()
            End If

            libraryContentDeleter.Delete(deletionState)
        End If

    End Sub

    ''' <summary>
    ''' Mirror of the start callback: acts only when the removal option is zero or below, and then
    ''' tells the deleter to end its deletion.
    ''' </summary>
    Private Sub LibraryContentDeleterStopScheduleCallback(ByVal state As Object)
        Dim libraryContentDeleter As ILibraryContentDeleter = LibraryComponentServiceProvider.GetService(Of ILibraryContentDeleter)()

        If (libraryContentDeleter Is Nothing) OrElse (CVOptionReader.LibraryAllowBinaryDataRemoval() > 0) Then
            Return
        End If

        If (libraryContentDeleter IsNot Nothing) Then
            libraryContentDeleter.EndDeletion()
        End If
    End Sub

    ''' <summary>
    ''' Stops the service through the service control manager by finding it by name, which leads to
    ''' OnStop; the name has to match ServiceName from InitializeComponent, or no service is found
    ''' and nothing is stopped.
    ''' </summary>
    Private Sub stopServer()
        Dim ServicesToCheck() As ServiceProcess.ServiceController
        Try
            ServicesToCheck = System.ServiceProcess.ServiceController.GetServices()
        Catch ex As NotImplementedException
            ' mono-service has no service manager to ask: the service stops itself (OnStop runs).
            Me.Stop()
            ServerLog.Log("ElvaRia Publisher Service stopped")
            Exit Sub
        End Try
        Dim ServiceToControl As ServiceProcess.ServiceController
        For Each ServiceToControl In ServicesToCheck

            If ServiceToControl.ServiceName = "ElvaRia Library Server" Then
                ServiceToControl.Stop()
                ServerLog.Log("ElvaRia Publisher Service stopped")
                Exit Sub
            End If
        Next

    End Sub


    ''' <summary>
    ''' Results 0, 1, 2, 5 and 6 stop the service, 3 and 7 only log, and any other value does
    ''' neither. All messages share the registrationInfoPrintedToLog flag, so only the first one in
    ''' the life of the process is written.
    ''' </summary>
    Private Sub CheckRegistration()
        Dim registration As New LicenseKeyCheck()
        Dim registrationResult As Integer = registration.GetRegistrationResult()
        ' The raw result is logged on every check, before any case is handled.
        ServerLog.Log(CStr(registrationResult))

        Select Case registrationResult
            Case 0
                stopServer()
                Exit Sub
            Case 1 ' Clock reversed
                If registrationInfoPrintedToLog = False Then
                    ServerLog.Log("Your ElvaRia Publisher licence key has expired since your system clock was reversed.")
                    registrationInfoPrintedToLog = True
                End If
                stopServer()
                Exit Sub
            Case 2 ' key expired
                If registrationInfoPrintedToLog = False Then
                    ServerLog.Log("Your ElvaRia Publisher licence key has expired.")
                    registrationInfoPrintedToLog = True
                End If
                stopServer()
                Exit Sub
            Case 3 ' key expiring in 30 days
                If registrationInfoPrintedToLog = False Then
                    ServerLog.Log("Your ElvaRia Publisher licence key will expire within 30 days.")
                    registrationInfoPrintedToLog = True
                End If
                Exit Sub
            Case 5
                If registrationInfoPrintedToLog = False Then
                    ServerLog.Log("Your ElvaRia Publisher licence key will expire in 30 days.")
                    registrationInfoPrintedToLog = True
                End If
                stopServer()
                Exit Sub
            Case 6 ' key expired
                If registrationInfoPrintedToLog = False Then
                    ServerLog.Log("Your ElvaRia Publisher licence key has expired.")
                    registrationInfoPrintedToLog = True
                End If
                stopServer()
                Exit Sub
            Case 7 ' key expiring in 10 days
                If registrationInfoPrintedToLog = False Then
                    ServerLog.Log("Your ElvaRia Publisher licence key will expire within 10 days.")
                    registrationInfoPrintedToLog = True
                End If
        End Select

        ' Only results that did not exit above reach this point: 7 and values with no case of
        ' their own.
        If (Not registrationResult = 1 Or registrationResult <> 0) Then
            Dim lastUseCheck As New LicenseKeyCheck()
            lastUseCheck.SetLastUseDate()


        End If

        ' Errors from the final licence validation are ignored.
        Try
            Dim licKeyCheck As New LicenseKeyCheck()
            licKeyCheck.validateElvaRiaLicense()
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Opens the library key under HKLM for writing and adds each missing media-type flag with the
    ''' value "1", leaving existing values untouched. If the key is absent, OpenSubKey returns
    ''' Nothing, the first GetValue throws, and only the exception message is logged.
    ''' </summary>
    Private Sub setSupportedMediaTypes()
        Try

            Using regKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Library", True)

                If regKey.GetValue("supportAudio") Is Nothing Then
                    ServerLog.Log("SupportAudio registry key is missing, Creating key now")
                    regKey.SetValue("supportAudio", "1")
                End If

                If regKey.GetValue("supportImageCollections") Is Nothing Then
                    ServerLog.Log("supportImageCollections registry key is missing, Creating key now")
                    regKey.SetValue("supportImageCollections", "1")
                End If

                If regKey.GetValue("supportLearningObjects") Is Nothing Then
                    ServerLog.Log("supportLearningObjects registry key is missing, Creating key now")
                    regKey.SetValue("supportLearningObjects", "1")
                End If

                If regKey.GetValue("supportPodcasts") Is Nothing Then
                    ServerLog.Log("supportPodcasts registry key is missing, Creating key now")
                    regKey.SetValue("supportPodcasts", "1")
                End If

            End Using

        Catch exc As Exception
            ServerLog.Log(exc.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Any exception from CheckRegistration is replaced by a fixed message; the exception itself is
    ''' not logged.
    ''' </summary>
    Private Sub RegistrationCheckTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles RegistrationCheckTimer.Elapsed
        Try
            CheckRegistration()
        Catch exc As Exception
            ServerLog.Log("An error has occurred whilst checking for your ElvaRia Publisher user licence. Error: -1401" & vbCr & vbCr & "Please contact ElvaRia to solve this issue.")
        End Try

    End Sub

    ''' <summary>
    ''' Loads every row with ObjectTypeID 6 and asks the podcast manager to refresh each one's
    ''' episode list by ID. A failing query ends the tick without a log entry; a failing row is
    ''' logged and the loop moves to the next row.
    ''' </summary>
    Private Sub PodcastUpdateTimer_Tick(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles PodcastUpdateTimer.Elapsed

        Dim podcastChannelManager As New DalneZo.PodcastChannelManager(CvLibraryInfo.DatabaseDirPath & "\CVDB.mdb", CvLibraryInfo.DatabaseDirPath)

        Dim db As New Database()
        Dim dsEpisodes As DataSet

        Try
            dsEpisodes = db.GetDataOC("SELECT * FROM CV_Videos WHERE ObjectTypeID=6;", "Podcasts")
        Catch ex As Exception
            podcastChannelManager = Nothing
            Exit Sub
        End Try

        ServerLog.Log("Updating podcast channel")

        Try
            For Each dr As DataRow In dsEpisodes.Tables("Podcasts").Rows
                Try
                    podcastChannelManager.UpdateEpisodeList(CInt(dr("ID")))
                Catch ex As Exception
                    ServerLog.Log(ex.Message)
                End Try

            Next
        Catch ex As Exception
            ServerLog.Log(ex.Message)
        End Try



        ServerLog.Log("Podcast channels updated")
        podcastChannelManager = Nothing

    End Sub

    ''' <summary>
    ''' Sets WebStartPlusAvailable to whether a service of that name exists, compared without regard
    ''' to case; it is reset to False first so a failed lookup leaves False.
    ''' </summary>
    Private Sub CheckWebstartServer()
        Try
            WebStartPlusAvailable = False

            WebStartPlusAvailable = (From svc In ServiceController.GetServices() _
                    Where String.Compare(svc.ServiceName, "ElvaRia WebStart Server", True) = 0 _
                    Select svc).Count() > 0

        Catch ex As Exception
            ServerLog.Log(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Only the database is contacted: it reads OptionValue for OptionID 3 and turns detailed
    ''' request logging and server logging on when it is 1, off for any other value or a missing
    ''' row. An error is logged and leaves both flags as they were.
    ''' </summary>
    Private Sub CheckDBandLdapConnections()
        Dim sqlOptionValue As Integer = 0

        Try
            Using dbconnection As OleDbConnection = (New Database()).GetConnection()
                Try
                    dbconnection.Open()
                    Dim sql As String = "SELECT OptionValue FROM CV_Options WHERE OptionID=3;"

                    Using dbcmd As OleDbCommand = New OleDbCommand(sql, dbconnection)
                        ' Bounds the wait on this start-up query at 30 seconds.
                        dbcmd.CommandTimeout = 30
                        Dim result As Object = dbcmd.ExecuteScalar()

                        If (result IsNot Nothing) Then
                            sqlOptionValue = CInt(result)
                        End If
                    End Using

                Finally
                    dbconnection.Close()
                End Try
            End Using

            'READ detailed LOG PREFERENCE 
            If sqlOptionValue = 1 Then
                RequestLog.DetailedLogging = True
                ServerLog.PerformLogging = True
            Else
                RequestLog.DetailedLogging = False
                ServerLog.PerformLogging = False
            End If

        Catch ex As Exception
            ServerLog.Log(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Builds the primary SyncServer on the registry's NIC index, records its state in serverStates
    ''' and starts its listening thread; callers hold the serverStates token. Errors are logged and
    ''' the method returns normally, so start-up continues without a main server.
    ''' </summary>
    Private Sub InitiateMainServer()
        ServerLog.Log("Begin the PRIMARY server initialisation phase")
        Try
            Dim servIsMain As Boolean = True
            Dim servNicIndex As Integer = GetMainServerNic()
            Dim serviceProvider As IServiceProvider = LibraryComponentServiceProvider

            Dim server As New SyncServer() With {.LibraryServiceHealthManager = _healthStatusManager}
            server.InitializeServices(serviceProvider)

            ' The state is added before the thread starts and keeps a reference to the thread, so
            ' StopServerThreads and the IP check timer can find and stop it.
            Dim serverState As New SyncServerState() With {.MainServer = servIsMain, .NicIndex = servNicIndex, .Server = server}
            serverStates.Add(serverState)

            Dim sThread As New Thread(Sub() server.StartListening(serverState)) With {.Name = "Server Network Thread (Main Server)"}
            serverState.ServerThread = sThread
            sThread.Start()
        Catch ex As Exception
            ServerLog.Log(String.Format("Error occurred while starting main server. {0}", ex.Message))
        End Try
    End Sub

    ''' <summary>
    ''' Same sequence as InitiateMainServer for an extra interface, marked as not main so the IP
    ''' check timer and GetMainServerIP pass over it.
    ''' </summary>
    Private Sub InitiateServer(ByVal nicIndex As Integer)
        ServerLog.Log(String.Format("Initiating server at NIC #{0}", nicIndex))

        Try
            Dim servIsMain As Boolean = False
            Dim serviceProvider As IServiceProvider = LibraryComponentServiceProvider

            Dim server As New SyncServer() With {.LibraryServiceHealthManager = _healthStatusManager}
            server.InitializeServices(serviceProvider)

            Dim serverState As New SyncServerState() With {.MainServer = servIsMain, .NicIndex = nicIndex, .Server = server}
            serverStates.Add(serverState)

            Dim sThread As New Thread(Sub() server.StartListening(serverState)) With {.Name = String.Format("Server Network Thread (NIC #{0})", nicIndex)}
            serverState.ServerThread = sThread
            sThread.Start()
        Catch ex As Exception
            ServerLog.Log(String.Format("An error occurred while starting server NIC #{0}. {1}", nicIndex, ex.ToString()))
        End Try
    End Sub

    ''' <summary>
    ''' Initiate the server threads factoring in the multi-homing-aware IP interfaces
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitiateMultiHomedServerThreads()
        Dim mainNicIndex As Integer = GetMainServerNic()
        ' Tracks interface indexes already bound, seeded with the main one, so two slots naming
        ' the same NIC bind it once. Example: NIC=0, NIC1=2, NIC2=0, NIC3 unset: only NIC 2 gets
        ' an extra server, and NIC2 is logged as already in use.
        Dim nicUsed As New Hashtable()

        nicUsed.Add(mainNicIndex, "status::used")

        ' With one address or none, no extra listeners start even when NIC1 to NIC15 are set.
        If SyncServer.GetInterNetworkAddressList().Count <= 1 Then
            ServerLog.Log("There might be just one IP address assigned to this computer, so the default NIC will be used.")

            Exit Sub
        End If

        ' Slots NIC1 to NIC15 are read, each in its own Try so one bad value does not stop the
        ' rest.
        For nic As Integer = 1 To 15 'there can only be a finite number of network interfaces. 
            Try
                Dim serverNic As Integer = GetAdditionalServerNic(nic)
                If serverNic >= 0 Then
                    If nicUsed.Contains(serverNic) Then
                        ServerLog.Log(String.Format("Aborting bind to NIC #{0}, sever already exists on this interface", serverNic))
                    Else
                        nicUsed.Add(serverNic, "status::used")
                        InitiateServer(serverNic)
                    End If
                End If
            Catch ex As Exception
                ServerLog.Log(String.Format("Error occurred while initiating multiple home servers. {0}", ex.ToString()))
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Starts the exporter's Start method on a named thread from ThreadFactory; a failure only logs
    ''' a file-permission hint.
    ''' </summary>
    Private Sub InitDataExporter()
        Try
            DataExporter = New ElvaRiaDataExporterService()

            Dim start As ThreadStart = AddressOf DataExporter.Start

            DataExporterThread = ThreadFactory.CreateThread(start)
            DataExporterThread.Name = "Server Data Exporter"
            ' A background thread: while it waits for the database it does not keep a stopped service running.
            DataExporterThread.IsBackground = True
            DataExporterThread.Start()
        Catch ex As Exception
            ServerLog.Log("The XML Data feeder was unable to initialize. Please review your file permissions.")
        End Try

    End Sub

    ''' <summary>
    ''' Cooperative shutdown used by the IP check timer: each server is marked Stopping and its
    ''' listener signalled, then aborted and joined for up to 60 seconds only if it has not reached
    ''' Stopped. Every state is disposed whatever happens, and the list is emptied afterwards.
    ''' </summary>
    Private Sub StopServerThreads()
        'Abort all the threads available in the list.
        Dim accessTO As Integer = serverStatesAccessTimeout

        For Each sss As SyncServerState In serverStates
            Try
                sss.Status = SyncServerState.ServerStatus.Stopping
                Try
                    sss.ListenerSignaller.Set()
                Catch
                End Try

                ' Taking and at once returning the server's own token makes this step wait, up to
                ' the timeout, while the listener holds it, giving it a chance to reach Stopped
                ' before the status check.
                If ThreadSafeAccessor.AcquireAccess(sss.AccessToken, accessTO) Then
                    ThreadSafeAccessor.ReturnAccess(sss.AccessToken)
                End If
                If sss.Status <> SyncServerState.ServerStatus.Stopped Then
                    sss.ServerThread.Abort()
                    sss.ServerThread.Join(accessTO)
                End If
            Catch ex As Exception
                ServerLog.Log("Unable to shutdown server thread.")
                ' Names the failing server by its thread name, or by its endpoint when the thread
                ' has no name.
                Try
                    Dim serverThreadName As String = Nothing
                    If sss.ServerThread IsNot Nothing Then
                        serverThreadName = sss.ServerThread.Name
                    End If

                    If String.IsNullOrEmpty(serverThreadName) Then
                        Dim address = sss.EndPoint
                        If (address IsNot Nothing) Then
                            serverThreadName = address.ToString()
                        End If
                    End If

                    ServerLog.Log("      " + serverThreadName)

                Catch
                End Try

            Finally
                Try
                    sss.Dispose()
                Catch

                End Try
            End Try
        Next

        ' Cleared only after every state is disposed; the IP check then rebuilds the list from
        ' scratch.
        serverStates.Clear()
    End Sub

    ''' <summary>
    ''' Used by OnStop: aborts each thread and disposes its state without waiting, looping over a
    ''' copy of the list. States with no thread are neither aborted nor disposed, and serverStates
    ''' keeps its entries.
    ''' </summary>
    Private Sub ForceStopServerThreads()
        Try
            Dim stateList As List(Of SyncServerState) = serverStates.ToList()

            For Each sessionState As SyncServerState In stateList
                If sessionState.ServerThread IsNot Nothing Then
                    Try
                        sessionState.ServerThread.Abort()
                    Catch
                    End Try

                    Try
                        sessionState.Dispose()
                    Catch
                    End Try
                End If
            Next
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Defers to the base class; CanHandlePowerEvent is set in InitializeComponent so power events
    ''' reach this override.
    ''' </summary>
    Protected Overrides Function OnPowerEvent(ByVal powerStatus As System.ServiceProcess.PowerBroadcastStatus) As Boolean
        Return MyBase.OnPowerEvent(powerStatus)
    End Function

    ''' <summary>
    ''' Only calls the base implementation; this class adds no shutdown work of its own here.
    ''' </summary>
    Protected Overrides Sub OnShutdown()
        MyBase.OnShutdown()
    End Sub

    ''' <summary>
    ''' Waits for customer details, retrying every RETRY_INTERVAL minutes with BadHomeServiceData
    ''' set while they are missing and cleared once they arrive, then publishes country code and
    ''' customer GUID to the download host provider and starts hosting. Provider and host manager
    ''' are created only on first use; any exception ends the attempt with a log entry.
    ''' </summary>
    Private Sub StartDownloadService()


        'get customer info
        Try
            Using hu As New CvHomeUser
                Dim customerInfo As au.com.elvaria.home.CustomerInfo = Nothing


                'retrieve customer info
                Do While (customerInfo Is Nothing)
                    customerInfo = hu.GetCustomerInfo()
                    If (customerInfo IsNot Nothing) Then
                        ElvaRia.Library.DownloadService.Host.HostServiceProvider.CountryCode = customerInfo.CountryCode
                        ElvaRia.Library.DownloadService.Host.HostServiceProvider.CustomerGuid = customerInfo.CustomerGuid
                        If (_healthStatusManager IsNot Nothing) Then
                            _healthStatusManager.ClearHealthStatus(ElvaRia.Upload.Components.Models.LibraryServiceHealthStatus.BadHomeServiceData)

                        End If
                    Else
                        If (_healthStatusManager IsNot Nothing) Then
                            _healthStatusManager.SetHealthStatus(ElvaRia.Upload.Components.Models.LibraryServiceHealthStatus.BadHomeServiceData)

                        End If

                        ServerLog.Log(Nothing, String.Format("Unable to retrieve the customer details due to possible network or service outage and attempt to retrieve it in {0} minutes...", RETRY_INTERVAL))

                        Thread.Sleep(RETRY_INTERVAL * 60 * 1000)
                    End If
                Loop
            End Using
            'download service
            If (downloadServiceProvider Is Nothing) Then
                downloadServiceProvider = ElvaRia.Library.DownloadService.Host.HostServiceProvider.CreateBasicServices(Nothing)
            End If

            If (downloadServiceHostMgr Is Nothing) Then
                downloadServiceHostMgr = New DownloadServiceLocalHostManager(downloadServiceProvider)
            End If

            ' Runs after the country code and GUID are set above, so hosting starts with the
            ' customer's details in place.
            downloadServiceHostMgr.StartHosting()

            If (_healthStatusManager IsNot Nothing) Then
                ' Hands the host to the health manager for status pushes, then checks health once
                ' hosting is up.
                _healthStatusManager.PushToDownloadServiceManager = downloadServiceHostMgr
                _healthStatusManager.CheckServiceHealth()
            End If

        Catch ex As Exception
            ServerLog.Log(ex, "unable to start ElvaRia Download Service")

        End Try

    End Sub

    ''' <summary>
    ''' Disposes the host manager and then its provider, each in its own Try so a failure in the
    ''' first does not skip the second; neither error is logged.
    ''' </summary>
    Private Sub StopDownloadService()
        Try
            If (downloadServiceHostMgr IsNot Nothing) Then
                downloadServiceHostMgr.Dispose()
            End If

        Catch
            'no op
        End Try

        Try
            If (downloadServiceProvider IsNot Nothing) Then
                downloadServiceProvider.Dispose()
            End If

        Catch
            'no op
        End Try
    End Sub

    ''' <summary>
    ''' Stops the three designer timers; an Elapsed handler already running still finishes.
    ''' </summary>
    Private Sub StopAllTimers()
        PodcastUpdateTimer.Stop()
        IPAddressCheck.Stop()
        RegistrationCheckTimer.Stop()
    End Sub

    ''' <summary>
    ''' Moves lines from ElvaRiaPublisherRequests.txt into RenvoVelRequests.txt in the
    ''' database folder. When the target exists, only trimmed lines not already present are
    ''' appended, and repeats in the source are appended once. A new target receives every line.
    ''' </summary>
    Private Sub StartRequestLogFileHotFix()
        Const COMMON_SUFFIX As String = ".txt"
        Const PUBLISHERREQUEST_LOGNAME As String = "ElvaRiaPublisherRequests" & COMMON_SUFFIX
        Const LIBRARYREQUEST_LOGNAME As String = "RenvoVelRequests" & COMMON_SUFFIX

        Dim requestLogFileName As String = PUBLISHERREQUEST_LOGNAME
        Dim newRequestLogFileName As String = LIBRARYREQUEST_LOGNAME
        Dim publisherLogFilePath As String = Nothing
        Dim libraryLogFilePath As String = Nothing
        Dim requestLogs As List(Of String) = Nothing
        Dim oldRequestLogs As List(Of String) = Nothing


        Try

            publisherLogFilePath = Path.Combine(CvLibraryInfo.DatabaseDirPath, requestLogFileName)
            ' Nothing to do when no old publisher log exists, which is the usual case after one
            ' successful run because the file is deleted at the end.
            If String.IsNullOrEmpty(publisherLogFilePath) OrElse (Not File.Exists(publisherLogFilePath)) Then
                Return
            End If

            'read all old request logs from file
            requestLogs = New List(Of String)()
            oldRequestLogs = New List(Of String)

            libraryLogFilePath = Path.Combine(CvLibraryInfo.DatabaseDirPath, newRequestLogFileName) 'reserved for future improvement
            If String.IsNullOrEmpty(libraryLogFilePath) Then
                ServerLog.Log("Invalid request log file path.")
                Return
            End If

            ' Lines are trimmed before comparison, so entries that differ only in surrounding
            ' spaces count as the same request.
            For Each existingRequest As String In File.ReadAllLines(publisherLogFilePath)
                requestLogs.Add(existingRequest.Trim())
            Next

            If (File.Exists(libraryLogFilePath)) Then
                'read all old request logs from file
                For Each oldRequest As String In File.ReadAllLines(libraryLogFilePath)
                    oldRequestLogs.Add(oldRequest.Trim())
                Next

                Using writer As IO.StreamWriter = IO.File.AppendText(libraryLogFilePath)
                    For Each request As String In requestLogs
                        ' Adding each written line to oldRequestLogs keeps repeats in the source
                        ' from being written twice. Example: target holds A, source holds A, B, B:
                        ' only B is appended, once.
                        If Not oldRequestLogs.Contains(request) Then
                            writer.WriteLine(request)
                            oldRequestLogs.Add(request)
                        End If
                    Next
                End Using
            Else
                ' An empty source creates no target file; the source is still deleted below.
                If requestLogs.Count > 0 Then
                    Using writer As IO.StreamWriter = New StreamWriter(libraryLogFilePath)
                        For Each request As String In requestLogs
                            writer.WriteLine(request)

                        Next
                    End Using

                End If
            End If

            ' Deleted only after the target has been written; on an exception the old file stays,
            ' so the next start repeats the merge.
            File.Delete(publisherLogFilePath)

        Catch ex As Exception

            ServerLog.Log(String.Format("Error occurs while fixing the request log data: {0}", ex.ToString()))

        Finally
            If oldRequestLogs IsNot Nothing Then
                oldRequestLogs.Clear()
                oldRequestLogs = Nothing

            End If

            If (requestLogs IsNot Nothing) Then
                requestLogs.Clear()
                requestLogs = Nothing

            End If
        End Try

    End Sub


#Region "Database File Change Monitor"

    ''' <summary>
    ''' Creates a change monitor on the library database file and routes each reported change to
    ''' OnDatabaseFileChanged; a failure is logged and the service runs without live reloads.
    ''' </summary>
    Private Sub StartDatabaseFileMonitor()
        Try
            databaseFileMonitor = ElvaRia.Data.Local.Controllers.DataChangeMonitorFactory.CreateFileChangeMonitor(Nothing, ElvaRia.Data.Local.LibraryInfo.DatabaseFilePath, 10000, True)
            AddHandler databaseFileMonitor.DataChanged, AddressOf OnDatabaseFileChanged

            databaseFileMonitor.StartMonitoring()

        Catch ex As Exception
            ServerLog.Log(ex, "error occurred while starting database file monitor.")

        End Try
    End Sub

    ''' <summary>
    ''' Unhooks the handler before stopping so a change reported during disposal no longer reloads
    ''' data; called from Dispose.
    ''' </summary>
    Private Sub StopDatabaseFileMonitor()
        Try
            If databaseFileMonitor IsNot Nothing Then
                RemoveHandler databaseFileMonitor.DataChanged, AddressOf OnDatabaseFileChanged

                databaseFileMonitor.StopMonitoring()

            End If

        Catch ex As Exception
            ServerLog.Log(ex, "error occurred while stopping database file monitor.")

        End Try
    End Sub

    ''' <summary>
    ''' Reloads library data with the same call used at start-up, so database changes take effect
    ''' without a restart; errors are logged and the next change tries again.
    ''' </summary>
    Private Sub OnDatabaseFileChanged(sender As Object, e As DataChangedEventArgs)
        Try
            BrireRen.Data.CvLibraryData.GetLibraryDataSource()
            Console.WriteLine("Publisher database update detected.")

        Catch ex As Exception
            ServerLog.Log(ex, "error occurred while handling database file changed event.")

        End Try
    End Sub

#End Region


End Class
