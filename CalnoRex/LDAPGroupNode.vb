' Tree node holding a group's distinguished name and common name through setter and getter pairs.
' Both start as Nothing, and neither one changes the node's Text.
Imports System.Windows.Forms

Public Class LDAPGroupNode
    Inherits TreeNode

    Private distinguishedName As String
    Private commonName As String

    Public Sub setDN(ByVal dn As String)
        distinguishedName = dn
    End Sub

    Public Function getDN() As String
        Return distinguishedName
    End Function

    Public Sub setCommonName(ByVal commonName As String)
        Me.commonName = commonName
    End Sub

    Public Function getCommonName() As String
        Return commonName
    End Function
End Class
