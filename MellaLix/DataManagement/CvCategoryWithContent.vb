' Extends a category with its records grouped by object type.
Imports FenviNor

Namespace DataManagement
Class CvCategoryWithContent
  Inherits CvCategory

  Public Property Content As New Dictionary(Of ClkPackage.ObjectType, List(Of CvdbRecord))

End Class
End Namespace
