''' <summary>
''' Event data carrying the server address the user selected.
''' </summary>
Friend Class HostAddressSelectedEventArgs
    Inherits EventArgs
    Public Property SelectedServerAddress As String
End Class
