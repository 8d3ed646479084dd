' Loads a video library database into a typed in-memory data set and builds record packages and
' category trees from it. LoadLibraryContent fills the tables through overridable per-table
' loaders over a read-only connection, and every later query reads that shared data set, so it
' must run before the readers can return anything. LoadRecordInfo resolves the folder paths, reads
' the main row, then adds the category chain, cover image, series, the items for the record's
' type, resources, tags and, if required, cached data to a ClkPackage. GetLibraryCategoryList
' builds the whole category tree, first moving categories caught in parent loops under the root.
' Dispose clears and releases the data set.
Imports ElvaRia.Package
Imports ElvaRia.Package.XmlListener
Imports System.IO
Imports System.Data.SqlClient
Imports ElvaRia.Package.Common

''' <summary>
''' Reader over one ElvaRiaVideo data set held in dsLib. Most child file paths are built as
''' BinaryDirPath plus a fixed subfolder plus the item ID and extension, so BinaryDirPath must end
''' with a separator, which its setter and InitializePaths take care of.
''' </summary>
Public Class CvdbReaderFromDataSet
    Implements ICvdbReader, IDisposable

    ''' <summary>
    ''' Key under which GetLibraryCategoryList stores the bare root category, and the parent ID
    ''' given to categories lifted out of a loop.
    ''' </summary>
    Private Const ROOT_CATEGORY_ID = 0

    Protected Const DATABASE_SYSTEM_OBJECT_TABLE As String = "MSysObjects"
    Protected Const DATABASE_SYSTEM_OBJECT_TABLE_USER_TABLE_COLUMN_COLUMN_NAME As String = "Name"

    Private disposedValue As Boolean ' To detect redundant calls
    Private localCacheDataDirPath As String

    Private Const BYTES_IN_KB As Long = 1024

    ''' <summary>
    ''' In-memory copy of the library tables. Every lookup in this class reads it, and it stays
    ''' empty until LoadLibraryContent has filled it.
    ''' </summary>
    Protected dsLib As ElvaRiaVideo

    ''' <summary>
    ''' Base folder for binary files. When set through BinaryDirPath it holds a full path ending in
    ''' one directory separator, or String.Empty.
    ''' </summary>
    Private biDirPath As String

#Region "Public Interface"

#Region "Public Function (Read Only)"

    ''' <summary>
    ''' A new dictionary is made on every call, so parent links read on one call never carry into
    ''' the next.
    ''' </summary>
    Public Function GetCategoryInfo(Of T As {ICvCategory, New})(id As Integer) As T
        Dim childParentPairList As New Dictionary(Of Integer, Integer)
        Return GetLinkedCategoryInfo(Of T)(id, childParentPairList)
    End Function

    ''' <summary>
    ''' Get a category info by Id.
    ''' </summary>
    Private Function GetSingleCategoryInfo(Of T As {ICvCategory, New})(categoryID As Integer, childParentPair As Dictionary(Of Integer, Integer)) As T

        ' FirstOrDefault gives Nothing when no row has this ID, and that Nothing is what is handed
        ' to the transform.
        Return CvdbReader.TransformCategoryInfo(Of T)((From category In dsLib.CV_Categories Where category.ID = categoryID).FirstOrDefault, Nothing, childParentPair)

    End Function

    ''' <summary>
    ''' Builds the category and its whole ancestor chain by recursing on the parent ID found in
    ''' childParentPair, with 0 when there is no entry. The top of the chain, a parent whose
    ''' lookup returns Nothing, or a parent already met on the chain (a parent cycle), gets a bare
    ''' New T carrying only that ID, so Parent is set on every category returned here.
    ''' </summary>
    Private Function GetLinkedCategoryInfo(Of T As {ICvCategory, New})(intCateId As Integer, childParentPair As Dictionary(Of Integer, Integer)) As T

        Dim result As T = Nothing

        ' The same dictionary is passed down the whole recursion, so every level reads the entries
        ' gathered so far.
        result = GetSingleCategoryInfo(Of T)(intCateId, childParentPair)

        ' Get Parent category, Genral category will need to
        If result IsNot Nothing AndAlso childParentPair Is Nothing = False Then
            Dim objParentId As Integer

            objParentId = 0
            ' With no entry for this category the parent ID stays 0, which makes the parent the
            ' bare top object.
            If childParentPair.ContainsKey(result.ID) Then
                objParentId = childParentPair.Item(result.ID)
            End If

            Dim parentCategory As T = Nothing

            ' Recursion happens only when the parent ID is not yet a key in the dictionary; a
            ' parent already met stops the climb and gets a bare object instead, so a loop such as
            ' 4 → 9 → 4 cannot recurse forever.
            If objParentId > 0 AndAlso Not childParentPair.ContainsKey(objParentId) Then
                parentCategory = GetLinkedCategoryInfo(Of T)(objParentId, childParentPair)
            End If
            ' Covers the top of the chain, a stopped loop, and a parent whose lookup found no row,
            ' so Parent is never left as Nothing.
            If parentCategory Is Nothing Then
                Dim newCate = New T
                newCate.ID = objParentId
                parentCategory = newCate
            End If

            result.Parent = parentCategory

        End If

        Return result

    End Function

    ''' <summary>
    ''' Returns every category with ID above 0 keyed by ID, plus a bare root under key 0, with
    ''' Parent and Children links filled in. The transform fills the two relation dictionaries row
    ''' by row, then loops are cut, then parents and children are linked.
    ''' </summary>
    Public Function GetLibraryCategoryList(Of T As {ICvCategory, New})() As Dictionary(Of Integer, T)

        Dim parentChildList As New Dictionary(Of Integer, List(Of Integer))
        Dim childParentPairList As New Dictionary(Of Integer, Integer)
        Dim libraryCategoryHash As New Dictionary(Of Integer, T)

        Dim rootCategory As T = New T

        ' The root is added before any row, and rows are only added when their ID is above 0, so
        ' key 0 always holds this root.
        libraryCategoryHash.Add(ROOT_CATEGORY_ID, rootCategory)

        Dim linqResult As IEnumerable(Of ElvaRiaVideo.CV_CategoriesRow) = Nothing
        ' Rows are visited by title, with ID breaking ties between equal titles.
        linqResult = (From categoryRow In dsLib.CV_Categories
                          Order By categoryRow.CategoryTitle Ascending, categoryRow.ID Ascending
                          Select categoryRow
                          )

        For Each categoryRow In linqResult

            Dim categoryInfo As T = CvdbReader.TransformCategoryInfo(Of T)(categoryRow, parentChildList, childParentPairList)

            ' Rows that transform to Nothing or to an ID of 0 or less are left out. A repeated ID
            ' would make Dictionary.Add throw.
            If categoryInfo Is Nothing = False AndAlso categoryInfo.ID > 0 Then
                libraryCategoryHash.Add(categoryInfo.ID, categoryInfo)
            End If

        Next

        ' Must run before linking: both link methods recurse along parent and child IDs and would
        ' not end on a loop.
        CircularReferenceModify(parentChildList, childParentPairList)

        '--- link up the category structure; which section will be stored in tree structure
        For Each libraryCategory As KeyValuePair(Of Integer, T) In libraryCategoryHash
            ' Fills Parent for every category; LinkToParentCategory skips ones already linked by
            ' an earlier call.
            LinkToParentCategory(libraryCategory.Value, libraryCategoryHash, childParentPairList)
        Next

        ' Fills Children downward from the root only, so a category that is not reachable from the
        ' root's child list gets no Children here.
        LinkToChildCategories(rootCategory, libraryCategoryHash, parentChildList)

        Return libraryCategoryHash

    End Function

#Region "Circular Reference Checking and Modification "

    ''' <summary>
    ''' Follows the parent chain from id, recording each parent met in idList, and returns True as
    ''' soon as a parent is already in the list. Example: pairs 5→7 and 7→5 with idList {5}: parent
    ''' 7 is added, then 7's parent 5 is found in the list, so True. A self-parent 4→4 is True at
    ''' once, and 3→5 into that same loop is also True. A chain that reaches an ID with no entry
    ''' returns False.
    ''' </summary>
    Private Function IsCircularReferenced(id As Integer, childParentPairList As Dictionary(Of Integer, Integer), idList As List(Of Integer)) As Boolean

        Dim result As Boolean

        If childParentPairList.ContainsKey(id) Then
            Dim parentValue As Integer = childParentPairList.Item(id)


            If idList.Contains(parentValue) Then
                '-- circular reference is found 
                result = True
            Else
                idList.Add(parentValue)
                result = IsCircularReferenced(parentValue, childParentPairList, idList)
            End If
        Else
            result = False
        End If

        Return result

    End Function

    ''' <summary>
    ''' Finds every category whose parent chain loops, logs their IDs once, then detaches each from
    ''' its parent and puts it under the root by setting its parent to 0 and adding it to the root's
    ''' child list.
    ''' </summary>
    Private Sub CircularReferenceModify(parentChildList As Dictionary(Of Integer, List(Of Integer)), childParentPairList As Dictionary(Of Integer, Integer))

        Dim circularParentList As New List(Of Integer)

        For Each pair As KeyValuePair(Of Integer, Integer) In childParentPairList
            Dim valueIn As Integer = pair.Key
            ' The starting ID is in the list from the beginning so a chain that returns to it is
            ' caught.
            Dim idList As New List(Of Integer)(New Integer() {valueIn})

            If IsCircularReferenced(valueIn, childParentPairList, idList) Then
                '-- circular reference is found 
                circularParentList.Add(pair.Key)
            End If

        Next

        '--- Output the error message 
        If circularParentList.Count > 0 Then
            ' One message lists every flagged ID, so a loop is logged once per load rather than
            ' once per category.
            Dim errorMessage As String = "circular referenced is found in database. category id(s): "

            For Each parentID In circularParentList
                errorMessage &= CStr(parentID) & ", "
            Next

            errorMessage = errorMessage.Trim(", ")

            Log.LoggerManager(Of CvLogger).RecordMessage(Nothing, errorMessage, "{C85B1723-E895-42E3-B67F-FF02274C1348}")

        End If

        '--- Modify the data of ChildParentPair and ParentChildList
        For Each parentID In circularParentList
            Dim objChildId As Integer = parentID
            Dim objParentId As Integer = childParentPairList.Item(objChildId)

            ' Removing the child from its old parent's list stops LinkToChildCategories from
            ' walking back into the loop.
            If parentChildList.Item(objParentId).Contains(objChildId) Then
                parentChildList.Item(objParentId).Remove(objChildId)
            End If

            childParentPairList.Item(objChildId) = 0

            ' The check keeps the root's child list free of duplicates when the same ID is flagged
            ' more than once.
            If parentChildList.Item(ROOT_CATEGORY_ID).Contains(parentID) = False Then
                parentChildList.Item(ROOT_CATEGORY_ID).Add(parentID)
            End If

        Next

    End Sub

#End Region

    ''' <summary>
    ''' Links category to its parent and, before that, links the parent to its own parent, so one
    ''' call fills the whole chain up to the root. It returns the category it was given, which lets
    ''' the caller assign the linked parent in one step. Categories that already have a Parent, or
    ''' have no pair entry, or whose parent is not in the hash, are left as they are.
    ''' </summary>
    Private Function LinkToParentCategory(Of T As {ICvCategory})(category As T, libraryCategoryHash As Dictionary(Of Integer, T), childParentPair As Dictionary(Of Integer, Integer)) As ICvCategory
        If category.Parent Is Nothing AndAlso childParentPair.ContainsKey(category.ID) Then

            '--- Find and assign its parent
            Dim parentID As Integer = childParentPair(category.ID)
            If libraryCategoryHash.ContainsKey(parentID) Then
                Dim parentCategory As T = libraryCategoryHash(parentID)

                If parentID > 0 Then
                    ' for parent ID = 0, the parent is the root category. So, no need to do the iteration
                    category.Parent = LinkToParentCategory(parentCategory, libraryCategoryHash, childParentPair)
                Else
                    category.Parent = parentCategory
                End If
            End If
        End If

        Return category
    End Function

    ''' <summary>
    ''' Adds each child found in parentChildList to the parent's Children, then recurses into that
    ''' child, so one call from the root fills the whole tree depth first. The Contains check keeps
    ''' a child from being added twice when the same call reaches it again.
    ''' </summary>
    Private Sub LinkToChildCategories(Of T As {ICvCategory})(parentCategory As T, libraryCategoryHash As Dictionary(Of Integer, T), parentChildList As Dictionary(Of Integer, List(Of Integer)))
        If parentChildList.ContainsKey(parentCategory.ID) AndAlso libraryCategoryHash.ContainsKey(parentCategory.ID) Then

            '--- Find and fill its children
            Dim childIdList As List(Of Integer) = parentChildList(parentCategory.ID)
            For Each childID As Integer In childIdList
                If libraryCategoryHash.ContainsKey(childID) Then
                    Dim childCategory As T = libraryCategoryHash(childID)
                    If Not parentCategory.Children.Contains(childCategory) Then
                        parentCategory.Children.Add(childCategory)
                    End If
                    LinkToChildCategories(childCategory, libraryCategoryHash, parentChildList)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns False and leaves the record untouched when no video row has this ID; otherwise
    ''' copies the row into the record and returns True.
    ''' </summary>
    Public Function LoadRecordMainInfo(id As Integer, record As ICvdbRecord) As Boolean

        Dim result As Boolean

        Dim videoInfo As ElvaRiaVideo.CV_VideosRow = (From r In dsLib.CV_Videos Where r.ID = id).FirstOrDefault

        If videoInfo Is Nothing Then
            result = False
        Else
            CvdbReader.LoadCvDbRecordMainInfo(videoInfo, record)

            result = True
        End If

        Return result

    End Function

    ''' <summary>
    ''' Converts each row to a record, keeping only IDs above 0 and only the first record seen for
    ''' each ID. Example: rows with IDs 3, 0, 3, 5 give records 3 and 5 in that order.
    ''' </summary>
    Public Function GetRecordMainInfo(Of TCvdbRecord As {ICvdbRecord, New})(recordResult As IEnumerable(Of ElvaRiaVideo.CV_VideosRow)) As List(Of TCvdbRecord)

        Dim tmpHash As New List(Of Integer)
        Dim recordMainList As New List(Of TCvdbRecord)

        For Each objRecordRow In recordResult
            Dim tmpRecordInfo As New TCvdbRecord

            CvdbReader.LoadCvDbRecordMainInfo(objRecordRow, tmpRecordInfo)

            ' tmpHash is a list, so each Contains check scans all IDs kept so far.
            If tmpRecordInfo.ID > 0 AndAlso tmpHash.Contains(tmpRecordInfo.ID) = False Then

                recordMainList.Add(tmpRecordInfo)
                tmpHash.Add(tmpRecordInfo.ID)

            End If
        Next

        Return recordMainList

    End Function

