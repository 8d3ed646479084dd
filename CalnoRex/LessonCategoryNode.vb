''' <summary>
''' Tree node for a lesson category, showing its title and carrying its own ID, a parent ID and the
''' inherited permission value.
''' </summary>
Public Class LessonCategoryNode
    Inherits LibraryObjectPermissionNode

    Private _CategoryID As Int32
    Private _ParentID As Int32
    Private _CategoryTitle As String

    Public Property CategoryID() As Int32
        Get
            Return _CategoryID
        End Get
        Set(ByVal Value As Int32)
            _CategoryID = Value
        End Set
    End Property

    Public Property ParentID() As Int32
        Get
            Return _ParentID
        End Get
        Set(ByVal Value As Int32)
            _ParentID = Value
        End Set
    End Property

    Public Property CategoryTitle() As String
        Get
            Return _CategoryTitle
        End Get
        Set(ByVal Value As String)
            _CategoryTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' Both IDs are Int32, so swapping categoryID and parentID in a call compiles without warning.
    ''' The title feeds both Text and CategoryTitle, and later title changes do not update Text.
    ''' </summary>
    Public Sub New(ByVal categoryID As Int32, ByVal parentID As Int32, ByVal categoryTitle As String, ByVal permissionValue As Int32)
        Text = categoryTitle
        Me.CategoryID = categoryID
        Me.ParentID = parentID
        Me.CategoryTitle = categoryTitle
        Me.PermissionValue = permissionValue
    End Sub
End Class
