' Lets the user pick a library folder and returns its ID in folderID. On load, BuildTree2 fills
' folderTreeView under a fixed "My Library" root whose Tag is 0, recursing through category rows
' from a library data source found through this form's own service container. Image indexes double
' as node kinds: 2 marks the root, and 1 or 3 marks a closed or open folder. The expand and
' collapse handlers switch between 1 and 3, and OK accepts only those two. BuildTree and
' AddSubFolder build the same tree shape from an OleDb query on CV_Categories.
Imports System.ComponentModel.Design
Imports ElvaRia.Data.Local
Imports ElvaRia.Upload.Components
Imports FenviNor

Partial Public Class SelectFolder
    Implements IServiceProvider

    Public Function GetService(ByVal serviceType As Type) As Object Implements IServiceProvider.GetService
        ' The null-conditional returns Nothing for any lookup made before the constructor creates
        ' the container, such as one made during InitializeComponent.
        Return services?.GetService(serviceType)
    End Function

    ''' <summary>
    ''' Assigning Nothing to an Integer stores 0, the same value as the root's Tag, so 0 reads as
    ''' "no folder chosen".
    ''' </summary>
    Public folderID As Integer = Nothing
    Private services As ServiceContainer

    Public Sub New(parentProvider as IServiceProvider)
        Me.InitializeComponent()

        ' A ServiceContainer passes any service it does not hold itself on to parentProvider.
        services = New ServiceContainer(parentProvider)
    End Sub

    Private Sub SelectFolder_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        BuildTree2()
    End Sub

    Private Sub BuildTree()
        Dim db As New Database
        Dim cn As System.Data.OleDb.OleDbConnection = db.GetConnection

        ' Without a connection the dialog closes at once and no tree is built.
        If cn Is Nothing Then Me.Close() : Exit Sub

        Me.folderTreeView.Nodes.Clear()
        Me.folderTreeView.BeginUpdate()

        Dim libRoot As New TreeNode
        libRoot.ImageIndex = 2
        libRoot.SelectedImageIndex = 2
        libRoot.Text = "My Library"
        libRoot.Tag = 0
        Me.folderTreeView.Nodes.Add(libRoot)

        AddSubFolder(libRoot, 0, cn)

        Me.folderTreeView.Nodes.Item(0).Expand()

        Me.folderTreeView.EndUpdate()
        cn.Dispose()
    End Sub

    ''' <summary>
    ''' The parameters are untyped, so node and row access is late bound. Each folder runs its own
    ''' query for its children, and the recursion stops at categories that have no rows.
    ''' </summary>
    Private Sub AddSubFolder(ByVal catParentNode, ByVal parentID, ByVal cn)
        Dim SQL As String = "SELECT * FROM CV_Categories WHERE ParentID=?" & _
         " ORDER BY CategoryTitle;"

        Dim sqlCatComm As New System.Data.OleDb.OleDbCommand(SQL, cn)
        sqlCatComm.Parameters.AddWithValue("@ParentID", parentID)
        sqlCatComm.CommandTimeout = 30
        Dim sqlCatDa As New System.Data.OleDb.OleDbDataAdapter
        sqlCatDa.SelectCommand = sqlCatComm

        Dim cvDataSet As New DataSet
        sqlCatDa.Fill(cvDataSet, "SubCategories")

        Dim tblSubCat As DataTable = cvDataSet.Tables.Item("SubCategories")

        If Not tblSubCat Is Nothing Then
            For Each dr As DataRow In tblSubCat.Rows
                Dim newFolder As New TreeNode
                newFolder.ImageIndex = 1
                newFolder.SelectedImageIndex = 1
                newFolder.Text = dr.Item("CategoryTitle")
                newFolder.Tag = dr.Item("ID")
                catParentNode.Nodes.Add(newFolder)

                AddSubFolder(newFolder, dr.Item("ID"), cn)
            Next
        End If
    End Sub

    Private Sub BuildTree2()
        Dim datasource = Me.GetService(Of DirectLibraryDataSource)()

        Me.folderTreeView.Nodes.Clear()
        Me.folderTreeView.BeginUpdate()

        Dim libRoot As New TreeNode() With {
                .ImageIndex = 2,
                .SelectedImageIndex = 2,
                .Text = "My Library",
                .Tag = 0
            }
        Me.folderTreeView.Nodes.Add(libRoot)

        ' Passing Nothing makes AddSubFolder2 use parent ID 0, which selects the top-level
        ' categories.
        AddSubFolder2(libRoot, Nothing, datasource)

        Me.folderTreeView.Nodes.Item(0).Expand()

        Me.folderTreeView.EndUpdate()
    End Sub

    Private Sub AddSubFolder2(ByVal parentNode As System.Windows.Forms.TreeNode, ByVal parentCategory As FenviNor.ElvaRiaVideo.CV_CategoriesRow, datasource As ILibraryDataSource)
        Dim parentID As Integer = 0
        If parentCategory IsNot Nothing Then parentID = parentCategory.ID

        ' Sorting by ID after title keeps duplicate titles in a fixed order. For example, two
        ' "Clips" rows with IDs 7 and 4 show as 4, then 7.
        Dim childCategories = From childCategory In datasource.RawData.CV_Categories Where childCategory.ParentID = parentID Order By childCategory.CategoryTitle, childCategory.ID Select childCategory

        For Each childCategory In childCategories
            Dim newFolder As New System.Windows.Forms.TreeNode() With {
                .ImageIndex = 1,
                .SelectedImageIndex = 1,
                .Text = childCategory.CategoryTitle,
                .Tag = childCategory.ID
            }
            parentNode.Nodes.Add(newFolder)
            AddSubFolder2(newFolder, childCategory, datasource)
        Next

    End Sub

    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click
        Try
            ' SetFolder returns Nothing, which becomes 0, both when no folder node is selected and
            ' when reading the Tag fails.
            folderID = SetFolder()

            ' Zero means the root or no usable folder, so the dialog stays open.
            If folderID = 0 Then Exit Sub

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Catch ex As Exception
        End Try
    End Sub

    Private Function SetFolder() As Integer
        ' Only folder nodes carry image 1 (closed) or 3 (open), and the root keeps 2, so choosing
        ' the root, or no node, lands in the message branch.
        If Me.folderTreeView.SelectedNode IsNot Nothing AndAlso (Me.folderTreeView.SelectedNode.ImageIndex = 1 Or Me.folderTreeView.SelectedNode.ImageIndex = 3) Then
            Try
                ' The Tag holds the category ID, and the Object is converted to Integer on return.
                ' A conversion failure is logged and gives 0.
                Return Me.folderTreeView.SelectedNode.Tag()
            Catch ex As Exception
                Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{A9DA5CD0-DA2C-4C02-800B-4052D69254A1}")
                Return Nothing
            End Try
        Else
            MsgBox("Please select a folder and then try again.", MsgBoxStyle.Information, "ElvaRia Publisher")
            Return Nothing
        End If
    End Function

    Private Sub cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelButton.Click
        Me.Close()
    End Sub

    Private Sub folderTreeView_BeforeCollapse(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles folderTreeView.BeforeCollapse
        ' The root keeps image 2 through collapse and expand. This is what lets SetFolder tell it
        ' apart from folders.
        If e.Node.ImageIndex <> 2 Then
            e.Node.ImageIndex = 1
            e.Node.SelectedImageIndex = 1
        End If
    End Sub

    Private Sub folderTreeView_BeforeExpand(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles folderTreeView.BeforeExpand
        If e.Node.ImageIndex <> 2 Then
            e.Node.ImageIndex = 3
            e.Node.SelectedImageIndex = 3
        End If
    End Sub
End Class
