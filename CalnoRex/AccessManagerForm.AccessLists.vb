' Shows and edits which access groups may reach a selected content category, item, chapter or
' resource, a lesson category or lesson, or a video rating. Each Refresh method splits the rows of
' the AccessGroup table into an allowed and a denied list: one list is built from a stored
' permission value, the other from the sum of all group values minus that value. Items are dragged
' from one list of a pair to the other. The drop handler sums the Tags of the source list's
' selected items, writes the new value to the database, passes it on to child records, and then
' rebuilds the tree and the lists. Every database step opens dbConn.DataConnection itself and
' closes it in a Finally block.
Imports FenviNor
Imports System.Data.OleDb

Partial Public Class AccessManagerForm
    Inherits System.Windows.Forms.Form

#Region " Populate Access Controls "

#Region " Access Data "
    ''' <summary>
    ''' Rebuilds the two content lists from the node selected in elvariaCategoriesView. The node
    ''' must be a LibraryObjectPermissionNode, since the assignment from SelectedNode converts it to
    ''' that type. Each list item gets the group's AccessValue as its Tag, which the drop handlers
    ''' later add up.
    ''' </summary>
    Private Sub RefreshAccessLists()
        Try
            accessAllowedListView.Items.Clear()
            accessDeniedListView.Items.Clear()

            'The permission value that corresponds to the selected node
            Dim nodePermissionValue As LibraryObjectPermissionNode = elvariaCategoriesView.SelectedNode

            ' The sum of every group's AccessValue is the value that grants all groups. For
            ' example, groups valued 1, 2 and 4 give a total of 7.
            Dim totalAccessValue As Integer = 0
            For Each accessGroupRow As DataRow In globalDataset.Tables.Item("AccessGroup").Rows
                totalAccessValue += accessGroupRow.Item("AccessValue")
            Next
            If TypeOf nodePermissionValue Is CategoryNode Then
                Dim categoryParent As CategoryNode = nodePermissionValue.Parent
                If categoryParent Is Nothing Then categoryParent = New CategoryNode(0, "My Library", 0)
            End If
            ' The allowed list comes from the rows that ReturnAccessibleGroups2 returns for the
            ' node's own permission value.
            Dim accessibleGroups As ArrayList = ReturnAccessibleGroups2(CInt(nodePermissionValue.PermissionValue))

            For i As Integer = 0 To (accessibleGroups.Count - 1) Step 1
                Dim listViewItem As New ListViewItem
                Dim accessibleGroupRow As DataRow = accessibleGroups(i)
                listViewItem.Text = accessibleGroupRow("AccessGroupName")
                listViewItem.Tag = accessibleGroupRow("AccessValue")
                listViewItem.ImageIndex = 3
                accessAllowedListView.Items.Add(listViewItem)
            Next

            ' The denied list comes from the complement of the node's value. With a total of 7 and
            ' a node value of 5, the denied list is built from 2 and the allowed list from 5.
            Dim forbiddenGroups As ArrayList = ReturnAccessibleGroups2(CInt(totalAccessValue - nodePermissionValue.PermissionValue))
            For i As Integer = 0 To (forbiddenGroups.Count - 1) Step 1
                Dim listViewItem As New ListViewItem
                Dim forbiddenGroupRow As DataRow = forbiddenGroups(i)
                listViewItem.Text = forbiddenGroupRow("AccessGroupName")
                listViewItem.Tag = forbiddenGroupRow("AccessValue")
                listViewItem.ImageIndex = 3
                accessDeniedListView.Items.Add(listViewItem)
            Next

        Catch ex As Exception
            ' Any failure lands here and is shown in a message box and logged. This includes
            ' having no selected node, because nodePermissionValue.PermissionValue is then read
            ' from Nothing.
            MsgBox("Access Manager encountered an error accessing the dataset" + vbNewLine + vbNewLine + ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{F0AF6107-0E68-434C-92E4-7C690201A58D}")
        End Try
    End Sub
#End Region
#End Region '----------------------------------------------------------------------- Populate Access Controls -------------

#Region " Methods "

    ''' <summary>
    ''' Rebuilds the rating lists from the items selected in ratingListView. A rating's Tag holds
    ''' its denied groups, so the roles of the two calls are the reverse of RefreshAccessLists. With
    ''' several ratings selected, the groups of each rating are appended in turn, so a group can
    ''' appear more than once.
    ''' </summary>
    Private Sub RefreshRatingAccessLists()
        Try
            videoRatingAccessAllowedListView.Items.Clear()
            videoRatingAccessDeniedListView.Items.Clear()

            'The permission value that corresponds to the selected node
            For Each selectedItem As ListViewItem In ratingListView.SelectedItems
                ' The total is computed again for each selected rating, from the same AccessGroup
                ' table.
                Dim totalAccessValue As Integer = 0
                For Each accessGroupRow As DataRow In globalDataset.Tables.Item("AccessGroup").Rows
                    totalAccessValue += accessGroupRow.Item("AccessValue")
                Next

                ' Total minus the rating's denied value gives its allowed groups, and these go to
                ' the allowed list. For example, a total of 7 and a Tag of 2 fill the allowed list
                ' from 5.
                Dim forbiddenGroups As ArrayList = ReturnAccessibleGroups2(CInt(totalAccessValue - selectedItem.Tag))
                For i As Integer = 0 To (forbiddenGroups.Count - 1) Step 1
                    Dim listViewItem As New ListViewItem
                    Dim forbiddenGroupRow As DataRow = forbiddenGroups(i)
                    listViewItem.Text = forbiddenGroupRow("AccessGroupName")
                    listViewItem.Tag = forbiddenGroupRow("AccessValue")
                    listViewItem.ImageIndex = 3
                    videoRatingAccessAllowedListView.Items.Add(listViewItem)
                Next
                ' The rating's Tag itself names the denied groups, so its rows fill the denied
                ' list.
                Dim accessibleGroups As ArrayList = ReturnAccessibleGroups2(CInt(selectedItem.Tag))
                For i As Integer = 0 To (accessibleGroups.Count - 1) Step 1
                    Dim listViewItem As New ListViewItem
                    Dim accessibleGroupRow As DataRow = accessibleGroups(i)
                    listViewItem.Text = accessibleGroupRow("AccessGroupName")
                    listViewItem.Tag = accessibleGroupRow("AccessValue")
                    listViewItem.ImageIndex = 3
                    videoRatingAccessDeniedListView.Items.Add(listViewItem)
                Next
            Next
        Catch ex As Exception
            MsgBox("Access Manager encountered an error accessing the dataset" + vbNewLine + vbNewLine + ex.Message + ex.StackTrace, MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{845A6A36-CAD3-4F7B-AEEE-1667E35CC5F8}")
        End Try
    End Sub


    ''' <summary>
    ''' Does for LessonTreeView what RefreshAccessLists does for the content tree. It is called
    ''' after each lesson selection and after every lesson drop.
    ''' </summary>
    Private Sub RefreshLessonAccessLists()
        Try
            lessonAccessAllowedListView.Items.Clear()
            lessonAccessDeniedListView.Items.Clear()

            'The permssion value that corresponds to the selected node
            Dim nodePermissionValue As LibraryObjectPermissionNode = LessonTreeView.SelectedNode
            Dim totalAccessValue As Integer = 0

            For Each accessGroupRow As DataRow In globalDataset.Tables.Item("AccessGroup").Rows
                totalAccessValue += accessGroupRow.Item("AccessValue")
            Next

            If TypeOf nodePermissionValue Is LessonCategoryNode Then
                Dim categoryParent As LessonCategoryNode = nodePermissionValue.Parent
                If categoryParent Is Nothing Then categoryParent = New LessonCategoryNode(0, 0, "ElvaRia Lessons", 0)
            End If
            ' The allowed lesson groups come from the selected lesson node's stored value.
            Dim accessibleGroups As ArrayList = ReturnAccessibleGroups2(CInt(nodePermissionValue.PermissionValue))
            For i As Integer = 0 To (accessibleGroups.Count - 1) Step 1
                Dim lvItem As New ListViewItem
                Dim accessibleGroupRow As DataRow = accessibleGroups(i)
                lvItem.Text = accessibleGroupRow("AccessGroupName")
                lvItem.Tag = accessibleGroupRow("AccessValue")
                lvItem.ImageIndex = 3
                lessonAccessAllowedListView.Items.Add(lvItem)
            Next

            ' The complement against the total of all groups fills the lesson denied list.
            Dim forbiddenGroups As ArrayList = ReturnAccessibleGroups2(CInt(totalAccessValue - nodePermissionValue.PermissionValue))
            For i As Integer = 0 To (forbiddenGroups.Count - 1) Step 1
                Dim listViewItem As New ListViewItem
                Dim forbiddenGroupRow As DataRow = forbiddenGroups(i)
                listViewItem.Text = forbiddenGroupRow("AccessGroupName")
                listViewItem.Tag = forbiddenGroupRow("AccessValue")
                listViewItem.ImageIndex = 3
                lessonAccessDeniedListView.Items.Add(listViewItem)
            Next
        Catch ex As Exception
            MsgBox("Access Manager encountered an error accessing the dataset" + vbNewLine + vbNewLine + ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{2AD15598-9241-4D67-A559-336B9D4F6B1B}")
        End Try
    End Sub 'RefreshLessonAccessLists

    ''' <summary>
    ''' Starts a drag from any of the three allowed lists. The payload only marks where the drag
    ''' came from: the drop handlers read the source list's SelectedItems, not this single item.
    ''' </summary>
    Private Sub AccessAllowedListView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles accessAllowedListView.ItemDrag, lessonAccessAllowedListView.ItemDrag, videoRatingAccessAllowedListView.ItemDrag
        Try
            Dim draggedItem As ListViewItem = e.Item
            ' The item is stored under its type name, which is the same key every DragOver handler
            ' reads back with GetData.
            DoDragDrop(New DataObject("System.Windows.Forms.ListViewItem", draggedItem), DragDropEffects.Move)
        Catch ex As Exception
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{729918D2-1A6E-4080-9DA3-C46BE22ADB9A}")
        End Try
    End Sub 'AccessAllowedListView_ItemDrag

    ''' <summary>
    ''' Starts a drag from any of the three denied lists in the same way. A failure here is only
    ''' traced and is not logged.
    ''' </summary>
    Private Sub AccessDeniedListView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles accessDeniedListView.ItemDrag, lessonAccessDeniedListView.ItemDrag, videoRatingAccessDeniedListView.ItemDrag
        Try
            Dim draggedItem As ListViewItem = e.Item
            DoDragDrop(New DataObject("System.Windows.Forms.ListViewItem", draggedItem), DragDropEffects.Move)
        Catch ex As Exception
            System.Diagnostics.Trace.WriteLine(ex.Message + ex.StackTrace)
        End Try
    End Sub 'AccessDeniedListView_ItemDrag

    ''' <summary>
    ''' Accepts a drop on the content allowed list only from the content denied list. Any other
    ''' source leaves e.Effect unchanged, so the drop is refused.
    ''' </summary>
    Private Sub AccessAllowedListView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles accessAllowedListView.DragOver
        'Retrieve the ListViewItem and its source ListView from the
        'DataObject in the drop.
        Dim draggedItem As ListViewItem = e.Data.GetData("System.Windows.Forms.ListViewItem")
        ' The source is recognised by its control name, so renaming accessDeniedListView would
        ' silently stop these drops.
        If draggedItem IsNot Nothing AndAlso draggedItem.ListView.Name = "accessDeniedListView" Then
            e.Effect = DragDropEffects.All
        End If
    End Sub 'AccessAllowedListView_DragOver

    Private Sub AccessDeniedListView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles accessDeniedListView.DragOver
        'Retrieve the ListViewItem and its source ListView from the
        'DataObject in the drop.
        Dim draggedItem As ListViewItem = e.Data.GetData("System.Windows.Forms.ListViewItem")
        If draggedItem IsNot Nothing AndAlso draggedItem.ListView.Name = "accessAllowedListView" Then
            e.Effect = DragDropEffects.All
        End If
    End Sub 'AccessDeniedListView_DragOver

    ''' <summary>
    ''' Grants the groups selected in accessDeniedListView to the node selected in the content tree.
    ''' The branch is chosen by node type: category, item, chapter or resource. Each branch adds the
    ''' summed group values to the stored value, writes the result, and then updates the node in
    ''' memory.
    ''' </summary>
    Private Sub AccessAllowedListView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles accessAllowedListView.DragDrop
        Me.Cursor = Cursors.WaitCursor

        Try
        ' The type tests run in order, and only the first matching branch runs. A node of any
        ' other type changes nothing, but the tree is still refreshed below.
        If TypeOf elvariaCategoriesView.SelectedNode Is CategoryNode Then
            'Update the category permission values
            Dim selectedCategory As CategoryNode = elvariaCategoriesView.SelectedNode
            Dim draggedItem As ListViewItem = New ListViewItem
            Dim accessValue As Integer = 0
            ' The sum covers every item selected in the denied list, not only the dragged one.
            ' With no selection the sum is 0 and the stored value is written back unchanged.
            For Each draggedItem In Me.accessDeniedListView.SelectedItems
                accessValue += draggedItem.Tag
            Next

            Using updateCommand As New OleDbCommand("UPDATE CV_Categories SET PermissionValue = @PermissionValue WHERE ID = @ID", dbConn.DataConnection)
                With updateCommand
                    Try
                        dbConn.DataConnection.Open()

                        ' The parameters are added in the same order as their placeholders appear
                        ' in the SQL text.
                        With .Parameters
                            .Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                            .Add(New OleDbParameter("@ID", OleDbType.Integer))
                        End With

                        ' The new value is a plain sum, not a bitwise Or. For example, a category
                        ' at 5 with group 2 dropped is written as 7.
                        .Parameters("@PermissionValue").Value = accessValue + selectedCategory.PermissionValue
                        .Parameters("@ID").Value = selectedCategory.CategoryID
                        .ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End With
            End Using
            ' The in-memory node is updated only after ExecuteNonQuery succeeds, because an
            ' exception skips this line.
            selectedCategory.PermissionValue = accessValue + selectedCategory.PermissionValue

            ' The connection is opened once here for both propagation calls, so that they run
            ' against an open connection.
            Try
                dbConn.DataConnection.Open()
                PropagatePermissionsToChildCategories(selectedCategory.CategoryID, CInt(selectedCategory.PermissionValue))
                'Update the CV_Videos table to contain the new permission values
                PropagatePermissionsFromCategoryToVideos(selectedCategory.CategoryID, CInt(selectedCategory.PermissionValue))

            Finally
                dbConn.DataConnection.Close()
            End Try

            ' Update the Registry
            If selectedCategory.CategoryID = 0 Then
                ' Category ID 0 is the library root, and its value is also mirrored into the
                ' registry.
                Dim regkey As Microsoft.Win32.RegistryKey = Nothing
                Try
                    Dim value As String

                    ' OpenSubKey is called with write access under LocalMachine. If the key is
                    ' missing it returns Nothing, SetValue then throws, and the error is only
                    ' logged while the database change stands.
                    regkey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Elvaria\ElvaRia Library", True)
                    value = selectedCategory.PermissionValue
                    ' The permission value is stored as a string registry value, because value is
                    ' declared As String.
                    regkey.SetValue("LDAP_RootPermissionValue", value)
                Catch ex As Exception
                    Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{9DECE372-2240-44E3-AE05-9C10737B7709}")
                Finally
                    If regkey IsNot Nothing Then regkey.Close()
                End Try
            End If
        ElseIf TypeOf elvariaCategoriesView.SelectedNode Is LibraryObjectNode Then
            'Update the resource permission values
            Dim selectedVideo As LibraryObjectNode = elvariaCategoriesView.SelectedNode
            ' An item node follows the same pattern as a category, but it writes CV_Videos and
            ' keys the row by VideoID.
            Dim draggedItem As ListViewItem = New ListViewItem
            Dim accessValue As Integer = 0

            For Each draggedItem In accessDeniedListView.SelectedItems
                accessValue += draggedItem.Tag
            Next

            Using updateCommand As New OleDbCommand("UPDATE CV_Videos SET PermissionValue = @PermissionValue WHERE ID = @ID", dbConn.DataConnection)
                With updateCommand
                    Try
                        dbConn.DataConnection.Open()

                        With .Parameters
                            .Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                            .Add(New OleDbParameter("@ID", OleDbType.Integer))
                        End With

                        ' As for categories, the summed values of the selected groups are added to
                        ' the item's current value.
                        .Parameters("@PermissionValue").Value = accessValue + selectedVideo.PermissionValue
                        .Parameters("@ID").Value = selectedVideo.VideoID
                        .ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End With
            End Using

            selectedVideo.PermissionValue = accessValue + selectedVideo.PermissionValue

            Try
                ' After the item row is written, its chapters and resources receive the new value.
                ' ObjectTypeID is passed so that the chapter step can choose the matching table.
                dbConn.DataConnection.Open()
                'Update the chapters and the CV_Resources table to contain the new permission values
                PropagatePermissionsFromVideoToChapters(CInt(selectedVideo.VideoID), CInt(selectedVideo.PermissionValue), CInt(selectedVideo.ObjectTypeID))
                PropagatePermissionsFromVideoToResources(CInt(selectedVideo.VideoID), CInt(selectedVideo.PermissionValue))

            Finally
                dbConn.DataConnection.Close()
            End Try
        ElseIf TypeOf elvariaCategoriesView.SelectedNode Is LibraryObjectChapterNode Then
            ' Chapters
            Dim selectedChapter As LibraryObjectChapterNode = elvariaCategoriesView.SelectedNode

            ' A chapter row is identified by its own ChapterID together with its parent's ID.
            Dim draggedItem As ListViewItem = New ListViewItem
            Dim accessValue As Integer = 0
            For Each draggedItem In accessDeniedListView.SelectedItems
                accessValue += draggedItem.Tag
            Next

            Try
                Dim tableName As String = "CV_VideoChapters"
                Dim dbIDField As String = "ID"
                ' ObjectTypeID selects the chapter table and its parent ID column. Any value not
                ' listed keeps CV_VideoChapters with the column ID.
                Select Case selectedChapter.ObjectTypeID
                    Case 1
                        tableName = "CV_VideoChapters"
                        dbIDField = "VideoID"
                    Case 3
                        tableName = "CV_AudioChapters"
                        dbIDField = "AudioID"
                    Case 4
                        tableName = "CV_ImageFiles"
                        dbIDField = "ImageID"
                    Case 5
                        tableName = "CV_LearningObjectFiles"
                        dbIDField = "LearningObjectID"
                    Case 6
                        tableName = "CV_PodcastEpisodes"
                        dbIDField = "VideoID"
                End Select

                ' The table and column names are joined into the SQL text, since they cannot be
                ' parameters. For type 3 this gives "UPDATE CV_AudioChapters SET PermissionValue =
                ' @PermissionValue WHERE AudioID = @VideoID AND ID=@ID".
                Using updateCommand As New OleDbCommand("UPDATE " & tableName & " SET PermissionValue = @PermissionValue " & _
                    "WHERE " & dbIDField & " = @VideoID AND ID=@ID", dbConn.DataConnection)
                    With updateCommand
                        Try
                            dbConn.DataConnection.Open()

                            With .Parameters
                                .Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                                .Add(New OleDbParameter("@VideoID", OleDbType.Integer))
                                .Add(New OleDbParameter("@ID", OleDbType.Integer))
                            End With

                            .Parameters("@PermissionValue").Value = accessValue + selectedChapter.PermissionValue
                            .Parameters("@VideoID").Value = selectedChapter.ParentVideoID
                            .Parameters("@ID").Value = selectedChapter.ChapterID
                            .ExecuteNonQuery()
                        Finally
                            dbConn.DataConnection.Close()
                        End Try
                    End With
                End Using
                ' The node changes only if the update did not throw.
                selectedChapter.PermissionValue = accessValue + selectedChapter.PermissionValue
            Catch ex As Exception
                ' A chapter failure is caught here and only traced. The outer handler does not see
                ' it, so no message box is shown.
                System.Diagnostics.Trace.WriteLine(ex.Message + ex.StackTrace)
            End Try

        ElseIf TypeOf elvariaCategoriesView.SelectedNode Is LibraryObjectResourceNode Then
            ' A resource has no child records, so only its own CV_Resources row is written.
            Dim selectedResource As LibraryObjectResourceNode = elvariaCategoriesView.SelectedNode

            Dim draggedItem As ListViewItem = New ListViewItem
            Dim accessValue As Integer = 0
            For Each draggedItem In accessDeniedListView.SelectedItems
                accessValue += draggedItem.Tag
            Next

            Using updateCommand As New OleDbCommand("UPDATE CV_Resources SET PermissionValue = @PermissionValue WHERE ID = @ID", dbConn.DataConnection)
                With updateCommand
                    Try
                        dbConn.DataConnection.Open()

                        With .Parameters
                            .Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                            .Add(New OleDbParameter("@ID", OleDbType.Integer))
                        End With

                        .Parameters("@PermissionValue").Value = accessValue + CInt(selectedResource.PermissionValue)
                        .Parameters("@ID").Value = CInt(selectedResource.ResourceID)
                        .ExecuteNonQuery()
                    Finally
                        dbConn.DataConnection.Close()
                    End Try
                End With
            End Using

            ' The node is updated only after the row is written successfully.
            selectedResource.PermissionValue = accessValue + CInt(selectedResource.PermissionValue)
        End If
        Catch ex As Exception
            ' Errors from the category, item and resource branches end up here. Any propagation or
            ' registry step that had not yet run is skipped, while the rows already written stay
            ' changed.
            MsgBox("Access Manager was unable to update the database " + vbNewLine + vbNewLine + ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{C9291DA0-AC0E-4AD2-83A0-3426DA0D8E35}")
        End Try

        Try
            ' The tree is rebuilt whether or not the update succeeded, so it shows the stored
            ' state.
            RefreshCategoriesTree()
        Catch ex As Exception
            MsgBox("Access Manager was unable to update the database " + vbNewLine + vbNewLine + ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{C9291DA0-AC0E-4AD2-83A0-3426DA0D8E35}")
        End Try
        ' The cursor is reset after both Try blocks, so it returns to normal even after a failed
        ' update.
        Me.Cursor = Cursors.Default

    End Sub 'AccessAllowedListView_DragDrop

#Region " Lesson and rating lists "

    ''' <summary>
    ''' Each new lesson selection rebuilds the lesson lists.
    ''' </summary>
    Private Sub LessonTreeView_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles LessonTreeView.AfterSelect
        RefreshLessonAccessLists()
    End Sub

    ''' <summary>
    ''' Each change to the rating selection rebuilds the rating lists.
    ''' </summary>
    Private Sub RatingListView_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ratingListView.SelectedIndexChanged
        RefreshRatingAccessLists()
    End Sub

    ''' <summary>
    ''' The list each lesson or rating list takes drops from.
    ''' </summary>
    Private Function PairedListView(ByVal listView As Object) As ListView
        ' Each list is paired with the other list of the same kind. Any other sender returns
        ' Nothing.
        If listView Is lessonAccessAllowedListView Then Return lessonAccessDeniedListView
        If listView Is lessonAccessDeniedListView Then Return lessonAccessAllowedListView
        If listView Is videoRatingAccessAllowedListView Then Return videoRatingAccessDeniedListView
        If listView Is videoRatingAccessDeniedListView Then Return videoRatingAccessAllowedListView
        Return Nothing
    End Function

    ''' <summary>
    ''' As AccessAllowedListView_DragOver: only items dragged from the paired list are accepted.
    ''' </summary>
    Private Sub PairedListView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lessonAccessAllowedListView.DragOver, lessonAccessDeniedListView.DragOver, videoRatingAccessAllowedListView.DragOver, videoRatingAccessDeniedListView.DragOver
        Dim draggedItem As ListViewItem = e.Data.GetData("System.Windows.Forms.ListViewItem")
        ' The source is matched by object identity, not by name, so a drop is accepted only from
        ' the paired list.
        If draggedItem IsNot Nothing AndAlso draggedItem.ListView Is PairedListView(sender) Then
            e.Effect = DragDropEffects.All
        End If
    End Sub

    ''' <summary>
    ''' Ctrl+A selects every item of the list, as in accessAllowedListView_KeyDown.
    ''' </summary>
    Private Sub PairedListView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lessonAccessAllowedListView.KeyDown, lessonAccessDeniedListView.KeyDown, videoRatingAccessAllowedListView.KeyDown, videoRatingAccessDeniedListView.KeyDown
        ' Control and KeyCode are combined with a Boolean And after the comparison. Selecting
        ' every item lets the next drop move all groups at once.
        If e.Control And e.KeyCode = Keys.A Then
            For Each lvi As ListViewItem In CType(sender, ListView).Items
                lvi.Selected = True
            Next
        End If
    End Sub

    ''' <summary>
    ''' The sum of the group values (Tags) of the selected items.
    ''' </summary>
    Private Function SelectedGroupsValue(ByVal sourceListView As ListView) As Integer
        ' The Tags are added with late binding. An empty selection gives 0, which leaves an Or or
        ' an And Not unchanged.
        Dim accessValue As Integer = 0
        For Each draggedItem As ListViewItem In sourceListView.SelectedItems
            accessValue += draggedItem.Tag
        Next
        Return accessValue
    End Function

    ''' <summary>
    ''' Granting a lesson ORs the groups selected in the denied list into the node's value. For
    ''' example, 5 Or 2 gives 7, and a group that is already present is not counted twice.
    ''' </summary>
    Private Sub LessonAccessAllowedListView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lessonAccessAllowedListView.DragDrop
        Dim selectedNode As LibraryObjectPermissionNode = LessonTreeView.SelectedNode
        SetLessonPermissionValue(selectedNode, CInt(selectedNode.PermissionValue) Or SelectedGroupsValue(lessonAccessDeniedListView), True)
    End Sub

    Private Sub LessonAccessDeniedListView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lessonAccessDeniedListView.DragDrop
        Dim selectedNode As LibraryObjectPermissionNode = LessonTreeView.SelectedNode
        ' Denying a lesson clears the groups selected in the allowed list. For example, 7 And Not
        ' 2 gives 5.
        SetLessonPermissionValue(selectedNode, CInt(selectedNode.PermissionValue) And Not SelectedGroupsValue(lessonAccessAllowedListView), False)
    End Sub

    ''' <summary>
    ''' Writes the new value of a lesson category or lesson, as AccessAllowedListView_DragDrop does
    ''' for content: a category then passes the value on to its lessons and child categories
    ''' (added when granted, as a mask when removed). The lists are then rebuilt.
    ''' </summary>
    Private Sub SetLessonPermissionValue(ByVal selectedNode As LibraryObjectPermissionNode, ByVal permissionValue As Integer, ByVal granted As Boolean)
        ' The caller has already computed the final value. This method only stores it, passes it
        ' on and refreshes the view.
        Me.Cursor = Cursors.WaitCursor
        Try
            Dim sql As String
            Dim id As Integer
            ' Only lesson categories are written to CV_LessonCategories. Any other node is cast to
            ' LessonNode, and a failed cast is caught below.
            If TypeOf selectedNode Is LessonCategoryNode Then
                sql = "UPDATE CV_LessonCategories SET PermissionValue = @PermissionValue WHERE ID = @ID"
                id = CType(selectedNode, LessonCategoryNode).CategoryID
            Else
                sql = "UPDATE CV_Lessons SET PermissionValue = @PermissionValue WHERE LessonID = @ID"
                id = CType(selectedNode, LessonNode).LessonID
            End If

            Using updateCommand As New OleDbCommand(sql, dbConn.DataConnection)
                Try
                    dbConn.DataConnection.Open()
                    ' Bound by position, in the order of the placeholders.
                    updateCommand.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                    updateCommand.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))
                    updateCommand.Parameters("@PermissionValue").Value = permissionValue
                    updateCommand.Parameters("@ID").Value = id
                    updateCommand.ExecuteNonQuery()

                    ' Only categories have children to update. A category grant calls the adding
                    ' propagation, while a removal calls the Remove variants, which are passed the
                    ' remaining value.
                    If TypeOf selectedNode Is LessonCategoryNode Then
                        If granted Then
                            PropagatePermissionsToChildLessons(id, permissionValue)
                            PropagatePermissionsToChildLessonCategories(id, permissionValue)
                        Else
                            PropagatePermissionsToChildLessonsRemove(id, permissionValue)
                            PropagatePermissionsToChildLessonCategoriesRemove(id, permissionValue)
                        End If
                    End If
                Finally
                    dbConn.DataConnection.Close()
                End Try
            End Using
            ' The node is updated only after the update and the propagation both succeed.
            selectedNode.PermissionValue = permissionValue

            ' The dataset, then the lesson tree and then the lists are reloaded in that order, so
            ' the lists are rebuilt from the freshly stored values.
            RefreshDataset()
            refreshLessonTreeView()
            RefreshLessonAccessLists()
        Catch ex As Exception
            MsgBox("Access Manager was unable to update the database " + vbNewLine + vbNewLine + ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{9E4B7C12-3D6A-4F85-A0B9-2C7E1D5F8A36}")
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' The rating lists are the other way round: a rating's Tag holds its denied groups, so a drop
    ''' on the allowed list takes the groups out of it.
    ''' </summary>
    Private Sub VideoRatingAccessAllowedListView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles videoRatingAccessAllowedListView.DragDrop
        ' The value is summed once from the denied list and then cleared from every selected
        ' rating. For example, a Tag of 6 with group 2 dragged becomes 6 And Not 2, which is 4.
        Dim draggedValue As Integer = SelectedGroupsValue(videoRatingAccessDeniedListView)
        For Each ratingItem As ListViewItem In ratingListView.SelectedItems
            SetRatingPermissionValue(ratingItem, CInt(ratingItem.Tag) And Not draggedValue, True)
        Next
        ' After all ratings are written, LoadRatingPermissionValues is given the values from
        ' LoadRatingPermissionsFromDatabase, and then the lists are rebuilt.
        LoadRatingPermissionValues(LoadRatingPermissionsFromDatabase())
        RefreshRatingAccessLists()
    End Sub

    Private Sub VideoRatingAccessDeniedListView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles videoRatingAccessDeniedListView.DragDrop
        Dim draggedValue As Integer = SelectedGroupsValue(videoRatingAccessAllowedListView)
        For Each ratingItem As ListViewItem In ratingListView.SelectedItems
            ' Denying ORs the groups into each selected rating's denied value. For example, 4 Or 2
            ' gives 6.
            SetRatingPermissionValue(ratingItem, CInt(ratingItem.Tag) Or draggedValue, False)
        Next
        LoadRatingPermissionValues(LoadRatingPermissionsFromDatabase())
        RefreshRatingAccessLists()
    End Sub

    ''' <summary>
    ''' Stores a rating's denied groups in CV_AccessRatings, then passes the groups still allowed on
    ''' to the videos of that rating and their chapters (added when granted, as a mask when denied).
    ''' </summary>
    Private Sub SetRatingPermissionValue(ByVal ratingItem As ListViewItem, ByVal deniedValue As Integer, ByVal granted As Boolean)
        Me.Cursor = Cursors.WaitCursor
        Try
            ' The trimmed list text is the key that matches the rating's Title column.
            Dim ratingText As String = ratingItem.Text.Trim
            ' When _countryCode equals "64", ignoring case, the title is converted by
            ' ConvertNZRatingToAURating before the lookup.
            If (String.Compare(_countryCode, "64", True) = 0) Then ratingText = ConvertNZRatingToAURating(ratingText)

            ' The total of all group values is needed to turn the stored denied value into the
            ' allowed value that is passed on.
            Dim totalAccessValue As Integer = 0
            For Each accessGroupRow As DataRow In globalDataset.Tables.Item("AccessGroup").Rows
                totalAccessValue += accessGroupRow.Item("AccessValue")
            Next

            Using updateCommand As New OleDbCommand("UPDATE CV_AccessRatings SET PermissionValue = @PermissionValue WHERE Title = @Title", dbConn.DataConnection)
                Try
                    dbConn.DataConnection.Open()
                    updateCommand.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                    updateCommand.Parameters.Add(New OleDbParameter("@Title", OleDbType.VarWChar))
                    updateCommand.Parameters("@PermissionValue").Value = deniedValue
                    updateCommand.Parameters("@Title").Value = ratingText
                    updateCommand.ExecuteNonQuery()

                    If granted Then
                        ' Child records receive the allowed groups, not the denied ones. For
                        ' example, a total of 7 and a denied value of 2 pass on 5.
                        PropagateRatingPermission(ratingText, totalAccessValue - deniedValue)
                    Else
                        PropagateRatingPermissionRemove(ratingText, totalAccessValue - deniedValue)
                    End If
                Finally
                    dbConn.DataConnection.Close()
                End Try
            End Using
            ' The Tag changes only if the update and the propagation did not throw, so a failed
            ' rating keeps its old value.
            ratingItem.Tag = deniedValue
        Catch ex As Exception
            MsgBox("Access Manager was unable to update the database " + vbNewLine + vbNewLine + ex.Message, MsgBoxStyle.Critical, Me.Text)
            Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{D2A6F8C3-71E4-4B09-95C8-4E3B0A7D1F62}")
        End Try
        Me.Cursor = Cursors.Default
    End Sub

#End Region

#End Region '------------------------------------------------------------------------------------ Method -----------------

End Class
