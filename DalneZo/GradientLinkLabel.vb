Imports System.Drawing.Drawing2D

''' <summary>
''' A link label painted over the same vertical gradient as a default GradientLabel, so it can
''' sit on a gradient header bar (the podcast channel manager's Refresh link).
''' </summary>
Public Class GradientLinkLabel
    Inherits LinkLabel

    Private ReadOnly _beginColor As Color = Color.DodgerBlue
    Private ReadOnly _endColor As Color = Color.DarkBlue

    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.SupportsTransparentBackColor, True)
    End Sub

    Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
        MyBase.OnPaintBackground(e)
        If Width <= 0 OrElse Height <= 0 Then Return
        Using brush As New LinearGradientBrush(New Rectangle(0, 0, Width, Height), _beginColor, _endColor, LinearGradientMode.Vertical)
            e.Graphics.FillRectangle(brush, 0, 0, Width, Height)
        End Using
    End Sub

End Class

