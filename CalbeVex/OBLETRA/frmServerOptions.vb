' Edits the machine-wide proxy configuration kept under one LocalMachine registry key, and checks
' it by sending a web request through the chosen proxy. The Load handler reads every value with a
' fallback for each one and pushes the values into the controls. The control event handlers enable
' or disable dependent controls and switch Apply on, and ApplyChanges writes the controls back
' when Apply or OK is pressed. Setting controls during Load raises those same handlers, so Load
' must disable Apply at its end. The test handler builds a proxy through ZalroNexObject from
' either a manual address and port or an automatic script URL, and reports the outcome in message
' boxes.
Imports ZalroNex

Namespace OBLETRA
''' <summary>
''' Proxy settings dialog. It loads values from the LocalMachine key Software\ElvaRia\ElvaRia 24-7
''' into the controls, writes them back there, and can test a connection. An enabled Apply button
''' acts as the unsaved-changes flag.
''' </summary>
Public Class frmServerOptions

    Dim appPath As String = Application.StartupPath & "\"
    Dim isServer As Boolean = False
    ''' <summary>
    ''' Target URL the connection test requests through the proxy; the request is created from it
    ''' before any proxy is attached.
    ''' </summary>
    Dim _testWebSiteStr As String

    ''' <summary>
    ''' Keeps the caller's flag in the isServer field; the Me qualifier is needed because the
    ''' parameter shadows the field.
    ''' </summary>
    Public Sub New(ByVal isServer As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.isServer = isServer
    End Sub

    ''' <summary>
    ''' SuspendLayout here pairs with ResumeLayout at the end so the many control updates below are
    ''' laid out once. If the key does not exist, OpenSubKey returns Nothing instead of throwing, so
    ''' each GetValue below fails and its Catch supplies the default.
    ''' </summary>
    Private Sub ServerOptions_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SuspendLayout()

        Dim proxyAddress As String = ""
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim proxyPort As String
        Dim proxyUser As String
        Dim proxyPass As String
        Dim isCustomProxy As Boolean
        Dim autoProxyAddress As String
        Dim isAutoProxy As Boolean


        proxyPort = ""
        proxyUser = ""
        proxyPass = ""
        autoProxyAddress = ""

        Try
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\ElvaRia\ElvaRia 24-7")
        Catch ex As Exception
            MsgBox("ElvaRia 24-7 was unable to access the Windows system registry for the Local Machine. Error: -1004" & vbCr & _
            vbCr & "Please restart ElvaRia after confirming that you have sufficient security permissions to access the system registry." & vbCr & _
            vbCr & "Please contact your system administrator." & vbCr & _
            vbCr & "If this problem persists, please contact ElvaRia.", MsgBoxStyle.Critical, Me.Text)
            Me.Close()
            Exit Sub
        End Try

        'Find out if this client is using a custom proxy setting
        Try
            ' CStr of a missing value gives an empty string, so only a stored "1" turns the proxy
            ' on; any other text means off.
            If CStr(regKey.GetValue("useProxyServer")) = "1" Then
                isCustomProxy = True
            Else : isCustomProxy = False
            End If
        Catch ex As Exception
            isCustomProxy = False
        End Try

        'retrieve the proxy address if stored in the registry
        Try
            ' A missing value leaves the address as Nothing; the empty-string default applies only
            ' when the read itself throws, as when the key could not be opened.
            proxyAddress = regKey.GetValue("proxyAddress")
        Catch ex As Exception
            proxyAddress = ""
        End Try

        'retrieve the proxy port if stored in the registry
        Try
            ' A missing value leaves the port as Nothing; "0" is used only when the read throws,
            ' for example because regKey is Nothing.
            proxyPort = regKey.GetValue("proxyPort")
        Catch ex As Exception
            proxyPort = "0"
        End Try

        'retrieve authentication details if stored in the registry
        Try
            ' The plain proxyUserName value is read first and is replaced by the decrypted
            ' ProxyUser value when that exists. Registry value names are case-insensitive, so this
            ' is the same value ApplyChanges writes as proxyUser.
            proxyUser = regKey.GetValue("proxyUserName")
            If Not regKey.GetValue("ProxyUser") Is Nothing Then
                proxyUser = Encryption.SimpleDecrypt(regKey.GetValue("ProxyUser")).Trim
            End If
        Catch ex As Exception
            proxyUser = ""
        End Try
        Try
            ' Same precedence as the user name: a decrypted ProxyPass value overrides the plain
            ' proxyPassword value.
            proxyPass = regKey.GetValue("proxyPassword")
            If Not regKey.GetValue("ProxyPass") Is Nothing Then
                proxyPass = Encryption.SimpleDecrypt(regKey.GetValue("ProxyPass")).Trim
            End If
        Catch ex As Exception
            proxyPass = ""
        End Try


        Try
            If CStr(regKey.GetValue("useAutoProxy")) = "1" Then
                isAutoProxy = True
            Else : isAutoProxy = False
            End If
        Catch ex As Exception
            isAutoProxy = False
        End Try

        'retrieve the automatic script configuration address if stored in the registry
        Try
            autoProxyAddress = regKey.GetValue("autoProxyAddress")
        Catch ex As Exception
            autoProxyAddress = ""
        End Try


        ' Closed before any control is touched, since every needed value is now held in locals.
        If Not IsNothing(regKey) Then regKey.Close()

        'Apply settings to controls

        'The manual proxy settings radio button is selected.
        If isCustomProxy Then
            ' Checking proxyServerCheckBox raises its CheckedChanged handler when the state
            ' changes, and that handler checks the manual radio button. The automatic radio button
            ' is set afterwards so that it ends up selected, and its own handler then disables the
            ' address and port boxes.
            If isAutoProxy Then
                proxyServerCheckBox.Checked = True
                automaticScriptConfigurationRadioBtn.Checked = True
                autoProxyTxtBox.Text = autoProxyAddress
                proxyAddressTextBox.Text = proxyAddress
                proxyPortTextBox.Text = proxyPort

            Else

                ' Here the manual radio button is set before the checkbox, whose handler would
                ' select it anyway, and the fields are also enabled explicitly.
                manualProxySettingsRadioBtn.Checked = True
                proxyServerCheckBox.Checked = True
                proxyAddressTextBox.Text = proxyAddress
                proxyAddressTextBox.Enabled = True
                proxyPortTextBox.Text = proxyPort
                proxyPortTextBox.Enabled = True
                proxyAuthenticationCheckBox.Enabled = True
            End If

            'No proxy server selected.
        Else
            ' Address and port are still filled in so that ticking the checkbox later shows the
            ' stored values; every dependent control is disabled.
            manualProxySettingsRadioBtn.Checked = False
            proxyServerCheckBox.Checked = False
            proxyAddressTextBox.Text = proxyAddress
            proxyAddressTextBox.Enabled = False
            proxyPortTextBox.Text = proxyPort
            proxyPortTextBox.Enabled = False
            proxyAuthenticationCheckBox.Enabled = False
            manualProxySettingsRadioBtn.Enabled = False
            autoProxyTxtBox.Enabled = False
            automaticScriptConfigurationRadioBtn.Enabled = False
        End If

        ' Authentication counts as on whenever a user name was stored, whatever the proxy flag is.
        ' Changing proxyAuthenticationCheckBox here also runs its handler, which sets the enabled
        ' state of both credential boxes.
        If proxyUser <> "" Then
            proxyAuthenticationCheckBox.Checked = True
            proxyUserNameTextBox.Text = proxyUser
            proxyUserNameTextBox.Enabled = True
            proxyPasswordTextBox.Text = proxyPass
            proxyUserNameTextBox.Enabled = True
        Else
            proxyAuthenticationCheckBox.Checked = False
            proxyUserNameTextBox.Text = ""
            proxyUserNameTextBox.Enabled = False
            proxyPasswordTextBox.Text = ""
            proxyPasswordTextBox.Enabled = False
        End If

        ' Every handler raised by the assignments above switched Apply on, so it is switched off
        ' last to show that the freshly loaded values have no unsaved changes.
        btnApply.Enabled = False
        Me.ResumeLayout()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

    Private Sub btnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOk.Click
        ' Saves only when Apply is enabled, that is, when something changed since Load or since
        ' the last Apply.
        If btnApply.Enabled Then ApplyChanges()
        Me.Close()
    End Sub

    ''' <summary>
    ''' Writes the control state into the registry key and creates the key if it is absent. An open
    ''' failure closes the whole form. A write failure only shows the error, and writes made before
    ''' it stay in place.
    ''' </summary>
    Private Sub ApplyChanges()
        Dim regKey As Microsoft.Win32.RegistryKey
        Dim useProxyServer As String

        'Open a reg key
        Try
            ' OpenSubKey returns Nothing when the key is missing, hence the CreateSubKey fallback.
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\ElvaRia\ElvaRia 24-7", _
                                                            Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            If IsNothing(regKey) Then
                regKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey("Software\ElvaRia\ElvaRia 24-7", _
                                                            Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree)
            End If

        Catch ex As Exception
            MsgBox("ElvaRia 24-7 was unable to access data in your Local Machine registry." & vbCrLf & vbCrLf & _
                   "Please use an administrator account to alter these details.", _
                    MsgBoxStyle.Exclamation, Me.Text)
            Me.Close()
            Exit Sub

        End Try

        'add reg key values
        Try
            'Determine whether a custom proxy is being used
            If proxyServerCheckBox.Checked Then
                useProxyServer = "1"
            Else
                useProxyServer = "0"
            End If

            'Clear password text if use auth is not selected
            If Not proxyAuthenticationCheckBox.Checked Then
                proxyUserNameTextBox.Text = ""
                proxyPasswordTextBox.Text = ""
            End If

            regKey.SetValue("useProxyServer", useProxyServer.Trim)

            'Save proxy settings if a custom proxy is being used
            If useProxyServer = "1" Then

                regKey.SetValue("proxyAddress", proxyAddressTextBox.Text.Trim)
                regKey.SetValue("proxyPort", proxyPortTextBox.Text.Trim)
                regKey.SetValue("proxyUser", Encryption.SimpleEncrypt(proxyUserNameTextBox.Text.Trim))
                regKey.SetValue("proxyPass", Encryption.SimpleEncrypt(proxyPasswordTextBox.Text.Trim))
            End If

            ' The automatic flag is written whether or not the proxy is enabled. The script
            ' address is updated only when automatic mode is selected, so an older address
            ' survives a switch to manual mode.
            If automaticScriptConfigurationRadioBtn.Checked = True Then
                regKey.SetValue("useAutoProxy", "1")
                regKey.SetValue("autoProxyAddress", autoProxyTxtBox.Text.Trim)
            Else
                regKey.SetValue("useAutoProxy", "0")
            End If

        Catch ex As Exception
            MsgBox("ElvaRia 24-7 was unable to save data in your Local Machine registry." & vbCrLf & vbCrLf & _
                   "Please use an administrator account to alter these details." & vbCrLf & vbCrLf & ex.Message, _
                    MsgBoxStyle.Exclamation, Me.Text)
        Finally
            ' Runs after a successful save and after a write failure alike.
            If Not IsNothing(regKey) Then regKey.Close()
        End Try
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        ApplyChanges()
        ' Disabled even when the save reported an error; this also undoes the enable caused by any
        ' text clearing inside ApplyChanges.
        btnApply.Enabled = False
    End Sub

    ''' <summary>
    ''' Has the same effect as the specific change handlers, but it has no Handles clause, so it
    ''' runs only for events it is attached to with AddHandler.
    ''' </summary>
    Private Sub FormChange(ByVal sender As Object, ByVal e As System.EventArgs)
        btnApply.Enabled = True
    End Sub

    Private Sub proxyServerCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles proxyServerCheckBox.CheckedChanged

        ' Ticking the box selects manual mode, so code that restores automatic mode must set the
        ' automatic radio button after this runs.
        If proxyServerCheckBox.Checked Then
            proxyAddressTextBox.Enabled = True

            'if the address is blank, set it to 'http://'
            If proxyAddressTextBox.Text.Trim = "" Then
                proxyAddressTextBox.Text = "http://"
            End If

            proxyPortTextBox.Enabled = True
            proxyAuthenticationCheckBox.Enabled = True

            If proxyAuthenticationCheckBox.Checked Then
                proxyUserNameTextBox.Enabled = True
                proxyPasswordTextBox.Enabled = True
            End If

            manualProxySettingsRadioBtn.Enabled = True
            manualProxySettingsRadioBtn.Checked = True
            automaticScriptConfigurationRadioBtn.Enabled = True

        Else
            ' Unticking disables every dependent control, including the credential boxes even
            ' while authentication stays ticked.
            proxyAddressTextBox.Enabled = False
            proxyPortTextBox.Enabled = False
            proxyAuthenticationCheckBox.Enabled = False
            proxyUserNameTextBox.Enabled = False
            proxyPasswordTextBox.Enabled = False
            manualProxySettingsRadioBtn.Enabled = False
            automaticScriptConfigurationRadioBtn.Enabled = False
            autoProxyTxtBox.Enabled = False
        End If

        btnApply.Enabled = True
    End Sub



    ''' <summary>
    ''' Tests the current, unsaved control values by requesting _testWebSiteStr through a proxy
    ''' built from them. The manual address and port must be non-empty even in automatic mode, and
    ''' the check does not trim, so whitespace passes.
    ''' </summary>
    Private Sub btnTestConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If (proxyAddressTextBox.Text = "" Or proxyPortTextBox.Text = "") Then Exit Sub

        Dim wRequest As System.Net.WebRequest = System.Net.WebRequest.Create(_testWebSiteStr)
        Dim wResponse As System.Net.WebResponse = Nothing

        Try
            'Gather proxy details if applicable
            Dim sAddress As String = proxyAddressTextBox.Text
            If sAddress.EndsWith("/") Then _
                sAddress = sAddress.Remove(sAddress.LastIndexOf("/"), 1)
            If sAddress.EndsWith("\") Then _
                sAddress = sAddress.Remove(sAddress.LastIndexOf("\"), 1)

            Dim sUser As String = proxyUserNameTextBox.Text.Trim

            'Set custom proxy if enabled
            If automaticScriptConfigurationRadioBtn.Checked Then

                Dim wProxyResponse As System.Net.WebResponse = Nothing
                Try
                    ' The script URL is first fetched with a plain request to prove it is
                    ' reachable. Its response is closed in Finally, and any failure is rethrown to
                    ' the outer Catch, which reports it against the script address.
                    Dim wProxyRequest As System.Net.WebRequest = System.Net.WebRequest.Create(autoProxyTxtBox.Text)

                    wProxyResponse = wProxyRequest.GetResponse
                Catch ex As Exception

                    Throw ex
                Finally
                    If Not IsNothing(wProxyResponse) Then
                        wProxyResponse.Close()
                        wProxyResponse = Nothing
                    End If
                End Try


                Try
                    ' Credentials are passed only when authentication is ticked; the address and
                    ' port boxes play no part in this mode.
                    If proxyAuthenticationCheckBox.Checked Then
                        wRequest.Proxy = ZalroNexObject.GetAutoProxy(autoProxyTxtBox.Text, sUser, proxyPasswordTextBox.Text.Trim, True)
                    Else
                        wRequest.Proxy = ZalroNexObject.GetAutoProxy(autoProxyTxtBox.Text, True)
                    End If
                Catch ex As Exception
                    Throw ex

                End Try

            ElseIf proxyAuthenticationCheckBox.Checked Then
                wRequest.Proxy = ZalroNexObject.GetCustomProxy(sAddress & ":" & proxyPortTextBox.Text, sUser, proxyPasswordTextBox.Text.Trim, True)
            Else
                wRequest.Proxy = ZalroNexObject.GetCustomProxy(sAddress & ":" & proxyPortTextBox.Text, True)
            End If


            ' GetResponse throws a WebException for error statuses, so reaching the next line
            ' means the target answered through the proxy with a non-error status.
            wResponse = wRequest.GetResponse

            Me.Cursor = Cursors.Default

            If automaticScriptConfigurationRadioBtn.Checked Then
                MsgBox("A proxy connection was successfully established to the following proxy server:" & vbCrLf & vbCrLf & _
                   autoProxyTxtBox.Text, MsgBoxStyle.Information, "ElvaRia Library")
            Else
                MsgBox("A proxy connection was successfully established to the following proxy server:" & vbCrLf & vbCrLf & _
                    proxyAddressTextBox.Text & ":" & proxyPortTextBox.Text, MsgBoxStyle.Information, "ElvaRia Library")
            End If

        Catch ex As Exception
            ' In automatic mode every failure is reported against the script URL. The exception
            ' message is compared with two numeric codes to add an explanation, and any other
            ' message is shown as it is.
            If automaticScriptConfigurationRadioBtn.Checked Then
                Me.Cursor = Cursors.Default

                Select Case ex.Message
                    Case "12166"
                        MsgBox("A proxy response could not be obtained from the following proxy server:" & vbCrLf & vbCrLf & _
                           autoProxyTxtBox.Text & vbCrLf & vbCrLf & _
                           "Error Code : " & ex.Message & " , The specified address may not have a valid auto proxy script", MsgBoxStyle.Information, "ElvaRia Library")

                    Case "12167"
                        MsgBox("A proxy response could not be obtained from the following proxy server:" & vbCrLf & vbCrLf & _
                          autoProxyTxtBox.Text & vbCrLf & vbCrLf & _
                          "Error Code : " & ex.Message & " , Auto proxy script could not be downloaded", MsgBoxStyle.Information, "ElvaRia Library")
                    Case Else
                        MsgBox("A proxy response could not be obtained from the following proxy server:" & vbCrLf & vbCrLf & _
                           autoProxyTxtBox.Text & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Information, "ElvaRia Library")
                End Select


            ElseIf TypeOf ex Is System.Net.WebException Then
                ' A failure that carries an HTTP response is sorted by status: 407 gets the
                ' authentication message, and any other status is shown by its enum name. Both
                ' casts require the response to be an HttpWebResponse.
                Dim wex As System.Net.WebException = CType(ex, System.Net.WebException)
                If Not wex.Response Is Nothing Then
                    Select Case CType(wex.Response, System.Net.HttpWebResponse).StatusCode
                        Case Net.HttpStatusCode.ProxyAuthenticationRequired
                            MsgBox("The specified proxy server requires authentication" & vbCrLf & vbCrLf & _
                               proxyAddressTextBox.Text & ":" & proxyPortTextBox.Text & vbCrLf & vbCrLf & ex.Message, _
                                MsgBoxStyle.Information, "ElvaRia Library")
                        Case Else
                            MsgBox("A proxy response could not be obtained from the following proxy server:" & vbCrLf & vbCrLf & _
                                proxyAddressTextBox.Text & ":" & proxyPortTextBox.Text & vbCrLf & vbCrLf & _
                                CType(wex.Response, System.Net.HttpWebResponse).StatusCode.ToString, _
                                MsgBoxStyle.Information, "ElvaRia Library")
                    End Select
                Else
                    MsgBox("A proxy response could not be obtained from the following proxy server:" & vbCrLf & vbCrLf & _
                       proxyAddressTextBox.Text & ":" & proxyPortTextBox.Text & vbCrLf & vbCrLf & ex.Message, _
                          MsgBoxStyle.Information, "ElvaRia Library")
                End If
            Else
                Me.Cursor = Cursors.Default
                MsgBox("A proxy response could not be obtained from the following proxy server:" & vbCrLf & vbCrLf & _
                   proxyAddressTextBox.Text & ":" & proxyPortTextBox.Text & vbCrLf & vbCrLf & ex.Message, _
                   MsgBoxStyle.Information, "ElvaRia Library")
            End If

        Finally
            ' Abort and Close run whether the test passed or failed, so neither the request nor
            ' the response is left open.
            If Not IsNothing(wRequest) Then
                wRequest.Abort()
            End If
            If Not IsNothing(wResponse) Then
                wResponse.Close()
                wResponse = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Any edit to the manual proxy or credential boxes marks the settings as having unsaved
    ''' changes.
    ''' </summary>
    Private Sub proxyTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles proxyAddressTextBox.TextChanged, proxyPortTextBox.TextChanged, proxyUserNameTextBox.TextChanged, proxyPasswordTextBox.TextChanged

        btnApply.Enabled = True
    End Sub

    Private Sub automaticScriptConfigurationRadioBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles automaticScriptConfigurationRadioBtn.CheckedChanged
        ' Acts only when the button becomes selected; when manual mode is selected instead, the
        ' manual radio button's handler re-enables the address and port.
        If automaticScriptConfigurationRadioBtn.Checked Then
            proxyAddressTextBox.Enabled = False
            proxyPortTextBox.Enabled = False
            autoProxyTxtBox.Enabled = True
        End If
        btnApply.Enabled = True
    End Sub

    Private Sub autoProxyTxtBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles autoProxyTxtBox.TextChanged
        btnApply.Enabled = True
    End Sub


    Private Sub proxyAuthenticationCheckBox_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles proxyAuthenticationCheckBox.CheckedChanged
        ' Credential boxes follow the checkbox, whatever the proxy or mode state is.
        If proxyAuthenticationCheckBox.Checked Then
            proxyUserNameTextBox.Enabled = True
            proxyPasswordTextBox.Enabled = True
        Else
            proxyUserNameTextBox.Enabled = False
            proxyPasswordTextBox.Enabled = False
        End If

        btnApply.Enabled = True
    End Sub

    Private Sub manualProxySettingsRadioBtn_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles manualProxySettingsRadioBtn.CheckedChanged
        ' Mirror of the automatic handler: only selection changes the enabled state, while any
        ' toggle marks the settings as unsaved.
        If manualProxySettingsRadioBtn.Checked Then
            proxyAddressTextBox.Enabled = True
            proxyPortTextBox.Enabled = True
            autoProxyTxtBox.Enabled = False
        End If
        btnApply.Enabled = True
    End Sub

End Class
End Namespace
