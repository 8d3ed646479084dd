Imports System.ComponentModel

''' <summary>
''' The program's icon in the system tray, which can show a balloon tip.
''' </summary>
Public Class CVSystemTrayBallonTooltip
    Inherits Component

    Public Enum EBalloonIcon
        None
        Info
        Warning
        [Error]
    End Enum

    Private ReadOnly _notifyIcon As NotifyIcon

    Public Event DoubleClick As EventHandler

    Public Sub New(ByVal container As IContainer)
        _notifyIcon = New NotifyIcon(container)
        AddHandler _notifyIcon.DoubleClick, Sub(sender, e) RaiseEvent DoubleClick(Me, e)
        If container IsNot Nothing Then container.Add(Me)
    End Sub

    Public Property Text As String
        Get
            Return _notifyIcon.Text
        End Get
        Set(ByVal value As String)
            ' The tray allows 63 characters of tip text.
            _notifyIcon.Text = If(value IsNot Nothing AndAlso value.Length > 63, value.Substring(0, 63), value)
        End Set
    End Property

    Public Property Icon As Icon
        Get
            Return _notifyIcon.Icon
        End Get
        Set(ByVal value As Icon)
            _notifyIcon.Icon = value
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            Return _notifyIcon.Visible
        End Get
        Set(ByVal value As Boolean)
            _notifyIcon.Visible = value
        End Set
    End Property

    Public Property ContextMenu As ContextMenu
        Get
            Return _notifyIcon.ContextMenu
        End Get
        Set(ByVal value As ContextMenu)
            _notifyIcon.ContextMenu = value
        End Set
    End Property

    Public Sub ShowBalloon(ByVal icon As EBalloonIcon, ByVal text As String, ByVal title As String)
        Dim tipIcon As ToolTipIcon = ToolTipIcon.None
        Select Case icon
            Case EBalloonIcon.Info : tipIcon = ToolTipIcon.Info
            Case EBalloonIcon.Warning : tipIcon = ToolTipIcon.Warning
            Case EBalloonIcon.Error : tipIcon = ToolTipIcon.Error
        End Select
        _notifyIcon.ShowBalloonTip(10000, title, text, tipIcon)
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then _notifyIcon.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
