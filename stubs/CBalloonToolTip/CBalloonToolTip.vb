' Stand-in for the third-party balloon tooltip class CBalloonToolTip (a wrapper over the Windows
' tooltip window), handing on to System.Windows.Forms.ToolTip. Only the members the product calls.
Imports System.Windows.Forms

Public Class CBalloonToolTip

    Public Enum ttStyleEnum
        TTStandard
        TTBalloon
    End Enum

    ' Same order as ToolTipIcon.
    Public Enum ttIconType
        TTNoIcon
        TTIconInfo
        TTIconWarning
        TTIconError
    End Enum

    Private _tip As ToolTip

    Public Property Style As ttStyleEnum = ttStyleEnum.TTStandard
    Public Property Icon As ttIconType = ttIconType.TTNoIcon
    Public Property Title As String = ""
    Public Property TipText As String = ""
    ''' <summary>
    ''' True: the tip appears only when Show is called; False: it also appears when the mouse
    ''' rests on the tool window.
    ''' </summary>
    Public Property PopupOnDemand As Boolean

    ''' <summary>
    ''' Creates the tip for the tool window hWnd with the current style, icon, title and text.
    ''' </summary>
    Public Sub CreateToolTip(ByVal hWnd As Integer)
        Destroy()
        _tip = New ToolTip()
        _tip.IsBalloon = (Style = ttStyleEnum.TTBalloon)
        _tip.ToolTipIcon = CType(Icon, ToolTipIcon)
        _tip.ToolTipTitle = Title
        Dim tool = Control.FromHandle(New IntPtr(hWnd))
        If Not PopupOnDemand AndAlso tool IsNot Nothing Then _tip.SetToolTip(tool, TipText)
    End Sub

    ''' <summary>
    ''' Shows the tip at (x, y) in the client area of the window hWnd.
    ''' </summary>
    Public Sub Show(ByVal x As Integer, ByVal y As Integer, ByVal hWnd As Integer)
        Dim window = Control.FromHandle(New IntPtr(hWnd))
        If _tip Is Nothing OrElse window Is Nothing Then Return
        _tip.Show(TipText, window, x, y)
    End Sub

    Public Sub Destroy()
        If _tip Is Nothing Then Return
        _tip.Dispose()
        _tip = Nothing
    End Sub

End Class
