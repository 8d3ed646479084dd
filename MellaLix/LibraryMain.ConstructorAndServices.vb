' Builds the main library form's dependency container and exposes it through IServiceProvider,
' then sets up the form, player, subtitle and batch-upload parts. InitializeServices runs first,
' so GetService already has a container when the constructor later asks it for CvHomeUser. The
' container's parent is a client service provider that is also registered globally. Many
' components take the container in their constructor, so what they can find there depends on what
' was added before them, and the registration order matters. SelectLibraryItem maps library
' objects to nodes in contentNodeList and to items in the chapter list. Proxy validation runs on a
' thread-pool thread, reports through events, and on a web failure offers the network options
' page.
Imports System.Net
Imports System.Threading
Imports System.Data.Common
Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Imports ElvaRia.Cache
Imports ElvaRia.CvIO
Imports ElvaRia.Cache.Manager
Imports ElvaRia.Options
Imports ElvaRia.CvControls
Imports ElvaRia.CvControls.Enums
Imports ElvaRia.CvControls.Events
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Upload.Manager
Imports ElvaRia.Upload.Components
Imports CaptureAndConvert
Imports DigitalVideoRecorder
Imports ElvaRia.Upload.Components.Conversion
Imports ElvaRia.Upload.Components.Controller.Database
Imports ElvaRia.Upload.Components.Controller.Files
Imports ElvaRia.Upload.Components.Net
Imports FenviNor
Imports MellaLix.CaptureLogger
Imports UserMessages = ElvaRia.CvControls.SharedConstants.UserMessages
Imports ElvaRia.Player.Ui.Windows.ViewControllers
Imports ElvaRia.Library.Components
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.PlayerComponent
Imports ElvaRia.Exchange.Components
Imports ElvaRia.Workspace.Components
Imports ElvaRia.CvIO.ChangePropagation
Imports ElvaRia.Data.Local
Imports GuidanceNotification = ElvaRia.Library.Api.Client.GuidanceNotification

Imports System.ServiceModel
Imports System.ServiceProcess


Imports FenviNor.Log
Imports LearningObject
Imports ElvaRia.CvControls.Enums.ServerType

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ILibraryTreeView
    Implements IServiceProvider

#Region "Variables"
#Region "Public variables"
#End Region

#Region "Controls"
#End Region

#Region "Private variables"

    ''' <summary>
    ''' Exposed through InvalidVideos. That setter swaps the whole list, so a caller that kept the
    ''' old reference keeps reading the old list.
    ''' </summary>
    Private _InvalidVideos As List(Of Integer) = New List(Of Integer)

    Private WithEvents InitializeWizardMenuItem As MenuItem
    Private WithEvents mnuBatchUploader As MenuItem

    Private WithEvents iSplashPage As SplashPage
    Private WithEvents icnSystemTray As DigitalVideoRecorder.CVSystemTrayBallonTooltip

    Private ReorderWarningShown As Boolean = False

    ''' <summary>
    ''' Tree nodes by key. SelectLibraryItem looks up "Category_{id}", or a key built from the
    ''' series object type and the id.
    ''' </summary>
    Dim contentNodeList As New Generic.Dictionary(Of String, TreeNode)

    Private WithEvents frontPageLayoutMgr As FrontPageViewController

    Private publisherSettingManagerRegistered As Boolean = False
    Private _inProgress As Boolean = False
    ''' <summary>
    ''' Holds the five common-folder singletons taken from their Instance members, so every user of
    ''' this array sees the same folder objects.
    ''' </summary>
    Private _sharedFolders As ElvaRia.Components.CommonFolder.IFolder() = {ElvaRia.Components.CommonFolder._247Folder.Instance, ElvaRia.Components.CommonFolder.ExchangeFolder.Instance, ElvaRia.Components.CommonFolder.WorkspaceFolder.Instance, ElvaRia.Components.CommonFolder.DVRFolder.Instance, ElvaRia.Components.CommonFolder.MediaStoreFolder.Instance}

#End Region

#End Region

