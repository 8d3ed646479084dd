''' <summary>
''' Log on to one or more 24-7 devices: one logon panel per device (server, user, password),
''' "Add Device" adds a panel, a panel's remove button drops it. Connect closes with OK.
''' </summary>
Public Class CV247LogonForm2
    Inherits CV247ManagerFormBase

    Private Const MAX_DEVICES As Integer = 3
    Private ReadOnly _panel As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown, .WrapContents = False, .AutoScroll = True}
    Private ReadOnly _addButton As New Button() With {.Text = "Add Device", .Width = 100}
    Private ReadOnly _connectButton As New Button() With {.Text = "Connect", .Width = 90}
    Private ReadOnly _cancelButton As New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Width = 90}

    Public ReadOnly Property CV247LogonControList As New List(Of CV247LogonControl)

    Public Sub New()
        Text = "ElvaRia 24-7 Manager - Log on"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        MaximizeBox = False
        MinimizeBox = False
        ClientSize = New Size(400, 300)
        Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        buttons.Controls.AddRange({_cancelButton, _connectButton, _addButton})
        Controls.Add(_panel)
        Controls.Add(buttons)
        AcceptButton = _connectButton
        CancelButton = _cancelButton
        AddHandler _addButton.Click, Sub() AddLogonControl()
        AddHandler _connectButton.Click, AddressOf OnConnect
        AddLogonControl()
        ' One panel per saved device.
        Dim principals = CV247LogonControList(0).PrincipalsFileName
        If IO.File.Exists(principals) Then
            Dim doc As New Xml.XmlDocument()
            doc.Load(principals)
            For i As Integer = 1 To Math.Min(MAX_DEVICES, doc.DocumentElement.SelectNodes("principal").Count) - 1
                AddLogonControl()
            Next
        End If
    End Sub

    Private Sub AddLogonControl()
        If CV247LogonControList.Count >= MAX_DEVICES Then Return
        Dim control As New CV247LogonControl(CV247LogonControList.Count)
        AddHandler control.LogonControlClosed, AddressOf OnLogonControlClosed
        CV247LogonControList.Add(control)
        _panel.Controls.Add(control)
        UpdateButtons()
    End Sub

    Private Sub OnLogonControlClosed(ByVal sender As Object, ByVal e As EventArgs)
        Dim control = CType(sender, CV247LogonControl)
        CV247LogonControList.Remove(control)
        _panel.Controls.Remove(control)
        control.Dispose()
        UpdateButtons()
    End Sub

    Private Sub UpdateButtons()
        _addButton.Enabled = CV247LogonControList.Count < MAX_DEVICES
        For Each c In CV247LogonControList
            c.SetRemoveButtonVisible(CV247LogonControList.Count > 1)
            c.SetSeparatorLabelVisible(c IsNot CV247LogonControList(CV247LogonControList.Count - 1))
        Next
    End Sub

    Private Sub OnConnect(ByVal sender As Object, ByVal e As EventArgs)
        Dim invalid = CV247LogonControList.FirstOrDefault(Function(c) Not c.IsValidDataEntered)
        If invalid IsNot Nothing Then
            invalid.Message = "Please enter the server name and user name of the device."
            Return
        End If
        DialogResult = DialogResult.OK
    End Sub
End Class
