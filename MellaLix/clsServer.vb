''' <summary>
''' Holds one server's platform ID, name, major and minor version, type and comment as plain
''' read-write properties. GetServerList creates one for each level 101 record, copies every field
''' across from Server_info_101, and collects them in ServerNames. No value is checked or derived.
''' Type keeps the raw server type bits, so callers can test it against the server type flags.
''' </summary>
Public Class clsServer
    Private mintPlatform_ID As Integer
    Private mstrName As String
    Private mintVersion_Major As Integer
    Private mintVersion_Minor As Integer
    Private mintType As Integer
    Private mstrComment As String

    Public Property PlatformID() As Integer
        Get
            Return mintPlatform_ID
        End Get
        Set(ByVal value As Integer)
            mintPlatform_ID = value
        End Set
    End Property

    Public Property Name() As String
        Get
            Return mstrName
        End Get
        Set(ByVal value As String)
            mstrName = value
        End Set
    End Property

    Public Property Version_Major() As Integer
        Get
            Return mintVersion_Major
        End Get
        Set(ByVal value As Integer)
            mintVersion_Major = value
        End Set
    End Property

    Public Property Version_Minor() As Integer
        Get
            Return mintVersion_Minor
        End Get
        Set(ByVal value As Integer)
            mintVersion_Minor = value
        End Set
    End Property

    Public Property [Type]() As Integer
        Get
            Return mintType
        End Get
        Set(ByVal value As Integer)
            mintType = value
        End Set
    End Property

    Public Property Comment() As String
        Get
            Return mstrComment
        End Get
        Set(ByVal value As String)
            mstrComment = value
        End Set
    End Property
End Class
