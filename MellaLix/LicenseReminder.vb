' A Windows Forms dialog that, on load, asks a LicenseKeyCheck for a registration result code and
' sets its message and buttons to match. For some codes it also calls StopServer on the
' LibraryMain it was given. The user then either dismisses it or starts an activation wizard
' executable found beside the running application. The dialog waits for that wizard to exit before
' closing. Both constructors must supply the LibraryMain, because several codes call StopServer on
' it during Load.
Imports ElvaRia.Components.OS
Imports ElvaRia.Components.Configuration

Friend Class LicenseReminder
    Inherits System.Windows.Forms.Form

    Dim main As LibraryMain
    Dim type As Integer
    Private licenseKey As String = ""
    Private schoolName As String = ""
    ''' <summary>
    ''' Combined with the directory of the running executable in RunActivationWizard, so the wizard
    ''' must be deployed next to this application.
    ''' </summary>
    Const LICENSE_ACTIVATION_EXECUTABLE_FILE_NAME As String = "ElvaRia.Library.InitializeWizard.exe"

    Public Sub New(ByVal main As LibraryMain, ByVal licenseKey As String, ByVal schoolName As String)
        Me.main = main
        Me.type = type
        Me.licenseKey = licenseKey
        Me.schoolName = schoolName

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Leaves licenseKey and schoolName at their empty-string defaults.
    ''' </summary>
    Public Sub New(ByVal main As LibraryMain)

        Me.main = main
        Me.type = type
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' The code from GetRegistrationResult picks the layout, and GetRegistrationMessage turns the
    ''' same code into the label text. Codes other than 1 to 7 leave the designer layout unchanged.
    ''' </summary>
    Private Sub LicenseReminder_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim licenseKeyCheck As LicenseKeyCheck = New LicenseKeyCheck
        Dim result As Integer

        Try
            result = licenseKeyCheck.GetRegistrationResult
            Select Case result
                ' Close does not leave this handler, so the reparenting after the Try block still
                ' runs for this code.
                Case 4
                    Me.Close()

                ' Only OK is offered, and it becomes the AcceptButton so Enter dismisses the
                ' dialog.
                Case 1
                    Me.lblMessage.Text = licenseKeyCheck.GetRegistrationMessage(result)
                    Me.btnOK.Visible = True
                    Me.btnActivateLater.Visible = False
                    Me.btnActivateNow.Visible = False
                    Me.AcceptButton = Me.btnOK
                    main.StopServer()

                Case 2
                    Me.lblMessage.Text = licenseKeyCheck.GetRegistrationMessage(result)
                    Me.btnActivateLater.Visible = False
                    Me.btnActivateNow.Visible = True
                    ' Activate Now moves to the OK button's position, since no Activate Later is
                    ' shown beside it.
                    Me.btnActivateNow.Location = Me.btnOK.Location
                    main.StopServer()

                ' Codes 3 and 7 offer both choices like 5 and 6, but they do not stop the server.
                Case 3
                    Me.lblMessage.Text = licenseKeyCheck.GetRegistrationMessage(result)
                    Me.btnActivateNow.Visible = True
                    Me.btnActivateLater.Visible = True

                Case 5
                    Me.lblMessage.Text = licenseKeyCheck.GetRegistrationMessage(result)
                    Me.btnActivateNow.Visible = True
                    Me.btnActivateLater.Visible = True
                    main.StopServer()

                Case 6
                    Me.Text = "Activate ElvaRia"
                    Me.lblMessage.Text = licenseKeyCheck.GetRegistrationMessage(result)
                    Me.btnActivateNow.Visible = True
                    Me.btnActivateLater.Visible = True
                    main.StopServer()

                Case 7
                    Me.Text = "Activate ElvaRia"
                    Me.lblMessage.Text = licenseKeyCheck.GetRegistrationMessage(result)
                    Me.btnActivateNow.Visible = True
                    Me.btnActivateLater.Visible = True

            End Select
        Catch ex As Exception
            ' Any exception from the check shows this message and closes the form without a layout
            ' being chosen.
            MsgBox("ElvaRia Publisher has encountered an error whilst checking your registration details. Error: -1605" & ControlChars.Cr & ControlChars.Cr & "Please restart ElvaRia Publisher and try again", MsgBoxStyle.Exclamation, "ElvaRia Publisher")
            Close()
        End Try

        'Overwrite ElvaRia image
        lblMessage.Parent = elvaRiaHeaderImage
        ' With the header image control as their parent, the label and buttons draw on top of it.
        ' This runs for every outcome, including the exception path.
        btnOK.Parent = elvaRiaHeaderImage
        btnActivateNow.Parent = elvaRiaHeaderImage
        btnActivateLater.Parent = elvaRiaHeaderImage
    End Sub

    Private Sub btnActivateNow_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActivateNow.Click

        ' Start license activation wizard
        RunActivationWizard()

        ' Close the form
        Close()
    End Sub

    Private Sub btnActivateLater_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnActivateLater.Click

        ' Close the form
        Close()
    End Sub

    ''' <summary>
    ''' Builds the wizard path, shows an error and returns if the path is empty or the file is
    ''' absent, and otherwise runs the wizard with the activate argument.
    ''' </summary>
    Private Sub RunActivationWizard()

        Dim activationWizardFileName As String = Nothing
        Dim moduleName As String = Nothing

        ' Determine module name
        If LibraryMain.isLocalManager Then
            moduleName = "ElvaRia Publisher"
        Else
            moduleName = "ElvaRia Publisher"
        End If

        ' Get path to the activation wizard
        activationWizardFileName = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), LICENSE_ACTIVATION_EXECUTABLE_FILE_NAME)

        ' Check if file has been found
        If String.IsNullOrEmpty(activationWizardFileName) Then
            MessageBox.Show(String.Format("{0} Server was not able to start license activation process.{1}{1}License activation program is missing.", _
                                             moduleName, vbCrLf), moduleName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' Check if file exists
        If Not System.IO.File.Exists(activationWizardFileName) Then
            MessageBox.Show(String.Format("{0} Server was not able to start license activation process.{1}{1}License activation program is missing.{1}{1}File: {2}", _
                                             moduleName, vbCrLf, activationWizardFileName), moduleName, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If

        ' Start license activation process
        Dim processStartInfo As ProcessStartInfo = New ProcessStartInfo With {.FileName = activationWizardFileName, .Arguments = "/w:activate"}
        ' WaitForExit blocks the UI thread until the wizard ends, so btnActivateNow_Click closes
        ' this form only after activation finishes.
        Process.Start(processStartInfo).WaitForExit()
    End Sub

End Class
