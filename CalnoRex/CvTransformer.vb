' Converts DataRow records from the library database into node objects for categories, lessons,
' library objects, chapters, resources and lesson categories. Each Transform function reads its
' columns through TryToGetIntValue and TryToGetStringValue and ignores their Boolean results. A
' missing, null or unparsable column therefore becomes 0 or an empty string instead of raising an
' error. Only the chapter transform also takes the object type and uses it to choose which columns
' to read. The Imports brings the ObjectType members into scope, so the TYPE_ constants can be
' written unqualified.
Imports FenviNor.ClkPackage.ObjectType


Friend Class CvTransformer
    ''' <summary>
    ''' Reads ID, CategoryTitle and PermissionValue. A row without an ID column yields a node with
    ''' id 0 instead of throwing.
    ''' </summary>
    Public Shared Function TransformToCategoryNode(categoryDataRow As DataRow) As CategoryNode
        Dim categoryId As Integer = 0
        TryToGetIntValue(categoryDataRow, "ID", categoryId)

        Dim categoryTitle As String = String.Empty
        TryToGetStringValue(categoryDataRow, "CategoryTitle", categoryTitle)

        Dim permissionValue As Integer = 0
        TryToGetIntValue(categoryDataRow, "PermissionValue", permissionValue)

        Return New CategoryNode(categoryId, categoryTitle, permissionValue)
    End Function

    ''' <summary>
    ''' The seven columns are read independently, so a null Owner leaves only that field empty while
    ''' the other fields are still filled.
    ''' </summary>
    Public Shared Function TransformToLessonNode(lessonDataRow As DataRow) As LessonNode
        Dim lessonName As String = String.Empty
        TryToGetStringValue(lessonDataRow, "Name", lessonName)

        Dim lessonOwner As String = String.Empty
        TryToGetStringValue(lessonDataRow, "Owner", lessonOwner)

        Dim lessonIPAddress As String = String.Empty
        TryToGetStringValue(lessonDataRow, "IPAddress", lessonIPAddress)

        Dim lessonMessage As String = String.Empty
        TryToGetStringValue(lessonDataRow, "Message", lessonMessage)

        Dim categoryId As Integer = 0
        TryToGetIntValue(lessonDataRow, "CategoryID", categoryId)

        Dim lessonId As Integer = 0
        TryToGetIntValue(lessonDataRow, "LessonID", lessonId)

        Dim permissionValue As Integer = 0
        TryToGetIntValue(lessonDataRow, "PermissionValue", permissionValue)

        Return New LessonNode(lessonName, lessonOwner, lessonIPAddress, lessonMessage, categoryId, lessonId, permissionValue)
    End Function

    ''' <summary>
    ''' The title always comes from VideoTitle, whatever the row's ObjectTypeID says.
    ''' </summary>
    Public Shared Function TransformToLibraryObjectNode(recordDataRow As DataRow) As LibraryObjectNode
        Dim categoryId As Integer = 0
        TryToGetIntValue(recordDataRow, "CategoryID", categoryId)

        Dim libraryObjectId As Integer = 0
        TryToGetIntValue(recordDataRow, "ID", libraryObjectId)

        Dim libraryObjectTitle As String = String.Empty
        TryToGetStringValue(recordDataRow, "VideoTitle", libraryObjectTitle)

        Dim objectTypeId As Integer = 0
        TryToGetIntValue(recordDataRow, "ObjectTypeID", objectTypeId)

        Dim permissionValue As Integer = 0
        TryToGetIntValue(recordDataRow, "PermissionValue", permissionValue)

        Return New LibraryObjectNode(libraryObjectId, libraryObjectTitle, objectTypeId, categoryId, permissionValue)
    End Function

    ''' <summary>
    ''' Chapter rows carry their title and their parent object's id under different column names per
    ''' object type, so objectTypeId selects the columns.
    ''' </summary>
    Public Shared Function TransformToLibraryObjectChapterNode(chapterDataRow As DataRow, objectTypeId As FenviNor.ClkPackage.ObjectType) As LibraryObjectChapterNode
        Dim chapterId As Integer = 0
        TryToGetIntValue(chapterDataRow, "ID", chapterId)

        Dim chapterTitle As String = String.Empty
        ' Image chapters read ImageTitle, flex icon courses read Title, and every other type
        ' except learning objects reads ChapterTitle.
        If objectTypeId = TYPE_LEARNING_OBJECT_IMAGE Then
            TryToGetStringValue(chapterDataRow, "ImageTitle", chapterTitle)
        ElseIf objectTypeId = TYPE_LEARNING_OBJECT Then
            ' Learning object rows get this fixed title, and no title column is read for them.
            chapterTitle = "Learning Object"
        ElseIf objectTypeId = TYPE_FLEX_ICON_COURSE Then
            TryToGetStringValue(chapterDataRow, "Title", chapterTitle)
        Else
            TryToGetStringValue(chapterDataRow, "ChapterTitle", chapterTitle)
        End If

        Dim libraryObjectId As Integer = 0
        ' Audio reads AudioID, image reads ImageID, learning object reads LearningObjectID, and
        ' every other type, flex icon courses included, reads VideoID. For example, a flex icon
        ' course row takes its title from Title but its id from VideoID.
        If objectTypeId = TYPE_AUDIO Then
            TryToGetIntValue(chapterDataRow, "AudioID", libraryObjectId)

        ElseIf objectTypeId = TYPE_LEARNING_OBJECT_IMAGE Then
            TryToGetIntValue(chapterDataRow, "ImageID", libraryObjectId)

        ElseIf objectTypeId = TYPE_LEARNING_OBJECT Then
            TryToGetIntValue(chapterDataRow, "LearningObjectID", libraryObjectId)
        Else
            TryToGetIntValue(chapterDataRow, "VideoID", libraryObjectId)
        End If


        Dim permissionValue As Integer = 0
        TryToGetIntValue(chapterDataRow, "PermissionValue", permissionValue)

        ' The same objectTypeId is stored on the node, so the node keeps the type that chose its
        ' columns.
        Return New LibraryObjectChapterNode(chapterId, chapterTitle, libraryObjectId, permissionValue, objectTypeId)
    End Function

    Public Shared Function TransformToResourceNode(resourceDataRow As DataRow) As LibraryObjectResourceNode
        Dim resourceId As Integer = 0
        TryToGetIntValue(resourceDataRow, "ID", resourceId)

        Dim resourceTitle As String = String.Empty
        TryToGetStringValue(resourceDataRow, "ResourceTitle", resourceTitle)

        Dim libraryObjectId As Integer = 0
        ' Resources are linked to their library object only through VideoID.
        TryToGetIntValue(resourceDataRow, "VideoID", libraryObjectId)

        Dim permissionValue As Integer = 0
        TryToGetIntValue(resourceDataRow, "PermissionValue", permissionValue)

        Return New LibraryObjectResourceNode(resourceId, resourceTitle, libraryObjectId, permissionValue)
    End Function

    Public Shared Function TransformToLessonCategoryNode(lessonCategoryDataRow As DataRow) As LessonCategoryNode
        Dim lessonCategoryId As Integer = 0
        TryToGetIntValue(lessonCategoryDataRow, "ID", lessonCategoryId)

        Dim lessonCategoryParentId As Integer = 0
        ' A null or missing ParentID gives 0, the same value that an explicit 0 gives.
        TryToGetIntValue(lessonCategoryDataRow, "ParentID", lessonCategoryParentId)

        Dim lessonCategoryTitle As String = String.Empty
        TryToGetStringValue(lessonCategoryDataRow, "CategoryTitle", lessonCategoryTitle)

        Dim permissionValue As Integer = 0
        TryToGetIntValue(lessonCategoryDataRow, "PermissionValue", permissionValue)

        Return New LessonCategoryNode(lessonCategoryId, lessonCategoryParentId, lessonCategoryTitle, permissionValue)
    End Function

#Region "Try To Get Value"
    ''' <summary>
    ''' Returns True only when the column exists, its value is not null and its text parses as an
    ''' Integer. intValue is zeroed first, so every False path leaves it at 0. A missing column
    ''' makes the DataRow indexer throw, "12.5" or "abc" throws FormatException, and 3000000000
    ''' throws OverflowException, and the Catch swallows all of these. For example, a stored 42
    ''' becomes "42" and then 42.
    ''' </summary>
    Public Shared Function TryToGetIntValue(sourceDataRow As DataRow, columnName As String, ByRef intValue As Integer) As Boolean
        Try
            intValue = 0
            ' Database nulls arrive as DBNull.Value rather than Nothing, so the DBNull test is the
            ' one that normally applies.
            If Not (TypeOf (sourceDataRow(columnName)) Is System.DBNull) _
                AndAlso (sourceDataRow(columnName) IsNot Nothing) Then
                intValue = Integer.Parse(sourceDataRow(columnName).ToString)
                Return True
            End If
        Catch ex As Exception
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Try to get a string value from the specific data row of the specific field.
    ''' </summary>
    ''' <param name="sourceDataRow">The data row which contains the data to be extracted.</param>
    ''' <param name="columnName">The column name of the data to be retrieved.</param>
    ''' <param name="strValue">The retrieved result value; If the value does not exist the value would be empty string.</param>
    ''' <returns>It returns True if it succeeds else, False.</returns>
    Public Shared Function TryToGetStringValue(sourceDataRow As DataRow, columnName As String, ByRef strValue As String) As Boolean
        Try
            strValue = String.Empty
            ' Any non-null value is accepted and converted with ToString, so numbers and dates
            ' come back as text in the current culture. Only a missing column or a null row
            ' reaches the Catch.
            If Not (TypeOf (sourceDataRow(columnName)) Is System.DBNull) _
                AndAlso (sourceDataRow(columnName) IsNot Nothing) Then
                strValue = sourceDataRow(columnName).ToString
                Return True
            End If
        Catch ex As Exception
        End Try

        Return False
    End Function
#End Region

End Class
