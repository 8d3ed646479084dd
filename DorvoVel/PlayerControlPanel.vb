' Defines a Windows Forms user control that subscribes to the size-change and paint events of its
' player panel.
Imports ElvaRia.CvControls
Public Class PlayerControlPanel : Inherits System.Windows.Forms.UserControl

  Private Sub pnlPlayer_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pnlPlayer.SizeChanged

  End Sub

  Private Sub pnlPlayer_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pnlPlayer.Paint

  End Sub

End Class
