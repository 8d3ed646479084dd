' Collects a school name and licence key, checks them with LicenseKeyCheck, and on success stores
' them under the ElvaRia Library key in HKEY_LOCAL_MACHINE so the licence is checked again. The
' activate click validates the trimmed, hyphen-free values and only then calls unlockSoftware.
' That method writes the registry, flags LibraryMain for revalidation and renews subscriptions; on
' the local manager it also offers to stop and start the ElvaRia Library Server service through
' ServiceHelper. The Obsolete attributes pass True as the error flag, so any reference to this
' form or these members from non-obsolete code fails to compile.
Imports Microsoft.Win32
Imports System.ServiceProcess
Imports ElvaRia.Components.MediaEditor

<Obsolete("Use activation wizard instead.", True)> _
Partial Friend Class LicenseKeySubmit

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub CancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cancelButton.Click
        Me.Close()
    End Sub

    ' Take the school name and licensekey provided and write it into the SystemRegistry Database
    ' Delete the AssemblyID registry key. This will cause the software to be revalidated and unlocked
    ' ElvaRia Publisher will then attempt to restart the ElvaRia Publisher Service. If it cannot do so then a 
    ' message will prompt the user to do this manually and then restart Publisher.

    <Obsolete("Use activation wizard instead.", True)> _
    Private Function unlockSoftware()

        ' Declared outside the try blocks so the stop and start steps share one controller; it
        ' stays Nothing if construction fails.
        Dim CVService As ServiceController
        Try
            Dim keySoftware As RegistryKey

            keySoftware = Registry.LocalMachine.OpenSubKey("Software\\ElvaRia\\ElvaRia Library", True)

            keySoftware.SetValue("School Name", Me.schoolNameTextBox.Text.Trim())
            ' Hyphens are removed before storing, matching the value passed to validation, so
            ' "AB12-CD34 " is stored as "AB12CD34".
            keySoftware.SetValue("License Key", Me.licenseKeyTextBox.Text.Replace("-", "").Trim())

            ' Passing False means no exception is raised when AssemblyID_A is already absent.
            keySoftware.DeleteValue("AssemblyID_A", False)

            'Tell Publisher to revalidate licensed content 
            LibraryMain.ReValidateLicensedVideos = True

            ' Built from LibraryMain's shared state; when Renew returns False no message is shown
            ' and the form simply closes below.
            Dim subscriptions As New Subscriptions(LibraryMain.isLocalManager, LibraryMain.LibraryDatabasePath, LibraryMain.availableVideos)

            If (subscriptions.Renew()) Then
                ' Only the local manager is offered an automatic restart; other machines are told
                ' to restart the service themselves.
                If LibraryMain.isLocalManager Then
                    Dim message = "Your ElvaRia licence key has been successfully activated." & vbCrLf & vbCrLf
                    message &= "You must restart your ElvaRia Publisher Service to complete the activation process." & vbCrLf & vbCrLf
                    message &= "Press OK to restart now, or Cancel to do it manually."

                    Dim clickedOK As MsgBoxResult = MsgBox(message, MsgBoxStyle.OkCancel, Me.Text)
                    If (clickedOK = MsgBoxResult.Ok) Then

                        Dim servicename As String = "ElvaRia Library Server"
                        Try
                            ' Tried on its own, so a failure here leaves CVService as Nothing;
                            ' reading Status in the next block then throws, and its catch shows
                            ' the manual restart message.
                            CVService = New ServiceController(servicename)
                        Catch ex As Exception
                            'Do Nothing - PopupMessage displayed later :(
                        End Try

                        Try
                            ' Stops only a running service; a service in any other state goes
                            ' straight to the start step.
                            If CVService.Status = ServiceControllerStatus.Running Then
                                Me.Cursor = Cursors.WaitCursor
                                ServiceHelper.StopService(True, servicename)
                            End If
                        Catch ex As Exception
                            MsgBox( _
                                    "Licence Renewal was unable to restart the service, please perform this operation " & vbCrLf & _
                                    "manually from the services console or reboot the computer." & vbCrLf & vbCrLf & ex.Message, _
                                    MsgBoxStyle.Critical, Me.Text)
                        Finally
                            Me.Cursor = Cursors.Default
                        End Try

                        Try

                            ' A service that is still starting is left alone; any other state,
                            ' including one left after a failed stop, leads to a start attempt.
                            If CVService.Status = ServiceControllerStatus.StartPending Then
                                MsgBox("The service is currently still starting", MsgBoxStyle.Information, Me.Text)
                            Else
                                Me.Cursor = Cursors.WaitCursor
                                ServiceHelper.StartService(True, servicename)
                                Me.Cursor = Cursors.Default
                                MsgBox("ElvaRia Publisher Service was restarted successfully", MsgBoxStyle.Information, Me.Text)
                            End If

                        Catch ex As Exception
                            MsgBox("Licence Renewal  was unable to re-start ElvaRia Publisher Service " & vbCrLf & vbCrLf & ex.Message & ex.StackTrace, MsgBoxStyle.Critical, Me.Text)
                        Finally
                            Me.Cursor = Cursors.Default
                        End Try
                    End If
                Else
                    MsgBox("ElvaRia licence key has been successfully activated " + vbCrLf + vbCrLf + "You must restart ElvaRia Publisher Service to complete the activation process.", MsgBoxStyle.Information, Me.Text)

                End If
            End If
        Catch ex As Exception
            ' Catches anything the inner blocks do not, such as a missing ElvaRia Library key that
            ' leaves keySoftware as Nothing so SetValue fails, and reports it with code -1003.
            MsgBox("An error has occurred whilst writing your registration details to the system registry. Error: -1003" + Chr(13) + Chr(13) + "Please restart ElvaRia Publisher and try again.", MsgBoxStyle.Exclamation, Me.Text)
        End Try

        ' Reached after success, after a False renewal and after an error, so the dialog closes
        ' once activation has been attempted.
        Me.Close()

    End Function


    <Obsolete("Use activation wizard instead.", True)> _
    Private Sub ActivateButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles activateButton.Click
        ' Only completely empty boxes are caught here; whitespace-only input passes and reaches
        ' validation as an empty string after trimming.
        If ((Me.schoolNameTextBox.Text = "") Or (Me.licenseKeyTextBox.Text = "")) Then
            Dim message = "Please enter both the school name and ElvaRia licence key." & vbCrLf & vbCrLf
            message &= "Please contact ElvaRia if you require assistance."

            MsgBox(message, MsgBoxStyle.Information, Me.Text)
        Else
            Dim key As New LicenseKeyCheck
            ' Validates the same trimmed, hyphen-free key and trimmed name that unlockSoftware
            ' later writes to the registry.
            If (key.validateLicenseKeyandSchoolName _
                                (Me.licenseKeyTextBox.Text.ToString.Replace("-", "").Trim(), _
                                 Me.schoolNameTextBox.Text.ToString.Trim())) Then
                unlockSoftware()
            Else : MsgBox( _
                    "The School Licence Name and Licence Key which you have entered are invalid." & vbCrLf & vbCrLf & _
                    "Please ensure that the Licence Name (case sensitive) and Licence Key have been entered correctly.", _
                    MsgBoxStyle.Information, Me.Text)
            End If
            key = Nothing
        End If
    End Sub

    Private Sub LicenseKeySubmit_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put controls on background header picturebox to remove the transparent white box
        Dim key As New LicenseKeyCheck
        ' Each control moves into the header picture box's Controls, so it is drawn over the image
        ' and positioned relative to it.
        schoolNameLabel.Parent = Me.elvaRiaImageHeader
        schoolNameTextBox.Parent = Me.elvaRiaImageHeader

        licenseKeyLabel.Parent = Me.elvaRiaImageHeader
        licenseKeyTextBox.Parent = Me.elvaRiaImageHeader

        activateButton.Parent = Me.elvaRiaImageHeader
        cancelButton.Parent = Me.elvaRiaImageHeader

    End Sub

    Private Sub elvaRiaImageHeader_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles elvaRiaImageHeader.Click

    End Sub

End Class
