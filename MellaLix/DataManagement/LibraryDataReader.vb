' Reads library records and their attached files from an OLE DB database into dictionaries keyed
' by database ID. LoadRecordListInTypeGroup has to run first: it builds the per-object-type record
' maps in which LoadChapterList and LoadResourceList look up each parent. Those two methods attach
' every chapter or resource both to its parent record's own dictionary and to a flat list for the
' caller. Each load opens the inherited connection, streams rows through a data reader, and closes
' the connection in a Finally block, so a failing query still releases it. Rows with a
' non-positive ID, or whose parent is not already loaded, are skipped without error.
Imports FenviNor
Imports FenviNor.ClkPackage
Imports System.Data.OleDb
Imports System.IO
Namespace DataManagement
Friend Class LibraryDataReader
    Inherits CvdbCollectionReader
    ''' <summary>
    ''' Extension given to the cached-file entry of every video chapter that has a checksum.
    ''' </summary>
    Const CACHE_FILE_EXTENSION As String = ".cache"

    ''' <summary>
    ''' Fills one inner dictionary per supported object type, keyed by record ID, from the CV_Videos
    ''' rows whose category is in categoryList. recordList is ByRef, so a Nothing argument is
    ''' replaced by a new dictionary. An existing dictionary is cleared and refilled in place, so
    ''' other holders of that reference see the new contents.
    ''' </summary>
    Public Sub LoadRecordListInTypeGroup(ByVal categoryList As Dictionary(Of Integer, CvCategory), ByRef recordList As Dictionary(Of ObjectType, Dictionary(Of Integer, CvdvRecord)))
        If (recordList Is Nothing) Then
            recordList = New Dictionary(Of ObjectType, Dictionary(Of Integer, CvdvRecord))
        Else
            recordList.Clear()
        End If
        ' Only these five types get a map. CType does not validate enum values, so a row with any
        ' other ObjectTypeID fails the ContainsKey test below and is dropped.
        recordList.Add(ObjectType.Audio, New Dictionary(Of Integer, CvdvRecord))
        recordList.Add(ObjectType.Image, New Dictionary(Of Integer, CvdvRecord))
        recordList.Add(ObjectType.LearningObject, New Dictionary(Of Integer, CvdvRecord))
        recordList.Add(ObjectType.Video, New Dictionary(Of Integer, CvdvRecord))
        recordList.Add(ObjectType.WbtExe, New Dictionary(Of Integer, CvdvRecord))

        ' The join through CV_Categories drops videos whose CategoryID matches no category row.
        Dim sqlStr As String = _
            "SELECT b.* " & _
            "FROM CV_Categories a, CV_Videos b " & _
            "WHERE a.ID = b.CategoryID " & _
            "ORDER BY b.VideoTitle, b.ID;"

        Try
            OpenConnection()
            Using sqlCmd As OleDbCommand = New OleDbCommand(sqlStr, hdlDataConn)
                Using dtrReader As OleDbDataReader = sqlCmd.ExecuteReader
                    While dtrReader.Read
                        ' If a column is not read, these zero defaults make the row fail the
                        ' positive-ID test below.
                        Dim objectTypeID As Integer = 0
                        Dim categoryID As Integer = 0
                        Dim recordID As Integer = 0
                        Dim coverImageFilename As String = String.Empty
                        Dim recordTitle As String = String.Empty
                        Dim itemCode As String = String.Empty
                        Dim globalID As Integer = 0

                        CvdbReader.TryToGetIntValue(dtrReader, "ObjectTypeID", objectTypeID)
                        CvdbReader.TryToGetIntValue(dtrReader, "CategoryID", categoryID)
                        CvdbReader.TryToGetIntValue(dtrReader, "ID", recordID)
                        CvdbReader.TryToGetStringValue(dtrReader, "CoverImageFile", coverImageFilename)
                        CvdbReader.TryToGetStringValue(dtrReader, "VideoTitle", recordTitle)
                        CvdbReader.TryToGetStringValue(dtrReader, "ItemCode", itemCode)
                        CvdbReader.TryToGetIntValue(dtrReader, "GlobalID", globalID)

                        ' A record also needs its category already present in categoryList,
                        ' because the category object is shared from there, not loaded here.
                        If (objectTypeID > 0) AndAlso (categoryID > 0) AndAlso (recordID > 0) AndAlso _
                           (recordList.ContainsKey(CType(objectTypeID, ObjectType))) AndAlso (categoryList.ContainsKey(categoryID)) Then
                            Dim hdlCategory As CvCategory = categoryList(categoryID)
                            Dim hdlRecord As CvdvRecord = New CvdvRecord() With {.Category = hdlCategory, .GlobalID = globalID, .ID = recordID, .ItemCode = itemCode, .ObjectType = CType(objectTypeID, ObjectType), .Title = recordTitle}
                            ' Only the extension of the stored cover filename is kept. For
                            ' example, "front.JPG" gives ".JPG", because Path.GetExtension
                            ' preserves case. The attached file reaches its record through Parent.
                            If (String.IsNullOrEmpty(coverImageFilename) = False) Then
                                Dim tmpAttachedFileExt As String = Path.GetExtension(coverImageFilename)
                                Dim tmpCoverImage As CvdvAttachedFile = New CvdvAttachedFile() With {.FileExtension = tmpAttachedFileExt, .Parent = hdlRecord}
                                hdlRecord.CoverImage = tmpCoverImage
                            End If
                            ' Add raises an exception if the same record ID appears twice for one
                            ' object type.
                            recordList(CType(objectTypeID, ObjectType)).Add(recordID, hdlRecord)
                        End If
                    End While
                End Using
            End Using
        Finally
            CloseConnection()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the chapters of one record type. recordList must be the inner map for that type, for
    ''' example recordList(ObjectType.Audio) after LoadRecordListInTypeGroup. chapterList is always
    ''' replaced by a new dictionary, unlike the record list above, which is reused.
    ''' </summary>
    Public Sub LoadChapterList(ByVal recordType As ObjectType, ByVal recordList As Dictionary(Of Integer, CvdvRecord), ByRef chapterList As Dictionary(Of Integer, CvdvAttachedFile))
        Dim sqlStr As String = Nothing
        Dim chapterTable As String = Nothing
        Dim parentID As String = Nothing
        ' These receive column names from GetChapterSql, not values. The chapter-number column
        ' only sets the query's sort order, because the Number assigned below is counted, not
        ' read.
        Dim chapterTitle As String = Nothing
        Dim chapterNumber As String = Nothing
        Try
            chapterList = New Dictionary(Of Integer, CvdvAttachedFile)

            sqlStr = GetChapterSql(recordType, chapterTable, parentID, chapterTitle, chapterNumber)

            OpenConnection()

            ' Maps each parent record ID to the number its next chapter will receive.
            Dim dictNumber As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)

            Using sqlCmd As OleDbCommand = New OleDbCommand(sqlStr, hdlDataConn)
                Using dtrReader As OleDbDataReader = sqlCmd.ExecuteReader
                    While dtrReader.Read
                        Dim chapterID As Integer = 0
                        Dim parentIDValue As Integer = 0
                        Dim chapterTitleValue As String = String.Empty
                        Dim chapterFileExtension As String = String.Empty

                        CvdbReader.TryToGetIntValue(dtrReader, "ID", chapterID)
                        ' parentID holds a column name such as "AudioID", so the same loop serves
                        ' every chapter table.
                        CvdbReader.TryToGetIntValue(dtrReader, parentID, parentIDValue)
                        CvdbReader.TryToGetStringValue(dtrReader, chapterTitle, chapterTitleValue)
                        CvdbReader.TryToGetStringValue(dtrReader, "FileExtension", chapterFileExtension)

                        If (chapterID > 0) AndAlso (parentIDValue > 0) AndAlso (recordList.ContainsKey(parentIDValue)) Then
                            Dim hdlRecord As CvdvRecord = recordList(parentIDValue)
                            Dim hdlChapter As CvdvAttachedFile = Nothing
                            ' Video chapters become CvdvVideoChapter so they can carry a checksum,
                            ' an optional subtitle and an optional cached file. All other types
                            ' use the plain attached file.
                            If (recordType = ObjectType.Video) Then
                                Dim subtitleAvailValue As Integer = 0
                                CvdbReader.TryToGetIntValue(dtrReader, "SubtitleAvailable", subtitleAvailValue)
                                ' Any positive SubtitleAvailable value counts as available.
                                Dim subtitleAvail As Boolean = (subtitleAvailValue > 0)
                                Dim tmpChecksum As String = String.Empty
                                CvdbReader.TryToGetStringValue(dtrReader, "Checksum", tmpChecksum)
                                Dim tmpVideoChapter As CvdvVideoChapter = _
                                    New CvdvVideoChapter() With {.Checksum = tmpChecksum}
                                If (subtitleAvail) Then
                                    ' The subtitle extension is fixed at ".srt" and is not read
                                    ' from the database.
                                    tmpVideoChapter.Subtitle = New CvdvVideoSubtitle() With {.FileExtension = ".srt", .Parent = tmpVideoChapter}
                                End If
                                ' A cached-file entry is created only when a checksum exists.
                                If (String.IsNullOrEmpty(tmpChecksum) = False) Then
                                    tmpVideoChapter.CachedFile = New CvdvCachedFile() With {.FileExtension = CACHE_FILE_EXTENSION, .Parent = tmpVideoChapter}
                                End If
                                hdlChapter = tmpVideoChapter
                            Else
                                hdlChapter = New CvdvAttachedFile
                            End If
                            hdlChapter.FileExtension = chapterFileExtension
                            hdlChapter.ID = chapterID
                            hdlChapter.Parent = hdlRecord
                            hdlChapter.Title = chapterTitleValue
                            ' The first row for a parent gets 1, and each later row gets one more.
                            ' The query sorts by parent, then stored number, then ID, so stored
                            ' numbers 3, 5, 9 for one parent become Numbers 1, 2, 3, closing any
                            ' gaps.
                            Dim tmpNumber As Integer = 1
                            If (dictNumber.ContainsKey(parentIDValue) = False) Then
                                dictNumber.Add(parentIDValue, tmpNumber)
                            End If
                            tmpNumber = dictNumber(parentIDValue)
                            hdlChapter.Number = tmpNumber
                            dictNumber(parentIDValue) = (tmpNumber + 1)
                            If (hdlRecord.Chapters Is Nothing) Then
                                hdlRecord.Chapters = New Dictionary(Of Integer, CvdvAttachedFile)
                            End If
                            ' The record's own dictionary skips a repeated chapter ID.
                            ' chapterList.Add below raises an exception instead.
                            If (hdlRecord.Chapters.ContainsKey(chapterID) = False) Then
                                hdlRecord.Chapters.Add(chapterID, hdlChapter)
                            End If
                            chapterList.Add(chapterID, hdlChapter)
                        End If
                    End While
                End Using
            End Using
        Finally
            CloseConnection()
        End Try
    End Sub

    ''' <summary>
    ''' Loads resources for records of every type. resourceList is ByVal and is cleared first, so
    ''' the caller must pass an existing dictionary, which is then filled in place. recordList is
    ''' the nested map built by LoadRecordListInTypeGroup.
    ''' </summary>
    Public Sub LoadResourceList(ByVal recordList As Dictionary(Of ObjectType, Dictionary(Of Integer, CvdvRecord)), ByVal resourceList As Dictionary(Of Integer, CvdvAttachedFile))
        Dim sqlStr As String = Nothing
        Try
            resourceList.Clear()
            ' Sorting by video, then ResourceOrder, then ID makes the counted Number below follow
            ' ResourceOrder within each video.
            sqlStr = _
                "SELECT b.ObjectTypeID, c.* " & _
                "FROM CV_Categories a, CV_Videos b, CV_Resources c " & _
                "WHERE a.ID=b.CategoryID AND b.ID=c.VideoID " & _
                "ORDER BY b.ID, c.ResourceOrder, c.ID;"
            OpenConnection()

            Dim dictNumber As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)

            Using sqlCmd As OleDbCommand = New OleDbCommand(sqlStr, hdlDataConn)
                Using dtrReader As OleDbDataReader = sqlCmd.ExecuteReader
                    While dtrReader.Read
                        Dim objectTypeID As Integer = 0
                        Dim resourceID As Integer = 0
                        Dim videoID As Integer = 0
                        Dim resourceTitle As String = String.Empty
                        Dim resourceFilename As String = String.Empty
                        Dim resourceChecksum As String = String.Empty

                        CvdbReader.TryToGetIntValue(dtrReader, "ObjectTypeID", objectTypeID)
                        CvdbReader.TryToGetIntValue(dtrReader, "ID", resourceID)
                        CvdbReader.TryToGetIntValue(dtrReader, "VideoID", videoID)
                        CvdbReader.TryToGetStringValue(dtrReader, "ResourceTitle", resourceTitle)
                        CvdbReader.TryToGetStringValue(dtrReader, "Filename", resourceFilename)
                        CvdbReader.TryToGetStringValue(dtrReader, "Checksum", resourceChecksum)

                        ' A resource is kept only if its parent was loaded under the parent's own
                        ' object type. The lookup is two-level, so a matching ID under another
                        ' type does not count.
                        If (objectTypeID > 0) AndAlso (resourceID > 0) AndAlso (videoID > 0) AndAlso _
                           (recordList.ContainsKey(CType(objectTypeID, ObjectType))) AndAlso (recordList(CType(objectTypeID, ObjectType)).ContainsKey(videoID)) Then
                            Dim hdlRecord As CvdvRecord = recordList(CType(objectTypeID, ObjectType))(videoID)
                            ' The whole Filename column value is stored in FileExtension, with no
                            ' extension extracted.
                            Dim hdlResource As CvdvAttachedFile = New CvdvAttachedFile() With {.Checksum = resourceChecksum, .FileExtension = resourceFilename, .ID = resourceID, .Parent = hdlRecord, .Title = resourceTitle}
                            ' Numbering restarts at 1 for each video, exactly as for chapters.
                            Dim tmpNumber As Integer = 1
                            If (dictNumber.ContainsKey(videoID) = False) Then
                                dictNumber.Add(videoID, tmpNumber)
                            End If
                            tmpNumber = dictNumber(videoID)
                            hdlResource.Number = tmpNumber
                            dictNumber(videoID) = (tmpNumber + 1)

                            If (hdlRecord.Resources Is Nothing) Then
                                hdlRecord.Resources = New Dictionary(Of Integer, CvdvAttachedFile)
                            End If
                            If (hdlRecord.Resources.ContainsKey(resourceID) = False) Then
                                hdlRecord.Resources.Add(resourceID, hdlResource)
                            End If
                            ' A repeated resource ID makes this Add raise an exception, although
                            ' the record's own dictionary skips it.
                            resourceList.Add(resourceID, hdlResource)
                        End If
                    End While
                End Using
            End Using
        Finally
            CloseConnection()
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the chapter table and column names for a record type, returns them through the ByRef
    ''' parameters, and builds the matching query. Any type other than Audio, Image or
    ''' LearningObject, including WbtExe, uses the video chapter table. The query still filters on
    ''' that type's own integer value.
    ''' </summary>
    Private Function GetChapterSql(ByVal recordType As ObjectType, ByRef chapterTableName As String, ByRef parentIdColumnName As String, ByRef chapterTitleColumnName As String, ByRef chapterNumberColumnName As String) As String
        If (recordType = ObjectType.Audio) Then
            chapterTableName = "CV_AudioChapters"
            parentIdColumnName = "AudioID"
            chapterTitleColumnName = "ChapterTitle"
            chapterNumberColumnName = "ChapterNumber"
        ElseIf (recordType = ObjectType.Image) Then
            chapterTableName = "CV_ImageFiles"
            parentIdColumnName = "ImageID"
            chapterTitleColumnName = "ImageTitle"
            chapterNumberColumnName = "ImageNumber"
        ElseIf (recordType = ObjectType.LearningObject) Then
            chapterTableName = "CV_LearningObjectFiles"
            parentIdColumnName = "LearningObjectID"
            chapterTitleColumnName = "LORAXID"
            chapterNumberColumnName = "VersionID"
        Else
            chapterTableName = "CV_VideoChapters"
            parentIdColumnName = "VideoID"
            chapterTitleColumnName = "ChapterTitle"
            chapterNumberColumnName = "ChapterNumber"
        End If
        ' Only fixed table and column names and an integer are formatted into the query. For Audio
        ' it selects from CV_AudioChapters, joined on c.AudioID, and ordered by b.ID,
        ' c.ChapterNumber, c.ID.
        Return String.Format(
            "SELECT c.* " & _
            "FROM CV_Categories a, CV_Videos b, {0} c " & _
            "WHERE a.ID = b.CategoryID AND b.ID = c.{1} AND b.ObjectTypeID={2} " & _
            "ORDER BY b.ID, c.{3}, c.ID;", _
            chapterTableName, _
            parentIdColumnName, _
            CInt(recordType), _
            chapterNumberColumnName)
    End Function
End Class
End Namespace
