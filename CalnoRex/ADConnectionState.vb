' Holds an LDAP server address, a user name, a password and an AutoResetEvent in one object, so a
' single reference can carry both the connection details and the event another thread waits on.
' The class only stores these values and never sets or waits on the event itself.
Imports System.Threading

Friend Class ADConnectionState
    Private _LdapAddress As String
    Private _UserName As String
    Private _Password As String
    Private _Signaller As AutoResetEvent

    Public Property LdapAddress() As String
        Get
            Return _LdapAddress
        End Get
        Set(ByVal value As String)
            _LdapAddress = value
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property

    Public Property Signaller() As AutoResetEvent
        Get
            Return _Signaller
        End Get
        Set(ByVal value As AutoResetEvent)
            _Signaller = value
        End Set
    End Property
End Class
