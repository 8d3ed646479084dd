Public Class SimpleIntComparer
    Implements IComparer

    ''' <summary>
    ''' Orders strings by the integer between the last "(" and the last ")". For example "B (2)"
    ''' sorts before "A (10)". An entry without a readable number there compares as equal to
    ''' anything.
    ''' </summary>
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
        Try
            Dim index1, index2 As Integer
            Dim text1, text2 As String
            Dim i1, i2 As Integer

            text1 = CStr(x)
            index1 = text1.LastIndexOf("(")
            index2 = text1.LastIndexOf(")")
            text1 = text1.Substring(index1 + 1, index2 - index1 - 1)

            text2 = CStr(y)
            index1 = text2.LastIndexOf("(")
            index2 = text2.LastIndexOf(")")
            text2 = text2.Substring(index1 + 1, index2 - index1 - 1)

            i1 = CType(text1, Integer)
            i2 = CType(text2, Integer)
            If (i1 > i2) Then
                Return 1
            ElseIf (i1 = i2) Then
                Return 0
            Else
                Return -1
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function
End Class
