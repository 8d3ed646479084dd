' Loads catalogue records from an OleDb database into ClkPackage objects and into related
' category, series and tag objects. Shared Transform functions build a new object from either a
' typed data-table row or the current row of an IDataReader. They return Nothing when a required
' ID is missing or not positive, and the TryToGet helpers behind the reader versions fall back to
' 0, empty or Nothing instead of throwing. LoadRecordInfo drives a full load: it fills empty data
' paths, reads the main CV_Videos row, then the cover image, the series, the child rows for the
' package type, the resources, the tags and finally any cached content. Child loaders renumber
' items from 1 in query order and build file paths from the binary directory, the row ID and the
' stored extension. Every method that runs a query closes the inherited connection in a Finally
' block, so the steps run one after another on the same hdlDataConn.
Imports System.IO
Imports ElvaRia.Base

''' <summary>
''' Read-only access to one database file: both constructors set IsReadOnly to True. The connection
''' handle, the data source name and the open and close calls are inherited; this class only adds
''' queries, row-to-object mapping and file path building.
''' </summary>
Public Class CvdbReader
    Inherits CvAccessConnetion
    Implements ICvdbReader

#Region "Database Loading Functions"
    ''' <summary>
    ''' Stored FileSize values are multiplied by this to give Size in bytes, so FileSize 250 becomes
    ''' 256000. Because the constant is Long, the product is computed as Long: a stored 3000000
    ''' gives 3072000000, which is above Integer.MaxValue but still fits.
    ''' </summary>
    Private Const BYTES_IN_KB As Long = 1024
    ''' <summary>
    ''' Maps one lesson row onto a new instance of the requested CvLesson type. It returns Nothing
    ''' for a Nothing row or a non-positive LessonID, so callers can skip invalid rows without
    ''' catching exceptions.
    ''' </summary>
    Public Shared Function TransformLessonInfo(Of TCvdbLesson As {CvLesson, New})(ByVal lessonRow As ElvaRiaVideo.CV_LessonsRow) As TCvdbLesson
        If lessonRow Is Nothing Then
            Return Nothing
        End If

        ' LessonID is compared after conversion to Double; any value of 0 or below rejects the
        ' row.
        If CType(lessonRow.LessonID, Double) <= 0 Then
            Return Nothing
        End If

        ' DateCreated is stored as text. If TryParse fails on empty or malformed text, dCreateDate
        ' ends as DateTime.MinValue and no exception escapes.
        Dim dCreateDate As DateTime = DateTime.MinValue
        DateTime.TryParse(lessonRow.DateCreated, dCreateDate)

        Return New TCvdbLesson With {.CategoryID = lessonRow.CategoryID,
                                          .DateCreated = dCreateDate,
                                          .ID = lessonRow.LessonID,
                                          .IPAddress = lessonRow.IPAddress,
                                          .Message = lessonRow.Message,
                                          .Name = lessonRow.Name,
                                          .Owner = lessonRow.Owner,
                                          .Password = lessonRow.Password,
                                          .PermissionValue = lessonRow.PermissionValue}
    End Function

    ''' <summary>
    ''' Builds an audio chapter from a typed row. Both the chapter's own ID and the owning AudioID
    ''' must be positive. Number comes from the stored ChapterNumber here, while Record and Path are
    ''' left for the caller to set.
    ''' </summary>
    Public Shared Function TransformAudioChapterInfo(Of T As {ClkPackage.Audio, New})(ByVal audioRow As ElvaRiaVideo.CV_AudioChaptersRow) As T
        If audioRow Is Nothing Then
            Return Nothing
        End If
        If audioRow.ID <= 0 OrElse audioRow.AudioID <= 0 Then
            Return Nothing
        End If

        ' RecordID takes the owning record's AudioID; ID is the chapter row's own key, which
        ' LoadAudioCollectionInfo later uses as the file name.
        Return New T With {.RecordID = audioRow.AudioID,
                           .ID = audioRow.ID,
                           .Time = audioRow.ChapterTime,
                           .Title = audioRow.ChapterTitle,
                           .Extension = audioRow.FileExtension,
                           .Size = BYTES_IN_KB * audioRow.FileSize,
                           .FileStatus = audioRow.FileStatus,
                           .Permission = audioRow.PermissionValue,
                           .Number = audioRow.ChapterNumber,
                           .Checksum = audioRow.Checksum}
    End Function

    ''' <summary>
    ''' Reader version of the audio chapter transform. It reads from whatever row the reader is
    ''' positioned on, so Read must already have returned True. Unlike the row version it leaves
    ''' Number unset.
    ''' </summary>
    Public Shared Function TransformAudioChapterInfo(Of T As {ClkPackage.Audio, New})(ByVal reader As IDataReader) As T
        Dim intDbID As Integer = 0
        Call TryToGetIntValue(reader, "ID", intDbID)

        ' A missing, null or unparseable ID column reads as 0 here, so it is rejected before any
        ' other column is read.
        If intDbID <= 0 Then
            Return Nothing
        End If

        Dim intAudioID As Integer = 0
        Call TryToGetIntValue(reader, "AudioID", intAudioID)
        ' The owning record ID is checked the same way; a chapter with no owner gives Nothing.
        If intAudioID <= 0 Then
            Return Nothing
        End If

        Dim intTime As Integer = 0
        Call TryToGetIntValue(reader, "ChapterTime", intTime)
        Dim strTitle As String = String.Empty
        Call TryToGetStringValue(reader, "ChapterTitle", strTitle)
        Dim strExt As String = String.Empty
        Call TryToGetStringValue(reader, "FileExtension", strExt)
        Dim intSize As Integer = 0
        Call TryToGetIntValue(reader, "FileSize", intSize)
        ' Integer times Long gives Long, so FileSize 512 becomes 524288 bytes without overflow.
        Dim lngSize As Long = BYTES_IN_KB * intSize
        Dim intFileStatus As Integer = 0
        Call TryToGetIntValue(reader, "FileStatus", intFileStatus)
        Dim intPermission As Integer = 0
        Call TryToGetIntValue(reader, "PermissionValue", intPermission)
        Dim strChecksum As String = String.Empty
        Call TryToGetStringValue(reader, "Checksum", strChecksum)

        Return New T With {.RecordID = intAudioID,
                           .ID = intDbID,
                           .Time = intTime,
                           .Title = strTitle,
                           .Extension = strExt,
                           .Size = lngSize,
                           .FileStatus = intFileStatus,
                           .Permission = intPermission,
                           .Checksum = strChecksum}
    End Function

    ''' <summary>
    ''' Adds every audio chapter of one record to clkPkg.Audios. It reads the columns inline rather
    ''' than calling TransformAudioChapterInfo, so it can set Record and Path while building the
    ''' object. Errors propagate to the caller after the Finally closes the connection.
    ''' </summary>
    Private Sub LoadAudioCollectionInfo(ByVal intRecordID As Integer,
                                        ByVal clkPkg As ClkPackage)
        Dim intOrder As Integer = 1
        Dim psSQLText As String = String.Empty

        Try
            ' Ordering by ChapterNumber then ID gives a fixed order even when two rows share a
            ' chapter number, and that order becomes the final numbering below.
            psSQLText = String.Format("SELECT * FROM CV_AudioChapters WHERE AudioID = {0} ORDER BY ChapterNumber ASC, ID ASC;", intRecordID)
            ' The command is created before the connection is opened; the Try/Finally around it
            ' means CloseConnection runs even if opening or ExecuteReader throws.
            Using hdlCMD As New OleDb.OleDbCommand(psSQLText, Me.hdlDataConn)
                Call Me.OpenConnection()

                Using hdlDR As OleDb.OleDbDataReader = hdlCMD.ExecuteReader
                    While hdlDR.Read
                        Dim intDbID As Integer = 0
                        Call TryToGetIntValue(hdlDR, "ID", intDbID)
                        Dim intTime As Integer = 0
                        Call TryToGetIntValue(hdlDR, "ChapterTime", intTime)
                        Dim strTitle As String = String.Empty
                        Call TryToGetStringValue(hdlDR, "ChapterTitle", strTitle)
                        Dim strExt As String = String.Empty
                        Call TryToGetStringValue(hdlDR, "FileExtension", strExt)
                        Dim intSize As Integer = 0
                        Call TryToGetIntValue(hdlDR, "FileSize", intSize)
                        Dim lngSize As Long = BYTES_IN_KB * intSize
                        Dim intFileStatus As Integer = 0
                        Call TryToGetIntValue(hdlDR, "FileStatus", intFileStatus)
                        Dim intPermission As Integer = 0
                        Call TryToGetIntValue(hdlDR, "PermissionValue", intPermission)
                        Dim strChecksum As String = String.Empty
                        Call TryToGetStringValue(hdlDR, "Checksum", strChecksum)

                        ' The path is built for every row, including rows skipped below. No dot or
                        ' separator is inserted between the ID and the extension, so the stored
                        ' extension must carry its own dot: a binary directory of C:\Lib\, ID 42
                        ' and ".mp3" give C:\Lib\Audio\42.mp3.
                        Dim strPath As String = String.Format("{0}{1}{2}{3}", Me.strBiPath, "Audio\", intDbID, strExt)
                        ' Rows with an ID of 0 or less are skipped, and they do not use up a
                        ' number in the sequence.
                        If intDbID > 0 Then
                            Dim objAudioInfo As New ClkPackage.Audio With {.Record = clkPkg,
                                                                           .RecordID = intRecordID,
                                                                           .ID = intDbID,
                                                                           .Time = intTime,
                                                                           .Title = strTitle,
                                                                           .Extension = strExt,
                                                                           .Size = lngSize,
                                                                           .FileStatus = intFileStatus,
                                                                           .Path = strPath,
                                                                           .Permission = intPermission,
                                                                           .Checksum = strChecksum}
                            ' Number is the position in the sorted result, not the stored
                            ' ChapterNumber: stored numbers 2, 5, 5 become 1, 2, 3, with the two
                            ' 5s ordered by ID.
                            objAudioInfo.Number = intOrder
                            intOrder = intOrder + 1
                            clkPkg.Audios.Add(objAudioInfo)
                        End If
                    End While

                End Using
            End Using
        Finally
            Call Me.CloseConnection()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a category from a typed row and, at the same time, records the hierarchy in two
    ''' optional maps. parentChildList maps each parent ID to its child IDs without duplicates;
    ''' childParentPair maps each child to the first parent recorded for it. For row ID 7 with
    ''' ParentID 3 and both maps given, the list under key 3 gains 7, childParentPair(7) becomes 3
    ''' and Parent stays unset. With childParentPair Nothing, Parent becomes a stub holding only ID
    ''' 3.
    ''' </summary>
    Public Shared Function TransformCategoryInfo(Of T As {ICvCategory, New})(ByVal categoryRow As ElvaRiaVideo.CV_CategoriesRow,
                                                                             ByVal parentChildList As Dictionary(Of Integer, List(Of Integer)),
                                                                             ByVal childParentPair As Dictionary(Of Integer, Integer)) As T
        If categoryRow Is Nothing Then
            Return Nothing
        End If

        If categoryRow.ID <= 0 Then
            Return Nothing
        End If

        Dim objCvCategory As T = New T With {.ID = categoryRow.ID,
                                             .Title = categoryRow.CategoryTitle,
                                             .PermissionValue = categoryRow.PermissionValue,
                                             .HomeStatus = categoryRow.HomeStatus}

        ' This flag is set only when no child-to-parent map is supplied, so the parent ID is kept
        ' on the object itself instead of being lost.
        Dim needToCreateParent As Boolean = False
        Dim intCateID As Integer = categoryRow.ID
        Dim intParentID As Integer = categoryRow.ParentID
        If parentChildList IsNot Nothing Then
            ' Top-level categories, whose ParentID is 0, gather under key 0 just like any other
            ' parent.
            If Not parentChildList.ContainsKey(intParentID) Then
                parentChildList.Add(intParentID, New List(Of Integer))
            End If
            ' The Contains check keeps a child from being listed twice when the same row is
            ' transformed again with the same map.
            If Not parentChildList(intParentID).Contains(intCateID) Then
                parentChildList(intParentID).Add(intCateID)
            End If
        End If

        If childParentPair Is Nothing Then
            needToCreateParent = True
        Else
            ' A category already in the map keeps its first recorded parent; Dictionary.Add would
            ' throw on the duplicate key without this check.
            If Not childParentPair.ContainsKey(intCateID) Then
                childParentPair.Add(intCateID, intParentID)
            End If
        End If

        If needToCreateParent Then
            ' The stub has only its ID set; its title and other fields keep their defaults.
            objCvCategory.Parent = New T With {.ID = intParentID}
        End If

        Return objCvCategory
    End Function

    ''' <summary>
    ''' Reader version of the category transform. The map bookkeeping and the object are produced
    ''' only when ID is positive; otherwise the method still reads the remaining columns but returns
    ''' Nothing. A missing ParentID column reads as 0, so such a category is filed under key 0.
    ''' </summary>
    Public Shared Function TransformCategoryInfo(Of T As {ICvCategory, New})(ByVal reader As IDataReader,
                                                                             ByVal parentChildList As Dictionary(Of Integer, List(Of Integer)),
                                                                             ByVal childParentPair As Dictionary(Of Integer, Integer)) As T
        Dim needToCreateParent As Boolean = False
        Dim objCategoryInfo As T = Nothing

        Dim intCateID As Integer = 0
        TryToGetIntValue(reader, "ID", intCateID)
        Dim intParentID As Integer = 0
        Call TryToGetIntValue(reader, "ParentID", intParentID)

        If intCateID > 0 Then
            If parentChildList IsNot Nothing Then
                If Not parentChildList.ContainsKey(intParentID) Then
                    parentChildList.Add(intParentID, New List(Of Integer))
                End If
                If Not parentChildList(intParentID).Contains(intCateID) Then
                    parentChildList(intParentID).Add(intCateID)
                End If
            End If

            If childParentPair Is Nothing Then
                needToCreateParent = True
            Else
                If Not childParentPair.ContainsKey(intCateID) Then
                    childParentPair.Add(intCateID, intParentID)
                End If
            End If
        End If

        Dim strCateTitle As String = String.Empty
        TryToGetStringValue(reader, "CategoryTitle", strCateTitle)
        Dim intPermissionValue As Integer = 0
        Call TryToGetIntValue(reader, "PermissionValue", intPermissionValue)
        Dim intHomeStatus As Integer = 0
        Call TryToGetIntValue(reader, "HomeStatus", intHomeStatus)

        ' The same ID test decides again whether to build the object, so no object is created for
        ' a row whose bookkeeping was skipped.
        If intCateID > 0 Then
            objCategoryInfo = New T With {.ID = intCateID,
                                          .Title = strCateTitle,
                                          .PermissionValue = intPermissionValue,
                                          .HomeStatus = intHomeStatus}

            If needToCreateParent Then
                objCategoryInfo.Parent = New T With {.ID = intParentID}
            End If
        End If

        Return objCategoryInfo
    End Function

    ''' <summary>
    ''' Loads one category by ID. When parent details are required, a fresh map is passed to
    ''' GetLinkedCategoryInfo, which loads the whole parent chain. Otherwise Nothing is passed as
    ''' the map, which makes the transform attach a stub parent carrying only ParentID. Either way
    ''' the result is Nothing when no row has that ID.
    ''' </summary>
    Public Function GetCategoryInfo(Of T As {ICvCategory, New})(ByVal categoryID As Integer,
                                              ByVal parentDetailsRequired As Boolean) As T
        Dim objCategory As T = Nothing
        Dim childParentPair As Dictionary(Of Integer, Integer) = Nothing
        If parentDetailsRequired Then
            childParentPair = New Dictionary(Of Integer, Integer)()
            objCategory = GetLinkedCategoryInfo(Of T)(categoryID, childParentPair)
        Else
            objCategory = GetSingleCategoryInfo(Of T)(categoryID, Nothing)
        End If
        Return objCategory
    End Function

    Public Function GetCategoryInfo(ByVal categoryID As Integer,
                                    ByVal parentDetailsRequired As Boolean) As CvCategory
        ' Non-generic form for callers that want a plain CvCategory.
        Return Me.GetCategoryInfo(Of CvCategory)(categoryID, parentDetailsRequired)
    End Function

    ''' <summary>
    ''' This walks up the chain one query per level. For example, 7 → 3 → 0 gives 7.Parent = 3
    ''' (fully loaded) and 3.Parent = a stub with ID 0. The chain always ends in a stub: ID 0,
    ''' an ID with no matching row, or an ID met earlier on the chain (a parent cycle).
    ''' </summary>
    Private Function GetLinkedCategoryInfo(Of T As {ICvCategory, New})(ByVal categoryID As Integer,
                                                                       ByVal childParentPair As Dictionary(Of Integer, Integer)) As T
        Dim objCategory As T = Nothing
        ' The map is passed down so TransformCategoryInfo adds this category's child-to-parent
        ' entry, which is read back just below.
        objCategory = GetSingleCategoryInfo(Of T)(categoryID, childParentPair)

        If objCategory IsNot Nothing AndAlso childParentPair IsNot Nothing Then
            Dim intParentID As Integer = 0
            ' A non-Nothing objCategory has a positive ID, and the transform has just recorded it
            ' unless it was already there, so this lookup yields its ParentID.
            If childParentPair.ContainsKey(objCategory.ID) Then
                intParentID = childParentPair(objCategory.ID)
            End If

            Dim parentCategory As T = Nothing
            ' A ParentID of 0 or below issues no query; the stub built below then carries that ID.
            If intParentID > 0 AndAlso Not childParentPair.ContainsKey(intParentID) Then
                parentCategory = GetLinkedCategoryInfo(Of T)(intParentID, childParentPair)
            End If

            If parentCategory Is Nothing Then
                ' Built when the parent was not queried or its row was not found, so the parent ID
                ' is still visible on the child.
                parentCategory = New T() With {.ID = intParentID}
            End If

            objCategory.Parent = parentCategory
        End If

        Return objCategory
    End Function

    ''' <summary>
    ''' Reads at most one CV_Categories row for the given ID, because only the first Read is used.
    ''' No parent-to-child list is passed; the given childParentPair, which may be Nothing, decides
    ''' whether a stub parent is attached.
    ''' </summary>
    Private Function GetSingleCategoryInfo(Of T As {ICvCategory, New})(ByVal intCateId As Integer,
                                                                       ByVal childParentPair As Dictionary(Of Integer, Integer)) As T
        Dim psSQLText As String = Nothing
        Dim objCategoryInfo As T = Nothing

        Try
            psSQLText = String.Format("SELECT * FROM CV_Categories WHERE ID = {0}", intCateId)
            Using hdlDbCmd As New OleDb.OleDbCommand(psSQLText, Me.hdlDataConn)
                Call Me.OpenConnection()
                Using hdlDataReader As OleDb.OleDbDataReader = hdlDbCmd.ExecuteReader
                    If hdlDataReader.Read Then
                        objCategoryInfo = TransformCategoryInfo(Of T)(hdlDataReader, Nothing, childParentPair)
                    End If
                End Using
            End Using
        Finally
            Call Me.CloseConnection()
        End Try
        Return objCategoryInfo
    End Function

    ''' <summary>
    ''' Builds an image entry from a typed row, rejecting Nothing rows and non-positive ID or
    ''' ImageID values. Number comes from ImageNumber and Rotate is copied as stored.
    ''' </summary>
    Public Shared Function TransformImageCollectionInfo(Of T As {ClkPackage.Image, New})(ByVal imageRow As ElvaRiaVideo.CV_ImageFilesRow) As T
        If imageRow Is Nothing Then
            Return Nothing
        End If

        If imageRow.ID <= 0 OrElse imageRow.ImageID <= 0 Then
            Return Nothing
        End If

        Return New T With {.RecordID = imageRow.ImageID,
                           .ID = imageRow.ID,
                           .Title = imageRow.ImageTitle,
                           .Extension = imageRow.FileExtension,
                           .Size = BYTES_IN_KB * imageRow.FileSize,
                           .Rotate = imageRow.Rotate,
                           .FileStatus = imageRow.FileStatus,
                           .Permission = imageRow.PermissionValue,
                           .Number = imageRow.ImageNumber}
    End Function

    ''' <summary>
    ''' Reader version of the image transform; Number is left unset for the caller, and ID then
    ''' ImageID must be positive before other columns are read.
    ''' </summary>
    Public Shared Function TransformImageCollectionInfo(Of T As {ClkPackage.Image, New})(ByVal reader As IDataReader) As T
        Dim intDbID As Integer = 0
        Call TryToGetIntValue(reader, "ID", intDbID)

        If intDbID <= 0 Then
            Return Nothing
        End If

        Dim intImageID As Integer = 0
        Call TryToGetIntValue(reader, "ImageID", intImageID)
        If intImageID <= 0 Then
            Return Nothing
        End If

        Dim strTitle As String = String.Empty
        Call TryToGetStringValue(reader, "ImageTitle", strTitle)
        Dim strExt As String = String.Empty
        Call TryToGetStringValue(reader, "FileExtension", strExt)
        Dim intSize As Integer = 0
        Call TryToGetIntValue(reader, "FileSize", intSize)
        ' FileSize 40 becomes 40960 bytes.
        Dim lngSize As Long = BYTES_IN_KB * intSize
        Dim intRotate As Integer = 0
        Call TryToGetIntValue(reader, "Rotate", intRotate)
        Dim intFileStatus As Integer = 0
        Call TryToGetIntValue(reader, "FileStatus", intFileStatus)
        Dim intPermission As Integer = 0
        Call TryToGetIntValue(reader, "PermissionValue", intPermission)

        Return New T With {.RecordID = intImageID,
                           .ID = intDbID,
                           .Title = strTitle,
                           .Extension = strExt,
                           .Size = lngSize,
                           .Rotate = intRotate,
                           .FileStatus = intFileStatus,
                           .Permission = intPermission}
    End Function

    ''' <summary>
    ''' Adds every image of one record to clkPkg.Images, in ImageNumber then ID order. Like the
    ''' audio loader it reads columns inline, sets Record and Path, and renumbers from 1.
    ''' </summary>
    Private Sub LoadImageCollectionInfo(ByVal intRecordID As Integer, ByVal clkPkg As ClkPackage)
        Dim intOrder As Integer = 1
        Dim psSQLText As String = String.Empty

        Try
            psSQLText = String.Format("SELECT * FROM CV_ImageFiles WHERE ImageID  = {0} ORDER BY ImageNumber ASC, ID ASC;", intRecordID)
            Using hdlCMD As New OleDb.OleDbCommand(psSQLText, Me.hdlDataConn)
                Call Me.OpenConnection()

                Using hdlDR As OleDb.OleDbDataReader = hdlCMD.ExecuteReader
                    While hdlDR.Read
                        Dim intDbID As Integer = 0
                        Call TryToGetIntValue(hdlDR, "ID", intDbID)
                        Dim strTitle As String = String.Empty
                        Call TryToGetStringValue(hdlDR, "ImageTitle", strTitle)
                        Dim strExt As String = String.Empty
                        Call TryToGetStringValue(hdlDR, "FileExtension", strExt)
                        Dim intSize As Integer = 0
                        Call TryToGetIntValue(hdlDR, "FileSize", intSize)
                        Dim lngSize As Long = BYTES_IN_KB * intSize
                        Dim intRotate As Integer = 0
                        Call TryToGetIntValue(hdlDR, "Rotate", intRotate)
                        Dim intFileStatus As Integer = 0
                        Call TryToGetIntValue(hdlDR, "FileStatus", intFileStatus)
                        Dim intPermission As Integer = 0
                        Call TryToGetIntValue(hdlDR, "PermissionValue", intPermission)
                        ' Image files live under the Images folder, named by the row ID plus the
                        ' stored extension, with no separator added between them.
                        Dim strPath As String = String.Format("{0}{1}{2}{3}", Me.strBiPath, "Images\", intDbID, strExt)

                        ' Rows with a non-positive ID are dropped and do not advance intOrder.
                        If intDbID > 0 Then
                            Dim objTempImage As New ClkPackage.Image With {.Record = clkPkg,
                                                                           .RecordID = intRecordID,
                                                                           .ID = intDbID,
                                                                           .Title = strTitle,
                                                                           .Extension = strExt,
                                                                           .Size = lngSize,
                                                                           .Rotate = intRotate,
                                                                           .FileStatus = intFileStatus,
                                                                           .Permission = intPermission,
                                                                           .Path = strPath}
                            ' The stored ImageNumber is not read here; the position in the sorted
                            ' result becomes Number.
                            objTempImage.Number = intOrder
                            intOrder = intOrder + 1
                            clkPkg.Images.Add(objTempImage)
                        End If
                    End While
                End Using
            End Using
        Finally
            Call Me.CloseConnection()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a learning object entry from a typed row. It carries no title or number; the entry
    ''' point, version and the LORAXID value are copied as stored, and both IDs must be positive.
    ''' </summary>
    Public Shared Function TransformLearningObjectInfo(Of T As {ClkPackage.LearningObject, New})(ByVal loRow As ElvaRiaVideo.CV_LearningObjectFilesRow) As T
        If loRow Is Nothing Then
            Return Nothing
        End If

        If loRow.ID <= 0 OrElse loRow.LearningObjectID <= 0 Then
            Return Nothing
        End If

        Return New T With {.RecordID = loRow.LearningObjectID,
                           .ID = loRow.ID,
                           .Extension = loRow.FileExtension,
                           .Size = BYTES_IN_KB * loRow.FileSize,
                           .FileStatus = loRow.FileStatus,
                           .EntryPoint = loRow.EntryPoint,
                           .LoraxID = loRow.LORAXID,
                           .VersionID = loRow.VersionID,
                           .Permission = loRow.PermissionValue}
    End Function

    ''' <summary>
    ''' Reader version: each ID check returns Nothing before the remaining columns are read, and
    ''' Record, Path and Number are left to the caller.
    ''' </summary>
    Public Shared Function TransformLearningObjectInfo(Of T As {ClkPackage.LearningObject, New})(ByVal reader As IDataReader) As T
        Dim intDbID As Integer = 0
        Call TryToGetIntValue(reader, "ID", intDbID)
        If intDbID <= 0 Then
            Return Nothing
        End If

        Dim intLearningObjectID As Integer = 0
        Call TryToGetIntValue(reader, "LearningObjectID", intLearningObjectID)
        If intLearningObjectID <= 0 Then
            Return Nothing
        End If

        Dim strExt As String = String.Empty
        Call TryToGetStringValue(reader, "FileExtension", strExt)
        Dim intSize As Integer = 0
        Call TryToGetIntValue(reader, "FileSize", intSize)
        Dim lngSize As Long = BYTES_IN_KB * intSize
        Dim intFileStatus As Integer = 0
        Call TryToGetIntValue(reader, "FileStatus", intFileStatus)
        Dim strEntryPoint As String = String.Empty
        Call TryToGetStringValue(reader, "EntryPoint", strEntryPoint)
        Dim strLoraxId As String = String.Empty
        Call TryToGetStringValue(reader, "LORAXID", strLoraxId)

        Dim intVersionId As Integer = 0
        Call TryToGetIntValue(reader, "VersionID", intVersionId)
        Dim intPermission As Integer = 0
        Call TryToGetIntValue(reader, "PermissionValue", intPermission)

        Return New T With {.RecordID = intLearningObjectID,
                           .ID = intDbID,
                           .Extension = strExt,
                           .Size = lngSize,
                           .FileStatus = intFileStatus,
                           .EntryPoint = strEntryPoint,
                           .LoraxID = strLoraxId,
                           .VersionID = intVersionId,
                           .Permission = intPermission}
    End Function

    ''' <summary>
    ''' Adds the learning objects of one record, sorted by ID only. Unlike the audio and image
    ''' loaders it reuses the reader transform and then fills in Record, Path and Number.
    ''' </summary>
    Private Sub LoadLearningObjectInfo(ByVal recordID As Integer, ByVal clkPkg As ClkPackage)
        Dim strSql As String = String.Empty
        Try
            strSql = String.Format("SELECT * FROM CV_LearningObjectFiles WHERE LearningObjectID={0} ORDER BY ID ASC ", recordID)

            Call OpenConnection()
            Using cmd As New OleDb.OleDbCommand(strSql, hdlDataConn)
                Using reader As OleDb.OleDbDataReader = cmd.ExecuteReader()
                    Dim intOrder As Integer = 1

                    While reader.Read()
                        Dim info As ClkPackage.LearningObject = TransformLearningObjectInfo(Of ClkPackage.LearningObject)(reader)
                        If info IsNot Nothing Then
                            ' The path uses the transformed ID and extension under the
                            ' LearningObjects folder, so rows rejected by the transform get no
                            ' path.
                            Dim strPath As String = String.Format("{0}{1}{2}{3}", Me.strBiPath, "LearningObjects\", info.ID, info.Extension)
                            info.Record = clkPkg
                            info.Path = strPath
                            ' Numbering counts only accepted rows, so a skipped row leaves no gap.
                            info.Number = intOrder
                            intOrder = intOrder + 1
                            clkPkg.LearningObjects.Add(info)
                        End If
                    End While
                End Using
            End Using
        Finally
            Call CloseConnection()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a podcast episode from a typed row; the owning record is the VideoID column. Any
    ''' positive Enabled value counts as enabled: 2 gives True, while 0 or -1 gives False.
    ''' </summary>
    Public Shared Function TransformPodcastEpisodeInfo(Of T As {ClkPackage.PodcastEpisode, New})(ByVal podcastRow As ElvaRiaVideo.CV_PodcastEpisodesRow) As T
        If podcastRow Is Nothing Then
            Return Nothing
        End If

        If podcastRow.ID <= 0 OrElse podcastRow.VideoID <= 0 Then
            Return Nothing
        End If

        Return New T With {.RecordID = podcastRow.VideoID,
                           .ID = podcastRow.ID,
                           .SourceURL = podcastRow.SourceURL,
                           .Title = podcastRow.Title,
                           .PublishDate = podcastRow.PublishDate,
                           .Description = podcastRow.Description,
                           .Enabled = podcastRow.Enabled > 0,
                           .Status = podcastRow.Status,
                           .Permission = podcastRow.PermissionValue}
    End Function

    ''' <summary>
    ''' Reader version; PublishDate is taken as text, and a null or missing Enabled column reads as
    ''' 0 and so as False.
    ''' </summary>
    Public Shared Function TransformPodcastEpisodeInfo(Of T As {ClkPackage.PodcastEpisode, New})(ByVal reader As IDataReader) As T
        Dim intDbID As Integer = 0
        Call TryToGetIntValue(reader, "ID", intDbID)
        If intDbID <= 0 Then
            Return Nothing
        End If

        Dim intRecordID As Integer = 0
        Call TryToGetIntValue(reader, "VideoID", intRecordID)
        If intRecordID <= 0 Then
            Return Nothing
        End If

        Dim strSourceUrl As String = String.Empty
        Call TryToGetStringValue(reader, "SourceURL", strSourceUrl)
        Dim strTitle As String = String.Empty
        Call TryToGetStringValue(reader, "Title", strTitle)
        Dim strPublishDate As String = String.Empty
        Call TryToGetStringValue(reader, "PublishDate", strPublishDate)
        Dim strDescription As String = String.Empty
        Call TryToGetStringValue(reader, "Description", strDescription)
        Dim intEnabled As Integer = 0
        Call TryToGetIntValue(reader, "Enabled", intEnabled)
        Dim intStatus As Integer = 0
        Call TryToGetIntValue(reader, "Status", intStatus)
        Dim intPermission As Integer = 0
        Call TryToGetIntValue(reader, "PermissionValue", intPermission)

        Return New T With {.RecordID = intRecordID,
                           .ID = intDbID,
                           .SourceURL = strSourceUrl,
                           .Title = strTitle,
                           .PublishDate = strPublishDate,
                           .Description = strDescription,
                           .Enabled = intEnabled > 0,
                           .Status = intStatus,
                           .Permission = intPermission}
    End Function

    ''' <summary>
    ''' Adds the podcast episodes of one record in ID order. Episodes get Record and a Number from 1
    ''' but no local file path, because this loader builds none.
    ''' </summary>
    Private Sub LoadPodcastEpisodeInfo(ByVal recordId As Integer, ByVal clkPkg As ClkPackage)
        Dim strSql As String = String.Empty
        Try
            strSql = String.Format("SELECT * FROM CV_PodcastEpisodes WHERE VideoID={0} ORDER BY ID ASC;", recordId)

            Call OpenConnection()
            Using cmd As New OleDb.OleDbCommand(strSql, hdlDataConn)
                Using reader As OleDb.OleDbDataReader = cmd.ExecuteReader()
                    Dim intOrder As Integer = 1

                    While reader.Read()
                        Dim info As ClkPackage.PodcastEpisode = TransformPodcastEpisodeInfo(Of ClkPackage.PodcastEpisode)(reader)
                        If info IsNot Nothing Then
                            info.Record = clkPkg
                            info.Number = intOrder
                            intOrder = intOrder + 1
                            clkPkg.PodcastEpisodes.Add(info)
                        End If
                    End While
                End Using
            End Using
        Finally
            Call CloseConnection()
        End Try
    End Sub

    ''' <summary>
    ''' Copies every main column of a typed CV_VideosRow onto the record. Apart from
    ''' BroadcastDateTime, values pass straight through the typed row's properties without any
    ''' default for null.
    ''' </summary>
    Public Shared Sub LoadCvDbRecordMainInfo(ByVal recordRow As ElvaRiaVideo.CV_VideosRow, ByVal record As ICvdbRecord)
        record.ID = recordRow.ID
        record.CategoryID = recordRow.CategoryID
        record.Title = recordRow.VideoTitle
        record.Duration = recordRow.Duration
        record.Year = recordRow.ProdYear
        record.GradeLevel = recordRow.GradeLevel
        record.Producer = recordRow.Producer
        record.Identifier = recordRow.ItemCode
        record.Distributor = recordRow.Distributor
        record.Description = recordRow.Description
        record.LocationReference = recordRow.LocationRef
        record.LicenseKey = recordRow.LicenseKey
        ' The typed row exposes the Protected column as _Protected; the reader overload reads the
        ' same column by the name "Protected".
        record.ProtectedValue = recordRow._Protected
        record.ProtectedKey = recordRow.ProtectedKey
        record.Attributes = recordRow.Attributes

        ' ObjectTypeID is cast to the enum without a range check, so an unlisted number passes
        ' through and reaches the Case Else branch in LoadRecordInfo.
        record.Package_Type = CType(recordRow.ObjectTypeID, ClkPackage.ObjectType)

        record.Publisher = recordRow.Publisher
        record.Source = recordRow.Source
        record.IntendedAudienceValue = recordRow.IntendedAudienceValue
        record.AudienceRatingID = recordRow.AudienceRatingID
        record.PermissionValue = recordRow.PermissionValue
        record.CopyrightNotice = recordRow.CopyrightNotice
        ' Any positive Exportable value counts as exportable.
        record.IsExportable = recordRow.Exportable > 0
        record.GlobalID = recordRow.GlobalID
        record.HomeDirectLink = recordRow.HomeURL
        record.HomeHtmlLink = recordRow.HomeEmbeddedLink
        record.HomeID = recordRow.HomeID
        record.HomeStatus = recordRow.HomeStatus
        record.SourceUrl = recordRow.SourceURL
        record.CoverImageFileName = recordRow.CoverImageFile
        record.SeriesID = recordRow.SeriesID
        ' The null check comes first so a null broadcast date becomes DateTime.MinValue instead of
        ' being read through the typed property.
        record.DateBroadcast = If(recordRow.IsBroadcastDateTimeNull, DateTime.MinValue, recordRow.BroadcastDateTime)
    End Sub

    ''' <summary>
    ''' Reader version of the main-row copy. Every column goes through a TryToGet helper, so a
    ''' missing, null or unparseable column leaves 0, an empty string or Nothing on the record
    ''' instead of throwing.
    ''' </summary>
    Public Shared Sub LoadCvDbRecordMainInfo(ByVal reader As IDataReader, ByVal record As ICvdbRecord)
        Dim intRecordID As Integer = 0
        Call TryToGetIntValue(reader, "ID", intRecordID)
        ' A missing ID column sets record.ID to 0 rather than leaving the record's earlier ID in
        ' place.
        record.ID = intRecordID

        Dim intCateID As Integer = 0
        Call TryToGetIntValue(reader, "CategoryID", intCateID)
        record.CategoryID = intCateID

        Dim strTitle As String = String.Empty
        Call TryToGetStringValue(reader, "VideoTitle", strTitle)
        record.Title = strTitle

        Dim strDuration As String = String.Empty
        Call TryToGetStringValue(reader, "Duration", strDuration)
        record.Duration = strDuration

        Dim strProdYear As String = String.Empty
        Call TryToGetStringValue(reader, "ProdYear", strProdYear)
        record.Year = strProdYear

        Dim strGradeLevel As String = String.Empty
        Call TryToGetStringValue(reader, "GradeLevel", strGradeLevel)
        record.GradeLevel = strGradeLevel

        Dim strProducer As String = String.Empty
        Call TryToGetStringValue(reader, "Producer", strProducer)
        record.Producer = strProducer

        Dim strItemCode As String = String.Empty
        Call TryToGetStringValue(reader, "ItemCode", strItemCode)
        record.Identifier = strItemCode

        Dim strDistributor As String = String.Empty
        Call TryToGetStringValue(reader, "Distributor", strDistributor)
        record.Distributor = strDistributor

        Dim strDescription As String = String.Empty
        Call TryToGetStringValue(reader, "Description", strDescription)
        record.Description = strDescription

        Dim lngLocationRef As Long = 0
        ' LocationRef is read as Long, the only column here that needs the wider type.
        Call TryToGetLongValue(reader, "LocationRef", lngLocationRef)
        record.LocationReference = lngLocationRef

        Dim strLicenseKey As String = String.Empty
        Call TryToGetStringValue(reader, "LicenseKey", strLicenseKey)
        record.LicenseKey = strLicenseKey

        Dim intProtected As Integer = 0
        Call TryToGetIntValue(reader, "Protected", intProtected)
        record.ProtectedValue = intProtected

        Dim strProtectedKey As String = String.Empty
        Call TryToGetStringValue(reader, "ProtectedKey", strProtectedKey)
        record.ProtectedKey = strProtectedKey

        Dim intAttributes As Integer = 0
        Call TryToGetIntValue(reader, "Attributes", intAttributes)
        record.Attributes = intAttributes

        Dim intObjectTypeID As Integer = 0
        Call TryToGetIntValue(reader, "ObjectTypeID", intObjectTypeID)
        ' A missing ObjectTypeID reads as 0 and is cast to whichever enum member has value 0.
        record.Package_Type = CType(intObjectTypeID, ClkPackage.ObjectType)

        Dim strPublisher As String = String.Empty
        Call TryToGetStringValue(reader, "Publisher", strPublisher)
        record.Publisher = strPublisher

        Dim strSource As String = String.Empty
        Call TryToGetStringValue(reader, "Source", strSource)
        record.Source = strSource

        Dim intIntendedAudienceValue As Integer = 0
        Call TryToGetIntValue(reader, "IntendedAudienceValue", intIntendedAudienceValue)
        record.IntendedAudienceValue = intIntendedAudienceValue

        Dim intAudienceRatingID As Integer = 0
        Call TryToGetIntValue(reader, "AudienceRatingID", intAudienceRatingID)
        record.AudienceRatingID = intAudienceRatingID

        Dim intPermissionValue As Integer = 0
        Call TryToGetIntValue(reader, "PermissionValue", intPermissionValue)
        record.PermissionValue = intPermissionValue

        Dim strCopyrightNotice As String = String.Empty
        Call TryToGetStringValue(reader, "CopyrightNotice", strCopyrightNotice)
        record.CopyrightNotice = strCopyrightNotice

        Dim intExportable As Integer = 0
        Call TryToGetIntValue(reader, "Exportable", intExportable)
        record.IsExportable = intExportable > 0

        Dim intGlobalID As Integer = 0
        Call TryToGetIntValue(reader, "GlobalID", intGlobalID)
        record.GlobalID = intGlobalID

        Dim strHomeURL As String = String.Empty
        Call TryToGetStringValue(reader, "HomeURL", strHomeURL)
        record.HomeDirectLink = strHomeURL

        Dim strHomeEmbeddedLink As String = String.Empty
        Call TryToGetStringValue(reader, "HomeEmbeddedLink", strHomeEmbeddedLink)
        record.HomeHtmlLink = strHomeEmbeddedLink

        Dim intHomeID As Integer = 0
        Call TryToGetIntValue(reader, "HomeID", intHomeID)
        record.HomeID = intHomeID

        Dim intHomeStatus As Integer = 0
        Call TryToGetIntValue(reader, "HomeStatus", intHomeStatus)
        record.HomeStatus = intHomeStatus

        Dim strSourceURL As String = String.Empty
        Call TryToGetStringValue(reader, "SourceURL", strSourceURL)
        record.SourceUrl = strSourceURL


        Dim strCoverImageFile As String = String.Empty
        Call TryToGetStringValue(reader, "CoverImageFile", strCoverImageFile)
        record.CoverImageFileName = strCoverImageFile

        Dim intSeriesID As Integer = 0
        Call TryToGetIntValue(reader, "SeriesID", intSeriesID)
        record.SeriesID = intSeriesID

        Dim dtBroadcast As Nullable(Of DateTime) = Nothing
        Call TryToGetDateTimeValue(reader, "BroadcastDateTime", dtBroadcast)
        ' A null or unparseable broadcast date leaves Nothing here, where the row overload uses
        ' DateTime.MinValue.
        record.DateBroadcast = dtBroadcast
    End Sub

    ''' <summary>
    ''' Returns True when CV_Videos has a row with this ID. Unlike most queries here, it logs a
    ''' failure and then rethrows it.
    ''' </summary>
    Public Function DoesRecordExist(ByVal intRecordID As Integer) As Boolean
        Dim bReturn As Boolean = False
        Dim psSQLText As String = String.Empty

        Try
            psSQLText = String.Format("SELECT ID FROM CV_Videos WHERE ID = {0} ", intRecordID)
            Using hdlCMD As New OleDb.OleDbCommand(psSQLText, Me.hdlDataConn)
                Call Me.OpenConnection()

                Using hdlDR As OleDb.OleDbDataReader = hdlCMD.ExecuteReader
                    ' Read returns True as soon as one row exists, which is all this check needs.
                    bReturn = hdlDR.Read
                End Using
            End Using
            Return bReturn
        Catch ty_Thread As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ' The log message carries the record ID and the data source name so the failing file
            ' can be found.
            Call Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while checking if record exists. Record ID: {0}; Source: {1}", intRecordID, Me.strDataSource), "{FAA5E185-4615-4e39-9F61-0C73C19FCD40}")
            Throw
        Finally
            Call Me.CloseConnection()
        End Try
    End Function

    ''' <summary>
    ''' Returns the IDs of all CV_Videos rows that share the given GlobalID, in ascending order. The
    ''' list is empty, not Nothing, when nothing matches, and non-positive IDs are left out.
    ''' </summary>
    Public Function GetVideoId(ByVal intGlobalID As Integer) As List(Of Integer)
        Dim currentIDs As New List(Of Integer)()
        Dim psSQLText As String = String.Empty

        Try
            psSQLText = String.Format("SELECT ID FROM CV_Videos WHERE GlobalID = {0} ORDER BY ID ASC;", intGlobalID)
            Using hdlCMD As New OleDb.OleDbCommand(psSQLText, Me.hdlDataConn)
                Call Me.OpenConnection()

                Using hdlDR As OleDb.OleDbDataReader = hdlCMD.ExecuteReader
                    If hdlDR IsNot Nothing Then
                        While hdlDR.Read
                            Dim intCurrentVideoID As Integer = 0
                            Call TryToGetIntValue(hdlDR, "ID", intCurrentVideoID)
                            If intCurrentVideoID > 0 Then
                                currentIDs.Add(intCurrentVideoID)
                            End If
                        End While
                    End If
                End Using
            End Using
        Finally
            Call Me.CloseConnection()
        End Try
        Return currentIDs
    End Function

    ''' <summary>
    ''' Returns the ObjectTypeID of one record. ExecuteScalar gives the first column of the first
    ''' row, and when no row matches it returns Nothing, which the implicit conversion turns into 0.
    ''' </summary>
    Public Function GetRecordTypeID(ByVal intRecordID As Integer) As Integer
        Dim intRecordType As Integer = 0
        Dim psSQLText As String = String.Empty

        Try
            psSQLText = String.Format("SELECT ObjectTypeID FROM CV_Videos WHERE ID = {0} ", intRecordID)
            Call Me.OpenConnection()

            Using hdlCMD As New OleDb.OleDbCommand(psSQLText, Me.hdlDataConn)
                intRecordType = hdlCMD.ExecuteScalar
            End Using
        Finally
            Call Me.CloseConnection()
        End Try
        Return intRecordType
    End Function

    ''' <summary>
    ''' Describes the cover image file. An empty name gives an AttachedFile with nothing set, so
    ''' callers get an object rather than Nothing.
    ''' </summary>
    Private Function GetCoverImageFileInfo(ByVal fileName As String) As ClkPackage.AttachedFile
        Dim coverImage As New ClkPackage.AttachedFile

        If (Not String.IsNullOrEmpty(fileName)) Then
            Try
                ' The file sits under the CoverImages folder of the binary directory; the stored
                ' name is used as is, extension included.
                coverImage.Path = String.Format("{0}{1}{2}", Me.strBiPath, "CoverImages\", fileName)
                ' The title is the name without its extension: front.jpg gives front.
                coverImage.Title = Path.GetFileNameWithoutExtension(fileName)
            Catch eTy_Thread As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                ' A failure here is logged and the partly filled object is still returned.
                Call Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while getting cover image info. File name: " & fileName, "{BAE05D8C-0F8A-4a97-B90C-F0AE61F081E8}")
            End Try
        End If

        Return coverImage
    End Function

    ''' <summary>
    ''' Reads the main row for one record into the given object and returns True if the row was
    ''' found and False if not, so LoadRecordInfo can stop early.
    ''' </summary>
    Private Function LoadRecordMainInfo(ByVal intRecordID As Integer, ByVal record As ICvdbRecord) As Boolean
        Dim psSQLText As String = String.Empty

        Try
            psSQLText = String.Format("SELECT * FROM CV_Videos WHERE ID = {0} ", intRecordID)
            Me.OpenConnection()

            Using hdlCMD As New OleDb.OleDbCommand(psSQLText, Me.hdlDataConn)
                Using hdlDR As OleDb.OleDbDataReader = hdlCMD.ExecuteReader
                    If hdlDR IsNot Nothing Then
                        If hdlDR.Read Then
                            ' Only the first row is used; IDs are expected to match at most one
                            ' row.
                            CvdbReader.LoadCvDbRecordMainInfo(hdlDR, record)
                            Return True
                        Else
                            Return False
                        End If
                    End If
                End Using
            End Using
        Finally
            Me.CloseConnection()
        End Try
    End Function

    ''' <summary>
    ''' Builds a resource entry from a typed row. Unlike the other row transforms, it checks neither
    ''' for Nothing nor for non-positive IDs, so callers must pass a real, valid row. Extension is
    ''' filled from the Filename column.
    ''' </summary>
    Public Shared Function TransformResourceInfo(Of T As {ClkPackage.Resource, New})(ByVal resourceRow As ElvaRiaVideo.CV_ResourcesRow) As T
        Return New T With {.RecordID = resourceRow.VideoID,
                           .Number = resourceRow.ResourceOrder,
                           .ID = resourceRow.ID,
                           .Title = resourceRow.ResourceTitle,
                           .Extension = resourceRow.Filename,
                           .Size = BYTES_IN_KB * resourceRow.FileSize,
                           .Permission = resourceRow.PermissionValue,
                           .Checksum = resourceRow.Checksum}
    End Function

    ''' <summary>
    ''' Reader version: ID and then VideoID must be positive. ResourceOrder is read into Number,
    ''' which LoadResourceInfo later replaces with the position.
    ''' </summary>
    Public Shared Function TransformResourceInfo(Of T As {ClkPackage.Resource, New})(ByVal reader As IDataReader) As T
        Dim intDbID As Integer = 0
        Call TryToGetIntValue(reader, "ID", intDbID)

        If intDbID <= 0 Then
            Return Nothing
        End If

        Dim intOrder As Integer = 0
        Call TryToGetIntValue(reader, "ResourceOrder", intOrder)

        Dim intRecordID As Integer = 0
        Call TryToGetIntValue(reader, "VideoID", intRecordID)
        If intRecordID <= 0 Then
            Return Nothing
        End If

        Dim strTitle As String = String.Empty
        Call TryToGetStringValue(reader, "ResourceTitle", strTitle)
        Dim strFileName As String = String.Empty
        Call TryToGetStringValue(reader, "Filename", strFileName)
        Dim intFileSize As Integer = 0
        Call TryToGetIntValue(reader, "FileSize", intFileSize)
        Dim lngFileSize As Long = BYTES_IN_KB * intFileSize
        Dim intPermission As Integer = 0
        Call TryToGetIntValue(reader, "PermissionValue", intPermission)
        Dim strChecksum As String = String.Empty
        Call TryToGetStringValue(reader, "Checksum", strChecksum)

        Return New T With {.RecordID = intRecordID,
                           .Number = intOrder,
                           .ID = intDbID,
                           .Title = strTitle,
                           .Extension = strFileName,
                           .Size = lngFileSize,
                           .Permission = intPermission,
                           .Checksum = strChecksum}
    End Function

    ''' <summary>
    ''' Adds every resource of one record to clkPkg.Resources in ResourceOrder then ID order. It
    ''' returns True once the rows are read; a query failure propagates instead of returning False,
    ''' and LoadRecordInfo ignores the value.
    ''' </summary>
    Private Function LoadResourceInfo(ByVal intRecordID As Integer, ByVal clkPkg As ClkPackage) As Boolean
        Dim intOrder As Integer = 1
        Dim psSQLText As String = String.Empty

        Try
            psSQLText = String.Format("SELECT * FROM CV_Resources WHERE VideoID = {0} ORDER BY ResourceOrder ASC, ID ASC ", intRecordID)

            Using hdlCMD As New OleDb.OleDbCommand(psSQLText, Me.hdlDataConn)
                Me.OpenConnection()

                Using hdlDR As OleDb.OleDbDataReader = hdlCMD.ExecuteReader
                    While hdlDR.Read
                        Dim clkRes As ClkPackage.Resource = Me.TransformResourceInfo(Of ClkPackage.Resource)(hdlDR)
                        If clkRes IsNot Nothing Then
                            ' The path is the Resources folder, the resource ID and the stored
                            ' Filename value joined with no separator between ID and file name.
                            Dim strPath As String = String.Format("{0}{1}{2}{3}", Me.strBiPath, "Resources\", clkRes.ID, clkRes.Extension)
                            clkRes.Path = strPath
                            ' The transform's ResourceOrder value is replaced by the position
                            ' among accepted rows, counting from 1.
                            clkRes.Number = intOrder
                            clkPkg.Resources.Add(clkRes)
                            intOrder = intOrder + 1
                        End If
                    End While
                    Return True
                End Using
            End Using
        Finally
            Me.CloseConnection()
        End Try
    End Function

    ''' <summary>
    ''' Builds a series from a typed row, rejecting a Nothing row, a non-positive ID or an empty or
    ''' null title.
    ''' </summary>
    Public Shared Function TransformSeriesInfo(Of T As {CvSeries, New})(ByVal seriesRow As ElvaRiaVideo.CV_SeriesRow) As T
        If seriesRow Is Nothing Then
            Return Nothing
        End If
        If seriesRow.ID <= 0 OrElse String.IsNullOrEmpty(seriesRow.SeriesTitle) Then
            Return Nothing
        End If

        Return New CvSeries() With {.ID = seriesRow.ID, .Name = seriesRow.SeriesTitle}
    End Function

    ''' <summary>
    ''' Reader version with the same rules: the ID is checked first, then the title, and an empty
    ''' title yields Nothing.
    ''' </summary>
    Public Shared Function TransformSeriesInfo(Of T As {CvSeries, New})(ByVal reader As IDataReader) As T
        Dim intDBID As Integer = 0
        TryToGetIntValue(reader, "ID", intDBID)
        If intDBID <= 0 Then
            Return Nothing
        End If
        Dim strSeriesTitle As String = Nothing
        TryToGetStringValue(reader, "SeriesTitle", strSeriesTitle)
        If String.IsNullOrEmpty(strSeriesTitle) Then
            Return Nothing
        End If

        Dim result As New CvSeries() With {.ID = intDBID, .Name = strSeriesTitle}
        Return result
    End Function

    ''' <summary>
    ''' Returns every valid series keyed by ID; rows rejected by TransformSeriesInfo are left out.
    ''' </summary>
    Public Function GetSeriesList() As Dictionary(Of Integer, CvSeries)
        Dim strSql As String = String.Format("SELECT * FROM CV_Series ORDER BY SeriesTitle ASC;")
        Return Me.GetSeriesInfoBySql(strSql)
    End Function

    ''' <summary>
    ''' Finds series by exact title. A Nothing name queries for null titles instead of comparing
    ''' with a value.
    ''' </summary>
    Public Function GetSeriesInfoByName(ByVal seriesName As String) As Dictionary(Of Integer, CvSeries)
        Dim strSql As String = String.Empty
        If seriesName Is Nothing Then
            strSql = String.Format("SELECT * FROM CV_Series WHERE SeriesTitle IS NULL ORDER BY ID ASC;")
        Else
            ' Single quotes are doubled for the SQL string literal, so a title such as Kids'
            ' Corner is sent as 'Kids'' Corner'.
            strSql = String.Format("SELECT * FROM CV_Series WHERE SeriesTitle='{0}' ORDER BY ID ASC;", seriesName.Replace("'", "''"))
        End If

        Return Me.GetSeriesInfoBySql(strSql)
    End Function

    ''' <summary>
    ''' Looks up one series by ID and returns Nothing when the query yields no valid series.
    ''' </summary>
    Public Function GetSeriesInfoByID(ByVal seriesId As Integer) As CvSeries
        Dim strSql As String = String.Format("SELECT * FROM CV_Series WHERE ID={0} ", seriesId)
        Dim resultMapping As Dictionary(Of Integer, CvSeries) = Me.GetSeriesInfoBySql(strSql)
        Dim resultEntry As CvSeries = Nothing
        If resultMapping IsNot Nothing AndAlso resultMapping.Count > 0 Then
            ' The loop keeps the last entry; since the map is keyed by ID and the query filters on
            ' one ID, there is at most one.
            For Each _entry In resultMapping
                resultEntry = _entry.Value
            Next
        End If
        Return resultEntry
    End Function

    ''' <summary>
    ''' Runs a series query and maps each valid row by its ID. A second row with the same ID makes
    ''' Dictionary.Add throw, and that exception propagates after the connection is closed.
    ''' </summary>
    Private Function GetSeriesInfoBySql(ByVal sql As String) As Dictionary(Of Integer, CvSeries)
        Dim seriesMapping As New Dictionary(Of Integer, CvSeries)
        Try
            Call Me.OpenConnection()

            Using cmd As New OleDb.OleDbCommand(sql, Me.hdlDataConn)
                Using reader As OleDb.OleDbDataReader = cmd.ExecuteReader()
                    If reader IsNot Nothing Then
                        While reader.Read()
                            Dim seriesEntry As CvSeries = CvdbReader.TransformSeriesInfo(Of CvSeries)(reader)
                            If seriesEntry IsNot Nothing Then
                                seriesMapping.Add(seriesEntry.ID, seriesEntry)
                            End If
                        End While
                    End If
                End Using
            End Using
        Finally
            Call Me.CloseConnection()
        End Try

        Return seriesMapping
    End Function

    ''' <summary>
    ''' Flag to indicate if the table CV_Tags is available in the whatever CVDB files,  Only the
    ''' latest CVDB files will have the TAGs
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Property IsTagTableAvailable As Boolean?

    ''' <summary>
    ''' Builds a tag from a typed row; both a positive ID and a non-empty title are required.
    ''' </summary>
    Public Shared Function TransformTagInfo(Of T As {CvTag, New})(ByVal tagRow As ElvaRiaVideo.CV_TagsRow) As T
        If tagRow Is Nothing Then
            Return Nothing
        End If
        If tagRow.ID <= 0 OrElse String.IsNullOrEmpty(tagRow.TagTitle) Then
            Return Nothing
        End If

        Dim entry As New T() With {.ID = tagRow.ID,
                                   .Name = tagRow.TagTitle}

        Return entry
    End Function

    ''' <summary>
    ''' Reader version used by LoadTagInfo. Only the ID is checked, so a tag with an empty or
    ''' missing title is still returned, with an empty Name.
    ''' </summary>
    Friend Shared Function TransformTagInfo(ByVal reader As IDataReader) As CvTag
        Dim intDbId As Integer = 0
        TryToGetIntValue(reader, "ID", intDbId)
        Dim strTagTitle As String = String.Empty
        TryToGetStringValue(reader, "TagTitle", strTagTitle)
        If intDbId <= 0 Then
            Return Nothing
        End If

        Dim clkTag As New CvTag With {.ID = intDbId,
                                      .Name = strTagTitle}
        Return clkTag
    End Function

    ''' <summary>
    ''' Adds the tags linked to one record to clkPkg.Tags, sorted by title. Tags come from the
    ''' CV_Tags rows reached through CV_TagMaps entries for this record.
    ''' </summary>
    Private Sub LoadTagInfo(ByVal recordID As Integer, ByVal clkPkg As ClkPackage)
        Dim strSql As String = String.Empty

        Try
            ' The check runs against the database file this instance opened, since each
            ' CvdbReader instance may use a different file. When the check is False, the
            ' method returns before opening a connection, and the package gets no tags.
            Dim blnTagTableAvailable As Boolean = Me.HasColumn("CV_Tags", "ID")
            ' The shared property is overwritten on each call, so it reflects whichever reader
            ' instance ran this method last.
            IsTagTableAvailable = blnTagTableAvailable

            If Not blnTagTableAvailable Then
                Return
            End If

            ' The comma join with the a.TagID = b.ID condition acts as an inner join: map rows
            ' pointing to a missing tag produce nothing.
            strSql = String.Format("SELECT b.* FROM CV_TagMaps a, CV_Tags b WHERE a.TagID = b.ID AND a.VideoID = {0} ORDER BY b.TagTitle ASC ", recordID)
            Me.OpenConnection()

            Using cmd As New OleDb.OleDbCommand(strSql, Me.hdlDataConn)
                Using reader As OleDb.OleDbDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        Dim tag As CvTag = CvdbReader.TransformTagInfo(reader)
                        If tag IsNot Nothing Then
                            clkPkg.Tags.Add(tag)
                        End If
                    End While
                End Using
            End Using
        Finally
            ' The Finally also runs after the early Return above, so CloseConnection is called
            ' even when no connection was opened here.
            Me.CloseConnection()
        End Try
    End Sub

    ''' <summary>
    ''' Reads an Integer column from a DataRow. intValue is reset to 0 first, so every failure path
    ''' leaves 0 and returns False: a null value, a missing column, or text that does not parse.
    ''' Boxed Integers are unboxed; other types go through ToString, so a Short 5 gives 5, while a
    ''' Double 2.5 gives "2.5", which Integer.Parse rejects.
    ''' </summary>
    Public Shared Function TryToGetIntValue(ByVal sourceDataRow As DataRow,
                                            ByVal columnName As String,
                                            ByRef intValue As Integer) As Boolean
        Try
            intValue = 0
            Dim objValue As Object = sourceDataRow(columnName)
            If TypeOf objValue Is DBNull OrElse objValue Is Nothing Then
                Return False
            End If
            If TypeOf objValue Is Integer Then
                intValue = CType(objValue, Integer)
            Else
                intValue = Integer.Parse(objValue.ToString)
            End If
            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Same rules for the current row of an IDataReader; an unknown column name throws inside the
    ''' Try and comes back as False with intValue 0. A value beyond the Integer range also fails
    ''' with 0.
    ''' </summary>
    Public Shared Function TryToGetIntValue(ByVal reader As IDataReader,
                                            ByVal columnName As String,
                                            ByRef intValue As Integer) As Boolean
        Try
            intValue = 0
            Dim objValue As Object = reader.Item(columnName)
            If TypeOf objValue Is DBNull OrElse objValue Is Nothing Then
                Return False
            End If
            If TypeOf objValue Is Integer Then
                intValue = CType(objValue, Integer)
            Else
                intValue = Integer.Parse(objValue.ToString)
            End If
            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Long version of the reader helper. A boxed Integer is not a Long, so it takes the ToString
    ''' path: 7 becomes "7" and then 7.
    ''' </summary>
    Public Shared Function TryToGetLongValue(ByVal reader As IDataReader,
                                            ByVal columnName As String,
                                            ByRef lngValue As Long) As Boolean
        Try
            lngValue = 0
            Dim objValue As Object = reader.Item(columnName)
            If TypeOf objValue Is DBNull OrElse objValue Is Nothing Then
                Return False
            End If
            If TypeOf objValue Is Long Then
                lngValue = CType(objValue, Long)
            Else
                lngValue = Long.Parse(objValue.ToString)
            End If
            Return True
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Reads a String column from a DataRow. strValue starts empty, so failures leave an empty
    ''' string. Non-string values are converted with ToString, so Integer 42 gives "42", and an
    ''' empty stored string returns True.
    ''' </summary>
    Public Shared Function TryToGetStringValue(ByVal sourceDataRow As DataRow,
                                               ByVal columnName As String,
                                               ByRef strValue As String) As Boolean
        Try
            strValue = String.Empty
            Dim objValue As Object = sourceDataRow(columnName)
            If TypeOf objValue Is DBNull OrElse objValue Is Nothing Then
                Return False
            End If
            If TypeOf objValue Is String Then
                strValue = CType(objValue, String)
            Else
                strValue = objValue.ToString
            End If
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reader version with the same rules; callers that pass Nothing in still get an empty string
    ''' back on failure.
    ''' </summary>
    Public Shared Function TryToGetStringValue(ByVal reader As IDataReader,
                                               ByVal columnName As String,
                                               ByRef strValue As String) As Boolean
        Try
            strValue = String.Empty
            Dim objValue As Object = reader.Item(columnName)
            If TypeOf objValue Is DBNull OrElse objValue Is Nothing Then
                Return False
            End If
            If TypeOf objValue Is String Then
                strValue = CType(objValue, String)
            Else
                strValue = objValue.ToString
            End If
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Reads a date column from an IDataReader. The result is reset to Nothing, so null, missing or
    ''' unparseable values leave Nothing; text is parsed with DateTime.Parse using the current
    ''' culture.
    ''' </summary>
    Public Shared Function TryToGetDateTimeValue(ByVal reader As IDataReader,
                                               ByVal columnName As String,
                                               ByRef dateTimeValue As Nullable(Of DateTime)) As Boolean
        Try
            dateTimeValue = Nothing
            Dim objValue As Object = reader.Item(columnName)
            If TypeOf objValue Is DBNull OrElse objValue Is Nothing Then
                Return False
            End If
            If TypeOf objValue Is DateTime Then
                dateTimeValue = CType(objValue, DateTime)
            Else
                dateTimeValue = DateTime.Parse(objValue.ToString)
            End If
            Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Builds a video chapter from a typed row, requiring positive ID and VideoID. Any positive
    ''' SubtitleAvailable value marks a subtitle as present.
    ''' </summary>
    Public Shared Function TransformVideoChapterInfo(Of T As {ClkPackage.Chapter, New})(ByVal videoRow As ElvaRiaVideo.CV_VideoChaptersRow) As T
        If videoRow Is Nothing Then
            Return Nothing
        End If

        If videoRow.ID <= 0 OrElse videoRow.VideoID <= 0 Then
            Return Nothing
        End If

        Return New T With {.RecordID = videoRow.VideoID,
                           .ID = videoRow.ID,
                           .Number = videoRow.ChapterNumber,
                           .Time = videoRow.ChapterTime,
                           .Title = videoRow.ChapterTitle,
                           .Extension = videoRow.FileExtension,
                           .Size = BYTES_IN_KB * videoRow.FileSize,
                           .FileStatus = videoRow.FileStatus,
                           .SubtitleAvailable = videoRow.SubtitleAvailable > 0,
                           .Permission = videoRow.PermissionValue,
                           .Checksum = videoRow.Checksum}
    End Function

    ''' <summary>
    ''' Reader version of the chapter transform. Unlike the other reader transforms, it rejects
    ''' nothing: missing IDs read as 0 and a chapter object is still returned.
    ''' </summary>
    Public Shared Function TransformVideoChapterInfo(Of T As {ClkPackage.Chapter, New})(ByVal reader As IDataReader) As T
        Dim intDBID As Integer = 0
        TryToGetIntValue(reader, "ID", intDBID)

        Dim intRecordID As Integer = 0
        Call TryToGetIntValue(reader, "VideoID", intRecordID)

        Dim intOrder As Integer = 0
        Call TryToGetIntValue(reader, "ChapterNumber", intOrder)

        Dim intTime As Integer = 0
        Call TryToGetIntValue(reader, "ChapterTime", intTime)
        Dim strTitle As String = String.Empty
        Call TryToGetStringValue(reader, "ChapterTitle", strTitle)
        Dim strExt As String = String.Empty
        Call TryToGetStringValue(reader, "FileExtension", strExt)
        Dim intSize As Integer = 0
        Call TryToGetIntValue(reader, "FileSize", intSize)
        Dim lngSize As Long = BYTES_IN_KB * intSize
        Dim intFileStatus As Integer = 0
        Call TryToGetIntValue(reader, "FileStatus", intFileStatus)

        Dim intPermissionValue As Integer = 0
        Call TryToGetIntValue(reader, "PermissionValue", intPermissionValue)
        Dim intSubtitleAvailable As Integer = 0
        Call TryToGetIntValue(reader, "SubtitleAvailable", intSubtitleAvailable)
        Dim strChecksum As String = String.Empty
        Call TryToGetStringValue(reader, "Checksum", strChecksum)

        Dim vdoChapter As New T() With {.RecordID = intRecordID,
                                        .ID = intDBID,
                                        .Number = intOrder,
                                        .Time = intTime,
                                        .Title = strTitle,
                                        .Extension = strExt,
                                        .Size = lngSize,
                                        .FileStatus = intFileStatus,
                                        .SubtitleAvailable = intSubtitleAvailable > 0,
                                        .Permission = intPermissionValue,
                                        .Checksum = strChecksum}

        Return vdoChapter
    End Function

    ''' <summary>
    ''' Describes the .srt subtitle of a chapter. It copies Record and Number from the chapter, so
    ''' both must be set before it is called. The file is the Subtitles folder plus the chapter ID,
    ''' so chapter 15 gives Subtitles\15.srt.
    ''' </summary>
    Public Shared Function GetChapterSubtitleInfo(ByVal binaryDirPath As String, ByVal clkChapter As ClkPackage.Chapter) As ClkPackage.ChapterSubtitle
        Dim chapterSub As New ClkPackage.ChapterSubtitle
        chapterSub.Record = clkChapter.Record
        chapterSub.Chapter = clkChapter
        chapterSub.ID = clkChapter.ID
        chapterSub.Number = clkChapter.Number
        chapterSub.Title = clkChapter.Title
        chapterSub.Extension = ".srt"
        chapterSub.Path = String.Format("{0}{1}{2}{3}", binaryDirPath, "Subtitles\", clkChapter.ID, ".srt")

        Return chapterSub
    End Function

    ''' <summary>
    ''' Adds every video chapter of one record in ChapterNumber then ID order, with Record, Path, a
    ''' Number from 1 and, where flagged, a subtitle file.
    ''' </summary>
    Private Sub LoadVideoChapterInfo(ByVal recordID As Integer, ByVal clkPkg As ClkPackage)
        Dim strSql As String = String.Empty
        Try
            strSql = String.Format("SELECT * FROM CV_VideoChapters WHERE VideoID = {0} ORDER BY ChapterNumber ASC, ID ASC ", recordID)

            Me.OpenConnection()
            Using cmd As New OleDb.OleDbCommand(strSql, Me.hdlDataConn)
                Using reader As OleDb.OleDbDataReader = cmd.ExecuteReader()
                    Dim intOrder As Integer = 1
                    While reader.Read()
                        Dim info As ClkPackage.Chapter = Me.TransformVideoChapterInfo(Of ClkPackage.Chapter)(reader)
                        If info IsNot Nothing Then
                            info.Record = clkPkg
                            ' Chapter media files sit under the Files folder, named by the chapter
                            ' ID plus its stored extension.
                            Dim strPath As String = String.Format("{0}{1}{2}{3}", Me.strBiPath, "Files\", info.ID, info.Extension)
                            info.Path = strPath
                            info.Number = intOrder
                            intOrder += 1

                            ' The subtitle is built last because GetChapterSubtitleInfo copies
                            ' Record and Number, which were assigned just above.
                            If info.SubtitleAvailable Then
                                ' BinaryDirPath returns the same field as strBiPath, with Nothing
                                ' mapped to an empty string.
                                info.SubtitleFile = CvdbReader.GetChapterSubtitleInfo(Me.BinaryDirPath, info)
                            End If

                            clkPkg.Chapters.Add(info)
                        End If
                    End While
                End Using
            End Using
        Finally
            Me.CloseConnection()
        End Try
    End Sub



#End Region

#Region "Instance Properties/Variables"
    ''' <summary>
    ''' Binary directory ending in one separator, or empty. Every file path above starts with it,
    ''' and InitializeDataPaths fills it when it is still empty.
    ''' </summary>
    Private strBiPath As String
    ''' <summary>
    ''' Local cache directory handed to the cache reader; it falls back to the binary directory when
    ''' no other value is found.
    ''' </summary>
    Private localCacheDataPath As String = Nothing

    Public Property BinaryDirPath As String Implements ICvdbReader.BinaryDirPath
        Get
            ' Maps Nothing to empty so callers building paths never concatenate Nothing.
            If strBiPath Is Nothing Then
                strBiPath = String.Empty
            End If
            Return Me.strBiPath
        End Get
        Set(value As String)
            Dim objDir As FileInfo = Nothing
            If value Is Nothing Then
                Me.strBiPath = String.Empty
            ElseIf value.Length = 0 Then
                Me.strBiPath = String.Empty
            Else
                ' Trailing separators are trimmed and exactly one is added, and FullName then
                ' resolves relative paths against the current directory. So data\bin\\ becomes
                ' data\bin\, and then an absolute path ending with a separator.
                objDir = New FileInfo(value.TrimEnd(IO.Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar)
                Me.strBiPath = objDir.FullName
            End If
        End Set
    End Property

    ''' <summary>
    ''' Nothing or empty stores an empty string; any other value is made absolute and given exactly
    ''' one trailing separator.
    ''' </summary>
    Public Property LocalCacheDirPath As String Implements ICvdbReader.LocalCacheDirPath
        Get
            Return localCacheDataPath
        End Get
        Set(value As String)
            If String.IsNullOrEmpty(value) Then
                localCacheDataPath = String.Empty
                Return
            End If

            localCacheDataPath = Path.GetFullPath(value)
            ' Trimming before appending keeps a value that already ends with a separator from
            ' ending with two.
            localCacheDataPath = localCacheDataPath.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        End Set
    End Property

#End Region

#Region "Instance Constructors/Destructors"
    ''' <summary>
    ''' Both paths start empty so InitializeDataPaths can fill them on the first LoadRecordInfo
    ''' call.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Me.strBiPath = String.Empty
        Me.localCacheDataPath = String.Empty
        Me.IsReadOnly = True
    End Sub

    ''' <summary>
    ''' The database path goes to the base class, which owns the connection; the paths start empty
    ''' as in the parameterless constructor.
    ''' </summary>
    Public Sub New(ByVal lpDbPath As String)
        MyBase.New(lpDbPath)
        Me.strBiPath = String.Empty
        Me.localCacheDataPath = String.Empty
        Me.IsReadOnly = True
    End Sub

    ''' <summary>
    ''' Standard dispose pattern: release through Dispose(True), then skip finalization since
    ''' cleanup has already run.
    ''' </summary>
    Public Overloads Sub Dispose()
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' This class holds nothing of its own to release, so disposal is left to the base class.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub
#End Region

    ''' <summary>
    ''' Fills clkPkg with one record and its children. If the main row is missing it returns with
    ''' the package otherwise untouched. Each step opens and closes the connection on its own, and
    ''' an exception from a step ends the load and reaches the caller.
    ''' </summary>
    Public Sub LoadRecordInfo(ByVal intRecordID As Integer, ByVal clkPkg As ClkPackage) Implements ICvdbReader.LoadRecordInfo
        ' Paths are resolved first because the cover image, chapter, image, audio, learning object
        ' and resource steps all build file paths from them.
        Call Me.InitializeDataPaths()

        If Me.LoadRecordMainInfo(intRecordID, clkPkg) = False Then
            Return
        End If

        ' The cover image is looked up only when the main row named a file.
        If (Not String.IsNullOrEmpty(clkPkg.CoverImageFileName)) Then
            clkPkg.CoverImage = Me.GetCoverImageFileInfo(clkPkg.CoverImageFileName)
        End If

        ' A SeriesID of 0 or below means the record has no series, so no query is run.
        If clkPkg.SeriesID > 0 Then
            clkPkg.Series = Me.GetSeriesInfoByID(clkPkg.SeriesID)
        End If

        ' Only the child table matching the package type is read. Undefined or unknown types are
        ' logged, and resources and tags are still loaded afterwards.
        Select Case clkPkg.Package_Type
            Case ClkPackage.ObjectType.Audio
                Me.LoadAudioCollectionInfo(intRecordID, clkPkg)

            Case ClkPackage.ObjectType.ImageCollection
                Me.LoadImageCollectionInfo(intRecordID, clkPkg)

            Case ClkPackage.ObjectType.LearningObject
                Me.LoadLearningObjectInfo(intRecordID, clkPkg)

            Case ClkPackage.ObjectType.PodcastEpisodes
                Me.LoadPodcastEpisodeInfo(intRecordID, clkPkg)

            Case ClkPackage.ObjectType.Undefined
                Call Log.LoggerManager(Of CvLogger).RecordMessage(Nothing, "Cannot identify the record type. Record ID: " & CStr(intRecordID) & ", Source: " & Me.strDataSource, "{D0022B5D-318F-4b64-A143-D4B6E2B0A399}")

            Case ClkPackage.ObjectType.Video
                Me.LoadVideoChapterInfo(intRecordID, clkPkg)

            Case Else
                Call Log.LoggerManager(Of CvLogger).RecordMessage(Nothing, "Cannot identify the record type. Record ID: " & CStr(intRecordID) & ", Source: " & Me.strDataSource, "{0D66E7F1-00B7-4f07-89D0-291B63591F95}")
        End Select

        ' Resources and tags are loaded for every record whose main row was found, whatever its
        ' type.
        Call Me.LoadResourceInfo(intRecordID, clkPkg)
        Call Me.LoadTagInfo(intRecordID, clkPkg)

        ' The cache step runs last, so it receives the fully loaded package; its success value is
        ' not used.
        If clkPkg.ContentCacheRequired Then
            Call Me.LoadCachedDataInfo(clkPkg)
        End If
    End Sub

    ''' <summary>
    ''' Returns the distinct non-empty values of one column. The result is Nothing for an empty
    ''' table or column name, a name containing ], or any query error; it is an empty list when no
    ''' value qualifies.
    ''' </summary>
    Public Function GetDistinctColumnContent(tableName As String, columnName As String) As List(Of String)
        Dim psSQLText As String = String.Empty
        Dim values As New List(Of String)
        Try
            If String.IsNullOrEmpty(tableName) OrElse String.IsNullOrEmpty(columnName) Then
                Return Nothing
            End If

            ' Names are wrapped in brackets below; rejecting ] keeps a name from ending its
            ' bracketed identifier early.
            If tableName.Contains("]") OrElse columnName.Contains("]") Then
                Return Nothing
            End If

            psSQLText = String.Format("SELECT DISTINCT [{0}] FROM [{1}] WHERE [{2}] IS NOT NULL ", columnName, tableName, columnName)
            Call Me.OpenConnection()

            Using hdlCMD As New OleDb.OleDbCommand(psSQLText, Me.hdlDataConn)
                Using hdlDR As OleDb.OleDbDataReader = hdlCMD.ExecuteReader
                    While hdlDR.Read
                        Dim _temp As String = Nothing
                        ' The value is read by the column's own name; empty strings are dropped,
                        ' so the list holds only non-empty text.
                        If TryToGetStringValue(hdlDR, columnName, _temp) Then
                            If Not String.IsNullOrEmpty(_temp) Then
                                values.Add(_temp)
                            End If
                        End If
                    End While
                End Using
            End Using
            Return values
        Catch ty_Thread As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ' Errors are logged with the table and column names and reported as Nothing rather
            ' than rethrown.
            Call Log.LoggerManager(Of CvLogger).RecordMessage(ex, "Error occurred while getting distinct column content info. Table: " & tableName & ", Column Name: " & columnName, "{7BBB1D8E-C112-41d1-8697-D656C7602E05}")
            Return Nothing
        Finally
            Call Me.CloseConnection()
        End Try
    End Function

    ''' <summary>
    ''' Runs the cache reader over the binary directory with the local cache path and returns its
    ''' result. Errors other than thread aborts are logged and turned into False.
    ''' </summary>
    Private Function LoadCachedDataInfo(ByVal lpClkPkg As ClkPackage) As Boolean
        Try
            Using cacheReader As New CvCache.CvdbCacheReader(Me.strBiPath) With {.LocalCacheDataPath = Me.localCacheDataPath}
                Return cacheReader.FillCachedData(lpClkPkg)
            End Using
        Catch ty_Thread As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            Call Log.LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{06CEDAD4-FC9F-4acd-8167-FE4A449954AB}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Fills only the paths that are still empty, so values set through the properties win. CvNetEx
    ''' values are stored in the fields directly, without the normalization the property setters
    ''' apply.
    ''' </summary>
    Private Sub InitializeDataPaths()
        Using netEx As New CvNetEx
            If String.IsNullOrEmpty(Me.strBiPath) Then
                Me.strBiPath = netEx.GetLibraryServerDataPath()
            End If

            If String.IsNullOrEmpty(Me.localCacheDataPath) Then
                Me.localCacheDataPath = netEx.GetLibraryServerLocalCachePath()
            End If

            ' If CvNetEx also has no cache path, the cache uses the binary directory: a binary
            ' path of C:\Lib\ with no cache path makes the cache C:\Lib\.
            If String.IsNullOrEmpty(Me.localCacheDataPath) Then
                Me.localCacheDataPath = Me.strBiPath
            End If
        End Using
    End Sub

End Class