#Region "Constructor"
    ''' <summary>
    ''' The order is needed: services must exist before anything calls GetService, and the proxy is
    ''' read before the designer controls are built.
    ''' </summary>
    Public Sub New()
        InitializeServices()
        _currentProxy = OnlineUtility.GetCurrentProxySettings()

        InitializeComponent()

        InitializeMediaPlayer()
        ' Both menu items start disabled; this constructor never enables them.
        Manager247MenuItem.Enabled = False
        cdvrMenuItem.Enabled = False
        InitializeSubtitleEditorComponents()
        InitializeBatchUploader()

        ' The mutex is created without initial ownership (False), so the first WaitOne acquires
        ' it.
        hdlMuteDataProviderUnload = New System.Threading.Mutex(False)
        frontPageLayoutMgr = New FrontPageViewController(Me) With {.TrainingSectionVisible = False}
        SetupSubtitlePictureBox()

        _libraryServiceChecker = New LibraryServiceHealthChecker()

        ' Resolved from the container filled by InitializeServices, which registers a CvHomeUser,
        ' so this is Nothing only if that setup failed before registration.
        Dim homeUser As CvHomeUser = ElvaRia.Upload.Components.ServiceProviderExtension.GetService(Of CvHomeUser)(Me)
        If homeUser IsNot Nothing Then
            Try
                ' Takes the first run of digits in the user name: "user1234x56" gives 1234. With
                ' no digits Value is empty and Integer.Parse throws; a digit run too long for
                ' Integer overflows. Either way the Catch logs it and the customer id and URL stay
                ' unset.
                ElvaRia.ErrorDialogs.ErrorConfigs.CustomerId = Integer.Parse(Regex.Match(homeUser.UserName, "\d+").Value)
                Dim uploadQueueErrorConfig As ElvaRia.ErrorDialogs.ErrorConfig = ElvaRia.ErrorDialogs.ErrorConfigs.FrozenUploadQueueErrorConfig
                ' The knowledge base URL is the frozen-upload-queue base URL with the customer id
                ' appended as text, for example base & "1234".
                ElvaRia.Upload.Manager.SharedProperties.KnowledgeBaseUrl = uploadQueueErrorConfig.KnowledgeBaseURL & ElvaRia.ErrorDialogs.ErrorConfigs.CustomerId.ToString()
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, Nothing, "{C614E3D6-35CD-40E1-96D7-734721D6D51C}")
            End Try
        End If
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Entries are lowercase and include the leading dot.
    ''' </summary>
    Private validVideoFileTypeList As String() =
           {
           ".avi",
           ".m1v",
           ".mp2",
           ".mpe",
           ".mpeg",
           ".mpg",
           ".mp4",
           ".wmv"
           }


    ''' <summary>
    ''' Shows a modal warning titled with the form's caption. It blocks the calling thread until the
    ''' user presses OK.
    ''' </summary>
    Private Sub HandleTranscodeError(ByVal videoTranscodeErr As String)
        MsgBox(videoTranscodeErr, vbOKOnly Or vbExclamation, Text)
    End Sub

#End Region

#Region "Property"
    Public ReadOnly Property CVTrayIcon() As DigitalVideoRecorder.CVSystemTrayBallonTooltip
        Get
            Return icnSystemTray
        End Get
    End Property

    Public Property InvalidVideos() As List(Of Integer)
        Get
            Return _InvalidVideos
        End Get
        Set(ByVal value As List(Of Integer))
            _InvalidVideos = value
        End Set
    End Property

    ''' <summary>
    ''' Shared, so there is one root form per process and not one per instance.
    ''' </summary>
    Public Shared Property RootForm() As LibraryMain
        Get
            Return _RootForm
        End Get
        Set(ByVal value As LibraryMain)
            _RootForm = value
        End Set
    End Property

    ''' <summary>
    ''' Shared and set in each constructor, so it reflects the most recently constructed
    ''' LibraryMain.
    ''' </summary>
    Public Shared ReadOnly Property CurrentProxy() As IWebProxy
        Get
            Return _currentProxy
        End Get
    End Property
#End Region

#Region "Overrides & implemented interfaces"

#End Region

