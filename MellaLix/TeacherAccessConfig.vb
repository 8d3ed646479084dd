Public Class TeacherAccessConfig

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub TeacherAccessConfig_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Read in the existing value from the registry
        Dim regKey As Microsoft.Win32.RegistryKey
        regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library")

        'Obtain the existing value from the Registry and insert into textboxes on submission form
        Try
            userRole.Text = CStr(regKey.GetValue("StaffGroupFolder"))
        Catch ex As Exception
            MsgBox("There was an error whilst obtaining the existing ElvaRia staff user role from the registry. Error: -1710", MsgBoxStyle.Exclamation, "ElvaRia")
        End Try

        Try
            staffPasswordInput.Text = CStr(regKey.GetValue("StaffPassword"))
        Catch ex As Exception
            MsgBox("There was an error whilst obtaining the existing ElvaRia staff user role from the registry. Error: -1710", MsgBoxStyle.Exclamation, "ElvaRia")
        End Try

        applyButton.Enabled = False
        If regKey IsNot Nothing Then regKey.Close()

    End Sub

    Private Sub submitCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        'Route cancel back to main window
        Me.Close()
    End Sub

    Private Sub okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles okButton.Click
        'Save the new string value to the registry
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library", True)

            If CheckUserRole(userRole.Text.TrimEnd(" ")) = True Then
                regKey.SetValue("StaffGroupFolder", userRole.Text.TrimEnd(" "))
            End If

            regKey.SetValue("StaffPassword", staffPasswordInput.Text.Trim(" "))
            regKey.Close()
        Catch ex As Exception
            MsgBox("There was an error whilst saving the ElvaRia staff user role to the registry - Error: -1720" & vbCr & vbCr & "Please restart ElvaRia Publisher Service." & vbCr & vbCr & "For more information please visit http://vendor.example/support/", MsgBoxStyle.Exclamation, "ElvaRia")
        End Try

        If userRole.Text.TrimEnd(" ") = "Everyone" And staffPasswordInput.Text.Trim(" ") <> "" Then
            MsgBox("The current Active Directory user role for authenticating staff is currently set as 'Everyone'." & vbCrLf & vbCrLf & "All ElvaRia Player users connected to ElvaRia will be automatically granted access to the ElvaRia staff tools.", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
        End If

        'Close the dialog window
        Me.Close()
    End Sub

    Private Sub cancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cancelButton.Click
        'Route cancel back to main window
        Me.Close()
    End Sub

    Private Sub userRole_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles userRole.TextChanged
        applyButton.Enabled = True
    End Sub

    Private Sub staffPasswordInput_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles staffPasswordInput.TextChanged
        applyButton.Enabled = True
    End Sub

    Private Sub applyButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles applyButton.Click
        'Save the new string value to the registry
        Try
            Dim regKey As Microsoft.Win32.RegistryKey
            regKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library", True)

            If CheckUserRole(userRole.Text.TrimEnd(" ")) = True Then
                regKey.SetValue("StaffGroupFolder", userRole.Text.TrimEnd(" "))
            End If

            regKey.SetValue("StaffPassword", staffPasswordInput.Text.Trim(" "))

            regKey.Close()
        Catch ex As Exception
            MsgBox("There was an error whilst saving the ElvaRia staff user role to the registry - Error: -1720" & vbCr & vbCr & "Please restart ElvaRia Publisher Service." & vbCr & vbCr & "For more information please visit http://vendor.example/support/", MsgBoxStyle.Exclamation, "ElvaRia")
        End Try

        applyButton.Enabled = False

    End Sub

    Private Function CheckUserRole(ByVal userRole As String) As Boolean
        'Check to see if the role is valid
        Try
            AppDomain.CurrentDomain.SetPrincipalPolicy(System.Security.Principal.PrincipalPolicy.WindowsPrincipal)

            Dim p As System.Security.Principal.IPrincipal = System.Threading.Thread.CurrentPrincipal
            p.IsInRole(userRole)
            Return True
        Catch ex As Exception
            If MsgBox("The user role entered is invalid." & vbCrLf & vbCrLf & "Do you wish to keep this value?", MsgBoxStyle.YesNo, "ElvaRia") = MsgBoxResult.Yes Then
                Return True
            Else
                Return False
            End If
        End Try
    End Function
End Class
