''' <summary>
''' Command line arguments helper class 
''' </summary>
Public Class CommandArgsHelper

    ''' <summary>
    ''' Check whether given text is in the command line argument or not
    ''' </summary>
    ''' <param name="text">Any text to check</param>
    Public Shared Function HasArgument(ByVal text As String, ByVal ignoreCase As Boolean) As Object
        ' Comparer.Default is case-sensitive, and both comparers follow the current culture rather
        ' than ordinal rules.
        Dim compare As System.Collections.IComparer = Comparer.Default
        If ignoreCase Then
            compare = CaseInsensitiveComparer.Default
        End If
        ' The program path is the first element and can match too.
        For Each Arg As String In Environment.GetCommandLineArgs()
            If compare.Compare(Arg, text) = 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Given a key and a value object reference, this method will find the argument from the command line.
    ''' If the add up argument value is provided, its value will assign to the return value
    ''' </summary>
    ''' <param name="key">Command line argument key. For example, -key:value1, the key is "-key" </param>
    ''' <param name="value">If found, the add up value ("value1" in the above example) will be assigned to this object reference</param>
    Public Shared Function TryGetArgumentValue(ByVal key As String, ByRef value As String) As Boolean
        For Each Arg As String In Environment.GetCommandLineArgs()
            ' Only the first "key:" match counts, ignoring case. Key "-mode" with "-Mode:fast"
            ' gives "fast", while a bare "-mode" does not match and leaves value unchanged.
            If (Arg.StartsWith(key + ":", System.StringComparison.OrdinalIgnoreCase)) Then
                value = Arg.Substring(key.Length + 1)
                Return True
            End If
        Next
        Return False
    End Function

End Class
