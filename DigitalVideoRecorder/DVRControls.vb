''' <summary>
''' One shared tool tip for the DVR's controls: the text shown on a control and hiding it again.
''' </summary>
Public NotInheritable Class ToolTipHelper
    Private Shared ReadOnly _toolTip As New ToolTip()

    Private Sub New()
    End Sub

    Public Shared Function GetToolTipText(ByVal control As Control) As String
        Return _toolTip.GetToolTip(control)
    End Function

    Public Shared Sub SetToolTip(ByVal control As Control, ByVal text As String)
        _toolTip.SetToolTip(control, text)
    End Sub

    Public Shared Sub HideToolTip(ByVal control As Control)
        _toolTip.Hide(control)
    End Sub
End Class

''' <summary>
''' The overlay shown on a tuner's preview while it switches channel: the icon of the channel
''' being tuned, on a see-through background.
''' </summary>
Public Class TransparantPanel
    Inherits Panel

    Public Property ChannelIconToTune As Image
    ''' <summary>
    ''' The resource name of ChannelIconToTune.
    ''' </summary>
    Public Property ChannelIconKey As String

    Public Sub New()
        SetStyle(ControlStyles.SupportsTransparentBackColor Or ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint, True)
        BackColor = Color.Transparent
    End Sub

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        MyBase.OnPaint(e)
        If ChannelIconToTune IsNot Nothing Then
            e.Graphics.DrawImage(ChannelIconToTune, (Width - ChannelIconToTune.Width) \ 2, (Height - ChannelIconToTune.Height) \ 2)
        End If
    End Sub
End Class