#Region "Helper methods"

    ''' <summary>
    ''' ORs every object's type into one flag set. Category takes precedence over Series for tree
    ''' selection. Example: a Series with id 7 and a Video with id 42 select the series node, then
    ''' the chapter item tagged 42, and play video 42. An empty list leaves the flags at 0 and
    ''' returns False. Returns True only when some control was chosen for focus.
    ''' </summary>
    Public Function SelectLibraryItem(ByVal objList As List(Of LibraryObjectDetails)) As Boolean Implements ILibraryTreeView.SelectLibraryItem
        Dim typeFlag As Integer = objList.Aggregate(0, Function(flags, o) flags Or CInt(o.ObjectType))
        Dim ctrlToFocus As Control = Nothing
        Dim searchKey As String = Nothing

        ' Only the first category is used, even when several are passed or a series is also
        ' present.
        If (typeFlag And LibraryObjectTypes.Category) > 0 Then
            Dim firstCategory = objList.FirstOrDefault(Function(o) o.ObjectType = LibraryObjectTypes.Category)
            searchKey = String.Format("Category_{0}", firstCategory.ObjectId)
        ElseIf (typeFlag And LibraryObjectTypes.Series) > 0 Then
            Dim firstSeries = objList.FirstOrDefault(Function(o) o.ObjectType = LibraryObjectTypes.Series)
            searchKey = String.Format("{0}_{1}", FenviNor.ClkPackage.ObjectType.Series, firstSeries.ObjectId)
        End If

        ' A missing key or empty searchKey skips tree selection silently; the video step below
        ' still runs.
        If Not String.IsNullOrEmpty(searchKey) AndAlso contentNodeList.ContainsKey(searchKey) Then

            Dim pNodeContent = contentNodeList(searchKey)
            UiInvokeExtension.Dispatch(Sub()
                                           libraryTreeView.SelectedNode = pNodeContent
                                           pNodeContent.EnsureVisible()
                                           pNodeContent.Expand()
                                       End Sub)
            ctrlToFocus = libraryTreeView
        End If

        ' This step needs both Series and Video bits and does not depend on whether a tree node
        ' was found.
        If (typeFlag And LibraryObjectTypes.Series) > 0 AndAlso (typeFlag And LibraryObjectTypes.Video) > 0 Then
            ' Find the first video
            Dim firstVideo = objList.FirstOrDefault(Function(o) o.ObjectType = LibraryObjectTypes.Video)
            For Each oItem As ListViewItem In chaptersListView.Items
                ' A Tag that CInt cannot convert throws; the exception is swallowed so one bad
                ' item doesn't stop the search.
                Try
                    If CInt(oItem.Tag) = firstVideo.ObjectId Then
                        chaptersListView.SelectedItems.Clear()
                        oItem.EnsureVisible()
                        oItem.Selected = True
                        ctrlToFocus = chaptersListView
                        ' Plays only the first matching video, then leaves the loop.
                        PlayVideo(firstVideo.ObjectId)
                        Exit For
                    End If
                Catch ex As Exception
                End Try
            Next
        End If

        ' The last control assigned wins, so a matched chapter item takes focus over the tree.
        If Not ctrlToFocus Is Nothing Then
            CvUiUtil.PerformAction(ctrlToFocus, "Focus")
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing until InitializeServices has created the container.
    ''' </summary>
    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        If services Is Nothing Then Return Nothing

        Return services.GetService(serviceType)
    End Function


#Region "Private helper functions"

    ''' <summary>
    ''' If the native path lookup fails, the paths stay Nothing and registration still continues
    ''' with Nothing paths. An empty cache path falls back to the binary data path.
    ''' </summary>
    Private Sub InitializeServices()
        Dim libraryServerDatabasePath As String = Nothing
        Dim libraryServerBinaryDirPath As String = Nothing
        Dim libraryServerCacheDirPath As String = Nothing
        Try
            Using nativeApiWrapper As New CvNetEx()
                libraryServerDatabasePath = nativeApiWrapper.GetLibraryServerDatabasePath()
                libraryServerBinaryDirPath = nativeApiWrapper.GetLibraryServerDataPath()
                libraryServerCacheDirPath = nativeApiWrapper.GetLibraryServerLocalCachePath()
                If String.IsNullOrEmpty(libraryServerCacheDirPath) Then
                    libraryServerCacheDirPath = libraryServerBinaryDirPath
                End If
            End Using
        Catch ex As System.Exception
            FenviNor.Log.LoggerManager(Of FenviNor.Log.GeneralLogger).RecordMessage(ex, Nothing, "{7DE0B227-52D9-4E07-BD56-F8054C15F5C9}")
        End Try

        'Following codes are for bootstrapping dependency injection framework.

        Dim clientService = ElvaRia.Library.Components.Client.ClientServiceProvider.CreateBasicService(Nothing)
        ' Registered globally under a fixed key and used as the container's parent, so types not
        ' added below are looked up there.
        LibraryServiceProviders.AddServiceProvider("{D1ACA5EE-031C-41FD-99D4-7F83E547BEC1}", clientService)
        services = New ServiceContainer(clientService)

        ' Common Components
        Dim cvCalculator As New FenviNor.CvCalculator()
        services.AddService(GetType(FenviNor.CvCalculator), cvCalculator)

        Dim cvCrypto As New FenviNor.CvCrypto()
        services.AddService(GetType(FenviNor.CvCrypto), cvCrypto)

        ' UiController asks for the server setting manager to tell whether the server is reachable.
        services.AddService(GetType(IServerSettingManager), New ServerSettingManager())

        ' Temp files go to a fixed subfolder of the user's system temp path.
        Dim tempFileController As New FenviNor.CvTempFileController(System.IO.Path.GetTempPath(), "ElvaRia\ElvaRia Library\Desktop")
        services.AddService(GetType(FenviNor.CvTempFileController), tempFileController)

        ' From here on, components receive the container as filled so far.
        Dim videoInfoManager As New VideoFileInfoManager(services)
        services.AddService(GetType(VideoFileInfoManager), videoInfoManager)

        Dim videoInfoController As New VideoFileInfoController(services)
        services.AddService(GetType(VideoFileInfoController), videoInfoController)

        Dim resolutionResolver As New RecordResolutionResolver(services)
        services.AddService(GetType(RecordResolutionResolver), resolutionResolver)

        Dim resolutionAnalyzer As New RecordResolutionAnalyzer(services)
        services.AddService(GetType(RecordResolutionAnalyzer), resolutionAnalyzer)

        Dim homeUser As New CvHomeUser
        services.AddService(GetType(CvHomeUser), homeUser)

        ' The calculator gets the same CvHomeUser instance that was just registered.
        Dim homeCalculator As New CvHomeCalculator(homeUser)
        services.AddService(GetType(CvHomeCalculator), homeCalculator)

        ' The same proxy object is registered as IWebProxy and handed to CvHomeAdmin, so both use
        ' one setting.
        ' Without a library proxy (homeUser.Proxy is Nothing) none is registered: GetService gives Nothing = no proxy.
        Dim proxySetting As IWebProxy = homeUser.Proxy
        If proxySetting IsNot Nothing Then services.AddService(GetType(IWebProxy), proxySetting)

        Dim homeAdmin As New CvHomeAdmin() With {.Proxy = proxySetting}
        services.AddService(GetType(CvHomeAdmin), homeAdmin)

        Dim syncManager As New RecordSyncManager(services)
        services.AddService(GetType(RecordSyncManager), syncManager)

        ' Both local content managers are rooted at the binary data path, which is Nothing if the
        ' native lookup failed.
        Dim exchangeContentManager As IExchangeContentManager = ExchangeContentManagerFactory.CreateLocalManager(services, libraryServerBinaryDirPath)
        services.AddService(GetType(IExchangeContentManager), exchangeContentManager)

        Dim workspaceContentManager As IWorkspaceContentManager = WorkspaceContentManagerFactory.CreateLocalManager(services, libraryServerBinaryDirPath)
        services.AddService(GetType(IWorkspaceContentManager), workspaceContentManager)

        Dim libraryDataSource As New DirectLibraryDataSource(services)
        libraryDataSource.BinaryDirPath = libraryServerBinaryDirPath
        libraryDataSource.DatabaseFilePath = libraryServerDatabasePath
        libraryDataSource.LocalCacheDirPath = libraryServerCacheDirPath
        services.AddService(GetType(DirectLibraryDataSource), libraryDataSource)
        ' The deleter gets a lambda, so AllowBinaryDataRemoval is read at each call, not at
        ' registration.
        services.AddService(GetType(ILibraryContentDeleter), New LibraryContentDeleter(libraryDataSource, Function() AllowBinaryDataRemoval))

        ' The API clients are created after the home user, admin and proxy are in the container.
        Dim onlineApiClient = OnlineApiServiceClientFactory.CreateServiceClient(services)
        services.AddService(GetType(IOnlineApiClient), onlineApiClient)

        Dim onlineCommonServiceClient = OnlineCommonServiceClientFactory.CreateServiceClient(services)
        services.AddService(GetType(IOnlineCommonService), onlineCommonServiceClient)

        Dim webplayerApiClient = WebplayerApiServiceClientFactory.CreateServiceClient(services)
        services.AddService(GetType(IWebplayerApiClient), webplayerApiClient)

        Dim volumeController As IVolumeController = New ElvaRia.PlayerComponent.Controllers.ApplicationVolumeController(services)
        services.AddService(GetType(IVolumeController), volumeController)

        Dim appVolumeLevelMonitor As New ApplicationVolumeLevelMonitor(services)
        services.AddService(GetType(ApplicationVolumeLevelMonitor), appVolumeLevelMonitor)
    End Sub

    Private Sub StartProxyValidation()
        Try
            ' Sets the shared default test site before the validator is created, so this instance
            ' uses it.
            ZalroNex.ProxyValidator.DefaultTestSite = String.Format("https://{0}", ElvaRia.Resources.LocalWebSite)
            Dim validator As New ZalroNex.ProxyValidator()

            ' Handlers are attached before Run is queued, so no event can be raised without them.
            AddHandler validator.ProcessStarted, AddressOf ProxyValidator_ProcessStarted
            AddHandler validator.ProcessCompleted, AddressOf ProxyValidator_ProcessCompleted
            AddHandler validator.ProcessAborted, AddressOf ProxyValidator_ProcessAborted

            ' Run executes on a pool thread. The surrounding Try covers only setup, not exceptions
            ' thrown inside Run.
            ThreadPool.QueueUserWorkItem(Sub(state) validator.Run())
        Catch ex As Exception
            System.Console.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Sub ProxyValidator_ProcessStarted(ByVal sender As Object, ByVal e As EventArgs)
        System.Console.WriteLine("Proxy validation started")
    End Sub

    Private Sub ProxyValidator_ProcessCompleted(ByVal sender As Object, ByVal e As EventArgs)
        System.Console.WriteLine("Proxy validation completed.")
    End Sub

    ''' <summary>
    ''' Every failure is written to the console. Only a WebException prompts the user; any other
    ''' failure ends there.
    ''' </summary>
    Private Sub ProxyValidator_ProcessAborted(ByVal sender As Object, ByVal e As ZalroNex.ProxyEventArgs)
        System.Console.WriteLine("Proxy validation failed. Error: {0}; Connection Status: {1}", e.Exception.ToString, e.ConnectionStatus)
        If TypeOf (e.Exception) Is System.Net.WebException Then
            Dim msg As String = e.Exception.Message

            'The Dialog will be a modal dialog, so not going to use asynchronous call
            If e.ConnectionStatus = HttpStatusCode.ProxyAuthenticationRequired Then
                msg = String.Format("{0}{1}{1}Would you like to update the username/password now?", e.Exception.Message.ToString, ControlChars.NewLine)
            Else
                msg = String.Format("{0}{1}{1}Would you like to update the proxy server settings now?", e.Exception.Message.ToString, ControlChars.NewLine)
            End If
            ' Yes opens the configuration options form with "Network" passed in, shown through
            ' ShowChildForm.
            If (CvUiUtil.ShowMessage(Me, msg, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1) = DialogResult.Yes) Then
                Dim form As Options.ConfigurationOptionForm = Me.GetLibraryChildForm(Of Options.ConfigurationOptionForm)(Nothing, LibraryMain.isLocalManager, "Network")
                Me.ShowChildForm(form, True)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Creates a new object on every call.
    ''' </summary>
    Private Function IsLibraryProxyEnabled() As Boolean
        Dim zalroNexObj As New ZalroNex.ZalroNexObjectEx()
        Return zalroNexObj.IsLibraryProxyEnabled()
    End Function

    ''' <summary>
    ''' Looks for a compatibility-layer entry named by this executable's path under the current
    ''' user's AppCompatFlags\Layers key. A missing key or an empty value gives an empty string. The
    ''' result has a leading space so it can be appended to a caption. The return type is Object
    ''' because IIf returns Object.
    ''' </summary>
    Private Function GetCompatibilityModeText() As Object
        Dim compatibilityMode As Boolean = False
        Dim layersKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion\AppCompatFlags\Layers")
        If layersKey IsNot Nothing Then
            compatibilityMode = Not String.IsNullOrEmpty(CStr(layersKey.GetValue(Application.ExecutablePath)))
            layersKey.Close()
        End If
        Return IIf(compatibilityMode, " (Compatibility Mode)", String.Empty)
    End Function

#End Region

#End Region

End Class
