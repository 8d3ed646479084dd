''' <summary>
''' Tree node for a lesson, showing its name and carrying an owner, an IP address, a message, a
''' category ID and a lesson ID alongside the inherited permission value.
''' </summary>
Public Class LessonNode
    Inherits LibraryObjectPermissionNode
    ''' <summary>
    ''' Fields declared with Dim in a class are Private, so these are reached only through the
    ''' matching properties below.
    ''' </summary>
    Dim mName As String
    Dim mOwner As String
    Dim mIPAddress As String
    Dim mMessage As String
    Dim mCategoryID As Integer
    Dim mLessonID As Integer

    ''' <summary>
    ''' Text is copied from Name once here, and the Name setter does not refresh it. A permission
    ''' value of 3 is stored in the String property as "3".
    ''' </summary>
    Public Sub New(ByVal Name As String, ByVal Owner As String, ByVal IPAddress As String, ByVal Message As String, ByVal CategoryID As Integer, ByVal LessonID As Integer, ByVal permissionValue As Int32)
        mName = Name
        mOwner = Owner
        mIPAddress = IPAddress
        mMessage = Message
        mCategoryID = CategoryID
        mLessonID = LessonID
        Me.PermissionValue = permissionValue
        Me.Text = mName
    End Sub

    Public Property Name() As String
        Get
            Return mName
        End Get
        Set(ByVal n As String)
            mName = n
        End Set
    End Property

    Public Property Owner() As String
        Get
            Return mOwner
        End Get
        Set(ByVal n As String)
            mOwner = n
        End Set
    End Property

    Public Property IPAddress() As String
        Get
            Return mIPAddress
        End Get
        Set(ByVal n As String)
            mIPAddress = n
        End Set
    End Property

    Public Property Message() As String
        Get
            Return mMessage
        End Get
        Set(ByVal n As String)
            mMessage = n
        End Set
    End Property

    Public Property CategoryID() As Integer
        Get
            Return mCategoryID
        End Get
        Set(ByVal n As Integer)
            mCategoryID = n
        End Set
    End Property

    ''' <summary>
    ''' LessonID and CategoryID are independent values; nothing here checks that the lesson belongs
    ''' to that category.
    ''' </summary>
    Public Property LessonID() As Integer
        Get
            Return mLessonID
        End Get
        Set(ByVal n As Integer)
            mLessonID = n
        End Set
    End Property

End Class
