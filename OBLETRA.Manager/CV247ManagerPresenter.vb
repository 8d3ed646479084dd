' Hosts child screens inside one container control, docking each to fill it and counting open
' screens in _uCount. ShowInterface increments the count and hooks the screen's Disposed event.
' The handler decrements the count, and when it reaches zero it calls the form base's closing
' helper, unless the last shown screen's text matches the settings resource.
Imports ElvaRia.Res

Partial Public Class CV247ManagerPresenter

Public Enum enumInterface
    LLTV
    Auto
    Media
    Links
End Enum
    Private _userControl As UserControl
    Private _musterXMLCodeString As String
    Private _musterCVCodeStrings As List(Of String)
    Private _uCount As Integer
    Private _openUserControl As UserControl
    Public Sub New(ByVal userControl As UserControl, ByVal uCount As Integer, ByVal musterXMLCodeString As String, ByVal musterCVCodeStrings As List(Of String))
        _up = New UploadProcessor
        _userControl = userControl
        _uCount = uCount
        _musterXMLCodeString = musterXMLCodeString
        _musterCVCodeStrings = musterCVCodeStrings
    End Sub
    Public Sub OnActivate()
    End Sub
    Public Sub ShowInterface(ByVal newUserControl As UserControl)
        _openUserControl = newUserControl
        ' Removing first keeps the handler attached once to each screen.
        RemoveHandler newUserControl.Disposed, AddressOf UserControl_DisposedHandler
        AddHandler newUserControl.Disposed, AddressOf UserControl_DisposedHandler
        newUserControl.Name = "myChild"
        newUserControl.Left = 0
        newUserControl.Top = 0
        newUserControl.Dock = DockStyle.Fill
        newUserControl.BringToFront()
        newUserControl.Visible = True
        ' Each call adds one, and each disposal subtracts one. With a starting count of 0, showing
        ' two screens gives 2, so both must be disposed before the zero case runs.
        _uCount = _uCount + 1
        _userControl.Size = newUserControl.Size
        _userControl.Controls.Add(newUserControl)
    End Sub
    Private Sub UserControl_DisposedHandler(ByVal sender As Object, ByVal e As EventArgs)
        _uCount = _uCount - 1
        Select Case _uCount
            Case 0
                ' This checks the most recently shown screen, not the sender. A settings screen
                ' closing last skips the closing call, and any other screen triggers it.
                Select Case _openUserControl.ToString
                    Case CRes.Get(r.Settings)
                    Case Else
                        Call CV247ManagerFormBase.Helper_Closing()

                End Select
                _openUserControl = Nothing
        End Select
    End Sub
    Public Sub openSettings()
        If IsOpen(CRes.Get(r.Settings)) = False Then
            Dim about As New SystemSettingsUserControl
            ShowInterface(about)
        End If
    End Sub

End Class
