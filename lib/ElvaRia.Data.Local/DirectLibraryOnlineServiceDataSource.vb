Imports System.Data.OleDb
Imports FenviNor
Imports ElvaRia.Data.Local.Models

Namespace ElvaRia.Data.Local

    ''' <summary>
    ''' The library database as the online service reads it: tables of the typed DataSet
    ''' RawData are filled on demand from the library .mdb, and the Get*List methods pick
    ''' records by their HomeStatus bits (FenviNor.CvDbConstants.HomeStatus) and licence key.
    ''' </summary>
    Public Class DirectLibraryOnlineServiceDataSource
        Inherits CvdbReaderFromDataSet

        Private ReadOnly services As IServiceProvider
        Private database As FenviNor.Database

        Public Sub New(ByVal parentProvider As IServiceProvider)
            MyBase.New()
            services = parentProvider
        End Sub

        Public Property DatabaseFilePath As String

        Private ReadOnly Property Db As FenviNor.Database
            Get
                If database Is Nothing Then database = New FenviNor.Database(DatabaseFilePath)
                Return database
            End Get
        End Property

#Region "Loading"

        ''' <summary>
        ''' Loads the categories and the records of one object type (1 = videos); activeOnly
        ''' leaves out records marked as not existing.
        ''' </summary>
        Public Sub LoadAllLibraryVideos(Optional ByVal objectType As Integer = ClkPackage.ObjectType.Video, Optional ByVal activeOnly As Boolean = True)
            RawData.CV_Videos.Clear()
            RawData.CV_Categories.Clear()
            Db.Fill(RawData, RawData.CV_Categories.TableName, "SELECT * FROM CV_Categories ORDER BY ID")
            Db.Fill(RawData, RawData.CV_Videos.TableName, String.Format("SELECT * FROM CV_Videos WHERE ObjectTypeID = ?{0} ORDER BY ID", If(activeOnly, " AND (Exists IS NULL OR Exists <> 0)", String.Empty)), objectType)
        End Sub

        ''' <summary>
        ''' Loads the chapters and audio chapters of every loaded record.
        ''' </summary>
        Public Sub LoadRecordBriefContent()
            RawData.CV_VideoChapters.Clear()
            RawData.CV_AudioChapters.Clear()
            Db.Fill(RawData, RawData.CV_VideoChapters.TableName, "SELECT * FROM CV_VideoChapters ORDER BY VideoID, ChapterNumber")
            Db.Fill(RawData, RawData.CV_AudioChapters.TableName, "SELECT * FROM CV_AudioChapters ORDER BY VideoID, ChapterNumber")
        End Sub

        ''' <summary>
        ''' Loads (again) the record row, chapters, audio chapters and resources of one record.
        ''' </summary>
        Public Sub LoadRecordContent(ByVal recordId As Integer)
            TryRefreshRecord(recordId)
            LoadVideoChapters(recordId)
            LoadAudioChapters(recordId)
            RemoveRows(RawData.CV_Resources, "VideoID", recordId)
            Db.Fill(RawData, RawData.CV_Resources.TableName, "SELECT * FROM CV_Resources WHERE VideoID = ?", recordId)
        End Sub

        Public Sub LoadVideoChapters(ByVal recordId As Integer)
            RemoveRows(RawData.CV_VideoChapters, "VideoID", recordId)
            Db.Fill(RawData, RawData.CV_VideoChapters.TableName, "SELECT * FROM CV_VideoChapters WHERE VideoID = ? ORDER BY ChapterNumber", recordId)
        End Sub

        Public Sub LoadAudioChapters(ByVal recordId As Integer)
            RemoveRows(RawData.CV_AudioChapters, "VideoID", recordId)
            Db.Fill(RawData, RawData.CV_AudioChapters.TableName, "SELECT * FROM CV_AudioChapters WHERE VideoID = ? ORDER BY ChapterNumber", recordId)
        End Sub

        Public Sub LoadVideoChapter(ByVal chapterId As Integer)
            RemoveRows(RawData.CV_VideoChapters, "ID", chapterId)
            Db.Fill(RawData, RawData.CV_VideoChapters.TableName, "SELECT * FROM CV_VideoChapters WHERE ID = ?", chapterId)
        End Sub

        Public Sub LoadResources()
            RawData.CV_Resources.Clear()
            Db.Fill(RawData, RawData.CV_Resources.TableName, "SELECT * FROM CV_Resources ORDER BY VideoID, ResourceOrder")
        End Sub

        ''' <summary>
        ''' Reloads one record row; False when the record is gone.
        ''' </summary>
        Public Function TryRefreshRecord(ByVal recordId As Integer) As Boolean
            RemoveRows(RawData.CV_Videos, "ID", recordId)
            Return Db.Fill(RawData, RawData.CV_Videos.TableName, "SELECT * FROM CV_Videos WHERE ID = ?", recordId) > 0
        End Function

        Private Shared Sub RemoveRows(ByVal table As DataTable, ByVal column As String, ByVal value As Integer)
            For Each row In table.Select(String.Format("{0} = {1}", column, value))
                table.Rows.Remove(row)
            Next
        End Sub

