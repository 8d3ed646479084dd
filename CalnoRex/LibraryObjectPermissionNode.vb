' Base tree node whose permission value, a String, starts as "0".
Imports System


Public Class LibraryObjectPermissionNode
    Inherits TreeNode

    Public Property PermissionValue() As String
    Public Sub New()
        PermissionValue = 0
    End Sub
End Class