#End Region

#End Region

#Region "Main Info Manipulation (Private)"

    ''' <summary>
    ''' Returns an empty AttachedFile when the file name is empty. Example: BinaryDirPath "D:\Lib\"
    ''' and "front.jpg" give Path "D:\Lib\CoverImages\front.jpg" and Title "front".
    ''' </summary>
    Private Function GetCoverImageFileInfo(fileName As String) As ClkPackage.AttachedFile

        Dim attachedFileInfo As New ClkPackage.AttachedFile

        If String.IsNullOrEmpty(fileName) = False Then
            Try
                attachedFileInfo.Path = String.Format("{0}{1}{2}", BinaryDirPath, "CoverImages\", fileName)
                attachedFileInfo.Title = System.IO.Path.GetFileNameWithoutExtension(fileName)
            Catch tex As Threading.ThreadAbortException
                Throw
            Catch ex As Exception

                ' Any other failure is only logged, and the caller gets the object with whatever
                ' fields were set before the error.
                Log.LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while getting cover image info. File name: {0}", fileName), "{3742BEA8-8222-40B6-84ED-74E202E0E62D}")

            End Try
        End If

        Return attachedFileInfo

    End Function

    ''' <summary>
    ''' Returns Nothing when no series row has this ID.
    ''' </summary>
    Private Function GetSeriesInfoByID(id As Integer) As CvSeries

        Dim result As CvSeries

        Dim objSeriesRow = (From s In dsLib.CV_Series Where s.ID = id).FirstOrDefault

        If objSeriesRow IsNot Nothing Then
            result = CvdbReader.TransformSeriesInfo(Of CvSeries)(objSeriesRow)
        Else
            result = Nothing
        End If

        Return result

    End Function

#End Region

#Region "Sub-resource Info"

#Region "Helper Function"

    ''' <summary>
    ''' Rebuilds the package's resource list from rows for this video, ordered by ResourceOrder and
    ''' then ID.
    ''' </summary>
    Private Sub LoadResourceInfo(id As Integer, clkPkg As ClkPackage)

        Dim resourceList = (From resourceRow In dsLib.CV_Resources
                           Where resourceRow.VideoID = id
                           Order By resourceRow.ResourceOrder Ascending, resourceRow.ID Ascending
                           Select resourceRow
                           )

        ' Clearing first means loading the same package again replaces the list instead of
        ' appending to it.
        clkPkg.Resources.Clear()

        Dim iresourceNumber As Integer = 1

        For Each resouce In resourceList
            Dim resourceInfo As ClkPackage.Resource = CvdbReader.TransformResourceInfo(Of ClkPackage.Resource)(resouce)

            If resourceInfo IsNot Nothing Then
                resourceInfo.Record = clkPkg
                ' Example: ID 42 with Extension ".pdf" and BinaryDirPath "D:\Lib\" gives
                ' "D:\Lib\Resources\42.pdf".
                resourceInfo.Path = String.Format("{0}{1}{2}{3}", BinaryDirPath, "Resources\", resourceInfo.ID, resourceInfo.Extension)
                ' Numbers run 1, 2, 3 over the resources kept; a row that transforms to Nothing
                ' does not use up a number.
                resourceInfo.Number = iresourceNumber
                iresourceNumber += 1
                clkPkg.Resources.Add(resourceInfo)
            End If

        Next

    End Sub

#End Region

#End Region

#Region "Sub Category Info"

#Region "ClkPackage.ObjectType.Video"

    ''' <summary>
    ''' Rebuilds the chapter list for a video record, ordered by ChapterNumber then ID, with paths
    ''' under the Files subfolder and numbers counted from 1 over the kept chapters.
    ''' </summary>
    Private Sub LoadVideoChapterInfo(id As Integer, clkPkg As ClkPackage)

        Dim chapterList As OrderedEnumerableRowCollection(Of ElvaRiaVideo.CV_VideoChaptersRow) = Nothing
        chapterList = (From chapterRow In dsLib.CV_VideoChapters
                          Where chapterRow.VideoID = id
                          Select chapterRow
                          Order By chapterRow.ChapterNumber Ascending, chapterRow.ID Ascending)

        clkPkg.Chapters.Clear()

        Dim iChapterNumber As Integer

        iChapterNumber = 1
        For Each chapter In chapterList

            Dim chapterInfo As ClkPackage.Chapter = CvdbReader.TransformVideoChapterInfo(Of ClkPackage.Chapter)(chapter)
            If chapterInfo IsNot Nothing Then
                chapterInfo.Record = clkPkg

                Dim strfileName As String

                strfileName = String.Format("{0}{1}{2}{3}", BinaryDirPath, "Files\", chapterInfo.ID, chapterInfo.Extension)

                chapterInfo.Path = strfileName
                chapterInfo.Number = iChapterNumber

                iChapterNumber += 1

                ' Subtitle details are looked up only for chapters flagged as having one, using
                ' the same base folder as the chapter file.
                If chapterInfo.SubtitleAvailable Then
                    chapterInfo.SubtitleFile = CvdbReader.GetChapterSubtitleInfo(BinaryDirPath, chapterInfo)
                End If

                clkPkg.Chapters.Add(chapterInfo)
            End If
        Next

    End Sub

#End Region

#Region "ClkPackage.ObjectType.Audio"

    ''' <summary>
    ''' Rebuilds the audio list from the audio chapter rows whose AudioID matches the record, with
    ''' paths under the Audio subfolder and numbers counted from 1 over the kept items.
    ''' </summary>
    Private Sub LoadAudioCollectionInfo(id As Integer, clkPkg As ClkPackage)

        Dim audioList = (From audioRow In dsLib.CV_AudioChapters
                          Where audioRow.AudioID = id
                          Order By audioRow.ChapterNumber Ascending, audioRow.ID Ascending
                          Select audioRow
                          )

        clkPkg.Audios.Clear()

        Dim iAudioNumber As Integer

        iAudioNumber = 1
        For Each audio In audioList

            Dim audioInfo As ClkPackage.Audio = CvdbReader.TransformAudioChapterInfo(Of ClkPackage.Audio)(audio)
            If audioInfo IsNot Nothing Then
                audioInfo.Record = clkPkg

                Dim strFileName As String
                strFileName = String.Format("{0}{1}{2}{3}", BinaryDirPath, "Audio\", audioInfo.ID, audioInfo.Extension)

                audioInfo.Path = strFileName
                audioInfo.Number = iAudioNumber

                iAudioNumber += 1
                clkPkg.Audios.Add(audioInfo)
            End If
        Next

    End Sub

#End Region

#Region "ClkPackage.ObjectType.ImageCollection, ClkPackage.ObjectType.Photo"

    ''' <summary>
    ''' Rebuilds the image list from the image rows whose ImageID matches the record, ordered by
    ''' ImageNumber then ID, with paths under the Images subfolder.
    ''' </summary>
    Private Sub LoadImageCollectionInfo(id As Integer, clkPkg As ClkPackage)

        Dim imageList = (From imageRow In dsLib.CV_ImageFiles
                          Where imageRow.ImageID = id
                          Order By imageRow.ImageNumber Ascending, imageRow.ID Ascending
                          Select imageRow
                          )

        clkPkg.Images.Clear()

        Dim iImageNumber As Integer

        iImageNumber = 1
        For Each imageFile In imageList

            Dim imageInfo As ClkPackage.Image = CvdbReader.TransformImageCollectionInfo(Of ClkPackage.Image)(imageFile)
            If imageInfo IsNot Nothing Then
                imageInfo.Record = clkPkg

                Dim strFileName As String

                strFileName = String.Format("{0}{1}{2}{3}", BinaryDirPath, "Images\", imageInfo.ID, imageInfo.Extension)

                imageInfo.Path = strFileName
                imageInfo.Number = iImageNumber
                iImageNumber += 1
                clkPkg.Images.Add(imageInfo)
            End If
        Next

    End Sub

#End Region

#Region "ClkPackage.ObjectType.LearningObject"

    ''' <summary>
    ''' Rebuilds the learning object list in ID order, with paths under the LearningObjects
    ''' subfolder and numbers counted from 1.
    ''' </summary>
    Private Sub LoadLearningObjectInfo(id As Integer, clkPkg As ClkPackage)

        Dim learningObjList = (From loRow In dsLib.CV_LearningObjectFiles
                          Where loRow.LearningObjectID = id
                          Order By loRow.ID Ascending
                          Select loRow
                          )

        clkPkg.LearningObjects.Clear()

        Dim iLearningObjectNumber As Integer

        iLearningObjectNumber = 1
        For Each loFile In learningObjList

            Dim loInfo As ClkPackage.LearningObject = CvdbReader.TransformLearningObjectInfo(Of ClkPackage.LearningObject)(loFile)
            If loInfo IsNot Nothing Then
                loInfo.Record = clkPkg

                Dim strFileName As String

                strFileName = String.Format("{0}{1}{2}{3}", BinaryDirPath, "LearningObjects\", loInfo.ID, loInfo.Extension)
                loInfo.Path = strFileName
                loInfo.Number = iLearningObjectNumber

                iLearningObjectNumber += 1
                clkPkg.LearningObjects.Add(loInfo)
            End If
        Next

    End Sub

#End Region

#Region "ClkPackage.ObjectType.PodcastEpisodes"

    ''' <summary>
    ''' Rebuilds the podcast episode list for the record in ID order; unlike the other item types no
    ''' file path is set here.
    ''' </summary>
    Private Sub LoadPodcastEpisodeInfo(id As Integer, clkPkg As ClkPackage)

        Dim podcastList = (From podcastRow In dsLib.CV_PodcastEpisodes
                          Where podcastRow.VideoID = id
                          Order By podcastRow.ID Ascending
                          Select podcastRow
                          )

        clkPkg.PodcastEpisodes.Clear()

        Dim iPodcastEpisodeNumber As Integer

        iPodcastEpisodeNumber = 1
        For Each podcast In podcastList

            Dim podcastInfo As ClkPackage.PodcastEpisode = CvdbReader.TransformPodcastEpisodeInfo(Of ClkPackage.PodcastEpisode)(podcast)
            If podcastInfo IsNot Nothing Then
                podcastInfo.Record = clkPkg

                podcastInfo.Number = iPodcastEpisodeNumber
                iPodcastEpisodeNumber += 1
                clkPkg.PodcastEpisodes.Add(podcastInfo)
            End If
        Next

    End Sub

#End Region

#End Region

#Region "Tag info"

    ''' <summary>
    ''' Collects the tags linked to the record through the tag map table, sorted by tag title.
    ''' </summary>
    Private Sub LoadTagInfo(id As Integer, clkPkg As ClkPackage)

        Dim tagList As IOrderedEnumerable(Of ElvaRiaVideo.CV_TagsRow) = Nothing
        tagList = (From tagRow In dsLib.CV_Tags
                   Join mapRow In dsLib.CV_TagMaps On tagRow.ID Equals mapRow.TagID
                   Where mapRow.VideoID = id
                   Select tagRow
                   Order By tagRow.TagTitle Ascending)

        clkPkg.Tags.Clear()

        For Each tag In tagList

            Dim tagInfo As CvTag = CvdbReader.TransformTagInfo(Of CvTag)(tag)
            If tagInfo IsNot Nothing Then
                clkPkg.Tags.Add(tagInfo)
            End If
        Next

    End Sub

#End Region

#Region "Cache info"

    ''' <summary>
    ''' Fills cached data into the package from a cache reader opened on the binary folder and the
    ''' local cache folder; the reader is disposed when done.
    ''' </summary>
    Private Sub LoadCachedDataInfo(clkPkg As ClkPackage)

        Try

            Using cacheReader As New CvCache.CvdbCacheReader(biDirPath) With {.LocalCacheDataPath = LocalCacheDirPath}

                cacheReader.FillCachedData(clkPkg)

            End Using

        Catch tex As Threading.ThreadAbortException
            ' Thread aborts pass through; any other failure is logged and the package keeps what
            ' was already loaded.
            Throw
        Catch ex As Exception

            Log.LoggerManager(Of CvLogger).RecordMessage(ex, Nothing, "{DA0E6AA8-71A6-42DB-93DB-BC3A87B77AE8}")

        End Try

    End Sub

#End Region

#Region "Common Helper Functions"

    ''' <summary>
    ''' Fills only paths that are still empty, so values set earlier through the properties win. If
    ''' the server gives no local cache path, the binary folder is used for it.
    ''' </summary>
    Private Sub InitializePaths()

        Using netEx As New CvNetEx

            If String.IsNullOrEmpty(biDirPath) Then
                biDirPath = netEx.GetLibraryServerDataPath()
            End If

            If String.IsNullOrEmpty(LocalCacheDirPath) Then
                LocalCacheDirPath = netEx.GetLibraryServerLocalCachePath()
                If String.IsNullOrEmpty(LocalCacheDirPath) Then
                    LocalCacheDirPath = biDirPath
                End If
            End If

        End Using

    End Sub


#End Region

#Region "IDisposable Support "

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' UnloadLibraryContent runs before the data set is disposed so its tables are emptied
        ' first. Errors here are written to the console and not raised.
        If Not Me.disposedValue Then
            Try
                If dsLib IsNot Nothing Then
                    UnloadLibraryContent() ' To prevent the reload the data table with same table name
                    dsLib.Dispose()
                    dsLib = Nothing
                End If
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        End If
        ' Set whether or not cleanup succeeded, so any later call does nothing.
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region

#Region "Properties"

    ''' <summary>
    ''' The setter stores a full path with exactly one trailing separator, or String.Empty for null
    ''' or empty input. Example: "lib" resolves against the current directory to something like
    ''' "C:\Work\lib\".
    ''' </summary>
    Public Property BinaryDirPath As String Implements ICvdbReader.BinaryDirPath
        Get
            Return biDirPath
        End Get
        Set(value As String)

            If String.IsNullOrEmpty(value) Then
                biDirPath = String.Empty
            Else
                biDirPath = System.IO.Path.GetFullPath(value)
                biDirPath = biDirPath.TrimEnd(System.IO.Path.DirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
            End If

        End Set
    End Property

    ''' <summary>
    ''' Normalised the same way as BinaryDirPath: full path with one trailing separator, or
    ''' String.Empty for null or empty input.
    ''' </summary>
    Public Property LocalCacheDirPath As String Implements ICvdbReader.LocalCacheDirPath
        Get
            Return localCacheDataDirPath
        End Get
        Set(value As String)

            If String.IsNullOrEmpty(value) Then
                localCacheDataDirPath = String.Empty
            Else
                localCacheDataDirPath = System.IO.Path.GetFullPath(value)
                localCacheDataDirPath = localCacheDataDirPath.TrimEnd(System.IO.Path.DirectorySeparatorChar) & System.IO.Path.DirectorySeparatorChar
            End If

        End Set
    End Property

#End Region

#Region "Main function"

    ''' <summary>
    ''' Fills clkPkg for record id. Nothing beyond path setup happens when the main row is missing,
    ''' and the caller gets no error for that case.
    ''' </summary>
    Public Sub LoadRecordInfo(id As Integer, clkPkg As ClkPackage) Implements ICvdbReader.LoadRecordInfo
        ' Runs first because every file path built below starts from BinaryDirPath.
        InitializePaths()

        If LoadRecordMainInfo(id, clkPkg) Then

            ' A category ID of 0 or less means no category is read and Category is left unchanged;
            ' the same holds for the series ID below.
            If clkPkg.CategoryID > 0 Then
                clkPkg.Category = GetCategoryInfo(Of CvCategory)(clkPkg.CategoryID)
            End If

            If String.IsNullOrEmpty(clkPkg.CoverImageFileName) = False Then
                clkPkg.CoverImage = GetCoverImageFileInfo(clkPkg.CoverImageFileName)
            End If

            If clkPkg.SeriesID > 0 Then
                clkPkg.Series = GetSeriesInfoByID(clkPkg.SeriesID)
            End If

            ' Only one item list is loaded, chosen by package type; an undefined or unknown type
            ' is logged and no item list is loaded.
            Select Case clkPkg.Package_Type

                Case ClkPackage.ObjectType.Audio

                    LoadAudioCollectionInfo(id, clkPkg)

                Case ClkPackage.ObjectType.ImageCollection
                    LoadImageCollectionInfo(id, clkPkg)

                Case ClkPackage.ObjectType.LearningObject
                    LoadLearningObjectInfo(id, clkPkg)

                Case ClkPackage.ObjectType.PodcastEpisodes
                    LoadPodcastEpisodeInfo(id, clkPkg)

                Case ClkPackage.ObjectType.Undefined
                    Log.LoggerManager(Of CvLogger).RecordMessage(Nothing, String.Format("Cannot identify the record type. Record ID: {0}", id), "{BFC9D554-CF13-47C1-A689-EB3AF026900C}")

                Case ClkPackage.ObjectType.Video
                    LoadVideoChapterInfo(id, clkPkg)


                Case Else
                    Log.LoggerManager(Of CvLogger).RecordMessage(Nothing, String.Format("Cannot identify the record type. Record ID: {0}", id), "{E22E49AF-4E91-44B7-A267-E90E2902EC94}")

            End Select

            ' -- load resource info
            LoadResourceInfo(id, clkPkg)

            '-- load tag info
            LoadTagInfo(id, clkPkg)

            ' Resources and tags above are loaded for every type; cached data only when the
            ' package asks for it.
            If clkPkg.ContentCacheRequired Then
                '-- load cached data info
                LoadCachedDataInfo(clkPkg)
            End If

        End If
    End Sub

#End Region

#Region "Constructor and Destructor"

    ''' <summary>
    ''' Returns the reader's own data set, the same instance all queries here read.
    ''' </summary>
    Public ReadOnly Property RawData As ElvaRiaVideo
        Get
            Return dsLib
        End Get
    End Property

    Public Sub New()

        biDirPath = Nothing
        LocalCacheDirPath = String.Empty

        ' Constraint checks are turned off so tables can be filled one at a time, in any order,
        ' without key or relation checks failing part way.
        dsLib = New ElvaRiaVideo()
        dsLib.EnforceConstraints = False

    End Sub

#End Region

#Region "public function"

    Public Sub LoadLibraryContent(databaseFilePath As String)


        LoadLibraryContent(dsLib, databaseFilePath)

    End Sub

    ''' <summary>
    ''' Fills destDsLib from the database file over a read-only connection that is closed when done.
    ''' UnloadLibraryContent empties this reader's own dsLib, not destDsLib.
    ''' </summary>
    Public Overridable Sub LoadLibraryContent(destDsLib As ElvaRiaVideo, databaseFilePath As String)

        UnloadLibraryContent()

        Dim ds As System.Data.DataSet = destDsLib

        Using dbConn As New Database With {.IsReadOnly = True, .DataSource = databaseFilePath}

            ' Categories and series come first; the later queries join back to categories and
            ' videos in the database.
            LoadCategoryTable(ds, dbConn)
            LoadSeriesTable(ds, dbConn)

            LoadVideoTable(ds, dbConn)
            LoadVideoChapterTable(ds, dbConn)
            LoadPodcastEpisodesTable(ds, dbConn)

            LoadResourcesTable(ds, dbConn)
            LoadImageFilesTable(ds, dbConn)
            LoadAudioChaptersTable(ds, dbConn)
            LoadLearningObjectFilesTable(ds, dbConn)
            LoadTagsTable(ds, dbConn)
            LoadTagMapsTable(ds, dbConn)

            ' Extension point for subclasses; it does nothing here.
            LoadAdditionalTables(ds, dbConn)

        End Using

    End Sub

#End Region

#Region "Protected Function"

    ''' <summary>
    ''' Each loader fills the passed data set under the table name taken from dsLib, so the two must
    ''' share table names.
    ''' </summary>
    Protected Overridable Sub LoadCategoryTable(dsShadow As System.Data.DataSet, dbConn As Database)

        Dim sql As String = "SELECT * FROM CV_Categories;"

        dbConn.Fill(dsShadow, dsLib.CV_Categories.TableName, sql)

    End Sub

    Protected Overridable Sub LoadSeriesTable(dsShadow As System.Data.DataSet, dbConn As Database)

        Dim sql As String = "SELECT * FROM CV_Series;"

        dbConn.Fill(dsShadow, dsLib.CV_Series.TableName, sql)

    End Sub

    Protected Overridable Sub LoadVideoTable(dsShadow As System.Data.DataSet, dbConn As Database)

        ' Only videos whose CategoryID matches an existing category are loaded.
        Dim sql As String = "SELECT b.* FROM CV_Categories a, CV_Videos b WHERE a.ID=b.CategoryID;"
        dbConn.Fill(dsShadow, dsLib.CV_Videos.TableName, sql)

    End Sub

    Protected Overridable Sub LoadVideoChapterTable(dsShadow As System.Data.DataSet, dbConn As Database)

        ' Chapters are loaded only for videos that pass the same category join as the video table.
        Dim sql As String = "SELECT c.* FROM CV_Categories a, CV_Videos b, CV_VideoChapters c WHERE a.ID=b.CategoryID AND b.ID=c.VideoID;"
        dbConn.Fill(dsShadow, dsLib.CV_VideoChapters.TableName, sql)

    End Sub

    Protected Overridable Sub LoadPodcastEpisodesTable(dsShadow As System.Data.DataSet, dbConn As Database)
        Dim sql As String = "SELECT c.* FROM CV_Categories a, CV_Videos b, CV_PodcastEpisodes c WHERE a.ID=b.CategoryID AND b.ID=c.VideoID;"
        dbConn.Fill(dsShadow, dsLib.CV_PodcastEpisodes.TableName, sql)
    End Sub

    Protected Overridable Sub LoadResourcesTable(dsShadow As System.Data.DataSet, dbConn As Database)
        Dim sql As String = "SELECT c.* FROM CV_Categories a, CV_Videos b, CV_Resources c WHERE a.ID=b.CategoryID AND b.ID=c.VideoID;"
        dbConn.Fill(dsShadow, dsLib.CV_Resources.TableName, sql)
    End Sub

    Protected Overridable Sub LoadImageFilesTable(dsShadow As System.Data.DataSet, dbConn As Database)
        ' ImageID is joined to the video ID, so an image row belongs to the record with that ID;
        ' the audio and learning object loaders below join AudioID and LearningObjectID the same
        ' way.
        Dim sql As String = "SELECT c.* FROM CV_Categories a, CV_Videos b, CV_ImageFiles c WHERE a.ID=b.CategoryID AND b.ID=c.ImageID;"
        dbConn.Fill(dsShadow, dsLib.CV_ImageFiles.TableName, sql)
    End Sub

    Protected Overridable Sub LoadAudioChaptersTable(dsShadow As System.Data.DataSet, dbConn As Database)
        Dim sql As String = "SELECT c.* FROM CV_Categories a, CV_Videos b, CV_AudioChapters c WHERE a.ID=b.CategoryID AND b.ID=c.AudioID;"
        dbConn.Fill(dsShadow, dsLib.CV_AudioChapters.TableName, sql)
    End Sub

    Protected Overridable Sub LoadLearningObjectFilesTable(dsShadow As System.Data.DataSet, dbConn As Database)
        Dim sql As String = "SELECT c.* FROM CV_Categories a, CV_Videos b, CV_LearningObjectFiles c WHERE a.ID=b.CategoryID AND b.ID=c.LearningObjectID;"
        dbConn.Fill(dsShadow, dsLib.CV_LearningObjectFiles.TableName, sql)
    End Sub

    Protected Overridable Sub LoadTagsTable(dsShadow As System.Data.DataSet, dbConn As Database)
        ' All tags are loaded, whether or not any video uses them.
        Dim sql As String = "SELECT * FROM CV_Tags;"
        dbConn.Fill(dsShadow, dsLib.CV_Tags.TableName, sql)
    End Sub

    Protected Overridable Sub LoadTagMapsTable(dsShadow As System.Data.DataSet, dbConn As Database)
        ' A map row is loaded only when both its video, under an existing category, and its tag
        ' exist.
        Dim sql As String = "SELECT c.* FROM CV_Categories a, CV_Videos b, CV_TagMaps c, CV_Tags d WHERE a.ID=b.CategoryID AND b.ID=c.VideoID AND c.TagID=d.ID;"
        dbConn.Fill(dsShadow, dsLib.CV_TagMaps.TableName, sql)
    End Sub

    Protected Overridable Sub LoadAdditionalTables(dsShadow As DataSet, dbConn As Database)

    End Sub

    ''' <summary>
    ''' Empties every table in dsLib, keeping the data set itself so it can be filled again.
    ''' </summary>
    Protected Overridable Sub UnloadLibraryContent()

        If dsLib IsNot Nothing Then
            dsLib.Clear()
        End If

    End Sub

#End Region

#Region "Disposing"

#Region " IDisposable Support "

    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(disposing As Boolean) above.
    Protected Overrides Sub Finalize()
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(False)
        ' Dispose(False) runs before the base finalizer.
        MyBase.Finalize()
    End Sub

#End Region

#End Region

End Class
