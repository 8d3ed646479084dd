Imports System.IO
Imports System.Threading

Namespace ElvaRia.Library.Components

    Public Interface ILibraryScheduler
        ''' <summary>Runs callback after dueTime ms, then every period ms.</summary>
        Sub Add(ByVal callback As TimerCallback, ByVal state As Object, ByVal dueTime As Integer, ByVal period As Integer)
    End Interface

    Public Class SsoUrl
        Public Property Url As String
    End Class

    Public Class OnlineUrl
        Public Property Url As String
    End Class

    ''' <summary>Links of the maker's online service (SSO, online player).</summary>
    Public Interface IOnlineInfoManager
        Function GetSsoUrl() As SsoUrl
        Function GetOnlineUrl(ByVal baseUrl As String) As OnlineUrl
    End Interface

    ''' <summary>A request on the sync port another component answers (state of the accepted socket).</summary>
    Public Class RequestSocketState
        Public Property Socket As System.Net.Sockets.Socket
        Public Property Header As String
    End Class

    Public Interface IRequestSocketHandler
        Function CanHandle(ByVal state As RequestSocketState) As Boolean
        Sub Handle(ByVal state As RequestSocketState)
    End Interface

    Public Class HttpWebRequestUtil
        Public Shared Function GetState(ByVal socket As System.Net.Sockets.Socket, ByVal header As String) As RequestSocketState
            Return New RequestSocketState With {.Socket = socket, .Header = header}
        End Function
    End Class

    ''' <summary>Announces a listening end point to the online service while it runs.</summary>
    Public Interface IEchoService
        Function Register(ByVal endPoint As System.Net.EndPoint, ByVal interval As TimeSpan) As Guid
        Sub Unregister(ByVal registration As Guid)
    End Interface

End Namespace

Namespace ElvaRia.Library.Components.Controllers
    Public Class XmlFormatter
        Public Shared Sub Save(ByVal value As Object, ByVal stream As Stream)
            Dim serializer As New System.Xml.Serialization.XmlSerializer(value.GetType())
            serializer.Serialize(stream, value)
        End Sub
    End Class
End Namespace
