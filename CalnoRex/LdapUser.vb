' Pairs a user name with the SearchResultCollection of a directory search.
Imports System.DirectoryServices


Friend Class LdapUser

    Private _UserName As String

    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    Private _UserResult As SearchResultCollection
    Public Property UserResult() As SearchResultCollection
        Get
            Return _UserResult
        End Get
        Set(ByVal value As SearchResultCollection)
            _UserResult = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the collection reference as given and never disposes it, so disposal stays with the
    ''' code that owns the collection.
    ''' </summary>
    Public Sub New(ByVal username As String, ByVal userResult As SearchResultCollection)
        Me.UserName = username
        Me.UserResult = userResult
    End Sub
End Class
