''' <summary>
''' Adds a border of selectable colour and style to a combo box by drawing over the control after
''' its own painting. Both properties only store a value and invalidate, so a change shows on the
''' next paint message.
''' </summary>
Public Class CV247ComboBox

    Inherits ComboBox

    Private Shared WM_PAINT As Integer = 15
    Private _borderColor As Color = Color.Black
    Private _borderStyle As ButtonBorderStyle = ButtonBorderStyle.Solid

    Protected Overrides Sub WndProc(ByRef m As Message)
        ' Base painting must run first, or it would paint over the border drawn below.
        MyBase.WndProc(m)

        If m.Msg = WM_PAINT Then
            Dim g As Graphics = Graphics.FromHwnd(Me.Handle)
            Dim r As New Rectangle(0, 0, Me.Width, Me.Height)

            ControlPaint.DrawBorder(g, r, _borderColor, _borderStyle)
            g.Dispose()
        End If
    End Sub

    <System.ComponentModel.Category("Appearance")> _
    Public Property BorderColor() As Color
        Get
            Return _borderColor
        End Get
        Set(ByVal value As Color)
            _borderColor = value
            Me.Invalidate()
        End Set
    End Property

    <System.ComponentModel.Category("Appearance")> _
    Public Property BorderStyle() As ButtonBorderStyle
        Get
            Return _borderStyle
        End Get
        Set(ByVal value As ButtonBorderStyle)
            _borderStyle = value
            Me.Invalidate()
        End Set
    End Property

End Class
