' Names a group and holds an ArrayList of its children; GroupComparer sorts these objects by name.
Imports System.Collections


Friend Class LdapGroupInfo

    Private _GroupName As String

    Public Property GroupName() As String
        Get
            Return _GroupName
        End Get
        Set(ByVal value As String)
            _GroupName = value
        End Set
    End Property

    Private _ChildList As ArrayList
    Public Property ChildList() As ArrayList
        Get
            Return _ChildList
        End Get
        Set(ByVal value As ArrayList)
            _ChildList = value
        End Set
    End Property

    ''' <summary>
    ''' Keeps the list reference it is given, so later changes to the caller's list show through
    ''' ChildList.
    ''' </summary>
    Public Sub New(ByVal groupName As String, ByVal childList As ArrayList)
        Me.GroupName = groupName
        Me.ChildList = childList
    End Sub
End Class
