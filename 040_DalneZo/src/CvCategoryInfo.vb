''' <summary>
''' Only PermissionValue belongs to ICategoryInfo; ID and Title are class-only.
''' </summary>
Friend Class CvCategoryInfo
	Implements ICategoryInfo
	Public Property ID As Integer
	Public Property PermissionValue As Integer Implements ICategoryInfo.PermissionValue
	Public Property Title As String
End Class
