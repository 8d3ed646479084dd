' Handles drops on the library tree and picks one of three paths by what was dragged: a tree node
' tagged with a CLK object, the MediaStoreSubFolder node, or else either files from the shell or
' an ordinary library node. A CLK drop onto a numbered folder imports the package through
' DirectLibraryDataSource and, if the node came from the media-store subfolder, deletes its local
' store copy. Shell drops import directories on a background worker with a progress form, start at
' most one package importer for .clk files, and transcode audio and video files into new packages.
' Node-to-node moves update records or categories in the data source, push permissions down for
' category moves, and then re-parent the tree node. Every target rule depends on the destination
' node's image index and on the folder ID parsed from its Tag.
Imports System.IO
Imports System.ServiceModel
Imports ElvaRia
Imports ElvaRia.CvControls.ControlExtension
Imports ElvaRia.CvControls.Classes
Imports ElvaRia.Data.Local
Imports ElvaRia.Workspace.Components
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Upload.Manager
Imports FenviNor
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Exchange.Components
Imports DigitalVideoRecorder
Imports ElvaRia.Upload.Components
Imports ElvaRia.Components.ProfileManager
Imports ElvaRia.CvControls.Classes.Utilities
Imports ElvaRia.CvIO.FileVersion
Imports ElvaRia.PlayerComponent
Imports ElvaRia.Library.Components.Wcf
Imports ElvaRia.LearningObject
Imports ElvaRia.Library.Components
Imports ElvaRia.CvIO
Imports CalnoRex
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Library.Api.Interfaces
Imports ElvaRia.Library.DownloadService
Imports ElvaRia.Library.DownloadService.Ui.Classic
Imports ElvaRia.Library.Components.Client


Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ILibraryTreeView, IServiceProvider

#Region "Class Member Declarations"
    'Class Constants

    Private Const MAX_PATH As Integer = 250 'Please see http://msdn.microsoft.com/en-us/library/windows/desktop/ms683188(v=vs.85).aspx

