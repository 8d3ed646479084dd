''' <summary>
''' Holds one cell's text together with the number of its column.
''' </summary>
Friend Class CvExcelCellContent

    Public Property ColumnNumber As Integer

    Public Property Content As String

End Class
