''' <summary>
''' Holds the address, user name, password and excluded-groups setting of one LDAP host as plain
''' strings. With no constructor, every property is Nothing until it is assigned.
''' </summary>
Public Class LdapHostInfo
    Private _Address As String
    Public Property Address() As String
        Get
            Return _Address
        End Get
        Set(ByVal value As String)
            _Address = value
        End Set
    End Property

    Private _UserName As String
    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    Private _Password As String
    Public Property Password() As String
        Get
            Return _Password
        End Get
        Set(ByVal value As String)
            _Password = value
        End Set
    End Property

    ''' <summary>
    ''' ExcludeGroups is a single string; this class does no splitting or checking of its contents.
    ''' </summary>
    Private _ExcludeGroups As String
    Public Property ExcludeGroups() As String
        Get
            Return _ExcludeGroups
        End Get
        Set(ByVal value As String)
            _ExcludeGroups = value
        End Set
    End Property
End Class
