''' <summary>
''' Joins chapter strings with the separator "@~!#" and splits them back. A null array throws
''' ArgumentException, while a null or empty string gives an empty array. As a result, an array
''' holding one empty string comes back empty, and a chapter that contains the separator comes back
''' as several chapters.
''' </summary>
Public Class ConvertChapter
    Private Shared ReadOnly MAX_LENGTH As Integer = 2000
    Private Shared ReadOnly SEPERATE_CHAR As String = "@~!#"

    Public Shared Function ConvertChaptersToString(ByVal chapters As String()) As String
        If chapters Is Nothing Then
            Throw New ArgumentException("chapters can't be nothing!")
        End If
        Return String.Join(SEPERATE_CHAR, chapters)
    End Function

    Public Shared Function StringToChapters(ByVal chaptersString As String) As String()
        Dim chapters As String()
        If Not String.IsNullOrEmpty(chaptersString) Then
            chapters = chaptersString.Split(New String() {SEPERATE_CHAR}, StringSplitOptions.None)
        Else
            chapters = New String() {}
        End If
        Return chapters
    End Function

End Class
