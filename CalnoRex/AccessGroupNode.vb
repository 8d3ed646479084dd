' Tree node for one access group, showing the group name as its text and carrying a numeric ID and
' an access value.
Imports System.Windows.Forms

Friend Class AccessGroupNode
    Inherits TreeNode

    Private _ID As Integer
    Public Property ID() As Integer
        Get
            Return _ID
        End Get
        Set(ByVal value As Integer)
            _ID = value
        End Set
    End Property

    Private _AccessValue As Integer
    Public Property AccessValue() As Integer
        Get
            Return _AccessValue
        End Get
        Set(ByVal value As Integer)
            _AccessValue = value
        End Set
    End Property

    ''' <summary>
    ''' AccessValue is not set here and stays 0 until it is assigned.
    ''' </summary>
    Public Sub New(ByVal id As Integer, ByVal groupName As String)
        Text = groupName
        Me.ID = id
    End Sub


End Class
