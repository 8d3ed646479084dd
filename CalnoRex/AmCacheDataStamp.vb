''' <summary>
''' Records two XML modification times and a user status string as one stamp, starting from the
''' earliest possible date and an empty string.
''' </summary>
Friend Class AmCacheDataStamp
    Private _HostXmlLastModifiedTime As DateTime
    Public Property HostXmlLastModifiedTime() As DateTime
        Get
            Return _HostXmlLastModifiedTime
        End Get
        Set(ByVal Value As DateTime)
            _HostXmlLastModifiedTime = Value
        End Set
    End Property

    Private _ProfileXmlLastModifiedTime As DateTime
    Public Property ProfileXmlLastModifiedTime() As DateTime
        Get
            Return _ProfileXmlLastModifiedTime
        End Get
        Set(ByVal Value As DateTime)
            _ProfileXmlLastModifiedTime = Value
        End Set
    End Property

    Private _UserStatusStamp As String
    Public Property UserStatusStamp() As String
        Get
            Return _UserStatusStamp
        End Get
        Set(ByVal Value As String)
            _UserStatusStamp = Value
        End Set
    End Property

    ''' <summary>
    ''' Date.MinValue is earlier than every other DateTime, so a new stamp compares as older than
    ''' any real modification time.
    ''' </summary>
    Public Sub New()
        HostXmlLastModifiedTime = Date.MinValue
        ProfileXmlLastModifiedTime = Date.MinValue
        UserStatusStamp = String.Empty
    End Sub
End Class
