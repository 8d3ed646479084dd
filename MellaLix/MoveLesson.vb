' Dialog that lets the user pick a target folder for a lesson or a folder, then writes the new
' location to the database. The constructor stores the item's ID, title and type code. On load the
' form builds a folder tree under a root node tagged 0, calling AddSubFolder recursively with one
' query per folder. OK runs saveMove, which reads the selected node's Tag as the destination ID
' and updates CV_Lessons for type 1 or CV_LessonCategories for type 2.
Imports System
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports System.Data.OleDb
Public Class MoveLesson
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Holds the ID of the item being moved; when typeID is 2 this is a category ID, not a lesson
    ''' ID.
    ''' </summary>
    Dim lessonID As Integer
    Dim lessonTitle As String
    ''' <summary>
    ''' 1 means a lesson is being moved and 2 a folder; loading, tree building and saving all branch
    ''' on it.
    ''' </summary>
    Dim typeID As Integer

    Public Sub New(ByVal lessonID As Integer, ByVal lessonTitle As String, ByVal typeID As Integer)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Me.lessonID = lessonID
        Me.lessonTitle = lessonTitle
        Me.typeID = typeID
    End Sub

    Private Sub MoveLesson_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only the label text and which icon is shown differ between the two types.
        If typeID = 1 Then
            descriptionLabel.Text = "Select a target folder to move the following lesson to."
            objectName.Text = lessonTitle
            objectIcon2.Location = New Point(43, 40)
            objectIcon2.Visible = True
        Else
            descriptionLabel.Text = "Select a target folder to move the following folder to."
            objectName.Text = lessonTitle
            objectIcon.Location = New Point(43, 40)
            objectIcon.Visible = True
        End If
        Dim objdb As New Database
        Dim cn As OleDbConnection = objdb.GetConnection()
        ' Suppresses redrawing while the recursive fill adds every node; EndUpdate below must run
        ' to show the tree.
        lessonTreeView.BeginUpdate()

        Dim parentFolder = New System.Windows.Forms.TreeNode
        With parentFolder
            .imageindex = 0
            .selectedimageindex = 0
            .text = "ElvaRia Lessons"
            ' Tag 0 matches the ParentID of top-level categories, so the call below loads them,
            ' and choosing the root stores 0 as the new parent.
            .Tag = 0
        End With
        lessonTreeView.Nodes.Add(parentFolder)
        AddSubFolder(parentFolder, 0, cn)
        lessonTreeView.Nodes(0).Expand()
        lessonTreeView.EndUpdate()
        cn.Close()
    End Sub
    ''' <summary>
    ''' Works depth-first: each call queries the children of parentID, sorted by title, adds them
    ''' under catParentNode and recurses into each, reusing the same connection throughout.
    ''' </summary>
    Public Sub AddSubFolder(ByVal catParentNode, ByVal parentID, ByVal cn)
        Dim strSelect As String
        strSelect = "SELECT * FROM CV_LessonCategories WHERE ParentID=? ORDER BY CategoryTitle;"
        Dim objCommand As OleDbCommand
        objCommand = New OleDbCommand(strSelect, cn)
        objCommand.Parameters.AddWithValue("@ParentID", parentID)
        objCommand.CommandTimeout = 30
        Dim adapter As New OleDbDataAdapter
        adapter.SelectCommand = objCommand
        Dim ds As New DataSet
        ' Fill opens the connection itself if it is closed and returns it to that state
        ' afterwards.
        adapter.Fill(ds, "SubCategories")
        Dim myTable As DataTable = ds.Tables("SubCategories")
        Dim row As DataRow
        For Each row In myTable.Rows
            ' When a folder is being moved, its own row is skipped, and since recursion only
            ' follows added nodes its whole subtree is hidden too; moving folder 7 hides 7 and
            ' every folder below it, so it cannot become its own descendant.
            If Not (typeID = 2 And row("ID") = lessonID.ToString) Then
                Dim childNode = New System.Windows.Forms.TreeNode
                With childNode
                    .imageindex = 2
                    .selectedimageindex = 2
                    .text = row("CategoryTitle")
                    .tag = row("ID")
                End With
                catParentNode.Nodes.Add(childNode)
                AddSubFolder(childNode, row("ID"), cn)
            End If
        Next row
    End Sub

    Private Sub saveMove()
        ' Choosing the folder being moved closes the dialog without writing anything.
        If (lessonTreeView.SelectedNode.Tag = lessonID) And (typeID = 2) Then
            Me.Close()
            Exit Sub
        End If
        ' Image indexes 2 and 3 mark closed and open folders and 0 the root; the selected node's
        ' Tag becomes the new category or parent ID.
        If (lessonTreeView.SelectedNode.ImageIndex = 2) Or (lessonTreeView.SelectedNode.ImageIndex = 3) Or (lessonTreeView.SelectedNode.ImageIndex = 0) Then
            If typeID = 1 Then
                Dim strSQL As String

                strSQL = "UPDATE CV_Lessons SET CategoryID = ? WHERE LessonID = ?;"
                Dim objdb As New Database
                Dim objCN As OleDbConnection = objdb.GetConnection()
                Dim objCommand As OleDbCommand
                objCommand = New OleDbCommand(strSQL, objCN)
                objCommand.Parameters.AddWithValue("@CategoryID", lessonTreeView.SelectedNode.Tag)
                objCommand.Parameters.AddWithValue("@LessonID", lessonID)
                ' Opened explicitly here because ExecuteNonQuery, unlike Fill, needs an open
                ' connection.
                objCommand.Connection.Open()
                objCommand.ExecuteNonQuery()
                objCommand.Connection.Close()
                objCN.Close()
                objCN.Dispose()
                Me.Close()
            Else
                If typeID = 2 Then
                    Dim strSQL As String

                    strSQL = "UPDATE CV_LessonCategories SET ParentID = ? WHERE ID = ?;"
                    Dim objdb As New Database
                    Dim objCN As OleDbConnection = objdb.GetConnection()
                    Dim objCommand As OleDbCommand
                    objCommand = New OleDbCommand(strSQL, objCN)
                    objCommand.Parameters.AddWithValue("@ParentID", lessonTreeView.SelectedNode.Tag)
                    objCommand.Parameters.AddWithValue("@ID", lessonID)
                    objCommand.Connection.Open()
                    objCommand.ExecuteNonQuery()
                    objCommand.Connection.Close()
                    objCN.Close()
                    objCN.Dispose()
                    Me.Close()
                End If
            End If
        Else
            ' Writes ParentID 0, the root node's tag, so the folder becomes top-level.
            If (lessonTreeView.SelectedNode.ImageIndex = 0 And typeID = 2) Then
                Dim strSQL As String

                strSQL = "UPDATE CV_LessonCategories SET ParentID = 0 WHERE ID = ?;"
                Dim objdb As New Database
                Dim objCN As OleDbConnection = objdb.GetConnection()
                Dim objCommand As OleDbCommand
                objCommand = New OleDbCommand(strSQL, objCN)
                objCommand.Parameters.AddWithValue("@ID", lessonID)
                objCommand.Connection.Open()
                objCommand.ExecuteNonQuery()
                objCommand.Connection.Close()
                objCN.Close()
                objCN.Dispose()
                Me.Close()
            Else
                ' Reached when the selected node carries any other image index.
                MsgBox("Please select a folder to move the selected folder into", MsgBoxStyle.Information, "ElvaRia Publisher")
            End If
        End If
    End Sub
    Private Sub okButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles okButton.Click
        saveMove()
    End Sub

    Private Sub cancelButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cancelButton.Click
        Me.Close()
    End Sub

    Private Sub lessonTreeView_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles lessonTreeView.BeforeCollapse
        ' The root keeps icon 0; other nodes switch between 2 and 3 so saveMove still recognises
        ' them as folders whether they are open or closed.
        If Not e.Node.ImageIndex = 0 Then
            e.Node.ImageIndex = 2
            e.Node.SelectedImageIndex = 2
        End If
    End Sub

    Private Sub lessonTreeView_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles lessonTreeView.BeforeExpand
        If Not e.Node.ImageIndex = 0 Then
            e.Node.ImageIndex = 3
            e.Node.SelectedImageIndex = 3
        End If
    End Sub

End Class
