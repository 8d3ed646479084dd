Imports FenviNor

Namespace Controller.DatabaseAccess
    ''' <summary>
    ''' The library tables the service loads itself (through CvLibraryDataSourceQuery) with the
    ''' look-ups its controllers need. Records are read into packages through the base reader.
    ''' </summary>
    Friend Class CvLibraryDataSource
        Inherits CvdbReaderFromDataSet

        ''' <summary>
        ''' The record a loaded chapter belongs to, or 0 when the chapter is not loaded.
        ''' </summary>
        Public Function GetRecordID(ByVal chapterId As Integer) As Integer
            Dim chapter = RawData.CV_VideoChapters.FirstOrDefault(Function(c) c.ID = chapterId)
            Return If(chapter Is Nothing, 0, chapter.VideoID)
        End Function

        ''' <summary>
        ''' The HomeStatus of a loaded record, or 0 when it is not loaded.
        ''' </summary>
        Public Function GetRecordHomeStatus(ByVal recordId As Integer) As Integer
            Dim record = RawData.CV_Videos.FirstOrDefault(Function(r) r.ID = recordId)
            Return If(record Is Nothing, 0, record.HomeStatus)
        End Function

        Public Function GetLibraryVideoIDList(ByVal categoryId As Integer) As List(Of Integer)
            Return (From r In RawData.CV_Videos Where r.CategoryID = categoryId Select r.ID).ToList()
        End Function

        Public Function GetLibraryCategoryList(Of T As {CvCategory, New})() As Dictionary(Of Integer, T)
            Dim result = RawData.CV_Categories.ToDictionary(Function(r) r.ID, Function(r) New T() With {.ID = r.ID, .Title = r.CategoryTitle, .HomeStatus = r.HomeStatus, .PermissionValue = r.PermissionValue})
            For Each row In RawData.CV_Categories
                If result.ContainsKey(row.ParentID) AndAlso row.ParentID <> row.ID Then result(row.ID).Parent = result(row.ParentID)
            Next
            Return result
        End Function
    End Class
End Namespace
