''' <summary>
''' Orders CachedUserResult objects by UserName with String.Compare; other object types throw
''' InvalidCastException.
''' </summary>
Friend Class UserComparer
    Implements IComparer

    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer _
        Implements IComparer.Compare

        Return String.Compare(DirectCast(x, CachedUserResult).UserName, DirectCast(y, CachedUserResult).UserName)

    End Function

End Class
