Imports ClkPackage
Imports CaptureAndConvert.CvUtility
Imports System.Data.OleDb

''' <summary>
''' Provides type of CV Database content
''' </summary>
Public Class CvdbCollectionWriter
    Inherits Database

    ''' <summary>
    ''' Batches flush at index 0, at every multiple of this value, and at the last item. So 65
    ''' IDs go out in batches of 1, 30, 30 and 4.
    ''' </summary>
    Const MAX_DELETE_BUFFER As Integer = 30
    Const TABLE_NAME_TAGS As String = "CV_Tags"
    Const TABLE_NAME_TAGMAPS As String = "CV_TagMaps"

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(lpDbPath As String)
        MyBase.New(lpDbPath)
    End Sub

    ''' <summary>
    ''' Clean up the unused tags 
    ''' </summary>
    ''' <param name="cleanTagList">The Hash table of Clean up tags. Ref type.</param>
    ''' <remarks></remarks>
    Public Sub CleanUpTags(ByRef cleanTagList As Dictionary(Of Integer, CvTag))
        Dim emptyTagList As New List(Of Integer)
        Dim lostTagMapList As New List(Of Integer)
        Dim tagMapHash As Dictionary(Of Integer, List(Of CvTag)) = Nothing

        ' Reads come from a copy of DataSource, while deletes go to DataSource itself.
        ' cleanTagList comes back holding every named tag, minus those deleted below.
        Using collReader As New CvdbCollectionReader(DataSource)
            tagMapHash = collReader.GetLibraryRecordTagList(cleanTagList, emptyTagList, lostTagMapList)
        End Using

        If (tagMapHash Is Nothing) Then
            tagMapHash = New Dictionary(Of Integer, List(Of CvTag))
        End If

        Using collWriter As New CvdbCollectionWriter(DataSource)
            If (emptyTagList.Count > 0) Then
                collWriter.DeleteTags(emptyTagList)
            End If

            If (lostTagMapList.Count > 0) Then
                collWriter.DeleteTagMaps(lostTagMapList)
            End If

            Dim removingTagList As New List(Of Integer)(cleanTagList.Keys)
            For Each tagMap As KeyValuePair(Of Integer, List(Of CvTag)) In tagMapHash
                For Each tag As CvTag In tagMap.Value
                    If (removingTagList.Contains(tag.ID)) Then
                        removingTagList.Remove(tag.ID)
                    End If
                Next
            Next

            ' A tag counts as unused when no valid link uses it. If no record has any valid
            ' tag link, no named tag is deleted, though empty tags and broken links have
            ' already been removed above.
            If (tagMapHash.Count > 0 AndAlso removingTagList.Count > 0) Then
                collWriter.DeleteTags(removingTagList)
                For Each removingTag As Integer In removingTagList
                    cleanTagList.Remove(removingTag)
                Next
            End If
        End Using
    End Sub

    ''' <summary>
    ''' Delete the specific tags by removing tag List. Call DeleteRowsByID
    ''' </summary>
    ''' <param name="removingTagList">The IDs of tag List</param>
    ''' <remarks></remarks>
    Public Sub DeleteTags(removingTagList As List(Of Integer))
        Dim removingIDList As New List(Of Integer)

        ' Each batch opens its own connection and no transaction spans the batches, so a
        ' failure keeps the batches already deleted. An empty list issues no SQL.
        For i As Integer = 0 To removingTagList.Count - 1
            removingIDList.Add(removingTagList(i))

            If (i Mod MAX_DELETE_BUFFER = 0 OrElse i = removingTagList.Count - 1) Then
                DeleteRowsByID(TABLE_NAME_TAGS, removingIDList)
                removingIDList.Clear()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Delete the specific Tag & Record map by removing tag map List. Call DeleteRowsByID
    ''' </summary>
    ''' <param name="removingTagMapList">The IDs of tag map List</param>
    ''' <remarks></remarks>
    Public Sub DeleteTagMaps(removingTagMapList As List(Of Integer))
        Dim removingIDList As New List(Of Integer)

        For i As Integer = 0 To removingTagMapList.Count - 1
            removingIDList.Add(removingTagMapList(i))

            If (i Mod MAX_DELETE_BUFFER = 0 OrElse i = removingTagMapList.Count - 1) Then
                DeleteRowsByID(TABLE_NAME_TAGMAPS, removingIDList)
                removingIDList.Clear()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Get list of id string.
    ''' </summary>
    ''' <param name="idList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetIDListString(idList As List(Of Integer)) As String
        Dim idListString As String = String.Empty

        If (idList Is Nothing OrElse Not idList.Count > 0) Then
            Return String.Empty
        End If

        For Each id As Integer In idList
            idListString &= String.Format("{0},", id)
        Next

        idListString = idListString.TrimEnd(","c)

        Return idListString
    End Function

    ''' <summary>
    ''' Delete multiple rows from specific table in DB.
    ''' </summary>
    ''' <param name="tableName">The name of table</param>
    ''' <param name="idList">The ID list of remove object in DB</param>
    ''' <returns>Effective rows</returns>
    ''' <remarks></remarks>
    Private Function DeleteRowsByID(tableName As String, idList As List(Of Integer)) As Integer
        Dim sql As String = Nothing
        Dim idListString As String = String.Empty

        Try
            idListString = GetIDListString(idList)
            ' A batch always holds at least one ID, so the IN list is never empty. Table names
            ' come only from the constants. The returned row count is ignored by callers.
            sql = String.Format("DELETE FROM {0} WHERE ID IN ({1})", tableName, idListString)

            OpenConnection()
            Using cmd As New OleDbCommand(sql, hdlDataConn)
                Return cmd.ExecuteNonQuery
            End Using
        Finally
            CloseConnection()
        End Try
    End Function

End Class
