' Resolves a host name through DNS, then shows the resolved name in a label and its IPv4 addresses
' in a combo box. Setting HostName does the lookup, stores the entry and refreshes the display.
' Double-clicking the label or picking an address puts that text into event args for
' OnHostAddressSelected, which raises HostAddressSelected only while RaiseCustomizedEvent is True.
Imports System.Net
Imports System.Net.Sockets
Friend Class HostInfoPanel

    Public Event HostAddressSelected As EventHandler(Of HostAddressSelectedEventArgs)
    ''' <summary>
    ''' Defaults to False, so subscribers get no HostAddressSelected events until a caller sets
    ''' this.
    ''' </summary>
    Public Property RaiseCustomizedEvent As Boolean
        Get
            Return _RaiseCustomizedEvent
        End Get
        Set(ByVal value As Boolean)
            _RaiseCustomizedEvent = value
        End Set
    End Property
    Private _RaiseCustomizedEvent As Boolean

    Private hostEntry As IPHostEntry

    Public Property HostName() As String
        Get
            If Not hostEntry Is Nothing Then
                Return hostEntry.HostName
            Else : Return Nothing
            End If
        End Get
        Set(ByVal value As String)
            ' Null or empty names are ignored and keep the previous entry; a lookup failure from
            ' Dns.GetHostEntry propagates to the caller.
            If Not String.IsNullOrEmpty(value) Then
                hostEntry = Dns.GetHostEntry(value)
                UpdateHostInfoUi(hostEntry)
            End If
        End Set
    End Property

    Protected Overridable Sub OnHostAddressSelected(ByVal e As HostAddressSelectedEventArgs)
        If (RaiseCustomizedEvent) Then
            RaiseEvent HostAddressSelected(Me, e)
        End If
    End Sub


    Private Sub lblHostName_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblHostName.DoubleClick
        Dim ee As New HostAddressSelectedEventArgs
        ee.SelectedServerAddress = lblHostName.Text
        OnHostAddressSelected(ee)
    End Sub

    Private Sub cmbHostIpList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbHostIpList.SelectedIndexChanged
        If Not cmbHostIpList.SelectedItem Is Nothing Then
            Dim selectedAddress As String = CType(cmbHostIpList.SelectedItem, String)
            Dim ee As New HostAddressSelectedEventArgs
            ee.SelectedServerAddress = selectedAddress
            OnHostAddressSelected(ee)
        End If
    End Sub

    Private Sub UpdateHostInfoUi(ByVal hostEntry As IPHostEntry)
        Try
            ' Uses the field, not the parameter; the setter assigns the field first, so both hold
            ' the same entry.
            If Not Me.hostEntry Is Nothing Then
                CvUiUtil.UpdateControlText(Me.lblHostName, Me.hostEntry.HostName)
                Dim ipList As List(Of String) = Nothing
                If cmbHostIpList.DataSource Is Nothing Then
                    ipList = New List(Of String)
                    cmbHostIpList.DataSource = ipList
                Else
                    ipList = CType(cmbHostIpList.DataSource, List(Of String))
                End If
                ipList.Clear()

                ' Keeps IPv4 only: an entry with one IPv4 and one IPv6 address gives a one-item
                ' list.
                For Each hostAddress As IPAddress In Me.hostEntry.AddressList
                    If hostAddress.AddressFamily = AddressFamily.InterNetwork Then
                        ipList.Add(hostAddress.ToString())
                    End If
                Next
                ' A plain List raises no change notifications, so rebinding makes the combo box
                ' show the new items.
                cmbHostIpList.DataSource = Nothing
                cmbHostIpList.DataSource = ipList
            End If
        Catch ex As Exception
            ' Failures are only written to the console, which can leave the display partly
            ' updated.
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

End Class
