Imports ElvaRia.Upload.Components.Controller.WindowsService
Imports ElvaRia.CvControls.UAC
Imports System.ServiceProcess

Friend Class ServiceLoginSettingPanel

    Public Event PasswordEntered()
    ''' <summary>
    ''' The saved password is never shown: this placeholder goes in the password box when a saved
    ''' account is loaded. Reading it back means the user has not retyped the password.
    ''' </summary>
    Const EMPTY_PASSWORD As String = "{629CBAF6-4852-4FAD-A777-133600F18341}"
    Const EMPTY_PASSWORD_CONFIRM As String = "{8EB5958E-0AFA-4A71-B647-7AD4232D4AAF}"
    Dim targetServiceName As String

    'Current defined account credential
    Dim definedCredential As ServiceStartCredential

    'Local System account credential
    Dim localSystemCredential As ServiceStartCredential

#Region " Control Events "

    Public Sub New()
        ' This call is required by the Windows Form Designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub rdoDefinedAccount_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdoDefinedAccount.CheckedChanged

        ' The credential boxes can be edited only while "This account" is chosen.
        Me.pnlCrendetials.Enabled = Me.rdoDefinedAccount.Checked

    End Sub

    'Account Name updated
    Private Sub txtAccountName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAccountName.TextChanged
        UpdateApplyDefinedCredentialButton()
    End Sub

    'Password updated
    Private Sub txtPassword_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtPassword.TextChanged
        UpdateApplyDefinedCredentialButton()
    End Sub

    'Confirm password updated
    Private Sub txtPasswordConfirm_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        UpdateApplyDefinedCredentialButton()

    End Sub

    Private Sub btnApplyDefinedAccount_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApplyDefinedAccount.Click
        Me.SaveAsDefinedAccount()
        UpdateApplyDefinedCredentialButton()

    End Sub

    ''' <summary>
    ''' Apply is enabled only when the boxes differ from the credential last loaded or saved. When
    ''' nothing was loaded, any non-empty account name counts as a change.
    ''' </summary>
    Private Sub UpdateApplyDefinedCredentialButton()
        Const METHOD_NAME As String = "UpdateApplyDefinedCredentialButton()"
        Dim isAnyChange As Boolean = False
        Dim accountName As String = txtAccountName.Text
        Dim password As String = txtPassword.Text

        ' With the account name unchanged, the password placeholder always counts as no change,
        ' whether or not a password was stored.
        If Not definedCredential Is Nothing Then
            'change account name
            If accountName <> definedCredential.UserName Then
                isAnyChange = True

                'change password
            Else
                If Not definedCredential.Password Is Nothing Then

                    'If user has saved a password previously, but don't want to change the password then leave the password field as it is
                    If password = EMPTY_PASSWORD Then
                        isAnyChange = False

                        'password changed
                    ElseIf definedCredential.Password <> password Then
                        isAnyChange = True
                    End If
                    'user has not set any password previously, but now want to set a password
                Else
                    'this is to check if user does not fill in password again
                    If password = EMPTY_PASSWORD Then
                        isAnyChange = False
                    Else
                        isAnyChange = True
                    End If

                End If


            End If

                'not defined/saved before but now want to save
        ElseIf Not String.IsNullOrEmpty(accountName) Then
            isAnyChange = True

        End If

        Me.btnApplyDefinedAccount.Enabled = isAnyChange
        Me.btnApplyDefinedAccount.Refresh()

    End Sub

#End Region

