' Shows a login dialog that gates sign-in on a background proxy check. On load it pre-fills the
' saved user name and queues a proxy validator on the thread pool. The validator's events are
' marshalled back to the UI thread, where they update the status label and set a three-state flag.
' The login click refuses to proceed until that flag is True, then requests a token with the
' entered credentials and maps error codes to messages. On success it saves a changed user name
' and closes with OK.
Imports ZalroNex
Imports System.Threading
Imports ElvaRia
Imports ElvaRia.Resources
Imports ElvaRia.Library.Api.Client.Models.Authorization.Client
Imports ElvaRia.Exchange.Client.Component
Imports FenviNor.Log


Public Class LoginForm
    ''' <summary>
    ''' Nothing while the check is running, True after ProcessCompleted, False after ProcessAborted.
    ''' If setting up the check throws, no handler runs and the value stays Nothing.
    ''' </summary>
    Private _isValidProxy As Boolean? = Nothing
    ''' <summary>
    ''' Holds the trimmed registry name read at load, so the login click can tell whether a
    ''' different user signed in.
    ''' </summary>
    Private _presetUserName As String = String.Empty

    Public Sub New()
        InitializeComponent()

    End Sub

    Private Sub LoginForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        _presetUserName = ExchangeRegistor.GetUserNameFromRegistry().Trim()
        txtUserName.Text = _presetUserName
        txtPassword.Text = String.Empty
        lblStatusMessage.Text = String.Empty
        ' Returns as soon as the work is queued, so the form finishes loading while the check
        ' runs.
        ValidateProxySettingsAsync()
    End Sub


    Private Sub LoginButton_Click(sender As Object, e As EventArgs) Handles btnLogin.Click

        ' No value yet means no validator event has reached the UI thread.
        If Not _isValidProxy.HasValue Then
            Dim errMsg As String = String.Format("Proxy settings is being validated." & Environment.NewLine & Environment.NewLine & _
                                                 "Please wait for a moment and then try again.", Environment.NewLine)

            MessageBox.Show(Me, errMsg, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' HasValue is known to be True here, so this compares a plain Boolean.
        If (_isValidProxy = False) Then
            Dim errMsg As String = String.Format("Proxy settings validation failed." & Environment.NewLine & Environment.NewLine & _
                                                 "Please update the proxy settings in ElvaRia Publisher by going to Tools->Options->Network and then try again.", Environment.NewLine)

            MessageBox.Show(Me, errMsg, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        'Ensure user name and password are not empty.
        Dim userName As String = txtUserName.Text.Trim
        ' The name is trimmed first, so a name made only of spaces is rejected as empty.
        If (String.IsNullOrEmpty(userName)) Then
            MessageBox.Show(Me, "User Name cannot be empty.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' The password is trimmed too, so leading or trailing spaces are not part of what is sent.
        Dim password As String = txtPassword.Text.Trim
        If (String.IsNullOrEmpty(password)) Then
            MessageBox.Show(Me, "Password cannot be empty.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        'Obtain the Authorization
        ExchangeServiceProvider.Instance.AuthorizationManager.UserName = userName
        ' The credentials are placed on the shared singleton's authorization manager before the
        ' token request below.
        ExchangeServiceProvider.Instance.AuthorizationManager.Password = password

        ' This is a direct call on the UI thread, so the dialog does not respond until it returns.
        Dim cvTokenResponse As CvTokenResponse = ExchangeServiceProvider.Instance.AuthorizationManager.ObtainAuthorizationTokenByPassword()

        ' A missing response is reported as a generic failure without a reason.
        If IsNothing(cvTokenResponse) Then

            Dim errMsg As String = String.Format("Unable to authenticate user credentials." & Environment.NewLine & Environment.NewLine & _
                                                 "Please check the log file for more details.", Environment.NewLine)

            MessageBox.Show(Me, errMsg, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        ' Failure needs both a non-empty error and an empty access_token. For example, error
        ' "invalid_grant" with no token fails, but a response carrying both an error and a token
        ' takes the success branch.
        If (Not String.IsNullOrEmpty(cvTokenResponse.error) AndAlso String.IsNullOrEmpty(cvTokenResponse.access_token)) Then

            Dim displayMessage As String = Nothing

            LoggerManager(Of ExchangeLoggerManager).RecordMessage(Nothing, _
                                            String.Format("Failed to authenticate the user - {0}. Reason For Error: {1}", _
                                                          userName, _
                                                          cvTokenResponse.error), _
                                            "{8C5E203A-4E9B-4852-A471-CBC246BBB3F8}")

            ' The code is lower-cased, so "INVALID_GRANT" matches as well. In the Else message,
            ' {1} is the error and {0} is not used.
            Select Case cvTokenResponse.error.ToLower()
                Case "invalid_grant"
                    displayMessage = String.Format("The user name or password is incorrect.")
                Case "access_denied"
                    displayMessage = String.Format("The access is denied for the current user.")
                Case Else
                    displayMessage = String.Format("Unable to authenticate user credentials." & Environment.NewLine & Environment.NewLine & _
                                             "Reason: {1}.", Environment.NewLine, cvTokenResponse.error)
            End Select

            ' Every Case assigns a non-empty message, so this branch shows the error and keeps the
            ' dialog open for another try.
            If (Not String.IsNullOrEmpty(displayMessage)) Then
                MessageBox.Show(Me, displayMessage, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If
        Else
            'Write user name in registry if different user.
            If (String.Compare(_presetUserName, userName) <> 0) Then
                ExchangeRegistor.SetUserNameInRegistry(userName)
            End If

            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        ' Cancel tells the caller of ShowDialog that no login happened.
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub txtUsername_GotFocus(sender As Object, e As EventArgs) Handles txtUserName.GotFocus
        ' Selecting everything lets typing replace the old value.
        txtUserName.SelectAll()
    End Sub

    Private Sub txtPassword_GotFocus(sender As Object, e As EventArgs) Handles txtPassword.GotFocus
        txtPassword.SelectAll()
    End Sub

    ''' <summary>
    ''' Login is only enabled while the terms box is ticked.
    ''' </summary>
    Private Sub chkTermsOfUse_CheckedChanged(sender As Object, e As EventArgs) Handles chkTermsOfUse.CheckedChanged
        If chkTermsOfUse.Checked Then
            btnLogin.Enabled = True
            btnLogin.Focus()
        Else
            btnLogin.Enabled = False
        End If
    End Sub

    Private Sub lblViewTermsOfUseLink_LinkClicked(sender As Object, e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblViewTermsOfUseLink.LinkClicked

        Dim docName As String = "TermsOfUseExchange.rtf"

        Try
            ' The document is looked for beside the executable. A missing file is ignored
            ' silently, and Process.Start opens an existing one with its associated program.
            Dim docPath As String = System.IO.Path.Combine(Application.StartupPath, docName)

            If (System.IO.File.Exists(docPath)) Then
                System.Diagnostics.Process.Start(docPath)
            End If

        Catch ex As Exception
            LoggerManager(Of ExchangeLoggerManager).RecordMessage(ex, _
                                            String.Format("An error occurred while loading the document - {0}", docName), _
                                            "{0CABA8E7-681F-4750-8412-F15DB2C27339}")
        End Try

    End Sub


#Region "Proxy Settings Validation"

    ''' <summary>
    ''' Handlers are attached before Run is queued, so no event can fire before they exist.
    ''' </summary>
    Private Sub ValidateProxySettingsAsync()

        Try
            Dim validator As New ProxyValidator()

            ' DefaultTestSite is set on the type rather than the instance, so it applies to every
            ' validator.
            ProxyValidator.DefaultTestSite = String.Format("http://{0}", ElvaRia.Resources.LocalWebSite)

            AddHandler validator.ProcessStarted, AddressOf ProxyValidator_ProcessStarted
            AddHandler validator.ProcessCompleted, AddressOf ProxyValidator_ProcessCompleted
            AddHandler validator.ProcessAborted, AddressOf ProxyValidator_ProcessAborted

            LoggerManager(Of ExchangeLoggerManager).RecordMessage(Nothing, _
                                            String.Format("Starting to validate the proxy settings with URL - {0}", ProxyValidator.DefaultTestSite), _
                                            "{387B91C0-7846-42BD-A46B-75A3978A03E0}")

            ' Run executes on a pool thread and raises its events there, which is why each handler
            ' checks InvokeRequired.
            System.Threading.ThreadPool.QueueUserWorkItem(Sub() validator.Run())

        Catch ex As Exception
            LoggerManager(Of ExchangeLoggerManager).RecordMessage(ex, _
                                            "An error occurred while initializing the proxy settings validation.", _
                                            "{D8906B73-8A3C-4FB0-93CC-FDC4D0B64661}")
        End Try

    End Sub

    Private Sub ProxyValidator_ProcessStarted(sender As Object, e As EventArgs)
        ' BeginInvoke re-posts this same handler to the UI thread and returns. On that second call
        ' InvokeRequired is False, so the label is updated.
        If Me.InvokeRequired Then Me.BeginInvoke(New EventHandler(AddressOf ProxyValidator_ProcessStarted), sender, e) : Exit Sub
        Me.lblStatusMessage.ForeColor = ColorTranslator.FromHtml("#00529B")
        Me.lblStatusMessage.Text = "Validating Proxy Settings..."
    End Sub

    Private Sub ProxyValidator_ProcessCompleted(sender As Object, e As EventArgs)
        If Me.InvokeRequired Then Me.BeginInvoke(New EventHandler(AddressOf ProxyValidator_ProcessCompleted), sender, e) : Exit Sub
        Me.lblStatusMessage.Text = String.Empty
        ' The flag is written on the UI thread, the same thread that reads it in the login click.
        _isValidProxy = True
    End Sub

    Private Sub ProxyValidator_ProcessAborted(sender As Object, e As ProxyEventArgs)
        ' An Action delegate is used because EventHandler's signature does not accept
        ' ProxyEventArgs.
        If Me.InvokeRequired Then Me.BeginInvoke(New Action(Of Object, ProxyEventArgs)(AddressOf ProxyValidator_ProcessAborted), sender, e) : Exit Sub

        LoggerManager(Of ExchangeLoggerManager).RecordMessage(e.Exception, _
                                        String.Format("Proxy validation failed. HTTP Status Code: {0}", e.ConnectionStatus), _
                                        "{710BED95-64C8-4F02-A67C-CB8382AE2F47}")

        Me.lblStatusMessage.ForeColor = Color.Red

        ' A WebException with status 407 means the proxy rejected the credentials. Any other
        ' WebException points at the server settings. Any other exception, including Nothing, gets
        ' the generic text.
        If (TypeOf e.Exception Is System.Net.WebException) Then

            If (e.ConnectionStatus = Net.HttpStatusCode.ProxyAuthenticationRequired) Then
                Me.lblStatusMessage.Text = "Invalid Proxy Authentication"

            Else
                Me.lblStatusMessage.Text = "Invalid Proxy Server Settings"

            End If

        Else
            Me.lblStatusMessage.Text = "Proxy Validation Error"

        End If

        ' The check only starts in Load, so False blocks login until the form is opened again.
        _isValidProxy = False
    End Sub

#End Region

End Class
