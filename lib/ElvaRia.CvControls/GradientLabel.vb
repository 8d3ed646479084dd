Imports System.Drawing.Drawing2D

Namespace ElvaRia.CvControls

    ''' <summary>
    ''' A label painted with a gradient from BeginColor to EndColor (in LinearGradientMode
    ''' direction) behind its text; CornerRadius rounds the corners, 0 keeps them square.
    ''' </summary>
    Public Class GradientLabel
        Inherits Label

        Private _beginColor As Color = Color.DodgerBlue
        Private _endColor As Color = Color.DarkBlue
        Private _cornerRadius As Integer
        Private _mode As LinearGradientMode = LinearGradientMode.Vertical

        Public Sub New()
            SetStyle(ControlStyles.AllPaintingInWmPaint Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.ResizeRedraw Or ControlStyles.UserPaint Or ControlStyles.SupportsTransparentBackColor, True)
            BackColor = Color.Transparent
        End Sub

        Public Property BeginColor As Color
            Get
                Return _beginColor
            End Get
            Set(ByVal value As Color)
                _beginColor = value
                Invalidate()
            End Set
        End Property

        Public Property EndColor As Color
            Get
                Return _endColor
            End Get
            Set(ByVal value As Color)
                _endColor = value
                Invalidate()
            End Set
        End Property

        Public Property CornerRadius As Integer
            Get
                Return _cornerRadius
            End Get
            Set(ByVal value As Integer)
                _cornerRadius = Math.Max(0, value)
                Invalidate()
            End Set
        End Property

        Public Property LinearGradientMode As LinearGradientMode
            Get
                Return _mode
            End Get
            Set(ByVal value As LinearGradientMode)
                _mode = value
                Invalidate()
            End Set
        End Property

        Protected Overrides Sub OnPaintBackground(ByVal e As PaintEventArgs)
            MyBase.OnPaintBackground(e)
            Dim area As New Rectangle(0, 0, Width, Height)
            If area.Width <= 0 OrElse area.Height <= 0 Then Return
            e.Graphics.SmoothingMode = SmoothingMode.AntiAlias
            Dim radius = Math.Min(_cornerRadius, Math.Min(area.Width, area.Height) \ 2)
            Using brush As New LinearGradientBrush(area, _beginColor, _endColor, _mode)
                If radius = 0 Then
                    e.Graphics.FillRectangle(brush, area)
                Else
                    Using path = RoundedRectangle(area, radius)
                        e.Graphics.FillPath(brush, path)
                    End Using
                End If
            End Using
        End Sub

        Private Shared Function RoundedRectangle(ByVal area As Rectangle, ByVal radius As Integer) As GraphicsPath
            Dim path As New GraphicsPath()
            Dim d = radius * 2
            path.AddArc(area.X, area.Y, d, d, 180, 90)
            path.AddArc(area.Right - d - 1, area.Y, d, d, 270, 90)
            path.AddArc(area.Right - d - 1, area.Bottom - d - 1, d, d, 0, 90)
            path.AddArc(area.X, area.Bottom - d - 1, d, d, 90, 90)
            path.CloseFigure()
            Return path
        End Function

    End Class

End Namespace
