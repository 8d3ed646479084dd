Imports System.Data
Imports FenviNor

Namespace ElvaRia.Data.Local

    ''' <summary>
    ''' A library data source the program reads and writes: RawData (the loaded tables) plus the
    ''' database file it came from.
    ''' </summary>
    Public Interface ILibraryDataSource
        ReadOnly Property RawData As ElvaRiaVideo
        Property DatabaseFilePath As String
    End Interface

    ''' <summary>
    ''' Removes the binary files (video chapters) of synchronised records from the library
    ''' while their records stay, when the library allows it (RemoveBinaryData).
    ''' </summary>
    Public Interface ILibraryContentDeleter
        Function IsBinaryDeletionEnabled() As Boolean
        Function IsBinaryDeleted(ByVal recordId As Integer) As Boolean
        Function IsBinaryReadyToDelete(ByVal recordId As Integer) As Boolean
        Sub BeginDeletion(ByVal state As LibraryContentDeletionState)
        ''' <summary>The deletion still pending (Nothing when there is none).</summary>
        Function GetState() As LibraryContentDeletionState
        ''' <summary>Starts or resumes the deletion of state's records.</summary>
        Sub Delete(ByVal state As LibraryContentDeletionState)
        ''' <summary>Stops a deletion in progress.</summary>
        Sub EndDeletion()
    End Interface

    ''' <summary>The records whose binary files a deletion removes.</summary>
    Public Class LibraryContentDeletionState
        Public Property RecordIds As Integer()
    End Class

    Partial Public Class LibraryDataSource
        Implements ILibraryDataSource

        ''' <summary>The library database (CVDB.mdb) the tables are loaded from and written to.</summary>
        Public Property DatabaseFilePath As String Implements ILibraryDataSource.DatabaseFilePath

        Public ReadOnly Property RawDataOfSource As ElvaRiaVideo Implements ILibraryDataSource.RawData
            Get
                Return RawData
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The library data source of the publisher: RawData is kept in step with the database
    ''' directly. Every Load* call replaces the rows it reads, every Add*/Update*/Remove* call
    ''' changes RawData and writes that change to the database at once (new IDs come back from
    ''' the database's AutoNumber).
    ''' </summary>
    Public Class DirectLibraryDataSource
        Inherits LibraryDataSource

        Private ReadOnly parentProvider As IServiceProvider

        Public Sub New()
        End Sub

        Public Sub New(ByVal parentProvider As IServiceProvider)
            Me.parentProvider = parentProvider
        End Sub

#Region "Loading"

        Public Sub LoadAllLibraryContent()
            LoadLibraryContent(DatabaseFilePath)
        End Sub

        Public Sub LoadCategoryContent()
            Reload(RawData.CV_Categories, Function(row) True, "SELECT * FROM CV_Categories;")
        End Sub

        ''' <summary>All records' own rows (after records were added outside this source).</summary>
        Public Sub LoadRecordBriefContent()
            Reload(RawData.CV_Videos, Function(row) True, "SELECT * FROM CV_Videos;")
        End Sub

        ''' <summary>The record's own row and its main items (chapters, audio, images, episodes, files).</summary>
        Public Sub LoadRecordBriefContent(ByVal recordId As Integer, ByVal objectType As ClkPackage.ObjectType)
            Reload(RawData.CV_Videos, Function(row) CInt(row("ID")) = recordId, "SELECT * FROM CV_Videos WHERE ID=?;", recordId)
            Select Case objectType
                Case ClkPackage.ObjectType.Video
                    LoadVideoChapter(recordId)
                Case ClkPackage.ObjectType.Audio
                    LoadAudioChapter(recordId)
                Case ClkPackage.ObjectType.ImageCollection
                    LoadImageFile(recordId)
                Case ClkPackage.ObjectType.PodcastEpisodes
                    LoadPodcastEpisode(recordId)
                Case ClkPackage.ObjectType.LearningObject
                    Reload(RawData.CV_LearningObjectFiles, Function(row) CInt(row("LearningObjectID")) = recordId, "SELECT * FROM CV_LearningObjectFiles WHERE LearningObjectID=?;", recordId)
            End Select
        End Sub

        ''' <summary>The brief content plus the record's resources and tags.</summary>
        Public Sub LoadRecordContent(ByVal recordId As Integer, ByVal objectType As ClkPackage.ObjectType)
            LoadRecordBriefContent(recordId, objectType)
            LoadResource(recordId)
            Reload(RawData.CV_TagMaps, Function(row) CInt(row("VideoID")) = recordId, "SELECT * FROM CV_TagMaps WHERE VideoID=?;", recordId)
            Reload(RawData.CV_Tags, Function(row) True, "SELECT * FROM CV_Tags;")
        End Sub

        Public Sub LoadRecordHomeStatus(ByVal recordId As Integer)
            ReloadColumn(recordId, "HomeStatus")
        End Sub

        Public Sub LoadRecordHomeDirectLink(ByVal recordId As Integer)
            ReloadColumn(recordId, "HomeURL")
            ReloadColumn(recordId, "HomeEmbeddedLink")
        End Sub

        Public Sub LoadVideoChapter(ByVal recordId As Integer)
            Reload(RawData.CV_VideoChapters, Function(row) CInt(row("VideoID")) = recordId, "SELECT * FROM CV_VideoChapters WHERE VideoID=?;", recordId)
        End Sub

        Public Sub LoadAudioChapter(ByVal recordId As Integer)
            Reload(RawData.CV_AudioChapters, Function(row) CInt(row("AudioID")) = recordId, "SELECT * FROM CV_AudioChapters WHERE AudioID=?;", recordId)
        End Sub

        Public Sub LoadImageFile(ByVal recordId As Integer)
            Reload(RawData.CV_ImageFiles, Function(row) CInt(row("ImageID")) = recordId, "SELECT * FROM CV_ImageFiles WHERE ImageID=?;", recordId)
        End Sub

        Public Sub LoadPodcastEpisode(ByVal channelId As Integer)
            Reload(RawData.CV_PodcastEpisodes, Function(row) CInt(row("VideoID")) = channelId, "SELECT * FROM CV_PodcastEpisodes WHERE VideoID=?;", channelId)
        End Sub

        Public Sub LoadResource(ByVal recordId As Integer)
            Reload(RawData.CV_Resources, Function(row) CInt(row("VideoID")) = recordId, "SELECT * FROM CV_Resources WHERE VideoID=?;", recordId)
        End Sub

        Public Sub LoadResourceItem(ByVal resourceId As Integer)
            Reload(RawData.CV_Resources, Function(row) CInt(row("ID")) = resourceId, "SELECT * FROM CV_Resources WHERE ID=?;", resourceId)
        End Sub

        ''' <summary>Drops the rows that match from the table and reads them again from the database.</summary>
        Private Sub Reload(ByVal table As DataTable, ByVal match As Func(Of DataRow, Boolean), ByVal sql As String, ByVal ParamArray values() As Object)
            Dim fresh As New DataSet()
            Using conn As New Database(DatabaseFilePath)
                conn.Fill(fresh, table.TableName, sql, values)
            End Using
            For Each row As DataRow In table.Rows.Cast(Of DataRow)().Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso match(r)).ToList()
                table.Rows.Remove(row)
            Next
            If fresh.Tables.Contains(table.TableName) Then
                table.Merge(fresh.Tables(table.TableName), False, MissingSchemaAction.Ignore)
            End If
            table.AcceptChanges()
        End Sub

        Private Sub ReloadColumn(ByVal recordId As Integer, ByVal columnName As String)
            Dim row As DataRow = FindRow(RawData.CV_Videos, recordId)
            If row Is Nothing Then Return
            Dim fresh As New DataSet()
            Using conn As New Database(DatabaseFilePath)
                conn.Fill(fresh, "CV_Videos", String.Format("SELECT [{0}] FROM CV_Videos WHERE ID=?;", columnName), recordId)
            End Using
            row(columnName) = If(fresh.Tables(0).Rows.Count = 0, DBNull.Value, fresh.Tables(0).Rows(0)(0))
            row.AcceptChanges()
        End Sub

#End Region

#Region "Queries over the loaded tables"

        Public Function GetCategoryPermission(ByVal categoryId As Integer) As Integer
            Dim row As DataRow = FindRow(RawData.CV_Categories, categoryId)
            Return If(row Is Nothing OrElse row.IsNull("PermissionValue"), 0, CInt(row("PermissionValue")))
        End Function

        Public Function GetCategoryHomeStatus(ByVal categoryId As Integer) As Integer
            Dim row As DataRow = FindRow(RawData.CV_Categories, categoryId)
            Return If(row Is Nothing OrElse row.IsNull("HomeStatus"), 0, CInt(row("HomeStatus")))
        End Function

        Public Function GetAudioChapterExtensions(ByVal recordId As Integer) As List(Of String)
            Return RawData.CV_AudioChapters.Where(Function(row) row.AudioID = recordId AndAlso Not row.IsNull("FileExtension")).Select(Function(row) row.FileExtension).ToList()
        End Function

        Public ReadOnly Property CountAudiosAndVideos As Integer
            Get
                Return RawData.CV_Videos.AsEnumerable().Count(Function(row) IsAudioOrVideo(row))
            End Get
        End Property

        ''' <summary>Audio and video records whose HomeStatus has the Synchronized flag.</summary>
        Public ReadOnly Property CountSyncedAudiosAndVideos As Integer
            Get
                Return RawData.CV_Videos.AsEnumerable().Count(Function(row) IsAudioOrVideo(row) AndAlso Not row.IsNull("HomeStatus") AndAlso (row.HomeStatus And ClkPackage.HomeStatuses.Synchronized) <> 0)
            End Get
        End Property

        Private Shared Function IsAudioOrVideo(ByVal row As ElvaRiaVideo.CV_VideosRow) As Boolean
            If row.IsNull("ObjectTypeID") Then Return False
            Return row.ObjectTypeID = ClkPackage.ObjectType.Video OrElse row.ObjectTypeID = ClkPackage.ObjectType.Audio
        End Function

        Public Function IsVideoChapterTitleChanged(ByVal chapterId As Integer, ByVal title As String) As Boolean
            Return IsValueChanged(RawData.CV_VideoChapters, chapterId, "ChapterTitle", title)
        End Function

        Public Function IsAudioChapterTitleChanged(ByVal chapterId As Integer, ByVal title As String) As Boolean
            Return IsValueChanged(RawData.CV_AudioChapters, chapterId, "ChapterTitle", title)
        End Function

        Public Function IsImageFileTitleChanged(ByVal imageId As Integer, ByVal title As String) As Boolean
            Return IsValueChanged(RawData.CV_ImageFiles, imageId, "ImageTitle", title)
        End Function

        Public Function IsResourceTitleChanged(ByVal resourceId As Integer, ByVal title As String) As Boolean
            Return IsValueChanged(RawData.CV_Resources, resourceId, "ResourceTitle", title)
        End Function

        Private Shared Function IsValueChanged(ByVal table As DataTable, ByVal id As Integer, ByVal columnName As String, ByVal value As String) As Boolean
            Dim row As DataRow = FindRow(table, id)
            If row Is Nothing Then Return True
            Return Not String.Equals(If(row.IsNull(columnName), String.Empty, CStr(row(columnName))), If(value, String.Empty), StringComparison.Ordinal)
        End Function

        ''' <summary>True when the chapters' numbers are not 1, 2, 3 ... in order.</summary>
        Public Function DoesNeedToSortVideoChapterOrder(ByVal recordId As Integer) As Boolean
            Dim numbers = RawData.CV_VideoChapters.Where(Function(row) row.VideoID = recordId).OrderBy(Function(row) row.ChapterNumber).ThenBy(Function(row) row.ID).Select(Function(row) row.ChapterNumber).ToList()
            Return Not IsSequence(numbers)
        End Function

        Public Function DoesNeedToSortResourceOrder(ByVal recordId As Integer) As Boolean
            Dim numbers = RawData.CV_Resources.Where(Function(row) row.VideoID = recordId).Select(Function(row) If(row.IsNull("ResourceOrder"), 0, row.ResourceOrder)).OrderBy(Function(n) n).ToList()
            Return Not IsSequence(numbers)
        End Function

        Private Shared Function IsSequence(ByVal numbers As List(Of Integer)) As Boolean
            For index As Integer = 0 To numbers.Count - 1
                If numbers(index) <> index + 1 Then Return False
            Next
            Return True
        End Function

#End Region

#Region "Writing"

        Public Function AddNewCategory(ByVal parentId As Integer, ByVal title As String, ByVal permissionValue As Integer, ByVal objectTypeId As Integer) As Integer
            Dim row = RawData.CV_Categories.NewCV_CategoriesRow()
            row.ParentID = parentId
            row.CategoryTitle = title
            row.PermissionValue = permissionValue
            row.HomeStatus = GetCategoryHomeStatus(parentId)
            row.ObjectTypeID = objectTypeId
            Return Insert(RawData.CV_Categories, row)
        End Function

        Public Function AddVideoChapter(ByVal recordId As Integer, ByVal chapterNumber As Integer, ByVal chapterTime As Integer, ByVal title As String,
                                        ByVal extension As String, ByVal fileSize As Long, ByVal permissionValue As Integer, ByVal checksum As String,
                                        ByVal subtitleAvailable As Integer, ByVal fileStatus As Integer) As Integer
            Dim row = RawData.CV_VideoChapters.NewCV_VideoChaptersRow()
            row.VideoID = recordId
            row.ChapterNumber = chapterNumber
            row.ChapterTime = chapterTime
            row.ChapterTitle = title
            row.FileExtension = extension
            row.FileSize = CInt(Math.Min(fileSize, Integer.MaxValue))
            row.PermissionValue = permissionValue
            row.Checksum = checksum
            row.SubtitleAvailable = subtitleAvailable
            row.FileStatus = fileStatus
            Return Insert(RawData.CV_VideoChapters, row)
        End Function

        Public Function AddAudioChapter(ByVal recordId As Integer, ByVal chapterNumber As Integer, ByVal chapterTime As Integer, ByVal title As String,
                                        ByVal extension As String, ByVal fileSize As Long, ByVal permissionValue As Integer, ByVal checksum As String,
                                        ByVal fileStatus As Integer) As Integer
            Dim row = RawData.CV_AudioChapters.NewCV_AudioChaptersRow()
            row.AudioID = recordId
            row.ChapterNumber = chapterNumber
            row.ChapterTime = chapterTime
            row.ChapterTitle = title
            row.FileExtension = extension
            row.FileSize = CInt(Math.Min(fileSize, Integer.MaxValue))
            row.PermissionValue = permissionValue
            row.Checksum = checksum
            row.FileStatus = fileStatus
            Return Insert(RawData.CV_AudioChapters, row)
        End Function

        ''' <summary>Filename holds the resource's extension; the stored file is named ID + extension.</summary>
        Public Function AddResource(ByVal recordId As Integer, ByVal order As Integer, ByVal title As String, ByVal extension As String,
                                    ByVal fileSize As Long, ByVal permissionValue As Integer, ByVal checksum As String) As Integer
            Dim row = RawData.CV_Resources.NewCV_ResourcesRow()
            row.VideoID = recordId
            row.ResourceOrder = order
            row.ResourceTitle = title
            row.Filename = extension
            row.FileSize = CInt(Math.Min(fileSize, Integer.MaxValue))
            row.PermissionValue = permissionValue
            row.Checksum = checksum
            Return Insert(RawData.CV_Resources, row)
        End Function

        Public Sub UpdateCategoryTitle(ByVal categoryId As Integer, ByVal title As String)
            UpdateValue(RawData.CV_Categories, categoryId, "CategoryTitle", title)
        End Sub

        Public Sub UpdateRecordTitle(ByVal recordId As Integer, ByVal title As String)
            UpdateValue(RawData.CV_Videos, recordId, "VideoTitle", title)
        End Sub

        Public Sub UpdateVideoChapterTitle(ByVal chapterId As Integer, ByVal title As String)
            UpdateValue(RawData.CV_VideoChapters, chapterId, "ChapterTitle", title)
        End Sub

        Public Sub UpdateAudioChapterTitle(ByVal chapterId As Integer, ByVal title As String)
            UpdateValue(RawData.CV_AudioChapters, chapterId, "ChapterTitle", title)
        End Sub

        Public Sub UpdateImageFileTitle(ByVal imageId As Integer, ByVal title As String)
            UpdateValue(RawData.CV_ImageFiles, imageId, "ImageTitle", title)
        End Sub

        Public Sub UpdateResourceTitle(ByVal resourceId As Integer, ByVal title As String)
            UpdateValue(RawData.CV_Resources, resourceId, "ResourceTitle", title)
        End Sub

        ''' <summary>Sets or clears status bits of a record's HomeStatus.</summary>
        Public Sub UpdateRecordHomeStatus(ByVal recordId As Integer, ByVal status As Integer, ByVal value As Boolean)
            Dim row = CType(FindRow(RawData.CV_Videos, recordId), ElvaRiaVideo.CV_VideosRow)
            Dim current As Integer = If(row Is Nothing OrElse row.IsNull("HomeStatus"), 0, row.HomeStatus)
            UpdateValue(RawData.CV_Videos, recordId, "HomeStatus", If(value, current Or status, current And Not status))
        End Sub

        Public Sub UpdateVideoChapterSubtitle(ByVal chapterId As Integer, ByVal subtitleAvailable As Boolean)
            UpdateValue(RawData.CV_VideoChapters, chapterId, "SubtitleAvailable", If(subtitleAvailable, 1, 0))
        End Sub

        ''' <summary>Renumbers the record's chapters 1, 2, 3 ... in their current order.</summary>
        Public Sub SortVideoChapterOrder(ByVal recordId As Integer)
            Dim rows = RawData.CV_VideoChapters.Where(Function(row) row.VideoID = recordId).OrderBy(Function(row) row.ChapterNumber).ThenBy(Function(row) row.ID).ToList()
            For index As Integer = 0 To rows.Count - 1
                If rows(index).ChapterNumber <> index + 1 Then rows(index).ChapterNumber = index + 1
            Next
            Save(RawData.CV_VideoChapters)
        End Sub

        Public Sub SortResourceOrder(ByVal recordId As Integer)
            Dim rows = RawData.CV_Resources.Where(Function(row) row.VideoID = recordId).OrderBy(Function(row) If(row.IsNull("ResourceOrder"), 0, row.ResourceOrder)).ThenBy(Function(row) row.ID).ToList()
            For index As Integer = 0 To rows.Count - 1
                If rows(index).IsNull("ResourceOrder") OrElse rows(index).ResourceOrder <> index + 1 Then rows(index).ResourceOrder = index + 1
            Next
            Save(RawData.CV_Resources)
        End Sub

        ''' <summary>Moves a category under another one; it and everything below it take the new permission and home status.</summary>
        Public Sub MoveCategory(ByVal categoryId As Integer, ByVal destinationCategoryId As Integer, ByVal permissionValue As Integer, ByVal homeStatus As Integer)
            Dim row = CType(FindRow(RawData.CV_Categories, categoryId), ElvaRiaVideo.CV_CategoriesRow)
            If row Is Nothing Then Throw New ArgumentException(String.Format("Category {0} is not loaded.", categoryId))
            row.ParentID = destinationCategoryId
            row.PermissionValue = permissionValue
            row.HomeStatus = homeStatus
            For Each childId In RawData.CV_Categories.Where(Function(c) c.RowState <> DataRowState.Deleted AndAlso c.ParentID = categoryId).Select(Function(c) c.ID).ToList()
                MoveCategory(childId, categoryId, permissionValue, homeStatus)
            Next
            Save(RawData.CV_Categories)
            ApplyToRecordsOf(categoryId, permissionValue)
        End Sub

        ''' <summary>Moves one record into a category, with the category's permission.</summary>
        Public Sub MoveRecord(ByVal recordId As Integer, ByVal destinationCategoryId As Integer, ByVal permissionValue As Integer)
            Dim record = CType(FindRow(RawData.CV_Videos, recordId), ElvaRiaVideo.CV_VideosRow)
            If record Is Nothing Then Throw New ArgumentException(String.Format("Record {0} is not loaded.", recordId))
            record.CategoryID = destinationCategoryId
            record.PermissionValue = permissionValue
            Save(RawData.CV_Videos)
        End Sub

        ''' <summary>Deletes an (emptied) category.</summary>
        Public Sub RemoveCategory(ByVal categoryId As Integer)
            DeleteRow(RawData.CV_Categories, categoryId)
        End Sub

        ''' <summary>Moves the records of a category into another category, with its permission.</summary>
        Public Sub MoveRecordContent(ByVal categoryId As Integer, ByVal destinationCategoryId As Integer, ByVal permissionValue As Integer, ByVal homeStatus As Integer)
            For Each record In RawData.CV_Videos.Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso r.CategoryID = categoryId).ToList()
                record.CategoryID = destinationCategoryId
            Next
            Save(RawData.CV_Videos)
            ApplyToRecordsOf(destinationCategoryId, permissionValue)
        End Sub

        Private Sub ApplyToRecordsOf(ByVal categoryId As Integer, ByVal permissionValue As Integer)
            For Each record In RawData.CV_Videos.Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso r.CategoryID = categoryId).ToList()
                record.PermissionValue = permissionValue
            Next
            Save(RawData.CV_Videos)
        End Sub

        Public Sub CopyRecordTags(ByVal sourceRecordId As Integer, ByVal targetRecordId As Integer)
            For Each map In RawData.CV_TagMaps.Where(Function(m) m.RowState <> DataRowState.Deleted AndAlso m.VideoID = sourceRecordId).ToList()
                Dim copy = RawData.CV_TagMaps.NewCV_TagMapsRow()
                copy.TagID = map.TagID
                copy.VideoID = targetRecordId
                RawData.CV_TagMaps.AddCV_TagMapsRow(copy)
            Next
            Save(RawData.CV_TagMaps)
        End Sub

        ''' <summary>Removes tags no record uses any more.</summary>
        Public Sub TidyTags()
            Dim usedTagIds = New HashSet(Of Integer)(RawData.CV_TagMaps.Where(Function(m) m.RowState <> DataRowState.Deleted).Select(Function(m) m.TagID))
            For Each tag In RawData.CV_Tags.Where(Function(t) t.RowState <> DataRowState.Deleted AndAlso Not usedTagIds.Contains(t.ID)).ToList()
                tag.Delete()
            Next
            Save(RawData.CV_Tags)
        End Sub

        Public Sub RemoveVideoChapter(ByVal chapterId As Integer)
            DeleteRow(RawData.CV_VideoChapters, chapterId)
        End Sub

        Public Sub RemoveAudioChapter(ByVal chapterId As Integer)
            DeleteRow(RawData.CV_AudioChapters, chapterId)
        End Sub

        Public Sub RemoveImageFile(ByVal imageId As Integer)
            DeleteRow(RawData.CV_ImageFiles, imageId)
        End Sub

        Public Sub RemoveResource(ByVal resourceId As Integer)
            DeleteRow(RawData.CV_Resources, resourceId)
        End Sub

        ''' <summary>Deletes the record and all rows that belong to it (not its files).</summary>
        Public Sub RemoveRecordContent(ByVal recordId As Integer, ByVal objectType As ClkPackage.ObjectType)
            DeleteRows(RawData.CV_VideoChapters, Function(r) CInt(r("VideoID")) = recordId)
            DeleteRows(RawData.CV_AudioChapters, Function(r) CInt(r("AudioID")) = recordId)
            DeleteRows(RawData.CV_ImageFiles, Function(r) CInt(r("ImageID")) = recordId)
            DeleteRows(RawData.CV_LearningObjectFiles, Function(r) CInt(r("LearningObjectID")) = recordId)
            DeleteRows(RawData.CV_PodcastEpisodes, Function(r) CInt(r("VideoID")) = recordId)
            DeleteRows(RawData.CV_Resources, Function(r) CInt(r("VideoID")) = recordId)
            DeleteRows(RawData.CV_TagMaps, Function(r) CInt(r("VideoID")) = recordId)
            DeleteRow(RawData.CV_Videos, recordId)
        End Sub

        Private Shared Function FindRow(ByVal table As DataTable, ByVal id As Integer) As DataRow
            Return table.Rows.Cast(Of DataRow)().FirstOrDefault(Function(r) r.RowState <> DataRowState.Deleted AndAlso CInt(r("ID")) = id)
        End Function

        Private Function Insert(ByVal table As DataTable, ByVal row As DataRow) As Integer
            table.Rows.Add(row)
            Save(table)
            Return CInt(row("ID"))
        End Function

        Private Sub UpdateValue(ByVal table As DataTable, ByVal id As Integer, ByVal columnName As String, ByVal value As Object)
            Dim row As DataRow = FindRow(table, id)
            If row Is Nothing Then Throw New ArgumentException(String.Format("Row {0} of {1} is not loaded.", id, table.TableName))
            row(columnName) = value
            Save(table)
        End Sub

        Private Sub DeleteRow(ByVal table As DataTable, ByVal id As Integer)
            Dim row As DataRow = FindRow(table, id)
            If row Is Nothing Then Return
            row.Delete()
            Save(table)
        End Sub

        Private Sub DeleteRows(ByVal table As DataTable, ByVal match As Func(Of DataRow, Boolean))
            Dim rows = table.Rows.Cast(Of DataRow)().Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso match(r)).ToList()
            If rows.Count = 0 Then Return
            rows.ForEach(Sub(r) r.Delete())
            Save(table)
        End Sub

        ''' <summary>Writes the table's pending rows; inserted rows get their AutoNumber ID back.</summary>
        Private Sub Save(ByVal table As DataTable)
            Using conn As New Database(DatabaseFilePath) With {.PrimaryKey = "ID"}
                conn.Update(RawData, table.TableName)
            End Using
            table.AcceptChanges()
        End Sub

#End Region

    End Class

End Namespace
