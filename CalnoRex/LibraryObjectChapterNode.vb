' Tree node for a chapter of a video, showing the chapter title. It keeps the chapter ID, parent
' video ID and object type ID as strings next to the inherited permission value.
Imports System


Public Class LibraryObjectChapterNode
    Inherits LibraryObjectPermissionNode

    Private _ParentVideoID As String
    Private _ChapterID As String
    Private _ChapterTitle As String
    Private _ObjectTypeID As String

    Public Property ParentVideoID() As String
        Get
            Return Me._ParentVideoID
        End Get
        Set(ByVal Value As String)
            Me._ParentVideoID = Value
        End Set
    End Property

    Public Property ChapterID() As String
        Get
            Return Me._ChapterID
        End Get
        Set(ByVal Value As String)
            Me._ChapterID = Value
        End Set
    End Property

    Public Property ChapterTitle() As String
        Get
            Return Me._ChapterTitle
        End Get
        Set(ByVal Value As String)
            Me._ChapterTitle = Value
        End Set
    End Property

    Public Property ObjectTypeID() As String
        Get
            Return Me._ObjectTypeID
        End Get
        Set(ByVal Value As String)
            Me._ObjectTypeID = Value
        End Set
    End Property

    ''' <summary>
    ''' Integer arguments are stored in String properties as decimal text, so chapter 12 of video 7
    ''' gives ChapterID "12" and ParentVideoID "7". objectTypeID comes last, after permissionValue,
    ''' and all IDs are Integer, so a misordered call still compiles.
    ''' </summary>
    Public Sub New(ByVal chapterID As Integer, ByVal chapterTitle As String, ByVal parentVideoID As Integer, ByVal permissionValue As Int32, _
                   ByVal objectTypeID As Integer)
        Me.Text = chapterTitle
        Me.ParentVideoID = parentVideoID
        Me.ChapterID = chapterID
        Me.ChapterTitle = chapterTitle
        Me.ObjectTypeID = objectTypeID
        Me.PermissionValue = permissionValue
    End Sub
End Class
