Imports ElvaRia.Options

Namespace Options

    ''' <summary>
    ''' The options window (Tools > Options): a list of pages on the left, the chosen page on the
    ''' right. OK saves every page that was opened; a page that throws OptionOperationException
    ''' keeps the window open on that page, as does one that throws OperationCanceledException
    ''' after its own message (the proxy page's save prompt answered No).
    ''' </summary>
    Public Class ConfigurationOptionForm
        Inherits Form

        Private ReadOnly pageList As New ListBox() With {.Dock = DockStyle.Left, .Width = 150, .IntegralHeight = False}
        Private ReadOnly pageHost As New Panel() With {.Dock = DockStyle.Fill}
        Private ReadOnly buttonPanel As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        Private WithEvents btnOK As New Button() With {.Text = "OK"}
        Private WithEvents btnCancel As New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}
        Private ReadOnly pages As New List(Of KeyValuePair(Of String, OptionPanelTemplate))
        Private ReadOnly parameters As New Dictionary(Of String, String)

        Public Sub New()
            Me.New(LibraryMain.isLocalManager, Nothing)
        End Sub

        Public Sub New(ByVal isLocalManager As Boolean)
            Me.New(isLocalManager, Nothing)
        End Sub

        Public Sub New(ByVal isLocalManager As Boolean, ByVal startPage As String)
            Me.Text = "Options"
            Me.Size = New Size(640, 460)
            Me.StartPosition = FormStartPosition.CenterParent
            Me.AcceptButton = btnOK
            Me.CancelButton = btnCancel
            buttonPanel.Controls.Add(btnCancel)
            buttonPanel.Controls.Add(btnOK)
            Me.Controls.Add(pageHost)
            Me.Controls.Add(pageList)
            Me.Controls.Add(buttonPanel)

            parameters("IsLocalManager") = isLocalManager.ToString()

            AddPage("Network", New ProxySettingPanel())
            AddPage("Local Cache Server", New LocalCacheServerInfoPanel())
            AddPage("Media Types", New MediaTypeSelectionPanel())
            AddPage("Exchange", New Exchange.ExchangeSettingPanel())
            If isLocalManager Then AddPage("Logging", New ServerLoggingPanel())

            AddHandler pageList.SelectedIndexChanged, AddressOf pageList_SelectedIndexChanged
            Dim index As Integer = pages.FindIndex(Function(p) String.Equals(p.Key, startPage, StringComparison.OrdinalIgnoreCase))
            pageList.SelectedIndex = Math.Max(0, index)
        End Sub

        Private Sub AddPage(ByVal title As String, ByVal page As OptionPanelTemplate)
            page.Dock = DockStyle.Fill
            pages.Add(New KeyValuePair(Of String, OptionPanelTemplate)(title, page))
            pageList.Items.Add(title)
        End Sub

        Private Sub pageList_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
            If pageList.SelectedIndex < 0 Then Return
            Dim page As OptionPanelTemplate = pages(pageList.SelectedIndex).Value
            pageHost.Controls.Clear()
            pageHost.Controls.Add(page)
            If Not page.Loaded Then page.LoadParameters(parameters)
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
            For index As Integer = 0 To pages.Count - 1
                Dim page As OptionPanelTemplate = pages(index).Value
                If Not page.Loaded Then Continue For
                Try
                    page.SaveChanges()
                Catch ex As OptionOperationException
                    pageList.SelectedIndex = index
                    MessageBox.Show(Me, ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                Catch ex As OperationCanceledException
                    pageList.SelectedIndex = index
                    Return
                End Try
            Next
            Me.DialogResult = DialogResult.OK
            Me.Close()
        End Sub

    End Class

End Namespace
