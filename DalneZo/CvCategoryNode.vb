''' <summary>
''' A tree node that doubles as category data through ICategoryInfo. The constructor stores the ID
''' and title, then copies Title into Text. The label matches Title only at that moment, and a later
''' change to Title does not update the displayed text.
''' </summary>
Friend Class CvCategoryNode
	Inherits TreeNode
	Implements ICategoryInfo

	Private _CategoryID As Integer
	Private _CategoryTitle As String
	Private _PermissionValue As Integer

	Public Property ID As Integer Implements ICategoryInfo.ID
		Get
			Return _CategoryID
		End Get
		Set(value As Integer)
			_CategoryID = value
		End Set
	End Property

	Public Property Title As String Implements ICategoryInfo.Title
		Get
			Return _CategoryTitle
		End Get
		Set(value As String)
			_CategoryTitle = value
		End Set
	End Property

	Public Property PermissionValue As Integer Implements ICategoryInfo.PermissionValue
		Get
			Return _PermissionValue
		End Get
		Set(value As Integer)
			_PermissionValue = value
		End Set
	End Property

	Public Sub New(categoryID As Integer, categoryTitle As String)
		Title = categoryTitle
		Me.ID = categoryID
		Me.Text = Me.Title
	End Sub
End Class
