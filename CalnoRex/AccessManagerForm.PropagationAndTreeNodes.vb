' Keeps permission values in the library database in step as bits are added or masked off, and
' keeps the form's permission trees in step with the data. The propagation methods run UPDATE
' statements on the shared dbConn.DataConnection. They OR a value into rows to add bits and AND a
' mask to remove them, cascading from an object to its chapters or resources, from a lesson
' category to its children, and from an audience rating to its videos. The tree methods rebuild
' LessonTreeView from globalDataset, recording the IDs of selected and expanded nodes first and
' restoring them afterwards. The tab handler picks which refresh runs from the caption of the
' chosen tab.
Imports System.Data.OleDb

Partial Public Class AccessManagerForm
    Inherits System.Windows.Forms.Form

#Region "Code for mapping access to objects in the library"

    ''' <summary>
    ''' Clears bits on the child rows of one object by AND-ing their PermissionValue with the given
    ''' value, so the caller passes a mask of the bits to keep, not the bits to drop. Example: a row
    ''' at 13 (binary 1101) with mask 11 (1011) becomes 9 (1001). objectTypeID only chooses the
    ''' table and key column; VideoID is the key value for every type.
    ''' </summary>
    Private Sub PropagatePermissionsFromVideoToChaptersRemove(ByVal VideoID As Integer, ByVal permissionvalue As Integer, ByVal objectTypeID As Integer)
        Try
            Dim cmd As OleDbCommand

            Dim tableName As String = "CV_VideoChapters"
            Dim columnName As String = "VideoID"

            ' Type 2, or any ID not listed, keeps the defaults: CV_VideoChapters by its VideoID.
            ' Podcast episodes (6) are keyed on VideoID too.
            Select Case objectTypeID
                Case 1
                    tableName = "CV_VideoChapters"
                    columnName = "VideoID"
                Case 3
                    tableName = "CV_AudioChapters"
                    columnName = "AudioID"
                Case 4
                    tableName = "CV_ImageFiles"
                    columnName = "ImageID"
                Case 5
                    tableName = "CV_LearningObjectFiles"
                    columnName = "LearningObjectID"
                Case 6
                    tableName = "CV_PodcastEpisodes"
                    columnName = "VideoID"
            End Select

            ' Table and column names are joined into the SQL text because they cannot be
            ' parameters; here they only ever come from the fixed strings above, never from caller
            ' input.
            cmd = New OleDbCommand("UPDATE " & tableName & " SET PermissionValue = PermissionValue BAND @PermissionValue WHERE " & columnName & " = @ID", dbConn.DataConnection)

            Using cmd

                ' OleDb binds parameters by position, not by name, so the Add order must match the
                ' order of the placeholders in the SQL text. Swapping these two lines would write
                ' the ID into the mask. The same rule holds for every command in this file.
                cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                cmd.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))

                cmd.Parameters("@PermissionValue").Value = permissionvalue
                cmd.Parameters("@ID").Value = VideoID

                ' The count is not checked, so an object with no child rows is not treated as an
                ' error.
                Dim rowsAffected As Integer = _
                    cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            ' The exception is written to Trace and passed on, so the caller learns that the
            ' update failed.
            Trace.WriteLine(ex.Message + ex.StackTrace)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Adds bits to every CV_Resources row of one video by OR-ing in the value, and bits already
    ''' set stay set. Example: 9 (1001) BOR 4 (0100) gives 13 (1101). There is no Try here, so a
    ''' failure reaches the caller without a Trace entry.
    ''' </summary>
    Private Sub PropagatePermissionsFromVideoToResources(ByVal VideoID As Integer, ByVal permissionvalue As Integer)
        Using cmd As New OleDbCommand("UPDATE CV_Resources SET PermissionValue = PermissionValue BOR @PermissionValue WHERE VideoID = @ID", dbConn.DataConnection)

            cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
            cmd.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))

            cmd.Parameters("@PermissionValue").Value = permissionvalue
            cmd.Parameters("@ID").Value = VideoID

            Dim rowsAffected As Integer = _
                cmd.ExecuteNonQuery()
        End Using

    End Sub
    ''' <summary>
    ''' Counterpart of the method above using BAND, so permissionvalue is a keep-mask as in the
    ''' chapter removal.
    ''' </summary>
    Private Sub PropagatePermissionsFromVideoToResourcesRemove(ByVal VideoID As Integer, ByVal permissionvalue As Integer)
        Using cmd As New OleDbCommand("UPDATE CV_Resources SET PermissionValue = PermissionValue BAND @PermissionValue WHERE VideoID = @ID", dbConn.DataConnection)

            cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
            cmd.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))

            cmd.Parameters("@PermissionValue").Value = permissionvalue
            cmd.Parameters("@ID").Value = VideoID

            Dim rowsAffected As Integer = _
                cmd.ExecuteNonQuery()
        End Using

    End Sub
    ''' <summary>
    ''' Two steps. First it ORs the value into the categories whose ParentID is categoryID. Then,
    ''' for each such child category, it ORs the value into that child's lessons. The category
    ''' itself, its own lessons and any grandchild categories are not changed.
    ''' </summary>
    Private Sub PropagatePermissionsToChildLessonCategories(ByVal categoryID As Integer, ByVal permissionvalue As Integer)
        Using cmd As New OleDbCommand("UPDATE CV_LessonCategories SET PermissionValue = PermissionValue BOR @PermissionValue WHERE ParentID = @ID", dbConn.DataConnection)

            cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
            cmd.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))

            cmd.Parameters("@PermissionValue").Value = permissionvalue
            cmd.Parameters("@ID").Value = categoryID

            Dim rowsAffected As Integer = _
                cmd.ExecuteNonQuery()
        End Using

        ' The child list comes from the cached globalDataset, not from the database, so it
        ' reflects the last RefreshDataset. A category added since then is updated by the SQL
        ' above but its lessons are skipped.
        For Each lessonCategoryRow As DataRow In globalDataset.Tables("LessonCategories").Select("ParentID = '" & CStr(categoryID) & "'")
            PropagatePermissionsToChildLessons(CInt(lessonCategoryRow("ID")), permissionvalue)

        Next
    End Sub

    ''' <summary>
    ''' Matches lessons on CategoryID, so only lessons filed directly in that category change.
    ''' </summary>
    Private Sub PropagatePermissionsToChildLessons(ByVal categoryID As Integer, ByVal permissionvalue As Integer)
        Using cmd As New OleDbCommand("UPDATE CV_Lessons  SET PermissionValue = PermissionValue BOR @PermissionValue WHERE CategoryID = @ID", dbConn.DataConnection)

            cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
            cmd.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))

            cmd.Parameters("@PermissionValue").Value = permissionvalue
            cmd.Parameters("@ID").Value = categoryID

            Dim rowsAffected As Integer = cmd.ExecuteNonQuery()
        End Using

    End Sub

    ''' <summary>
    ''' Mirrors PropagatePermissionsToChildLessonCategories with BAND: permissionvalue is a
    ''' keep-mask applied to the child categories and then to each child's lessons, again read from
    ''' the cached globalDataset.
    ''' </summary>
    Private Sub PropagatePermissionsToChildLessonCategoriesRemove(ByVal categoryID As Integer, ByVal permissionvalue As Integer)
        Using cmd As New OleDbCommand("UPDATE CV_LessonCategories SET PermissionValue = PermissionValue BAND @PermissionValue WHERE ParentID = @ID", dbConn.DataConnection)

            cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
            cmd.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))

            cmd.Parameters("@PermissionValue").Value = permissionvalue
            cmd.Parameters("@ID").Value = categoryID

            Dim rowsAffected As Integer = _
                cmd.ExecuteNonQuery()
        End Using
        For Each lessonCategoryRow As DataRow In globalDataset.Tables("LessonCategories").Select("ParentID = '" & CStr(categoryID) & "'")
            PropagatePermissionsToChildLessonsRemove(CInt(lessonCategoryRow("ID")), permissionvalue)
        Next
    End Sub
    ''' <summary>
    ''' BAND counterpart of PropagatePermissionsToChildLessons, with permissionvalue as a keep-mask
    ''' for the lessons filed directly in categoryID.
    ''' </summary>
    Private Sub PropagatePermissionsToChildLessonsRemove(ByVal categoryID As Integer, ByVal permissionvalue As Integer)
        Using cmd As New OleDbCommand("UPDATE CV_Lessons  SET PermissionValue = PermissionValue BAND @PermissionValue WHERE CategoryID = @ID", dbConn.DataConnection)

            cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
            cmd.Parameters.Add(New OleDbParameter("@ID", OleDbType.Integer))

            cmd.Parameters("@PermissionValue").Value = permissionvalue
            cmd.Parameters("@ID").Value = categoryID

            Dim rowsAffected As Integer = _
                cmd.ExecuteNonQuery()
        End Using

    End Sub
    ''' <summary>
    ''' Turns the rating text into an ID, for example "PG" to 3. Any string not listed gives 0. It
    ''' then ORs permissionValue into the chapters of each video with that rating, and after that
    ''' into the videos themselves.
    ''' </summary>
    Private Sub PropagateRatingPermission(ByVal ratingString As String, ByVal permissionValue As Integer)
        Dim ratingID As Integer

        Select Case ratingString
            Case "E"
                ratingID = 1
            Case "G"
                ratingID = 2
            Case "PG"
                ratingID = 3
            Case "M"
                ratingID = 4
            Case "MA"
                ratingID = 5
            Case "R"
                ratingID = 6
            Case "Unrated"
                ratingID = 7
            Case Else
                ratingID = 0
        End Select

        ' Both statements share one Try with no transaction. If the chapter update throws, the
        ' video update is skipped, nothing is undone, and the exception is passed on to the caller.
        Try


            ' A comma-separated table list joined in WHERE is Access's form of a multi-table
            ' UPDATE; only CV_VideoChapters columns are set. This statement matches videos on
            ' AudienceRatingID, while the next one matches on the Rating column, and both use the
            ' same ratingID.
            Using cmd As New OleDbCommand("UPDATE CV_VideoChapters,CV_Videos SET " + _
                    "CV_VideoChapters.PermissionValue = @PermissionValue BOR " + _
                    "CV_VideoChapters.PermissionValue WHERE CV_Videos.ID=CV_VideoChapters.VideoID " + _
                    "AND CV_Videos.AudienceRatingID=@Rating", dbConn.DataConnection)

                cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                cmd.Parameters.Add(New OleDbParameter("@Rating", OleDbType.Integer))

                cmd.Parameters("@PermissionValue").Value = permissionValue
                cmd.Parameters("@Rating").Value = ratingID

                Dim rowsAffected As Integer = _
                    cmd.ExecuteNonQuery()
            End Using

            Using cmd As New OleDbCommand("UPDATE CV_Videos SET " + _
                    "PermissionValue = @PermissionValue BOR PermissionValue " + _
                    "WHERE Rating=@Rating", dbConn.DataConnection)

                cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                cmd.Parameters.Add(New OleDbParameter("@Rating", OleDbType.Integer))

                cmd.Parameters("@PermissionValue").Value = permissionValue
                cmd.Parameters("@Rating").Value = ratingID

                Dim rowsAffected As Integer = _
                    cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.Message + ex.StackTrace)
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Same rating mapping and statement order as PropagateRatingPermission, but it uses BAND, so
    ''' permissionValue is a keep-mask. Example: a chapter at 7 (111) with mask 5 (101) becomes 5.
    ''' </summary>
    Private Sub PropagateRatingPermissionRemove(ByVal ratingString As String, ByVal permissionValue As Integer)
        Dim ratingID As Integer

        Select Case ratingString
            Case "E"
                ratingID = 1
            Case "G"
                ratingID = 2
            Case "PG"
                ratingID = 3
            Case "M"
                ratingID = 4
            Case "MA"
                ratingID = 5
            Case "R"
                ratingID = 6
            Case "Unrated"
                ratingID = 7
            Case Else
                ratingID = 0
        End Select
        Try

            Using cmd As New OleDbCommand("UPDATE CV_VideoChapters,CV_Videos SET " + _
                    "CV_VideoChapters.PermissionValue = @PermissionValue BAND " + _
                    "CV_VideoChapters.PermissionValue WHERE CV_Videos.ID=CV_VideoChapters.VideoID " + _
                    "AND CV_Videos.AudienceRatingID=@Rating", dbConn.DataConnection)

                cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                cmd.Parameters.Add(New OleDbParameter("@Rating", OleDbType.Integer))

                cmd.Parameters("@PermissionValue").Value = permissionValue
                cmd.Parameters("@Rating").Value = ratingID

                Dim rowsAffected As Integer = _
                    cmd.ExecuteNonQuery()
            End Using

            Using cmd As New OleDbCommand("UPDATE CV_Videos SET " + _
                    "PermissionValue = @PermissionValue BAND PermissionValue " + _
                    "WHERE Rating=@Rating", dbConn.DataConnection)

                cmd.Parameters.Add(New OleDbParameter("@PermissionValue", OleDbType.Integer))
                cmd.Parameters.Add(New OleDbParameter("@Rating", OleDbType.Integer))

                cmd.Parameters("@PermissionValue").Value = permissionValue
                cmd.Parameters("@Rating").Value = ratingID

                Dim rowsAffected As Integer = _
                    cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Trace.WriteLine(ex.Message + ex.StackTrace)
            Throw
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Branches on SelectedTab.Text, so changing a tab's caption stops its refresh from running
    ''' with no error.
    ''' </summary>
    Private Sub TabControl_SelectedIndexChanged(ByVal sender As Object, _
    ByVal e As System.EventArgs) Handles tabControl.SelectedIndexChanged


        ' Processes pending window messages so the newly chosen tab can paint before the refresh
        ' work starts.
        Application.DoEvents()
        If tabControl.SelectedTab.Text = "Library Content Access" Then
            ' The content tree is rebuilt without reloading the dataset first.
            RefreshCategoriesTree()

        ElseIf tabControl.SelectedTab.Text = "Lesson Access" Then
            ' The dataset is reloaded first because refreshLessonTreeView builds the tree only
            ' from globalDataset.
            RefreshDataset()
            refreshLessonTreeView()
        ElseIf tabControl.SelectedTab.Text = "Video Rating Access" Then
            RefreshDataset()

        ElseIf tabControl.SelectedTab.Text = "LDAP Configuration" Then
            SetProfileVariables()
        End If
    End Sub
    ''' <summary>
    ''' Pressing Enter in the LDAP server box acts as a click on the refresh button, with the
    ''' KeyEventArgs passed on as the EventArgs. All other keys are ignored.
    ''' </summary>
    Private Sub LdapServerText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Then
            RefreshButton_Click(sender, e)
        End If
    End Sub
    ''' <summary>
    ''' Nodes whose icon index is 4 to 9 keep their icon. Any other node switches to icon 3 as it
    ''' collapses. The collapse itself is never cancelled.
    ''' </summary>
    Private Sub elvariaCategoriesView_BeforeCollapse(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles elvariaCategoriesView.BeforeCollapse

        If e.Node.ImageIndex = 4 Or _
          e.Node.ImageIndex = 5 Or _
           e.Node.ImageIndex = 6 Or _
            e.Node.ImageIndex = 7 Or _
             e.Node.ImageIndex = 8 Or _
              e.Node.ImageIndex = 9 Then
            Return
        End If
        e.Node.ImageIndex = 3
        e.Node.SelectedImageIndex = 3
    End Sub
    ''' <summary>
    ''' Same test as BeforeCollapse: icons 4 to 9 stay, and any other node switches to icon 12 as it
    ''' expands.
    ''' </summary>
    Private Sub elvariaCategoriesView_BeforeExpand(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles elvariaCategoriesView.BeforeExpand

        If e.Node.ImageIndex = 4 Or _
            e.Node.ImageIndex = 5 Or _
             e.Node.ImageIndex = 6 Or _
              e.Node.ImageIndex = 7 Or _
               e.Node.ImageIndex = 8 Or _
                e.Node.ImageIndex = 9 Then
            Return
        End If
        e.Node.ImageIndex = 12
        e.Node.SelectedImageIndex = 12
    End Sub
    ''' <summary>
    ''' Any mouse button selects the node under the pointer, so the node clicked is the selected one
    ''' for whatever handles the click next. Pressing on empty space gives Nothing and clears the
    ''' selection.
    ''' </summary>
    Private Sub ElvariaCategoriesView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles elvariaCategoriesView.MouseDown
        Dim node As TreeNode = elvariaCategoriesView.GetNodeAt(e.X, e.Y)
        elvariaCategoriesView.SelectedNode = node

    End Sub
    ''' <summary>
    ''' The Delete key calls RemoveAccessGroup with the groups tree as sender and the key arguments
    ''' as the event arguments.
    ''' </summary>
    Private Sub ElvaRiaGroupsTreeView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles elvaRiaGroupsTreeView.KeyDown
        If e.KeyCode = Keys.Delete Then
            RemoveAccessGroup(sender, e)
        End If
    End Sub
    Private Sub AddNodeToNodes(ByVal nodeCollection As TreeNodeCollection, ByVal insertNode As TreeNode)

        nodeCollection.Add(insertNode)
    End Sub
    ''' <summary>
    ''' Descends only through CategoryNode nodes. A category whose ID is in the list is selected and
    ''' scrolled into view, and its own subtree is not searched further. A TreeView has a single
    ''' selected node, so when several IDs match, the last one reached wins. Every child must derive
    ''' from LibraryObjectPermissionNode, or the For Each cast throws.
    ''' </summary>
    Private Sub SelectCategoryNodes(ByVal currentNode As LibraryObjectPermissionNode, ByVal selectedNodeList As ArrayList)
        If TypeOf (currentNode) Is CategoryNode Then

            Dim tempNode As CategoryNode = CType(currentNode, CategoryNode)

            If selectedNodeList.Contains(tempNode.CategoryID) Then

                Dim tempTreeNode As TreeNode = currentNode

                elvariaCategoriesView.SelectedNode = tempTreeNode
                elvariaCategoriesView.SelectedNode.EnsureVisible()

            Else
                For Each tempTreeNode As LibraryObjectPermissionNode In currentNode.Nodes
                    SelectCategoryNodes(tempTreeNode, selectedNodeList)

                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Expands each listed category and keeps descending whether or not it matched, so nested
    ''' expansions are restored too. The walk stops at any node that is not a CategoryNode.
    ''' </summary>
    Private Sub ExpandCategoryNodes(ByVal currentNode As LibraryObjectPermissionNode, ByVal expandedNodeList As ArrayList)

        If TypeOf (currentNode) Is CategoryNode Then

            Dim tempNode As CategoryNode = CType(currentNode, CategoryNode)

            If expandedNodeList.Contains(tempNode.CategoryID) Then

                currentNode.Expand()

            End If

            For Each tempTreeNode As LibraryObjectPermissionNode In currentNode.Nodes
                ExpandCategoryNodes(tempTreeNode, expandedNodeList)

            Next
        End If
    End Sub
    ''' <summary>
    ''' Adds the CategoryID of each selected CategoryNode among currentNode's descendants, not
    ''' currentNode itself, passing through nodes of any type. The list passed in is filled in place
    ''' and the same list is returned.
    ''' </summary>
    Private Function ReturnSelectedCategoryNodes(ByVal currentNode As LibraryObjectPermissionNode, ByRef selectedNodeList As ArrayList) As ArrayList

        Dim tempTreeNode As LibraryObjectPermissionNode


        For Each tempTreeNode In currentNode.Nodes
            If tempTreeNode.IsSelected And TypeOf (tempTreeNode) Is CategoryNode Then
                Dim tempNode As CategoryNode = CType(tempTreeNode, CategoryNode)
                selectedNodeList.Add(tempNode.CategoryID)
            End If

            ReturnSelectedCategoryNodes(tempTreeNode, selectedNodeList)

        Next

        Return selectedNodeList
    End Function
    ''' <summary>
    ''' Same walk as ReturnSelectedCategoryNodes, but it tests IsExpanded, which reflects each
    ''' node's own state even when its parent is collapsed.
    ''' </summary>
    Private Function ReturnExpandedCategoryNodes(ByVal currentNode As LibraryObjectPermissionNode, ByRef expandedNodeList As ArrayList) As ArrayList

        Dim tempTreeNode As LibraryObjectPermissionNode

        For Each tempTreeNode In currentNode.Nodes
            If tempTreeNode.IsExpanded And TypeOf (tempTreeNode) Is CategoryNode Then
                Dim tempNode As CategoryNode = CType(tempTreeNode, CategoryNode)
                expandedNodeList.Add(tempNode.CategoryID)
            End If

            ReturnExpandedCategoryNodes(tempTreeNode, expandedNodeList)

        Next

        Return expandedNodeList
    End Function

    ''' <summary>
    ''' Same rules as SelectCategoryNodes, applied to LessonCategoryNode in LessonTreeView.
    ''' </summary>
    ''' <summary>
    ''' Rebuilds LessonTreeView from the LessonCategories and Lessons tables of globalDataset, which
    ''' the caller reloads, and keeps the selection and expansion, as RefreshCategoriesTree does for
    ''' the content tree.
    ''' </summary>
    Private Sub refreshLessonTreeView()
        Try
            ' Categories and lessons are remembered in separate lists because a category ID and a
            ' lesson ID may be equal. Sharing one list would let one restore the other.
            Dim selectedLessonCategoryNodes As New ArrayList
            Dim expandedLessonCategoryNodes As New ArrayList
            Dim selectedLessonNodes As New ArrayList
            Dim expandedLessonNodes As New ArrayList
            ' On first load the tree is empty, so all four lists stay empty and only the
            ' root-selection fallback below applies.
            If LessonTreeView.Nodes.Count > 0 Then
                Dim oldRootNode As LibraryObjectPermissionNode = CType(LessonTreeView.Nodes(0), LibraryObjectPermissionNode)
                ReturnSelectedLessonCategoryNodes(oldRootNode, selectedLessonCategoryNodes)
                ReturnExpandedLessonCategoryNodes(oldRootNode, expandedLessonCategoryNodes)
                ReturnSelectedLessonNodes(oldRootNode, selectedLessonNodes)
                ReturnExpandedLessonNodes(oldRootNode, expandedLessonNodes)
            End If

            ' Redrawing is suspended while the nodes are cleared and rebuilt, so the tree does not
            ' flicker through partial states.
            LessonTreeView.BeginUpdate()
            LessonTreeView.Nodes.Clear()
            ' The root's value is the OR of the top-level lesson categories' values.
            Dim permissionValue As Integer = 0
            ' Example: top-level categories with values 1 (001) and 4 (100) give the root 5 (101).
            ' With no top-level categories the root keeps 0.
            For Each lessonCategoryRow As DataRow In globalDataset.Tables("LessonCategories").Select("ParentID='0'")
                permissionValue = CInt(lessonCategoryRow.Item("PermissionValue")) Or permissionValue
            Next
            Dim lessonRootNode As New LessonCategoryNode(0, 0, "ElvaRia Lessons", permissionValue)
            LessonTreeView.Nodes.Add(lessonRootNode)
            ' AddLessonCategoryNodes finds the root's children by the root's CategoryID, which
            ' links the top-level ParentID 0 rows to this node.
            AddLessonCategoryNodes(lessonRootNode)
            LessonTreeView.EndUpdate()
            ' The root is always expanded, so top-level categories are visible even when nothing
            ' was remembered as expanded.
            lessonRootNode.Expand()

            ' Categories are restored before lessons, so a remembered lesson selection, set last,
            ' replaces a remembered category selection.
            ExpandLessonCategoryNodes(lessonRootNode, expandedLessonCategoryNodes)
            SelectLessonCategoryNodes(lessonRootNode, selectedLessonCategoryNodes)
            ExpandLessonNodes(lessonRootNode, expandedLessonNodes)
            SelectLessonNodes(lessonRootNode, selectedLessonNodes)
            ' Falls back to the root when no remembered ID matched, for example after the selected
            ' item was deleted or on first load.
            If LessonTreeView.SelectedNode Is Nothing Then LessonTreeView.SelectedNode = lessonRootNode
        Catch ex As Exception
            ' Re-enables drawing after a failure that happened between BeginUpdate and EndUpdate.
            ' The error is shown and logged under a fixed GUID tag and is not rethrown, so the tab
            ' still opens with whatever nodes were built.
            LessonTreeView.EndUpdate()
            MsgBox("Access Manager encountered an error accessing the database" & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.OkOnly + MsgBoxStyle.Critical, Me.Text)
            FenviNor.Log.LoggerManager(Of AccessManagerLogger).RecordMessage(ex, Nothing, "{3F8D2A61-C70B-4E94-B2D5-7A1E6C0F9B83}")
        End Try
    End Sub

    ''' <summary>
    ''' Adds the child lesson categories of parentNode, each with its own subtree, then the lessons
    ''' filed directly under parentNode. Categories show icon 0 (3 when expanded), lessons icon 2.
    ''' </summary>
    Private Sub AddLessonCategoryNodes(ByVal parentNode As LessonCategoryNode)
        ' Each child category's subtree is built before the child is attached to parentNode. The
        ' recursion ends at categories with no children, so ParentID links must form a tree; a
        ' cycle would keep the recursion going without end.
        For Each lessonCategoryRow As DataRow In globalDataset.Tables("LessonCategories").Select("ParentID='" & CStr(parentNode.CategoryID) & "'")
            Dim lessonCategoryNode As LessonCategoryNode = CvTransformer.TransformToLessonCategoryNode(lessonCategoryRow)
            lessonCategoryNode.ImageIndex = 0
            lessonCategoryNode.SelectedImageIndex = 0
            AddLessonCategoryNodes(lessonCategoryNode)
            parentNode.Nodes.Add(lessonCategoryNode)
        Next
        ' Lessons are added after all of the parent's subcategories and are not searched for
        ' children, so they are leaves of this tree.
        For Each lessonRow As DataRow In globalDataset.Tables("Lessons").Select("CategoryID='" & CStr(parentNode.CategoryID) & "'")
            Dim lessonNode As LessonNode = CvTransformer.TransformToLessonNode(lessonRow)
            lessonNode.ImageIndex = 2
            lessonNode.SelectedImageIndex = 2
            parentNode.Nodes.Add(lessonNode)
        Next
    End Sub

    ''' <summary>
    ''' The root built by refreshLessonTreeView is a LessonCategoryNode, so the search starts there.
    ''' Lesson nodes are never entered.
    ''' </summary>
    Private Sub SelectLessonCategoryNodes(ByVal currentNode As LibraryObjectPermissionNode, ByVal selectedNodeList As ArrayList)
        If TypeOf (currentNode) Is LessonCategoryNode Then

            Dim tempNode As LessonCategoryNode = CType(currentNode, LessonCategoryNode)

            If selectedNodeList.Contains(tempNode.CategoryID) Then

                Dim tempTreeNode As TreeNode = currentNode

                LessonTreeView.SelectedNode = tempTreeNode
                LessonTreeView.SelectedNode.EnsureVisible()

            Else
                For Each tempTreeNode As LibraryObjectPermissionNode In currentNode.Nodes
                    SelectLessonCategoryNodes(tempTreeNode, selectedNodeList)

                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Expands each listed lesson category and keeps descending regardless of a match, stopping at
    ''' nodes that are not LessonCategoryNode.
    ''' </summary>
    Private Sub ExpandLessonCategoryNodes(ByVal currentNode As LibraryObjectPermissionNode, ByVal expandedNodeList As ArrayList)

        If TypeOf (currentNode) Is LessonCategoryNode Then

            Dim tempNode As LessonCategoryNode = CType(currentNode, LessonCategoryNode)

            If expandedNodeList.Contains(tempNode.CategoryID) Then

                currentNode.Expand()

            End If

            For Each tempTreeNode As LibraryObjectPermissionNode In currentNode.Nodes
                ExpandLessonCategoryNodes(tempTreeNode, expandedNodeList)

            Next
        End If
    End Sub
    ''' <summary>
    ''' Only descendants are tested, so a selected root is not remembered. refreshLessonTreeView
    ''' then selects the root anyway through its fallback.
    ''' </summary>
    Private Function ReturnSelectedLessonCategoryNodes(ByVal currentNode As LibraryObjectPermissionNode, ByRef selectedNodeList As ArrayList) As ArrayList

        Dim tempTreeNode As LibraryObjectPermissionNode


        For Each tempTreeNode In currentNode.Nodes
            If tempTreeNode.IsSelected And TypeOf (tempTreeNode) Is LessonCategoryNode Then
                Dim tempNode As LessonCategoryNode = CType(tempTreeNode, LessonCategoryNode)
                selectedNodeList.Add(tempNode.CategoryID)
            End If

            ReturnSelectedLessonCategoryNodes(tempTreeNode, selectedNodeList)

        Next

        Return selectedNodeList
    End Function
    ''' <summary>
    ''' Collects the CategoryID of each expanded LessonCategoryNode below currentNode. The root is
    ''' skipped, and refreshLessonTreeView always expands it anyway.
    ''' </summary>
    Private Function ReturnExpandedLessonCategoryNodes(ByVal currentNode As LibraryObjectPermissionNode, ByRef expandedNodeList As ArrayList) As ArrayList

        Dim tempTreeNode As LibraryObjectPermissionNode

        For Each tempTreeNode In currentNode.Nodes
            If tempTreeNode.IsExpanded And TypeOf (tempTreeNode) Is LessonCategoryNode Then
                Dim tempNode As LessonCategoryNode = CType(tempTreeNode, LessonCategoryNode)
                expandedNodeList.Add(tempNode.CategoryID)
            End If

            ReturnExpandedLessonCategoryNodes(tempTreeNode, expandedNodeList)

        Next

        Return expandedNodeList
    End Function

    ''' <summary>
    ''' Unlike the category search, this one passes through every node type, because lessons sit
    ''' below categories. A lesson whose LessonID is listed is selected and scrolled into view, and
    ''' its children are not searched.
    ''' </summary>
    Private Sub SelectLessonNodes(ByVal currentNode As LibraryObjectPermissionNode, ByVal selectedNodeList As ArrayList)
        If TypeOf (currentNode) Is LessonNode Then

            Dim tempNode As LessonNode = CType(currentNode, LessonNode)

            If selectedNodeList.Contains(tempNode.LessonID) Then

                Dim tempTreeNode As TreeNode = currentNode

                LessonTreeView.SelectedNode = tempTreeNode
                LessonTreeView.SelectedNode.EnsureVisible()

            Else
                For Each tempTreeNode As LibraryObjectPermissionNode In currentNode.Nodes
                    SelectLessonNodes(tempTreeNode, selectedNodeList)

                Next
            End If
        Else
            For Each tempTreeNode As LibraryObjectPermissionNode In currentNode.Nodes
                SelectLessonNodes(tempTreeNode, selectedNodeList)

            Next
        End If
    End Sub

    ''' <summary>
    ''' Walks every node and expands each LessonNode whose LessonID is in the list, continuing into
    ''' its children either way.
    ''' </summary>
    Private Sub ExpandLessonNodes(ByVal currentNode As LibraryObjectPermissionNode, ByVal expandedNodeList As ArrayList)

        If TypeOf (currentNode) Is LessonNode Then

            Dim tempNode As LessonNode = CType(currentNode, LessonNode)

            If expandedNodeList.Contains(tempNode.LessonID) Then

                currentNode.Expand()

            End If

            For Each tempTreeNode As LibraryObjectPermissionNode In currentNode.Nodes
                ExpandLessonNodes(tempTreeNode, expandedNodeList)

            Next
        Else
            For Each tempTreeNode As LibraryObjectPermissionNode In currentNode.Nodes
                ExpandLessonNodes(tempTreeNode, expandedNodeList)

            Next
        End If
    End Sub
    ''' <summary>
    ''' Adds the LessonID of each selected LessonNode below currentNode, descending through all node
    ''' types. The list passed in is filled in place and also returned.
    ''' </summary>
    Private Function ReturnSelectedLessonNodes(ByVal currentNode As LibraryObjectPermissionNode, ByRef selectedNodeList As ArrayList) As ArrayList

        Dim tempTreeNode As LibraryObjectPermissionNode


        For Each tempTreeNode In currentNode.Nodes
            If tempTreeNode.IsSelected And TypeOf (tempTreeNode) Is LessonNode Then
                Dim tempNode As LessonNode = CType(tempTreeNode, LessonNode)
                selectedNodeList.Add(tempNode.LessonID)
            End If

            ReturnSelectedLessonNodes(tempTreeNode, selectedNodeList)

        Next

        Return selectedNodeList
    End Function
    ''' <summary>
    ''' Same walk as ReturnSelectedLessonNodes, but it collects the LessonIDs of expanded lesson
    ''' nodes.
    ''' </summary>
    Private Function ReturnExpandedLessonNodes(ByVal currentNode As LibraryObjectPermissionNode, ByRef expandedNodeList As ArrayList) As ArrayList

        Dim tempTreeNode As LibraryObjectPermissionNode

        For Each tempTreeNode In currentNode.Nodes
            If tempTreeNode.IsExpanded And TypeOf (tempTreeNode) Is LessonNode Then
                Dim tempNode As LessonNode = CType(tempTreeNode, LessonNode)
                expandedNodeList.Add(tempNode.LessonID)
            End If

            ReturnExpandedLessonNodes(tempTreeNode, expandedNodeList)

        Next

        Return expandedNodeList
    End Function
    ''' <summary>
    ''' Matches LibraryObjectNode on VideoID in elvariaCategoriesView and descends through every
    ''' node type.
    ''' </summary>
    Private Sub SelectLibraryObjectNodes(ByVal currentNode As LibraryObjectPermissionNode, ByVal selectedNodeList As ArrayList)
        ' A matching node's subtree is not searched further, and when several VideoIDs match, the
        ' last one reached stays selected.
        If TypeOf (currentNode) Is LibraryObjectNode Then

            Dim tempNode As LibraryObjectNode = CType(currentNode, LibraryObjectNode)

            If selectedNodeList.Contains(tempNode.VideoID) Then

                Dim tempTreeNode As TreeNode = currentNode

                elvariaCategoriesView.SelectedNode = tempTreeNode
                elvariaCategoriesView.SelectedNode.EnsureVisible()

            Else
                For Each tempTreeNode As LibraryObjectPermissionNode In currentNode.Nodes
                    SelectLibraryObjectNodes(tempTreeNode, selectedNodeList)

                Next
            End If
        Else
            For Each tempTreeNode As LibraryObjectPermissionNode In currentNode.Nodes
                SelectLibraryObjectNodes(tempTreeNode, selectedNodeList)

            Next
        End If
    End Sub

    ''' <summary>
    ''' Walks every node of elvariaCategoriesView and expands each LibraryObjectNode whose VideoID
    ''' is listed. It descends into all children whether or not the node matched.
    ''' </summary>
    Private Sub ExpandLibraryObjectNodes(ByVal currentNode As LibraryObjectPermissionNode, ByVal expandedNodeList As ArrayList)

        If TypeOf (currentNode) Is LibraryObjectNode Then

            Dim tempNode As LibraryObjectNode = CType(currentNode, LibraryObjectNode)

            If expandedNodeList.Contains(tempNode.VideoID) Then

                currentNode.Expand()

            End If

            For Each tempTreeNode As LibraryObjectPermissionNode In currentNode.Nodes
                ExpandLibraryObjectNodes(tempTreeNode, expandedNodeList)

            Next
        Else
            For Each tempTreeNode As LibraryObjectPermissionNode In currentNode.Nodes
                ExpandLibraryObjectNodes(tempTreeNode, expandedNodeList)

            Next
        End If
    End Sub

End Class
