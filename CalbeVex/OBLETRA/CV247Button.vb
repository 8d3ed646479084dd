Namespace OBLETRA
    ''' <summary>
    ''' A button in the 24-7 look: a border of BorderColor drawn round it (FocusedBorderColor while
    ''' it has the focus, DefaultBorderColor when no BorderColor is set) in BorderStyle.
    ''' </summary>
    Public Class CV247Button
        Inherits Button

        Public Property BorderColor As Color = Color.Empty
        Public Property DefaultBorderColor As Color = Color.Empty
        Public Property FocusedBorderColor As Color = Color.Empty
        Public Shadows Property BorderStyle As ButtonBorderStyle = ButtonBorderStyle.None

        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim c As Color = If(Focused AndAlso Not FocusedBorderColor.IsEmpty, FocusedBorderColor, If(BorderColor.IsEmpty, DefaultBorderColor, BorderColor))
            If BorderStyle <> ButtonBorderStyle.None AndAlso Not c.IsEmpty Then ControlPaint.DrawBorder(e.Graphics, ClientRectangle, c, BorderStyle)
        End Sub
    End Class
End Namespace
