' Fills tables in a CvLibraryDataSource's RawData from the library database and builds ClkPackage
' objects from chapter rows. Loaders either reuse the caller's FenviNor.Database connection or,
' through the three-argument LoadTable, open their own on the sync state's database path. Chapter
' lookups and the broken-chapter filter read only rows already in RawData, so the matching Load
' call must run first. The DirectLibraryOnlineServiceDataSource overload of
' CreateClkPackageByChapterId loads its own chapter and video content.
Imports ElvaRia.Data.Local

Namespace Controller.DatabaseAccess
Friend Module CvLibraryDataSourceQuery

    ''' <summary>
    ''' Every loader ends here: Fill puts the query result into the RawData table named tableName,
    ''' and dbConn stays owned by the caller and is not disposed.
    ''' </summary>
    Public Sub LoadTable(ByVal datasource As CvLibraryDataSource, ByVal tableName As String, ByVal sql As String, ByVal dbConn As FenviNor.Database)
        dbConn.Fill(datasource.RawData, tableName, sql)
    End Sub

    ''' <summary>
    ''' load a table using a new connection to the library database
    ''' </summary>
    ''' <param name="datasource"></param>
    ''' <param name="tableName"></param>
    ''' <param name="sql"></param>
    ''' <remarks></remarks>
    Public Sub LoadTable(ByVal datasource As CvLibraryDataSource, ByVal tableName As String, ByVal sql As String)
        Dim libinfo As ILibraryServerInfo = CvSyncState.GetSyncState()
        ' The Using block disposes the connection after the fill, even if Fill throws.
        Using dbConn = New FenviNor.Database(libinfo.DatabasePath)
            LoadTable(datasource, tableName, sql, dbConn)
        End Using
    End Sub

    Public Sub LoadRecordTable(ByVal datasource As CvLibraryDataSource, ByVal recordId As Integer, ByVal dbConn As FenviNor.Database)
        Dim tableName As String = datasource.RawData.CV_Videos.TableName
        ' recordId is an Integer, so it formats as bare digits; for 42 the query ends with WHERE
        ' ID=42; and loads that video's row.
        Dim sql = String.Format("SELECT * FROM {0} WHERE ID={1};", tableName, recordId)
        LoadTable(datasource, tableName, sql, dbConn)
    End Sub

    ''' <summary>
    ''' load CV_VideoChapters record
    ''' </summary>
    ''' <param name="datasource"></param>
    ''' <param name="recordId"></param>
    ''' <remarks></remarks>
    Public Sub LoadVideoChapterTable(ByVal datasource As CvLibraryDataSource, ByVal recordId As Integer, ByVal dbConn As FenviNor.Database)
        Dim tableName As String = datasource.RawData.CV_VideoChapters.TableName
        ' recordId is a video ID here, not a chapter ID: it matches VideoID, so every chapter of
        ' that video is loaded.
        Dim sql = String.Format("SELECT * FROM {0} WHERE VideoID={1};", tableName, recordId)
        LoadTable(datasource, tableName, sql, dbConn)
    End Sub

    ''' <summary>
    ''' load CV_Resources record
    ''' </summary>
    ''' <param name="datasource"></param>
    ''' <param name="recordId"></param>
    ''' <remarks></remarks>
    Public Sub LoadRecordResourceTable(ByVal datasource As CvLibraryDataSource, ByVal recordId As Integer, ByVal dbConn As FenviNor.Database)
        Dim tableName As String = datasource.RawData.CV_Resources.TableName
        Dim sql = String.Format("SELECT * FROM {0} WHERE VideoID={1};", tableName, recordId)
        LoadTable(datasource, tableName, sql, dbConn)
    End Sub

    Public Sub LoadRecordResourceTable(ByVal datasource As CvLibraryDataSource, ByVal dbConn As FenviNor.Database)
        Dim tableName As String = datasource.RawData.CV_Resources.TableName
        ' Loads resources for all videos at once, keeping those whose video's category has
        ' ObjectTypeID 1, into the same resources table.
        Dim sql = "SELECT c.* FROM CV_Categories a, CV_Videos b, CV_Resources c WHERE a.ID=b.CategoryID AND b.ID=c.VideoID AND a.ObjectTypeID=1;"
        LoadTable(datasource, tableName, sql, dbConn)
    End Sub

    Function GetBrokenChapterList(ByVal datasource As CvLibraryDataSource, ByVal recordId As Integer, _
                                  ByVal brokenDataMgr As ElvaRia.Upload.Components.Controller.Database.BrokenDataManager) As System.Collections.Generic.IEnumerable(Of FenviNor.ElvaRiaVideo.CV_VideoChaptersRow)
        If datasource IsNot Nothing Then
            ' Filters rows already in RawData, and the empty-checksum test short-circuits before
            ' IsDataBroken. The query is deferred, so IsDataBroken runs only when the caller
            ' enumerates it.
            Return (From chapterRow In datasource.RawData.CV_VideoChapters Where (chapterRow.VideoID = recordId) AndAlso (Not String.IsNullOrEmpty(chapterRow.Checksum)) AndAlso brokenDataMgr.IsDataBroken(chapterRow.Checksum) Select chapterRow)
        Else
            ' A null datasource gives Nothing, not an empty sequence, so callers must check before
            ' enumerating.
            Return Nothing
        End If
    End Function

    Function CreateClkPackageByChapterId(ByVal datasource As CvLibraryDataSource, ByVal chapterId As Integer) As FenviNor.ClkPackage
        Dim chapterRow As FenviNor.ElvaRiaVideo.CV_VideoChaptersRow _
                     = (From c In datasource.RawData.CV_VideoChapters Where c.ID = chapterId).FirstOrDefault
        If chapterRow Is Nothing Then
            Throw New Exception(String.Format("Unable to find chapter. Chapter ID: {0}", chapterId))
        End If
        Dim pkg As FenviNor.ClkPackage
        pkg = New FenviNor.ClkPackage
        pkg.ReadLibraryRecord(chapterRow.VideoID, datasource)
        ' An ID of zero or below means no record was read; the package is disposed before
        ' throwing, so the caller only ever owns a returned package.
        If pkg.ID <= 0 Then
            pkg.Dispose()
            Throw New Exception(String.Format("Unable to find record. Record ID: {0}; Chapter ID: {1}", chapterRow.VideoID, chapterId))
        End If
        Return pkg
    End Function

    Function CreateClkPackageByChapterId(ByVal datasource As ElvaRia.Data.Local.DirectLibraryOnlineServiceDataSource, ByVal chapterId As Integer) As FenviNor.ClkPackage
        ' The chapter must load first because its VideoID, read below, decides which record
        ' content LoadRecordContent fetches before the package reads it.
        datasource.LoadVideoChapter(chapterId)
        Dim chapterRow As FenviNor.ElvaRiaVideo.CV_VideoChaptersRow _
                    = (From c In datasource.RawData.CV_VideoChapters Where c.ID = chapterId).FirstOrDefault
        If chapterRow Is Nothing Then
            Throw New Exception(String.Format("Unable to find chapter. Chapter ID: {0}", chapterId))
        End If
        Dim videoId As Integer = chapterRow.VideoID
        datasource.LoadRecordContent(videoId)
        Dim pkg As FenviNor.ClkPackage
        pkg = New FenviNor.ClkPackage
        pkg.ReadLibraryRecord(videoId, datasource)
        If pkg.ID <= 0 Then
            pkg.Dispose()
            Throw New Exception(String.Format("Unable to find record. Record ID: {0}; Chapter ID: {1}", chapterRow.VideoID, chapterId))
        End If
        Return pkg
    End Function

End Module
End Namespace
