Imports System.Linq
Imports ElvaRia.Data.Local
Imports FenviNor


''' <summary>
''' These extensions fill or save tables of the shared RawData DataSet. Each public call opens its
''' own Database on DatabaseFilePath and disposes it before returning.
''' </summary>
Friend Module LibraryDataSourceUpdateExtension

    <System.Runtime.CompilerServices.Extension()>
    Public Sub LoadCategoryDetails(ByVal datasource As LibraryDataSource, ByVal categoryID As Integer)
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            Dim strSQL As String = Nothing
            ' The Integer is formatted straight into the SQL text, so only digits and a minus sign
            ' can reach the query.
            strSQL = String.Format("SELECT * FROM CV_Categories WHERE ID={0};", categoryID)
            conn.Fill(rawData, "CV_Categories", strSQL)
        End Using
        ' The write-time update runs after the connection is disposed, so it happens only if the
        ' Fill did not throw.
        LibraryDataSourceUpdateExtension.UpdateDataSourceLastWriteTime(datasource)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub LoadCategoryDetails(ByVal datasource As LibraryDataSource)
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            Dim strSQL As String = Nothing
            strSQL = "SELECT * FROM CV_Categories;"
            conn.Fill(rawData, "CV_Categories", strSQL)
        End Using
        LibraryDataSourceUpdateExtension.UpdateDataSourceLastWriteTime(datasource)
    End Sub

    '''<summary>LoadRecordDetails(datasource, recordId) - Only loads 100% VideoInformation from passed in recordId.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub LoadRecordDetails(ByVal datasource As LibraryDataSource, ByVal recordId As Integer)
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            'Below is Record Information (Classic)
            LoadRecordInfo(datasource, recordId, conn)
        End Using
        LibraryDataSourceUpdateExtension.UpdateDataSourceLastWriteTime(datasource)
    End Sub

    '''<summary>LoadRecordDetails(datasource) - Loads ALL recordInformation.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub LoadRecordDetails(ByVal datasource As LibraryDataSource)
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            Dim strSQL As String = Nothing
            ' This loads every row of CV_Videos, unlike the overload that takes a recordId.
            strSQL = "SELECT * FROM CV_Videos;"
            conn.Fill(rawData, "CV_Videos", strSQL)
        End Using
        LibraryDataSourceUpdateExtension.UpdateDataSourceLastWriteTime(datasource)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub LoadRecordFullDetails(ByVal datasource As LibraryDataSource, ByVal recordId As Integer)
        Dim rawData As DataSet = datasource.RawData
        ' One connection serves the video, series and tag queries, and the tag query depends on
        ' the maps loaded just before it.
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            'Below is Record Information (Classic)
            LoadRecordInfo(datasource, recordId, conn)

            ' The video row must already be in CV_Videos, which is why LoadRecordInfo runs first.
            ' If the database has no such ID, this is Nothing and series and tags are skipped.
            Dim movieInfoRow As ElvaRiaVideo.CV_VideosRow = datasource.RawData.CV_Videos.FirstOrDefault(Function(r) (r.ID = recordId))

            If movieInfoRow IsNot Nothing Then
                'Loading Series Information only if SeriesID is not 0
                LoadSeriesInfo(datasource, movieInfoRow.SeriesID, conn)
                ' Loads the Tag info linked to the episode
                LoadTagInfo(datasource, recordId, conn)
            End If
        End Using

        LibraryDataSourceUpdateExtension.UpdateDataSourceLastWriteTime(datasource)
    End Sub

    ''' <summary>
    ''' LoadVideoDetails(datasource, videoId) - Only loads 100% VideoInformation from the passed in videoId.
    ''' </summary>
    ''' <param name="datasource">The datasource to put the information in.</param>
    ''' <param name="videoId">The videoId to load the information from.</param>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Sub LoadVideoDetails(ByVal datasource As LibraryDataSource, ByVal videoId As Integer)
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            'Below is Record Information (Classic)
            LoadRecordInfo(datasource, videoId, conn)

            ' The row is read after LoadRecordInfo so SeriesID reflects the database. If no row
            ' exists, series and tags are skipped, but chapters and resources are still queried by
            ' videoId.
            Dim videoInfoRow As ElvaRiaVideo.CV_VideosRow = datasource.RawData.CV_Videos.FirstOrDefault(Function(r) (r.ID = videoId))

            If videoInfoRow IsNot Nothing Then
                'Loading Series Information only if SeriesID is not 0
                LoadSeriesInfo(datasource, videoInfoRow.SeriesID, conn)
                ' Loads the Tag info linked to the episode
                LoadTagInfo(datasource, videoId, conn)
            End If

            Dim strSQL As String = Nothing
            'Loads the Video chapters
            strSQL = String.Format("SELECT * FROM CV_VideoChapters WHERE VideoID={0};", videoId)
            conn.Fill(rawData, "CV_VideoChapters", strSQL)
            'Loads the Resources
            strSQL = String.Format("SELECT * FROM CV_Resources WHERE VideoID={0};", videoId)
            conn.Fill(rawData, "CV_Resources", strSQL)
        End Using
        LibraryDataSourceUpdateExtension.UpdateDataSourceLastWriteTime(datasource)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub LoadAudioChapterDetails(ByVal datasource As LibraryDataSource, ByVal recordId As Integer)
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            Dim strSQL As String = String.Format("SELECT * FROM CV_AudioChapters WHERE AudioID={0};", recordId)
            conn.Fill(rawData, datasource.RawData.CV_AudioChapters.TableName, strSQL)
        End Using
        LibraryDataSourceUpdateExtension.UpdateDataSourceLastWriteTime(datasource)
    End Sub

    ''' <summary>
    ''' Loads an Audio Chapter.  recordID must be specified.  If audioId is specified and > 0, 
    ''' it will only load that specific record; otherwise it will load all recordIDs chapters.
    ''' </summary>
    ''' <param name="datasource">The datasource to put the information in.</param>
    ''' <param name="recordId">The main recordId</param>
    ''' <param name="audioId">The specific audioId or 0 to load all.</param>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Sub LoadAudioChapterDetails(ByVal datasource As LibraryDataSource, ByVal recordId As Integer, ByVal audioId As Integer)
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            Dim strSQL As String = Nothing
            ' A positive audioId selects one chapter by its own ID and recordId is ignored. 0 or a
            ' negative value loads every chapter whose AudioID is recordId.
            If audioId > 0 Then
                strSQL = String.Format("SELECT * FROM CV_AudioChapters WHERE ID={0};", audioId)
            Else
                strSQL = String.Format("SELECT * FROM CV_AudioChapters WHERE AudioID={0};", recordId)
            End If
            conn.Fill(rawData, datasource.RawData.CV_AudioChapters.TableName, strSQL)
        End Using
        LibraryDataSourceUpdateExtension.UpdateDataSourceLastWriteTime(datasource)
    End Sub

    <System.Runtime.CompilerServices.Extension()> _
    Public Sub LoadImageFileDetails(ByVal datasource As LibraryDataSource, ByVal imageCollectionId As Integer)
        ' no filtering by image id to get all images corresponding to the given image collection id
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            Dim strSQL As String = Nothing
            strSQL = String.Format("SELECT * FROM CV_ImageFiles WHERE ImageID={0};", imageCollectionId)
            conn.Fill(rawData, datasource.RawData.CV_ImageFiles.TableName, strSQL)
        End Using
        LibraryDataSourceUpdateExtension.UpdateDataSourceLastWriteTime(datasource)
    End Sub

    <System.Runtime.CompilerServices.Extension()> _
    Public Sub LoadImageFileDetails(ByVal datasource As LibraryDataSource, ByVal imageCollectionId As Integer, ByVal imageId As Integer)
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            Dim strSQL As String = Nothing
            ' A positive imageId selects one file by ID. Otherwise every file of the collection is
            ' loaded, matched on the ImageID column.
            If imageId > 0 Then
                strSQL = String.Format("SELECT * FROM CV_ImageFiles WHERE ID={0};", imageId)
            Else
                strSQL = String.Format("SELECT * FROM CV_ImageFiles WHERE ImageID={0};", imageCollectionId)
            End If
            conn.Fill(rawData, datasource.RawData.CV_ImageFiles.TableName, strSQL)
        End Using
        LibraryDataSourceUpdateExtension.UpdateDataSourceLastWriteTime(datasource)
    End Sub

    <Runtime.CompilerServices.Extension()> _
    Public Sub LoadPodcastEpisodeDetails(ByVal datasource As LibraryDataSource, ByVal podcastId As Integer)
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            Dim strSQL As String = Nothing
            ' Podcast episodes are keyed by the VideoID column, so podcastId is the parent video's
            ' ID.
            strSQL = String.Format("SELECT * FROM CV_PodcastEpisodes WHERE VideoID={0};", podcastId)
            conn.Fill(rawData, datasource.RawData.CV_PodcastEpisodes.TableName, strSQL)
        End Using
        LibraryDataSourceUpdateExtension.UpdateDataSourceLastWriteTime(datasource)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub LoadVideoChapterDetails(ByVal datasource As LibraryDataSource, ByVal recordId As Integer)
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            Dim strSQL As String = Nothing
            strSQL = String.Format("SELECT * FROM CV_VideoChapters WHERE VideoID={0};", recordId)
            conn.Fill(rawData, datasource.RawData.CV_VideoChapters.TableName, strSQL)
        End Using
        LibraryDataSourceUpdateExtension.UpdateDataSourceLastWriteTime(datasource)
    End Sub

    ''' <summary>
    ''' Loads an Video Chapter.  recordID must be specified.  If videoId is specified and > 0, 
    ''' it will only load that specific record; otherwise it will load all recordIDs chapters.
    ''' </summary>
    ''' <param name="datasource">The datasource to put the information in.</param>
    ''' <param name="recordId">The main recordId</param>
    ''' <param name="videoId">The specific videoId or 0 to load all.</param>
    ''' <remarks></remarks>
    <Runtime.CompilerServices.Extension()> _
    Public Sub LoadVideoChapterDetails(ByVal datasource As LibraryDataSource, ByVal recordId As Integer, ByVal videoId As Integer)
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            Dim strSQL As String = Nothing
            ' A positive videoId selects one chapter by ID. Otherwise every chapter of recordId is
            ' loaded, matched on the VideoID column.
            If videoId > 0 Then
                strSQL = String.Format("SELECT * FROM CV_VideoChapters WHERE ID={0};", videoId)
            Else
                strSQL = String.Format("SELECT * FROM CV_VideoChapters WHERE VideoID={0};", recordId)
            End If
            conn.Fill(rawData, datasource.RawData.CV_VideoChapters.TableName, strSQL)
        End Using
        LibraryDataSourceUpdateExtension.UpdateDataSourceLastWriteTime(datasource)
    End Sub

    <Runtime.CompilerServices.Extension()> _
    Public Sub LoadResourceDetails(ByVal datasource As LibraryDataSource, ByVal recordId As Integer)
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            Dim strSQL As String = Nothing
            strSQL = String.Format("SELECT * FROM CV_Resources WHERE VideoID={0};", recordId)
            conn.Fill(rawData, "CV_Resources", strSQL)
        End Using
        LibraryDataSourceUpdateExtension.UpdateDataSourceLastWriteTime(datasource)
    End Sub

    <Runtime.CompilerServices.Extension()> _
    Public Sub LoadResourceDetails(ByVal datasource As ILibraryDataSource, ByVal recordId As Integer, ByVal resourceId As Integer)
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            Dim strSQL As String = Nothing
            ' A positive resourceId selects one resource by ID. Otherwise every resource of
            ' recordId is loaded.
            If resourceId > 0 Then
                strSQL = String.Format("SELECT * FROM CV_Resources WHERE ID={0};", resourceId)
            Else
                strSQL = String.Format("SELECT * FROM CV_Resources WHERE VideoID={0};", recordId)
            End If
            conn.Fill(rawData, "CV_Resources", strSQL)
        End Using
    End Sub

    ''' <summary>
    ''' Loads the record information.  It fills out 100% by doing a SELECT ALL using the table and the videoId
    ''' </summary>
    ''' <param name="datasource">The datasource object for convienence</param>
    ''' <param name="videoId">The videoId to get the 100% information from</param>
    ''' <param name="dbConn">The open dbconn</param>
    ''' <remarks></remarks>
    Private Sub LoadRecordInfo(ByVal datasource As LibraryDataSource, ByVal videoId As Integer, ByVal dbConn As FenviNor.Database)
        ' The caller owns and disposes dbConn. This helper only fills CV_Videos with the single
        ' row.
        Dim rawData As DataSet = datasource.RawData
        Dim strSQL As String = Nothing
        strSQL = String.Format("SELECT * FROM CV_Videos WHERE ID={0};", videoId)
        dbConn.Fill(rawData, "CV_Videos", strSQL)
    End Sub

    ''' <summary>
    ''' Checks if SeriesID is greater than 0, call loads the SeriesInfo from the Table
    ''' </summary>
    ''' <param name="datasource">The datasource object for convienence</param>
    ''' <param name="seriesId">The seriesID to load</param>
    ''' <param name="dbConn">The open dbconn</param>
    ''' <remarks></remarks>
    Private Sub LoadSeriesInfo(ByVal datasource As LibraryDataSource, ByVal seriesId As Integer, ByVal dbConn As FenviNor.Database)
        Dim rawData As DataSet = datasource.RawData
        ' A SeriesID of 0 or less means the video has no series, so no query is issued.
        If seriesId > 0 Then
            Dim strSQL As String = Nothing
            strSQL = String.Format("SELECT * FROM CV_Series WHERE ID={0};", seriesId)
            dbConn.Fill(rawData, "CV_Series", strSQL)
        End If
    End Sub

    ''' <summary>
    ''' Loads the tag info.  First deletes the tag map rows of the record that are already held in the datasource
    ''' and accepts the changes.  Then loads each tagMap of the record from the table and makes a comma and space
    ''' seperated list of the tag id's.  The trailing comma and space are removed by using TrimEnd.
    ''' Using the comma and space list of tagIDs, an IN statement is used to create an SQL command to get the appropriate
    ''' tags for the record.
    ''' </summary>
    ''' <param name="datasource">The datasource object for convienence</param>
    ''' <param name="recordId">The videoId to load the tag info for.</param>
    ''' <param name="dbConn">The open dbconn</param>
    ''' <remarks></remarks>
    Private Sub LoadTagInfo(ByVal datasource As LibraryDataSource, ByVal recordId As Integer, ByVal dbConn As FenviNor.Database)
        ' The caller owns dbConn. The steps below must stay in order: clear the cache, fill the
        ' maps, then query the tags.
        Dim rawData As DataSet = datasource.RawData
        Dim strSQL As String = Nothing

        ' Cached tag maps of this record are deleted and then accepted, which removes them from
        ' the table instead of queuing deletes. The Fill below then adds only maps that exist in
        ' the database, so tags unlinked elsewhere drop out of the ID list built from the cache.
        Dim tagMapRows As IEnumerable(Of ElvaRiaVideo.CV_TagMapsRow) = From tagMapRow In datasource.RawData.CV_TagMaps _
                                 Where (tagMapRow.VideoID = recordId) _
                                 Select tagMapRow
        For Each tagMapRow As ElvaRiaVideo.CV_TagMapsRow In tagMapRows.ToList()
            tagMapRow.Delete()
        Next
        ' AcceptChanges acts on the whole CV_TagMaps table. Pending edits to any record's tag maps
        ' become unchanged and are no longer written by UpdateTable.
        datasource.RawData.CV_TagMaps.AcceptChanges()


        'Loading the Tag Maps based on the recordId.
        strSQL = String.Format("SELECT * FROM CV_TagMaps WHERE VideoID={0};", recordId)
        dbConn.Fill(rawData, "CV_TagMaps", strSQL)

        ' The IDs are read back from the cache after the Fill, so they include every tag map now
        ' held for the record, one TagID per row.
        Dim tagMapRowsIDs As IEnumerable(Of Integer) = From tagMapRow In datasource.RawData.CV_TagMaps _
                                                          Where (tagMapRow.VideoID = recordId) _
                                                          Select tagMapRow.TagID

        'Making CommaList of tagMapRows IDs
        Dim commaList As String = String.Empty
        For Each tagMapRowID As Integer In tagMapRowsIDs
            ' For TagIDs 3 and 7 the loop builds " 3, 7,". TrimEnd drops the trailing comma and
            ' space, giving " 3, 7". The leading space is harmless inside IN ( 3, 7).
            commaList = String.Format("{0} {1},", commaList, tagMapRowID)
        Next
        'Removing the trailing comma and spaces.
        commaList = commaList.TrimEnd(","c, " "c)

        'Loading the Tags with the given comma list.  Record can have several tags.  This will load the tag
        'table information that belongs to the Parent RecordID or VideoID
        If commaList.Length > 0 Then
            strSQL = String.Format("SELECT * FROM CV_Tags WHERE ID IN ({0});", commaList)
            dbConn.Fill(rawData, "CV_Tags", strSQL)
        End If
    End Sub

    '''<summary>UpdateCategoryDetails(datasource) - Updates the table based on the tableName from the passed in datasource.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub UpdateCategoryDetails(ByVal datasource As LibraryDataSource)
        LibraryDataSourceUpdateExtension.UpdateTable(datasource, "CV_Categories")
    End Sub

    '''<summary>UpdateRecordDetails(datasource) - Updates the table based on the tableName from the passed in datasource.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub UpdateRecordDetails(ByVal datasource As LibraryDataSource)
        LibraryDataSourceUpdateExtension.UpdateTable(datasource, "CV_Videos")
    End Sub

    '''<summary>UpdateAudioChapterDetails(datasource) - Updates the table based on the tableName from the passed in datasource.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub UpdateAudioChapterDetails(ByVal datasource As LibraryDataSource)
        LibraryDataSourceUpdateExtension.UpdateTable(datasource, "CV_AudioChapters")
    End Sub

    <Runtime.CompilerServices.Extension()> _
    Public Sub UpdateImageFileDetails(ByVal datasource As LibraryDataSource)
        LibraryDataSourceUpdateExtension.UpdateTable(datasource, "CV_ImageFiles")
    End Sub

    '''<summary>UpdateLearningObjectFileDetails(datasource) - Update the table based on the tableName from the passed in datasource.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub UpdateLearningObjectFileDetails(ByVal datasource As LibraryDataSource)
        LibraryDataSourceUpdateExtension.UpdateTable(datasource, "CV_LearningObjectFiles")
    End Sub

    <Runtime.CompilerServices.Extension()> _
    Public Sub UpdatePodcastEpisodeDetails(ByVal datasource As LibraryDataSource)
        LibraryDataSourceUpdateExtension.UpdateTable(datasource, "CV_PodcastEpisodes")
    End Sub

    '''<summary>UpdateResourceDetails(datasource) - Update the table based on the tableName from the passed in datasource.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub UpdateResourceDetails(ByVal datasource As LibraryDataSource)
        LibraryDataSourceUpdateExtension.UpdateTable(datasource, "CV_Resources")
    End Sub

    '''<summary>UpdateVideoChapterDetails(datasource) - Update the table based on the tableName from the passed in datasource.</summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Sub UpdateVideoChapterDetails(ByVal datasource As LibraryDataSource)
        LibraryDataSourceUpdateExtension.UpdateTable(datasource, "CV_VideoChapters")
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Sub DeleteSeriesInfo(ByVal datasource As ILibraryDataSource, ByVal seriesId As Integer)
        ' The series row must already be cached, for example by LoadRecordFullDetails or
        ' LoadVideoDetails. The delete is written to the database straight away through
        ' UpdateTable.
        Dim seriesRow As ElvaRiaVideo.CV_SeriesRow = datasource.RawData.CV_Series.FirstOrDefault(Function(r) (r.ID = seriesId))
        seriesRow.Delete()
        LibraryDataSourceUpdateExtension.UpdateTable(datasource, "CV_Series")
    End Sub

    '''<summary>UpdateTable(datasource, tableName) - Can be used when updating tables ONLY.  
    '''Note: conn.Update() already calls AcceptChanges()</summary>
    Private Sub UpdateTable(ByVal datasource As ILibraryDataSource, ByVal tableName As String)
        Dim rawData As DataSet = datasource.RawData
        Using conn As FenviNor.Database = New FenviNor.Database(datasource.DatabaseFilePath)
            ' This is set on a connection that exists only for this one Update call.
            conn.AcceptConcurrencyIssue = True
            conn.Update(rawData, tableName)
        End Using
    End Sub

    Public Sub UpdateDataSourceLastWriteTime(ByVal datasource As LibraryDataSource)

    End Sub

End Module
