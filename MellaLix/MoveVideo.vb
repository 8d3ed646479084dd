Imports ElvaRia.Data.Local
Imports FenviNor

''' <summary>
''' Moves a library record, or a category with everything in it, to another category the user
''' picks. A category moved next to a category of the same name can be merged into it. The move
''' is written to the library here; the caller then moves the tree node (DestinationId,
''' MergedInDestination).
''' </summary>
Friend Class MoveVideo
    Inherits Form

    Private Const CATEGORY_NODE_TYPE As Integer = 1
    Private Const CATEGORY_NODE_TYPE_ALT As Integer = 8

    Private ReadOnly objectId As Integer
    Private ReadOnly isCategory As Boolean
    Private ReadOnly datasource As DirectLibraryDataSource
    Private ReadOnly categoryTree As New TreeView() With {.Dock = DockStyle.Fill, .HideSelection = False}
    Private ReadOnly promptLabel As New Label() With {.Dock = DockStyle.Top, .Height = 36, .TextAlign = ContentAlignment.MiddleLeft}
    Private WithEvents okButton As New Button() With {.Text = "Move"}
    Private ReadOnly cancelButton As New Button() With {.Text = "Cancel", .DialogResult = DialogResult.Cancel}

    ''' <summary>The category moved to; -1 until a move was done.</summary>
    Public ReadOnly Property DestinationId As Integer = -1
    ''' <summary>For a category: True when it was merged into a same-named category (Nothing for records).</summary>
    Public ReadOnly Property MergedInDestination As Boolean?

    Public Sub New(ByVal objectId As Integer, ByVal title As String, ByVal nodeTypeId As Integer, ByVal appName As String, ByVal parentProvider As IServiceProvider)
        Me.objectId = objectId
        Me.isCategory = (nodeTypeId = CATEGORY_NODE_TYPE OrElse nodeTypeId = CATEGORY_NODE_TYPE_ALT)
        Me.datasource = ElvaRia.Upload.Components.ServiceProviderExtension.GetService(Of DirectLibraryDataSource)(parentProvider)

        Me.Text = appName
        Me.ClientSize = New Size(380, 420)
        Me.StartPosition = FormStartPosition.CenterParent
        Me.MinimizeBox = False
        Me.ShowInTaskbar = False
        Me.Padding = New Padding(8)
        promptLabel.Text = String.Format("Move '{0}' to:", title)
        Dim buttons As New FlowLayoutPanel() With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        buttons.Controls.Add(cancelButton)
        buttons.Controls.Add(okButton)
        Me.Controls.Add(categoryTree)
        Me.Controls.Add(promptLabel)
        Me.Controls.Add(buttons)
        Me.AcceptButton = okButton
        Me.CancelButton = cancelButton
        FillCategoryTree()
    End Sub

    ''' <summary>All categories under the library root (ID 0); a moved category's own branch is left out.</summary>
    Private Sub FillCategoryTree()
        If datasource Is Nothing Then Return
        Dim categories As Dictionary(Of Integer, CvCategory) = datasource.GetLibraryCategoryList(Of CvCategory)()
        Dim root As New TreeNode("ElvaRia Library") With {.Tag = 0}
        AddChildren(root, 0, categories)
        categoryTree.Nodes.Add(root)
        root.Expand()
    End Sub

    Private Sub AddChildren(ByVal parentNode As TreeNode, ByVal parentId As Integer, ByVal categories As Dictionary(Of Integer, CvCategory))
        For Each category In categories.Values.Where(Function(c) c.ParentID = parentId AndAlso c.ID <> parentId).OrderBy(Function(c) c.Title)
            If isCategory AndAlso category.ID = objectId Then Continue For
            Dim node As New TreeNode(category.Title) With {.Tag = category.ID}
            parentNode.Nodes.Add(node)
            AddChildren(node, category.ID, categories)
        Next
    End Sub

    Private Sub okButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles okButton.Click
        If categoryTree.SelectedNode Is Nothing Then
            MessageBox.Show(Me, "Please select the category to move to.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Return
        End If
        Dim destination As Integer = CInt(categoryTree.SelectedNode.Tag)
        Try
            Dim permission As Integer = datasource.GetCategoryPermission(destination)
            Dim homeStatus As Integer = datasource.GetCategoryHomeStatus(destination)
            If Not isCategory Then
                datasource.MoveRecord(objectId, destination, permission)
            Else
                Dim title As String = datasource.GetCategoryInfo(Of CvCategory)(objectId).Title
                Dim sameNamed = datasource.GetLibraryCategoryList(Of CvCategory)().Values.FirstOrDefault(
                    Function(c) c.ParentID = destination AndAlso c.ID <> objectId AndAlso String.Equals(c.Title, title, StringComparison.OrdinalIgnoreCase))
                If sameNamed IsNot Nothing AndAlso MessageBox.Show(Me, String.Format("'{0}' already has a category named '{1}'. Merge the two categories?", categoryTree.SelectedNode.Text, title),
                                                                   Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                    ' Merge: the contents go into the existing category and the emptied one is removed.
                    datasource.MoveRecordContent(objectId, sameNamed.ID, datasource.GetCategoryPermission(sameNamed.ID), datasource.GetCategoryHomeStatus(sameNamed.ID))
                    For Each childId In datasource.GetLibraryCategoryList(Of CvCategory)().Values.Where(Function(c) c.ParentID = objectId).Select(Function(c) c.ID).ToList()
                        datasource.MoveCategory(childId, sameNamed.ID, datasource.GetCategoryPermission(sameNamed.ID), datasource.GetCategoryHomeStatus(sameNamed.ID))
                    Next
                    datasource.RemoveCategory(objectId)
                    destination = sameNamed.ID
                    _MergedInDestination = True
                Else
                    datasource.MoveCategory(objectId, destination, permission, homeStatus)
                    _MergedInDestination = False
                End If
            End If
            _DestinationId = destination
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MessageBox.Show(Me, String.Format("ElvaRia was not able to move this item to the selected folder.{0}Error: {1}", vbCrLf, ex.Message), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            GeneralLog.RecordMessage(ex, Nothing, "{A5B6C7D8-E9F0-4A1B-8C2D-3E4F5A6B7C8D}")
        End Try
    End Sub

End Class
