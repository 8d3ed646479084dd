' Handles the library tree's context menu for recorded content and shared folders. Selected tree
' nodes carry a CLK, the MediaStoreSubFolder singleton, a shared folder or a category id in their
' Tag, and each menu action branches on that Tag. Moves and merges ask for a target category with
' SelectFolder, find its node through contentNodeList, and then pass the work to the import
' routines. The class also clears up after a failed import, reuses or creates the recorder window,
' and puts the shared-folder root at the top of the tree.
Imports System.Data.OleDb
Imports System.Management
Imports System.ServiceModel
Imports System.Runtime.InteropServices
Imports DigitalVideoRecorder
Imports ElvaRia
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Upload.Forms.ViewModels
Imports ElvaRia.IO
Imports FenviNor
Imports ElvaRia.Library.PdfReportGenerator
Imports ElvaRia.Data.Local
Imports ElvaRia.Player.Ui.Windows
Imports ElvaRia.Upload.Forms

Partial Public Class LibraryMain
    Inherits Form

    Private Sub CLKContextMenuStrip_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles CLKContextMenuStrip.Opening
        ' Visibility comes only from the selected node's Tag: Move shows for a CLK or the store
        ' subfolder, Merge only for the subfolder, and Delete, Edit and Rename only for a CLK.
        ' SelectedNode is read without a null check.
        MoveCLKToolStripMenuItem.Visible = TypeOf libraryTreeView.SelectedNode.Tag Is CLK OrElse _
                                           libraryTreeView.SelectedNode.Tag Is MediaStoreSubFolder.Instance
        MergeCLKToolStripMenuItem.Visible = libraryTreeView.SelectedNode.Tag Is MediaStoreSubFolder.Instance
        DeleteCLKToolStripMenuItem.Visible = TypeOf libraryTreeView.SelectedNode.Tag Is CLK
        EditCLKToolStripMenuItem.Visible = TypeOf libraryTreeView.SelectedNode.Tag Is CLK
        RenameCLKToolStripMenuItem.Visible = TypeOf libraryTreeView.SelectedNode.Tag Is CLK
    End Sub

    Private Sub EditCLKToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles EditCLKToolStripMenuItem.Click

        ' The cast succeeds because the Edit item is only visible when the Tag is a CLK.
        InvokeAdvancedCLKEditForm(CType(libraryTreeView.SelectedNode.Tag, CLK))
    End Sub

    Private Sub RenameCLKToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles RenameCLKToolStripMenuItem.Click
        Try
            ' BeginEdit throws InvalidOperationException when the TreeView has LabelEdit turned
            ' off, so any failure is logged instead of being shown.
            libraryTreeView.SelectedNode.BeginEdit()
        Catch ex As Exception
            GeneralLog.RecordMessage(ex, Nothing, "{39929893-C12C-49EB-AEDD-58120ACABBA0}")
        End Try
    End Sub

    Private Sub MoveCLKToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles MoveCLKToolStripMenuItem.Click

        Dim srcNode = libraryTreeView.SelectedNode

        ' The same menu item serves two node kinds, so the Tag decides between a single-item move
        ' and a whole-folder move.
        If TypeOf srcNode.Tag Is CLK Then
            MoveSingleCLKContent(srcNode)
        ElseIf srcNode.Tag Is MediaStoreSubFolder.Instance Then
            MoveSubfolderCLKContents(srcNode)
        Else
            GeneralLog.RecordMessage(Nothing, "Invalid move operation for the selected item", "{8BA0D643-7261-417F-A253-38D0E5E36564}")
        End If
    End Sub

    Private Sub MoveSingleCLKContent(ByVal srcNode As TreeNode)
        Dim targetCategoryID As Integer = 0
        Dim srcParentNode As TreeNode = Nothing
        Dim srcClkBaseUrl As String = Nothing
        ' The default text is for video, and it is swapped for the audio wording only when the
        ' CLK's object type is Audio.
        Dim selectionDescription As String = "Move video to a library category"

        If srcNode IsNot Nothing Then

            ' The parent and the base URL are captured before the import runs, because the steps
            ' after the import need them to reselect the tree and to clear the store entry.
            srcParentNode = srcNode.Parent

            Dim clk = CType(srcNode.Tag, CLK)

            If clk IsNot Nothing Then
                srcClkBaseUrl = clk.BaseUrl
                If clk.ObjectTypeValue = ElvaRia.Components.CommonFolder.CLK.ObjectTypeID.Audio Then
                    selectionDescription = "Move audio to a library category"
                End If
            End If
        End If

        Using selectionDlg = New SelectFolder(Me) With {.Text = "Move content to"}
            selectionDlg.descriptionLabel.Text = selectionDescription
            selectionDlg.ShowDialog()
            targetCategoryID = selectionDlg.folderID
        End Using

        ' Only a positive folderID counts as a choice, so closing the dialog without picking a
        ' category leaves everything unchanged.
        If targetCategoryID > 0 Then

            ' The chosen id is looked up among the category nodes only (shared folders, packages
            ' and records carry other tags and ids). Nothing when no category node has it.
            Dim globalTargetNode As TreeNode = Nothing
            contentNodeList.TryGetValue(GetLibraryTreeCategoryNodeKey(targetCategoryID), globalTargetNode)

            Dim ds = Me.GetService(Of DirectLibraryDataSource)()

            ' The data source reloads its category content before it is handed to the import.
            ds.LoadCategoryContent()

            ' globalTargetNode may still be Nothing here if no category node has the chosen id,
            ' and it is passed through as it is.
            If ImportCLKToLibrary(srcNode, globalTargetNode, ds) Then
                If srcParentNode IsNot Nothing Then
                    libraryTreeView.SelectedNode = srcParentNode

                    ' Only an item that came from the media store subfolder and has a base URL is
                    ' removed from the local store after a successful import, which makes the copy
                    ' a move. Items moved between categories are not deleted this way.
                    If Not String.IsNullOrEmpty(srcClkBaseUrl) AndAlso _
                        srcParentNode.Tag IsNot Nothing AndAlso _
                        srcParentNode.Tag Is MediaStoreSubFolder.Instance Then
                        DeleteAssetSubjectFromLocalStore(srcClkBaseUrl)
                    End If
                End If
            Else
                ' When the import fails, the selection goes back to the source item.
                libraryTreeView.SelectedNode = srcNode
            End If
        End If
    End Sub

    Private Sub MoveSubfolderCLKContents(ByVal srcNode As TreeNode)
        Dim targetCategoryID As Integer = 0

        ' This dialog works the same way as in the single-item move, but here the whole subfolder
        ' becomes a category under the target.
        Using selectionDlg = New SelectFolder(Me) With {.Text = "Move folder to"}
            selectionDlg.descriptionLabel.Text = "Move this folder to a library category"
            selectionDlg.ShowDialog()
            targetCategoryID = selectionDlg.folderID
        End Using

        If targetCategoryID > 0 Then
            Dim globalTargetNode As TreeNode = Nothing
            contentNodeList.TryGetValue(GetLibraryTreeCategoryNodeKey(targetCategoryID), globalTargetNode)

            MoveCLKFolderToLibrary(srcNode, globalTargetNode)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first child of the target whose Text equals the folder name and whose Tag
    ''' converts to a positive integer (a category). Because AndAlso short-circuits, the Tag is only
    ''' converted for children whose name matches. A matching child with a non-numeric Tag, or a
    ''' Nothing target, throws; the error is logged and Nothing is returned. For example, with
    ''' children "News" (tag 12) and "Sports" (tag 15), the name "Sports" returns the node tagged
    ''' 15.
    ''' </summary>
    Private Function CategoryExists(ByVal srcFolderName As String, ByVal targetCategoryNode As TreeNode) As  _
        TreeNode
        Try
            Return targetCategoryNode.Nodes.Cast(Of TreeNode). _
                FirstOrDefault(Function(n) n.Text = srcFolderName AndAlso CInt(n.Tag) > 0)
        Catch ex As Exception
            GeneralLog.RecordMessage(ex, Nothing, "{0AC25D5B-461D-4E72-944E-77A7C53F2A95}")

        End Try

        Return Nothing
    End Function

    ''' <summary>
    ''' A category is only created under a node with the green open or closed category image. The
    ''' new category copies the parent's access permission and is typed as Video. A parent Tag that
    ''' is not numeric, or an id of zero or less, gives Nothing.
    ''' </summary>
    Private Function CreateNewCategory(ByVal parentNode As TreeNode, ByVal categoryName As String) As TreeNode

        Dim parentID As Integer

        Try
            parentID = CInt(parentNode.Tag)
            If parentNode.ImageIndex = ElvaRia.CvImageList.ImageIndexes.GreenOpen OrElse
                    parentNode.ImageIndex = ElvaRia.CvImageList.ImageIndexes.GreenClose Then
                Dim ds = Me.GetService(Of DirectLibraryDataSource)()
                Dim accessPerm As Integer = ds.GetCategoryPermission(parentID)
                Dim newCategoryID As Integer = ds.AddNewCategory(parentID, categoryName, accessPerm, ElvaRia.Components.CommonFolder.CLK.ObjectTypeID.Video)
                If newCategoryID > 0 Then
                    ' AddCategoryNode is given contentNodeList so later id lookups can find the
                    ' new node.
                    Return AddCategoryNode(contentNodeList, parentNode, newCategoryID, categoryName)
                End If
            End If

        Catch ex As Exception
            GeneralLog.RecordMessage(ex, Nothing, "{03BC4D66-EDEA-4570-849A-7C4F170C0133}")
        End Try

        Return Nothing
    End Function

    Private Sub MoveCLKFolderToLibrary(ByVal srcNode As TreeNode, ByVal targetNode As TreeNode)
        Dim destinationNode As TreeNode = Nothing

        ' A same-named category that already exists is reused, so moving a folder twice merges
        ' into one category instead of creating duplicates.
        Dim foundNode As TreeNode = CategoryExists(srcNode.Text, targetNode)
        If foundNode IsNot Nothing Then
            destinationNode = foundNode
        Else
            'we need to create a new category in the targetNode
            destinationNode = CreateNewCategory(targetNode, srcNode.Text)
        End If

        ' If the target node was missing or the category could not be created, destinationNode is
        ' Nothing and the user is told before any import starts.
        If destinationNode Is Nothing Then
            MessageBox.Show(Me, String.Format("Unable to move this folder to the library.{0}{0}Please make sure the destination category exists in the library and then try again.", Environment.NewLine), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return
        End If
        ImportBulkMediaStoreContentsToLibrary(srcNode, destinationNode)
    End Sub

    ''' <summary>
    ''' Unlike Move, Merge imports the folder's items straight into the chosen category and creates
    ''' no subcategory named after the folder.
    ''' </summary>
    Private Sub MergeCLKToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
        Handles MergeCLKToolStripMenuItem.Click
        Dim srcNode = libraryTreeView.SelectedNode
        Dim targetCategoryID = 0
        Using selectionDlg = New SelectFolder(Me) With {.Text = "Merge to"}
            selectionDlg.descriptionLabel.Text = "Merge all videos in this folder to a library category"
            selectionDlg.ShowDialog()
            targetCategoryID = selectionDlg.folderID
        End Using

        If targetCategoryID > 0 Then
            Dim globalTargetNode As TreeNode = Nothing
            contentNodeList.TryGetValue(GetLibraryTreeCategoryNodeKey(targetCategoryID), globalTargetNode)

            ' As with Move, globalTargetNode can be Nothing if the chosen id has no category node.
            ImportBulkMediaStoreContentsToLibrary(srcNode, globalTargetNode)
        End If

    End Sub

    Private Sub RefreshCLKToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles RefreshCLKToolStripMenuItem.Click
        RefreshTreeViewInThread()
    End Sub

    Private Sub DeleteCLKToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles DeleteCLKToolStripMenuItem.Click

        DeleteWorkingFolderItem()
    End Sub

    ''' <summary>
    ''' Only children of the first node under the first root are searched, matched by their numeric
    ''' Tag against the event's FolderId. If nothing matches, the event is ignored.
    ''' </summary>
    Private Sub RemoteServiceAdded(ByVal sender As Object, ByVal e As ElvaRia.Components.CommonFolder.CLKAddedEventArgs)

        Dim parentNode = libraryTreeView.Nodes(0).Nodes(0).Nodes.Cast(Of TreeNode)().
            Where(Function(n) CInt(n.Tag) = e.FolderId).FirstOrDefault
        If parentNode IsNot Nothing Then
            Dim folder = CType(parentNode.Tag, IFolder)
            Dim clkFilePath = LongPath.Combine(DataPath, "Shared", folder.Path, e.FileName)
            Dim CLK = ElvaRia.Components.CommonFolder.CLK.LoadXml(clkFilePath)
            CLK.BaseUrl = clkFilePath
            AddCLK(folder, CLK)
        End If
    End Sub

    Private Sub LibraryMain_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The remote service is uninitialized when the form closes, which ends the shared-folder
        ' notifications that drive RemoteServiceAdded.
        RemoteService.Instance.UninitializeService()
    End Sub

    ''' <summary>
    ''' True for any shared folder, the shared root singleton or a CLK item. A Nothing node or a
    ''' Nothing Tag gives False.
    ''' </summary>
    Private Function IsWorkingFolderNode(ByVal node As TreeNode) As Boolean
        If node IsNot Nothing AndAlso node.Tag IsNot Nothing Then
            If TypeOf node.Tag Is IFolder OrElse node.Tag Is RootFolder.Instance OrElse TypeOf node.Tag Is CLK Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Both conditions must hold: the home manager setting is enabled and the licence list contains
    ''' the "LibraryHd+" product key.
    ''' </summary>
    Private Function IsLibraryHdAvailable() As Boolean
        If ElvaRia.Settings.Default.EnableHomeManager Then
            Return ProductLicenceManager.ProductList.ContainsKey("LibraryHd+")
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Copies the activation file from the library server's executable folder into the database
    ''' folder only if the database folder has none yet, so an existing licence is never
    ''' overwritten. Any failure is swallowed.
    ''' </summary>
    Private Sub CopyLicenceFromExecutablePath()
        Try
            Using cvNet = New FenviNor.CvNetEx()

                Dim licenceFileName = "activation.cvlic"
                Dim licenceFilePath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(LibraryDatabasePath), licenceFileName)

                If Not System.IO.File.Exists(licenceFilePath) Then
                    Dim licenceFileInCoreAppExecutionPath = System.IO.Path.Combine(cvNet.GetLibraryServerExecutableDirPath(),
                                                                            licenceFileName)

                    If (System.IO.File.Exists(licenceFileInCoreAppExecutionPath)) Then
                        System.IO.File.Copy(licenceFileInCoreAppExecutionPath, licenceFilePath)
                    End If
                End If

            End Using
        Catch ex As Exception
            ' nop
        End Try
    End Sub

    ''' <summary>
    ''' Removes what a partly imported video left behind. First it collects file names from the
    ''' chapter, resource and cover image rows and deletes those files, and then it deletes the
    ''' rows. The files must go first, because their names exist only in those rows. The two Try
    ''' blocks are independent, so the rows are deleted even if the file phase fails.
    ''' </summary>
    Private Sub DeleteVideoForIncompletedClkImportation(ByVal videoRecordId As Integer)

        Dim SQL As String
        ' Chapters
        SQL = "SELECT ID, FileExtension FROM CV_VideoChapters WHERE VideoID = " & CStr(videoRecordId) & ";"
        Dim SQL2 As String
        ' resources
        SQL2 = "SELECT ID, Filename FROM CV_Resources WHERE VideoID = " & CStr(videoRecordId) & ";"

        Dim SQL3 As String

        'Thumbnail folders SQL3.
        SQL3 = "SELECT CoverImageFile FROM CV_Videos WHERE ID = " & CStr(videoRecordId) & ";"

        Try
            Dim oDB As New Database
            Dim cn As OleDbConnection = oDB.GetConnection
            Dim oCmd As New OleDbCommand(SQL, cn)
            oCmd.CommandTimeout = 30

            Dim oDA As New OleDbDataAdapter
            oDA.SelectCommand = oCmd

            Dim oDS As New DataSet

            ' DataAdapter.Fill opens the connection itself when it is closed and closes it again,
            ' so no explicit Open is needed before each query.
            oDA.Fill(oDS, "Chapters")
            Dim oDR As DataRow
            Dim sOtherExts As String

            ' Each row has its own Try so one locked or missing file does not stop the rest. Paths
            ' are built by plain concatenation: chapter ID 57 with extension ".mp4" gives DataPath
            ' & "Files\57.mp4", so DataPath needs a trailing separator.
            For Each oDR In oDS.Tables("Chapters").Rows
                Try

                    If System.IO.File.Exists(DataPath & "Files\" & oDR("ID") & oDR("FileExtension")) Then
                        ' Clearing the attributes first matters because File.Delete throws on
                        ' read-only files.
                        System.IO.File.SetAttributes(DataPath & "Files\" & oDR("ID") & oDR("FileExtension"), System.IO.FileAttributes.Normal)

                        System.IO.File.Delete(DataPath & "Files\" & oDR("ID") & oDR("FileExtension"))
                    End If

                    ' Clean up other file types...
                    sOtherExts = ""
                    ' Each chapter may also have a subtitle named <chapter ID>.srt in the
                    ' Subtitles folder.
                    sOtherExts = DataPath & "Subtitles\" & oDR("ID") & ".srt"
                    If System.IO.File.Exists(sOtherExts) Then
                        System.IO.File.SetAttributes(sOtherExts, System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(sOtherExts)
                    End If
                Catch Ex As Exception
                    GeneralLog.RecordMessage(Ex, Nothing, "{1B8EA16F-C118-4030-8687-B6EDDE54C4B3}")
                End Try
            Next

            oDS.Dispose()
            oDA.Dispose()
            ' The connection is shared by all three queries, so closing it here lets the next Fill
            ' open it fresh.
            oCmd.Connection.Close()
            oCmd.Dispose()

            'delete resources
            Dim oCmd2 As New OleDbCommand(SQL2, cn)
            oCmd2.CommandTimeout = 30
            Dim oDA2 As New OleDbDataAdapter
            oDA2.SelectCommand = oCmd2

            Dim oDS2 As New DataSet
            oDA2.Fill(oDS2, "Resources")
            Dim oDt As DataTable = oDS2.Tables("Resources")
            Dim oDR2 As DataRow
            For Each oDR2 In oDt.Rows
                Try

                    ' Resource files are stored as <resource ID><original file name>, for example
                    ' ID 8 with "notes.pdf" gives Resources\8notes.pdf.
                    If System.IO.File.Exists(DataPath & "Resources\" & oDR2("ID") & oDR2("Filename")) Then
                        System.IO.File.SetAttributes(DataPath & "Resources\" & oDR2("ID") & oDR2("Filename"), System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(DataPath & "Resources\" & oDR2("ID") & oDR2("Filename"))
                    End If

                Catch Ex As Exception
                    GeneralLog.RecordMessage(Ex, Nothing, "{4E110AFD-B227-4C3F-A48D-FAFA9F3EC2F6}")
                End Try
            Next

            oDS2.Dispose()
            oDA2.Dispose()
            oCmd2.Connection.Close()
            oCmd2.Dispose()

            'delete Thumbnail
            Dim oCmd3 As New OleDbCommand(SQL3, cn)
            oCmd3.CommandTimeout = 30
            Dim oDA3 As New OleDbDataAdapter
            oDA3.SelectCommand = oCmd3

            Dim oDS3 As New DataSet
            oDA3.Fill(oDS3, "Images")
            Dim oDt2 As DataTable = oDS3.Tables("Images")
            Dim oDR3 As DataRow
            For Each oDR3 In oDt2.Rows
                Try
                    ' DBNull and blank cover names are skipped so that the CoverImages folder
                    ' itself is never used as a target.
                    If oDR3("CoverImageFile") IsNot DBNull.Value AndAlso oDR3("CoverImageFile").ToString.Trim(" "c) <> "" AndAlso System.IO.File.Exists(DataPath & "CoverImages\" & oDR3("CoverImageFile")) Then
                        System.IO.File.SetAttributes(DataPath & "CoverImages\" & oDR3("CoverImageFile"), System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(DataPath & "CoverImages\" & oDR3("CoverImageFile"))
                    End If
                Catch ex As Exception
                    GeneralLog.RecordMessage(ex, Nothing, "{7AE5796A-C810-4600-B3A9-9BC07E776CD2}")
                End Try
            Next
            oDS3.Dispose()
            oDA3.Dispose()
            oCmd3.Connection.Close()
            oCmd3.Dispose()

            cn.Close()
            cn.Dispose()
            cn = Nothing
        Catch Ex As Exception
            GeneralLog.RecordMessage(Ex, Nothing, "{6B1FA26A-42EE-43C8-8D5A-F62AA7F31638}")
        End Try

        Try
            ' The deletes run in the order videos, resources, chapters, and all share one Try. If
            ' one fails, the ones after it are skipped.
            Dim SQL_V As String = "DELETE FROM CV_Videos WHERE ID = " & CStr(videoRecordId) & ";"
            Dim SQL_R As String = "DELETE FROM CV_Resources WHERE VideoID = " & CStr(videoRecordId) & ";"
            Dim SQL_C As String = "DELETE FROM CV_VideoChapters WHERE VideoID = " & CStr(videoRecordId) & ";"

            Dim oDB As New Database
            Dim cn As OleDbConnection = oDB.GetConnection

            Dim oCmd As New OleDbCommand(SQL_V, cn)
            ' Each command opens and closes the shared connection itself, because the connection
            ' from GetConnection is used here without being opened first.
            oCmd.Connection.Open()
            oCmd.ExecuteNonQuery()
            oCmd.Connection.Close()
            oCmd.Dispose()

            Dim oCmd2 As New OleDbCommand(SQL_R, cn)
            oCmd2.Connection.Open()
            oCmd2.ExecuteNonQuery()
            oCmd2.Connection.Close()
            oCmd2.Dispose()

            Dim oCmd3 As New OleDbCommand(SQL_C, cn)
            oCmd3.Connection.Open()
            oCmd3.ExecuteNonQuery()
            oCmd3.Connection.Close()
            oCmd3.Dispose()

        Catch ex As Exception
            GeneralLog.RecordMessage(ex, Nothing, "{77A0D741-A320-4ADD-ACB2-3BE95AB0FDAD}")
        End Try
    End Sub

    ''' <summary>
    ''' Nothing or empty paths and missing files are silently ignored. Read-only files are unlocked
    ''' before deletion, and errors are logged.
    ''' </summary>
    Private Sub DeleteFile(ByVal filePath As String)
        Try
            If String.IsNullOrEmpty(filePath) Then
                Return 'just do nothing
            End If
            If System.IO.File.Exists(filePath) Then
                System.IO.File.SetAttributes(filePath, System.IO.FileAttributes.Normal)
                System.IO.File.Delete(filePath)
            End If
        Catch ex As Exception
            GeneralLog.RecordMessage(ex, Nothing, "{93926383-8A87-42A3-BF03-793F6D0CC607}")
        End Try
    End Sub

    ''' <summary>
    ''' An existing recorder window that is not disposed is restored from minimized and brought
    ''' forward, and newInstance is False. If that window is still shutting down, the user is warned
    ''' and Nothing is returned without setting newInstance. Otherwise a new recorder is built for
    ''' categoryID and newInstance is True.
    ''' </summary>
    Private Function CreateDVR(ByVal categoryID As Integer, ByRef newInstance As Boolean) As CDVRMultipleCaptureDevices
        If Not IsDVRDisposed(cdvrApp) Then
            If cdvrApp.WindowState = FormWindowState.Minimized Then
                cdvrApp.WindowState = FormWindowState.Normal
            End If

            cdvrApp.Activate()
            cdvrApp.BringToFront()

            If cdvrApp.IsClosingDVR Then
                MsgBox(String.Format("{0} has detected that the ElvaRia Digital Video Recorder is still in shutdown mode.", Me.Text) & vbCrLf & vbCrLf &
                                                      "Please try reopening the ElvaRia Digital Video Recorder in a few moments.", MsgBoxStyle.Exclamation, Me.Text)

                Return Nothing
            End If

            newInstance = False

            Return cdvrApp
        End If

        newInstance = True
        Return New CDVRMultipleCaptureDevices(Me, categoryID, DataPath, LibraryDatabasePath, isLocalManager, serverIP)
    End Function

    Private Sub AddShareFolders(ByVal globalRootNode As TreeNode)
        ' The shared root is added only when at least one shared folder is enabled. Inserting at
        ' index 0 puts it above the category nodes.
        If _sharedFolders.Where(Function(f) f.IsEnabled).Count() > 0 Then

            Dim sharedRootFolder = New TreeNode With _
                {
                    .Text = RootFolder.Instance.Name,
                    .Tag = RootFolder.Instance,
                    .ImageIndex = CvImageList.ImageIndexes.Share,
                    .SelectedImageIndex = CvImageList.ImageIndexes.Share
                }

            globalRootNode.Nodes.Insert(0, sharedRootFolder)

            LoadShareFolderItems(globalRootNode)
        End If
    End Sub

    Private Sub AddShareFolders(ByVal globalRootNode As TreeNode, ByVal displayer As SingleDataProcessDisplayer)
        If _sharedFolders.Where(Function(f) f.IsEnabled).Count() > 0 Then

            Dim sharedRootFolder As TreeNode = Nothing

            ' In this overload the node is built and inserted inside Dispatch, while
            ' LoadShareFolderItems runs outside it. By the time loading starts, sharedRootFolder
            ' has been added to globalRootNode.
            Dispatch(Sub()
                         sharedRootFolder = New TreeNode With _
                             {
                                 .Text = RootFolder.Instance.Name,
                                 .Tag = RootFolder.Instance,
                                 .ImageIndex = CvImageList.ImageIndexes.Share,
                                 .SelectedImageIndex = CvImageList.ImageIndexes.Share
                             }

                         globalRootNode.Nodes.Insert(0, sharedRootFolder)
                     End Sub)

            LoadShareFolderItems(globalRootNode)
        End If
    End Sub

End Class
