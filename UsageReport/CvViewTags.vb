''' <summary>
''' Tag of a library tree node: the category or record ID, its title and its kind ("Top",
''' "Category", "Video", "Audio", "Image Collection", "Learning Object").
''' </summary>
Friend Class CVTreeNodeTag
    Public Sub New(ByVal id As String, ByVal name As String, ByVal type As String)
        Me.ID = id
        Me.Name = name
        Me.Type = type
    End Sub

    Public Property ID As String
    Public Property Name As String
    Public Property Type As String
End Class

''' <summary>
''' Tag of a title row in the user lists: whether its chapter rows are shown, and the chapter
''' rows themselves as {title, count} ArrayLists.
''' </summary>
Friend Class CVListViewTag
    Public Property Expanded As Boolean
    Public Property Title As String
    Public Property Count As Integer
    Public Property SubObjects As New ArrayList
End Class
