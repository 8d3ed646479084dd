''' <summary>
''' Category contract with a numeric ID, a title and an integer permission value.
''' </summary>
Friend Interface ICategoryInfo
    Property ID As Integer
    Property Title As String
#Region "PERMISSION AND HOMESTATUS"
    Property PermissionValue As Integer

#End Region

End Interface

''' <summary>
''' Permission and home status for a category, each starting at zero.
''' </summary>
Friend Class CvCategoryBasicInfo
#Region "PERMISSION AND HOMESTATUS"
    Public Property Permission As Integer = 0
    Public Property HomeStatus As Integer = 0
#End Region


End Class
