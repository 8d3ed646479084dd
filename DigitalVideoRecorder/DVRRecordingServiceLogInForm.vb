''' <summary>
''' Shows a service log-in settings panel in a dialog and loads the service's log-in details when
''' the form opens. Pressing OK rejects the local system account and keeps the dialog open when
''' saving fails. The panel's PasswordEntered event sends the user through the same OK path. The
''' public members pass calls straight to the panel.
''' </summary>
Public Class DVRRecordingServiceLogInForm

    Public Sub New()
        InitializeComponent()
        ' Routing PasswordEntered to PerformClick means a typed password gets the same account
        ' check and save as a real OK click.
        AddHandler ServiceLoginSettingPanel1.PasswordEntered, AddressOf OnPasswordEntered
    End Sub

    Private Sub DVRRecordingServiceLogInForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'name form
        Me.Text = "ElvaRia DVR Recording Service"

        'load credentials
        ServiceLoginSettingPanel1.LoadServiceLoginDetails("ElvaRia DVR Record Service")

    End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click

        If ServiceLoginSettingPanel1.IsServiceLogOnAsLocalSystemAccount() Then
            MsgBox(String.Format("Please use Local Service account to start the {0}.", "ElvaRia DVR Recording Service"), MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
            ' Resetting DialogResult to None stops the dialog from closing, so the user can pick
            ' another account before saving.
            Me.DialogResult = Windows.Forms.DialogResult.None
            Exit Sub
        End If

        'check service log on information
        If Not ServiceLoginSettingPanel1.SaveServiceLoginDetails Then
            ' When the panel cannot save the details, the dialog stays open for the user to
            ' correct them.
            Me.DialogResult = Windows.Forms.DialogResult.None
        End If

    End Sub

    Public Sub CheckServiceCredential()
        ServiceLoginSettingPanel1.LoadServiceLoginDetails("ElvaRia DVR Record Service")
    End Sub

    Public Function IsServiceLogOnAsLocalSystemAccount() As Boolean
        Return ServiceLoginSettingPanel1.IsServiceLogOnAsLocalSystemAccount()
    End Function

    Private Sub OnPasswordEntered()
        okButton.PerformClick()
    End Sub

    Public Function SaveLocalSystemCredential() As Boolean
        Return ServiceLoginSettingPanel1.SaveLocalSystemCredential()
    End Function
End Class
