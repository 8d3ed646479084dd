' Tree node for a resource attached to a video, showing the resource title. It keeps the resource
' ID and parent video ID as strings with the inherited permission value.
Imports System


Public Class LibraryObjectResourceNode
    Inherits LibraryObjectPermissionNode

    Private _ResourceID As String

    Public Property ResourceID() As String
        Get
            Return Me._ResourceID
        End Get
        Set(ByVal Value As String)
            Me._ResourceID = Value
        End Set
    End Property

	Private _ResourceTitle As String

    Public Property ResourceTitle() As String
        Get
            Return Me._ResourceTitle
        End Get
        Set(ByVal Value As String)
            Me._ResourceTitle = Value
        End Set
    End Property

    Private _ParentVideoID As String

	Public Property ParentVideoID() As String
        Get
            Return Me._ParentVideoID
        End Get
        Set(ByVal Value As String)
            Me._ParentVideoID = Value
        End Set
    End Property

	''' <summary>
	''' Int32 arguments become decimal text, so resource 5 on video 9 gives ResourceID "5" and
	''' ParentVideoID "9". Setting ResourceTitle later does not change Text.
	''' </summary>
	Public Sub New(ByVal resourceID As Int32, ByVal resourceTitle As String, ByVal parentVideoID As Int32, _
	       ByVal permissionValue As Int32)
        Text = resourceTitle
        Me.ResourceID = resourceID
        Me.ResourceTitle = resourceTitle
        Me.ParentVideoID = parentVideoID
        Me.PermissionValue = permissionValue
    End Sub
End Class
