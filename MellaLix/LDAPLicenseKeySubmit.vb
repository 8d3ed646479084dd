' Collects a licence key typed across five text boxes, checks it against the school name stored in
' the local-machine registry, and on success writes the key back under the same registry key. On
' load the school name box is filled from the registry. Each of the first four boxes moves focus
' on once it holds four characters, and the fifth moves focus to the activate button. Activate
' joins the boxes, removes hyphens and outer spaces, and passes the result with the trimmed school
' name to LDAPLicenseKeyCheck.isValid. Only a true result reaches unlockLDAP, which stores the
' key, sets LibraryMain.supportLDAP and closes the form.
Imports Microsoft.Win32

Public Class LDAPLicenseKeySubmit
    Inherits System.Windows.Forms.Form

    Private Sub CancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelButton.Click
        Me.Close()
    End Sub

    Private Function unlockLDAP(ByVal lk As String)
        Try
            'now unlock this app
            Dim regKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library", True)
            ' The key is stored in the same hyphen-free, trimmed form that was validated, so a
            ' typed "ABCD-EFGH" is saved as "ABCDEFGH".
            regKey.SetValue("LDAP Licence", lk.Replace("-", "").Trim())
            LibraryMain.supportLDAP = True
            MsgBox("ElvaRia Access Manager has been successfully activated." & ControlChars.NewLine & ControlChars.NewLine & "Please now restart ElvaRia Publisher Service to allow the ElvaRia Access Manager to initialise.", MsgBoxStyle.Information, Me.Text)
            ' This write is reached only if the earlier write and the message box complete without
            ' an exception.
            regKey.SetValue("LDAPEnabled", "0")
        Catch ex As Exception
            MsgBox("An error has occurred whilst writing your registration details to the system registry. Error: -1003" & ControlChars.Cr & ControlChars.Cr & "Please restart ElvaRia Publisher and try again.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
        End Try
        ' The form closes after both the success path and the error message.
        Me.Close()
    End Function

    Private Sub ActivateButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles activateButton.Click

        Dim licenseKey As String = licenseKey1TextBox.Text + licenseKey2TextBox.Text + licenseKey3TextBox.Text + _
            licenseKey4TextBox.Text + licenseKey5TextBox.Text

        ' The joined string is empty only when all five boxes are empty, so a partly filled key
        ' goes on to validation.
        If licenseKey = "" Then
            MsgBox("Please enter the ElvaRia Access Manager licence key and try again." + ControlChars.NewLine + ControlChars.NewLine + "Please contact ElvaRia Support if you require assistance.", MsgBoxStyle.Information, Me.Text)
        Else
            Dim validate As New LDAPLicenseKeyCheck
            ' retrieve saved school name
            Dim fromReg As String = ""
            ' GetValue returns the supplied default of "" when the School Name value is absent, so
            ' Trim below has a string to work on.
            fromReg = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library", False).GetValue("School Name", "")

            Dim valid As Boolean = validate.isValid(licenseKey.ToString().Replace("-", "").Trim(), fromReg.Trim())

            If valid Then
                unlockLDAP(licenseKey)
            Else
                MsgBox("The ElvaRia Access Manager licence key which you have entered is invalid." + ControlChars.NewLine + ControlChars.NewLine + "Please contact ElvaRia if you require assistance.", MsgBoxStyle.Information, Me.Text)
            End If

        End If

    End Sub

    Private Sub LicenseKeySubmit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'get school name from registry
        Dim schoolName As String = ""
        schoolName = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library", False).GetValue("School Name", "")
        Try
            schoolNameTextBox.Text = schoolName
        Catch
            Me.Close()
        End Try
        ' Making the header image the parent draws these labels as its children, on top of the
        ' image.
        Me.schoolNameLabel.Parent = Me.elvaRiaImageHeader
        Me.licenseKeyLabel.Parent = Me.elvaRiaImageHeader
        Me.Label1.Parent = Me.elvaRiaImageHeader
        Me.Label2.Parent = Me.elvaRiaImageHeader
        Me.Label3.Parent = Me.elvaRiaImageHeader
        Me.Label4.Parent = Me.elvaRiaImageHeader
    End Sub

    Private Sub licenseKey1TextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles licenseKey1TextBox.TextChanged
        ' A length of exactly four triggers the move, so pasting longer text does not advance.
        ' ProcessTabKey follows the form's tab order, which must place the next key box after this
        ' one.
        If Me.licenseKey1TextBox.Text.Length = 4 Then
            Me.ProcessTabKey(True)
            ' Selecting the next box's existing text lets new typing replace it instead of
            ' appending.
            Me.licenseKey2TextBox.SelectAll()
        End If
    End Sub

    Private Sub licenseKey2TextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles licenseKey2TextBox.TextChanged
        If Me.licenseKey2TextBox.Text.Length = 4 Then
            Me.ProcessTabKey(True)
            Me.licenseKey3TextBox.SelectAll()
        End If
    End Sub

    Private Sub licenseKey3TextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles licenseKey3TextBox.TextChanged
        If Me.licenseKey3TextBox.Text.Length = 4 Then
            Me.ProcessTabKey(True)
            Me.licenseKey4TextBox.SelectAll()
        End If
    End Sub

    Private Sub licenseKey4TextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles licenseKey4TextBox.TextChanged
        If Me.licenseKey4TextBox.Text.Length = 4 Then
            Me.ProcessTabKey(True)
            Me.licenseKey5TextBox.SelectAll()
        End If
    End Sub

    Private Sub licenseKey5TextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles licenseKey5TextBox.TextChanged
        If Me.licenseKey5TextBox.Text.Length = 4 Then
            ' The last box has no following key box, so focus goes to the activate button, ready
            ' for Enter or a click.
            Me.activateButton.Select()
        End If
    End Sub
End Class
