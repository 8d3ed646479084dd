' Reads library data from a CV database through OleDb: the category tree, video and content ID
' lists, records, tags and tag-to-content maps. Both constructors copy the database file to a
' temporary file and set DataSource to that copy, so every query reads the copy. Each query method
' opens the connection, walks a data reader and closes the connection in Finally.
' GetLibraryCategoryList collects parent and child ID maps while reading, breaks cycles with
' CircularReferenceModify, then links Parent references and, from the root, Children lists.
' GetLibraryRecordTagList loads tags with GetAllTags before GetAllTagMap matches each map row
' against those tags and the video IDs.
Imports ClkPackage
Imports CaptureAndConvert.CvUtility
Imports System.Data.OleDb

''' <summary>
''' Provides type of CV Database content
''' </summary>
Public Class CvdbCollectionReader
    Inherits Database

    ''' <summary>
    ''' ID of the root category. Category rows with an ID at or below it are not added, and
    ''' categories caught in a parent cycle are reattached under this key.
    ''' </summary>
    Const ROOT_CATEGORY_ID = 0

    ''' <summary>
    ''' Owns the temporary copy of the database and is disposed in Dispose.
    ''' </summary>
    Dim ctrlTmpFile As CvTempFileController

    ''' <summary>
    ''' Get all library categories linked to their parent and child categories
    ''' </summary> 
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetLibraryCategoryList(Of T As {New, ICvCategory})() As Dictionary(Of Integer, T)
        ' These two maps are passed to CvdbReader.TransformCategoryInfo for each row. Afterwards
        ' they are read as parent ID to child IDs, and child ID to parent ID.
        Dim parentChildList As Dictionary(Of Integer, List(Of Integer)) = New Dictionary(Of Integer, List(Of Integer))
        Dim childParentPairList As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
        Dim libraryCategoryHash As Dictionary(Of Integer, T) = New Dictionary(Of Integer, T)
        Dim strSQL As String = "SELECT * FROM CV_Categories ORDER BY CategoryTitle, ID;"
        ' A freshly constructed T serves as the root. It is stored under its own ID before any row
        ' is read, so LinkToChildCategories can start from it.
        Dim objRoot As New T

        libraryCategoryHash.Add(objRoot.ID, objRoot)

        Try
            OpenConnection()

            Using cmd As New OleDbCommand(strSQL, hdlDataConn)
                Using reader As OleDbDataReader = cmd.ExecuteReader()
                    If (Not reader Is Nothing) Then
                        Do While (reader.Read())
                            Dim category As T = CvdbReader.TransformCategoryInfo(Of T)(reader _
                                                                                      , parentChildList _
                                                                                      , childParentPairList)
                            ' Only IDs above the root are stored. A repeated ID would make
                            ' Dictionary.Add throw.
                            If (Not category Is Nothing AndAlso category.ID > ROOT_CATEGORY_ID) Then
                                libraryCategoryHash.Add(category.ID, category)
                            End If
                        Loop
                    End If
                End Using
            End Using
        Finally
            ' Runs even when the query or a row transform throws, so the connection is not left
            ' open.
            CloseConnection()
        End Try

        ' Cycles must be broken before linking. In a cycle such as 5→7, 7→5, LinkToParentCategory
        ' would recurse forever, because neither Parent is set until the recursion returns.
        CircularReferenceModify(parentChildList, childParentPairList)
        For Each primeCate As KeyValuePair(Of Integer, T) In libraryCategoryHash
            ' Each call links the whole ancestor chain, so later visits to an ancestor stop at
            ' once on its existing Parent.
            LinkToParentCategory(primeCate.Value, libraryCategoryHash, childParentPairList)
        Next

        ' Children are filled top-down from the root. A category whose chain does not reach the
        ' root keeps its Parent but is never added to any Children list.
        LinkToChildCategories(objRoot, libraryCategoryHash, parentChildList)

        Return libraryCategoryHash
    End Function

    ''' <summary>
    ''' Walks upward from id through the child-to-parent map and reports whether targetId is met.
    ''' For pairs 5→7 and 7→5, the call (7, 5) finds 7's parent is 5 and returns True. For pairs 5→7
    ''' and 7→0, it reaches 0 and returns False, unless 0 itself has a parent.
    ''' </summary>
    Private Function IsCircularReferenced(id As Integer _
                                          , targetId As Integer _
                                          , childParentPairList As Dictionary(Of Integer, Integer)) As Boolean
        ' A category listed as its own parent counts as circular.
        If (id = targetId) Then
            Return True
        End If

        ' A chain that reaches targetId does so within Count steps; a longer walk has
        ' entered a cycle that does not contain targetId.
        Dim steps As Integer = 0
        ' The step bound limits the walk to Count+1 lookups. With 5→7, 7→8, 8→7 and target 5, the
        ' walk would otherwise loop between 7 and 8 forever.
        Do While (childParentPairList.ContainsKey(id) AndAlso steps <= childParentPairList.Count)
            Dim pid As Integer = childParentPairList.Item(id)

            If (pid = targetId) Then
                Return True
            End If

            id = pid
            steps += 1
        Loop

        Return False
    End Function

    ''' <summary>
    ''' Detaches every category whose parent chain leads back to itself. It removes the category
    ''' from its old parent's child list, sets its parent to 0 and adds it to the root's children.
    ''' For 5→7 and 7→5, both 5 and 7 are detected and both end up directly under the root.
    ''' </summary>
    Private Sub CircularReferenceModify(parentChildList As Dictionary(Of Integer, List(Of Integer)) _
                                        , childParentPairList As Dictionary(Of Integer, Integer))
        Dim removingChildList As New List(Of Integer)

        ' IDs are collected first and changed in a second loop, because changing a Dictionary
        ' while For Each enumerates it throws.
        For Each primeItem As KeyValuePair(Of Integer, Integer) In childParentPairList
            If (IsCircularReferenced(primeItem.Value, primeItem.Key, childParentPairList)) Then
                removingChildList.Add(primeItem.Key)
            End If
        Next

        For Each removingChild As Integer In removingChildList
            Dim parentCid = childParentPairList(removingChild)

            If (parentChildList(parentCid).Contains(removingChild)) Then
                parentChildList(parentCid).Remove(removingChild)
            End If

            ' 0 is the same value as ROOT_CATEGORY_ID, so later linking treats this category as a
            ' direct child of the root.
            childParentPairList(removingChild) = 0

            ' The check keeps the root's child list free of duplicates.
            If (Not parentChildList(ROOT_CATEGORY_ID).Contains(removingChild)) Then
                parentChildList(ROOT_CATEGORY_ID).Add(removingChild)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Set the parent category For specific category.
    ''' </summary> 
    ''' <param name="category"></param>
    ''' <param name="libraryCategoryHash"></param>
    ''' <param name="childParentPair"></param>
    ''' <remarks></remarks>
    Private Function LinkToParentCategory(Of T As ICvCategory)(category As T _
                                                               , libraryCategoryHash As Dictionary(Of Integer, T) _
                                                               , childParentPair As Dictionary(Of Integer, Integer)) As ICvCategory
        ' An existing Parent means the chain above has already been linked. This also ends the
        ' recursion when ancestors are shared.
        If (Not category.Parent Is Nothing) Then
            Return category
        End If

        If (childParentPair.ContainsKey(category.ID)) Then
            Dim parentId As Integer = childParentPair(category.ID)
            ' A parent ID that was not loaded leaves Parent as Nothing.
            If (libraryCategoryHash.ContainsKey(parentId)) Then
                Dim cateParent As T = libraryCategoryHash(parentId)
                ' A non-root parent is linked to its own parent first; the call returns that same
                ' parent object, which is then assigned. The root needs no further lookup, so it
                ' is assigned directly.
                If (parentId > ROOT_CATEGORY_ID) Then
                    category.Parent = LinkToParentCategory(cateParent, libraryCategoryHash, childParentPair)
                Else
                    category.Parent = cateParent
                End If
            End If
        End If

        Return category
    End Function

    ''' <summary>
    ''' Find all of sub categories of specific category.
    ''' </summary> 
    ''' <param name="parentCategory"></param>
    ''' <param name="libraryCategoryHash"></param>
    ''' <param name="parentChildList"></param>
    ''' <remarks></remarks>
    Private Sub LinkToChildCategories(Of T As ICvCategory)(parentCategory As T _
                                                           , libraryCategoryHash As Dictionary(Of Integer, T) _
                                                           , parentChildList As Dictionary(Of Integer, List(Of Integer)))
        ' Needs both a child list and a loaded category for the ID; otherwise nothing is linked
        ' below it.
        If (parentChildList.ContainsKey(parentCategory.ID) AndAlso libraryCategoryHash.ContainsKey(parentCategory.ID)) Then
            Dim childs As List(Of Integer) = parentChildList(parentCategory.ID)

            For Each childID As Integer In childs
                If (libraryCategoryHash.ContainsKey(childID)) Then
                    Dim child As T = libraryCategoryHash(childID)
                    ' The check prevents a duplicate entry when the same child ID appears twice,
                    ' or when this runs again on the same objects.
                    If (Not parentCategory.Children.Contains(child)) Then
                        parentCategory.Children.Add(child)
                    End If

                    ' Recursion depth equals the tree depth. This relies on
                    ' CircularReferenceModify having removed cycles.
                    LinkToChildCategories(child, libraryCategoryHash, parentChildList)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Call Overload function to Get all library record IDs.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetLibraryVideoIDList() As List(Of Integer)
        ' 0 fails the categoryId > 0 test in the overload, so IDs from all categories are
        ' returned.
        Return GetLibraryVideoIDList(0)
    End Function

    Function GetLibraryContentIds() As List(Of Integer)
        ' 0 selects all categories, as in GetLibraryVideoIDList.
        Return GetLibraryContentIds(0)
    End Function

    ''' <summary>
    ''' Get all record IDs in specific category.
    ''' </summary>
    ''' <param name="categoryId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetLibraryVideoIDList(categoryId As Integer) As List(Of Integer)
        Dim videoIdList As New List(Of Integer)
        Dim strSQL As String = Nothing

        ' A positive categoryId restricts the query to that category, and zero or a negative value
        ' queries every category. Both forms keep only rows with ObjectTypeID 1.
        If (categoryId > 0) Then
            ' categoryId is an Integer, so only digits and an optional sign can enter the SQL
            ' text.
            strSQL = String.Format("SELECT b.ID FROM CV_Categories a, CV_Videos b WHERE a.ID = b.CategoryID AND a.ID={0} AND b.ObjectTypeID=1 ORDER BY a.ID, b.ID;", categoryId)
        Else
            strSQL = "SELECT b.ID FROM CV_Categories a, CV_Videos b WHERE a.ID = b.CategoryID AND b.ObjectTypeID=1 ORDER BY a.ID, b.ID;"
        End If

        Try
            OpenConnection()
            Using cmd As New OleDbCommand(strSQL, hdlDataConn)
                Using reader As OleDbDataReader = cmd.ExecuteReader()
                    If (Not reader Is Nothing) Then
                        Do While (reader.Read())
                            Dim videoId As Integer = 0
                            ' Rows whose ID does not parse, or is not positive, are skipped
                            ' silently.
                            If (Integer.TryParse(reader("ID").ToString, videoId) AndAlso videoId > 0) Then
                                videoIdList.Add(videoId)
                            End If
                        Loop
                    End If
                End Using
            End Using
        Finally
            CloseConnection()
        End Try

        Return videoIdList
    End Function

    ''' <summary>
    ''' Get all content IDs in specific category.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function GetLibraryContentIds(categoryId As Integer) As List(Of Integer)
        Dim videoIdList As New List(Of Integer)
        Dim strSQL As String = Nothing

        If (categoryId > 0) Then
            ' Same as GetLibraryVideoIDList, except that rows with ObjectTypeID 1 or 3 are
            ' included.
            strSQL = String.Format("SELECT b.ID FROM CV_Categories a, CV_Videos b WHERE a.ID = b.CategoryID AND a.ID={0} AND b.ObjectTypeID IN(1, 3) ORDER BY a.ID, b.ID;", categoryId)
        Else
            strSQL = "SELECT b.ID FROM CV_Categories a, CV_Videos b WHERE a.ID = b.CategoryID AND b.ObjectTypeID IN(1, 3) ORDER BY a.ID, b.ID;"
        End If

        Try
            OpenConnection()
            Using cmd As New OleDbCommand(strSQL, hdlDataConn)
                Using reader As OleDbDataReader = cmd.ExecuteReader()
                    If (Not reader Is Nothing) Then
                        Do While (reader.Read())
                            Dim videoId As Integer = 0
                            If (Integer.TryParse(reader("ID").ToString, videoId) AndAlso videoId > 0) Then
                                videoIdList.Add(videoId)
                            End If
                        Loop
                    End If
                End Using
            End Using
        Finally
            CloseConnection()
        End Try

        Return videoIdList
    End Function

    ''' <summary>
    ''' Get the records from DB by type with nessesary category Info  and sort by record title.
    ''' </summary> 
    ''' <typeparam name="T"></typeparam>
    ''' <param name="objectType"></param>
    ''' <returns>Return the record list</returns>
    ''' <remarks></remarks>
    Function GetRecordList(Of T As {New, ICvdbRecord})(objectType As ObjectType) As Dictionary(Of Integer, T)
        ' The enum is converted to its integer value to match ObjectTypeID. Only records joined to
        ' an existing category are returned.
        Dim strFilterSQL As String = String.Format("SELECT b.* FROM CV_Categories a, CV_Videos b WHERE a.ID=b.CategoryID AND b.ObjectTypeID={0} ORDER BY b.VideoTitle, b.ID;", CInt(objectType))
        Return GetRecordListBySql(Of T)(strFilterSQL)
    End Function

    ''' <summary>
    ''' Get the records from DB.
    ''' </summary> 
    ''' <typeparam name="T"></typeparam>
    ''' <param name="sql"></param>
    ''' <returns>Return the record list</returns>
    ''' <remarks></remarks>
    Function GetRecordListBySql(Of T As {New, ICvdbRecord})(sql As String) As Dictionary(Of Integer, T)
        Dim recList As New Dictionary(Of Integer, T)

        Try
            OpenConnection()
            Using cmd As New OleDbCommand(sql, hdlDataConn)
                Using reader As OleDbDataReader = cmd.ExecuteReader()
                    ' The reader check sits in the loop condition, so a Nothing reader yields an
                    ' empty dictionary.
                    Do While (Not reader Is Nothing AndAlso reader.Read())
                        Dim rec As New T

                        CvdbReader.LoadCvDbRecordMainInfo(reader, rec)
                        ' The first row for an ID wins, and rows that load with an ID of 0 or
                        ' below are dropped.
                        If (rec.ID > 0 AndAlso Not recList.ContainsKey(rec.ID)) Then
                            recList.Add(rec.ID, rec)
                        End If
                    Loop
                End Using
            End Using

            ' Returning inside Try still runs the Finally, so the connection closes before the
            ' caller gets the dictionary.
            Return recList
        Finally
            CloseConnection()
        End Try
    End Function

    ''' <summary>
    ''' Reference function to GetLibraryTagList and GetLibraryRecordTagList
    '''  to Get the Tags of Record by record type
    ''' </summary> 
    Function GetLibraryRecordTagList(ByRef tagList As Dictionary(Of Integer, CvTag)) As Dictionary(Of Integer, List(Of CvTag))
        ' The Nothing arguments are replaced with new lists by the overload, and their contents
        ' are discarded here.
        Return GetLibraryRecordTagList(tagList, Nothing, Nothing)
    End Function

    ''' <summary>
    ''' Get the Tags of Record by record type
    ''' </summary> 
    ''' <remarks></remarks>
    Function GetLibraryRecordTagList(ByRef tagList As Dictionary(Of Integer, CvTag) _
                                     , ByRef emptyTagList As List(Of Integer) _
                                     , ByRef lostTagMapList As List(Of Integer)) As Dictionary(Of Integer, List(Of CvTag))
        ' The lists passed in are replaced, not appended to, so the caller always receives lists
        ' that hold only this call's results.
        emptyTagList = New List(Of Integer)
        lostTagMapList = New List(Of Integer)
        ' Tags must be loaded first, because GetAllTagMap checks every map row's TagID against
        ' this dictionary.
        tagList = GetAllTags(emptyTagList)

        ' Only content with ObjectTypeID 1, from any category, can receive tags. Map rows pointing
        ' at other content are reported as lost.
        Dim videoIDList As List(Of Integer) = GetLibraryVideoIDList()
        Return GetAllTagMap(videoIDList, tagList, lostTagMapList)
    End Function

    ''' <summary>
    ''' Reference function to GetLibraryTagList 
    '''  to Get the Tags of Record by record type
    ''' </summary> 
    Function GetLibraryTagList() As Dictionary(Of Integer, CvTag)
        ' The ByRef argument is replaced inside the overload, so passing Nothing is accepted.
        Return GetLibraryTagList(Nothing)
    End Function

    ''' <summary>
    ''' Get the Tags of Record by table name
    ''' </summary> 
    ''' <remarks></remarks>
    Function GetLibraryTagList(ByRef emptyTagList As List(Of Integer)) As Dictionary(Of Integer, CvTag)
        emptyTagList = New List(Of Integer)
        Return GetAllTags(emptyTagList)
    End Function

    ''' <summary>
    ''' Get the All Tags in DB by table name
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAllTags(emptyTagList As List(Of Integer)) As Dictionary(Of Integer, CvTag)
        Dim strSQL As String = Nothing
        Dim tagHash As Dictionary(Of Integer, CvTag) = New Dictionary(Of Integer, CvTag)
        strSQL = "SELECT * FROM CV_Tags ORDER BY TagTitle, ID;"

        Try
            OpenConnection()
            Using cmd As New OleDbCommand(strSQL, hdlDataConn)
                Using reader As OleDbDataReader = cmd.ExecuteReader()
                    If (Not reader Is Nothing) Then
                        Do While (reader.Read())
                            Dim tag As CvTag = CvdbReader.TransformTagInfo(reader)
                            ' A tag is kept only with a positive ID and a non-empty name. Any
                            ' other row's ID goes to emptyTagList, when a list is given.
                            If (Not tag Is Nothing AndAlso tag.ID > 0 AndAlso Not String.IsNullOrEmpty(tag.Name)) Then
                                tagHash.Add(tag.ID, tag)
                            ElseIf (Not emptyTagList Is Nothing AndAlso Not emptyTagList.Contains(tag.ID)) Then
                                ' The Contains check keeps each ID at most once.
                                emptyTagList.Add(tag.ID)
                            End If
                        Loop
                    End If
                End Using
            End Using
        Finally
            CloseConnection()
        End Try

        Return tagHash
    End Function

    ''' <summary>
    ''' Get all of Tag and Content relationship 
    ''' </summary>
    ''' <param name="recordList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetAllTagMap(recordList As List(Of Integer) _
                                  , tagList As Dictionary(Of Integer, CvTag) _
                                  , lostTagMapList As List(Of Integer)) As Dictionary(Of Integer, List(Of CvTag))
        ' Keyed by content ID. The lists hold the same CvTag objects that tagList holds.
        Dim tags As New Dictionary(Of Integer, List(Of CvTag))
        Dim strSQl As String = Nothing

        strSQl = "SELECT * FROM CV_TagMaps;"

        Try
            OpenConnection()
            Using cmd As New OleDbCommand(strSQl, hdlDataConn)
                Using reader As OleDbDataReader = cmd.ExecuteReader()
                    If (Not reader Is Nothing) Then
                        Do While (reader.Read())
                            'Get tag map ID
                            Dim mapID As Integer = 0

                            ' A DBNull or unparsable ID leaves mapID at 0, which sends the row to
                            ' the lost branch.
                            If (Not TypeOf reader("ID") Is System.DBNull) Then
                                Integer.TryParse(reader("ID").ToString, mapID)
                            End If

                            'Get Tag ID
                            Dim tagID As Integer = 0
                            ' Each ID is read only if the previous one was valid, and any failure
                            ' leaves the later IDs at 0. Example: map 12 with TagID 4 absent from
                            ' tagList gets tagID 0, so VideoID is never read and 12 is added to
                            ' lostTagMapList.
                            If (mapID > 0 AndAlso Not TypeOf reader("TagID") Is System.DBNull) Then
                                Integer.TryParse(reader("TagID").ToString, tagID)
                                If (Not tagList.ContainsKey(tagID) OrElse tagList(tagID) Is Nothing) Then
                                    tagID = 0
                                End If
                            End If

                            'Get Content ID
                            Dim contentID As Integer = 0
                            If (tagID > 0 AndAlso Not TypeOf reader("VideoID") Is System.DBNull) Then
                                Integer.TryParse(reader("VideoID").ToString, contentID)
                                ' Content IDs not in recordList, such as records of other object
                                ' types, invalidate the map row.
                                If (Not recordList.Contains(contentID)) Then
                                    contentID = 0
                                End If
                            End If

                            If (mapID > 0 AndAlso tagID > 0 AndAlso contentID > 0) Then
                                If (Not tags.ContainsKey(contentID)) Then
                                    tags.Add(contentID, New List(Of CvTag))
                                End If

                                tags(contentID).Add(tagList(tagID))
                            ElseIf (Not lostTagMapList Is Nothing AndAlso Not lostTagMapList.Contains(mapID)) Then
                                lostTagMapList.Add(mapID)
                            End If
                        Loop
                    End If
                End Using
            End Using
        Finally
            CloseConnection()
        End Try

        Return tags
    End Function

    ''' <summary>
    ''' Gets the database path from CvNetEx, then works on a temporary copy like the other
    ''' constructor.
    ''' </summary>
    Public Sub New()
        Dim dbFile As String = Nothing

        Using client As New CvNetEx
            dbFile = client.GetLibraryServerDatabasePath()
        End Using

        ctrlTmpFile = New CvTempFileController
        ' The copy keeps the source file's extension. File.Copy without the overwrite flag throws
        ' if the temporary path already exists.
        Dim tmpFileCpy As String = ctrlTmpFile.GetTempFile(IO.Path.GetExtension(dbFile), True)
        IO.File.Copy(dbFile, tmpFileCpy)

        ' All later queries run against this copy, so changes made to the original file after
        ' construction are not seen.
        DataSource = tmpFileCpy
    End Sub

    Public Sub New(dbFilePath As String)
        ctrlTmpFile = New CvTempFileController
        Dim tmpFileCpy As String = ctrlTmpFile.GetTempFile(IO.Path.GetExtension(dbFilePath), True)
        IO.File.Copy(dbFilePath, tmpFileCpy)

        DataSource = tmpFileCpy
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The temporary file controller is disposed before the base class releases its own
        ' resources.
        If (Not ctrlTmpFile Is Nothing) Then ctrlTmpFile.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
