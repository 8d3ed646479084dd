' Moves access rights off the selected tree node when items are dropped onto the denied list, and
' pushes permission changes down a hierarchy of categories, library objects and their chapters and
' resources. The drop handler subtracts the summed tag values of the selected allowed items from
' the node's permission value and writes the result to that node's table. It then updates the node
' in memory, and for categories and library objects it calls the removal propagators while the
' connection is held open. The propagators read child rows from the cached globalDataset tables,
' recurse depth-first, and write each level by combining values with bitwise OR (granting) or AND
' (removing). All SQL runs on the shared dbConn.DataConnection, and the category and video helpers
' here never open or close it, so their caller must open it first.
Imports System.Data.OleDb
Imports ElvaRia.CvControls
Imports FenviNor

Partial Public Class AccessManagerForm
    Inherits System.Windows.Forms.Form

#Region "Source"

    ''' <summary>
    ''' Drag drop handler for new categories.
    ''' </summary>
    ''' <param name="sender">Object that called this method.</param>
    ''' <param name="e">Event arguments.</param>
    Private Sub AccessDeniedListView_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles accessDeniedListView.DragDrop

        ' The wait cursor is reset at the end of the method, and both Try blocks catch every
        ' exception, so the reset is still reached after a failed update.
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

        Try
        ' Branches on the selected node's type, and each branch repeats the same
        ' subtract-and-write pattern against a different table. A node of any other type changes
        ' nothing in the database, but the tree is still refreshed below.
        If TypeOf elvariaCategoriesView.SelectedNode Is CategoryNode Then

            Dim elvariaCategorySelectedNode As CategoryNode = CType(elvariaCategoriesView.SelectedNode, CategoryNode)

            Dim draggedAccessListViewItem As New Windows.Forms.ListViewItem
            Dim draggedAccessAmount As Integer = 0

            ' The amount comes from the items still selected in accessAllowedListView, not from
            ' the drag data, and each late-bound Tag is added as an Integer. Example: tags 2 and 4
            ' give 6, so a node value of 7 becomes 1.
            For Each draggedAccessListViewItem In Me.accessAllowedListView.SelectedItems
                draggedAccessAmount += draggedAccessListViewItem.Tag
            Next

            Dim command As OleDbCommand = New OleDbCommand("UPDATE CV_Categories SET PermissionValue = @PermissionValue WHERE ID = @ID", dbConn.DataConnection)

            Try
                dbConn.DataConnection.Open()
                ' OleDb binds parameters by position rather than by name, so they must be added in
                ' the order their placeholders appear in the SQL.
                command.Parameters.Add(
                    New OleDb.OleDbParameter("@PermissionValue", OleDbType.Integer))
                command.Parameters.Add(
                    New OleDb.OleDbParameter("@ID", OleDbType.Integer))
                command.Parameters("@PermissionValue").Value = CDbl(elvariaCategorySelectedNode.PermissionValue) - draggedAccessAmount
                command.Parameters("@ID").Value = elvariaCategorySelectedNode.CategoryID
                command.ExecuteNonQuery()
            Finally
                dbConn.DataConnection.Close()
                command.Dispose()
            End Try

            ' The node is changed only after ExecuteNonQuery returns. A database error jumps to
            ' the outer Catch, so the node keeps its old value.
            elvariaCategorySelectedNode.PermissionValue = CDbl(elvariaCategorySelectedNode.PermissionValue) - draggedAccessAmount

            ' The connection is reopened and held across the whole recursive propagation, because
            ' the helpers issue their commands on it without opening it. The node's reduced value
            ' is what gets ANDed into its descendants.
            Try
                dbConn.DataConnection.Open()
                PropagatePermissionsToChildCategoriesRemove(elvariaCategorySelectedNode.CategoryID, CInt(elvariaCategorySelectedNode.PermissionValue))
                PropagatePermissionsFromCategoryToVideosRemove(elvariaCategorySelectedNode.CategoryID, CInt(elvariaCategorySelectedNode.PermissionValue))
            Finally
                dbConn.DataConnection.Close()
            End Try

        ElseIf TypeOf elvariaCategoriesView.SelectedNode Is LibraryObjectNode Then
            Dim elvariaObjectSelectedNode As LibraryObjectNode = CType(elvariaCategoriesView.SelectedNode, LibraryObjectNode)

            Dim draggedAccessListViewItem As New Windows.Forms.ListViewItem
            Dim draggedAccessAmount As Integer = 0

            For Each draggedAccessListViewItem In Me.accessAllowedListView.SelectedItems
                draggedAccessAmount += draggedAccessListViewItem.Tag
            Next

            Dim command As OleDbCommand = New OleDbCommand("UPDATE CV_Videos SET PermissionValue = @PermissionValue WHERE ID = @ID", dbConn.DataConnection)

            Try
                dbConn.DataConnection.Open()
                command.Parameters.Add(
                    New OleDb.OleDbParameter("@PermissionValue", OleDbType.Integer))
                command.Parameters.Add(
                    New OleDb.OleDbParameter("@ID", OleDbType.Integer))
                command.Parameters("@PermissionValue").Value = CDbl(elvariaObjectSelectedNode.PermissionValue) - draggedAccessAmount
                command.Parameters("@ID").Value = elvariaObjectSelectedNode.VideoID
                command.ExecuteNonQuery()
            Finally
                dbConn.DataConnection.Close()
                command.Dispose()
            End Try
            elvariaObjectSelectedNode.PermissionValue = CDbl(elvariaObjectSelectedNode.PermissionValue) - draggedAccessAmount

            Try
                dbConn.DataConnection.Open()
                ' ObjectTypeID tells the chapter propagator which chapter-like table to update,
                ' and the resources then receive the same reduced value.
                PropagatePermissionsFromVideoToChaptersRemove(CInt(elvariaObjectSelectedNode.VideoID), CInt(elvariaObjectSelectedNode.PermissionValue), CInt(elvariaObjectSelectedNode.ObjectTypeID))
                PropagatePermissionsFromVideoToResourcesRemove(CInt(elvariaObjectSelectedNode.VideoID), CInt(elvariaObjectSelectedNode.PermissionValue))
            Finally
                dbConn.DataConnection.Close()
            End Try

        ElseIf TypeOf elvariaCategoriesView.SelectedNode Is LibraryObjectChapterNode Then
            Dim elvariaObjectSelectedNode As LibraryObjectChapterNode = CType(elvariaCategoriesView.SelectedNode, LibraryObjectChapterNode)

            Dim draggedAccessListViewItem As New Windows.Forms.ListViewItem
            Dim draggedAccessAmount As Integer = 0

            For Each draggedAccessListViewItem In Me.accessAllowedListView.SelectedItems
                draggedAccessAmount += draggedAccessListViewItem.Tag
            Next

            Try
                Dim tablename As String = "CV_VideoChapters"
                Dim chaptercolumntoconnectwith As String = "ID"
                ' ObjectTypeID is compared as a string here. A type that is not listed, such as 2,
                ' falls back to CV_VideoChapters with both conditions on its ID column.
                Select Case elvariaObjectSelectedNode.ObjectTypeID
                    Case CStr(1)
                        tablename = "CV_VideoChapters"
                        chaptercolumntoconnectwith = "VideoID"
                    Case CStr(3)
                        tablename = "CV_AudioChapters"
                        chaptercolumntoconnectwith = "AudioID"
                    Case CStr(4)
                        tablename = "CV_ImageFiles"
                        chaptercolumntoconnectwith = "ImageID"
                    Case CStr(5)
                        tablename = "CV_LearningObjectFiles"
                        chaptercolumntoconnectwith = "LearningObjectID"
                    Case CStr(6)
                        tablename = "CV_PodcastEpisodes"
                        chaptercolumntoconnectwith = "VideoID"
                End Select
                ' Table and column names cannot be parameters, so they are concatenated into the
                ' SQL, and they come only from the fixed strings above. The chapter row is matched
                ' by its parent object's ID and its own ID.
                Dim command As OleDbCommand = New OleDbCommand("UPDATE " & tablename & " SET PermissionValue = @PermissionValue WHERE " & chaptercolumntoconnectwith & " = @VideoID AND ID=@ID", dbConn.DataConnection)
                Try
                    dbConn.DataConnection.Open()
                    command.Parameters.Add(
                        New OleDb.OleDbParameter("@PermissionValue", OleDbType.Integer))
                    command.Parameters.Add(
                        New OleDb.OleDbParameter("@VideoID", OleDbType.Integer))
                    command.Parameters.Add(
                        New OleDb.OleDbParameter("@ID", OleDbType.Integer))
                    command.Parameters("@PermissionValue").Value = CDbl(elvariaObjectSelectedNode.PermissionValue) - draggedAccessAmount
                    command.Parameters("@VideoID").Value = elvariaObjectSelectedNode.ParentVideoID
                    command.Parameters("@ID").Value = elvariaObjectSelectedNode.ChapterID
                    command.ExecuteNonQuery()
                Finally
                    dbConn.DataConnection.Close()
                    command.Dispose()
                End Try
                elvariaObjectSelectedNode.PermissionValue = CDbl(elvariaObjectSelectedNode.PermissionValue) - draggedAccessAmount
            Catch ex As Exception
                ' Errors here are only traced, and the node keeps its value.
                Trace.WriteLine(ex.Message & ex.StackTrace)
            End Try

        ElseIf TypeOf elvariaCategoriesView.SelectedNode Is LibraryObjectResourceNode Then
            Dim elvariaResourceSelectedNode As LibraryObjectResourceNode = CType(elvariaCategoriesView.SelectedNode, LibraryObjectResourceNode)

            Dim draggedAccessListViewItem As New Windows.Forms.ListViewItem
            Dim draggedAccessAmount As Integer = 0

            For Each draggedAccessListViewItem In Me.accessAllowedListView.SelectedItems
                draggedAccessAmount += draggedAccessListViewItem.Tag
            Next

            ' Resources have no children in this code, so this branch writes only the resource's
            ' own row and runs no propagation.
            Dim command As OleDbCommand = New OleDbCommand("UPDATE CV_Resources SET PermissionValue = @PermissionValue WHERE ID = @ID", dbConn.DataConnection)

            Try
                dbConn.DataConnection.Open()
                command.Parameters.Add(
                    New OleDb.OleDbParameter("@PermissionValue", OleDbType.Integer))
                command.Parameters.Add(
                    New OleDb.OleDbParameter("@ID", OleDbType.Integer))
                command.Parameters("@PermissionValue").Value = CInt(elvariaResourceSelectedNode.PermissionValue) - draggedAccessAmount
                command.Parameters("@ID").Value = CInt(elvariaResourceSelectedNode.ResourceID)
                command.ExecuteNonQuery()
            Finally
                dbConn.DataConnection.Close()
                command.Dispose()
            End Try

            elvariaResourceSelectedNode.PermissionValue = CInt(elvariaResourceSelectedNode.PermissionValue) - draggedAccessAmount

        End If
        Catch ex As Exception
            ' Any failure in the update branches is shown to the user and logged with a fixed
            ' identifier that is distinct from the refresh failure's, and the refresh below still
            ' runs.
            MsgBox("Access Manager was unable to update the database " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{F6AF57C0-0E31-42A6-B6C1-114395D874FD}")
        End Try

        Try
            ' The refresh runs in its own Try, so a refresh failure is reported separately from an
            ' update failure, and the cursor is still reset afterwards.
            RefreshCategoriesTree()

        Catch ex As Exception
            MsgBox("Access Manager was unable to update the database " & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{435E5E2C-9C93-42F0-88D4-A7E53CC5A8DB}")
        End Try

        Me.Cursor = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Grants down a category subtree. Each child is recursed into with the passed value ORed with
    ''' the child's cached value, and its videos get that same combined value. Only then is this
    ''' category's row set to exactly the passed value. Example: passing 5 to a child cached at 2
    ''' gives 7, and a grandchild cached at 8 then gets 15. The connection must already be open.
    ''' </summary>
    Private Sub PropagatePermissionsToChildCategories(ByVal parentCategoryID As Integer, ByVal permissionvalue As Integer)

        Dim permissionTable As New ArrayList

        Dim selectedRow As DataRow
        ' Matching rows are copied into a list before any recursion. The child values come from
        ' the cached dataset, which these database writes do not update.
        For Each selectedRow In _
            globalDataset.Tables("Categories").Select("ParentID ='" & CStr(parentCategoryID) & "'")
            permissionTable.Add(New Object() {selectedRow("ID"), selectedRow("PermissionValue")})
        Next

        Dim childCategory As Object
        For Each childCategory In permissionTable
            ' childCategory is an Object array, so the indexing and the Or are late-bound, and the
            ' cached values must convert to Integer.
            PropagatePermissionsToChildCategories(childCategory(0), permissionvalue Or childCategory(1))
            PropagatePermissionsFromCategoryToVideos(childCategory(0), permissionvalue Or childCategory(1))
        Next

        ' This category's own row is written after all its descendants have been handled, and it
        ' is overwritten rather than ORed.
        Dim command As OleDbCommand = New OleDbCommand("UPDATE CV_Categories SET PermissionValue = @PermissionValue WHERE ID = @ID", dbConn.DataConnection)

        Try
            command.Parameters.Add(
                New OleDb.OleDbParameter("@PermissionValue", OleDbType.Integer))
            command.Parameters.Add(
                New OleDb.OleDbParameter("@ID", OleDbType.Integer))
            command.Parameters("@PermissionValue").Value = permissionvalue
            command.Parameters("@ID").Value = parentCategoryID
            command.ExecuteNonQuery()
        Finally
            command.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Removal counterpart of the method above, using And instead of Or. Example: passing 1 to a
    ''' child cached at 3 gives 1. A child cached at 6 gives 0, and that 0 then clears every bit in
    ''' that child's subtree and in its videos.
    ''' </summary>
    Private Sub PropagatePermissionsToChildCategoriesRemove(ByVal parentCategoryID As Integer, ByVal permissionvalue As Integer)

        Dim selectedRow As DataRow

        Dim permissionTable As New ArrayList

        For Each selectedRow In _
            globalDataset.Tables("Categories").Select("ParentID = '" & CStr(parentCategoryID) & "'")

            permissionTable.Add(New Object() {selectedRow("ID"), selectedRow("PermissionValue")})

        Next


        'Remove Permissions
        Dim childCategory As Object
        For Each childCategory In permissionTable
            PropagatePermissionsToChildCategoriesRemove(childCategory(0), permissionvalue And childCategory(1))
            PropagatePermissionsFromCategoryToVideosRemove(childCategory(0), permissionvalue And childCategory(1))
        Next

        Dim command As OleDbCommand = New OleDbCommand("UPDATE CV_Categories SET PermissionValue = @PermissionValue WHERE ID = @ID", dbConn.DataConnection)

        Try
            command.Parameters.Add(
                New OleDb.OleDbParameter("@PermissionValue", OleDbType.Integer))
            command.Parameters.Add(
                New OleDb.OleDbParameter("@ID", OleDbType.Integer))
            command.Parameters("@PermissionValue").Value = permissionvalue
            command.Parameters("@ID").Value = parentCategoryID
            command.ExecuteNonQuery()
        Finally
            command.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Grants to every video in a category with one UPDATE. It then pushes the category's value,
    ''' not each video's combined value, into each video's chapters and resources.
    ''' </summary>
    Private Sub PropagatePermissionsFromCategoryToVideos(ByVal categoryID As Integer, ByVal permissionvalue As Integer)

        Dim videoPermissionTable As New ArrayList


        Dim selectedRow As DataRow
        For Each selectedRow In _
            globalDataset.Tables("Videos").Select("CategoryID = '" & categoryID & "'")
            videoPermissionTable.Add(New Object() {selectedRow("ID"), selectedRow("PermissionValue"), selectedRow("ObjectTypeID")})
        Next


        ' BOR ORs the parameter into each stored value inside the database, so each video keeps
        ' its existing bits. Example: a stored 4 with 3 passed gives 7.
        Dim command As OleDbCommand = New OleDbCommand("UPDATE CV_Videos SET PermissionValue = PermissionValue BOR @PermissionValue WHERE CategoryID = @ID", dbConn.DataConnection)

        Try
            command.Parameters.Add(
                New OleDb.OleDbParameter("@PermissionValue", OleDbType.Integer))
            command.Parameters.Add(
                New OleDb.OleDbParameter("@ID", OleDbType.Integer))
            command.Parameters("@PermissionValue").Value = permissionvalue
            command.Parameters("@ID").Value = categoryID
            command.ExecuteNonQuery()
        Finally
            command.Dispose()
        End Try


        Dim video As Object
        For Each video In videoPermissionTable
            ' Errors are caught per video, so one failing video is traced and the remaining videos
            ' are still processed.
            Try
                PropagatePermissionsFromVideoToChapters(CInt(video(0)), permissionvalue, CInt(video(2)))
                PropagatePermissionsFromVideoToResources(CInt(video(0)), permissionvalue)
            Catch ex As Exception
                Trace.WriteLine(ex.Message & ex.StackTrace)
            End Try
        Next

    End Sub


    ''' <summary>
    ''' Removal counterpart, where BAND keeps only the bits present in both the stored value and the
    ''' passed value. Example: a stored 6 with 4 passed gives 4, and with 0 passed every video in
    ''' the category ends at 0.
    ''' </summary>
    Private Sub PropagatePermissionsFromCategoryToVideosRemove(ByVal categoryID As Integer, ByVal permissionvalue As Integer)

        Dim videoPermissionTable As New ArrayList

        Dim selectedRow As DataRow
        For Each selectedRow In _
            globalDataset.Tables("Videos").Select("CategoryID = '" & categoryID & "'")

            videoPermissionTable.Add(New Object() {selectedRow("ID"), selectedRow("PermissionValue"), selectedRow("ObjectTypeID")})

        Next


        Dim command As OleDbCommand = New OleDbCommand("UPDATE CV_Videos SET PermissionValue = PermissionValue BAND @PermissionValue WHERE CategoryID = @ID", dbConn.DataConnection)

        Try
            command.Parameters.Add(
                New OleDb.OleDbParameter("@PermissionValue", OleDbType.Integer))
            command.Parameters.Add(
                New OleDb.OleDbParameter("@ID", OleDbType.Integer))
            command.Parameters("@PermissionValue").Value = permissionvalue
            command.Parameters("@ID").Value = categoryID
            command.ExecuteNonQuery()
        Finally
            command.Dispose()
        End Try


        Dim video As Object
        For Each video In videoPermissionTable
            Try
                ' Each video's chapters and resources are ANDed with the category's value, not
                ' with the video's own stored value.
                PropagatePermissionsFromVideoToChaptersRemove(CInt(video(0)), permissionvalue, CInt(video(2)))
                PropagatePermissionsFromVideoToResourcesRemove(CInt(video(0)), permissionvalue)
            Catch ex As Exception
                Trace.WriteLine(ex.Message & ex.StackTrace)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' ORs the value into every row of the object's chapter-like table whose link column equals
    ''' VideoID. objectTypeID selects both the table and the link column, so one call can touch many
    ''' rows.
    ''' </summary>
    Private Sub PropagatePermissionsFromVideoToChapters(ByVal VideoID As Integer, ByVal permissionvalue As Integer, ByVal objectTypeID As Integer)

        Try
            Dim tablename As String = "CV_VideoChapters"
            Dim chaptercolumntoconnectwith As String = "VideoID"
            Select Case objectTypeID
                Case CInt(1)
                    tablename = "CV_VideoChapters"
                    chaptercolumntoconnectwith = "VideoID"
                Case CInt(3)
                    tablename = "CV_AudioChapters"
                    chaptercolumntoconnectwith = "AudioID"
                Case CInt(5)
                    tablename = "CV_LearningObjectFiles"
                    chaptercolumntoconnectwith = "LearningObjectID"
                Case CInt(4)
                    tablename = "CV_ImageFiles"
                    chaptercolumntoconnectwith = "ImageID"
                Case CInt(6)
                    tablename = "CV_PodcastEpisodes"
                    chaptercolumntoconnectwith = "VideoID"
            End Select
            ' The table choice mirrors the drop handler, but ObjectTypeID is an Integer here. A
            ' type that is not listed updates CV_VideoChapters by its VideoID column.
            Dim command As OleDbCommand = New OleDbCommand("UPDATE " & tablename & " SET PermissionValue = PermissionValue BOR @PermissionValue WHERE " & chaptercolumntoconnectwith & " = @ID", dbConn.DataConnection)
            Try

                command.Parameters.Add(
                    New OleDb.OleDbParameter("@PermissionValue", OleDbType.Integer))
                command.Parameters.Add(
                    New OleDb.OleDbParameter("@ID", OleDbType.Integer))

                ' The same value is ORed into every linked row, so any bits those rows already had
                ' are kept.
                command.Parameters("@PermissionValue").Value = permissionvalue
                command.Parameters("@ID").Value = VideoID
                command.ExecuteNonQuery()
            Finally
                command.Dispose()
            End Try
        Catch ex As Exception
            Trace.WriteLine(ex.Message & ex.StackTrace)
            ' The error is rethrown after tracing, so the caller's per-video Catch decides whether
            ' processing continues.
            Throw
        End Try

    End Sub

#End Region

End Class