#End Region
 
    ''' <summary>
    ''' Drop handler for libraryTreeView. It finds the node under the drop point, vets it as a
    ''' target, and then branches on the drag payload. Several rejections end the whole handler with
    ''' Exit Sub rather than skipping one item, so the order of checks decides how much of a
    ''' multi-file drop gets processed.
    ''' </summary>
    Private Sub libraryTreeView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles libraryTreeView.DragDrop
        ' DragEventArgs reports screen coordinates, and GetNodeAt expects client coordinates.
        ' Without this conversion the hit test would land on the wrong node or on none.
        Dim mPoint As Point = libraryTreeView.PointToClient(New Point(e.X, e.Y))
        Dim destinationNode As TreeNode = libraryTreeView.GetNodeAt(mPoint)
        ' Stays 0 when the drop lands on empty space or on a node whose Tag does not parse. The
        ' CLK branch treats 0 as "ignore the drop", and the file import writes it unchanged as the
        ' new package's CategoryID.
        Dim destinationFolderId As Integer = 0

        If Not destinationNode Is Nothing AndAlso Not destinationNode.Tag Is Nothing Then
            ' A working-folder node refuses every kind of drop before any payload is examined.
            If IsWorkingFolderNode(destinationNode) Then Exit Sub
            ' A node whose SelectedImageIndex is 0, 3, 4, 5 or 6 is an item, not a folder. A drop
            ' onto one is logged and abandoned here. Later checks in this handler use ImageIndex
            ' instead of SelectedImageIndex.
            If destinationNode.SelectedImageIndex = 0 Or destinationNode.SelectedImageIndex = 3 Or destinationNode.SelectedImageIndex = 4 Or destinationNode.SelectedImageIndex = 5 Or destinationNode.SelectedImageIndex = 6 Then
                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Moving item to another video object including video, audio, image, learning object and podcast object in ElvaRia is not permitted.", "{4BE28AC0-78DF-4624-8E6B-B63D63539E1C}")
                Exit Sub
            End If
            ' The TryParse result is ignored. A Tag of "12" gives folder 12, and any Tag that does
            ' not parse leaves the 0 set above.
            Integer.TryParse(destinationNode.Tag, destinationFolderId)
        End If

        
        ' GetData returns Nothing when the drag carries no TreeNode, as with a file drop from the
        ' shell. Such drops fail both tests below and reach the final Else.
        Dim draggedNode As TreeNode = DirectCast(e.Data.GetData(GetType(TreeNode)), TreeNode)
        If draggedNode IsNot Nothing AndAlso TypeOf draggedNode.Tag Is CLK Then

            ' Only a positive folder ID is a valid target. CLK drops onto empty space or onto a
            ' node with a non-numeric Tag are silently ignored.
            If destinationFolderId > 0 Then

                ' The BaseUrl and the original parent are captured before ImportCLKToLibrary runs,
                ' so the cleanup after a successful import works from values taken before the
                ' import.
                Dim originalCloudID As String = Nothing
                Dim draggedParentNode As TreeNode = draggedNode.Parent

                'Retrieve base url - cloud id
                Dim clkSource As CLK = DirectCast(draggedNode.Tag, CLK)
                If Not clkSource Is Nothing Then
                    originalCloudID = clkSource.BaseUrl
                End If

                Dim datasource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                ' The category content is reloaded first, so the data source passed to
                ' ImportCLKToLibrary reflects the current categories.
                datasource.LoadCategoryContent()
                ' On success the selection moves to the node's former parent. On failure the
                ' dragged node is reselected.
                If ImportCLKToLibrary(draggedNode, destinationNode, datasource) Then
                    If Not draggedParentNode Is Nothing Then
                        libraryTreeView.SelectedNode = draggedParentNode
                        ' The local store copy is deleted only when the parent is the
                        ' MediaStoreSubFolder singleton (a reference test with Is) and a non-empty
                        ' BaseUrl was found. CLK nodes imported from any other parent keep their
                        ' local asset.
                        If Not String.IsNullOrEmpty(originalCloudID) AndAlso Not draggedParentNode.Tag Is Nothing AndAlso draggedParentNode.Tag Is MediaStoreSubFolder.Instance Then
                            DeleteAssetSubjectFromLocalStore(originalCloudID)
                        End If
                    End If
                Else
                    libraryTreeView.SelectedNode = draggedNode
                End If

            End If
        ElseIf Not draggedNode Is Nothing AndAlso draggedNode.Tag Is MediaStoreSubFolder.Instance Then
            Dim mediaStoreConversionForm As New frmCustomDialogWindow
            ' The dialog object already exists at this point, but with no destination node nothing
            ' is shown and the drop is ignored.
            If destinationNode Is Nothing Then Exit Sub
            ' A destination with image index 2 opens the same dialog with its merge option
            ' disabled.
            If destinationNode.ImageIndex = 2 Then mediaStoreConversionForm.DisableMerge()
            Dim mediaStoreConversionResult As DialogResult = mediaStoreConversionForm.ShowDialog()
            ' Cancel aborts, OK bulk-imports the subfolder's contents, and Yes moves the folder as
            ' a whole. Any other result falls out of the Select and does nothing.
            Select Case mediaStoreConversionResult
                Case DialogResult.Cancel
                    Exit Sub
                Case DialogResult.OK
                    ImportBulkMediaStoreContentsToLibrary(draggedNode, destinationNode)
                Case DialogResult.Yes
                    MoveCLKFolderToLibrary(draggedNode, destinationNode)
            End Select
        Else
            ' A shell drop carries FileDrop data, a string array of full paths that can mix files
            ' and directories.
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim fileNames As System.Array = e.Data.GetData(DataFormats.FileDrop)
                ' A copy of every dropped path is passed to CreatePackageFileImporter, so a
                ' package import can see the whole drop and not only the current .clk file.
                Dim lstFileNames As New List(Of String)(CType(fileNames, String()))
                ' Each path is handled inside its own Try, so an exception on one path is logged
                ' and the loop moves on. An Exit Sub from a rejected target, a declined directory
                ' prompt or an unsupported format ends the whole batch instead.
                For i As Integer = 0 To fileNames.Length - 1
                    Dim fileName As String = CStr(fileNames(i))
                    Dim isDirectory As Boolean = False
                    Try
                        If String.IsNullOrEmpty(fileName) Then Continue For

                        isDirectory = Directory.Exists(fileName)
                        ' Image index 1 or 8 accepts files and directories, and index 2 accepts
                        ' directories only. Any other target ends the handler at the first path.
                        ' Selecting the destination here also supplies the folder name shown in
                        ' the directory prompt.
                        If destinationNode.ImageIndex = 1 OrElse destinationNode.ImageIndex = 8 OrElse (isDirectory And destinationNode.ImageIndex = 2) Then
                            libraryTreeView.SelectedNode = destinationNode
                        Else
                            Exit Sub
                        End If

                        If isDirectory Then
                            Dim dirInfo As DirectoryInfo = New DirectoryInfo(fileName)
                            ' Yes starts a background import. No ends the handler, so any paths
                            ' dropped after this directory are not processed.
                            Select Case MessageBox.Show("This will import all the contents including sub-directories in '" + dirInfo.Name + "' into '" + libraryTreeView.SelectedNode.Text + "'. Any file(s) requiring conversion will be done automatically." + Environment.NewLine + Environment.NewLine + "Are you sure you want to continue?", "Import directory", MessageBoxButtons.YesNo, MessageBoxIcon.Information)
                                Case DialogResult.Yes
                                    Dim datasource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                                    ' Counts files recursively and skips hidden ones. For example,
                                    ' five files with one hidden give 4, which sizes the progress
                                    ' form. A count of 0 only reports the empty directory.
                                    Dim fileCount As Integer = dirInfo.EnumerateFiles("*", SearchOption.AllDirectories).Where(Function(f) Not f.Attributes.HasFlag(FileAttributes.Hidden)).Count
                                    If fileCount = 0 Then
                                        MessageBox.Show("The directory '" + dirInfo.Name + "' has no file to import.", "No files", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    Else
                                        ' The progress form is shown non-modally, and the worker
                                        ' receives dirInfo, destinationNode and the form in that
                                        ' order as its argument array. The handler does not wait,
                                        ' so each dropped directory gets its own concurrent
                                        ' worker.
                                        Dim fileImportProgressForm As New frmDVRMultipleVideoTranscodingProgressAndLog(fileCount)
                                        Dim STARTED_MESSAGE As String = "=============== IMPORTING STARTED ==============="
                                        Log.LoggerManager(Of ImportLogger).RecordMessage(Nothing, STARTED_MESSAGE, "{A4873F53-17AD-4E2F-BBD8-A4C5B4AC6F14}")
                                        fileImportProgressForm.WriteToLog(STARTED_MESSAGE)
                                        ShowChildForm(fileImportProgressForm, False)
                                        Dim importWorker As New System.ComponentModel.BackgroundWorker
                                        AddHandler importWorker.DoWork, AddressOf BackgroundWorkerForDirectoriesImport_DoWork
                                        AddHandler importWorker.RunWorkerCompleted, AddressOf BackgroundWorkerForDirectoriesImport_RunWorkerCompleted
                                        importWorker.RunWorkerAsync(New Object() {dirInfo, destinationNode, fileImportProgressForm})
                                    End If
                                Case DialogResult.No
                                    Exit Sub
                            End Select
                            ' Directories skip the per-file length, existence and format checks
                            ' below.
                            Continue For
                        End If

                        ' Paths longer than MAX_PATH (250 characters) are rejected one at a time
                        ' with a message, and the loop continues with the next path.
                        If fileName.Length > MAX_PATH Then
                            Dim message As String = "The file path is too long. Please trim its filename or copy its parent directory to a shorter path."
                            Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, message, "{A9DF42F2-9227-4258-8A72-0091AE105200}")
                            MsgBox(message, MsgBoxStyle.Critical, DefaultApplicationTitle)
                            Continue For
                        End If

                        ' A path that is neither an existing directory nor an existing file is
                        ' only logged, with no message to the user.
                        If Not File.Exists(fileName) Then
                            Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("The given file does not exist. File Path: {0}", fileName), "{C6F581E5-AF52-41F9-9748-F4B555BDF621}")
                            Continue For
                        End If

                        Dim fileInformation As FileInfo = New FileInfo(fileName)
                        ' The extension is lowercased, so ".MP4" and ".mp4" get the same format
                        ' check and the later .clk, .mp3 and .m4a comparisons match regardless of
                        ' case.
                        Dim videoExt As String = fileInformation.Extension.ToLower

                        ' An extension outside the supported list shows that list and ends the
                        ' handler, leaving any remaining files unprocessed. A .clk file must also
                        ' pass this check to reach the package branch.
                        If Not DigitalVideoRecorder.PlaybackInfo.IsValidCVVideo(videoExt) Then
                            Dim acceptedList As String = Nothing
                            acceptedList = String.Format("This video is not of a format accepted by the ElvaRia Video Importer.{0}{0}Please use a digital video conversion tool to convert this video into either:{0}{0}", vbCrLf)

                            For Each mediaType As String In DigitalVideoRecorder.PlaybackInfo.GetCVSupportedFileList()
                                acceptedList &= " - " & mediaType & vbCrLf
                            Next

                            MsgBox(acceptedList, MsgBoxStyle.Information, DefaultApplicationTitle)
                            Exit Sub
                        End If

                        If videoExt = ".clk" Then
                            ' Only one package import is started per non-Nothing
                            ' packageImporterAsync. While it is set, further .clk files are
                            ' skipped silently. It is assigned only after CopyElvaRiaFilesAsync
                            ' has been started.
                            If packageImporterAsync Is Nothing Then
                                ' The repaint and busy cursor cover the importer setup. The
                                ' Finally below restores the default cursor.
                                Me.Refresh()
                                Me.Cursor = Cursors.AppStarting

                                ' When creation returns Nothing, packageImporterAsync stays
                                ' Nothing, so a later .clk file in the same drop can still start
                                ' an import.
                                Dim newPackageImportAsync As CVPackageImporterAsync = CreatePackageFileImporter(fileName, destinationNode, lstFileNames)
                                If newPackageImportAsync Is Nothing Then
                                    Continue For
                                End If
                                newPackageImportAsync.CopyElvaRiaFilesAsync()
                                packageImporterAsync = newPackageImportAsync
                            End If
                        Else
                            'Video types
                            Dim objtype As ClkPackage.ObjectType = ClkPackage.ObjectType.Video
                            ' Only .mp3 and .m4a become audio packages. Every other accepted
                            ' extension is packaged as video.
                            If videoExt = ".mp3" OrElse videoExt = ".m4a" Then
                                objtype = ClkPackage.ObjectType.Audio
                            End If
                            '1. Create ElvaRia Package

                            Dim folderItem As New ClkPackage
                            Dim datasource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                            folderItem.ID = -1
                            ' The new package goes into the destination folder and takes that
                            ' category's permission value and home status, so it starts with the
                            ' folder's access settings.
                            folderItem.CategoryID = destinationFolderId
                            folderItem.Package_Type = objtype
                            folderItem.Attributes = 1
                            folderItem.IsExportable = True
                            folderItem.PermissionValue = datasource.GetCategoryPermission(destinationFolderId)
                            folderItem.HomeStatus = datasource.GetCategoryHomeStatus(destinationFolderId)
                            Try
                                ' "C:\clips\lecture.mp4" yields the title "lecture". If this
                                ' fails, the error is logged and Title keeps its initial value.
                                folderItem.Title = Path.GetFileNameWithoutExtension(fileName)
                            Catch ex As Exception
                                Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{10E1A7D3-6C3C-4B15-A6BD-BD03EE314BBC}")
                            End Try

                            ' The transcoder is given the new package, the application's DataPath
                            ' and the source file.
                            Dim dvrTranscoder As New DVRVideoTranscoder(folderItem, DataPath, fileName, Nothing)
                            If dvrTranscoder Is Nothing = False Then
                                Dim frmProgress As New frmDVRVideoTranscodingProgress(folderItem.Title, True)
                                dvrTranscoder.VideoProgressForm = frmProgress
                                ' Both handlers are attached before BeginEditVideo, so errors and
                                ' completion from the transcoder are reported back to this form.
                                AddHandler dvrTranscoder.TranscodingError, AddressOf HandleVideoTranscodeError
                                AddHandler dvrTranscoder.TranscodingCompleted, AddressOf HandleVideoTranscodeComplete

                                ' DoEvents lets the window repaint before the transcoder setup
                                ' runs on the UI thread.
                                Application.DoEvents()
                                Me.Cursor = Cursors.AppStarting

                                Dim retval As Integer = -1
                                ' Audio files and H.264 MP4 videos pass True for the fourth and
                                ' fifth arguments, and every other video passes False for both.
                                ' The H.264 check reads the source file itself, not only its
                                ' extension.
                                If objtype = ClkPackage.ObjectType.Audio Then
                                    retval = dvrTranscoder.BeginEditVideo(folderItem.Title, 1, True, True, True, ClkPackage.ObjectType.Audio)
                                Else
                                    If VideoUtility.IsH264MP4Video(fileName) Then
                                        retval = dvrTranscoder.BeginEditVideo(folderItem.Title, 1, True, True, True, ClkPackage.ObjectType.Video)
                                    Else
                                        retval = dvrTranscoder.BeginEditVideo(folderItem.Title, 1, True, False, False, ClkPackage.ObjectType.Video)
                                    End If
                                End If

                                ' Any non-zero return is treated as failure: the cursor is reset,
                                ' the progress form is never shown, and the loop moves to the next
                                ' path.
                                If retval <> 0 Then
                                    Me.Cursor = Cursors.Default
                                    If Not dvrTranscoder Is Nothing = True Then
                                        dvrTranscoder = Nothing
                                    End If
                                    Continue For
                                End If
                                ' The progress form appears only after BeginEditVideo succeeded.
                                ' BeginOptimizeVideo then starts the transcode, which reports
                                ' through the handlers attached above.
                                frmProgress.Show()
                                Application.DoEvents()
                                '3. Begin Transcoding 

                                dvrTranscoder.BeginOptimizeVideo(False, objtype)

                            End If
                        End If
                    Catch ex As Exception
                        ' Logs any exception for the current path, and the loop continues. The
                        ' Finally restores the cursor on every exit from the Try, including
                        ' Continue For and Exit Sub.
                        Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{56E7424B-D1D5-4A45-AE54-67E3ADF6C149}")
                    Finally
                        Me.Cursor = Cursors.Default
                    End Try

                Next i

            Else
                ' Node-to-node moves inside the tree. draggedItemID is the record or category ID
                ' parsed from the dragged node's Tag and is 0 when the Tag does not parse.
                Dim draggedItemID As Integer = 0
                draggedNode = DirectCast(e.Data.GetData(GetType(TreeNode)), TreeNode)
                If Not draggedNode Is Nothing AndAlso Not draggedNode.Tag Is Nothing Then
                    Integer.TryParse(draggedNode.Tag, draggedItemID)
                End If

                ' Dropping a node onto itself is refused, and so is any drop for which
                ' ContainsNode(draggedNode, destinationNode) returns True.
                If destinationNode IsNot Nothing AndAlso Not (draggedNode.Equals(destinationNode)) AndAlso Not ContainsNode(draggedNode, destinationNode) Then

                    Dim deleteSourceNode As Boolean = False
                    Dim newParentNode As TreeNode = Nothing
                    ' Only a Move effect changes data. With any other effect deleteSourceNode
                    ' stays False, so the only visible result is the destination being expanded.
                    If e.Effect = DragDropEffects.Move Then
                        'don't allow to move content to "Shared Content" folder
                        Dim moveOK As Boolean = False
                        Dim datasource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                        ' A dragged node with image index 2 cannot be moved at all.
                        If draggedNode.ImageIndex = 2 Then
                            Exit Sub
                        Else
                            'can move objects within a video Object to other objects within this video object
                            'can not move a video object to another video object
                            'Case "Image Folder"
                            If draggedNode.ImageIndex = 0 And destinationNode.ImageIndex = 0 Then
                                'image to image
                                moveOK = False
                                ' This pair and the next three are explicit no-ops: moveOK and
                                ' deleteSourceNode stay False, nothing changes in the data, and
                                ' the destination is only expanded.
                                deleteSourceNode = False
                            End If
                            If draggedNode.ImageIndex = 3 And destinationNode.ImageIndex = 0 Then
                                'audio to image
                                moveOK = False
                                deleteSourceNode = False
                            End If
                            'Case "Audio Folder"
                            If draggedNode.ImageIndex = 3 And destinationNode.ImageIndex = 3 Then
                                'audio to audio
                                moveOK = False
                                deleteSourceNode = False
                            End If
                            If draggedNode.ImageIndex = 0 And destinationNode.ImageIndex = 3 Then
                                'image to audio
                                moveOK = False
                                deleteSourceNode = False
                            End If
                            'Case "Video Folder"
                            If draggedNode.ImageIndex = 0 AndAlso (destinationNode.ImageIndex = 1 Or destinationNode.ImageIndex = 8) Then
                                'image to video
                                Try
                                    'Move records
                                    Dim destinationCategoryID As Integer = destinationFolderId
                                    ' Item nodes with image index 0, 3, 4, 5 or 6 dropped on a
                                    ' folder with index 1 or 8 go through this same sequence.
                                    ' MoveRecordContent gives the record the destination's
                                    ' category, permission value and home status. The old parent
                                    ' is kept for reselection.
                                    Dim MovedFolderID As Integer = draggedItemID
                                    Dim newFolderPermissions As Integer = datasource.GetCategoryPermission(destinationCategoryID)
                                    Dim newFolderHomeStatus As Integer = datasource.GetCategoryHomeStatus(destinationCategoryID)
                                    ' If this call throws, newParentNode, moveOK and
                                    ' deleteSourceNode keep their values, and the catch shows the
                                    ' error. The tree is left unchanged, and the destination is
                                    ' expanded.
                                    datasource.MoveRecordContent(MovedFolderID, destinationCategoryID, newFolderPermissions, newFolderHomeStatus)

                                    newParentNode = draggedNode.Parent
                                    moveOK = True
                                    deleteSourceNode = True
                                Catch perm As Exception
                                    MsgBox(String.Format("ElvaRia was not able to move this item to the selected folder.{0}" & vbCrLf & "Error: {1}", ControlChars.Cr, perm.Message), MsgBoxStyle.Exclamation, Text)
                                    moveOK = False
                                End Try
                            End If
                            If draggedNode.ImageIndex = 3 AndAlso (destinationNode.ImageIndex = 1 Or destinationNode.ImageIndex = 8) Then
                                'audio to video
                                Try
                                    'Move records
                                    Dim destinationCategoryID As Integer = destinationFolderId
                                    ' Same record move as the block above, for image index 3.
                                    Dim MovedFolderID As Integer = draggedItemID
                                    Dim newFolderPermissions As Integer = datasource.GetCategoryPermission(destinationCategoryID)
                                    Dim newFolderHomeStatus As Integer = datasource.GetCategoryHomeStatus(destinationCategoryID)
                                    datasource.MoveRecordContent(MovedFolderID, destinationCategoryID, newFolderPermissions, newFolderHomeStatus)

                                    newParentNode = draggedNode.Parent
                                    moveOK = True
                                    deleteSourceNode = True
                                Catch perm As Exception
                                    MsgBox(String.Format("ElvaRia was not able to move this item to the selected folder.{0}" & vbCrLf & "Error: {1}", ControlChars.Cr, perm.Message), MsgBoxStyle.Exclamation, Text)
                                    moveOK = False
                                End Try
                            End If
                            If draggedNode.ImageIndex = 4 AndAlso (destinationNode.ImageIndex = 1 Or destinationNode.ImageIndex = 8) Then
                                Try
                                    'Move records
                                    Dim destinationCategoryID As Integer = destinationFolderId
                                    ' Same record move for image index 4.
                                    Dim MovedFolderID As Integer = draggedItemID
                                    Dim newFolderPermissions As Integer = datasource.GetCategoryPermission(destinationCategoryID)
                                    Dim newFolderHomeStatus As Integer = datasource.GetCategoryHomeStatus(destinationCategoryID)
                                    datasource.MoveRecordContent(MovedFolderID, destinationCategoryID, newFolderPermissions, newFolderHomeStatus)

                                    newParentNode = draggedNode.Parent
                                    moveOK = True
                                    deleteSourceNode = True
                                Catch perm As Exception
                                    MsgBox(String.Format("ElvaRia was not able to move this item to the selected folder.{0}" & vbCrLf & "Error: {1}", ControlChars.Cr, perm.Message), MsgBoxStyle.Exclamation, Text)
                                    moveOK = False
                                End Try
                            End If
                            If draggedNode.ImageIndex = 5 AndAlso (destinationNode.ImageIndex = 1 Or destinationNode.ImageIndex = 8) Then
                                Try
                                    'Move records
                                    Dim destinationCategoryID As Integer = destinationFolderId
                                    ' Same record move for image index 5.
                                    Dim MovedFolderID As Integer = draggedItemID
                                    Dim newFolderPermissions As Integer = datasource.GetCategoryPermission(destinationCategoryID)
                                    Dim newFolderHomeStatus As Integer = datasource.GetCategoryHomeStatus(destinationCategoryID)
                                    datasource.MoveRecordContent(MovedFolderID, destinationCategoryID, newFolderPermissions, newFolderHomeStatus)

                                    newParentNode = draggedNode.Parent
                                    moveOK = True
                                    deleteSourceNode = True
                                Catch perm As Exception
                                    MsgBox(String.Format("ElvaRia was not able to move this item to the selected folder.{0}" & vbCrLf & "Error: {1}", ControlChars.Cr, perm.Message), MsgBoxStyle.Exclamation, Text)
                                    moveOK = False
                                End Try
                            End If
                            If draggedNode.ImageIndex = 6 AndAlso (destinationNode.ImageIndex = 1 Or destinationNode.ImageIndex = 8) Then
                                Try
                                    'Move records
                                    Dim destinationCategoryID As Integer = destinationFolderId
                                    ' Same record move for image index 6.
                                    Dim MovedFolderID As Integer = draggedItemID
                                    Dim newFolderPermissions As Integer = datasource.GetCategoryPermission(destinationCategoryID)
                                    Dim newFolderHomeStatus As Integer = datasource.GetCategoryHomeStatus(destinationCategoryID)
                                    datasource.MoveRecordContent(MovedFolderID, destinationCategoryID, newFolderPermissions, newFolderHomeStatus)

                                    newParentNode = draggedNode.Parent
                                    moveOK = True
                                    deleteSourceNode = True
                                Catch perm As Exception
                                    MsgBox(String.Format("ElvaRia was not able to move this item to the selected folder.{0}" & vbCrLf & "Error: {1}", ControlChars.Cr, perm.Message), MsgBoxStyle.Exclamation, Text)
                                    moveOK = False
                                End Try
                            End If
                            If draggedNode.ImageIndex = 0 AndAlso destinationNode.ImageIndex = 2 Then
                                'image to share
                                moveOK = False
                                ' Sets deleteSourceNode while moveOK stays False. No data or tree
                                ' change happens, and because newParentNode is Nothing neither a
                                ' reselection nor an expansion follows.
                                deleteSourceNode = True
                            End If
                            If (draggedNode.ImageIndex = 1 Or draggedNode.ImageIndex = 8) AndAlso destinationNode.ImageIndex = 0 Then
                                'video to image
                                moveOK = False
                                ' A folder node dropped onto an item node with index 0 is a no-op,
                                ' and the destination is only expanded.
                                deleteSourceNode = False
                            End If
                            If (draggedNode.ImageIndex = 1 Or draggedNode.ImageIndex = 8) AndAlso (destinationNode.ImageIndex = 1 Or destinationNode.ImageIndex = 8) Then
                                'video to video
                                Try
                                    'Move category
                                    Dim MovedFolderID As Integer = draggedItemID
                                    Dim destinationCategoryID As Integer = destinationFolderId
                                    Dim newFolderPermissions As Integer = datasource.GetCategoryPermission(destinationCategoryID)
                                    Dim newFolderHomeStatus As Integer = datasource.GetCategoryHomeStatus(destinationCategoryID)
                                    ' A folder-to-folder move re-parents the category first and
                                    ' then uses a database connection to refresh it and push the
                                    ' new permission value to its child categories and their
                                    ' videos. The whole subtree then matches the new parent.
                                    datasource.MoveCategory(MovedFolderID, destinationCategoryID, newFolderPermissions, newFolderHomeStatus)
                                    Dim db As Database = New Database
                                    Using sqlConnection = db.GetConnection
                                        Try
                                            sqlConnection.Open()
                                            Dim accessMgr As CalnoRex.AccessManager = New AccessManager(sqlConnection)
                                            accessMgr.RefreshDatasetConnectionless(MovedFolderID)
                                            accessMgr.PropagatePermissionsToChildCategories(MovedFolderID, newFolderPermissions)
                                            accessMgr.PropagatePermissionsFromCategoryToVideos(MovedFolderID, newFolderPermissions)
                                        Finally
                                            If sqlConnection IsNot Nothing Then
                                                sqlConnection.Close()
                                            End If
                                        End Try
                                    End Using
                                    moveOK = True
                                Catch perm As Exception
                                    MsgBox(String.Format("ElvaRia was not able to move this item to the selected folder.{0}" & vbCrLf & "Error: {1}", ControlChars.Cr, perm.Message), MsgBoxStyle.Exclamation, Text)
                                    moveOK = False
                                End Try
                            End If
                            If (draggedNode.ImageIndex = 1 Or draggedNode.ImageIndex = 8) AndAlso destinationNode.ImageIndex = 2 Then
                                'video to share
                                Try
                                    'Move category
                                    Dim MovedFolderID As Integer = draggedItemID
                                    ' A move into the share node always targets category 0, not
                                    ' destinationFolderId, and reads the permission and home
                                    ' status of category 0.
                                    Dim destinationCategoryID As Integer = 0
                                    Dim newFolderPermissions As Integer = datasource.GetCategoryPermission(destinationCategoryID)
                                    Dim newFolderHomeStatus As Integer = datasource.GetCategoryHomeStatus(destinationCategoryID)
                                    datasource.MoveCategory(MovedFolderID, destinationCategoryID, newFolderPermissions, newFolderHomeStatus)
                                    Dim db As Database = New Database
                                    Using sqlConnection = db.GetConnection
                                        Try
                                            sqlConnection.Open()
                                            Dim accessMgr As CalnoRex.AccessManager = New AccessManager(sqlConnection)
                                            accessMgr.RefreshDatasetConnectionless(MovedFolderID)
                                            accessMgr.PropagatePermissionsToChildCategories(MovedFolderID, newFolderPermissions)
                                            accessMgr.PropagatePermissionsFromCategoryToVideos(MovedFolderID, newFolderPermissions)
                                        Finally
                                            If sqlConnection IsNot Nothing Then
                                                sqlConnection.Close()
                                            End If
                                        End Try
                                    End Using

                                    moveOK = True
                                Catch perm As Exception
                                    MsgBox(String.Format("ElvaRia was not able to move this item to the selected folder.{0}" & vbCrLf & "Error: {1}", ControlChars.Cr, perm.Message), MsgBoxStyle.Exclamation, Text)
                                    moveOK = False
                                End Try
                            End If
                        End If
                        ' The tree is changed only after the data move succeeded. BeginUpdate and
                        ' EndUpdate group the detach and the re-add into one redraw.
                        If moveOK Then
                            libraryTreeView.BeginUpdate()
                            If (Not (draggedNode.ImageIndex = 1) Or Not (draggedNode.ImageIndex = 8)) AndAlso Not draggedNode.Parent Is Nothing AndAlso draggedNode.Parent.Nodes.Count = 1 Then
                                draggedNode.Parent.Collapse()
                            End If
                            ' A TreeNode can belong to only one Nodes collection, so it must be
                            ' removed before it is added under the destination. The parent
                            ' collapse check runs first because Parent is Nothing after Remove.
                            draggedNode.Remove()
                            destinationNode.Nodes.Add(draggedNode)
                            libraryTreeView.EndUpdate()
                        End If
                    End If


                    ' deleteSourceNode is True after a successful record move, in which case the
                    ' old parent is reselected. Category moves, failures and no-op pairs expand
                    ' the destination instead.
                    If deleteSourceNode Then
                        If Not newParentNode Is Nothing Then
                            libraryTreeView.SelectedNode = newParentNode
                        End If
                    Else
                        ' The new assigned node will be collapsed, expand it again.
                        destinationNode.Expand()
                    End If
                End If
            End If
        End If
    End Sub

End Class