#Region " Function "

    ''' <summary>
    ''' Call this once. The designer title holds a {0} that the first call fills in, so later calls
    ''' keep the first service name.
    ''' </summary>
    Public Sub LoadServiceLoginDetails(ByVal serviceName As String)

        targetServiceName = serviceName
        gbServiceCredential.Text = String.Format(gbServiceCredential.Text, targetServiceName)

        LoadCredential()

    End Sub

    ''' <summary>
    ''' The Local System path is taken only when that option is both enabled and checked. The
    ''' designer leaves it disabled, so otherwise the typed account is saved.
    ''' </summary>
    Public Function SaveServiceLoginDetails() As Boolean
        'logon as [local system] is selected
        If Me.rdoLocalSystemAccount.Enabled AndAlso Me.rdoLocalSystemAccount.Checked Then
            Return SaveAsLocalSystemAccount()

            'logon as [this account] is selected
        Else
            Return SaveAsDefinedAccount()

        End If

    End Function

    Private Function SaveAsLocalSystemAccount() As Boolean
        Const METHOD_NAME As String = "SaveAsLocalSystemAccount()"

        'cannot find the original establish credential
        If definedCredential Is Nothing Then
            ' definedCredential stays Nothing when the service was loaded as Local System and no
            ' account has been saved since. In that case this returns False without saving.
            Return False
        End If

        'the service account is already configued as local system
        If definedCredential.UserName = ServiceStartCredential.LocalSystem.UserName AndAlso definedCredential.Password = ServiceStartCredential.LocalSystem.Password Then
            Return False
        End If

        'save the service login/account in windows service
        Return SaveCredential(ServiceStartCredential.LocalSystem)

    End Function

    Private Function SaveAsDefinedAccount() As Boolean
        Const METHOD_NAME As String = "SaveAsDefinedAccount()"
        Dim accountName As String = txtAccountName.Text
        Dim password As String = txtPassword.Text

        ' The placeholder means the password was not retyped, so no save is attempted and the user
        ' is asked to enter one.
        If password <> EMPTY_PASSWORD Then

            ' Get username from textbox
            If String.IsNullOrEmpty(accountName) Then
                MessageBox.Show(Me, "No username is found. Please ensure a username is entered.", targetServiceName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else

                ' If no changes made
                If Not definedCredential Is Nothing AndAlso definedCredential.UserName = accountName AndAlso _
                    definedCredential.Password = password Then

                    Return False
                End If

                ' Create ServiceStartCredential if neccessary
                Dim credential As New ServiceStartCredential
                credential.UserName = accountName
                credential.Password = password

                ' Save
                If SaveCredential(credential) Then
                    ' This is kept only after a successful save, so the Apply check compares
                    ' against what the service now holds.
                    definedCredential = credential
                    Return True
                End If
            End If

        Else
            MsgBox("Please enter a valid password.", MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
        End If

        Return False

    End Function

    Public Function SaveLocalSystemCredential() As Boolean

        Return SaveCredential(ServiceStartCredential.LocalSystem)

    End Function

    'this function is exception handled at the higher level
    Private Function SaveCredential(ByVal credential As ServiceStartCredential) As Boolean
        Const METHOD_NAME As String = "SaveCredential()"

        Dim manager As New WindowsServiceManager(targetServiceName)

        Try
            ' Admins write the credential directly. Other users go through the elevation path,
            ' which is given this executable's path. True only when the credential was applied.
            If CvUACManagement.IsUserAnAdmin Then
                manager.SetCredential(credential)
                Return True
            Else
                Return manager.SetCredentialInUAC(credential, Application.ExecutablePath)
            End If
        Catch ex As WindowsServiceException
            Dim errorMessage As String = Nothing

            ' Code 2 gets a fixed run-as-administrator message. Any other code shows the service's
            ' own message along with the code.
            If ex.ErrorCode = 2 Then
                errorMessage = "Could not apply the authentication credentials to the service. Please run ElvaRia Library Server as Administrator and try again."
            End If

            If Not String.IsNullOrEmpty(errorMessage) Then
                MessageBox.Show(Me, errorMessage, targetServiceName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Else
                MessageBox.Show(Me, String.Format("Could not apply the authentication credentials to the service. {0}, error code: {1}", ex.ErrorMessage, ex.ErrorCode), targetServiceName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return False
        Catch ex As Exception

            MessageBox.Show(Me, String.Format("Could not apply the authentication credentials to the service. {0}.", ex.Message), targetServiceName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try

    End Function

    Private Function LoadCredential() As ServiceStartCredential
        Const METHOD_NAME As String = "LoadCredential()"
        Dim manager = New WindowsServiceManager(Me.targetServiceName)
        Dim credential = manager.GetCredential()

        'found credential
        If Not credential Is Nothing Then

            'Local System
            If credential.UserName = ServiceStartCredential.LocalSystem.UserName OrElse _
                String.Format("NT AUTHORITY\{0}", credential.UserName) = ServiceStartCredential.LocalSystem.UserName Then
                rdoLocalSystemAccount.Checked = True

                'keep the local system credential in the memory
                localSystemCredential = credential

                'Defined account
            Else

                'keep the defined account credential in the memory
                definedCredential = credential

                ' definedCredential is set before these boxes. The TextChanged handlers fired here
                ' then compare against it and leave Apply disabled.
                txtAccountName.Text = credential.UserName
                txtPassword.Text = EMPTY_PASSWORD
                rdoDefinedAccount.Checked = True
            End If

            ' Checking Local System raises no event on the defined-account radio when that radio
            ' was already unchecked, so the panel state is set here directly.
            pnlCrendetials.Enabled = rdoDefinedAccount.Checked

        End If

        ' Nothing when the service has no credential; the form is then left as designed.
        Return credential

    End Function

    ''' <summary>
    ''' True only when the loaded credential was Local System, its name is exactly "LocalSystem",
    ''' and that option is still checked.
    ''' </summary>
    Public Function IsServiceLogOnAsLocalSystemAccount() As Boolean
        'not defined yet
        If IsNothing(localSystemCredential) Then
            Return False
            'not local system account
        ElseIf localSystemCredential.UserName <> "LocalSystem" Then
            Return False
            'local system account enable is not enabled
        ElseIf Not Me.rdoLocalSystemAccount.Checked Then
            Return False
        End If

        Return True
    End Function

#End Region

    Private Sub txtPassword_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPassword.KeyPress
        Try
            ' Enter is swallowed so it is not typed into the box, and it raises PasswordEntered.
            ' Exceptions from the handlers are ignored.
            If e.KeyChar = Chr(13) Then
                e.Handled = True
                RaiseEvent PasswordEntered()
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class
