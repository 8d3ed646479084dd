Imports ElvaRia.Options
Imports ElvaRia.Upload.Components
Imports System.Collections.Generic
Imports ElvaRia.Upload.Components.Controller
Imports MellaLix.LocalCacheServerInfo

Partial Class LocalCacheServerInfoPanel
    Implements IProgressDisplayer

    ''' <summary>
    ''' appName fills slot {1} of every formatted message here. vbCrLf is always passed as argument
    ''' {0}, which none of the format strings use.
    ''' </summary>
    Private Shared appName As String = "ElvaRia Publisher"
    ''' <summary>
    ''' Passed to WaitForFinish by SaveChanges when the manager is part way through an update.
    ''' </summary>
    Private Const WAIT_TIMEOUT As Integer = 30000

    ''' <summary>
    ''' Holds the last non-empty text typed in the box, or the address read back from CvHomeUser.
    ''' Validation checks this value, and SaveOnlineInfo writes it back trimmed.
    ''' </summary>
    Private currentServerAddress As String
    ''' <summary>
    ''' Set in LoadParameters from CacheServerInfoManager.GetDefaultHostName. It refills the text
    ''' box when the user clears it.
    ''' </summary>
    Private localServerAddress As String = Nothing
    ''' <summary>
    ''' Created in CreateComponents and handed to the manager as its parent provider. The background
    ''' task resolves CvHomeUser, CvNetEx, CacheServerInfoManager and this panel (as
    ''' IProgressDisplayer) from it.
    ''' </summary>
    Private services As ComponentModel.Design.ServiceContainer

    Public Sub New()
        InitializeComponent()
    End Sub
    ''' <summary>
    ''' Clearing the box writes the default host name back into it. Setting Text raises TextChanged
    ''' again and takes the first branch. For example, text "" with default "hostA" sets Text to
    ''' "hostA", and the re-entered handler stores "hostA" and clears the status. With no default,
    ''' the box stays empty and currentServerAddress keeps its old value.
    ''' </summary>
    Private Sub txtLocalCacheServerAddress_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtLocalCacheServerAddress.TextChanged
        Dim homeUser As CvHomeUser = GetComponent(Of CvHomeUser)()

        If String.IsNullOrEmpty(txtLocalCacheServerAddress.Text) = False Then
            currentServerAddress = txtLocalCacheServerAddress.Text
            Me.Message = String.Empty
        ElseIf String.IsNullOrEmpty(localServerAddress) = False Then
            txtLocalCacheServerAddress.Text = localServerAddress
            currentServerAddress = localServerAddress
        End If
    End Sub

    ''' <summary>
    ''' Listed punctuation and space are swallowed by marking the key handled. Dots and hyphens stay
    ''' allowed, but ':' is blocked, so a colon-separated IPv6 address cannot be typed in. Enter
    ''' runs the same save as the button.
    ''' </summary>
    Private Sub txtLocalCacheServerAddress_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLocalCacheServerAddress.KeyPress
        Const InvalidChar = "~!@#$%^*()=+[]{}\|;:'"",<>/? "
        If InvalidChar.IndexOf(e.KeyChar) >= 0 Then
            e.Handled = True
        Else
            If e.KeyChar = Chr(System.Windows.Forms.Keys.Return) Then
                ' SaveOnlineInfo validates with throwError True. An invalid address shows its
                ' message and then leaves this handler by exception, and no update starts.
                SaveOnlineInfo()
            End If
        End If
    End Sub

    Private Sub btnSaveLocalCacheServerAddress_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveLocalCacheServerAddress.Click
        SaveOnlineInfo()
    End Sub

    ''' <summary>
    ''' The whole group box stays disabled while a query or update runs, so no second edit or save
    ''' can start meanwhile.
    ''' </summary>
    Private Sub OnlineInfoManager_ProcessStarted(ByVal sender As Object, ByVal e As System.EventArgs)
        CvUiUtil.UpdateControlEnableStatus(grpLocalCacheServer, False)
    End Sub

    ''' <summary>
    ''' The group is re-enabled first. A missing exception, a ThreadAbortException or an
    ''' OperationAbortedException is treated as a silent cancel and shows nothing.
    ''' </summary>
    Private Sub OnlineInfoManager_ProcessAborted(ByVal sender As Object, ByVal e As ElvaRia.Upload.Components.ProcessAbortedEventArgs)
        CvUiUtil.UpdateControlEnableStatus(grpLocalCacheServer, True)

        Dim errorString As String = Nothing
        If e.Exception IsNot Nothing AndAlso TypeOf e.Exception Is System.Threading.ThreadAbortException = False AndAlso TypeOf e.Exception Is OperationAbortedException = False Then
            ' An InvalidOperationException is replaced by a hint about the configured service URL
            ' instead of its own message.
            If TypeOf e.Exception Is InvalidOperationException Then
                errorString = "There might be an invalid Home API service URL specified in the application's configuration settings. You may go to application's installation directory to locate it and verify."
            Else
                errorString = e.Exception.Message
            End If
        End If

        If String.IsNullOrEmpty(errorString) = False Then
            Dim errorMessage As String = Nothing
            ' The manager resets CommandOption to None only after MyBase.OnProcessAborted returns.
            ' Here it still tells whether a query or an update failed.
            Dim mgr As OnlineInfoManager = DirectCast(sender, OnlineInfoManager)
            Dim activeForm As System.Windows.Forms.IWin32Window = Nothing
            Try
                ' The message box is owned by the panel's form, or by the application root form
                ' when the panel has no parent form.
                If Me.ParentForm Is Nothing Then
                    activeForm = LibraryMain.RootForm
                Else
                    activeForm = Me.ParentForm
                End If

                If mgr.CommandOption = OnlineInfoManager.CommandOptions.Query Then
                    errorMessage = String.Format("{1} was not able to retrieve the local cache server info." & vbCrLf & vbCrLf & _
                        "{2}", vbCrLf, appName, errorString)
                    Message = "Failed to load the local cache server information."
                ElseIf mgr.CommandOption = OnlineInfoManager.CommandOptions.Update Then
                    errorMessage = String.Format("{1} was not able to update the local cache server info." & vbCrLf & vbCrLf & _
                        "{2}", vbCrLf, appName, errorString)
                    Message = "Failed to update the local cache server information."
                End If

                ' With CommandOption None, neither branch builds a message, so no box is shown.
                If String.IsNullOrEmpty(errorMessage) = False Then
                    CvUiUtil.ShowMessage(activeForm, _
                         errorMessage, appName, _
                         MessageBoxButtons.OK, _
                         MessageBoxIcon.Hand, _
                         MessageBoxDefaultButton.Button1)
                End If
            Catch ex As Exception
                ' Errors raised while reporting are logged, not rethrown, so this handler does not
                ' throw.
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while loading/updating ElvaRia Online local cache Server info.", "{4BD19F77-BBE8-426B-A7A6-CF2A13B8ED22}")
            End Try
        End If
  
    End Sub

    ''' <summary>
    ''' After a successful query or update, the box is refreshed from CvHomeUser. A query may have
    ''' seeded that address with the default host name. The result is validated with a message shown
    ''' but no exception.
    ''' </summary>
    Private Sub OnlineInfoManager_ProcessCompleted(ByVal sender As Object, ByVal e As System.EventArgs)
        CvUiUtil.UpdateControlEnableStatus(grpLocalCacheServer, True)

        Me.LoadServerInfo()

        ValidateLocalCacheServerAddress(True, False)
    End Sub

    ''' <summary>
    ''' CreateComponents must run before the remote query, because LoadServerInfoFromRemote resolves
    ''' the manager from services. The default host name is fetched before the query so the
    ''' clear-box fallback is ready.
    ''' </summary>
    Public Overrides Sub LoadParameters(ByVal parameters As System.Collections.Generic.Dictionary(Of String, String))
        MyBase.LoadParameters(parameters)

        CreateComponents()
        LoadLocalServerInfo()
        LoadServerInfoFromRemote()

        Me.pnlServiceLoginSetting.LoadServiceLoginDetails("ElvaRia Online Upload Service")
    End Sub

    Public Overrides Sub SaveChanges()


        ' Bitmask trace: Update (2) gives 2 And 1 = 0 and 2 And 2 = 2, so SaveChanges waits up to
        ' WAIT_TIMEOUT. Query (1) gives 1 And 1 = 1, so it neither waits nor saves. When idle, the
        ' address is saved only if a query has already succeeded.
        Dim mgr As OnlineInfoManager = GetComponent(Of OnlineInfoManager)()
        If mgr IsNot Nothing Then
            If mgr.Running = True Then
                ' the manager is running, save command can wait
                If (mgr.CommandOption And OnlineInfoManager.CommandOptions.Query) <= 0 AndAlso _
                   (mgr.CommandOption And OnlineInfoManager.CommandOptions.Update) > 0 Then

                    ' only wait for the manager to finish running when it is running an update
                    mgr.WaitForFinish(WAIT_TIMEOUT)
                End If
            ElseIf mgr.LibraryInfoLoadFinish Then
                ' the manager is not running, the save command can run now
                SaveOnlineInfo()
            End If
        End If
        ' This step is reached only if SaveOnlineInfo above did not throw on an invalid address.
        Me.pnlServiceLoginSetting.SaveServiceLoginDetails()

        MyBase.SaveChanges()
    End Sub

    ''' <summary>
    ''' Each service is registered under its own type. Registering the panel as IProgressDisplayer
    ''' routes the manager's status text to lblProcessStatus. DisposeComponents detaches the
    ''' handlers added here.
    ''' </summary>
    Private Sub CreateComponents()
        services = New ComponentModel.Design.ServiceContainer

        Dim mgr As New OnlineInfoManager(services)
        AddHandler mgr.ProcessStarted, AddressOf OnlineInfoManager_ProcessStarted
        AddHandler mgr.ProcessAborted, AddressOf OnlineInfoManager_ProcessAborted
        AddHandler mgr.ProcessCompleted, AddressOf OnlineInfoManager_ProcessCompleted

        services.AddService(GetType(OnlineInfoManager), mgr)

        services.AddService(GetType(ElvaRia.Upload.Components.Controller.Configuration.CacheServerInfoManager), New ElvaRia.Upload.Components.Controller.Configuration.CacheServerInfoManager)

        services.AddService(GetType(CvHomeUser), New CvHomeUser)

        services.AddService(GetType(FenviNor.CvNetEx), New FenviNor.CvNetEx)

        services.AddService(GetType(IProgressDisplayer), Me)
    End Sub

    ''' <summary>
    ''' The three handlers are detached before Stop, so events the manager raises afterwards reach
    ''' no handler of this panel.
    ''' </summary>
    Private Sub DisposeComponents()
        Dim mgr As OnlineInfoManager = GetComponent(Of OnlineInfoManager)()
        If mgr IsNot Nothing Then
            RemoveHandler mgr.ProcessStarted, AddressOf OnlineInfoManager_ProcessStarted
            RemoveHandler mgr.ProcessAborted, AddressOf OnlineInfoManager_ProcessAborted
            RemoveHandler mgr.ProcessCompleted, AddressOf OnlineInfoManager_ProcessCompleted

            If mgr.Running Then
                mgr.Stop()
            End If
        End If

        If services IsNot Nothing Then
            services.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Must not run before CreateComponents, since services is Nothing until then. An unregistered
    ''' type yields Nothing from ServiceContainer.
    ''' </summary>
    Private Function GetComponent(Of T)() As T
        Return services.GetService(GetType(T))
    End Function

    Private Sub LoadServerInfo()
        Dim homeUser As CvHomeUser = GetComponent(Of CvHomeUser)()
        CvUiUtil.UpdateControlText(txtLocalCacheServerAddress, homeUser.CacheServerAddress)
        currentServerAddress = homeUser.CacheServerAddress
    End Sub

    ''' <summary>
    ''' A query starts only when the manager is idle. A call made during a run is dropped, not
    ''' queued.
    ''' </summary>
    Private Sub LoadServerInfoFromRemote()
        Dim mgr As OnlineInfoManager = GetComponent(Of OnlineInfoManager)()
        If mgr IsNot Nothing AndAlso mgr.Running = False Then
            mgr.CommandOption = OnlineInfoManager.CommandOptions.Query
            mgr.Start(False)
        End If
    End Sub

    Private Sub LoadLocalServerInfo()
        Me.localServerAddress = ElvaRia.Upload.Components.Controller.Configuration.CacheServerInfoManager.GetDefaultHostName()
    End Sub

    ''' <summary>
    ''' Validation runs first and throws on a bad address, so CvHomeUser is not changed in that
    ''' case. If the manager is busy, the entered address is not applied and no update starts.
    ''' </summary>
    Private Sub SaveOnlineInfo()

        ValidateLocalCacheServerAddress(True, True)

        Dim homeUser As CvHomeUser = GetComponent(Of CvHomeUser)()
        Dim mgr As OnlineInfoManager = GetComponent(Of OnlineInfoManager)()

        If mgr IsNot Nothing AndAlso mgr.Running = False Then
            homeUser.CacheServerAddress = currentServerAddress.Trim
            mgr.CommandOption = OnlineInfoManager.CommandOptions.Update
            mgr.Start(True)
        End If
    End Sub

    Private Sub ValidateLocalCacheServerAddress(ByVal showMessage As Boolean, ByVal throwError As Boolean)

        Try
            Dim addressString As String = currentServerAddress
            If addressString IsNot Nothing Then
                addressString = addressString.Trim
            End If

            If String.IsNullOrEmpty(addressString) Then
                Throw New OptionOperationException(String.Format("{1} detected the local cache server address is empty." & vbCrLf & vbCrLf & _
                "Local cache server address cannot be empty.", vbCrLf, appName))
            End If

            Dim addressType As UriHostNameType = UriHostNameType.Unknown
            Try
                ' Any exception from the host-name check is wrapped, and the original is kept as
                ' the inner exception.
                addressType = Uri.CheckHostName(addressString)
            Catch ex As Exception
                Throw New OptionOperationException(String.Format("{1} could not identify the type of the cache server address." & vbCrLf & vbCrLf & _
                    "{2}" & vbCrLf & vbCrLf & _
                    "{3}", vbCrLf, appName, addressString, ex.Message), ex)
            End Try

            If addressType = UriHostNameType.Unknown Then
                Throw New OptionOperationException(String.Format("Invalid host name detected. {1} could not identify the following host type:" & vbCrLf & vbCrLf & _
                    "{2}", vbCrLf, appName, addressString))
            End If

            ' Only the Dns type reaches this branch, because Unknown was already rejected above.
            If addressType <> UriHostNameType.IPv4 AndAlso addressType <> UriHostNameType.IPv6 Then
                Dim domain As String = ElvaRia.Upload.Components.Controller.Configuration.CacheServerInfoManager.GetComputerDomain()
                If domain Is Nothing Then
                    Throw New OptionOperationException(String.Format("{1} detected that the local cache server is not in a domain. Please enter the IP address of the local cache server instead." & vbCrLf & vbCrLf & _
                        "{2}", vbCrLf, appName, addressString))
                Else
                    Try
                        ' The lookup goes over the network and blocks the calling thread until it
                        ' returns or fails.
                        Dim host As System.Net.IPHostEntry = System.Net.Dns.GetHostEntry(addressString)
                        Dim fullHostName As String = host.HostName
                        ' The case-insensitive comparison is against the trimmed entry. A short
                        ' name such as "server1" that resolves to "server1.corp.local" fails here,
                        ' so only the full name DNS returns is accepted.
                        If String.Compare(addressString, fullHostName, True) <> 0 Then
                            Throw New OptionOperationException(String.Format("{1} detected that the provided local cache server address is not the full name of the server." & vbCrLf & vbCrLf & _
                                "{2}" & vbCrLf & vbCrLf & _
                                "You have to enter the full name of the local cache server, or its IP address.", vbCrLf, appName, addressString))
                        End If
                    Catch ex As OptionOperationException
                        ' Passed through unchanged, so the mismatch message is not rewrapped by
                        ' the general catch below.
                        Throw ex
                    Catch ex As Exception
                        ' An unknown host is recognised by the exception's message text. Any other
                        ' lookup failure gets the invalid-domain text.
                        If ex.Message.Contains("No such host is known") Then
                            Throw New OptionOperationException(String.Format("{1} could not detect the local cache server. Please make sure a full domain name (e.g. machinename.domain) is entered. Alternatively, please enter the IP address of the local cache server." & vbCrLf & vbCrLf & _
                                "{2}", vbCrLf, appName, ex.Message))
                        Else
                            ' appName is not passed here, so {1} is the lookup error's message.
                            Throw New OptionOperationException(String.Format("Invalid domain name was detected. Please make sure a full domain name (e.g. machinename.domain) is entered. Alternatively, please enter the IP address of the local cache server." & vbCrLf & vbCrLf & _
                                "{1}", vbCrLf, ex.Message))
                        End If
                    End Try
                End If
            End If
        Catch ex As Exception
            ' OptionOperationException text is shown as is. Any other error is wrapped in a
            ' generic validation message.
            If showMessage Then
                If TypeOf ex Is OptionOperationException Then
                    CvUiUtil.ShowMessage(Me, ex.Message, _
                                     appName, _
                                     MessageBoxButtons.OK, _
                                     MessageBoxIcon.Hand, _
                                     MessageBoxDefaultButton.Button1)
                Else
                    Dim errorMsg As String = String.Format("{1} encountered an error while validating the local cache server address." & vbCrLf & vbCrLf & "{2}", vbCrLf, appName, ex.Message)
                    CvUiUtil.ShowMessage(Me, errorMsg, _
                                     appName, _
                                     MessageBoxButtons.OK, _
                                     MessageBoxIcon.Hand, _
                                     MessageBoxDefaultButton.Button1)
                End If
            End If

            ' Rethrown after the optional message, so callers such as SaveOnlineInfo stop at this
            ' point.
            If throwError Then
                Throw ex
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The save button is enabled only when CvHomeUser's address differs from the default host
    ''' name.
    ''' </summary>
    Private Sub UpdateApplyButtonStatus()
        Dim canEnable As Boolean = True

        Dim username As String = GetComponent(Of ElvaRia.Upload.Components.CvHomeUser)().CacheServerAddress
        If username <> localServerAddress Then
            canEnable = True
        Else
            canEnable = False
        End If

        CvUiUtil.UpdateControlEnableStatus(Me.btnSaveLocalCacheServerAddress, canEnable)
    End Sub

    ''' <summary>
    ''' Progress is accepted and ignored, and it always reads back as 0.
    ''' </summary>
    Public Property Progress() As Integer Implements IProgressDisplayer.Progress
        Get
            Return 0
        End Get
        Set(ByVal value As Integer)
            ''do nothing, progress changes won't be displayed
        End Set
    End Property

    ''' <summary>
    ''' The setter shows the text in lblProcessStatus, while the getter always returns an empty
    ''' string.
    ''' </summary>
    Public Property Message() As String _
        Implements IProgressDisplayer.Message

        Get
            Return String.Empty
        End Get
        Set(ByVal value As String)
            CvUiUtil.UpdateControlText(lblProcessStatus, value)
        End Set
    End Property

End Class

Namespace LocalCacheServerInfo
    ''' <summary>
    ''' Each Start runs one command in BeginProcessTask, chosen by CommandOption, using services
    ''' from the parent provider. After a completion or an abort, CommandOption returns to None.
    ''' </summary>
    Friend Class OnlineInfoManager
        Inherits ElvaRia.Upload.Components.Controller.ProcessControllerInThreadPool


        ''' <summary>
        ''' These are flag values, but BeginProcessTask compares with =. A combined value such as 3
        ''' runs neither command.
        ''' </summary>
        <Flags()> _
        Public Enum CommandOptions
            None = &H0
            Query = &H1
            Update = &H2
        End Enum


        ''' <summary>
        ''' Set once a query finishes without throwing, and never cleared afterwards.
        ''' </summary>
        Private infoLoadFinished As Boolean = False

        Public Sub New(ByVal parentProvider As IServiceProvider)
            MyBase.New(parentProvider)
        End Sub


        ''' <summary>
        ''' The remote save runs first. If it throws, the local default cache server address is not
        ''' updated.
        ''' </summary>
        Private Sub SaveOnlineInfo()
            Dim progressForm As IProgressDisplayer = Me.GetService(Of IProgressDisplayer)()
            Dim homeUser As ElvaRia.Upload.Components.CvHomeUser = Me.GetService(Of ElvaRia.Upload.Components.CvHomeUser)()

            progressForm.Message = "Saving settings to remote server..."

            homeUser.SaveRemoteHomeSettingInfo()

            progressForm.Message = "Settings saved to remote server."

            Me.GetService(Of ElvaRia.Upload.Components.Controller.Configuration.CacheServerInfoManager)().SetDefaultCacheServerAddress(homeUser.CacheServerAddress)
        End Sub

        ''' <summary>
        ''' A failed load posts the error text and then throws. After a successful load with an
        ''' empty address, the default host name is stored remotely and as the local default. For
        ''' example, an empty address with default "hostA" saves "hostA" to both places.
        ''' </summary>
        Private Sub LoadOnlineInfo()
            Dim progressForm As IProgressDisplayer = Me.GetService(Of IProgressDisplayer)()
            Dim homeUser As ElvaRia.Upload.Components.CvHomeUser = Me.GetService(Of ElvaRia.Upload.Components.CvHomeUser)()

            progressForm.Message = "Loading settings from remote server..."

            Dim success As Boolean = homeUser.LoadSecuritySettingFromHome()

            If success = False Then
                Dim errorMessage As String = "Failed to load the local cache server settings from remote server."
                progressForm.Message = errorMessage
                Throw New Exception(errorMessage)
            Else
                progressForm.Message = "Settings loaded from remote server."

                If String.IsNullOrEmpty(homeUser.CacheServerAddress) Then
                    Dim localServerAddress As String = ElvaRia.Upload.Components.Controller.Configuration.CacheServerInfoManager.GetDefaultHostName()
                    progressForm.Message = String.Format("No cache server info is found. {0} is being set as default local cache server address...", localServerAddress)

                    homeUser.CacheServerAddress = localServerAddress
                    homeUser.SaveRemoteHomeSettingInfo()

                    Me.GetService(Of ElvaRia.Upload.Components.Controller.Configuration.CacheServerInfoManager)().SetDefaultCacheServerAddress(homeUser.CacheServerAddress)
                End If
            End If
        End Sub

        Public Property CommandOption() As CommandOptions

        Protected Property IsLibraryServer() As Boolean

        Protected Overrides Sub BeginProcessTask()
            Dim loaded As Boolean = False
            Try
                Dim netEx As FenviNor.CvNetEx = Me.GetService(Of FenviNor.CvNetEx)()
                ' Refreshed from CvNetEx at the start of every run, before the command is chosen.
                Me.IsLibraryServer = netEx.IsLocalLibraryServer()

                If Me.CommandOption = CommandOptions.Query Then
                    Me.LoadOnlineInfo()
                    loaded = True
                ElseIf Me.CommandOption = CommandOptions.Update Then
                    Me.SaveOnlineInfo()
                End If
            Finally
                ' Only a query that completed without throwing counts as finished and later
                ' lets SaveChanges save.
                If loaded Then
                    Me.infoLoadFinished = True
                End If
            End Try
        End Sub

        Protected Overrides Sub EndProcessTask()

        End Sub

        ''' <summary>
        ''' The reset comes after the base call, so the panel's abort handler still sees the command
        ''' that ran.
        ''' </summary>
        Protected Overrides Sub OnProcessAborted(ByVal e As ElvaRia.Upload.Components.ProcessAbortedEventArgs)
            MyBase.OnProcessAborted(e)
            Me.CommandOption = CommandOptions.None
        End Sub

        Protected Overrides Sub OnProcessCompleted(ByVal e As System.EventArgs)
            MyBase.OnProcessCompleted(e)
            ' The reset comes after the base call, so a completed query or update is still visible
            ' to handlers, and the next Start needs a new command.
            Me.CommandOption = CommandOptions.None
        End Sub

        ''' <summary>
        ''' SaveChanges reads this flag to decide whether an idle manager may save the address.
        ''' </summary>
        Public ReadOnly Property LibraryInfoLoadFinish() As Boolean
            Get
                Return Me.infoLoadFinished
            End Get
        End Property


    End Class
End Namespace
