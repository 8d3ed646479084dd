' Runs the main form's startup sequence. It first decides whether the application is the library
' server itself or a remote manager. In server mode it reads paths and feature flags from the
' local registry; in remote mode it asks the service for them over a SyncSocket connection. It
' then validates the data folders and the database before enabling the UI. A splash screen reports
' each step through SetStartupInfo and is closed before every message box. Results go into shared
' form fields such as DataPath, LibraryDatabasePath, LocalCachePath, hasValidDataSource and the
' support flags, which later steps read, so the order of the blocks matters. Fatal problems call
' Application.Exit and return, while most optional checks only log or swallow their errors.
Imports System.IO
Imports System.Data.OleDb
Imports System.Reflection
Imports Microsoft.Win32
Imports Microsoft.VisualBasic.ControlChars
Imports CaptureAndConvert

Imports ElvaRia.Upload.Forms
Imports System.ServiceProcess
Imports System.Timers
Imports System.Threading
Imports System.Windows.Forms.ListView
Imports ElvaRia.Content
Imports ElvaRia.Upload.Components
Imports ElvaRia.Cache.Manager

Imports ElvaRia.Library.Components
Imports ElvaRia.Library.Components.DownloadSource
Imports ElvaRia.Library.Components.Client
Imports ElvaRia.Library.DownloadService.Repositories
Imports ElvaRia.Library.DownloadService.Results
Imports ElvaRia.Packages
Imports ElvaRia.Library.DownloadService
Imports ElvaRia.Library.DownloadService.Ui
Imports ElvaRia.Library.DownloadService.Contents
Imports ElvaRia.PlayerComponent
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Library.DownloadService.Ui.Logic
Imports ElvaRia.Options
Imports ElvaRia.Upload
Imports ElvaRia.Upload.Components.ActionExtension
Imports ElvaRia.Player.Ui.Windows
Imports ElvaRia.Remote
Imports ElvaRia.Library.Tasks
Imports ElvaRia.Library.PdfReportGenerator
Imports ElvaRia.Data
Imports ElvaRia.Update
Imports ElvaRia.Data.Local


Imports SimpleMediaPlayerComponent

Imports DigitalVideoRecorder.CVSystemTrayBallonTooltip


Imports ElvaRia.Components.OS
Imports ElvaRia.Cv.Logging
Imports FenviNor
Imports ElvaRia.Components
Imports ElvaRia.Components.UpNext
Imports LearningObject
Imports ElvaRia.Package
Imports ElvaRia.Upload.Components.Factory
Imports ElvaRia.Library.DownloadService.Services
Imports System.Configuration

