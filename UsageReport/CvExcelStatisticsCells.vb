''' <summary>
''' One row of a per-type access sheet: a title and how often it was accessed.
''' </summary>
Friend Class CvExcelStatisticsCells

    Public Property Title As String

    Public Property AccessCount As Integer

End Class
