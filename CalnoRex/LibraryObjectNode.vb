''' <summary>
''' Tree node for a video, showing its title and keeping the video ID, object type ID and parent
''' category ID as strings with the inherited permission value.
''' </summary>
Public Class LibraryObjectNode
    Inherits LibraryObjectPermissionNode

    Private _VideoID As String

    Public Property VideoID() As String
        Get
            Return _VideoID
        End Get
        Set(ByVal Value As String)
            _VideoID = Value
        End Set
    End Property

    Private _VideoTitle As String

    Public Property VideoTitle() As String
        Get
            Return _VideoTitle
        End Get
        Set(ByVal Value As String)
            _VideoTitle = Value
        End Set
    End Property

    Private _ObjectTypeID As String

    Public Property ObjectTypeID() As String
        Get
            Return _ObjectTypeID
        End Get
        Set(ByVal Value As String)
            _ObjectTypeID = Value
        End Set
    End Property

    Private _ParentCategoryID As String

    Public Property ParentCategoryID() As String
        Get
            Return _ParentCategoryID
        End Get
        Set(ByVal Value As String)
            _ParentCategoryID = Value
        End Set
    End Property

    ''' <summary>
    ''' The order here is videoID, title, objectTypeID, parentCategoryID, permissionValue, unlike
    ''' the chapter node, where objectTypeID is last. Each Integer becomes decimal text, so videoID
    ''' 42 is stored as "42".
    ''' </summary>
    Public Sub New(ByVal videoID As Integer, ByVal videoTitle As String, ByVal objectTypeID As Integer, _
                    ByVal parentCategoryID As Integer, ByVal permissionValue As Int32)
        Text = videoTitle
        Me.VideoID = videoID
        Me.VideoTitle = videoTitle
        Me.ObjectTypeID = objectTypeID
        Me.ParentCategoryID = parentCategoryID
        Me.PermissionValue = permissionValue
    End Sub
End Class
