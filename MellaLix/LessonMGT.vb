' Shows lesson folders and lessons from an OleDb database as a tree and lets the user add, rename,
' edit, remove and move them through buttons, a right-click menu, the Delete key and drag and
' drop. DisplayLessons rebuilds the whole tree by recursing through AddSubCategories. Each change
' made through a dialog (LessonDetails or MoveLesson) ends with a full rebuild, after which
' AddLesson and EditLesson find their node again with FindNode. Renames, deletes and drops write
' to the database and then change only the affected nodes. Nodes keep their database key as a
' string in Tag and their kind in ImageIndex: 0 for the root tagged "0", 1 for a lesson, 2 for a
' collapsed folder and 3 for an expanded one.
Imports System.Data.OleDb
Imports System.Collections.Generic

Public Class LessonMGT

    ''' <summary>
    ''' Startup folder path with a trailing backslash appended, built once when the form is created.
    ''' </summary>
    Private appPath As String = Application.StartupPath & "\"

    '''''''''''''''''''''''''''''''''''''''''''''''
    'LESSON MANAGEMENT (LESSONS INSIDE FOLDERS ETC)
    '''''''''''''''''''''''''''''''''''''''''''''''

    Private Sub LessonMGT_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The menu is built before the tree is filled; its items call the same click handlers as
        ' the buttons, so both routes behave identically.
        Me.CreateLessonContextMenu()
        Me.DisplayLessons()
    End Sub

    Function DisplayLessons()
        ' Clearing drops every node, so any node reference a caller holds becomes detached;
        ' AddLesson and EditLesson therefore copy tags out before calling this and look nodes up
        ' again afterwards.
        Me.lessonsTreeView.Nodes.Clear()
        ' Repainting is suspended while the recursive load adds nodes one at a time; EndUpdate
        ' below resumes it.
        Me.lessonsTreeView.BeginUpdate()

        ' The root stands for category 0: tag "0" is the ParentID of top-level folders and the
        ' CategoryID of lessons outside any folder, and image 0 marks it as the root in every kind
        ' check.
        Dim catParentNode = New TreeNode
        catParentNode.Text = "ElvaRia Lessons"
        catParentNode.ImageIndex = 0
        catParentNode.SelectedImageIndex = 0
        catParentNode.Tag = "0"
        Me.lessonsTreeView.Nodes.Add(catParentNode)

        ' Create a database connection
        Dim db As Database = New Database()
        Dim cn As OleDbConnection = db.GetConnection()
        ' The connection is opened only to test that the database is reachable; Finally closes it
        ' again in both outcomes, and on failure the method returns before any category is read,
        ' leaving only the root node.
        Try
            cn.Open()
        Catch ex As Exception
            MsgBox("Cannot open a connection to ElvaRia database - Error: 1180", MsgBoxStyle.Critical, Me.Text)
            Return 0
        Finally
            cn.Close()
        End Try

        ' Add categories
        AddSubCategories(catParentNode, 0, cn)

        ' Expand and finish
        catParentNode.expand()
        Me.lessonsTreeView.EndUpdate()
        cn.Close()

        ' The result is 0 on both paths and every caller discards it.
        Return 0

    End Function

    'THIS FUNCTION ADDS ALL THE SUBCATEGORIES INTO THE CV CONTENT TREE
    Private Sub AddSubCategories(ByVal catParentNode As TreeNode, ByVal parentID As Integer, ByVal cn As OleDbConnection)
        ' Add all child categories to the chosen parent node
        Dim sql = "SELECT * FROM CV_LessonCategories WHERE ParentID=" & parentID & " ORDER BY CategoryTitle;"
        ' Builds one level of the tree: every child folder of parentID, each followed by a
        ' recursive call that fills its own subtree, then the lessons whose CategoryID equals
        ' parentID. Example: a folder with ID 7 under the root gets its folders and lessons from
        ' the call with parentID 7, while the call with 0 puts root-level lessons directly under
        ' the root node.
        Dim ds As DataSet = New DataSet()
        Dim myConnection As OleDbCommand
        myConnection = New OleDbCommand(sql, cn)
        myConnection.CommandTimeout = 30
        Dim ocmd As OleDbDataAdapter = New OleDbDataAdapter
        ocmd.SelectCommand = myConnection
        ' The connection passed in is closed; OleDbDataAdapter.Fill opens a closed connection
        ' itself and closes it again after reading, so each query here runs in its own open-close
        ' cycle.
        ocmd.Fill(ds, "LessonCats")

        Dim dr As DataRow
        For Each dr In _
            ds.Tables("LessonCats").Select()
            ' Declared as Object, so the lowercase members in the With block are resolved late, at
            ' run time, against TreeNode.
            Dim catNode As Object = New TreeNode

            With catNode
                .imageindex = 2
                .selectedimageindex = 2
                .text = dr("CategoryTitle")
                ' The category ID becomes the tag, which later handlers convert back with CInt for
                ' inserts, updates and deletes.
                .tag = (dr("ID").ToString)
            End With
            ' Each folder's full subtree is loaded by the recursive call before its next sibling
            ' is read; the ORDER BY clauses sort folders by CategoryTitle and lessons by Name.
            catParentNode.Nodes.Add(catNode)

            ' RECURSION FOR ALL SUB-CATEGORIES
            AddSubCategories(catNode, dr("ID"), cn)

        Next

        ' MAKE SURE WE ADD ALL THE LESSONS FOR THIS PARENT ID
        Dim myStatement As String = "SELECT * FROM CV_Lessons WHERE CategoryID=" & parentID & " ORDER BY Name;"
        ' Lessons are queried only after the folder loop, so within each parent every folder
        ' appears above every lesson.
        Dim ds2 As DataSet = New DataSet()
        Dim myConnection2 As OleDbCommand
        myConnection2 = New OleDbCommand(myStatement, cn)
        myConnection2.CommandTimeout = 30
        Dim ocmd2 As OleDbDataAdapter = New OleDbDataAdapter
        ocmd2.SelectCommand = myConnection2
        ocmd2.Fill(ds2, "Lessons")

        Dim dr2 As DataRow
        For Each dr2 In ds2.Tables("Lessons").Select()
            Dim catNode2 As Object = New TreeNode

            With catNode2
                .imageindex = 1
                .selectedimageindex = 1
                .text = dr2("Name")
                ' Lesson tags hold LessonID from another table than folder IDs, so one number can
                ' sit on both a folder and a lesson; FindNode's isLesson flag tells them apart.
                .tag = (dr2("LessonID").ToString)

            End With
            catParentNode.Nodes.Add(catNode2)
        Next

    End Sub

    Private Sub AddLessonButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addLessonButton.Click
        Me.AddLesson()
    End Sub

    ''' <summary>
    ''' Creates a lesson in the selected folder or root through the LessonDetails dialog, then
    ''' rebuilds the tree and selects the lesson that was added.
    ''' </summary>
    Private Sub AddLesson()
        ' When no node is selected, nothing at all happens beyond the focus change.
        Me.lessonsTreeView.Focus()

        Dim node As TreeNode = Me.lessonsTreeView.SelectedNode

        If Not node Is Nothing Then
            ' Images 0, 2 and 3 are the root and the two folder states, so a selected lesson is
            ' the only selection refused here.
            If node.ImageIndex = 0 Or node.ImageIndex = 2 Or node.ImageIndex = 3 Then
                '' ADD LESSON TO A FOLDER...
                Dim newLesson As New LessonDetails((CInt(Me.lessonsTreeView.SelectedNode.Tag.ToString())))
                ' The dialog gets the folder ID as an Integer (0 for the root), whereas EditLesson
                ' passes a lesson tag as a String. The folder tag is copied out here because
                ' DisplayLessons replaces the node it came from.
                Dim folderTag As String = node.Tag.ToString()
                ' Tags of the lessons already in the folder, compared after the rebuild to spot
                ' the new one; child folders are not collected.
                Dim oldLessonTags As New List(Of String)
                For Each child As TreeNode In node.Nodes
                    If child.ImageIndex = 1 Then oldLessonTags.Add(child.Tag.ToString())
                Next

                ' THIS FORM WILL HANDLE THE DATABASE
                newLesson.ShowDialog()
                ' The tree is rebuilt whether or not the dialog saved anything.
                DisplayLessons()

                If newLesson.LessonDetailsChanged = True Then
                    ' After the rebuild this picks the lesson in the chosen folder whose tag was
                    ' not there before the dialog.
                    Dim folderNode As TreeNode = FindNode(Me.lessonsTreeView.Nodes, folderTag, False)
                    ' FindNode was called with isLesson False, so it matched the folder or root
                    ' rather than a lesson that shares the number. If the folder is no longer
                    ' found, the selection stays as DisplayLessons left it.
                    If Not folderNode Is Nothing Then
                        For Each child As TreeNode In folderNode.Nodes
                            ' Each new lesson becomes the selection in turn, so when more than one
                            ' tag is new the last one in Name order stays selected.
                            If child.ImageIndex = 1 AndAlso Not oldLessonTags.Contains(child.Tag.ToString()) Then
                                Me.lessonsTreeView.SelectedNode = child
                            End If
                        Next
                    End If
                End If
            Else
                MsgBox("Please select a folder to add the new lesson to.", MsgBoxStyle.Exclamation, Me.Text)
            End If

            Me.lessonsTreeView.Focus()
        End If


    End Sub

    Private Sub addFolderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addFolderButton.Click
        Me.addFolder()
    End Sub

    ''' <summary>
    ''' Adds a blank folder under the selected root or folder, inserts its row, reads the new ID
    ''' back into the node's tag and opens the label editor so the user types the name, which
    ''' AfterLabelEdit then saves.
    ''' </summary>
    Private Sub addFolder()
        Me.lessonsTreeView.Focus()

        Dim chosenNode As TreeNode = Me.lessonsTreeView.SelectedNode
        ' Held as Object, so the With members and the later Remove, isEditing and BeginEdit calls
        ' are bound late.
        Dim newFolder As Object

        If Not chosenNode Is Nothing Then
            If chosenNode.ImageIndex = 0 Or chosenNode.ImageIndex = 2 Or chosenNode.ImageIndex = 3 Then
                newFolder = New TreeNode()

                With newFolder
                    .imageindex = 2
                    .selectedimageindex = 2
                    .text = ""
                    .tag = ""
                End With
                ' The node enters the tree before the database insert; if the insert fails it is
                ' removed again.
                chosenNode.Nodes.Add(newFolder)
                ' From here on SelectedNode is the new node and its Parent is the folder the user
                ' chose; that parent's tag supplies the ParentID for every query below.
                Me.lessonsTreeView.SelectedNode = newFolder
                Me.lessonsTreeView.SelectedNode.Expand()

                ' Writes the parent ID to the console output only.
                Console.WriteLine("PARENT NODE TAG: " & Me.lessonsTreeView.SelectedNode.Parent.Tag.ToString())
                ''NOW PLACE A NEW CATEGORY INTO DB WITH ALL THE RIGHT ROW COUNTS
                '' THE "Tag" property of our node contains the ID for that folder
                ''THIS IS THE PARENT ID YOU NEED, TO CREATE A NEW CATEGORY
                'DATABASE SAVE
                Dim db As Database = New Database()
                Dim cn As OleDbConnection = db.GetConnection()

                ' This is the fallback statement. If the permission lookup throws, the Catch closes
                ' the connection and leaves it in place, and PermissionValue is not written.
                Dim sql As String = "INSERT INTO CV_LessonCategories (ParentID, CategoryTitle) VALUES (?, '');"

                ' NEW CODE FOR PERMISSIONS
                Dim intPermission As Integer
                ' The new folder inherits PermissionValue: from the parent folder's own value, or,
                ' under the root, from the bitwise Or of every top-level folder's and every root
                ' lesson's value.
                Try

                    ' Example under the root: top-level folders with values 1 and 4 and a root
                    ' lesson with 2 give 1 Or 4 Or 2 = 7.
                    If Me.lessonsTreeView.SelectedNode.Parent.Tag.ToString = "0" Then

                        Dim cmd As New OleDbCommand("SELECT * FROM CV_LessonCategories WHERE ParentID=0", cn)
                        cn.Open()

                        Dim dr As OleDbDataReader

                        dr = cmd.ExecuteReader()
                        If dr.HasRows Then
                            Do While dr.Read()
                                ' Or-ing into the running total keeps any bit set in any row, so
                                ' row order does not matter; a null PermissionValue makes CInt
                                ' throw and sends control to the Catch.
                                intPermission = CInt(dr.Item("PermissionValue")) Or intPermission
                            Loop
                        End If
                        dr.Close()

                        Dim cmd2 As New OleDbCommand("SELECT * FROM CV_Lessons WHERE CategoryID=0", cn)

                        dr = cmd2.ExecuteReader()

                        If dr.HasRows Then
                            Do While dr.Read()
                                intPermission = CInt(dr.Item("PermissionValue")) Or intPermission
                            Loop
                        End If
                        dr.Close()

                        cn.Close()

                    Else
                        ' For a subfolder only the parent's single value is read; ExecuteScalar
                        ' returns Nothing when no row matches and DBNull when the column is empty.
                        Dim cmd As New OleDbCommand("SELECT PermissionValue FROM CV_LessonCategories WHERE ID=?", cn)
                        cmd.Parameters.AddWithValue("?", CInt(Me.lessonsTreeView.SelectedNode.Parent.Tag.ToString()))

                        cn.Open()
                        Dim o As Object = cmd.ExecuteScalar()
                        ' Any result that is not a boxed Integer, Nothing and DBNull included,
                        ' leaves the permission at 0.
                        If TypeOf o Is Integer Then
                            intPermission = CInt(o)
                        Else
                            intPermission = 0
                        End If
                        cn.Close()
                    End If

                    'UPDATE THE SQL WTH NEW PERMISSION
                    sql = "INSERT INTO CV_LessonCategories (ParentID, CategoryTitle,PermissionValue) VALUES (?, ''," & intPermission & ");"

                Catch ex As Exception
                    cn.Close()
                End Try

                Dim myStatement As OleDbCommand
                ' The permission is built into the SQL text as a number, while ParentID fills the
                ' single ? placeholder in both forms of the statement.
                myStatement = New OleDbCommand(sql, cn)
                myStatement.Parameters.AddWithValue("?", CInt(Me.lessonsTreeView.SelectedNode.Parent.Tag.ToString()))
                myStatement.Connection.Open()

                Try
                    myStatement.ExecuteNonQuery()
                Catch ex As Exception
                    Console.WriteLine(ex.Message & ex.StackTrace)
                    myStatement.Connection.Close()
                    cn.Dispose()
                    ' Removing the placeholder node keeps the tree in step with the table when the
                    ' insert fails.
                    newFolder.Remove()
                    MsgBox("ElvaRia was not able to create the new folder.", MsgBoxStyle.Exclamation, Me.Text)
                    Exit Sub
                End Try

                myStatement.Connection.Close()

                ' SO WHAT WAS THE ID? GET IT AND SAVE IT TO THE TAG OF THIS NEW NODE
                ' RETURN ORDERED LISTING SO THAT LAST ONE WHICH WAS ADDED WILL HAVE THE ID I WANT

                sql = "SELECT * FROM CV_LessonCategories WHERE ParentID = ? AND CategoryTitle = '' ORDER BY ID;"
                Dim myConnection2 As OleDbCommand
                myConnection2 = New OleDbCommand(sql, cn)
                ' The query matches the same ParentID and the empty title the insert just used.
                myConnection2.Parameters.AddWithValue("?", CInt(Me.lessonsTreeView.SelectedNode.parent.tag.tostring()))
                myConnection2.CommandTimeout = 30
                Dim ocmd As OleDbDataAdapter = New OleDbDataAdapter
                ocmd.SelectCommand = myConnection2
                Dim ds As DataSet = New DataSet()
                ' Fill opens and closes the closed connection itself for this read.
                ocmd.Fill(ds, "Categories")
                Dim dt As DataTable = _
                    ds.Tables("Categories")
                Dim r As DataRow

                For Each r In dt.Rows
                    ''RIGHT, SO THE RECORD IN THIS TABLE WITH THE HIGHER ID IS THE MOST RECENTLY CREATED
                    Me.lessonsTreeView.SelectedNode.Tag = r("ID").ToString
                Next
                ' The label edit lets the user name the folder at once;
                ' lessonsTreeView_AfterLabelEdit then updates the row by the tag set just above.
                If Not newFolder.isEditing Then
                    newFolder.BeginEdit()
                End If

                dt.Dispose()
                ds.Dispose()
                ' myConnection2.Connection refers to cn itself.
                myConnection2.Connection.Dispose()
                myConnection2.Dispose()
                cn.Close()
                cn.Dispose()

            Else
                MsgBox("Please select a folder to add the new lesson folder to.", MsgBoxStyle.Exclamation, Me.Text)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Any exception from EditLesson is shown as a message rather than leaving the click event; the
    ''' double-click and the Edit menu item both reach EditLesson through this handler.
    ''' </summary>
    Private Sub EditLessonButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles editLessonButton.Click
        Try
            Me.EditLesson()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            Return
        End Try
    End Sub

    ''' <summary>
    ''' Opens LessonDetails for a selected lesson and reselects it after the rebuild, or starts an
    ''' in-place rename when a folder is selected.
    ''' </summary>
    Private Sub EditLesson()
        If Me.lessonsTreeView.SelectedNode Is Nothing Then
            MsgBox("Please select a lesson from the left to edit", MsgBoxStyle.Information, Me.Text)
            Me.lessonsTreeView.Focus()
            Exit Sub
        End If

        ' Cursor.Current reverts by itself once the application processes messages again, so no
        ' reset follows.
        System.Windows.Forms.Cursor.Current = Windows.Forms.Cursors.WaitCursor

        ' Nodes(0) is the root, which is neither a lesson nor a folder that can be renamed.
        If Me.lessonsTreeView.SelectedNode Is Me.lessonsTreeView.Nodes(0) Then
            MsgBox("Please select a lesson from the left to edit", MsgBoxStyle.Information, Me.Text)
        Else
            If Me.lessonsTreeView.SelectedNode.ImageIndex = 1 Then
                ' EDIT A LESSON
                Dim ourForm As New LessonDetails(Me.lessonsTreeView.SelectedNode.Tag.ToString())
                ' The reference is kept so its tag can still be read after DisplayLessons detaches
                ' the node.
                Dim selectedNode As TreeNode = Me.lessonsTreeView.SelectedNode

                ourForm.ShowDialog()
                DisplayLessons()

                If ourForm.LessonDetailsChanged = True Then
                    ' True limits the search to lesson nodes, so a folder with the same number is
                    ' skipped; if the lesson is gone, FindNode gives Nothing and the selection is
                    ' cleared.
                    Me.lessonsTreeView.SelectedNode = FindNode(Me.lessonsTreeView.Nodes, selectedNode.Tag.ToString(), True)
                End If

                Me.lessonsTreeView.Focus()
            Else
                ' EDIT THE LESSON FOLDER IN TREEVIEW
                Me.lessonsTreeView.SelectedNode.BeginEdit()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected lesson after confirmation, or the selected folder when it has no
    ''' children, and removes the node only after the database calls succeed.
    ''' </summary>
    Private Sub RemoveLesson()

        If Me.lessonsTreeView.SelectedNode Is Nothing Then
            MsgBox("Please select a lesson or folder from the left to remove", MsgBoxStyle.Information, Me.Text)
            Exit Sub
        End If

        If Me.lessonsTreeView.SelectedNode Is Me.lessonsTreeView.Nodes(0) Then
            MsgBox("Please select a lesson or folder from the left to remove", MsgBoxStyle.Information, Me.Text)
        Else
            If Me.lessonsTreeView.SelectedNode.ImageIndex = 1 Then
                ' A LESSON
                If MsgBox("Are you sure you want to remove the lesson: """ + Me.lessonsTreeView.SelectedNode.Text + """ ?", MsgBoxStyle.OkCancel, Me.Text) = MsgBoxResult.Ok Then
                    ' REMOVE THIS LESSON
                    Dim db As Database = New Database()
                    Dim cn As OleDbConnection = db.GetConnection()
                    Dim myStatement As OleDbCommand
                    ' Content rows are deleted before the lesson row itself; both commands share
                    ' one connection, opened and closed around each statement.
                    myStatement = New OleDbCommand("DELETE FROM CV_LessonContent WHERE LessonID = ?;", cn)
                    myStatement.Parameters.AddWithValue("?", CInt(Me.lessonsTreeView.SelectedNode.Tag))
                    Try
                        myStatement.Connection.Open()
                        myStatement.ExecuteNonQuery()
                        myStatement.Connection.Close()

                        Dim myStatement2 As OleDbCommand
                        myStatement2 = New OleDbCommand("DELETE FROM CV_Lessons WHERE LessonID = ?;", cn)
                        myStatement2.Parameters.AddWithValue("?", CInt(Me.lessonsTreeView.SelectedNode.Tag))
                        myStatement2.Connection.Open()
                        myStatement2.ExecuteNonQuery()
                        myStatement2.Connection.Close()
                    Catch ex As Exception
                        ' When the content delete succeeded but the lesson delete fails, the
                        ' content rows are already gone as this message appears, and the node
                        ' stays in the tree.
                        cn.Close()
                        MsgBox("ElvaRia was not able to remove this lesson.", MsgBoxStyle.Exclamation, Me.Text)
                        Exit Sub
                    End Try
                    cn.Close()
                    Me.lessonsTreeView.SelectedNode.Remove()
                End If
            ElseIf Me.lessonsTreeView.SelectedNode.ImageIndex = 2 Or Me.lessonsTreeView.SelectedNode.ImageIndex = 3 Then
                ' A FOLDER
                If Me.lessonsTreeView.SelectedNode.GetNodeCount(True) = 0 Then

                    'REMOVE LESSON FOLDER
                    Dim db As Database = New Database()
                    ' GetNodeCount(True) counts every descendant, so only a folder with no
                    ' subfolders and no lessons reaches this delete, and no lesson rows need
                    ' handling.
                    Dim cn As OleDbConnection = db.GetConnection()
                    Dim myStatement As OleDbCommand
                    myStatement = New OleDbCommand("DELETE FROM CV_LessonCategories WHERE ID = ?;", cn)
                    myStatement.Parameters.AddWithValue("?", CInt(Me.lessonsTreeView.SelectedNode.Tag.ToString()))
                    Try
                        myStatement.Connection.Open()
                        myStatement.ExecuteNonQuery()
                        myStatement.Connection.Close()
                    Catch ex As Exception
                        cn.Close()
                        MsgBox("ElvaRia was not able to remove this folder.", MsgBoxStyle.Exclamation, Me.Text)
                        Exit Sub
                    End Try
                    cn.Close()
                    Me.lessonsTreeView.SelectedNode.Remove()

                Else
                    MsgBox("The target lesson folder must be empty", MsgBoxStyle.Exclamation, Me.Text)
                End If
            End If
        End If

        ' Focus returns to the tree except on the early exits above.
        Me.lessonsTreeView.Focus()

    End Sub

    Private Sub RemoveLessonButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles removeLessonButton.Click
        RemoveLesson()
    End Sub

    Private Sub CloseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles closeButton.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Swapping 2 and 3 keeps the folder icon in step with its state. Both count as a folder in the
    ''' kind checks, but a drag starts only from 2. Lessons have no children, so only folders
    ''' reach here.
    ''' </summary>
    Private Sub lessonsTreeView_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles lessonsTreeView.BeforeCollapse
        ' Make sure it's a folder (not the top level)
        If e.Node.ImageIndex <> 0 Then
            e.Node.ImageIndex = 2
            e.Node.SelectedImageIndex = 2
        End If
    End Sub

    ''' <summary>
    ''' A lesson never expands, so every node reaching the assignment is a folder; the root keeps
    ''' image 0 so kind checks still see it as the root.
    ''' </summary>
    Private Sub lessonsTreeView_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles lessonsTreeView.BeforeExpand
        ' Make sure it's a folder (not the top level)
        If e.Node.ImageIndex <> 0 Then
            e.Node.ImageIndex = 3
            e.Node.SelectedImageIndex = 3
        End If
    End Sub

    ''' <summary>
    ''' Only lessons open on double-click; a folder keeps the tree's own expand or collapse
    ''' behaviour. PerformClick routes through EditLessonButton_Click, so its exception handling
    ''' applies.
    ''' </summary>
    Private Sub LessonsTreeView_DblClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lessonsTreeView.DoubleClick
        If Not Me.lessonsTreeView.SelectedNode Is Nothing Then
            If Not Me.lessonsTreeView.SelectedNode Is Me.lessonsTreeView.Nodes(0) And Me.lessonsTreeView.SelectedNode.ImageIndex = 1 Then
                Me.editLessonButton.PerformClick()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Selecting on mouse up makes a right-click act on the node under the pointer before a menu
    ''' command reads SelectedNode; over empty space GetNodeAt returns Nothing and the selection is
    ''' cleared.
    ''' </summary>
    Private Sub LessonsTreeView_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lessonsTreeView.MouseUp
        Try
            ' select the node if node[@] is clicked
            Me.lessonsTreeView.SelectedNode = lessonsTreeView.GetNodeAt(e.X, e.Y)
        Catch ex As Exception
            ' doing nothing
        End Try
    End Sub

    ' create a menu that will popup on rightclick
    Private Sub CreateLessonContextMenu()
        'FIRST THE PARENT MENU
        Dim contextMenu As New ContextMenu

        'ADD LESSON
        Dim newLesson As New MenuItem()
        ' Each item is wired below to a button's click handler, so a command behaves the same from
        ' the menu as from its button.
        newLesson.Text = "&Add Lesson"
        contextMenu.MenuItems.Add(newLesson)

        'ADD FOLDER
        Dim newFolder As New MenuItem()
        newFolder.Text = "&Add Folder"
        contextMenu.MenuItems.Add(newFolder)

        'LINE
        contextMenu.MenuItems.Add(New MenuItem("-"))

        ' edit Item
        Dim edititem As New MenuItem()
        edititem.Text = "&Edit"
        contextMenu.MenuItems.Add(edititem)

        ' remove Item
        Dim removeitem As New MenuItem()
        removeitem.Text = "&Remove"
        contextMenu.MenuItems.Add(removeitem)

        'LINE
        contextMenu.MenuItems.Add(New MenuItem("-"))

        ' move Item
        Dim moveItem As New MenuItem()
        moveItem.Text = "&Move"
        contextMenu.MenuItems.Add(moveItem)

        ' CREATE EVENT HANDLERS
        AddHandler newLesson.Click, AddressOf AddLessonButton_Click
        AddHandler newFolder.Click, AddressOf addFolderButton_Click
        AddHandler edititem.Click, AddressOf EditLessonButton_Click
        AddHandler removeitem.Click, AddressOf RemoveLessonButton_Click
        AddHandler moveItem.Click, AddressOf moveButton_Click


        ' Assign menu to treeview - causes PopUp to be shown
        Me.lessonsTreeView.ContextMenu = contextMenu
    End Sub

    Private Sub moveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles moveButton.Click
        Me.MoveLesson()
    End Sub

    ''' <summary>
    ''' Passes the selected lesson or folder to the MoveLesson dialog with kind 1 for a lesson and 2
    ''' for a folder, then rebuilds the tree whatever the dialog did.
    ''' </summary>
    Private Sub MoveLesson()

        Dim selectedNode As TreeNode = Me.lessonsTreeView.SelectedNode

        If selectedNode Is Nothing Then
            MsgBox("Please select a lesson or folder and try again.", MsgBoxStyle.Information, Me.Text)
            Exit Sub
        End If

        ' The root, image 0, falls through to the final message, so it cannot be moved.
        If selectedNode.ImageIndex = 1 Then
            'Its a lesson
            Dim MoveLessonForm As New MoveLesson(CInt(selectedNode.Tag), Me.lessonsTreeView.SelectedNode.Text, 1)
            ' IF IT HAS CHANGED (MOVED) THE LESSON LIST
            MoveLessonForm.ShowDialog()
            DisplayLessons()
        ElseIf selectedNode.ImageIndex = 2 Or selectedNode.ImageIndex = 3 Then
            Dim MoveLessonForm As New MoveLesson(CInt(selectedNode.Tag), Me.lessonsTreeView.SelectedNode.Text, 2)
            ' Its a folder
            MoveLessonForm.ShowDialog()
            DisplayLessons()
        Else
            MsgBox("Please select a lesson or folder and try again.", MsgBoxStyle.Information, Me.Text)
        End If
    End Sub

    ''' <summary>
    ''' Cancelling keeps the root label fixed.
    ''' </summary>
    Private Sub lessonsTreeView_BeforeLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles lessonsTreeView.BeforeLabelEdit
        If e.Node Is Me.lessonsTreeView.Nodes(0) Then
            e.CancelEdit = True
        End If
    End Sub

    ''' <summary>
    ''' Saves a finished rename: folders update CategoryTitle and lessons update Name, keyed by the
    ''' selected node's tag.
    ''' </summary>
    Private Sub lessonsTreeView_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles lessonsTreeView.AfterLabelEdit
        ' UPDATE THE NAME ONCE RENAMED
        Dim myStatement As String
        Dim newName As String
        ' Images 2 and 3 are the two folder states; a folder made by addFolder arrives here with
        ' its freshly read ID in the tag.
        If e.Node.ImageIndex = 2 Or e.Node.ImageIndex = 3 Then

            Try
                'UPDATE DATABASE
                myStatement = "UPDATE CV_LessonCategories SET CategoryTitle=? WHERE ID=?;"

                ' e.Label is Nothing when the edit ends without a change, so the current node text
                ' is saved instead; for a new folder that is the empty title it was created with.
                If e.Label Is Nothing Then
                    If Me.lessonsTreeView.SelectedNode.Text.Length > 255 Then
                        Me.lessonsTreeView.SelectedNode.Text = Me.lessonsTreeView.SelectedNode.Text.Remove(255, Me.lessonsTreeView.SelectedNode.Text.Length - 255)
                        newName = Me.lessonsTreeView.SelectedNode.Text
                    Else
                        newName = Me.lessonsTreeView.SelectedNode.Text
                    End If
                Else
                    ' Reduce the length of the label if it's too long.
                    If e.Label.Length > 255 Then
                        ' Remove keeps the first 255 characters: a 300-character label loses its
                        ' last 45.
                        Dim s As String = e.Label.Remove(255, e.Label.Length - 255)
                        newName = s
                    Else
                        newName = e.Label
                    End If
                End If


                Dim db As Database = New Database()
                Dim cn As OleDbConnection = db.GetConnection()

                Dim myStatement2 As OleDbCommand
                myStatement2 = New OleDbCommand(myStatement, cn)
                myStatement2.Parameters.AddWithValue("?", newName)
                ' The parameters are positional: the name fills the first ? and the ID the second,
                ' matching the order in the UPDATE.
                myStatement2.Parameters.AddWithValue("?", CInt(Me.lessonsTreeView.SelectedNode.Tag))
                myStatement2.Connection.Open()
                myStatement2.ExecuteNonQuery()
                myStatement2.Connection.Close()
                cn.Close()
                cn.Dispose()

            Catch ex As Exception
                ' A failure in the folder branch ends the handler without a message, and the node
                ' keeps the label as typed.
                Return
            End Try


        ElseIf e.Node.ImageIndex = 1 Then

            myStatement = "UPDATE CV_Lessons SET Name=? WHERE LessonID=?;"

            ' SINCE THIS IS FROM THE ITEMS NAME FIELD....SHOULD NOT ALLOW A CHARACTER OR TWO LONGER THAT IT'S LIMIT
            If e.Label Is Nothing Then
                If Me.lessonsTreeView.SelectedNode.Text.Length > 255 Then
                    Me.lessonsTreeView.SelectedNode.Text = Me.lessonsTreeView.SelectedNode.Text.Remove(255, Me.lessonsTreeView.SelectedNode.Text.Length - 255)
                    newName = Me.lessonsTreeView.SelectedNode.Text
                Else
                    newName = Me.lessonsTreeView.SelectedNode.Text
                End If
            Else
                ' Lesson names are cut at the same 255-character limit as folder titles.
                If e.Label.Length > 255 Then
                    Dim s As String = e.Label.Remove(255, e.Label.Length - 255)
                    newName = s
                Else
                    newName = e.Label
                End If
            End If

            'COMMIT TO DB
            Dim db As Database = New Database()
            Dim cn As OleDbConnection = db.GetConnection()

            Dim myStatement2 As OleDbCommand
            myStatement2 = New OleDbCommand(myStatement, cn)
            myStatement2.Parameters.AddWithValue("?", newName)
            myStatement2.Parameters.AddWithValue("?", CInt(Me.lessonsTreeView.SelectedNode.Tag))
            myStatement2.Connection.Open()
            myStatement2.ExecuteNonQuery()
            myStatement2.Connection.Close()
            cn.Close()
            cn.Dispose()
        End If

    End Sub


    ''' <summary>
    ''' Fills the three info labels when a lesson is selected and clears them for the root or a
    ''' folder.
    ''' </summary>
    Private Sub lessonsTreeView_AfterSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles lessonsTreeView.AfterSelect
        'SHOW SOME INFO
        If Not Me.lessonsTreeView.SelectedNode Is Nothing Then

            Try
                If Me.lessonsTreeView.SelectedNode.ImageIndex = 1 Then

                    'SHOW FO DATES
                    Dim db As Database = New Database()
                    Dim cn As OleDbConnection = db.GetConnection()
                    'check db
                    Dim myStatement As String = "SELECT * FROM CV_Lessons WHERE LessonID=?;"

                    Dim ds As DataSet = New DataSet()
                    Dim myConnection As OleDbCommand
                    myConnection = New OleDbCommand(myStatement, cn)
                    ' The lesson tag goes in as an Integer parameter; when no row matches, the
                    ' loop does nothing and the labels keep their previous values.
                    myConnection.Parameters.AddWithValue("?", CInt(Me.lessonsTreeView.SelectedNode.Tag))
                    myConnection.CommandTimeout = 30
                    Dim ocmd As OleDbDataAdapter = New OleDbDataAdapter
                    ocmd.SelectCommand = myConnection
                    ocmd.Fill(ds, "LessonCats")

                    Dim culture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

                    Dim dr As DataRow
                    For Each dr In _
                        ds.Tables("LessonCats").Select()

                        Me.LabelLessonTitle.Text = dr("Name")
                        Me.LabelLessonOwner.Text = dr("Owner").ToString()
                        ' DateCreated is parsed as day/month/year text, one or two digits for day
                        ' and month, with the invariant culture, and shown in the current
                        ' culture's long date form; text in any other form throws and the Catch
                        ' leaves the date label unchanged.
                        Me.LabelDateCreated.Text = Date.ParseExact(dr("DateCreated").ToString(), "d/M/yyyy", culture).ToLongDateString()


                    Next

                    cn.Close()

                Else

                    'EMPTY!!!
                    Me.LabelLessonTitle.Text = ""
                    Me.LabelLessonOwner.Text = ""
                    Me.LabelDateCreated.Text = ""

                End If

            Catch ex As Exception
                'catch error for a parent node
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Selecting the node under the pointer during a drag highlights the drop target; the event
    ''' gives screen coordinates, so PointToClient converts them first.
    ''' </summary>
    Private Sub lessonsTreeView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lessonsTreeView.DragOver
        Try
            ' Set drop effect while dragging over a node
            Dim pt As System.Drawing.Point = Me.lessonsTreeView.PointToClient(New System.Drawing.Point(e.X, e.Y))
            ' Select the node directly below the mouse pointer (target)
            Me.lessonsTreeView.SelectedNode = Me.lessonsTreeView.GetNodeAt(pt)
        Catch ex As Exception
            'Do nothing
        End Try

    End Sub

    Private Sub lessonsTreeView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lessonsTreeView.DragEnter
        Try
            ' Accepting whatever the source allows gives Move for drags started by ItemDrag, the
            ' only effect it offers.
            e.Effect = e.AllowedEffect
        Catch ex As Exception
            ' Do Nothing
        End Try
    End Sub

    Private Sub lessonsTreeView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lessonsTreeView.DragDrop
        ' Finds the drop target, checks the kinds of dragged and target nodes, writes the new
        ' parent to the database and, only when that succeeds, moves the node in the tree.
        Dim pt As System.Drawing.Point = Me.lessonsTreeView.PointToClient(New System.Drawing.Point(e.X, e.Y))
        ' Select the node directly below the mouse pointer (target)
        Dim destinationNode As TreeNode = Me.lessonsTreeView.GetNodeAt(pt)
        ' A drop on empty space leaves destinationNode as Nothing; the ContainsNode call then
        ' throws on its Parent and the outer Catch ends the handler without any change.
        Try
            ' Make sure it's not a CVCD being dropped
            If Not e.Data.GetDataPresent(DataFormats.FileDrop) Then
                ' Get the dragged node
                Dim draggedNode As TreeNode = CType(e.Data.GetData(GetType(TreeNode)), TreeNode)
                '' Exit if dragged node has been dropped on itself
                If Not draggedNode.Equals(destinationNode) Then
                    'Move it
                    If Not ContainsNode(draggedNode, destinationNode) Then
                        ' e.Effect is Move here because DragEnter copied the allowed effect and
                        ' ItemDrag allows only Move.
                        If e.Effect = DragDropEffects.Move Then
                            ' moved stays False unless one of the update cases below succeeds, so
                            ' refused pairs, such as anything dropped onto a lesson, and failed
                            ' updates leave the tree unchanged.
                            Dim moved As Boolean = False

                            ' A dragged root is refused outright.
                            If draggedNode.ImageIndex = 0 Then
                                Return
                            End If

                            ' A destination folder shows index 2 when collapsed and 3 when
                            ' expanded; both take a dropped lesson or folder.
                            If (draggedNode.ImageIndex = 1) And (destinationNode.ImageIndex = 1) Then
                                ' Can't move a lesson onto another lesson
                                moved = False
                            ElseIf (draggedNode.ImageIndex = 2) And (destinationNode.ImageIndex = 1) Then
                                ' Can't move a category onto a lesson
                                moved = False
                            ElseIf (draggedNode.ImageIndex = 1) And (destinationNode.ImageIndex = 2 Or destinationNode.ImageIndex = 3) Then
                                ' Move a lesson into a category
                                Dim sqlStatement As String = "UPDATE CV_Lessons SET CategoryID = ? WHERE LessonID = ?;"
                                Dim db As Database = New Database()
                                Dim cn As OleDbConnection = db.GetConnection()
                                Dim myStatement As OleDbCommand
                                myStatement = New OleDbCommand(sqlStatement, cn)
                                ' Positional parameters: the destination folder ID fills
                                ' CategoryID and the dragged lesson ID fills the WHERE clause.
                                myStatement.Parameters.AddWithValue("?", CInt(destinationNode.Tag.ToString()))
                                myStatement.Parameters.AddWithValue("?", CInt(draggedNode.Tag.ToString()))
                                myStatement.Connection.Open()
                                Try
                                    myStatement.ExecuteNonQuery()
                                    moved = True
                                Catch ex As Exception
                                    MsgBox("ElvaRia was not able to move this lesson.", MsgBoxStyle.Exclamation, Me.Text)
                                    moved = False
                                End Try
                                myStatement.Connection.Close()
                                cn.Close()
                                cn.Dispose()

                            ElseIf (draggedNode.ImageIndex = 1) And (destinationNode.ImageIndex = 0) Then
                                ' Move a lesson to the root
                                Dim sqlStatement As String = "UPDATE CV_Lessons SET CategoryID = '0' WHERE LessonID = ?;"
                                ' Root moves write the literal '0' into the SQL, the same parent
                                ' value the root node's tag carries.
                                Dim db As Database = New Database()
                                Dim cn As OleDbConnection = db.GetConnection()
                                Dim myStatement As OleDbCommand
                                myStatement = New OleDbCommand(sqlStatement, cn)
                                myStatement.Parameters.AddWithValue("?", CInt(draggedNode.Tag.ToString()))
                                myStatement.Connection.Open()
                                Try
                                    myStatement.ExecuteNonQuery()
                                    moved = True
                                Catch ex As Exception
                                    MsgBox("ElvaRia was not able to move this lesson.", MsgBoxStyle.Exclamation, Me.Text)
                                    moved = False
                                End Try
                                myStatement.Connection.Close()
                                cn.Close()
                                cn.Dispose()

                            ElseIf (draggedNode.ImageIndex = 2) And (destinationNode.ImageIndex = 0) Then
                                ' Move a category to the root
                                Dim sqlStatement As String = "UPDATE CV_LessonCategories SET ParentID = '0' WHERE ID = ?;"
                                Dim db As Database = New Database()
                                Dim cn As OleDbConnection = db.GetConnection()
                                Dim myStatement As OleDbCommand
                                myStatement = New OleDbCommand(sqlStatement, cn)
                                myStatement.Parameters.AddWithValue("?", CInt(draggedNode.Tag.ToString()))
                                myStatement.Connection.Open()
                                Try
                                    myStatement.ExecuteNonQuery()
                                    moved = True
                                Catch ex As Exception
                                    MsgBox("ElvaRia was not able to move this folder to the selected folder.", MsgBoxStyle.Exclamation, Me.Text)
                                    moved = False
                                End Try
                                myStatement.Connection.Close()
                                cn.Close()
                                cn.Dispose()

                            ElseIf (draggedNode.ImageIndex = 2) And (destinationNode.ImageIndex = 2 Or destinationNode.ImageIndex = 3) Then
                                ' Move a category into a category
                                Dim sqlStatement As String = "UPDATE CV_LessonCategories SET ParentID = ? WHERE ID = ?;"
                                ' ContainsNode has already refused targets inside the dragged
                                ' folder's own subtree, which would otherwise give the folder one
                                ' of its descendants as parent.
                                Dim db As Database = New Database()
                                Dim cn As OleDbConnection = db.GetConnection()
                                Dim myStatement As OleDbCommand
                                myStatement = New OleDbCommand(sqlStatement, cn)
                                myStatement.Parameters.AddWithValue("?", CInt(destinationNode.Tag.ToString()))
                                myStatement.Parameters.AddWithValue("?", CInt(draggedNode.Tag.ToString()))
                                myStatement.Connection.Open()
                                Try
                                    myStatement.ExecuteNonQuery()
                                    moved = True
                                Catch ex As Exception
                                    MsgBox("ElvaRia was not able to move this folder to the selected folder.", MsgBoxStyle.Exclamation, Me.Text)
                                    moved = False
                                End Try
                                myStatement.Connection.Close()
                                cn.Close()
                                cn.Dispose()

                            End If

                            If moved = True Then
                                ' The node keeps its subtree when moved, so a dragged folder
                                ' carries its loaded children to the new parent without a reload.
                                draggedNode.Remove()
                                destinationNode.Nodes.Add(draggedNode)
                            End If

                            ' Expand the node at the location 
                            ' to show the dropped node.
                        End If
                    End If
                End If
                ' The target expands after any drop that is not a file drop, including a drop onto
                ' itself or a refused pair.
                destinationNode.Expand()
            End If
        Catch ex As Exception
            ' doing nothing
        End Try
    End Sub

    ''' <summary>
    ''' Walks up from node2 through its ancestors and gives True when node1 is one of them; node2
    ''' equal to node1 is left to the caller's Equals check. Example: dragging folder A onto C,
    ''' whose parent is B and B's parent is A, gives True at the second step, while reaching a node
    ''' with no parent gives False.
    ''' </summary>
    Private Function ContainsNode(ByVal node1 As TreeNode, ByVal node2 As TreeNode) As Boolean
        ' Check whether the destination node is a child/grandchild/etc of the node
        ' being dragged
        If (node2.Parent Is Nothing) Then
            Return False
        End If

        If (node2.Parent.Equals(node1)) Then
            Return True
        End If

        Return ContainsNode(node1, node2.Parent)
    End Function

    ''' <summary>
    ''' Depth-first search in tree order that returns the first node whose tag matches and whose
    ''' lesson state equals isLesson, or Nothing. Comparing (ImageIndex = 1) with isLesson makes
    ''' False match the root and both folder images.
    ''' </summary>
    Private Function FindNode(ByVal nodes As TreeNodeCollection, ByVal tag As String, ByVal isLesson As Boolean) As TreeNode
        For Each n As TreeNode In nodes
            If n.Tag.ToString() = tag AndAlso (n.ImageIndex = 1) = isLesson Then Return n
            Dim found As TreeNode = FindNode(n.Nodes, tag, isLesson)
            If Not found Is Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Only lessons (1) and collapsed folders (2) can be dragged, and the node itself is the drag
    ''' data that DragDrop reads back with GetData(GetType(TreeNode)).
    ''' </summary>
    Private Sub lessonsTreeView_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles lessonsTreeView.ItemDrag
        ' Set the drag node and initiate DragDropEffects.Move
        Try
            If e.Item.imageindex = 1 Or e.Item.imageindex = 2 Then
                Me.DoDragDrop(e.Item, DragDropEffects.Move)
            End If
        Catch ex As Exception
            ' Do Nothing
        End Try

    End Sub

    ''' <summary>
    ''' RemoveLesson asks for confirmation only for lessons, so an empty folder selected here is
    ''' deleted without a prompt.
    ''' </summary>
    Private Sub lessonsTreeView_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lessonsTreeView.KeyUp
        If (e.KeyCode = Keys.Delete) Then
            If Not Me.lessonsTreeView.SelectedNode Is Nothing Then
                RemoveLesson()
            End If
        End If
    End Sub
End Class
