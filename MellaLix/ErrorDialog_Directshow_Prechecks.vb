Imports Microsoft.Win32

Public Class errorDialog_Directshow_Prechecks

    Private Sub ok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ok.Click
        Me.Close()
    End Sub

    Public Sub SetDetails(ByVal Details As String)
    End Sub

    Private Sub chkDoNotDisplayAgain_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkDoNotDisplayAgain.CheckedChanged
        Dim paramName As String = "ShowDvrCheckWarnings"

        Dim paramValue As Integer = 1

        If chkDoNotDisplayAgain.Checked = True Then
            paramValue = 0
        End If

        Try
            Using rkApp As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\ElvaRia\ElvaRia Library", True)
                rkApp.SetValue(paramName, paramValue)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)

        ' Draw the system warning icon.
        e.Graphics.DrawIcon(SystemIcons.Warning, 16, 16)
    End Sub

End Class
