''' <summary>
''' Tree node for a category, showing its title and carrying its ID plus the inherited permission
''' value.
''' </summary>
Public Class CategoryNode
    Inherits LibraryObjectPermissionNode

    Private _CategoryID As Int32
    Private _CategoryTitle As String

    Public Property CategoryID() As Int32
        Get
            Return _CategoryID
        End Get
        Set(ByVal Value As Int32)
            _CategoryID = Value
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
    ''' Text and CategoryTitle get the same title here, but setting CategoryTitle later does not
    ''' change the displayed Text.
    ''' </summary>
    Public Sub New(ByVal newCategoryID As Int32, ByVal newCategoryTitle As String, ByVal newPermissionValue As Int32)
        Text = newCategoryTitle
        CategoryID = newCategoryID
        CategoryTitle = newCategoryTitle
        PermissionValue = newPermissionValue
    End Sub
End Class
