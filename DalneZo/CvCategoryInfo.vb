''' <summary>
''' Category data without tree-node behaviour.
''' </summary>
Friend Class CvCategoryInfo
	Implements ICategoryInfo
	Public Property ID As Integer Implements ICategoryInfo.ID
	Public Property PermissionValue As Integer Implements ICategoryInfo.PermissionValue
	Public Property Title As String Implements ICategoryInfo.Title
End Class
