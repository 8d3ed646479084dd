' Lets the user edit, test and save proxy settings: direct, a manual host and port, or an
' automatic configuration script, with optional credentials. LoadParameters fills the controls
' from ZalroNexObjectEx and CvCredentialController. The test button, or Enter in the destination
' box, makes one real request through the chosen route and reports the result in a message box.
' SaveChanges first validates a proxy built from the unsaved controls with ProxyValidator, and
' only then writes the values back. OperationCanceledException is thrown to stop a save when
' validation fails or the user declines.
Imports System.Net
Imports System.Threading
Imports ElvaRia.Upload.Components.Net
Imports ZalroNex

Public Class ProxySettingPanel
    Inherits ElvaRia.Options.OptionPanelTemplate

    ''' <summary>
    ''' Caption for every message box and the product name inside the validation prompts; it is
    ''' Nothing until LoadParameters sets it.
    ''' </summary>
    Protected Property ApplicationName As String

    Private Sub miAdvanceDiagnostic_Click(sender As Object, e As EventArgs) Handles miAdvanceDiagnostic.Click
        ' The diagnostic dialog opens only while this panel is shown.
        If Me.Visible Then
            Dim frmT As Form = New ProxyTest()
            frmT.StartPosition = FormStartPosition.CenterScreen
            frmT.ShowDialog()
        End If
    End Sub

    Private Sub txtDesUrl_KeyUp(sender As Object, e As KeyEventArgs) Handles txtDesUrl.KeyUp
        If e.KeyCode = Keys.Enter Then
            TestProxy()
        End If
    End Sub

    ''' <summary>
    ''' These CheckedChanged handlers only enable or disable control groups; values in disabled
    ''' controls are still saved, since SaveProxySettingsToRegistry writes every field.
    ''' </summary>
    Private Sub chkRequireProxy_CheckedChanged(sender As Object, e As EventArgs) Handles chkRequireProxy.CheckedChanged
        pnlProxyOption.Enabled = chkRequireProxy.Checked
    End Sub

    Private Sub rdoManualProxyConfigure_CheckedChanged(sender As Object, e As EventArgs) Handles rdoManualProxyConfigure.CheckedChanged
        pnlManualProxyUrl.Enabled = rdoManualProxyConfigure.Checked
    End Sub

    Private Sub txtManualProxyAddress_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtManualProxyAddress.KeyPress
        ' Only press space will generate the invalid aspect, auto complete the "HTTP://" prefix will create the right ment.
        If e.KeyChar = " "c Then
            ' Marking the key handled drops the space so it never reaches the text.
            e.Handled = True
        End If

        ' Auto complete the HTTP:// if the input is not start with http.
        If (txtManualProxyAddress.Text.Length > 8) AndAlso (Not txtManualProxyAddress.Text.StartsWith("https://")) AndAlso (Not txtManualProxyAddress.Text.StartsWith("http://")) Then
            Dim nSelectNow As Integer = txtManualProxyAddress.SelectionStart
            txtManualProxyAddress.Text = String.Format("http://{0}", txtManualProxyAddress.Text)
            txtManualProxyAddress.SelectionStart = nSelectNow + 7
        End If
    End Sub

    Private Sub rdoAutoProxyConfigure_CheckedChanged(sender As Object, e As EventArgs) Handles rdoAutoProxyConfigure.CheckedChanged
        pnlAutoProxyUrl.Enabled = rdoAutoProxyConfigure.Checked
    End Sub

    Private Sub chkRequireAuthenticate_CheckedChanged(sender As Object, e As EventArgs) Handles chkRequireAuthenticate.CheckedChanged
        grpAuthentication.Enabled = chkRequireAuthenticate.Checked
    End Sub

    Private Sub btnTest_Click(sender As Object, e As EventArgs) Handles btnTest.Click
        TestProxy()
    End Sub

    Public Overrides Sub LoadParameters(parameters As Dictionary(Of String, String))
        MyBase.LoadParameters(parameters)
        ' Set before InitializeUi so any later message already has its caption.
        ApplicationName = "ElvaRia Publisher"
        InitializeUi()
    End Sub

    Public Overrides Sub SaveChanges()
        ' Proxy settings are stored before the base save; if SaveProxySettings throws, the base
        ' save is skipped and the exception goes to the caller.
        SaveProxySettings()
        MyBase.SaveChanges()
    End Sub

    Private Sub InitializeUi()
        txtDesUrl.Text = ElvaRia.Resources.LocalWebSite
        Dim proxyObject As New ZalroNexObjectEx
        chkRequireProxy.Checked = proxyObject.IsLibraryProxyEnabled
        chkBypassLocal.Checked = proxyObject.IsProxyBypassOnLocal
        ' Both radio buttons come from the same stored flag, so exactly one of them starts
        ' checked.
        rdoManualProxyConfigure.Checked = Not proxyObject.IsAutoConfiguratedProxyEnabled
        txtManualProxyAddress.Text = proxyObject.GetLibraryProxyHost
        txtManualProxyPort.Text = proxyObject.GetLibraryProxyPort
        rdoAutoProxyConfigure.Checked = proxyObject.IsAutoConfiguratedProxyEnabled
        txtlAutoProxyConfigureFilePath.Text = proxyObject.GetAutoConfiguredScriptFilePath
        Dim cvp As System.Net.NetworkCredential = Nothing
        Using CvCredentialHelper As New FenviNor.Security.CvCredentialController
            cvp = CvCredentialHelper.GetLibraryPlainCredential
            ' Authentication is ticked only when a credential with a non-empty user name exists; a
            ' stored password with no user name leaves it unticked.
            chkRequireAuthenticate.Checked = (Not cvp Is Nothing) AndAlso (Not cvp.UserName Is Nothing) AndAlso (cvp.UserName.Length > 0)
            If Not cvp Is Nothing Then
                If Not String.IsNullOrEmpty(cvp.Domain) Then
                    txtAuthenticateUserName.Text = String.Format("{0}\{1}", cvp.Domain, cvp.UserName)
                Else
                    txtAuthenticateUserName.Text = cvp.UserName
                End If
                txtAuthenticatePassword.Text = cvp.Password
            End If
        End Using
    End Sub

    Private Sub SaveProxySettings()
        ' Runs first because GetProxyFromUi can throw OperationCanceledException, which skips
        ' every store below and keeps the old settings.
        ValidateProxySettings()
        SaveProxySettingsToRegistry()
        ' The XML copy is written only when LibraryMain.isLocalManager is set.
        If LibraryMain.isLocalManager Then
            SaveProxySettingsToXml()
        End If
        ' Runs after the stores, so the root form picks up the values just written.
        LibraryMain.RootForm.UpdateCurrentProxy()
    End Sub

    Private Sub SaveProxySettingsToRegistry()
        Dim proxyObject As New ZalroNexObjectEx
        ' Every field is written whatever mode is selected, so values in disabled controls are
        ' kept for later.
        proxyObject.SetLibraryProxyEnableStatus(chkRequireProxy.Checked)
        proxyObject.SetProxyBypassOnLocalStatus(chkBypassLocal.Checked)
        proxyObject.SetLibraryProxyHost(txtManualProxyAddress.Text)
        proxyObject.SetLibraryProxyPort(txtManualProxyPort.Text)
        proxyObject.SetAutoConfiguredProxyEnabledStatus(rdoAutoProxyConfigure.Checked)
        proxyObject.SetAutoConfiguredScriptFilePath(txtlAutoProxyConfigureFilePath.Text)
        Dim CvCredentialHelper As New FenviNor.Security.CvCredentialController
        ' The user name goes in as typed, domain included, for example "CORP\jdoe"; clearing the
        ' check stores empty strings instead.
        If chkRequireAuthenticate.Checked Then
            CvCredentialHelper.SetLibraryPlainCredential(txtAuthenticateUserName.Text, txtAuthenticatePassword.Text)
        Else
            CvCredentialHelper.SetLibraryPlainCredential(String.Empty, String.Empty)
        End If
    End Sub

    Private Sub SaveProxySettingsToXml()
        Dim proxySettings As New ProxyConfiguration
        ' A ThreadAbortException is rethrown so it is not swallowed. Any other failure only goes
        ' to the console, and the save goes on with the settings already written above.
        Try
            proxySettings.UseProxy = chkRequireProxy.Checked
            proxySettings.ManualProxy = New ProxyServerInfo
            proxySettings.ManualProxy.BypassOnLocal = chkBypassLocal.Checked
            proxySettings.ManualProxy.Address = txtManualProxyAddress.Text
            ' An empty or non-numeric port (no proxy, or the auto script) is stored as 0; the
            ' registry keeps the text as typed.
            Integer.TryParse(txtManualProxyPort.Text, proxySettings.ManualProxy.Port)
            proxySettings.UseAutoConfiguredScript = rdoAutoProxyConfigure.Checked
            proxySettings.AutomaticConfigurationScriptInfo = New AutomaticConfigurationScriptInfo
            proxySettings.AutomaticConfigurationScriptInfo.BypassOnLocal = chkBypassLocal.Checked
            proxySettings.AutomaticConfigurationScriptInfo.ScriptPath = txtlAutoProxyConfigureFilePath.Text
            ' The credential is still filled in from the text boxes when authentication is off;
            ' only UseDefaultCredential marks it unused.
            proxySettings.UseDefaultCredential = Not chkRequireAuthenticate.Checked
            proxySettings.LibraryCredential = GetUiPlainCredential()
            ProxyManager.SaveProxyConfiguration(proxySettings)
        Catch tae As ThreadAbortException
            Throw tae
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    Private Function GetUiPlainCredential() As PlainCredential
        Dim usernameDomain As String = txtAuthenticateUserName.Text
        ' "CORP\jdoe" gives Domain "CORP" and UserName "jdoe". "jdoe" gives only UserName. "a\b\c"
        ' keeps "a" and "b" and drops "c". Empty text gives an empty UserName.
        Dim ar As String() = usernameDomain.Split("\"c)
        If (Not ar Is Nothing) AndAlso ar.Length > 0 Then
            Dim credential As New PlainCredential
            If (ar.Count > 1) Then
                credential.Domain = ar(0)
                credential.UserName = ar(1)
            Else
                credential.UserName = ar(0)
            End If
            credential.Password = txtAuthenticatePassword.Text
            Return credential
        End If
        Return Nothing
    End Function

    Private Function ConvertToUri(ByVal url As String) As Uri
        If String.IsNullOrEmpty(url) Then
            ' This plain Exception is caught by each test method's handler and shown as the
            ' failure message.
            Throw New Exception("Test uri cannot be empty")
        Else
            Dim builder As New UriBuilder(url)
            Return builder.Uri
        End If
    End Function

    ''' <summary>
    ''' The script address is checked by fetching it. Any exception, including a malformed or empty
    ''' path, shows its own message box and returns False, so callers need not report it again.
    ''' Finally closes the response and aborts the request on both outcomes.
    ''' </summary>
    Private Function IsAutoProxyServerAvailable() As Boolean
        Dim autoProxyServerPath As String = Nothing
        Dim request As WebRequest = Nothing
        Dim response As WebResponse = Nothing
        Try
            autoProxyServerPath = txtlAutoProxyConfigureFilePath.Text
            request = WebRequest.Create(autoProxyServerPath)
            response = request.GetResponse()
            Return True
        Catch ex As Exception
            Dim errorMessage As String = Nothing
            errorMessage = ex.Message
            MessageBox.Show(Me, String.Format("Auto proxy server is not accessible.{0}{0}{1}{0}{0}{2}", vbCrLf, autoProxyServerPath, errorMessage), ApplicationName)
            Return False
        Finally
            If Not response Is Nothing Then response.Close()
            If Not request Is Nothing Then request.Abort()
        End Try
    End Function

    ''' <summary>
    ''' Auto versus manual matters only when a proxy is required. Each test method catches its own
    ''' errors and shows the outcome itself.
    ''' </summary>
    Private Sub TestProxy()
        Try
            If chkRequireProxy.Checked Then
                If rdoAutoProxyConfigure.Checked Then
                    TestAutoProxy()
                Else
                    TestManualProxy()
                End If
            Else
                TestWithoutProxy()
            End If
            Me.Cursor = Cursors.Default
        Catch ex As Exception
            MessageBox.Show(Me, ex.ToString(), ApplicationName)
        End Try
    End Sub

    Private Sub TestWithoutProxy()
        Dim url As String = Nothing
        Dim targetUri As Uri = Nothing
        Dim request As WebRequest = Nothing
        Dim response As WebResponse = Nothing
        Try
            url = txtDesUrl.Text
            targetUri = ConvertToUri(url)
            request = WebRequest.Create(targetUri)
            ' Setting Proxy to Nothing forces a direct connection instead of the system default
            ' proxy.
            request.Proxy = Nothing
            response = request.GetResponse()
            MessageBox.Show(Me, String.Format("{0} is accessible without an Internet proxy server.", targetUri.AbsoluteUri), ApplicationName)
        Catch ex As Exception
            Dim errorMessage As String = Nothing
            errorMessage = ex.Message
            MessageBox.Show(Me, String.Format("{0} is not accessible without an Internet proxy server.{1}{1}{2}", url, vbCrLf, errorMessage), ApplicationName)
        Finally
            If Not response Is Nothing Then response.Close()
            If Not request Is Nothing Then request.Abort()
        End Try
    End Sub

    Private Sub TestAutoProxy()
        Dim bypassLocal As Boolean = False
        Dim desUrl As String = Nothing
        Dim targetUri As Uri = Nothing
        Dim autoProxyServerPath As String = Nothing
        Dim request As HttpWebRequest = Nothing
        Dim response As HttpWebResponse = Nothing
        Try
            ' When the script cannot be fetched, the user has already seen that message and
            ' nothing more is done.
            If IsAutoProxyServerAvailable() Then
                Dim requireAuth As Boolean = chkRequireAuthenticate.Checked
                desUrl = txtDesUrl.Text
                targetUri = ConvertToUri(desUrl)
                bypassLocal = chkBypassLocal.Checked
                autoProxyServerPath = txtlAutoProxyConfigureFilePath.Text
                ' The cast needs an HTTP or HTTPS destination; another scheme throws
                ' InvalidCastException, which is reported by the Catch below.
                request = CType(WebRequest.Create(targetUri), HttpWebRequest)
                If requireAuth Then
                    Dim username As String = txtAuthenticateUserName.Text
                    Dim password As String = txtAuthenticatePassword.Text
                    ' Both overloads get the script path, the bypass flag and the destination's
                    ' absolute URI; this one also gets the typed user name and password.
                    request.Proxy = ZalroNexObject.GetAutoProxy(autoProxyServerPath, username, password, bypassLocal, targetUri.AbsoluteUri)
                Else
                    request.Proxy = ZalroNexObject.GetAutoProxy(autoProxyServerPath, bypassLocal, targetUri.AbsoluteUri)
                End If
                response = CType(request.GetResponse(), HttpWebResponse)
                ' The HTTP status code of the reply is shown along with the script path used.
                MessageBox.Show(Me, String.Format("{0} is accessible with the Internet auto proxy server." & vbCrLf & vbCrLf & "{1}" & vbCrLf & vbCrLf & "Response: {2}", targetUri.AbsoluteUri, String.Format("Auto proxy: {0}", autoProxyServerPath), response.StatusCode), ApplicationName)
            End If
        Catch ex As Exception
            Dim errorMessage As String = Nothing
            errorMessage = ex.Message
            MessageBox.Show(Me, String.Format("{0} is not accessible with the Internet auto proxy server.{1}{1}{2}", desUrl, vbCrLf, errorMessage), ApplicationName)
        Finally
            If Not response Is Nothing Then response.Close()
            If Not request Is Nothing Then request.Abort()
        End Try
    End Sub

    Private Sub TestManualProxy()
        Dim bypassLocal As Boolean = False
        Dim desUrl As String = Nothing
        Dim targetUri As Uri = Nothing
        Dim hostInfo As String = Nothing
        Dim portInfo As String = Nothing
        Dim proxyUrl As String = Nothing
        Dim request As WebRequest = Nothing
        Dim response As WebResponse = Nothing
        Try
            Dim requireAuth As Boolean = chkRequireAuthenticate.Checked
            desUrl = txtDesUrl.Text
            targetUri = ConvertToUri(desUrl)
            bypassLocal = chkBypassLocal.Checked
            hostInfo = txtManualProxyAddress.Text
            If hostInfo.EndsWith("/") Then
                hostInfo = hostInfo.Remove(hostInfo.LastIndexOf("/"), 1)
            End If
            If hostInfo.EndsWith("\") Then
                hostInfo = hostInfo.Remove(hostInfo.LastIndexOf("\"), 1)
            End If
            portInfo = txtManualProxyPort.Text
            ' The port text is used as typed, so an empty port yields a URL ending in ":".
            proxyUrl = String.Format("{0}:{1}", hostInfo, portInfo)
            request = WebRequest.Create(targetUri)
            ' Only the manual test sets a 5000 ms timeout; the other tests keep the default.
            request.Timeout = 5000
            If requireAuth Then
                Dim username As String = txtAuthenticateUserName.Text
                Dim password As String = txtAuthenticatePassword.Text
                request.Proxy = ZalroNexObject.GetCustomProxy(proxyUrl, username, password, bypassLocal)
            Else
                request.Proxy = ZalroNexObject.GetCustomProxy(proxyUrl, bypassLocal)
            End If
            response = request.GetResponse()
            MessageBox.Show(Me, String.Format("{0} is accessible with the Internet proxy server." & vbCrLf & vbCrLf & "{1}", targetUri.AbsoluteUri, String.Format("Manual proxy: {0}", proxyUrl)), ApplicationName)
        Catch ex As Exception
            Dim errorMessage As String = Nothing
            errorMessage = ex.Message
            ' proxyUrl is still Nothing when the failure comes before it is built, for example an
            ' empty destination, and then shows as empty text.
            MessageBox.Show(Me, String.Format("{0} is not accessible with an Internet proxy server.{1}{1}{2}{1}{1}{3}", desUrl, vbCrLf, proxyUrl, errorMessage), ApplicationName)
        Finally
            If Not response Is Nothing Then response.Close()
            If Not request Is Nothing Then request.Abort()
        End Try
    End Sub

    ''' <summary>
    ''' This returns Nothing when no proxy is required. When the script address cannot be reached,
    ''' IsAutoProxyServerAvailable has already shown its own message and the save is cancelled.
    ''' </summary>
    Private Function GetProxyFromUi() As IWebProxy
        ' Builds the proxy the same way the test methods do, but without sending a request. The
        ' auto branch still needs the destination URL, so an empty destination box throws from
        ' ConvertToUri and stops the save.
        If chkRequireProxy.Checked Then
            If rdoAutoProxyConfigure.Checked Then
                If Not IsAutoProxyServerAvailable() Then Throw New OperationCanceledException("The automatic configuration script is not accessible. Settings will not be saved.")
                Dim requireAuth As Boolean = chkRequireAuthenticate.Checked
                Dim bypassLocal As Boolean = chkBypassLocal.Checked
                Dim autoProxyServerPath As String = txtlAutoProxyConfigureFilePath.Text
                Dim desUrl As String = txtDesUrl.Text
                Dim targetUri As Uri = ConvertToUri(desUrl)
                Dim username, password As String
                If requireAuth Then
                    username = txtAuthenticateUserName.Text
                    password = txtAuthenticatePassword.Text
                    Return ZalroNexObject.GetAutoProxy(autoProxyServerPath, username, password, bypassLocal, targetUri.AbsoluteUri)
                Else
                    Return ZalroNexObject.GetAutoProxy(autoProxyServerPath, bypassLocal, targetUri.AbsoluteUri)
                End If
            Else
                Dim requireAuth As Boolean = chkRequireAuthenticate.Checked
                Dim bypassLocal As Boolean = chkBypassLocal.Checked
                Dim hostInfo As String = txtManualProxyAddress.Text
                ' Same trailing separator trimming as TestManualProxy, so validation and testing
                ' use the same proxy URL.
                If hostInfo.EndsWith("/") Then
                    hostInfo = hostInfo.Remove(hostInfo.LastIndexOf("/"), 1)
                End If
                If hostInfo.EndsWith("\") Then
                    hostInfo = hostInfo.Remove(hostInfo.LastIndexOf("\"), 1)
                End If
                Dim portInfo As String = txtManualProxyPort.Text
                Dim proxyUrl As String = String.Format("{0}:{1}", hostInfo, portInfo)
                If requireAuth Then
                    Dim username As String = txtAuthenticateUserName.Text
                    Dim password As String = txtAuthenticatePassword.Text
                    Return ZalroNexObject.GetCustomProxy(proxyUrl, username, password, bypassLocal)
                Else
                    Return ZalroNexObject.GetCustomProxy(proxyUrl, bypassLocal)
                End If
            End If
        End If
        Return Nothing
    End Function

    Private Sub ValidateProxySettings()
        ' Set on the ProxyValidator type on every call, pointing it at the local web site with an
        ' http prefix.
        ProxyValidator.DefaultTestSite = String.Format("http://{0}", ElvaRia.Resources.LocalWebSite)
        Dim proxy As IWebProxy = GetProxyFromUi()
        ' The proxy from the unsaved controls is passed as PredefinedProxy, with UseLibraryProxy
        ' off; nothing new has been stored at this point. A proxy of Nothing means no proxy is
        ' required.
        Dim PrxValidator As New ProxyValidator() With {.PredefinedProxy = proxy, .UseLibraryProxy = False}
        ' Handlers are attached to a new validator on each save, so they never pile up on one
        ' instance.
        AddHandler PrxValidator.ProcessStarted, AddressOf ProxyValidator_ProcessStarted
        AddHandler PrxValidator.ProcessCompleted, AddressOf ProxyValidator_ProcessCompleted
        AddHandler PrxValidator.ProcessAborted, AddressOf ProxyValidator_ProcessAborted
        PrxValidator.Run()
    End Sub

    Private Sub ProxyValidator_ProcessStarted(ByVal sender As Object, ByVal e As EventArgs)
        System.Console.WriteLine("Proxy validation started")
    End Sub

    Private Sub ProxyValidator_ProcessCompleted(ByVal sender As Object, ByVal e As EventArgs)
        System.Console.WriteLine("Proxy validation completed.")
    End Sub

    ''' <summary>
    ''' Only a WebException leads to a prompt; any other failure is just logged, and the save
    ''' continues.
    ''' </summary>
    Private Sub ProxyValidator_ProcessAborted(ByVal sender As Object, ByVal e As ProxyEventArgs)
        System.Console.WriteLine("Proxy validation failed. Error: {0}; Connection Status: {1}", e.[Exception].ToString(), e.ConnectionStatus)

        If TypeOf e.Exception Is WebException Then
            Dim s As String = e.Exception.Message

            ' Proxy authentication status 407 is reported as a user name or password problem.
            If e.ConnectionStatus = System.Net.HttpStatusCode.ProxyAuthenticationRequired Then
                s = String.Format("{0} cannot connect to the Internet using the supplied proxy server username/password.{1}{1}Do you still want to save the proxy settings?", ApplicationName, vbCrLf)

            ElseIf e.ConnectionStatus = Nothing Then
                s = String.Format("{0} cannot connect to the Internet to verify your proxy settings.{1}{1}Do you still want to save the proxy settings?", ApplicationName, vbCrLf)

            Else
                s = String.Format("{0} cannot validate the proxy server settings.{1}{1}Error Details: {2}.{1}{1}Do you still want to save the proxy settings?", ApplicationName, vbCrLf, e.Exception.Message.ToString)
            End If

            ' No is the default button. Answering No throws OperationCanceledException to stop the
            ' save; Yes returns, and saving goes ahead.
            If CvUiUtil.ShowMessage(Me, s, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                Throw New OperationCanceledException("Proxy settings are not valid, or the Internet connection is not available. Settings will not be saved.")
            End If
        End If
    End Sub

End Class
