' Tree node for an assigned group that displays its distinguished name and keeps a numeric ID set
' through setID.
Imports System.Windows.Forms

Public Class AssignedLDAPGroupNode
    Inherits TreeNode

    Private distinguishedName As String
    Private _ID As Integer

    Public Sub New(ByVal dn As String)
        distinguishedName = dn
        Me.Text = dn
    End Sub

    Public Sub setID(ByVal id As Integer)
        Me._ID = id
    End Sub

    Public Function getID() As Integer
        Return Me._ID
    End Function

    Public Function getDN() As String
        Return distinguishedName
    End Function

    ''' <summary>
    ''' Only the stored name changes; the node's Text keeps the name given at construction.
    ''' </summary>
    Public Sub setDN(ByVal dn As String)
        distinguishedName = dn
    End Sub


End Class
