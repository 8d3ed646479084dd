''' <summary>
''' Panel that repaints its whole surface on every resize, double-buffered to limit flicker.
''' </summary>
Public Class SuibianPanel
    Inherits Panel

    Public Sub New()
        Me.ResizeRedraw = True
        Me.DoubleBuffered = True


    End Sub


End Class