Imports GeneralLogger = ElvaRia.Cv.Logging.GeneralLogger

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ElvaRia.CvControls.Interfaces.ILibraryTreeView
    Implements IServiceProvider

    ''' <summary>
    ''' Handles the form's Load event and is the single entry point of startup. The later steps
    ''' depend on the fields filled in here, so any new step that reads DataPath,
    ''' LibraryDatabasePath or a support flag must be placed after the block that sets it for the
    ''' current mode.
    ''' </summary>
    Public Sub LibraryMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' The outer Try catches any step error that is not handled locally, and its Finally closes
        ' the splash on every way out of the method, including each Exit Sub.
        Try

            RootForm = Me
            ' RefreshTreeView below fills the shared folders through Dispatch, which needs it.
            UiInvokeExtension.BaseForm = Me

            Const url As String = "https://videos.example/720/CV_SAMPLE.mp4?Expires=0&Signature=SIGNATURE_PLACEHOLDER&Key-Pair-Id=KEY_PAIR_ID_PLACEHOLDER"
            Dim info As ElvaRia.Upload.Components.VideoUtility.VideoDownloadFileInfo
            info = ElvaRia.Upload.Components.VideoUtility.ParseVideoDownloadLink(url)

            Dim filename As String = Path.GetFileName(url)


            ' isLocalManager chooses between the two large branches below. True reads settings
            ' directly from the local registry; False asks the remote service over SyncSocket.
            isLocalManager = LibraryInfoReader.IsLibraryServer

            ' The splash is created before the first long step. Every later SetStartupInfo call is
            ' guarded in case iSplashPage is Nothing.
            CreateSplashScreen()

            If Not iSplashPage Is Nothing Then
                iSplashPage.SetStartupInfo("Validating DVR components...")
            End If

            Try
                ' A failure in CheckDvrComponents is only logged, so startup continues either way.
                CheckDvrComponents()
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{68D3F55A-AADB-4290-B516-C44BEFF4CA06}")
            End Try

            If Not iSplashPage Is Nothing Then
                iSplashPage.SetStartupInfo("Initializing content notification service...")
            End If

            ' InitializeDownloadService runs in both modes, before the window is positioned and
            ' before the screen resolution is checked.
            Call InitializeDownloadService()

            ' Centres the form on the primary screen. The division yields a Double and CInt rounds
            ' half to even. With a 1080-pixel-high screen and a 600-pixel form, Top is 240. With a
            ' 1081-pixel screen the result is 240.5, which also rounds to 240.
            Me.Top = CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - Me.Height) / 2)
            Me.Left = CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - Me.Width) / 2)

            Call ShowNotificationBar()

            ' Normalises AppPath so it ends in exactly one separator. "C:\App\" and "C:\App" both
            ' become "C:\App\", so later code can append file names such as "ElvaRia.ico"
            ' directly.
            AppPath = Application.StartupPath.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar

            ' Layout is suspended while controls and menus change. It is resumed on the
            ' invalid-data-source path and at the normal end of startup.
            Me.SuspendLayout()

            Try
                ' First check the display properties. If screen resolution does not meet the 800x600 requirement, the program closes
                If (Screen.PrimaryScreen.Bounds.Height < 600) Or (Screen.PrimaryScreen.Bounds.Width < 800) Then
                    CloseSplashScreen()
                    MsgBox("This software requires a minimum screen resolution of 800x600 to operate", MsgBoxStyle.Exclamation, Me.Text)
                    Application.Exit()
                    Exit Sub
                End If
            Catch
            End Try

            If Not iSplashPage Is Nothing Then
                iSplashPage.SetStartupInfo("Initializing controls...")
            End If

            ' Initialize the Image preview panel
            previewImagePanel = New ImagePreviewPanel(imageFilesListView)
            previewImagePanel.BackColor = Color.White
            previewImagePanel.Location = New Point(680, 16)
            previewImagePanel.Name = "previewImagePanel"
            previewImagePanel.Size = New System.Drawing.Size(328, 312)
            previewImagePanel.TabIndex = 44
            previewImagePanel.Visible = False
            Me.Controls.Add(previewImagePanel)

            ' The window title depends on the mode chosen above.
            Text = GetApplicationTitle(isLocalManager)

            If (isLocalManager) Then   ' Next, determine the operation mode according to if ElvaRia Library
                ' Server is detected in the system registry.This is a placeholder mechanism.
                ' A more complete and real mechanism should be implemented in the future to
                ' determine the operation mode.

                If Not iSplashPage Is Nothing Then
                    iSplashPage.SetStartupInfo("Initializing data path...")
                End If

                ' Local cache management, the backup utility and the periodic status timer are
                ' turned on only in this server-mode branch.
                mnuLocalCacheManager.Visible = True
                backupUtilityMenuItem.Visible = True

                statusCheckTimer.Enabled = True
                Dim theKey As RegistryKey = Nothing

                ' Create or open the "SOFTWARE\ElvaRia\ElvaRia Library" subkey in LocalMachine.
                Try
                    ' CreateSubKey opens the key for writing and creates it if missing, so it
                    ' needs write access to HKLM. If it fails, server mode cannot continue and the
                    ' application exits. The returned key stays open for all reads below and is
                    ' closed after the last support flag.
                    theKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
                Catch ex As Exception
                    CloseSplashScreen()
                    ' Only the registry path is a real argument here; every other placeholder in
                    ' the format string is filled with CR.
                    MsgBox(String.Format("ElvaRia Publisher was unable to access the Windows system registry. Error: -1004{0}" & vbCrLf & "                    " & _
                                         "Registry key: {1}{2}" & vbCrLf & "                    " & _
                                         "Please restart ElvaRia Publisher after confirming that you have sufficient security permissions to access the system registry.{3}{4}" & vbCrLf & "                    " & _
                                         "Please contact your system administrator.{5}{6}" & vbCrLf & "                    " & _
                                         "If this problem persists, please contact ElvaRia.", CR, "SOFTWARE\ElvaRia\ElvaRia Library", CR, CR, CR, CR, CR), MsgBoxStyle.Critical, Me.Text)
                    Application.Exit()
                    Exit Sub
                End Try

                Try
                    ' If the lookup throws, the database path falls back to CVDB.mdb in the
                    ' startup folder.
                    LibraryDatabasePath = LibraryInfoReader.DatabaseFilePath
                Catch exp As Exception
                    ' Use the default path.
                    LibraryDatabasePath = Application.StartupPath & "\CVDB.mdb"
                End Try

                Try
                    ' Get the data path from registry. If real data path is different from the data
                    ' path obtained from the database connection string, the real data path will
                    ' be used.
                    Dim realDataPath As String = theKey.GetValue("DataPath")
                    If String.IsNullOrEmpty(realDataPath) Then
                        ' Set to the default value.
                        DataPath = Application.StartupPath & "\"
                    Else
                        ' Trailing backslashes are trimmed before one is added back, so
                        ' "D:\Data\\" and "D:\Data" both give "D:\Data\". A missing or empty value
                        ' uses the startup folder instead.
                        DataPath = realDataPath.TrimEnd("\"c) & "\"
                    End If
                Catch ex As Exception
                    ' Use the default path.
                    DataPath = Application.StartupPath & "\"
                End Try

                ' If CheckPath reports failure, the application exits here, before any further
                ' registry value is read.
                If Not CheckPath() Then
                    Application.Exit()
                    Exit Sub
                End If


                Try
                    Dim localCacheData As Object
                    ' LocalCachePath is replaced only by a non-empty registry value; otherwise it
                    ' keeps the value it already had.
                    localCacheData = theKey.GetValue("LocalCachePath")
                    If Not localCacheData Is Nothing Then
                        Dim realLocalCachePath As String = CType(localCacheData, String)
                        If Not String.IsNullOrEmpty(realLocalCachePath) Then
                            LocalCachePath = realLocalCachePath
                        End If
                    End If
                Catch ex As Exception
                    FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{33C69EA3-6BDD-42F5-9646-C0F6E7BD6660}")
                End Try

                Try
                    ' A missing NIC value converts to 0. A negative value is written back as "0",
                    ' so the next start reads a valid index. A non-numeric value also ends as 0
                    ' through the Catch, but it is not rewritten.
                    NICindex = CInt(theKey.GetValue("NIC"))
                    If NICindex < 0 Then
                        theKey.SetValue("NIC", "0")
                        NICindex = 0
                    End If
                Catch ex As Exception
                    ' Trap for a possible error when converting the NIC value as integer.
                    NICindex = 0
                End Try

                If Not iSplashPage Is Nothing Then
                    iSplashPage.SetStartupInfo("Validating binary data removal status...")
                End If

                Try
                    ' Any value above zero, such as 1, turns removal on. Zero, a missing value or
                    ' an unreadable value leaves AllowBinaryDataRemoval as it was. Conversion
                    ' errors are logged.
                    If (theKey.GetValue("RemoveBinaryData") IsNot Nothing) AndAlso CInt(theKey.GetValue("RemoveBinaryData")) > 0 Then
                        AllowBinaryDataRemoval = True
                    End If
                Catch ex As Exception
                    FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{77177536-E498-4C02-BDE5-0B4D751402A4}")
                End Try

                If Not iSplashPage Is Nothing Then
                    iSplashPage.SetStartupInfo("Validating local cache enable status...")
                End If

                Try

                    ' The Home key is opened read-only and disposed by Using. Local cache is
                    ' switched off only when LocalCacheEnabled exists and equals 0; a missing key
                    ' or any other value leaves the flag unchanged.
                    Using homeKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Home", False)

                        If (homeKey IsNot Nothing) Then
                            Dim registryFieldResult As Object = homeKey.GetValue("LocalCacheEnabled")
                            If (registryFieldResult IsNot Nothing AndAlso Convert.ToInt32(registryFieldResult) = 0) Then
                                LocalCacheEnabled = False
                            End If
                        End If
                    End Using
                Catch ex As Exception
                    FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{04E5CC95-F747-4487-89A0-7D345CFD6F23}")
                End Try

                If Not iSplashPage Is Nothing Then
                    iSplashPage.SetStartupInfo("Validating supported media types...")
                End If

                Try
                    ' The registry string is converted to Boolean by Visual Basic rules, so "True"
                    ' or any non-zero number enables audio. A value that cannot be converted
                    ' throws, and the empty Catch keeps supportAudio unchanged.
                    If (CType(theKey.GetValue("supportAudio"), String)) Then
                        supportAudio = True
                    End If
                Catch ex As Exception
                Finally
                End Try

                Try
                    'check whether supports image collections
                    If (CType(theKey.GetValue("supportImageCollections"), String)) Then
                        supportImageCollections = True
                    End If
                Catch ex As Exception
                Finally
                End Try

                Try
                    ' The EnableLearningObject application setting wins over the registry: when it
                    ' is off, the flag is forced False. Otherwise the flag needs both a registry
                    ' value that converts to True and a country code other than 44. AndAlso skips
                    ' parsing the country code when the registry value is False. A country code
                    ' that does not parse as an integer throws and leaves the flag unchanged.
                    If Not ElvaRia.Settings.Default.EnableLearningObject Then
                        supportLearningObjects = False
                    Else
                        If (CType(theKey.GetValue("supportLearningObjects"), String) AndAlso Integer.Parse(ElvaRia.Resources.CountryCode) <> 44) Then
                            supportLearningObjects = True
                        End If
                    End If
                Catch ex As Exception
                Finally
                End Try

                Try
                    'check whether supports podcasts
                    If (CType(theKey.GetValue("supportPodcasts"), String)) Then
                        supportPodcasts = True
                    End If
                Catch ex As Exception
                Finally
                End Try

                ' Closes the single registry handle that every read in this branch used.
                If Not theKey Is Nothing Then
                    theKey.Close()
                End If

                ' Still attempt to get and display the server infomation so the user
                ' can tell it is the server that cannot be connected.
            ElseIf (Not isLocalManager) Then
                ' In remote mode the registry supplies only the server address. The paths and
                ' feature flags come from the service through SyncSocket.
                Dim theKeyT As RegistryKey = Nothing

                If Not iSplashPage Is Nothing Then
                    iSplashPage.SetStartupInfo("Connecting to ElvaRia Publisher Service...")
                End If

                Try
                    theKeyT = Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
                Catch ex As Exception
                    Try
                        ' If the key cannot be opened for writing, it is opened read-only instead.
                        ' The application exits only if that also throws.
                        theKeyT = Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
                    Catch ex1 As Exception
                        ' NO Error trapping here will determine if open subkey will solve the problem.
                        CloseSplashScreen()
                        MsgBox(String.Format("ElvaRia Publisher was unable to access the Windows system registry for the Local Machine. Error: -1004{0}" & vbCrLf & _
                                             "Registry key: {1}{2}" & vbCrLf & _
                                             "Please restart ElvaRia Publisher after confirming that you have sufficient security permissions to access the system registry.{3}{4}" & vbCrLf & _
                                             "Please contact your system administrator.{5}{6}" & vbCrLf & _
                                             "If this problem persists, please contact ElvaRia.", CR, "SOFTWARE\ElvaRia\ElvaRia Library", CR, CR, CR, CR, CR), MsgBoxStyle.Critical, Me.Text)

                        Application.Exit()
                        Exit Sub
                    End Try
                End Try

                Try
                    ' OpenSubKey returns Nothing for a missing key, so GetValue then throws and
                    ' the user sees the "could not be found" message. Startup still continues
                    ' without a new serverIP. The Finally closes the key in every case.
                    serverIP = theKeyT.GetValue("remoteServerIP")
                Catch ex As Exception
                    CloseSplashScreen()
                    MsgBox(String.Format("ElvaRia Publisher Service could not be found.{0}" & vbCrLf & _
                                         "Registry key: remoteServerIP", CR), MsgBoxStyle.OkOnly, Me.Text)
                Finally
                    If Not theKeyT Is Nothing Then
                        theKeyT.Close()
                    End If
                End Try

                ' An empty address skips the whole remote query, leaving DataPath and
                ' LibraryDatabasePath as they were for the validation further down.
                If (serverIP <> "") Then

                    If Not iSplashPage Is Nothing Then
                        iSplashPage.SetStartupInfo("Initializing data path...")
                    End If


                    ' debugString records whether the first request returned a data path. Every
                    ' later request on syncSocket2 is skipped unless it is "OK", so one failed
                    ' connection does not trigger a chain of further failing calls.
                    Dim debugString = "OK"
                    ' start the connection process in Sub StartConnection19
                    Dim syncSocket2 As New SyncSocket
                    ' The StartConnection19 result becomes the data path; an empty result counts
                    ' as a connection failure.
                    DataPath = syncSocket2.StartConnection19()
                    If (DataPath = "") Then
                        debugString = "connection error"
                    End If

                    ' Make sure the data path ends with a back-slash.
                    If DataPath <> "" Then
                        If Not DataPath.EndsWith("\") Then
                            DataPath = DataPath & "\"
                        End If
                    End If


                    If Not iSplashPage Is Nothing Then
                        iSplashPage.SetStartupInfo("Initializing database path...")
                    End If

                    'get the library database path
                    If (debugString = "OK") Then
                        ' The database path is requested only after a data path came back.
                        ' Otherwise it is cleared, so the validation below treats it as missing.
                        LibraryDatabasePath = syncSocket2.StartConnection18()
                    Else : LibraryDatabasePath = ""
                    End If

                    If (DataPath <> "") And (LibraryDatabasePath <> "") Then
                        ' The status bar says Online only when both paths came back; otherwise its
                        ' text is left as it was.
                        serverStatusBarPanel.Text = "ElvaRia Publisher Service Status: Online"
                    End If

                    If Not iSplashPage Is Nothing Then
                        iSplashPage.SetStartupInfo("Initializing local cache data path...")
                    End If

                    If (debugString = "OK") Then
                        ' StartConnection37 supplies the local cache path, which gets a trailing
                        ' backslash like DataPath. After a failed connection it is set to
                        ' String.Empty.
                        LocalCachePath = syncSocket2.StartConnection37()
                    Else : LocalCachePath = String.Empty
                    End If

                    ' Make sure the data path ends with a back-slash.
                    If Not String.IsNullOrEmpty(LocalCachePath) Then
                        If Not LocalCachePath.EndsWith("\") Then
                            LocalCachePath = LocalCachePath & "\"
                        End If
                    End If

                    ' The JOB VALUE 40 will reture the binary data removal status (.ini file).

                    If Not iSplashPage Is Nothing Then
                        iSplashPage.SetStartupInfo("Retrieving binary data removal status...")
                    End If

                    Try
                        ' Only the reply "1" enables removal, and only that case is logged; any
                        ' other reply leaves the flag as it was.
                        If (debugString = "OK") AndAlso syncSocket2.StartConnection40() = "1" Then
                            AllowBinaryDataRemoval = True
                            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("The binary data removal status value: {0}", AllowBinaryDataRemoval), "{8F7E9E7E-E992-4F37-AB59-722192F122BD}")
                        End If
                    Catch ex As Exception
                        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{19163541-61B5-4C2A-B634-7571E6F275A2}")
                    End Try


                    ' Check if local cache is enabled. The JOB VALUE 42 will return the local cache enable status (.ini file).
                    If Not iSplashPage Is Nothing Then
                        iSplashPage.SetStartupInfo("Retrieving local cache enable status...")
                    End If

                    Try
                        If (debugString = "OK") Then
                            ' Unlike the other flags, local cache is set both ways from the reply:
                            ' "1" turns it on and anything else turns it off. A thrown error
                            ' leaves it unchanged.
                            If syncSocket2.StartConnection42() = "1" Then
                                LocalCacheEnabled = True
                            Else
                                LocalCacheEnabled = False
                            End If
                        End If
                    Catch ex As Exception
                        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{F37D0F7A-2C5B-4295-AD6E-92E4C455A3A3}")
                    End Try

                    If Not iSplashPage Is Nothing Then
                        iSplashPage.SetStartupInfo("Validating audio support...")
                    End If

                    Try
                        ' The requests StartConnection28, 29, 30 and 33 feed the audio, image
                        ' collection, learning object and podcast flags in that order. Each flag
                        ' is set only on "1", and errors are swallowed, so an unsupported feature
                        ' never stops startup.
                        If (debugString = "OK") AndAlso syncSocket2.StartConnection28() = "1" Then
                            supportAudio = True
                        End If
                    Catch ex As Exception
                    End Try

                    If Not iSplashPage Is Nothing Then
                        iSplashPage.SetStartupInfo("Validating image collection support...")
                    End If

                    Try
                        If (debugString = "OK") AndAlso syncSocket2.StartConnection29() = "1" Then
                            supportImageCollections = True
                        End If
                    Catch ex As Exception
                    End Try

                    If Not iSplashPage Is Nothing Then
                        iSplashPage.SetStartupInfo("Validating learning objects support...")
                    End If

                    Try
                        ' Same precedence as in server mode: the application setting can force
                        ' learning objects off; otherwise both a country code other than 44 and a
                        ' "1" reply are needed.
                        If Not ElvaRia.Settings.Default.EnableLearningObject Then
                            supportLearningObjects = False
                        ElseIf (Integer.Parse(ElvaRia.Resources.CountryCode) <> 44 AndAlso debugString = "OK") AndAlso syncSocket2.StartConnection30() = "1" Then
                            supportLearningObjects = True
                        End If
                    Catch ex As Exception
                    End Try

                    If Not iSplashPage Is Nothing Then
                        iSplashPage.SetStartupInfo("Validating podcast support...")
                    End If

                    Try
                        If debugString = "OK" AndAlso syncSocket2.StartConnection33() = "1" Then
                            supportPodcasts = True
                        End If
                    Catch ex As Exception
                    End Try

                End If
            End If

            ' The tray icon is created in both modes, and the block below picks its image file by
            ' Windows version.
            icnSystemTray = New DigitalVideoRecorder.CVSystemTrayBallonTooltip(Me.components)
            Try
                ' The OS version is built as "Major.Minor" and compared as a number. For example,
                ' 6.1 is at least 5.1 and gets ElvaRia.ico, while 5.0 gets ElvaRia16.ico. A
                ' missing file keeps the default icon, and any load error is ignored.
                If CSng(Environment.OSVersion.Version.Major.ToString & "." & Environment.OSVersion.Version.Minor.ToString) >= 5.1F Then
                    If IO.File.Exists(AppPath & "ElvaRia.ico") Then
                        icnSystemTray.Icon = New Icon(AppPath & "ElvaRia.ico")
                    End If
                Else
                    If IO.File.Exists(AppPath & "ElvaRia16.ico") Then
                        icnSystemTray.Icon = New Icon(AppPath & "ElvaRia16.ico")
                    End If
                End If
            Catch ex1 As Exception
            End Try
            ' In server mode the tray text starts as Offline and is corrected once the service
            ' status has been read further down. In remote mode it shows the default title.
            If (isLocalManager) Then

                icnSystemTray.Text = "ElvaRia Publisher Service - Offline"
            Else
                icnSystemTray.Text = DefaultApplicationTitle
            End If
            icnSystemTray.Visible = True
            If (isLocalManager) Then
                ' Only server mode gets the tray context menu with Start, Stop and Exit.
                ' menuServerOnline and menuServerOffline are therefore assigned only here, and the
                ' later code that enables them also runs only in server mode.
                Dim cmnuSystemTray As New ContextMenu

                menuServerOnline = New MenuItem("Start Server", AddressOf MnuItmStartServer_Click)
                cmnuSystemTray.MenuItems.Add(menuServerOnline)


                menuServerOffline = New MenuItem("Stop Server", AddressOf MnuItmStopServer_Click)
                cmnuSystemTray.MenuItems.Add(menuServerOffline)


                cmnuSystemTray.MenuItems.Add(New MenuItem("-"))

                menuExit = New MenuItem("&Exit", AddressOf CloseElvaRia)
                cmnuSystemTray.MenuItems.Add(menuExit)

                icnSystemTray.ContextMenu = cmnuSystemTray
            End If

            Me.SendToBack()

            ' In remote mode, an empty data path or an empty database path marks the data source
            ' invalid. In server mode hasValidDataSource is not touched here.
            If Not isLocalManager Then

                If DataPath = "" Then

                    hasValidDataSource = False
                End If
                If LibraryDatabasePath = "" Then

                    hasValidDataSource = False
                End If
            End If

            ' With no valid data source, the splash is closed and the connection settings UI is
            ' shown. If both paths are empty once it returns, the application exits. If at least
            ' one path is set, the splash is created again and startup goes on.
            If (Not hasValidDataSource) Then
                CloseSplashScreen()

                ShowServerConnectionSettingUi()

                If (String.IsNullOrEmpty(DataPath) AndAlso String.IsNullOrEmpty(LibraryDatabasePath)) Then

                    CloseSplashScreen()
                    MsgBox("ElvaRia Publisher Service at the specified address does not currently allow remote administration." & vbCrLf & vbCrLf & _
                           "Please contact your system administrator if remote access to ElvaRia Publisher Service is required.", _
                           MsgBoxStyle.Information, Me.Text)
                    ' The same clear-and-disable block appears at each failure point in this
                    ' method. Any new control that works on library data should be added to every
                    ' copy.
                    ClearVideoDetails()
                    ClearAudioDetails()
                    ClearImageDetails()
                    ClearLODetails()
                    viewMenuItem.Enabled = False
                    toolsMenuItem.Enabled = False
                    helpMenuItem.Enabled = False

                    startServerMenuItem.Visible = False
                    stopServerMenuItem.Visible = False

                    separator3MenuItem.Visible = False
                    serverDetailsMenuItem.Visible = False

                    libraryTreeView.Enabled = False
                    addVideoButton.Enabled = False
                    addFolderButton.Enabled = False
                    removeItemButton.Enabled = False

                    ' Exits without resuming layout, because the application is shutting down.
                    Application.Exit()
                    Exit Sub

                Else

                    ' Create the splash screen once again as it was closed to pop up the connection setting UI.
                    CreateSplashScreen()
                End If

            End If

            If Not isLocalManager Then
                If Not iSplashPage Is Nothing Then
                    iSplashPage.SetStartupInfo("Validating data source...")
                End If

                ' Remote mode requires all six subfolders under DataPath. If any one is missing,
                ' the UI is disabled and hasValidDataSource is cleared, but the application does
                ' not exit here; the next block handles that state.
                If System.IO.Directory.Exists(DataPath & "\Files\") = False _
                   Or System.IO.Directory.Exists(DataPath & "\Resources\") = False _
                   Or System.IO.Directory.Exists(DataPath & "\CoverImages\") = False _
                   Or System.IO.Directory.Exists(DataPath & "\Audio\") = False _
                   Or System.IO.Directory.Exists(DataPath & "\Images\") = False _
                   Or System.IO.Directory.Exists(DataPath & "\LearningObjects\") = False Then

                    CloseSplashScreen()
                    MsgBox("ElvaRia Publisher could not access ElvaRia data at the following location:" & vbCrLf & vbCrLf & _
                                DataPath & vbCrLf & vbCrLf & _
                                "Please ensure that the current user has read and write access to this path.", _
                                MsgBoxStyle.Exclamation, Me.Text)

                    hasValidDataSource = False

                    ClearVideoDetails()
                    ClearAudioDetails()
                    ClearImageDetails()
                    ClearLODetails()
                    viewMenuItem.Enabled = False
                    toolsMenuItem.Enabled = False
                    helpMenuItem.Enabled = False

                    startServerMenuItem.Visible = False
                    stopServerMenuItem.Visible = False

                    separator3MenuItem.Visible = False
                    serverDetailsMenuItem.Visible = False

                    libraryTreeView.Enabled = False
                    addVideoButton.Enabled = False
                    addFolderButton.Enabled = False
                    removeItemButton.Enabled = False

                End If
            End If

            ' An invalid data source ends startup here without exiting the application. The form
            ' stays open with the library controls disabled and layout resumed, and none of the
            ' database, licence or service steps below run.
            If Not hasValidDataSource Then

                CloseSplashScreen()

                MsgBox("A remote management connection to ElvaRia Publisher Service could not be obtained." & vbCrLf & vbCrLf & _
                       "ElvaRia Publisher requires read and write access to ElvaRia Publisher Service Server in order to facilitate remote management." & vbCrLf & vbCrLf & _
                       "Please contact your system administrator to ensure that ElvaRia Publisher Service Server is accessible by ElvaRia Publisher.", _
                       MsgBoxStyle.OkOnly, Me.Text)

                ClearVideoDetails()
                ClearAudioDetails()
                ClearImageDetails()
                ClearLODetails()
                viewMenuItem.Enabled = False
                toolsMenuItem.Enabled = False
                helpMenuItem.Enabled = False

                startServerMenuItem.Visible = False
                stopServerMenuItem.Visible = False

                separator3MenuItem.Visible = False
                serverDetailsMenuItem.Visible = False

                libraryTreeView.Enabled = False
                addVideoButton.Enabled = False
                addFolderButton.Enabled = False
                removeItemButton.Enabled = False


                ' Resume the panel.
                Me.ResumeLayout()

                Exit Sub
            End If

            ' The separator before the server items is hidden in remote mode.
            If Not isLocalManager Then

                separator3MenuItem.Visible = False

            End If

            connectToLibraryMenuItem.Visible = False

            ' Only activate the menus on the LocalManager version.
            If (isLocalManager) Then

                ' Data management is enabled and shown only in server mode.
                dataManagementMenuItem.Enabled = True
                dataManagementMenuItem.Visible = True

                ' Set The Extract Menu Item visibility based on Cvio dll existence
                If IO.File.Exists(AppPath & "ElvaRia.CvIO.dll") Then
                    mitExtractRecords.Visible = False
                End If
            End If

            Try
                ' Invocation of the DisplayBinaryDeletionOptions method is done transparently, no need
                ' for error notifications if, by any chance, there's an error.
                Call DisplayBinaryDeletionOptions()
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while trying to display binary deletion options.", "{0D5DB26D-F7DD-46B8-8828-541107DD8B91}")
            End Try


            ' This is a second pass in remote mode. A new SyncSocket asks again for each feature
            ' flag that is still False, this time without the debugString check, so a failed first
            ' connection gets one more try per flag. Flags that are already True are not queried
            ' again.
            If Not isLocalManager Then

                Dim sSyncSocket As New SyncSocket

                If Not supportAudio Then

                    If Not iSplashPage Is Nothing Then
                        iSplashPage.SetStartupInfo("Validating audio support...")
                    End If

                    Try
                        If sSyncSocket.StartConnection28() = "1" Then
                            supportAudio = True
                        End If
                    Catch ex As Exception
                    Finally

                    End Try
                End If

                If Not supportImageCollections Then
                    If Not iSplashPage Is Nothing Then
                        iSplashPage.SetStartupInfo("Validating image collection support...")
                    End If


                    Try
                        If sSyncSocket.StartConnection29() = "1" Then
                            supportImageCollections = True
                        End If
                    Catch ex As Exception
                    Finally

                    End Try
                End If

                Try
                    ' As before, the application setting forces learning objects off. Otherwise
                    ' the service is asked only when the country code is not 44 and the flag is
                    ' still False.
                    If Not ElvaRia.Settings.Default.EnableLearningObject Then
                        supportLearningObjects = False
                    ElseIf (Integer.Parse(ElvaRia.Resources.CountryCode) <> 44 AndAlso Not supportLearningObjects) Then
                        If Not iSplashPage Is Nothing Then
                            iSplashPage.SetStartupInfo("Validating learning objects support...")
                        End If


                        If sSyncSocket.StartConnection30() = "1" Then
                            supportLearningObjects = True
                        End If

                    End If
                Catch ex As Exception
                Finally

                End Try

                If Not supportPodcasts Then
                    If Not iSplashPage Is Nothing Then
                        iSplashPage.SetStartupInfo("Validating podcast support...")
                    End If
                    Try
                        If sSyncSocket.StartConnection33() = "1" Then
                            supportPodcasts = True
                        End If
                    Catch ex As Exception
                    Finally

                    End Try
                End If
            End If


            lomMenuItem.Visible = False

            ' Create a database instance, which encapsulates all the db operations.
            If Not iSplashPage Is Nothing Then
                iSplashPage.SetStartupInfo("Connecting to database...")
            End If

            ' Opening the database is mandatory: a Nothing connection or a failed OpenWithCheck
            ' ends the application.
            Dim libraryDatabase As New Database()
            Dim connection As OleDb.OleDbConnection = libraryDatabase.GetConnection()

            If connection Is Nothing Then
                Application.Exit()
                Exit Sub
            End If

            If Not libraryDatabase.OpenWithCheck(connection) Then
                Application.Exit()
                Exit Sub
            End If


            If Not iSplashPage Is Nothing Then
                iSplashPage.SetStartupInfo("Cleaning up unsuccessful importations...")
            End If

            ' CleanUpFailedImports runs only after the database connection has been confirmed
            ' above.
            CleanUpFailedImports()


            ' Server Checkingbefore setting the icon in system tray: START
            If (isLocalManager And hasValidDataSource) Then
                ' Check if ElvaRia Library Server reset is needed and check the servvice status
                Using myController As New ServiceController("ElvaRia Library Server")

                ' The state of the Windows service named "ElvaRia Library Server" decides which of
                ' Start and Stop is enabled, in both the main menu and the tray menu, and sets the
                ' matching status and tray text. The ServiceController is disposed by Using.
                ' Reading Status throws if that service is not installed, and the outer Catch then
                ' reports a startup error.
                If (myController.Status = ServiceControllerStatus.Running) Then
                    serverStatusBarPanel.Text = "ElvaRia Publisher Service Status: Online"
                    startServerMenuItem.Enabled = False
                    stopServerMenuItem.Enabled = True
                    menuServerOnline.Enabled = False
                    menuServerOffline.Enabled = True
                    icnSystemTray.Text = "ElvaRia Publisher Service - Online"
                Else
                    serverStatusBarPanel.Text = "ElvaRia Publisher Service Status: Offline"
                    startServerMenuItem.Enabled = True
                    stopServerMenuItem.Enabled = False
                    menuServerOnline.Enabled = True
                    menuServerOffline.Enabled = False
                    icnSystemTray.Text = "ElvaRia Publisher Service - Offline"
                End If
                End Using

                connectToLibraryMenuItem.Visible = False
            Else
                ' Reached in remote mode, where the server controls, staff access and registration
                ' items are hidden.
                startServerMenuItem.Visible = False
                stopServerMenuItem.Visible = False
                staffAccessMenuItem.Visible = False
                registerElvaRiaMenuItem.Visible = False
            End If
            ' Server Checking : END

            Try
                ' A 768-pixel-high or 1024-pixel-wide screen opens the window maximised; other
                ' sizes keep the centred position set earlier.
                If (Screen.PrimaryScreen.Bounds.Height = 768) Or (Screen.PrimaryScreen.Bounds.Width = 1024) Then
                    Me.MaximizeBox = True
                    Me.WindowState = FormWindowState.Maximized
                End If
            Catch
            End Try

            If Not iSplashPage Is Nothing Then
                iSplashPage.SetStartupInfo("Validating licensed videos...")
            End If

            Dim dataSource As DirectLibraryDataSource = Nothing
            If (hasValidDataSource) Then
                ' The data source comes from the form's service provider and is reused for licence
                ' validation and for filling the tree view below. Without a valid data source it
                ' stays Nothing, and neither call is made.
                dataSource = ElvaRia.Upload.Components.ServiceProviderExtension.GetService(Of DirectLibraryDataSource)(Me)
                TryToDo(
                    Sub()


                    End Sub)

                Call CvRecordLicenceController.ValidateExpiredLicensedRecords(dataSource)
            End If
            If Not iSplashPage Is Nothing Then
                iSplashPage.SetStartupInfo("Validating library collections...")
            End If

            If (hasValidDataSource) Then
                CountSyncAudioVideosAndUpdateStatusLabel(True)
            Else

                ' Without a data source, the panel shows the same text format with both counts set
                ' to 0.
                availableVideosStatusBarPanel.Text = String.Format(VIDEO_AUDIO_PUSHED_ONLINE_TEXT, 0, 0)

            End If

            ' The form becomes visible before the tree is filled, and the splash is brought in
            ' front of it so the progress text stays readable.
            Me.Visible = True

            If Not iSplashPage Is Nothing Then
                iSplashPage.SetStartupInfo("Loading user interface components...")
                iSplashPage.BringToFront()
            End If

            If (hasValidDataSource) Then
                RefreshTreeView(dataSource)
            End If
            libraryTreeView.Focus()

            If Not isLocalManager Then
                If hasValidDataSource Then
                    ' In remote mode the status bar now shows the server address, which replaces
                    ' the Online text set earlier.
                    serverStatusBarPanel.Text = "ElvaRia Publisher Service IP Address: " & serverIP
                Else
                    serverStatusBarPanel.Text = "ElvaRia Publisher Service IP Address: Not connected"
                End If

            End If

            ' Start timer for videos about to expire
            If hasValidDataSource Then
                ' The expiry check timer runs only when the library data could be reached.
                expiredVideoCheckTimer.Enabled = True
            End If

            Me.BringToFront()
            ' Resume the panel.
            Me.ResumeLayout()
            ' DoEvents lets the form repaint after layout resumes and before the registration and
            ' backup checks, which can show dialogs.
            Application.DoEvents()

            ' Next, check if the application has a valid registration. If no valid license is found,
            ' the user will not be able to use the application to open or create any videos.
            If (isLocalManager) Then
                Try
                    ' A licence check failure is reported but does not stop startup.
                    CheckRegistration()
                Catch ex As Exception
                    CloseSplashScreen()
                    MsgBox(String.Format("An error has occurred whilst checking for your ElvaRia licence. Error: -1401{0}" & vbCrLf & _
                           "Error: {1}{2}" & vbCrLf & _
                           "Please contact ElvaRia to solve this issue.", CR, ex.Message, CR), MsgBoxStyle.Critical, Me.Text)
                End Try
            End If

            ShowOrHideHomeManagerMenuItem()

            If isLocalManager Then
                wirelessMenuItem.Visible = True
            End If

            wirelessMenuItem.Visible = False

            ' BEGIN Special case for the local manager.
            ' As noted above in case the application is running in the
            ' local mode, it will avoid accessing the DataPath variable in
            ' the system registry. Now we have to supply this exception for
            ' availability of the backup process.
            If (isLocalManager) Then
                Try
                    ' The pointless variable is necessary to silence the compiler.
                    Dim pointless As New SelvoRa.CVBackup

                    ' Attempt to read the backup Scheduling information. This information will be used
                    ' by the presenting component (backup console) to display the previous backup failure.

                    ' If the previous backup operation failed, prepare to notify the user when the
                    ' information has been loaded.
                    Try
                        ' Only a scheduled backup with an existing configuration file is checked.
                        ' A non-empty BackupFailed value is shown once and then deleted, so the
                        ' same failure is not reported again on the next start.
                        If SelvoRa.CvBackupConfiguration.DoesConfigurationFileExist() Then
                            Dim backupConfiguration As New SelvoRa.CvBackupConfiguration()
                            backupConfiguration.LoadConfiguration()
                            If backupConfiguration.IsScheduled Then
                                ' [variables to store the reading result]
                                Dim backupFailureMessage As String = Nothing
                                Using libraryKey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
                                    If libraryKey IsNot Nothing Then
                                        backupFailureMessage = CStr(libraryKey.GetValue("BackupFailed"))
                                        If Not String.IsNullOrEmpty(backupFailureMessage) Then
                                            CloseSplashScreen()
                                            MsgBox("ElvaRia Publisher has encountered an error during the automated backup process : " & vbCrLf & vbCrLf & backupFailureMessage, MsgBoxStyle.Exclamation, Me.Text)
                                            libraryKey.DeleteValue("BackupFailed")
                                        End If
                                    End If
                                End Using
                            End If
                        End If
                    Catch ex As Exception
                        CloseSplashScreen()
                        ' A registry error here ends the application. An error caught by the outer
                        ' Try, such as one from creating the CVBackup instance, only shows a
                        ' message.
                        MsgBox(String.Format("ElvaRia Publisher was unable to access the Windows system registry for the Local Machine. Error: -1004{0}" & vbCrLf & _
                                             "Error: {1}{2}" & vbCrLf & _
                                             "Please restart ElvaRia after confirming that you have sufficient security permissions to access the system registry.{3}{4}" & vbCrLf & _
                                             "Please contact your system administrator.{5}{6}" & vbCrLf & _
                                             "If this problem persists, please contact ElvaRia.", CR, ex.Message, CR, CR, CR, CR, CR), MsgBoxStyle.Critical, Me.Text)
                        Application.Exit()
                        Exit Sub
                    End Try
                Catch exPackage As System.Exception

                    Call CloseSplashScreen()

                    MsgBox(String.Format("ElvaRia Publisher has encountered an error while reading the backup facility configure.{0}" & vbCrLf & _
                                         "Error: {1}", CR, exPackage.Message), MsgBoxStyle.Exclamation, Me.Text)
                End Try
            End If

            ' END Special case for the local manager.


            If Not iSplashPage Is Nothing Then
                iSplashPage.SetStartupInfo("Validating hardware requirements...")
            End If

            Dim environmentScanningAbortedHandler As EventHandler = Nothing
            ' The handler closes the splash when the scanner raises ProcessAborting, so the splash
            ' does not stay open after an aborted environment check.
            environmentScanningAbortedHandler = Sub(scanner, scannerEvent)
                                                    CloseSplashScreen()
                                                End Sub
            Dim environmentChecker As New PlayerEnvironmentScanner()
            AddHandler environmentChecker.ProcessAborting, environmentScanningAbortedHandler
            environmentChecker.CheckMPEG4VideoDecoderAvailable()
            environmentChecker.CheckForSoundCard()


            ' The prerequisite checker's RootForm is set before StartProxyValidation runs.
            PlayerMp4PrerequisiteChecker.RootForm = Me
            StartProxyValidation()


            CopyLicenceFromExecutablePath()
            ' CopyLicenceFromExecutablePath runs before licence validation starts.
            ProductLicenceManager.StartValidateLicences()
            ' The shared folder is DataPath plus "Shared". Because DataPath ends with a backslash,
            ' "D:\Data\" gives "D:\Data\Shared". It is set before InitializeService, and the Added
            ' handler is attached only after initialisation.
            RemoteService.Instance.SharedDirPath = System.IO.Path.Combine(DataPath, "Shared")
            RemoteService.Instance.InitializeService()
            AddHandler RemoteService.Instance.Added, AddressOf RemoteServiceAdded


            Call TryToAddFrontPagePanel()


            ' Compatibilty checking
            If Not isLocalManager AndAlso ElvaRia.Components.Configuration.CConfig.Library.ShowCompatibilityWarning Then
                If Not iSplashPage Is Nothing Then
                    iSplashPage.SetStartupInfo("Validating ElvaRia Publisher Service compatibility...")
                End If

                Dim warningMessage As String = Nothing
                Dim libraryManagerVersion As String = Nothing
                Dim libraryServerVersion As String = Nothing

                Dim versionVerifier As New LibraryServerVersionVerifier
                Dim verificationResult As LibraryServerVersionVerifier.LibraryManagerVersionStatus = LibraryServerVersionVerifier.LibraryManagerVersionStatus.Unknown

                Try
                    ' The two version strings are passed to CheckCompatibility and then used in
                    ' the messages below. If the check throws, the status stays Unknown and the
                    ' unknown-version warning is shown.
                    verificationResult = versionVerifier.CheckCompatibility(libraryManagerVersion, libraryServerVersion)

                Catch ex As Exception
                    FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Failed to validate ElvaRia Publisher Service compatibility", "{2A13F050-FA32-463F-9FDF-145EED1967F2}")
                End Try

                Select Case verificationResult
                    Case LibraryServerVersionVerifier.LibraryManagerVersionStatus.Unknown
                        warningMessage = String.Format("Unable to validate ElvaRia Publisher Service compatibility due to unknown ElvaRia Publisher Service version.{0}{1}" & _
                                                       "Please ensure the latest ElvaRia Publisher Service is installed.", Environment.NewLine, Environment.NewLine)

                    ' Newer means the Publisher is ahead of the service, so the message speaks of
                    ' an older service. The service name depends on the major version: "4.2" gives
                    ' 4 and the name "ElvaRia Publisher Service", while "3.9" keeps "ElvaRia
                    ' Library Server".
                    Case LibraryServerVersionVerifier.LibraryManagerVersionStatus.Newer
                        Dim connectedAppName As String = "ElvaRia Library Server"

                        If Not String.IsNullOrEmpty(libraryServerVersion) AndAlso CInt(libraryServerVersion.Split(New Char() {"."c})(0)) >= 4 Then
                            connectedAppName = "ElvaRia Publisher Service"
                        End If

                        warningMessage = String.Format("ElvaRia Publisher is connected to an older version of {0}.{1}" & vbCrLf & _
                                                       "{2} IP Address: {3}" & vbCrLf & _
                                                       "{4} Version: {5}" & vbCrLf & _
                                                       "ElvaRia Publisher Version: {6}{7}" & vbCrLf & _
                                                       "Some new features in ElvaRia Publisher will not be available until you upgrade your ElvaRia Publisher Service to version {8}.", connectedAppName, vbCrLf, connectedAppName, _
                                                        (If(IsNothing(serverIP), "", serverIP)), connectedAppName, libraryServerVersion, _
                                                        libraryManagerVersion, vbCrLf, libraryManagerVersion)
                    ' Older is the reverse case: the service is ahead and the Publisher needs
                    ' upgrading. Any other status leaves warningMessage empty, and no message is
                    ' shown.
                    Case LibraryServerVersionVerifier.LibraryManagerVersionStatus.Older
                        warningMessage = String.Format("ElvaRia Publisher is connected to a newer version of ElvaRia Publisher Service.{0}" & vbCrLf & _
                                                       "ElvaRia Publisher Service IP Address: {1}" & vbCrLf & _
                                                       "ElvaRia Publisher Service Version: {2}" & vbCrLf & _
                                                       "ElvaRia Publisher Version: {3}{4}" & vbCrLf & _
                                                       "Some new features in ElvaRia Publisher Service will not be available until you upgrade your ElvaRia Publisher to version {5}.", vbCrLf, (If(IsNothing(serverIP), "", serverIP)), libraryServerVersion, libraryManagerVersion, _
                                                       vbCrLf, libraryServerVersion)
                End Select

                ' Cleared whatever the result was, including Unknown after an exception.
                ElvaRia.Components.Configuration.CConfig.Library.ShowCompatibilityWarning = False

                If Not String.IsNullOrEmpty(warningMessage) Then
                    MsgBox(warningMessage, MsgBoxStyle.Exclamation, Me.Text)
                End If

            End If

            ' Manually create a new connection and use it to Restore column inside CV_ImportSessions table
            Dim connectionString As String = Nothing
            ' A separate Database instance supplies only the connection string. Its connection is
            ' disposed straight away, and ColumnExists works from the string.
            Dim databaseConnection As New Database()
            Using tempConnection As OleDbConnection = databaseConnection.GetConnection()
                connectionString = tempConnection.ConnectionString
            End Using

            If Not String.IsNullOrEmpty(connectionString) Then
                ' Check for newly added column. The reason to do it here and not when upgrading the database is because
                ' we have to make sure that the ElvaRia Library Server (for remote management) is also upgraded/interupted
                ' before the ElvaRia Publisher can be used.
                If DbUtilities.ColumnExists(connectionString, "CV_AudioChapters", "Checksum") = False Then
                    ' A missing Checksum column is fatal in both modes; only the wording differs.
                    ' Remote users are told to upgrade the service, and local users to restart it.
                    FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Missing checksum column in CV_AudioChapters table", "{F27758B3-5698-46A8-8908-850BE56E6B02}")

                    If Not isLocalManager Then
                        MsgBox(String.Format("This ElvaRia Publisher instance is not compatible with the ElvaRia Publisher Service to which it is connected.{0}{0}Please upgrade your ElvaRia Publisher Service to the latest version.", Environment.NewLine), MsgBoxStyle.Exclamation, Me.Text)
                    Else
                        MsgBox(String.Format("The ElvaRia Publisher service might not be running properly.{0}{0}Please restart the ElvaRia Publisher Service from Windows services management console and then try again.", Environment.NewLine), MsgBoxStyle.Exclamation, Me.Text)
                    End If

                    Application.Exit()
                    Exit Sub
                End If
            Else
                ' An empty connection string also ends the application.
                MsgBox(String.Format("Database connection string is empty.{0}{0}Please ensure the database is accessible from this machine and then try again.", Environment.NewLine), MsgBoxStyle.Critical, Me.Text)
                Application.Exit()
                Exit Sub
            End If

            CommunicateToOnlineAsync()

            ' GetService returns an Object that is assigned here. If no monitor is registered,
            ' audioMixer is Nothing, and the call below throws inside the Try, where the error is
            ' only logged.
            Dim audioMixer As ApplicationVolumeLevelMonitor = Me.GetService(GetType(ApplicationVolumeLevelMonitor))
            Try
                audioMixer.RestoreVolumeLevel()
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while restoring application volume level.", "{AD57B806-4695-4EB3-98F0-FDF00EEF366D}")
            End Try

            ' After the service status check, the sync count timer is started with the same
            ' interval as both due time and period. System.Threading.Timer runs its callback on a
            ' thread-pool thread, not on the UI thread.
            _libraryServiceChecker.CheckLibraryServiceStatus()

            '' create the timer that will be used to update the audio / video Sync count
            timerUpdateAudioVideoSyncCount = New System.Threading.Timer(AddressOf timerUpdateAudioVideoSyncCount_Elapsed, Nothing, UPDATE_SYNC_AUDIOVIDEO_COUNT_INTERVAL, UPDATE_SYNC_AUDIOVIDEO_COUNT_INTERVAL)

        Catch exp As Exception
            ' Any exception that reaches here is logged and shown to the user, and every later
            ' startup step is skipped. The form stays in whatever state the failing step left it.
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(exp, , "{DEC8186E-44DE-4CC8-ABB8-B42B128A60C3}")
            ' The splash is closed before the error message so the dialog is not covered; the
            ' Finally closes it once more.
            CloseSplashScreen()
            MsgBox(String.Format("ElvaRia Publisher has encountered an error during startup.{0}" & vbCrLf & _
                                 "Error: {1}", CR, exp.Message), MsgBoxStyle.Exclamation, Me.Text)
        Finally
            ' This Finally also covers every Exit Sub above, so CloseSplashScreen is often called
            ' more than once during a failed start.
            CloseSplashScreen()
        End Try

    End Sub


End Class
