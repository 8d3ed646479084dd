''' <summary>
''' Tells the user once (until "Don't show this again" is ticked) that shows imported into the
''' library are converted to Windows Media Video.
''' </summary>
Public Class WMVWarnningDialog
    Private Const REG_KEY As String = "Software\ElvaRia\ElvaRia 24-7 Manager"
    Private Const REG_VALUE As String = "HideWMVWarning"

    Private Sub New()
    End Sub

    Public Shared Sub TryShow()
        Using key = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(REG_KEY)
            If CStr(key.GetValue(REG_VALUE, "0")) = "1" Then Return
            Using dialog As New Form() With {.Text = "ElvaRia 24-7 Manager", .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterScreen,
                                             .MinimizeBox = False, .MaximizeBox = False, .ClientSize = New Size(380, 130)}
                Dim hide As New CheckBox() With {.Text = "Don't show this again", .Location = New Point(12, 95), .AutoSize = True}
                Dim ok As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(290, 92)}
                dialog.Controls.AddRange({New Label() With {.Text = "Shows imported into the ElvaRia Library are converted to Windows Media Video (WMV).", .Location = New Point(12, 12), .Size = New Size(356, 70)}, hide, ok})
                dialog.AcceptButton = ok
                dialog.ShowDialog()
                If hide.Checked Then key.SetValue(REG_VALUE, "1")
            End Using
        End Using
    End Sub
End Class
