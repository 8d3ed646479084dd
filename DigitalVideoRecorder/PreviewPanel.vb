' A user-painted, opaque, double-buffered panel; ChangeStyle later adds AllPaintingInWmPaint, then
' Update paints any invalidated area at once.
Imports System.Windows.Forms

Public Class PreviewPanel

    Public Sub New()
        Me.InitializeComponent()
        Me.SetStyle(ControlStyles.UserPaint Or ControlStyles.Opaque Or ControlStyles.SupportsTransparentBackColor Or ControlStyles.DoubleBuffer, True)
    End Sub

    Public Sub ChangeStyle()
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.Update()
    End Sub

End Class
