''' <summary>
''' Dialog explaining move versus merge into the destination library folder on load; DisableMerge
''' lets callers switch off the merge option when it does not apply.
''' </summary>
Public Class frmCustomDialogWindow

    Private Sub frmCustomDialogWindow_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        lblInfo.Text = String.Format("Move operation allows same folder to be created in the destination library folder.{0}Merge operation just imports the videos to the destination library folder without creating any new folder.", Environment.NewLine)
    End Sub

    Public Sub DisableMerge()
        Me.btnMerge.Enabled = False
    End Sub

End Class
