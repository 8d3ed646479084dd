' Reports whether a given string appears among the process's command-line arguments, with optional
' case-insensitive matching.
Imports System.Collections

Public Class CommandArgsHelper
    Public Shared Function HasArgument(ByVal text As String, ByVal ignoreCase As Boolean) As Object
        Dim c As IComparer = Comparer.[Default]
        If ignoreCase Then
            c = CaseInsensitiveComparer.[Default]
        End If

        Dim args = Environment.GetCommandLineArgs()

        ' GetCommandLineArgs includes the program path as its first element, so that path can
        ' match too.
        For Each arg In args

            If c.Compare(arg, text) = 0 Then Return True
        Next
        Return False
    End Function

End Class
