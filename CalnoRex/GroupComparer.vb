''' <summary>
''' Orders LdapGroupInfo objects by GroupName with String.Compare; any other object type throws
''' InvalidCastException.
''' </summary>
Friend Class GroupComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
        Implements IComparer.Compare

        Return String.Compare(DirectCast(x, LdapGroupInfo).GroupName, DirectCast(y, LdapGroupInfo).GroupName)

    End Function
End Class
