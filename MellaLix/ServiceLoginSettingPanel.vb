' Lets the user choose which account a Windows service logs on as: the built-in local system
' account or a named account with a password. LoadServiceLoginDetails must run first. It records
' the service name and reads the current credential into the radio buttons and text boxes.
' Text-box events keep the confirm label colour and the Apply button in step with the fields.
' SaveServiceLoginDetails or the Apply button writes through SaveCredential, which uses an
' elevation path when the user is not an admin. The definedCredential field is shared by all of
' these and is the baseline that edits are compared against.
Imports ElvaRia.Upload.Components.Controller.WindowsService

Friend Class ServiceLoginSettingPanel

  ''' <summary>
  ''' Placeholder texts put into the two password boxes after a named account loads. While both are
  ''' unedited, saving keeps the stored password.
  ''' </summary>
  Private Const EMPTY_PASSWORD As String = "{629CBAF6-4852-4FAD-A777-133600F18341}"
  Private Const EMPTY_PASSWORD_CONFIRM As String = "{8EB5958E-0AFA-4A71-B647-7AD4232D4AAF}"

  ''' <summary>
  ''' Used both to open the service manager and as the caption of every message box.
  ''' </summary>
  Private targetServiceName As String
  ''' <summary>
  ''' Last loaded or successfully saved named-account credential. Nothing means no named account is
  ''' known yet, and saving as local system then does nothing.
  ''' </summary>
  Private definedCredential As ServiceStartCredential

#Region "UI events"

  Private Sub rdoDefinedAccount_CheckedChanged(sender As Object, e As EventArgs) Handles rdoDefinedAccount.CheckedChanged
    pnlCrendetials.Enabled = rdoDefinedAccount.Checked
  End Sub

  Private Sub txtAccountName_TextChanged(sender As Object, e As EventArgs) Handles txtAccountName.TextChanged
    UpdateApplyDefinedCredentialButton()
  End Sub

  Private Sub txtPassword_TextChanged(sender As Object, e As EventArgs) Handles txtPassword.TextChanged
    UpdateConfirmPasswordForeColor()
    UpdateApplyDefinedCredentialButton()
  End Sub

  Private Sub txtPasswordConfirm_TextChanged(sender As Object, e As EventArgs) Handles txtPasswordConfirm.TextChanged
    UpdateConfirmPasswordForeColor()
    UpdateApplyDefinedCredentialButton()
  End Sub

  ''' <summary>
  ''' The Boolean from SaveAsDefinedAccount is not used here. After a successful save
  ''' definedCredential matches the fields, so the button recomputes to disabled.
  ''' </summary>
  Private Sub btnApplyDefinedAccount_Click(sender As Object, e As EventArgs) Handles btnApplyDefinedAccount.Click
    SaveAsDefinedAccount()
    UpdateApplyDefinedCredentialButton()
  End Sub

#End Region

#Region "Enable/Disable UI"

  Private Sub UpdateConfirmPasswordForeColor()
    Dim pw As String = txtPassword.Text
    Dim fpw As String = txtPasswordConfirm.Text
    ' Both untouched placeholders count as a match. If only one box is edited, for example the
    ' password becomes "x" while confirm still holds its placeholder, the texts differ and the
    ' label turns red.
    If (Not (pw = EMPTY_PASSWORD AndAlso fpw = EMPTY_PASSWORD_CONFIRM)) Then
      If (pw <> fpw) Then
        lblPasswordConfirm.ForeColor = Color.Red
      Else
        lblPasswordConfirm.ForeColor = Color.Black
      End If
    Else
      lblPasswordConfirm.ForeColor = Color.Black
    End If
  End Sub

  Private Sub UpdateApplyDefinedCredentialButton()
    Dim result As Boolean = False

    Dim accName As String = txtAccountName.Text
    Dim pw As String = txtPassword.Text
    Dim fpw As String = txtPasswordConfirm.Text

    ' Enables Apply only when the fields differ from definedCredential. Example: loaded "svc" with
    ' Password Nothing, name unchanged, password box still the placeholder: disabled. Typing any
    ' password: enabled. The confirm box is not checked here; a mismatch is reported on save.
    If (definedCredential IsNot Nothing) Then
      If (accName <> definedCredential.UserName) Then
        result = True
      ElseIf (definedCredential.Password IsNot Nothing) Then
        If (pw = EMPTY_PASSWORD) Then
          result = False
        Else
          result = (definedCredential.Password <> pw)
        End If
      Else
        If (pw = EMPTY_PASSWORD) Then
          result = False
        Else
          result = True
        End If
      End If

    Else
      ' With no known credential, any non-empty account name enables Apply.
      If Not (String.IsNullOrEmpty(accName)) Then
        result = True
      End If
    End If

    btnApplyDefinedAccount.Enabled = result
    btnApplyDefinedAccount.Refresh()
  End Sub

#End Region

#Region "Load/Save Service Login Details"

  Public Sub LoadServiceLoginDetails(serviceName As String)
    targetServiceName = serviceName
    ' The group box caption is treated as a format string whose {0} receives the service name.
    gbServiceCredential.Text = String.Format(gbServiceCredential.Text, targetServiceName)

    ' The returned credential is ignored; LoadCredential fills the controls itself.
    LoadCredential()
  End Sub

  Public Sub SaveServiceLoginDetails()
    If rdoLocalSystemAccount.Checked Then
      SaveAsLocalSystemAccount()
    Else
      SaveAsDefinedAccount()
    End If
  End Sub

  Private Sub SaveAsLocalSystemAccount()
    If (definedCredential IsNot Nothing) Then
      ' Writes local system only when the known named account differs from it. definedCredential
      ' is left unchanged afterwards.
      If (definedCredential.UserName <> ServiceStartCredential.LocalSystem.UserName) OrElse _
         (definedCredential.Password <> ServiceStartCredential.LocalSystem.Password) Then
        Call SaveCredential(ServiceStartCredential.LocalSystem)
      End If
    End If
  End Sub

  Private Function SaveAsDefinedAccount() As Boolean
    Dim accName As String = txtAccountName.Text
    Dim pw As String = txtPassword.Text
    Dim fpw As String = txtPasswordConfirm.Text

    ' Both placeholders untouched means the current password is kept. The password of a loaded
    ' account cannot be read back, so a new account name then needs its password typed.
    If (pw = EMPTY_PASSWORD) AndAlso (fpw = EMPTY_PASSWORD_CONFIRM) AndAlso (definedCredential IsNot Nothing) Then
      If (accName <> definedCredential.UserName) AndAlso (definedCredential.Password Is Nothing) Then
        MessageBox.Show(Me, "Please enter a valid password.", targetServiceName, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
      End If
      ' Reusing the stored password keeps pw and fpw equal, so the mismatch check below passes.
      pw = definedCredential.Password
      fpw = pw
    End If

    ' If both placeholders are untouched with no loaded credential, nothing is saved and False is returned.
    If (pw <> EMPTY_PASSWORD) OrElse (fpw <> EMPTY_PASSWORD_CONFIRM) Then
      If (pw <> fpw) Then
        MessageBox.Show(Me, "The password entered is not matched. Please enter same password to confirm.", targetServiceName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
      End If

      If String.IsNullOrEmpty(accName) Then
        MessageBox.Show(Me, "No username is found. Please ensure a username is entered.", targetServiceName, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False
      End If

      ' Skips the write when name and password already equal the known credential. In that case
      ' the result is False even though nothing failed.
      If (definedCredential Is Nothing) OrElse (definedCredential.UserName <> accName) OrElse (definedCredential.Password <> pw) Then
        Dim newCredential As New ServiceStartCredential With {
            .UserName = accName,
            .Password = pw
            }

        If SaveCredential(newCredential) Then
          definedCredential = newCredential
          Return True
        End If
      End If
    End If

    Return False
  End Function

  Private Function SaveCredential(credential As ServiceStartCredential) As Boolean
    Dim winServiceMgr As New WindowsServiceManager(targetServiceName)
    Try
      ' Admins set the credential directly. Other users go through SetCredentialInUAC with this
      ' executable's path, and its Boolean becomes the result.
      If ElvaRia.CvControls.UAC.CvUACManagement.IsUserAnAdmin() Then
        winServiceMgr.SetCredential(credential)
        Return True
      Else
        Return winServiceMgr.SetCredentialInUAC(credential, Application.ExecutablePath)
      End If

    Catch ex As WindowsServiceException
      Dim msg As String = Nothing
      ' Error code 2 gets a run-as-administrator hint. Any other code shows the exception's
      ' message and code.
      If ex.ErrorCode = 2 Then
        msg = "Could not apply the authentication credentials to the service. Please run ElvaRia Publisher as Administrator and try again."
      End If
      If Not (String.IsNullOrEmpty(msg)) Then
        MessageBox.Show(Me, msg, targetServiceName, MessageBoxButtons.OK, MessageBoxIcon.Error)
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
    Dim winServiceMgr As New WindowsServiceManager(targetServiceName)
    Dim cred As ServiceStartCredential = winServiceMgr.GetCredential()

    If (cred IsNot Nothing) Then
      If (cred.UserName = ServiceStartCredential.LocalSystem.UserName) Then
        rdoLocalSystemAccount.Checked = True
      ElseIf (String.Format("NT AUTHORITY\{0}", cred.UserName) = ServiceStartCredential.LocalSystem.UserName) Then
        rdoLocalSystemAccount.Checked = True
      Else
        definedCredential = cred

        txtAccountName.Text = cred.UserName
        ' The real password is not shown. The placeholders mark the boxes as untouched for the
        ' save and Apply logic.
        txtPassword.Text = EMPTY_PASSWORD
        txtPasswordConfirm.Text = EMPTY_PASSWORD_CONFIRM

        rdoDefinedAccount.Checked = True
      End If
      ' Runs only when a credential was read. If GetCredential returns Nothing, no control is
      ' changed.
      pnlCrendetials.Enabled = rdoDefinedAccount.Checked
    End If

    Return cred
  End Function

#End Region

End Class
