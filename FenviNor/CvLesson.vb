''' <summary>
''' Plain data holder for a lesson record, tied to a category through CategoryID; none of its
''' properties are validated or given defaults.
''' </summary>
Public Class CvLesson

    Public Property ID() As Integer
    Public Property Name() As String
    Public Property Owner() As String
    Public Property IPAddress() As String
    Public Property Message() As String
    Public Property Password() As String
    Public Property CategoryID() As Integer
    Public Property PermissionValue() As Integer
    Public Property DateCreated() As DateTime
End Class
