''' <summary>
''' Pairs a user name with an integer permission value; UserComparer orders lists of these by name.
''' </summary>
Friend Class CachedUserResult
    Private _UserName As String
    Private _PermissionValue As Integer

    Public Property UserName() As String
        Get
            Return _UserName
        End Get
        Set(ByVal value As String)
            _UserName = value
        End Set
    End Property

    Public Property PermissionValue() As Integer
        Get
            Return _PermissionValue
        End Get
        Set(ByVal value As Integer)
            _PermissionValue = value
        End Set
    End Property

    ''' <summary>
    ''' Leaves UserName as Nothing and PermissionValue as 0 until they are set.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal username As String, ByVal permissionValue As Integer)
        Me.UserName = username
        Me.PermissionValue = permissionValue
    End Sub
End Class
