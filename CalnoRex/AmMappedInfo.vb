''' <summary>
''' Holds four string values named after directory attributes (member, memberOf, cn and
''' sAMAccountName) for one entry.
''' </summary>
Friend Class AmMappedInfo
    Private _Member As String
    Public Property Member() As String
        Get
            Return _Member
        End Get
        Set(ByVal value As String)
            _Member = value
        End Set
    End Property

    Private _MemberOf As String
    Public Property MemberOf() As String
        Get
            Return _MemberOf
        End Get
        Set(ByVal value As String)
            _MemberOf = value
        End Set
    End Property

    Private _Cn As String
    Public Property Cn() As String
        Get
            Return _Cn
        End Get
        Set(ByVal value As String)
            _Cn = value
        End Set
    End Property

    Private _SAMAccountName As String
    Public Property SAMAccountName() As String
        Get
            Return _SAMAccountName
        End Get
        Set(ByVal value As String)
            _SAMAccountName = value
        End Set
    End Property

    ''' <summary>
    ''' All four start as empty strings rather than Nothing, so callers can read or compare them
    ''' without a null check unless Nothing is assigned later.
    ''' </summary>
    Public Sub New()
        Me.Member = String.Empty
        Me.MemberOf = String.Empty
        Me.Cn = String.Empty
        Me.SAMAccountName = String.Empty
    End Sub
End Class