#End Region

#Region "Record lists"

        Private Function SelectRecords(ByVal predicate As Func(Of ElvaRiaVideo.CV_VideosRow, Boolean)) As Dictionary(Of Integer, CvdbRecord)
            Return RawData.CV_Videos.Where(predicate).ToDictionary(Function(r) r.ID, Function(r) ToRecord(r))
        End Function

        Private Shared Function Has(ByVal row As ElvaRiaVideo.CV_VideosRow, ByVal status As CvDbConstants.HomeStatus) As Boolean
            Return (row.HomeStatus And status) = status
        End Function

        Private Shared Function IsLicensed(ByVal row As ElvaRiaVideo.CV_VideosRow) As Boolean
            Return Not String.IsNullOrEmpty(row.LicenseKey)
        End Function

        Public Function GetSyncVideoList() As Dictionary(Of Integer, CvdbRecord)
            Return SelectRecords(Function(r) Has(r, CvDbConstants.HomeStatus.Synchronized))
        End Function

        Public Function GetSyncUploadedVideoList() As Dictionary(Of Integer, CvdbRecord)
            Return SelectRecords(Function(r) Has(r, CvDbConstants.HomeStatus.Synchronized) AndAlso Has(r, CvDbConstants.HomeStatus.Uploaded))
        End Function

        ''' <summary>
        ''' Synced and uploaded records that are not licensed content.
        ''' </summary>
        Public Function GetSyncUploadedVideoOnlyList() As Dictionary(Of Integer, CvdbRecord)
            Return SelectRecords(Function(r) Has(r, CvDbConstants.HomeStatus.Synchronized) AndAlso Has(r, CvDbConstants.HomeStatus.Uploaded) AndAlso Not IsLicensed(r))
        End Function

        Public Function GetUnsyncUploadedVideoList() As Dictionary(Of Integer, CvdbRecord)
            Return SelectRecords(Function(r) Not Has(r, CvDbConstants.HomeStatus.Synchronized) AndAlso Has(r, CvDbConstants.HomeStatus.Uploaded))
        End Function

        Public Function GetUnlicensedUnSyncVideoList() As Dictionary(Of Integer, CvdbRecord)
            Return SelectRecords(Function(r) Not IsLicensed(r) AndAlso Not Has(r, CvDbConstants.HomeStatus.Synchronized))
        End Function

        Public Function GetLicensedUnsyncVideoList() As Dictionary(Of Integer, CvdbRecord)
            Return SelectRecords(Function(r) IsLicensed(r) AndAlso Not Has(r, CvDbConstants.HomeStatus.Synchronized))
        End Function

        Public Function GetCompletedVideoList() As Dictionary(Of Integer, CvdbRecord)
            Return SelectRecords(Function(r) Has(r, CvDbConstants.HomeStatus.Compressed) AndAlso Has(r, CvDbConstants.HomeStatus.Uploaded))
        End Function

        ''' <summary>
        ''' Synced, uploaded records whose chapters carry subtitles, with those subtitles.
        ''' </summary>
        Public Function GetOnlineSyncedVideos() As List(Of CvVideo)
            If RawData.CV_VideoChapters.Count = 0 Then LoadRecordBriefContent()
            Dim calculator = TryCast(services?.GetService(GetType(CvCalculator)), CvCalculator)
            Dim result As New List(Of CvVideo)
            For Each row In RawData.CV_Videos.Where(Function(r) Has(r, CvDbConstants.HomeStatus.Synchronized) AndAlso Has(r, CvDbConstants.HomeStatus.Uploaded))
                Dim video As New CvVideo With {.ID = row.ID, .Title = row.VideoTitle, .VideoGuid = row.HomeID.ToString()}
                For Each chapter In RawData.CV_VideoChapters.Where(Function(c) c.VideoID = row.ID AndAlso c.SubtitleAvailable <> 0)
                    Dim subtitlePath = System.IO.Path.Combine(If(BinaryDirPath, String.Empty), chapter.Checksum & ".srt")
                    If System.IO.File.Exists(subtitlePath) Then
                        video.Subtitles.Add(New CvSubtitle With {.ChapterNumber = chapter.ChapterNumber, .Checksum = chapter.Checksum, .FilePath = subtitlePath})
                    End If
                Next
                If video.Subtitles.Count > 0 Then result.Add(video)
            Next
            Return result
        End Function

        ''' <summary>
        ''' The records ordered by category path and then title.
        ''' </summary>
        Public Function SortRecordList(Of TCategory As {CvCategory, New}, TRecord As CvdbRecord)(ByVal records As Dictionary(Of Integer, TRecord)) As List(Of TRecord)
            Dim categories = GetLibraryCategoryList(Of TCategory)()
            Return records.Values.OrderBy(Function(r) If(categories.ContainsKey(r.CategoryID), categories(r.CategoryID).Title, String.Empty)).ThenBy(Function(r) r.Title).ToList()
        End Function

        Private Function ToRecord(ByVal row As ElvaRiaVideo.CV_VideosRow) As CvdbRecord
            Return New CvdbRecord With {
                .ID = row.ID, .CategoryID = row.CategoryID, .Title = row.VideoTitle, .Duration = row.Duration,
                .Year = row.ProdYear, .Producer = row.Producer, .Identifier = row.ItemCode, .Distributor = row.Distributor,
                .Description = row.Description, .GradeLevel = row.GradeLevel, .LocationReference = row.LocationRef,
                .LicenseKey = row.LicenseKey, .ProtectedKey = row.ProtectedKey, .Attributes = row.Attributes,
                .Publisher = row.Publisher, .Source = row.Source, .SourceUrl = row.SourceURL, .CopyrightNotice = row.CopyrightNotice,
                .IntendedAudienceValue = row.IntendedAudienceValue, .AudienceRatingID = row.AudienceRatingID,
                .PermissionValue = row.PermissionValue, .GlobalID = row.GlobalID,
                .Package_Type = CType(row.ObjectTypeID, ClkPackage.ObjectType)}
        End Function

#End Region

#Region "Categories"

        ''' <summary>
        ''' The loaded categories by ID, with Parent joined up.
        ''' </summary>
        Public Function GetLibraryCategoryList(Of T As {CvCategory, New})() As Dictionary(Of Integer, T)
            Dim result = RawData.CV_Categories.ToDictionary(Function(r) r.ID, Function(r) New T() With {.ID = r.ID, .Title = r.CategoryTitle, .HomeStatus = r.HomeStatus, .PermissionValue = r.PermissionValue})
            For Each row In RawData.CV_Categories
                If result.ContainsKey(row.ParentID) AndAlso row.ParentID <> row.ID Then result(row.ID).Parent = result(row.ParentID)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Record ID to category ID, for the given records whose category is in the list.
        ''' </summary>
        Public Function GetVideoCategoryList(Of T As CvCategory)(ByVal categories As Dictionary(Of Integer, T), ByVal records As Dictionary(Of Integer, CvdbRecord)) As Dictionary(Of Integer, Integer)
            Return records.Values.Where(Function(r) categories.ContainsKey(r.CategoryID)).ToDictionary(Function(r) r.ID, Function(r) r.CategoryID)
        End Function

#End Region

#Region "Updates"

        ''' <summary>
        ''' Sets or clears status bits of a record's HomeStatus.
        ''' </summary>
        Public Sub UpdateRecordHomeStatus(ByVal recordId As Integer, ByVal status As Integer, ByVal value As Boolean)
            Dim sql = If(value,
                "UPDATE CV_Videos SET HomeStatus = IIF(HomeStatus IS NULL, 0, HomeStatus) BOR ? WHERE ID = ?",
                "UPDATE CV_Videos SET HomeStatus = IIF(HomeStatus IS NULL, 0, HomeStatus) BAND (NOT ?) WHERE ID = ?")
            Execute(sql, status, recordId)
            Dim row = RawData.CV_Videos.FindByID(recordId)
            If row IsNot Nothing Then
                row.HomeStatus = If(value, row.HomeStatus Or status, row.HomeStatus And Not status)
                row.AcceptChanges()
            End If
        End Sub

        Public Sub UpdateRecordHomeLinks(ByVal recordId As Integer, ByVal directLink As String, ByVal htmlLink As String)
            Execute("UPDATE CV_Videos SET HomeURL = ?, HomeEmbeddedLink = ? WHERE ID = ?", directLink, htmlLink, recordId)
        End Sub

        Public Sub UpdateResourceChecksum(ByVal resourceId As Integer, ByVal checksum As String)
            Execute("UPDATE CV_Resources SET Checksum = ? WHERE ID = ?", checksum, resourceId)
        End Sub

        Private Sub Execute(ByVal sql As String, ByVal ParamArray values() As Object)
            Using connection As New OleDbConnection("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & DatabaseFilePath)
                connection.Open()
                Using command As New OleDbCommand(sql, connection)
                    For Each value In values
                        command.Parameters.AddWithValue("?", If(value, DBNull.Value))
                    Next
                    command.ExecuteNonQuery()
                End Using
            End Using
        End Sub

#End Region

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso database IsNot Nothing Then
                database.Dispose()
                database = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>
    ''' Hands out one loaded library data source. GetLibraryDataSource(True), or the first call,
    ''' loads a new source from the library database (within LoadTimeout milliseconds) and
    ''' raises DataSourceChanging with it before it replaces the current one, then
    ''' DataSourceChanged.
    ''' </summary>
    Public Class LibraryDataProvider(Of T As {Class, New})

        Public Class DataSourceChangingEventArgs
            Inherits EventArgs

            Public Property NewDataSource As T
        End Class

        Public Class DataSourceChangedEventArgs
            Inherits EventArgs

            Public Property DataSource As T
        End Class

        Private current As T
        Private ReadOnly syncRoot As New Object

        Public Event DataSourceChanging As EventHandler(Of DataSourceChangingEventArgs)
        Public Event DataSourceChanged As EventHandler(Of DataSourceChangedEventArgs)

        Public Sub New()
        End Sub

        Public Property LoadTimeout As Integer = 10000

        ''' <summary>
        ''' Ticks of the last write of the library database file (0 when it is missing).
        ''' </summary>
        Public ReadOnly Property LastWriteTime As Long
            Get
                Dim filePath As String = LibraryInfo.DatabaseFilePath
                Return If(System.IO.File.Exists(filePath), System.IO.File.GetLastWriteTime(filePath).Ticks, 0L)
            End Get
        End Property

        Public Function GetLibraryDataSource(ByVal refresh As Boolean) As T
            SyncLock syncRoot
                If refresh OrElse current Is Nothing Then
                    Dim source = LoadDataSource()
                    OnDataSourceChanging(New DataSourceChangingEventArgs With {.NewDataSource = source})
                    current = source
                    OnDataSourceChanged(New DataSourceChangedEventArgs With {.DataSource = source})
                End If
                Return current
            End SyncLock
        End Function

        ''' <summary>
        ''' A new source; one that reads the library tables (CvdbReaderFromDataSet) is filled from
        ''' the library server's database.
        ''' </summary>
        Private Function LoadDataSource() As T
            Dim source As New T()
            Dim reader = TryCast(source, CvdbReaderFromDataSet)
            If reader IsNot Nothing Then
                Dim databasePath As String
                Using netEx As New CvNetEx()
                    databasePath = netEx.GetLibraryServerDatabasePath()
                    reader.BinaryDirPath = netEx.GetLibraryServerDataPath()
                    reader.LocalCacheDirPath = netEx.GetLibraryServerLocalCachePath()
                End Using
                Dim load = Task.Run(Sub() reader.LoadLibraryContent(databasePath))
                If Not load.Wait(LoadTimeout) Then Throw New TimeoutException(String.Format("The library database {0} did not load within {1} ms.", databasePath, LoadTimeout))
            End If
            Return source
        End Function

        Protected Overridable Sub OnDataSourceChanging(ByVal e As DataSourceChangingEventArgs)
            RaiseEvent DataSourceChanging(Me, e)
        End Sub

        Protected Overridable Sub OnDataSourceChanged(ByVal e As DataSourceChangedEventArgs)
            RaiseEvent DataSourceChanged(Me, e)
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Data.Local.Controllers

    ''' <summary>
    ''' Status bits the online service sets on a record.
    ''' </summary>
    Public Class SynchronizationStatus
        Public Const Synchronized As Integer = CvDbConstants.HomeStatus.Synchronized
        Public Const UploadCompleted As Integer = CvDbConstants.HomeStatus.Uploaded
    End Class

End Namespace

Namespace ElvaRia.Data.Local.Models

    Public Class CvSubtitle
        Public Property ChapterNumber As Integer
        Public Property Checksum As String
        Public Property FilePath As String
    End Class

    ''' <summary>
    ''' A video online and the subtitles of its chapters.
    ''' </summary>
    Public Class CvVideo
        Public Property ID As Integer
        Public Property Title As String
        Public Property VideoGuid As String
        Public ReadOnly Property Subtitles As New List(Of CvSubtitle)
    End Class

End Namespace
