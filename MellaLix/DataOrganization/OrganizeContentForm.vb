' Loads library categories and records through a loader controller and shows them in two trees: a
' source tree holding categories and records, and a destination tree holding categories only. The
' user can copy, move or merge the selected source nodes into the selected destination category,
' rename nodes, or add a category from a context menu. Each long operation runs in a controller
' that is started with a ServiceContainer exposing a modal progress form as IProgressDisplayer.
' The controllers' events then patch the trees in place, using two dictionaries that map each
' category object to its node in each tree. Node changes made from these events go through Invoke
' when the tree reports InvokeRequired. The trees, and so the dictionaries, only exist once the
' loader's ProcedureFinished has called BuildTree.
Imports FenviNor
Imports FenviNor.ClkPackage
Imports FenviNor.Log
Imports MellaLix.DataManagement
Imports Microsoft.Win32
Imports System.ComponentModel.Design

Namespace DataOrganization
Partial Class OrganizeContentForm

    ''' <summary>
    ''' Shared by both trees. Nodes pick images by key: "root" for the library root, "category" for
    ''' categories, and the ObjectType name for records.
    ''' </summary>
    Private treeImageList As ImageList
    ''' <summary>
    ''' Object types whose records are placed in the source tree. Load fills it with five types, and
    ''' the content type selection dialog may replace the whole list.
    ''' </summary>
    Private contentSelection As List(Of ObjectType)
    ''' <summary>
    ''' Maps each category to its node in the source tree. BuildSourceTree rebuilds it, and the
    ''' copy, move and update handlers look up parent and target nodes here, so a category missing
    ''' from it makes those lookups throw KeyNotFoundException.
    ''' </summary>
    Private sourceCategoryNodeList As New Dictionary(Of CvCategory, TreeNode)
    ''' <summary>
    ''' Same mapping for the destination tree. That tree has only category nodes, so records never
    ''' need a lookup here.
    ''' </summary>
    Private destinationCategoryNodeList As New Dictionary(Of CvCategory, TreeNode)

    ''' <summary>
    ''' Controllers for loading, moving, copying and renaming. Each is created in Load with the
    ''' form's components container and wired to its handlers below.
    ''' </summary>
    Private hdlCtrlDataLoader As DataLoader
    Private hdlCtrlDataMover As DataMover
    Private hdlCtrlDataCopier As DataCopier
    Private hdlCtrlDataUpdater As DataUpdater

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Core Functions - Data Updater"

    ''' <summary>
    ''' Only DataUpdated is handled. Renames are sent to the updater by StartUpdatingTreeNodeText,
    ''' and the result comes back through this event.
    ''' </summary>
    Private Sub InitializeDataUpdater()
        Me.hdlCtrlDataUpdater = New DataUpdater(Me.components)

        AddHandler Me.hdlCtrlDataUpdater.DataUpdated, AddressOf Me.hdlCtrlDataUpdater_DataUpdated
    End Sub
    ''' <summary>
    ''' Picks the updater call from the type of the node's Tag. Nodes with no Tag, or a Tag that is
    ''' neither a category nor a record, are ignored. The node text itself is not set here; the tree
    ''' applies the edited label, and DataUpdated later aligns it with the stored title.
    ''' </summary>
    Private Sub StartUpdatingTreeNodeText(ByVal node As System.Windows.Forms.TreeNode, newText As String)
        If node Is Nothing OrElse node.Tag Is Nothing Then
            Return
        End If

        If TypeOf node.Tag Is CvCategory Then
            Me.hdlCtrlDataUpdater.UpdateCategoryTitle(DirectCast(node.Tag, CvCategory), newText)
        ElseIf TypeOf node.Tag Is CvdvRecord Then
            Me.hdlCtrlDataUpdater.UpdateRecordTitle(DirectCast(node.Tag, CvdvRecord), newText)
        End If

    End Sub
    ''' <summary>
    ''' Brings node text in line with the title the updater reports. A record can only sit in the
    ''' source tree, so only the direct children of its category's node are searched. A category may
    ''' have a node in each tree, so both maps are checked. Text is written only when it differs, so
    ''' a title equal to what the user typed causes no further change.
    ''' </summary>
    Private Sub hdlCtrlDataUpdater_DataUpdated(sender As Object, e As DataStateChangedEventArgs)

        If sender Is Nothing OrElse e Is Nothing OrElse e.Data Is Nothing Then
            Return
        ElseIf TypeOf e.Data Is CvdvRecord Then
            Dim targetRecord As CvdvRecord = e.Data
            ' Records with no category, or whose category has no source node, are ignored and no
            ' node is searched.
            If targetRecord.Category IsNot Nothing AndAlso Me.sourceCategoryNodeList.ContainsKey(targetRecord.Category) Then
                Dim parentCategoryNode As TreeNode = Me.sourceCategoryNodeList(targetRecord.Category)

                For Each node As TreeNode In parentCategoryNode.Nodes
                    ' Matching is by object identity, so the event must carry the same record
                    ' instance that was put in the node's Tag; an equal but separate object is not
                    ' found.
                    If node.Tag Is targetRecord Then
                        If node.Text <> targetRecord.Title Then
                            UpdateTreeNodeText(node, targetRecord.Title)
                        End If

                        Exit For
                    End If
                Next
            End If
        ElseIf TypeOf e.Data Is CvCategory Then
            Dim targetCategory As CvCategory = e.Data
            Dim targetNode As TreeNode = Nothing

            If Me.sourceCategoryNodeList.ContainsKey(targetCategory) Then
                targetNode = Me.sourceCategoryNodeList(targetCategory)
                If targetNode.Text <> targetCategory.Title Then
                    UpdateTreeNodeText(targetNode, targetCategory.Title)
                End If
            End If

            If Me.destinationCategoryNodeList.ContainsKey(targetCategory) Then
                targetNode = Me.destinationCategoryNodeList(targetCategory)
                If targetNode.Text <> targetCategory.Title Then
                    UpdateTreeNodeText(targetNode, targetCategory.Title)
                End If
            End If

        End If

    End Sub
    ''' <summary>
    ''' Ignores a null node, null text, or a node that is not attached to a tree. Called from
    ''' another thread, it re-enters itself through Invoke on the tree's thread, which blocks until
    ''' the text has been set.
    ''' </summary>
    Private Sub UpdateTreeNodeText(targetNode As TreeNode, newText As String)
        If targetNode Is Nothing OrElse newText Is Nothing OrElse targetNode.TreeView Is Nothing Then
            Return
        ElseIf targetNode.TreeView.InvokeRequired Then
            targetNode.TreeView.Invoke(New Action(Of TreeNode, String)(AddressOf Me.UpdateTreeNodeText), targetNode, newText)
            Return
        End If

        targetNode.Text = newText
    End Sub

#End Region

    ''' <summary>
    ''' Reads the value read-only from a key under HKEY_LOCAL_MACHINE. It is True only when the
    ''' value exists, is numeric and parses above zero: "1" gives True, while "0", a non-numeric
    ''' string, a missing value or a missing key all give False.
    ''' </summary>
    Public Shared ReadOnly Property ShowOrganizeOption As Boolean
        Get
            Dim show As Boolean = False
            Using subKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Library", False)
                If (subKey IsNot Nothing) Then
                    Dim value As Object = subKey.GetValue("ShowOrganizeOption")
                    If value IsNot Nothing AndAlso IsNumeric(value) AndAlso Integer.Parse(value.ToString) > 0 Then
                        show = True
                    End If
                End If
            End Using
            Return show
        End Get
    End Property

    ''' <summary>
    ''' The order matters. Controllers and their handlers must exist before loading starts, the
    ''' image list must be set before nodes are built so their image keys resolve, and
    ''' contentSelection must be filled before the loader finishes because BuildSourceTree filters
    ''' records by it. The type selection button is hidden, so the filter stays at the five default
    ''' types.
    ''' </summary>
    Private Sub OrganizeContentForm_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.btnContentTypeSelection.Visible = False

        ' Initialize
        Me.InitializeDataMover()
        Me.InitializeDataLoader()
        Me.InitializeDataCopier()
        Me.InitializeDataUpdater()

        Me.treeImageList = Me.CreateImageList
        Me.tvSourceContent.ImageList = Me.treeImageList
        Me.tvDestCategory.ImageList = Me.treeImageList

        ' Default filter: records of these five object types are shown in the source tree.
        Me.contentSelection = New List(Of ObjectType)
        Me.contentSelection.Add(ObjectType.Audio)
        Me.contentSelection.Add(ObjectType.Image)
        Me.contentSelection.Add(ObjectType.LearningObject)
        Me.contentSelection.Add(ObjectType.Podcast)
        Me.contentSelection.Add(ObjectType.Video)

        ' Blocks in a modal progress dialog while the loader runs; its ProcedureFinished handler
        ' builds both trees.
        Me.StartLoadingDataAndShowProgress()
    End Sub

#Region "UI Event Handlers"

    ''' <summary>
    ''' Plain move: the mover runs with MergeCategories set to False.
    ''' </summary>
    Private Sub btnMove_Click(sender As Object, e As EventArgs) Handles btnMove.Click
        Me.StartMovingDataAndShowProgress()
    End Sub

    Private Sub btnCopy_Click(sender As Object, e As EventArgs) Handles btnCopy.Click
        Me.StartCopyingDataAndShowProgress()
    End Sub

    ''' <summary>
    ''' Merge runs the same move path with MergeCategories set to True, after an extra confirmation.
    ''' </summary>
    Private Sub btnMerge_Click(sender As Object, e As EventArgs) Handles btnMerge.Click
        Me.StartMergingDataAndShowProgress()
    End Sub

    ''' <summary>
    ''' The dialog gets the current list and its ObjectSelection is read back whatever button closed
    ''' it. Only the source tree is rebuilt, since the destination tree shows no records.
    ''' </summary>
    Private Sub btnContentTypeSelection_Click(sender As Object, e As EventArgs) Handles btnContentTypeSelection.Click
        Using group As ContentTypeSelectionForm = New ContentTypeSelectionForm
            group.ObjectSelection = Me.contentSelection
            group.ShowDialog(Me)
            Me.contentSelection = group.ObjectSelection

            BuildSourceTree()
        End Using
    End Sub

    Private Sub btnClose_Click(sender As Object, e As EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

#End Region

#Region "Display Trees"

    ''' <summary>
    ''' The Tag holds the category object itself, which every handler in the form reads back. The
    ''' "category" key picks the category icon from the shared image list.
    ''' </summary>
    Private Function CreateCategoryTreeNode(category As CvCategory) As TreeNode
        Dim node As TreeNode = New TreeNode
        With node
            .Text = category.Title
            .Tag = category
            .ImageKey = "category"
            .SelectedImageKey = "category"
        End With
        Return node
    End Function
    ''' <summary>
    ''' Depth-first recursion. The given category must already be in the map, because its node is
    ''' the parent for the new child nodes. Example: root with children A and B, where A has A1:
    ''' starting from root the map ends with root, A, A1 and B, in that insertion order.
    ''' </summary>
    Private Sub AddCategoryNodesToTree(category As CvCategory, categoryNodeList As Dictionary(Of CvCategory, TreeNode))
        If category Is Nothing OrElse
            Not categoryNodeList.ContainsKey(category) Then
            Return
        End If

        If category.Children Is Nothing OrElse
            category.Children.Count <= 0 Then
            Return
        End If

        Dim parentNode As TreeNode = categoryNodeList(category)
        Dim newNode As TreeNode
        For Each subCategory As CvCategory In category.Children
            newNode = Me.CreateCategoryTreeNode(subCategory)
            If newNode IsNot Nothing Then
                ' A child category met twice still gets a second node in the tree, but the map
                ' keeps the first node, so later lookups always reach the first one.
                parentNode.Nodes.Add(newNode)

                ' Category mapping
                If Not categoryNodeList.ContainsKey(subCategory) Then
                    categoryNodeList.Add(subCategory, newNode)
                End If

                ' Go deeper to sub categories
                AddCategoryNodesToTree(subCategory, categoryNodeList)
            End If
        Next

    End Sub
    ''' <summary>
    ''' The image key is the record's ObjectType name, which matches keys such as
    ''' ObjectType.Audio.ToString added in CreateImageList.
    ''' </summary>
    Private Function CreateRecordTreeNode(record As CvdvRecord) As TreeNode
        Dim node As TreeNode = New TreeNode
        With node
            .Text = record.Title
            .Tag = record
            .ImageKey = record.ObjectType.ToString
            .SelectedImageKey = record.ObjectType.ToString
        End With
        Return node
    End Function
    ''' <summary>
    ''' Returns Nothing, and adds nothing, when the record's category has no node in the given map,
    ''' so such records are left out of the tree.
    ''' </summary>
    Private Function AddRecordNodesToTree(record As CvdvRecord, categoryNodeList As Dictionary(Of CvCategory, TreeNode)) As TreeNode
        Dim newNode As TreeNode = Nothing
        If categoryNodeList.ContainsKey(record.Category) Then
            Dim parentNode As TreeNode = categoryNodeList(record.Category)
            newNode = Me.CreateRecordTreeNode(record)
            parentNode.Nodes.Add(newNode)
        End If

        Return newNode
    End Function

    ''' <summary>
    ''' Called from the loader's ProcedureFinished. Each builder marshals itself to its own tree's
    ''' thread.
    ''' </summary>
    Private Sub BuildTree()
        Me.BuildSourceTree()
        Me.BuildDestinationTree()
    End Sub
    ''' <summary>
    ''' Rebuilds the whole source tree. The tree and its map are cleared together so the map never
    ''' points at discarded nodes. Categories are added first because records look up their parent
    ''' node in the map.
    ''' </summary>
    Private Sub BuildSourceTree()
        If Me.tvSourceContent.InvokeRequired Then
            Me.tvSourceContent.Invoke(New Action(AddressOf Me.BuildSourceTree))
            Return
        End If

        ' BeginUpdate and EndUpdate suppress redrawing while many nodes are added.
        Me.tvSourceContent.BeginUpdate()
        Me.tvSourceContent.Nodes.Clear()
        Me.sourceCategoryNodeList.Clear()

        ' My Library 
        Dim category As CvCategory = Me.hdlCtrlDataLoader.CategoryData(0)
        ' CategoryData(0) is the root category. Its node always reads "My Library" rather than the
        ' category's own title.
        Dim rootNode As TreeNode = New TreeNode With {.Text = "My Library", .Tag = category, .ImageKey = "root", .SelectedImageKey = "root"}
        Me.tvSourceContent.Nodes.Add(rootNode)
        Me.sourceCategoryNodeList.Add(category, rootNode)

        ' Sub categories
        AddCategoryNodesToTree(category, Me.sourceCategoryNodeList)

        ' RecordData groups records by ObjectType, each group keyed by an integer. Records whose
        ' type is not in contentSelection get no node.
        For Each typeRecords As KeyValuePair(Of ObjectType, Dictionary(Of Integer, CvdvRecord)) In Me.hdlCtrlDataLoader.RecordData
            For Each record As KeyValuePair(Of Integer, CvdvRecord) In typeRecords.Value
                If contentSelection.Contains(record.Value.ObjectType) Then
                    AddRecordNodesToTree(record.Value, sourceCategoryNodeList)
                End If
            Next
        Next

        ' Only the root is expanded, so the first level of categories is visible after a rebuild.
        rootNode.Expand()
        Me.tvSourceContent.EndUpdate()

    End Sub
    ''' <summary>
    ''' Same steps as BuildSourceTree but without records, so the destination tree holds categories
    ''' only.
    ''' </summary>
    Private Sub BuildDestinationTree()
        If Me.tvDestCategory.InvokeRequired Then
            Me.tvDestCategory.Invoke(New Action(AddressOf Me.BuildDestinationTree))
            Return
        End If

        Me.tvDestCategory.BeginUpdate()
        Me.tvDestCategory.Nodes.Clear()
        Me.destinationCategoryNodeList.Clear()

        ' My Library 
        Dim category As CvCategory = Me.hdlCtrlDataLoader.CategoryData(0)
        Dim rootNode As TreeNode = New TreeNode() With {.Text = "My Library", .Tag = category, .ImageKey = "root", .SelectedImageKey = "root"}
        Me.tvDestCategory.Nodes.Add(rootNode)
        Me.destinationCategoryNodeList.Add(category, rootNode)

        ' Sub categories
        AddCategoryNodesToTree(category, Me.destinationCategoryNodeList)

        rootNode.Expand()
        Me.tvDestCategory.EndUpdate()
    End Sub

#End Region

#Region "(Source) TreeView Operations"

    ''' <summary>
    ''' Builds 32x32, 32-bit images keyed by name: file extensions, ObjectType names, "chapter"
    ''' variants, and "bw" suffixed variants. Within this form, nodes use only the "root",
    ''' "category" and ObjectType name keys.
    ''' </summary>
    Private Function CreateImageList() As ImageList
        Dim head As String

        ' Create the icons to be used in both tree views
        Dim imgListIcons As ImageList = New ImageList With {
            .ColorDepth = ColorDepth.Depth32Bit, _
            .ImageSize = New Size(32, 32)}

        ' Audio
        head = ObjectType.Audio.ToString
        imgListIcons.Images.Add(head + "chapter", My.Resources.LibraryContentImages.AudioChapter)
        imgListIcons.Images.Add(head + "chapterbw", My.Resources.LibraryContentImages.AudioChapterBw)
        imgListIcons.Images.Add(head, My.Resources.LibraryContentImages.AudioIcon)

        ' Avi
        imgListIcons.Images.Add(".avi", My.Resources.LibraryContentImages.AviIcon)
        imgListIcons.Images.Add(".avibw", My.Resources.LibraryContentImages.AviIconBw)

        ' Chapter
        imgListIcons.Images.Add("chapterfolder", My.Resources.LibraryContentImages.ChapterFolder)

        ' CoverImage
        imgListIcons.Images.Add("coverimage", My.Resources.LibraryContentImages.CoverImage)
        imgListIcons.Images.Add("coverimagebw", My.Resources.LibraryContentImages.CoverImageBw)

        ' Document
        imgListIcons.Images.Add(".doc", My.Resources.LibraryContentImages.DocIcon)
        imgListIcons.Images.Add(".docbw", My.Resources.LibraryContentImages.DocIconBw)
        imgListIcons.Images.Add(".docx", My.Resources.LibraryContentImages.DocIcon)
        imgListIcons.Images.Add(".docxbw", My.Resources.LibraryContentImages.DocIconBw)

        ' Exe
        imgListIcons.Images.Add(".exe", My.Resources.LibraryContentImages.ExeIcon)
        imgListIcons.Images.Add(".exebw", My.Resources.LibraryContentImages.ExeIconBw)

        ' Image
        head = ObjectType.Image.ToString
        imgListIcons.Images.Add(head + "chapter", My.Resources.LibraryContentImages.ImageCollectionChapter)
        imgListIcons.Images.Add(head + "chapterbw", My.Resources.LibraryContentImages.ImageCollectionChapterBw)
        imgListIcons.Images.Add(head, My.Resources.LibraryContentImages.ImageIcon)

        ' LearningObject
        head = ObjectType.LearningObject.ToString
        imgListIcons.Images.Add(head + "chapter", My.Resources.LibraryContentImages.LearningObjectChapter)
        imgListIcons.Images.Add(head + "chapterbw", My.Resources.LibraryContentImages.LearningObjectChapterBw)
        imgListIcons.Images.Add(head, My.Resources.LibraryContentImages.LearningObjectIcon)

        ' Library
        imgListIcons.Images.Add("root", My.Resources.LibraryContentImages.LibraryIcon)

        ' Pdf
        imgListIcons.Images.Add(".pdf", My.Resources.LibraryContentImages.PdfIcon)
        imgListIcons.Images.Add(".pdfbw", My.Resources.LibraryContentImages.PdfIconBw)

        ' Podcasts
        imgListIcons.Images.Add(ObjectType.Podcast.ToString, My.Resources.LibraryContentImages.PodcastIcon)

        ' PowerPoint
        imgListIcons.Images.Add(".ppt", My.Resources.LibraryContentImages.PptIcon)
        imgListIcons.Images.Add(".pptbw", My.Resources.LibraryContentImages.PptIconBw)
        imgListIcons.Images.Add(".pptx", My.Resources.LibraryContentImages.PptIcon)
        imgListIcons.Images.Add(".pptxbw", My.Resources.LibraryContentImages.PptIconBw)

        ' ResourceFolder
        imgListIcons.Images.Add("resourcefolder", My.Resources.LibraryContentImages.ResourceFolder)

        ' Resource
        imgListIcons.Images.Add("resource", My.Resources.LibraryContentImages.ResourceIcon)
        imgListIcons.Images.Add("resourcebw", My.Resources.LibraryContentImages.ResourceIconBw)

        ' Subject
        imgListIcons.Images.Add("category", My.Resources.LibraryContentImages.SubjectIcon)

        ' Subtitle
        imgListIcons.Images.Add("subtitle", My.Resources.LibraryContentImages.Subtitle)
        imgListIcons.Images.Add("subtitlebw", My.Resources.LibraryContentImages.SubtitleBw)

        ' Swf
        imgListIcons.Images.Add(".swf", My.Resources.LibraryContentImages.SwfIcon)
        imgListIcons.Images.Add(".swfbw", My.Resources.LibraryContentImages.SwfIconBw)

        ' Video
        head = ObjectType.Video.ToString
        imgListIcons.Images.Add(head + "chapter", My.Resources.LibraryContentImages.VideoChapter)
        imgListIcons.Images.Add(head + "chapterbw", My.Resources.LibraryContentImages.VideoChapterBw)
        imgListIcons.Images.Add(head, My.Resources.LibraryContentImages.VideoIcon)

        ' Xls
        imgListIcons.Images.Add(".xls", My.Resources.LibraryContentImages.XlsIcon)
        imgListIcons.Images.Add(".xlsbw", My.Resources.LibraryContentImages.XlsIconBw)
        imgListIcons.Images.Add(".xlsx", My.Resources.LibraryContentImages.XlsIcon)
        imgListIcons.Images.Add(".xlsxbw", My.Resources.LibraryContentImages.XlsIconBw)

        Return imgListIcons
    End Function

    ''' <summary>
    ''' TreeView passes a Nothing label when the edit produced no new text. Together with the
    ''' equal-text check, this means the updater is only called for a real rename.
    ''' </summary>
    Private Sub tvSourceContent_AfterLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles tvSourceContent.AfterLabelEdit
        If e.CancelEdit OrElse e.Label Is Nothing OrElse e.Node.Text = e.Label Then
            Return
        End If

        Me.StartUpdatingTreeNodeText(e.Node, e.Label)
    End Sub
    ''' <summary>
    ''' On a right click, the node under the pointer is selected and given a category menu. In every
    ''' other case, including left clicks, clicks on record nodes and clicks on empty space, any
    ''' attached menu is disposed and removed, so no stale menu pops up.
    ''' </summary>
    Private Sub tvSourceContent_MouseDown(sender As Object, e As MouseEventArgs) Handles tvSourceContent.MouseDown
        Dim handled As Boolean = False
        If e.Button = Windows.Forms.MouseButtons.Right Then
            handled = Me.ShowCategoryContextMenu(Me.tvSourceContent.GetNodeAt(e.X, e.Y))
        End If

        ' Remove the popup context menu if necessary
        If Not handled Then
            If Me.tvSourceContent.ContextMenu IsNot Nothing Then Me.tvSourceContent.ContextMenu.Dispose()
            Me.tvSourceContent.ContextMenu = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Same rename path as the source tree; destination nodes always carry categories.
    ''' </summary>
    Private Sub tvDestCategory_AfterLabelEdit(sender As Object, e As NodeLabelEditEventArgs) Handles tvDestCategory.AfterLabelEdit
        If e.CancelEdit OrElse e.Label Is Nothing OrElse e.Node.Text = e.Label Then
            Return
        End If

        Me.StartUpdatingTreeNodeText(e.Node, e.Label)
    End Sub
    ''' <summary>
    ''' Shows the full path of the selected destination category in the label and its tooltip. When
    ''' the selection has no category Tag, or the path comes back empty, both are cleared.
    ''' </summary>
    Private Sub tvDestCategory_AfterSelect(sender As Object, e As TreeViewEventArgs) Handles tvDestCategory.AfterSelect
        Dim text As String = Nothing
        If Me.tvDestCategory.SelectedNode IsNot Nothing AndAlso
            Me.tvDestCategory.SelectedNode.Tag IsNot Nothing AndAlso
            TypeOf Me.tvDestCategory.SelectedNode.Tag Is CvCategory Then
            text = ElvaRia.Upload.Components.Controller.Database.CategorySyncManager.GetCategoryPath(Me.tvDestCategory.SelectedNode.Tag)
            Me.lblDestinationPath.Text = text
            Me.tipMgr.SetToolTip(Me.lblDestinationPath, text)
        End If

        If String.IsNullOrEmpty(text) Then
            Me.lblDestinationPath.Text = String.Empty
            Me.tipMgr.SetToolTip(Me.lblDestinationPath, String.Empty)
        End If

    End Sub
    ''' <summary>
    ''' Same context menu logic as the source tree, but driven by MouseClick instead of MouseDown.
    ''' </summary>
    Private Sub tvDestCategory_MouseClick(sender As Object, e As MouseEventArgs) Handles tvDestCategory.MouseClick
        Dim handled As Boolean = False
        If e.Button = Windows.Forms.MouseButtons.Right Then
            handled = Me.ShowCategoryContextMenu(tvDestCategory.GetNodeAt(e.X, e.Y))
        End If

        ' Remove the popup context menu if necessary
        If Not handled Then
            If Me.tvDestCategory.ContextMenu IsNot Nothing Then Me.tvDestCategory.ContextMenu.Dispose()
            Me.tvDestCategory.ContextMenu = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The node is selected first because AddCategoryMenuItem_Click later reads the tree's
    ''' SelectedNode. A fresh menu is built on each call, attached, and then the previous menu is
    ''' disposed. Returns True only when a menu was attached, so the caller knows not to remove it.
    ''' </summary>
    Private Function ShowCategoryContextMenu(selectedNode As TreeNode) As Boolean
        If selectedNode Is Nothing OrElse selectedNode.TreeView Is Nothing Then
            Return False
        End If

        Dim handled As Boolean = False
        Dim treeview As TreeView = selectedNode.TreeView
        If treeview.SelectedNode IsNot selectedNode Then
            treeview.SelectedNode = selectedNode
        End If

        If selectedNode.Tag IsNot Nothing AndAlso
        TypeOf selectedNode.Tag Is CvCategory Then
            Dim cntmnu As ContextMenu = Me.CreateContextMenuForCategory
            If cntmnu IsNot Nothing Then
                Dim oldMenu As ContextMenu = treeview.ContextMenu
                treeview.ContextMenu = cntmnu
                If oldMenu IsNot Nothing Then oldMenu.Dispose()
                handled = True
            End If
        End If

        Return handled
    End Function
    ''' <summary>
    ''' One item, "New Category", whose click handler finds the target category through the menu's
    ''' SourceControl.
    ''' </summary>
    Private Function CreateContextMenuForCategory() As ContextMenu
        Dim cntxtMenu As ContextMenu = New ContextMenu
        Dim mnuItem As MenuItem = Nothing

        ' Create new category
        mnuItem = New MenuItem()
        With mnuItem
            .Text = "New Category"
            AddHandler .Click, AddressOf AddCategoryMenuItem_Click
        End With

        cntxtMenu.MenuItems.Add(mnuItem)

        Return cntxtMenu
    End Function
    ''' <summary>
    ''' Walks from the menu item to its ContextMenu, then to the TreeView that showed it, then to
    ''' that tree's selected category, and asks the copier to create a child category there. No node
    ''' is added by this method itself.
    ''' </summary>
    Private Sub AddCategoryMenuItem_Click(sender As Object, e As EventArgs)
        Dim mnuItem As MenuItem = sender
        If mnuItem.Parent IsNot Nothing AndAlso
            TypeOf mnuItem.Parent Is ContextMenu Then
            Dim ctxtmnu As ContextMenu = mnuItem.Parent
            If ctxtmnu.SourceControl IsNot Nothing AndAlso
            TypeOf ctxtmnu.SourceControl Is TreeView Then
                Dim treeview As TreeView = ctxtmnu.SourceControl
                If treeview.SelectedNode IsNot Nothing AndAlso
                treeview.SelectedNode.Tag IsNot Nothing AndAlso
                TypeOf treeview.SelectedNode.Tag Is CvCategory Then
                    Dim parentCategory As CvCategory = treeview.SelectedNode.Tag
                    Me.hdlCtrlDataCopier.CreateNewCategoryWithin(parentCategory)
                End If
            End If
        End If

    End Sub

    Private Sub tvSourceContent_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles tvSourceContent.DragDrop
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then

        End If
        Console.WriteLine(e.Data.ToString)
    End Sub
    ''' <summary>
    ''' KeyState bit 1 is the left mouse button and bit 8 is CTRL. A left drag with CTRL offers Copy
    ''' and without it offers Move. With the left button up, the effect is left unchanged.
    ''' </summary>
    Private Sub tvSourceContent_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles tvSourceContent.DragEnter
        Const keyPressedLeftMouse As Integer = 1
        Const keyPressedCTRL As Integer = 8
        If e.KeyState And keyPressedLeftMouse Then
            If e.KeyState And keyPressedCTRL Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.Move
            End If
        End If
    End Sub
    Private Sub tvSourceContent_DragLeave(sender As Object, e As EventArgs) Handles tvSourceContent.DragLeave
        Console.WriteLine("leave")
    End Sub
    ''' <summary>
    ''' Repeats the DragEnter check on every move, so pressing or releasing CTRL during a drag
    ''' switches between Copy and Move.
    ''' </summary>
    Private Sub tvSourceContent_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles tvSourceContent.DragOver
        Const keyPressedLeftMouse As Integer = 1
        Const keyPressedCTRL As Integer = 8
        If e.KeyState And keyPressedLeftMouse Then
            If e.KeyState And keyPressedCTRL Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.Move
            End If
        End If

    End Sub
    ''' <summary>
    ''' The drag data is the tree's selected node, not e.Item, and both Copy and Move are allowed.
    ''' </summary>
    Private Sub tvSourceContent_ItemDrag(sender As Object, e As System.Windows.Forms.ItemDragEventArgs) Handles tvSourceContent.ItemDrag
        Dim targetTree As TreeView = sender
        targetTree.DoDragDrop(targetTree.SelectedNode, DragDropEffects.Copy Or DragDropEffects.Move)
        Console.WriteLine("drag")
    End Sub

    Private Function ExpandNode(targetTree As TreeView, x As Integer, y As Integer) As Boolean
        Dim targetNode As TreeNode = targetTree.GetNodeAt(x, y)
        If targetNode Is Nothing OrElse
            targetNode.Tag Is Nothing OrElse
            Not (TypeOf targetNode.Tag Is CvCategory) Then
            Return False
        End If

        Dim targetCategory As CvCategory = targetNode.Tag
        If targetCategory.Children Is Nothing Then
            Return False
        End If

        Dim numberOfChildNode As Integer = targetCategory.Children.Count

    End Function

