''' <summary>Find predicate: a connected 24-7 host (or a saved principal) with this server name or IP.</summary>
Public Class UserIP
    Private ReadOnly _server As String

    Public Sub New(ByVal server As String)
        _server = If(server, String.Empty).Trim()
    End Sub

    ''' <summary>The server of a saved principal (its "server" attribute).</summary>
    Public Sub New(ByVal principalNode As Xml.XmlNode)
        Me.New(CType(principalNode, Xml.XmlElement).GetAttribute("server"))
    End Sub

    Public Function IsMatch(ByVal host As CV247Host) As Boolean
        Return host IsNot Nothing AndAlso String.Equals(host.HostIP.TrimStart("\"c), _server.TrimStart("\"c), StringComparison.OrdinalIgnoreCase)
    End Function
End Class

''' <summary>Find predicate: a logon control naming the same server.</summary>
Public Class LogonControlServerName
    Private ReadOnly _server As String

    Public Sub New(ByVal server As String)
        _server = If(server, String.Empty).Trim()
    End Sub

    Public Function IsMatch(ByVal control As CV247LogonControl) As Boolean
        Return control IsNot Nothing AndAlso String.Equals(control.Server.Trim(), _server, StringComparison.OrdinalIgnoreCase)
    End Function
End Class