#End Region


#Region "ControllerForCopyData - Data Copier"

    ''' <summary>
    ''' Besides the lifecycle events, DataCopied reports each copied item so it can be added to the
    ''' trees.
    ''' </summary>
    Private Sub InitializeDataCopier()
        ' Create instance
        Me.hdlCtrlDataCopier = New DataCopier(components)

        AddHandler Me.hdlCtrlDataCopier.ProcedureStarted, AddressOf hdlCtrlDataCopier_ProcedureStarted
        AddHandler Me.hdlCtrlDataCopier.ProcedureAborted, AddressOf hdlCtrlDataCopier_ProcedureAborted
        AddHandler Me.hdlCtrlDataCopier.ProcedureFinished, AddressOf hdlCtrlDataCopier_ProcedureFinished
        AddHandler Me.hdlCtrlDataCopier.DataCopied, AddressOf hdlCtrlDataCopier_DataCopied
    End Sub
    ''' <summary>
    ''' Each tagged node in the source tree's SelectedNodes list is paired with the one selected
    ''' destination category; untagged nodes are skipped. The copier is started before the modal
    ''' dialog opens, and ShowDialog returns when the progress form closes. Exceptions are logged
    ''' and not shown to the user.
    ''' </summary>
    Private Sub StartCopyingDataAndShowProgress()
        Try
            ' Get source
            Dim mgdSrcNodes As ArrayList = Me.tvSourceContent.SelectedNodes
            If mgdSrcNodes Is Nothing OrElse mgdSrcNodes.Count = 0 Then
                MessageBox.Show(Me, "No source content is selected.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' Get destination
            Dim destNode As TreeNode = Me.tvDestCategory.SelectedNode
            Dim destCategory As CvCategory = Nothing
            If destNode Is Nothing Then
                MessageBox.Show(Me, "No destination category is selected.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            ElseIf destNode.Tag Is Nothing Then
                MessageBox.Show(Me, "No category data is associcated with the destination category.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            ' Destination nodes only carry CvCategory tags, so this conversion expects a category.
            ' Any other tag would throw and end up in the Catch block.
            destCategory = destNode.Tag

            ' Create list of node pair
            Me.hdlCtrlDataCopier.CopyList = New List(Of DataStatePair)
            For Each srcNode As TreeNode In mgdSrcNodes
                If srcNode.Tag Is Nothing Then
                    Continue For
                End If
                Me.hdlCtrlDataCopier.CopyList.Add(
                    New DataStatePair With {.Source = srcNode.Tag, .Destination = destCategory}
                    )
            Next

            ' Show progress and copy list
            Using progressForm As OrganizationProgressForm = New OrganizationProgressForm
                ' Pass itself to form to display progress
                progressForm.ProcedureController = Me.hdlCtrlDataCopier

                ' Injection
                Dim svcContr As ServiceContainer = New ServiceContainer
                ' The progress form is exposed only as IProgressDisplayer, so the controller
                ' reports progress through that service rather than the form type.
                svcContr.AddService(GetType(IProgressDisplayer), progressForm)

                ' Provide data
                Me.hdlCtrlDataCopier.RecordData = Me.hdlCtrlDataLoader.RecordData

                ' Start 
                Me.hdlCtrlDataCopier.Start(svcContr)

                ' Show dialog
                progressForm.ShowDialog(Me)
            End Using

        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{9B9D9E2F-9BE6-47B9-A60B-6060E9D8EE24}")
        End Try
    End Sub
    Private Sub hdlCtrlDataCopier_ProcedureStarted(sender As Object, e As EventArgs)
    End Sub
    ''' <summary>
    ''' ThreadAbortException and OperationCanceledException count as a cancel and show nothing. Any
    ''' other exception adds its message after a blank line, e.g. "Error occured while copying
    ''' ElvaRia data." + CRLF + CRLF + message. Args without an exception show the generic text.
    ''' </summary>
    Private Sub hdlCtrlDataCopier_ProcedureAborted(sender As Object, e As EventArgs)
        Dim errMsg As String = "Error occured while copying ElvaRia data."
        If e IsNot Nothing AndAlso TypeOf e Is CvEventArgs Then
            Dim cve As CvEventArgs = e
            If cve.Exception IsNot Nothing Then
                If TypeOf cve.Exception Is Threading.ThreadAbortException OrElse
                    TypeOf cve.Exception Is OperationCanceledException Then
                    errMsg = Nothing
                Else
                    errMsg = String.Format("{0}{1}{1}{2}", errMsg, vbCrLf, cve.Message)
                End If
            End If
        End If

        If Not String.IsNullOrEmpty(errMsg) Then
            CvUiUtil.ShowMessage(Me, errMsg, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If
    End Sub
    Private Sub hdlCtrlDataCopier_ProcedureFinished(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' A copied category gets a new node in both trees, while a copied record gets one only in the
    ''' source tree. e.Destination is the parent category that the copy was placed under.
    ''' </summary>
    Private Sub hdlCtrlDataCopier_DataCopied(sender As Object, e As DataStateChangedEventArgs)
        If e Is Nothing OrElse e.Data Is Nothing OrElse e.Source Is Nothing OrElse e.Destination Is Nothing Then
            Return
        End If

        If TypeOf e.Data Is CvCategory Then
            Dim category As CvCategory = e.Data
            Me.AddCategoryNodeInSourceTree(category, e.Destination)
            Me.AddCategoryNodeInDestinationTree(category, e.Destination)
        ElseIf TypeOf e.Data Is CvdvRecord Then
            Dim record As CvdvRecord = e.Data
            Me.AddRecordNodeInSourceTree(record, e.Destination)
        End If

    End Sub
    ''' <summary>
    ''' Adds one category node under the destination's node and maps it. Map.Add throws if the
    ''' category already has a node, and the lookup throws if the destination has none. Only this
    ''' single node is created; the category's children get no nodes here.
    ''' </summary>
    Private Sub AddCategoryNodeInSourceTree(newCategory As CvCategory, destinationCategory As CvCategory)
        If Me.tvSourceContent.InvokeRequired Then
            Me.tvSourceContent.Invoke(New Action(Of CvCategory, CvCategory)(AddressOf Me.AddCategoryNodeInSourceTree), newCategory, destinationCategory)
            Return
        End If

        Me.tvSourceContent.BeginUpdate()

        ' Create the new node
        Dim newNode As TreeNode = Me.CreateCategoryTreeNode(newCategory)
        Me.sourceCategoryNodeList.Add(newCategory, newNode)

        ' The parent node under which the new node is added
        Dim parentNode As TreeNode = Me.sourceCategoryNodeList(destinationCategory)
        parentNode.Nodes.Add(newNode)
        parentNode.Expand()

        Me.tvSourceContent.EndUpdate()

    End Sub
    ''' <summary>
    ''' Mirror of AddCategoryNodeInSourceTree for the destination tree and its map.
    ''' </summary>
    Private Sub AddCategoryNodeInDestinationTree(newCategory As CvCategory, destinationCategory As CvCategory)
        If Me.tvDestCategory.InvokeRequired Then
            Me.tvDestCategory.Invoke(New Action(Of CvCategory, CvCategory)(AddressOf Me.AddCategoryNodeInDestinationTree), newCategory, destinationCategory)
            Return
        End If

        Me.tvDestCategory.BeginUpdate()

        ' Create new node
        Dim newNode As TreeNode = Me.CreateCategoryTreeNode(newCategory)
        Me.destinationCategoryNodeList.Add(newCategory, newNode)

        ' The parent node under which the new node is added
        Dim parentNode As TreeNode = Me.destinationCategoryNodeList(destinationCategory)
        parentNode.Nodes.Add(newNode)
        parentNode.Expand()

        Me.tvDestCategory.EndUpdate()
    End Sub
    ''' <summary>
    ''' The record node is added under the destination category without checking contentSelection.
    ''' Records are not put in any map, so nothing else needs updating.
    ''' </summary>
    Private Sub AddRecordNodeInSourceTree(record As CvdvRecord, destinationCategory As CvCategory)
        If Me.tvSourceContent.InvokeRequired Then
            Me.tvSourceContent.Invoke(New Action(Of CvdvRecord, CvCategory)(AddressOf Me.AddRecordNodeInSourceTree), record, destinationCategory)
            Return
        End If

        Me.tvSourceContent.BeginUpdate()

        ' Create the new node
        Dim newNode As TreeNode = Me.CreateRecordTreeNode(record)

        ' The parent node under which the new node is added
        Dim parentNode As TreeNode = Me.sourceCategoryNodeList(destinationCategory)
        parentNode.Nodes.Add(newNode)
        parentNode.Expand()

        Me.tvSourceContent.EndUpdate()
    End Sub

#End Region

#Region "ControllerForLoadData - Data Loader"

    ''' <summary>
    ''' The loader raises only lifecycle events; its results are read afterwards through
    ''' CategoryData and RecordData.
    ''' </summary>
    Private Sub InitializeDataLoader()
        ' Create instance
        Me.hdlCtrlDataLoader = New DataLoader(components)

        AddHandler Me.hdlCtrlDataLoader.ProcedureStarted, AddressOf hdlCtrlDataLoader_ProcedureStarted
        AddHandler Me.hdlCtrlDataLoader.ProcedureAborted, AddressOf hdlCtrlDataLoader_ProcedureAborted
        AddHandler Me.hdlCtrlDataLoader.ProcedureFinished, AddressOf hdlCtrlDataLoader_ProcedureFinished
    End Sub
    ''' <summary>
    ''' HasProgressValue is set to False before the loader starts, so the progress form is told
    ''' there is no progress value to show. Exceptions raised while starting are caught here, while
    ''' failures inside the run arrive through ProcedureAborted.
    ''' </summary>
    Private Sub StartLoadingDataAndShowProgress()
        Try
            ' Show progress while the controller is working
            Using progressForm As OrganizationProgressForm = New OrganizationProgressForm
                ' Pass itself to form to display progress
                progressForm.ProcedureController = Me.hdlCtrlDataLoader
                progressForm.HasProgressValue = False

                ' Start process
                Dim svcContr As ServiceContainer = New ServiceContainer
                svcContr.AddService(GetType(IProgressDisplayer), progressForm)

                Me.hdlCtrlDataLoader.Start(svcContr)

                ' Show form
                progressForm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            ' Load failures are written to the console and shown to the user.
            Console.WriteLine(ex.ToString)
            CvUiUtil.ShowMessage(Me, String.Format("{0}{1}{1}{2}", "Error occured while loading ElvaRia data.", vbCrLf, ex.Message), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End Try
    End Sub
    Private Sub hdlCtrlDataLoader_ProcedureStarted(sender As Object, e As EventArgs)

    End Sub
    ''' <summary>
    ''' Same message rules as the copier's abort handler, with loading text: a thread abort or a
    ''' cancellation shows nothing, and any other exception adds the event's Message after a blank
    ''' line.
    ''' </summary>
    Private Sub hdlCtrlDataLoader_ProcedureAborted(sender As Object, e As EventArgs)
        Dim errMsg As String = "Error occured while loading ElvaRia data."
        If e IsNot Nothing AndAlso TypeOf e Is CvEventArgs Then
            Dim cve As CvEventArgs = e
            If cve.Exception IsNot Nothing Then
                If TypeOf cve.Exception Is Threading.ThreadAbortException OrElse
                    TypeOf cve.Exception Is OperationCanceledException Then
                    errMsg = Nothing
                Else
                    errMsg = String.Format("{0}{1}{1}{2}", errMsg, vbCrLf, cve.Message)
                End If
            End If
        End If

        If Not String.IsNullOrEmpty(errMsg) Then
            CvUiUtil.ShowMessage(Me, errMsg, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If
    End Sub
    ''' <summary>
    ''' Can be raised off the UI thread; BuildSourceTree and BuildDestinationTree marshal
    ''' themselves.
    ''' </summary>
    Private Sub hdlCtrlDataLoader_ProcedureFinished(sender As Object, e As EventArgs)
        Me.BuildTree()
    End Sub

#End Region

#Region "Core Functions - Data Mover"

    ''' <summary>
    ''' DataMoved reports each moved item so its existing node can be moved between parents.
    ''' </summary>
    Private Sub InitializeDataMover()
        ' Create instance
        Me.hdlCtrlDataMover = New DataMover(Me.components)

        AddHandler Me.hdlCtrlDataMover.ProcedureStarted, AddressOf hdlCtrlDataMover_ProcedureStarted
        AddHandler Me.hdlCtrlDataMover.ProcedureAborted, AddressOf hdlCtrlDataMover_ProcedureAborted
        AddHandler Me.hdlCtrlDataMover.ProcedureFinished, AddressOf hdlCtrlDataMover_ProcedureFinished
        AddHandler Me.hdlCtrlDataMover.DataMoved, AddressOf hdlCtrlDataMover_DataMoved
    End Sub
    ''' <summary>
    ''' Validates the selection and builds the moving list the same way the copy does. For a merge,
    ''' the confirmation runs only after the list is built, because ShouldMergingContinue counts
    ''' categories in it. MergeCategories and RecordData are set before Start.
    ''' </summary>
    Private Sub StartMovingDataAndShowProgress(mergeCategories As Boolean)
        Try
            ' Get source
            Dim mgdSrcNodes As ArrayList = Me.tvSourceContent.SelectedNodes
            If mgdSrcNodes Is Nothing OrElse mgdSrcNodes.Count = 0 Then
                MessageBox.Show(Me, "No source content is selected.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If

            ' Get destination
            Dim destNode As TreeNode = Me.tvDestCategory.SelectedNode
            Dim destCategory As CvCategory = Nothing
            If destNode Is Nothing Then
                MessageBox.Show(Me, "No destination category is selected.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            ElseIf destNode.Tag Is Nothing Then
                MessageBox.Show(Me, "No category data is associcated with the destination category.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return
            End If
            destCategory = destNode.Tag

            ' Create list of node pair
            Me.hdlCtrlDataMover.MovingList = New List(Of DataStatePair)
            For Each srcNode As TreeNode In mgdSrcNodes
                ' The pair is created before the Tag check, but untagged nodes skip the Add, so
                ' they never reach the mover.
                Dim pair As DataStatePair = New DataStatePair()
                If srcNode.Tag Is Nothing Then
                    Continue For
                End If
                pair.Source = srcNode.Tag
                pair.Destination = destCategory
                Me.hdlCtrlDataMover.MovingList.Add(pair)
            Next

            ' Declining the prompt returns before anything starts. The list already assigned to
            ' the mover stays in place until the next run replaces it.
            If mergeCategories AndAlso Not Me.ShouldMergingContinue() Then
                Return
            End If

            ' Show progress and move list
            Using progressForm As OrganizationProgressForm = New OrganizationProgressForm
                ' Pass itself to form to display progress
                progressForm.ProcedureController = Me.hdlCtrlDataMover

                ' Injection
                Dim svcContr As ServiceContainer = New ServiceContainer
                svcContr.AddService(GetType(IProgressDisplayer), progressForm)

                ' Provide data
                Me.hdlCtrlDataMover.MergeCategories = mergeCategories
                Me.hdlCtrlDataMover.RecordData = Me.hdlCtrlDataLoader.RecordData

                ' Start 
                Me.hdlCtrlDataMover.Start(svcContr)

                ' Show dialog
                progressForm.ShowDialog(Me)
            End Using

        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{0A76463E-3143-4073-A886-69294758CFA7}")
        End Try

    End Sub
    Private Sub StartMovingDataAndShowProgress()
        Me.StartMovingDataAndShowProgress(False)
    End Sub
    Private Sub StartMergingDataAndShowProgress()
        Me.StartMovingDataAndShowProgress(True)
    End Sub
    ''' <summary>
    ''' Counts each source category plus its direct children, and ignores records. As soon as the
    ''' count passes one, it asks once: No returns False, Yes stops counting and returns True.
    ''' Example: a single category with no children counts 1 and gives no prompt; one category with
    ''' two children counts 3 and prompts; two childless categories prompt when the second is
    ''' reached.
    ''' </summary>
    Private Function ShouldMergingContinue() As Boolean
        ' If the merge list contains more than one category, ask for user's confirmation.
        Dim numOfFolders As Integer = 0
        For Each movePair As DataStatePair In Me.hdlCtrlDataMover.MovingList
            If TypeOf movePair.Source Is CvCategory Then
                numOfFolders += 1
                Dim srcCategory As CvCategory = movePair.Source
                If srcCategory.Children IsNot Nothing Then
                    numOfFolders += srcCategory.Children.Count
                End If
                If numOfFolders > 1 Then
                    If MessageBox.Show(Me, "You are merging more than one category. Do you want to continue?",
                                       Me.Text,
                                       MessageBoxButtons.YesNo,
                                       MessageBoxIcon.Exclamation,
                                       MessageBoxDefaultButton.Button2) = System.Windows.Forms.DialogResult.No Then
                        Return False
                    Else
                        Exit For
                    End If
                End If
            End If
        Next
        Return True
    End Function
    Private Sub hdlCtrlDataMover_ProcedureStarted(sender As Object, e As EventArgs)
    End Sub
    ''' <summary>
    ''' Same message rules as the other abort handlers, with moving text.
    ''' </summary>
    Private Sub hdlCtrlDataMover_ProcedureAborted(sender As Object, e As EventArgs)
        Dim errMsg As String = "Error occured while moving ElvaRia data."
        If e IsNot Nothing AndAlso TypeOf e Is CvEventArgs Then
            Dim cve As CvEventArgs = e
            If cve.Exception IsNot Nothing Then
                If TypeOf cve.Exception Is Threading.ThreadAbortException OrElse
                    TypeOf cve.Exception Is OperationCanceledException Then
                    errMsg = Nothing
                Else
                    errMsg = String.Format("{0}{1}{1}{2}", errMsg, vbCrLf, cve.Message)
                End If
            End If
        End If

        If Not String.IsNullOrEmpty(errMsg) Then
            CvUiUtil.ShowMessage(Me, errMsg, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1)
        End If
    End Sub
    Private Sub hdlCtrlDataMover_ProcedureFinished(sender As Object, e As EventArgs)
    End Sub

    ''' <summary>
    ''' e.Source is the category the item was moved out of and e.Destination the one it went into.
    ''' Category nodes move in both trees, record nodes only in the source tree.
    ''' </summary>
    Private Sub hdlCtrlDataMover_DataMoved(sender As Object, e As DataStateChangedEventArgs)
        If e Is Nothing OrElse e.Data Is Nothing OrElse e.Source Is Nothing OrElse e.Destination Is Nothing Then
            Return
        End If

        If TypeOf e.Data Is CvCategory Then
            Dim category As CvCategory = e.Data
            Me.MoveCategoryNodeInSourceTree(category, e.Source, e.Destination)
            Me.MoveCategoryNodeInDestinationTree(category, e.Source, e.Destination)
        ElseIf TypeOf e.Data Is CvdvRecord Then
            Dim record As CvdvRecord = e.Data
            Me.MoveRecordNodeInSourceTree(record, e.Source, e.Destination)
        End If
    End Sub
    ''' <summary>
    ''' The existing node object is detached from its old parent and re-attached, so its whole
    ''' subtree moves with it. The map entries stay valid because they point at the same node. All
    ''' three categories must already be mapped, or the lookups throw KeyNotFoundException.
    ''' </summary>
    Private Sub MoveCategoryNodeInSourceTree(targetCategory As CvCategory, sourceParentCategory As CvCategory, destinationCategory As CvCategory)
        If Me.tvSourceContent.InvokeRequired Then
            Me.tvSourceContent.Invoke(
                New Action(Of CvCategory, CvCategory, CvCategory)(AddressOf Me.MoveCategoryNodeInSourceTree),
                targetCategory,
                sourceParentCategory,
                destinationCategory
            )
            Return
        End If

        Me.tvSourceContent.BeginUpdate()
        Dim srcNode As TreeNode = Me.sourceCategoryNodeList(targetCategory)
        Dim srcParentNode As TreeNode = Me.sourceCategoryNodeList(sourceParentCategory)
        Dim destNode As TreeNode = Me.sourceCategoryNodeList(destinationCategory)
        srcParentNode.Nodes.Remove(srcNode)
        destNode.Nodes.Add(srcNode)
        destNode.Expand()
        Me.tvSourceContent.EndUpdate()
    End Sub
    ''' <summary>
    ''' Mirror of MoveCategoryNodeInSourceTree for the destination tree and its map.
    ''' </summary>
    Private Sub MoveCategoryNodeInDestinationTree(targetCategory As CvCategory, sourceParentCategory As CvCategory, destinationCategory As CvCategory)
        If Me.tvDestCategory.InvokeRequired Then
            Me.tvDestCategory.Invoke(
                New Action(Of CvCategory, CvCategory, CvCategory)(AddressOf Me.MoveCategoryNodeInDestinationTree),
                targetCategory,
                sourceParentCategory,
                destinationCategory
            )
            Return
        End If

        Me.tvDestCategory.BeginUpdate()
        Dim srcNode As TreeNode = Me.destinationCategoryNodeList(targetCategory)
        Dim srcParentNode As TreeNode = Me.destinationCategoryNodeList(sourceParentCategory)
        Dim destNode As TreeNode = Me.destinationCategoryNodeList(destinationCategory)
        srcParentNode.Nodes.Remove(srcNode)
        destNode.Nodes.Add(srcNode)
        destNode.Expand()
        Me.tvDestCategory.EndUpdate()
    End Sub
    ''' <summary>
    ''' Records are not mapped, so the node is found by identity among the old parent's direct
    ''' children. If none matches, for example because the record's type is filtered out by
    ''' contentSelection, the tree is left unchanged.
    ''' </summary>
    Private Sub MoveRecordNodeInSourceTree(record As CvdvRecord, sourceParentCategory As CvCategory, destinationCategory As CvCategory)
        If Me.tvSourceContent.InvokeRequired Then
            Me.tvSourceContent.Invoke(
                New Action(Of CvdvRecord, CvCategory, CvCategory)(AddressOf Me.MoveRecordNodeInSourceTree),
                record,
                sourceParentCategory,
                destinationCategory
            )
            Return
        End If

        Me.tvSourceContent.BeginUpdate()
        Dim srcParentNode As TreeNode = Me.sourceCategoryNodeList(sourceParentCategory)
        Dim destNode As TreeNode = Me.sourceCategoryNodeList(destinationCategory)
        Dim srcNode As TreeNode = Nothing
        For Each node As TreeNode In srcParentNode.Nodes
            If node.Tag Is record Then
                srcNode = node
                Exit For
            End If
        Next

        If srcNode IsNot Nothing Then
            srcParentNode.Nodes.Remove(srcNode)
            destNode.Nodes.Add(srcNode)
            destNode.Expand()
        End If

        Me.tvSourceContent.EndUpdate()
    End Sub

#End Region

End Class
End Namespace
