' Adds library records, folders and imported packages to the library tree, and saves renames made
' in that tree. The audio, image and video handlers pass a display name and an object type to
' AddRecordByClick. AddRecordByClick finds the target folder from the selected node, runs the edit
' form, then loads the saved record from DirectLibraryDataSource and inserts its node.
' ImportVideoModule hands a chosen .clk file to a CVPackageImporterAsync held in
' packageImporterAsync. While that field is set, record adds, the recorder button and further
' imports do nothing. contentNodeList maps record keys to tree nodes and is updated as nodes are
' added, and the last import folder is kept in My.Settings.
Imports ElvaRia.Actions
Imports ElvaRia.Components.CommonFolder
Imports System.Net.Mail
Imports System.Threading
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Extensions
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Data.Local
Imports ElvaRia.Data
Imports ElvaRia.Upload.Components
Imports ElvaRia.Library.Forms
Imports ElvaRia.Export
Imports ElvaRia.DVR.ScreenReader

Imports Scripting
Imports CVLicence.License
Imports ElvaRia.Components.OS
Imports ElvaRia.Library.DownloadService
Imports ElvaRia.Upload.Forms
Imports ElvaRia.Forms
Imports ElvaRia.CvControls
Imports FenviNor
Imports ElvaRia.Library.DownloadService.Ui

Imports ElvaRia.Player
Imports ElvaRia.Library.Components.Client

Imports System.ServiceProcess
Imports ElvaRia
Imports ElvaRia.CvIO

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ILibraryTreeView, IServiceProvider

    ''' <summary>
    ''' Finds the folder a new record goes into. A node with image index 0, 3, 4 or 5 sends the
    ''' record to its parent. A node with image index 1 or 8 is itself the target. Any other node, a
    ''' node whose Tag is 0, or no selection only shows a warning built from recordName.
    ''' editAttribute is passed to the edit form so it opens for the requested object type.
    ''' </summary>
    Private Sub AddRecordByClick(ByVal recordName As String, ByVal editAttribute As Integer)
        ' A running package import owns the tree, so adds are ignored until packageImporterAsync
        ' is cleared by the import callbacks or by a failed validation.
        If packageImporterAsync IsNot Nothing Then
            Return
        End If

        Dim ds = Me.GetService(Of DirectLibraryDataSource)
        Dim newRecordNode As TreeNode = Nothing

        libraryTreeView.Focus()
        Dim selectedNode As TreeNode = libraryTreeView.SelectedNode

        If selectedNode Is Nothing Then
            MsgBox(String.Format("{0} must be added to subject folders. Please select a target subject folder and try again.", recordName), MsgBoxStyle.Exclamation, Text)
        ElseIf selectedNode.Tag = 0 Then
            MsgBox(String.Format("{0} must be added to subject folders. Please select a target subject folder and try again.", recordName), MsgBoxStyle.Exclamation, Text)
        ElseIf selectedNode.ImageIndex = 0 OrElse selectedNode.ImageIndex = 3 OrElse selectedNode.ImageIndex = 4 OrElse selectedNode.ImageIndex = 5 Then
            libraryTreeView.SelectedNode = selectedNode.Parent

            Dim recordId = 0
            Dim result As DialogResult
            Using form As New EditVideoAdvancedForm(selectedNode.Parent.Tag, Me)
                form.SetEditFormAttributes(editAttribute)
                result = form.ShowDialog(Me)
                ' Ident is read after ShowDialog returns but before Using disposes the form. It
                ' holds the id of the record the form saved.
                recordId = form.Ident
            End Using

            libraryTreeView.Focus()
            ' On cancel nothing is loaded or inserted. This exit also skips the status count
            ' update at the end of the method.
            If result <> DialogResult.OK Then
                Exit Sub
            End If

            ' The record's content is loaded before its main info. Title and Package_Type are then
            ' read from a fresh CvdbRecord to build the node label and choose its kind.
            ds.LoadRecordContent(recordId, ClkPackage.ObjectType.Undefined)
            Dim recordInfo As New CvdbRecord
            ds.LoadRecordMainInfo(recordId, recordInfo)
            newRecordNode = AddRecordNode(contentNodeList, selectedNode.Parent, recordId, recordInfo.Title, recordInfo.Package_Type)
        ElseIf selectedNode.ImageIndex = 1 Or selectedNode.ImageIndex = 8 Then
            Dim recordId = 0
            Dim result As DialogResult

            Using form As New EditVideoAdvancedForm(selectedNode.Tag, Me)
                form.SetEditFormAttributes(editAttribute)
                result = form.ShowDialog(Me)
                recordId = form.Ident
            End Using

            libraryTreeView.Focus()
            If result <> DialogResult.OK Then
                Exit Sub
            End If

            ds.LoadRecordContent(recordId, ClkPackage.ObjectType.Undefined)
            Dim recordInfo As New CvdbRecord
            ds.LoadRecordMainInfo(recordId, recordInfo)
            newRecordNode = AddRecordNode(contentNodeList, selectedNode, recordId, recordInfo.Title, recordInfo.Package_Type)
        Else
            MsgBox(String.Format("{0} must be added to subject folder. Please select a target subject folder and try again.", recordName), MsgBoxStyle.Exclamation, Text)
        End If

        If newRecordNode IsNot Nothing Then
            newRecordNode.ShowAndSelect()
        End If
        ' Runs after an insert and after the warning branches, but not after a cancelled edit.
        CountSyncAudioVideosAndUpdateStatusLabel(True)
    End Sub

    ''' <summary>
    ''' Uses the same target rules as AddRecordByClick. Instead of the edit form, it creates a
    ''' recorder window for the target folder's Tag with CreateDVR, stores it in cdvrApp and shows
    ''' it when CreateDVR returns an object.
    ''' </summary>
    Private Sub AddVideoDVRButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If packageImporterAsync IsNot Nothing Then
            Return
        End If

        Dim ds = Me.GetService(Of DirectLibraryDataSource)

        libraryTreeView.Focus()
        Dim selectedNode As TreeNode = libraryTreeView.SelectedNode
        If selectedNode Is Nothing Then
            MsgBox("Videos must be added to subject folders.  Please select a target subject folder and try again.", MsgBoxStyle.Exclamation, Text)
            Exit Sub
        End If
        If selectedNode.Tag = 0 Then
            MsgBox("Videos must be added to subject folders.  Please select a target subject folder and try again.", MsgBoxStyle.Exclamation, Text)
            Exit Sub
        End If

        If selectedNode.ImageIndex = 0 Or selectedNode.ImageIndex = 3 Or selectedNode.ImageIndex = 4 Or selectedNode.ImageIndex = 5 Then
            ' Any exception from CreateDVR or Show is shown to the user in a message box and is
            ' not logged.
            Try
                libraryTreeView.SelectedNode = selectedNode.Parent
                Dim isNewResource As Boolean = False
                Dim newRecordDVR = CreateDVR(selectedNode.Parent.Tag, isNewResource)
                If Not IsNothing(newRecordDVR) Then
                    Me.cdvrApp = newRecordDVR
                    cdvrApp.Show()
                End If
            Catch ex As Exception

                MsgBox(String.Format("ElvaRia Publisher could not launch the ElvaRia Digital Video Recorder!{0}" & ControlChars.CrLf & "Error: {1}{2}" & ControlChars.CrLf & "Please restart ElvaRia Publisher.", ControlChars.Cr, ex.Message, ControlChars.Cr), MsgBoxStyle.Exclamation, "ElvaRia")
            End Try

        ElseIf selectedNode.ImageIndex = 1 Or selectedNode.ImageIndex = 8 Then
            Try
                Dim isNewResource As Boolean = False
                Dim newRecordDVR = CreateDVR(selectedNode.Tag, isNewResource)
                If Not IsNothing(newRecordDVR) Then
                    Me.cdvrApp = newRecordDVR
                    cdvrApp.Show()
                End If
            Catch ex As Exception

                MsgBox(String.Format("ElvaRia Publisher could not launch the ElvaRia Digital Video Recorder!{0}" & ControlChars.CrLf & "Error: {1}{2}" & ControlChars.CrLf & "Please restart ElvaRia Publisher.", ControlChars.Cr, ex.Message, ControlChars.Cr), MsgBoxStyle.Exclamation, "ElvaRia")
            End Try

        Else
            MsgBox("Videos must be added to subject folders. Please select a target subject folder and try again.", MsgBoxStyle.Exclamation, Text)
        End If
    End Sub

    Private Sub AddAudioObject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim recordName = "Audio"
        ' The object type is passed as the Integer editAttribute, which AddRecordByClick forwards
        ' to SetEditFormAttributes.
        Dim editAttribute = ClkPackage.ObjectType.Audio
        Try
            AddRecordByClick(recordName, editAttribute)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{9D400984-78BD-4D5D-9CC4-30A0550661CD}")
        End Try
    End Sub

    Private Sub AddImageObject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim recordName = "Image Collections"
        Dim editAttribute = ClkPackage.ObjectType.ImageCollection
        Try
            AddRecordByClick(recordName, editAttribute)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{12689127-CE63-4A7B-8246-850D0DC66035}")
        End Try
    End Sub

    Private Sub AddVideoObject_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim recordName = "Videos"
        Dim editAttribute = ClkPackage.ObjectType.Video
        Try
            AddRecordByClick(recordName, editAttribute)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{B263920F-C883-4C93-BE50-291BB4E5AC73}")
        End Try

    End Sub

    ''' <summary>
    ''' Adds a video node under baseNode, with image index 0 and the video id in its Tag. The node
    ''' is selected, expanded and stored in the form field node. ImportVideoModule reads that field
    ''' first when it chooses an import target.
    ''' </summary>
    Public Sub AddNewVideoToTreeView(ByVal baseNode As TreeNode, ByVal videoID As Integer, ByVal videoTitle As String)
        Dim newVideoNode As TreeNode
        newVideoNode = New TreeNode

        newVideoNode.ImageIndex = 0
        newVideoNode.SelectedImageIndex = 0

        newVideoNode.Text = videoTitle
        newVideoNode.Tag = videoID

        baseNode.Nodes.Add(newVideoNode)
        libraryTreeView.SelectedNode = newVideoNode
        node = newVideoNode
        libraryTreeView.SelectedNode.Expand()
        Try
            ' The key joins the Video object type and videoID with an underscore. The same video
            ' always gets the same key, so adding it again replaces the stored node instead of
            ' adding a duplicate entry.
            Dim nodeKey As String = String.Format("{0}_{1}", ClkPackage.ObjectType.Video, videoID)
            If Not contentNodeList.ContainsKey(nodeKey) Then
                contentNodeList.Add(nodeKey, newVideoNode)
            Else
                contentNodeList.Item(nodeKey) = newVideoNode
            End If

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Creates a category called "New Folder" under the selected node and puts its tree node
    ''' straight into label edit. The edited name is saved by LibraryTreeView_AfterLabelEdit, which
    ''' updates category titles for image index 1 or 8.
    ''' </summary>
    Private Sub AddFolderButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles addFolderButton.Click
        Dim folderName = "New Folder"
        Try
            Me.libraryTreeView.Focus()
            Dim node As TreeNode = libraryTreeView.SelectedNode
            If node Is Nothing Then
                Exit Sub
            End If

            ' CInt runs before the image index check, so a node whose Tag is not numeric throws
            ' here, and the catch below logs it.
            Dim parentCatId = CInt(node.Tag)

            If (node.ImageIndex = 1 OrElse node.ImageIndex = 2 OrElse node.ImageIndex = 8) Then
                Dim ds = Me.GetService(Of DirectLibraryDataSource)
                ' The new category is created with the parent category's permission, so it matches
                ' the folder it sits in.
                Dim catpermission = ds.GetCategoryPermission(parentCatId)
                Dim newCatId = ds.AddNewCategory(parentCatId, folderName, catpermission, 1)

                Dim newFolderNode = AddCategoryNode(Me.contentNodeList, node, newCatId, folderName)
                libraryTreeView.SelectedNode = newFolderNode
                newFolderNode.EnsureVisible()
                ' BeginEdit is only called when the node is not already in edit mode.
                If Not newFolderNode.IsEditing Then
                    newFolderNode.BeginEdit()
                End If
            Else
                MsgBox("Please select a folder to add the new folder to.", _
                       MsgBoxStyle.Exclamation, Text)
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{0273FDF7-4653-456B-AFBB-951828EB86CF}")
        End Try
    End Sub

    Private Sub RemoveItemButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles removeItemButton.Click
        Dim ds = Me.GetService(Of DirectLibraryDataSource)
        ' RemoveNodeItem takes the data source so it can delete the selected item from storage as
        ' well as from the tree. Focus is then returned to the tree.
        Me.RemoveNodeItem(ds)
        libraryTreeView.Focus()
    End Sub

    Private Sub RenameItemButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            ' With no selected node this throws, and the catch only logs it.
            libraryTreeView.SelectedNode.BeginEdit()
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{2DD4BB4A-A963-48FA-9D24-7F0B3FD7F5FA}")
        End Try
    End Sub

    ''' <summary>
    ''' Saves a node's new label, choosing storage by the Tag type. A CLK tag is renamed in its XML
    ''' file. An IFolder tag is left unsaved. A numeric tag is a record id, saved as a category
    ''' title for image index 1 or 8, or as a record title for indexes 0, 3, 4, 5 and 6.
    ''' e.CancelEdit is never set, so the tree keeps the typed text even when nothing is saved.
    ''' </summary>
    Private Sub LibraryTreeView_AfterLabelEdit(ByVal sender As System.Object, ByVal e As System.Windows.Forms.NodeLabelEditEventArgs) Handles libraryTreeView.AfterLabelEdit
        Dim recordId As Integer = 0
        Dim objectTitle As String = String.Empty
        Dim ds = Me.GetService(Of DirectLibraryDataSource)

        Try
            ' WinForms gives a Nothing Label when the edit is cancelled, which skips saving.
            If e.Label IsNot Nothing AndAlso e.Node IsNot Nothing Then
                objectTitle = e.Label
                ' Titles are cut to their first 255 characters. For a 300-character label,
                ' Remove(255, 45) drops the last 45 characters.
                If objectTitle.Length > 255 Then
                    objectTitle = objectTitle.Remove(255, objectTitle.Length - 255)
                End If

                If TypeOf (e.Node.Tag) Is CLK Then
                    Dim clkItem As CLK = DirectCast(e.Node.Tag, CLK)
                    clkItem.Title = objectTitle
                    ' The renamed package is written back to the file at its BaseUrl, and the
                    ' updated object is put back into the Tag.
                    clkItem.Save.Save(clkItem.BaseUrl, Xml.Linq.SaveOptions.None)
                    e.Node.Tag = clkItem
                    ' txtSelectedRecordId holds the BaseUrl of the package shown in the details
                    ' pane. The details are refreshed only when the renamed package is the one on
                    ' display, compared without regard to case.
                    If [String].Compare(txtSelectedRecordId.Text, clkItem.BaseUrl, True) = 0 Then
                        RefreshCLKDetails(clkItem)
                    End If
                    Exit Sub
                ElseIf TypeOf (e.Node.Tag) Is ElvaRia.Components.CommonFolder.IFolder Then
                    Exit Sub
                Else
                    recordId = CInt(e.Node.Tag)
                End If
                ' Records with an id of 0 or less, and empty titles, are not saved.
                If recordId <= 0 Then
                    Exit Sub
                End If
                If String.IsNullOrEmpty(objectTitle) Then
                    Exit Sub
                End If
                If (e.Node.ImageIndex = 1 Or e.Node.ImageIndex = 8) Then
                    Try
                        ds.UpdateCategoryTitle(recordId, objectTitle)
                    Catch ex As Exception
                        Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{DEBEDC56-1A51-42F4-8145-B11F97E84133}")
                    End Try
                ElseIf e.Node.ImageIndex = 0 Then
                    Try
                        ds.UpdateRecordTitle(recordId, objectTitle)
                    Catch ex As Exception
                        Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{7C80A0E0-85A7-4586-9F51-3C20B6F81338}")
                    End Try
                    ' The details pane is reloaded only when the renamed record is the one shown.
                    ' Its list views are enabled again before the refresh fills them.
                    If [String].Compare(txtSelectedRecordId.Text, recordId.ToString(), True) = 0 Then
                        videoResourcesListView.Enabled = True
                        chaptersListView.Enabled = True
                        txtSelectedRecordId.Text = recordId
                        RefreshVideoDetails(recordId, ds)
                    End If
                ElseIf e.Node.ImageIndex = 3 Then
                    Try
                        ds.UpdateRecordTitle(recordId, objectTitle)
                    Catch ex As Exception
                        Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{BFF2C829-239D-4C47-BAD7-C29831BD581C}")
                    End Try
                    If [String].Compare(txtSelectedRecordId.Text, recordId.ToString(), True) = 0 Then
                        videoResourcesListView.Enabled = True
                        audioChaptersListView.Enabled = True
                        txtSelectedRecordId.Text = recordId
                        RefreshAudioDetails(recordId, ds)
                    End If
                ElseIf e.Node.ImageIndex = 4 Then
                    Try
                        ds.UpdateRecordTitle(recordId, objectTitle)
                    Catch ex As Exception
                        Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{49BE7838-8777-4A05-B925-EF01F0A23F8E}")
                    End Try
                    If [String].Compare(txtSelectedRecordId.Text, recordId.ToString(), True) = 0 Then
                        txtSelectedRecordId.Text = recordId
                        RefreshImageDetails(recordId, ds)
                    End If
                ElseIf e.Node.ImageIndex = 5 Then
                    Try
                        ds.UpdateRecordTitle(recordId, objectTitle)
                    Catch ex As Exception
                        Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{D47460E4-F846-4AE4-AE4E-3B0B400D55D7}")
                    End Try
                    If [String].Compare(txtSelectedRecordId.Text, recordId.ToString(), True) = 0 Then
                        txtSelectedRecordId.Text = recordId
                        RefreshLearningObjectDetails(recordId, ds)
                    End If
                ElseIf e.Node.ImageIndex = 6 Then
                    Try
                        ds.UpdateRecordTitle(recordId, objectTitle)
                    Catch ex As Exception
                        Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{C52212E9-A292-47E3-9BEB-D9BD9E6890DE}")
                    End Try
                    If [String].Compare(txtSelectedRecordId.Text, recordId.ToString(), True) = 0 Then
                        txtSelectedRecordId.Text = recordId
                        RefreshPodcastChannelDetails(recordId, ds)
                    End If
                End If
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{5072BBDD-384F-4DAA-91FD-575BA07D66F6}")

        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick one or more .clk files and starts an asynchronous import into a folder
    ''' node. The form field node, when set, is the target. Otherwise the selected node is used, and
    ''' an image index 0 node is replaced by its parent. Only one importer runs at a time;
    ''' completion and abort are reported through OnFileCopyCompleteAsync and
    ''' OnFileCopyAbortedAsync.
    ''' </summary>
    Public Sub ImportVideoModule()
        Dim openFileDialog1 As OpenFileDialog = Nothing
        Try
            Dim initialDir = GetInitialImportDirectory()
            openFileDialog1 = New OpenFileDialog With {.RestoreDirectory = True, _
                                                       .InitialDirectory = initialDir, _
                                                       .Filter = "ElvaRia Video Package (*.clk)|*.clk", _
                                                       .Multiselect = True}

            If node Is Nothing Then
                ' Without a stored node, a missing selection or a Tag of 0 stops the import before
                ' any dialog opens.
                If libraryTreeView.SelectedNode Is Nothing OrElse libraryTreeView.SelectedNode.Tag = 0 Then
                    MessageBox.Show(Me, "Videos must be added to subject folders.  Please select a target subject folder and try again.", Text, MessageBoxButtons.OK, _
                        MessageBoxIcon.Exclamation)
                    Exit Sub
                Else
                    If (libraryTreeView.SelectedNode.ImageIndex = 0) Then
                        libraryTreeView.SelectedNode = libraryTreeView.SelectedNode.Parent
                    End If
                End If
            Else
                libraryTreeView.SelectedNode = node
            End If
            ' A second step-up covers the case where the stored node is itself a video node.
            If (libraryTreeView.SelectedNode.ImageIndex = 0) Then
                libraryTreeView.SelectedNode = libraryTreeView.SelectedNode.Parent
            End If
            ' And binds tighter than Or, so this reads as (index is not 1, 2 or 8) Or Tag = 0.
            ' Example: a folder with index 1 and Tag 0 gives False Or True, which is rejected.
            If libraryTreeView.SelectedNode.ImageIndex <> 1 AndAlso
               libraryTreeView.SelectedNode.ImageIndex <> 2 AndAlso
               libraryTreeView.SelectedNode.ImageIndex <> 8 Or
               libraryTreeView.SelectedNode.Tag = 0 Then

                MessageBox.Show(Me, "Videos must be added to subject folders. Please select a target subject folder and try again.", Text, MessageBoxButtons.OK, _
                         MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' The file dialog only opens when no import is already running.
            If packageImporterAsync Is Nothing AndAlso openFileDialog1.ShowDialog() = DialogResult.OK Then
                Dim isFirstTime As Boolean = False
                Dim currentNode As TreeNode = libraryTreeView.SelectedNode
                ' Every chosen file goes into patchFileList, which is handed to the importer as a
                ' whole.
                Dim patchFileList As New List(Of String)
                patchFileList.AddRange(openFileDialog1.FileNames)
                For Each upgradeFile As String In openFileDialog1.FileNames
                    ' Only the first chosen file's directory is saved as the next starting folder.
                    If Not isFirstTime Then
                        SaveInitialImportDirectory(System.IO.Path.GetDirectoryName(upgradeFile))
                        isFirstTime = True
                    End If

                    If (System.IO.Path.GetExtension(upgradeFile).ToLower = ".clk") Then
                        ' The first valid .clk file creates the importer. Later .clk files in this
                        ' loop find packageImporterAsync already set and are not started here;
                        ' they reach the importer only through PatchFileList.
                        If packageImporterAsync Is Nothing Then
                            Cursor = Cursors.AppStarting
                            packageImporterAsync = New CVPackageImporterAsync(Me)
                            packageImporterAsync.FileName = upgradeFile
                            packageImporterAsync.SelectedNode = currentNode
                            packageImporterAsync.PatchFileList = patchFileList
                            Try
                                ' A failed validation, or an ArgumentException from it, clears
                                ' packageImporterAsync so the user can try again.
                                If Not (packageImporterAsync.ValidateElvaRiaPackage(upgradeFile)) Then
                                    packageImporterAsync = Nothing
                                    MessageBox.Show(Me, "The source package file is not a valid ElvaRia Video package. Or the file is corrupted.", Text, MessageBoxButtons.OK, _
                                             MessageBoxIcon.Error)
                                    Exit Sub
                                End If
                            Catch ex As ArgumentException
                                packageImporterAsync = Nothing
                                MessageBox.Show(Me, "The source package file is not a valid ElvaRia Video package. Or the file is corrupted.", Text, MessageBoxButtons.OK, _
                                  MessageBoxIcon.Error)
                                Exit Sub
                            End Try

                            ' The handlers are attached before the copy starts, so the completion
                            ' and abort events cannot fire unobserved.
                            AddHandler packageImporterAsync.ImportCompleted, AddressOf OnFileCopyCompleteAsync
                            AddHandler packageImporterAsync.ImportAborted, AddressOf OnFileCopyAbortedAsync
                            packageImporterAsync.CopyElvaRiaFilesAsync()
                        End If
                    Else
                        MessageBox.Show(Me, String.Format("The selected file is not a valid ElvaRia Video Package.{0}{0}" _
                                                          & "Please ensure that the file is compatible with ElvaRia 1.x{0}{0}" _
                                                          & "For more information, please visit {1}", _
                                                          ControlChars.NewLine, ElvaRia.Resources.HelpSupport), Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    End If
                    ' Processes pending window messages between files so the form keeps redrawing
                    ' during the loop.
                    Application.DoEvents()
                Next
            End If
        Catch ex As Exception
            MessageBox.Show(Me, _
                String.Format("An error has occurred while importing, please restart ElvaRia Publisher. Error: -1060{1}{1}Error: {0}{1}             {1}If the problem persists, contact technical support.", ex.Message, ControlChars.NewLine), _
                Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Clearing the importer after an error allows later imports.
            packageImporterAsync = Nothing
        Finally
            ' The cursor is reset as soon as this method ends, even though the copy started by
            ' CopyElvaRiaFilesAsync goes on running.
            Cursor = Cursors.Default
            If openFileDialog1 IsNot Nothing Then openFileDialog1.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the saved import folder when it is set and still exists. Otherwise, or if checking
    ''' it throws, it falls back to GetInitialDirectory.
    ''' </summary>
    Private Function GetInitialImportDirectory() As String
        Dim initialDir As String = My.Settings.LastImportDirPath
        Try
            If String.IsNullOrEmpty(initialDir) OrElse Not System.IO.Directory.Exists(initialDir) Then
                initialDir = GetInitialDirectory()
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while getting import dir path.", "{C5BBA6E5-9688-4D05-8E50-4518FD44A1C4}")
            initialDir = GetInitialDirectory()
        End Try
        Return (initialDir)
    End Function

    Private Sub SaveInitialImportDirectory(dirPath As String)
        Try
            ' The setting is saved at once, so the folder is kept even if the application ends
            ' abnormally. A failure to save is only logged.
            My.Settings.LastImportDirPath = dirPath
            My.Settings.Save()
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while saving import dir path.", "{2E315090-28A2-4B73-8C73-689649EADAB0}")
        End Try
    End Sub

    ''' <summary>
    ''' Looks through drives with FileSystemObject for ready CD-ROM drives. Each match overwrites
    ''' flashDrive, so the last one wins: with ready drives D and E the result is "E:\". With no
    ''' match it returns the Desktop path, or "C:\" if reading that path throws.
    ''' </summary>
    Private Function GetInitialDirectory() As String
        Dim fso As New FileSystemObject()

        Dim drive As Scripting.Drive

        Dim flashDrive As String = Nothing

        For Each drive In fso.Drives
            If drive.DriveType = DriveTypeConst.CDRom Then
                If drive.IsReady Then
                    flashDrive = drive.DriveLetter
                End If
            End If
        Next
        Dim returnDir As String = Nothing
        If String.IsNullOrEmpty(flashDrive) Then
            Try
                returnDir = Environment.GetFolderPath(Environment.SpecialFolder.Desktop)
            Catch ex As Exception
                returnDir = "C:\"
            End Try
        Else
            returnDir = String.Format("{0}:\", flashDrive)
        End If
        Return returnDir
    End Function

    ''' <summary>
    ''' Updates a library record's main details from a .clk package while keeping some of the stored
    ''' values. The package read from lpSrcClkPkgPath takes the record's id. The stored cover image
    ''' path is used when it is non-empty, and the stored attributes are always used. The merged
    ''' package is then written with CvdbWriter. It reads the shared LibraryDatabasePath and
    ''' DataPath, so both must be set before the call.
    ''' </summary>
    Public Shared Sub UpdateRecordSeriesAndTagInfo(intRecordID As Integer, lpSrcClkPkgPath As String)
        Dim patchPkg As ClkPackage = Nothing
        Dim existingPkg As ClkPackage = Nothing, libWriter As CvdbWriter = Nothing
        Try
            patchPkg = New ClkPackage
            patchPkg.ReadClk(lpSrcClkPkgPath, False)
            existingPkg = New ClkPackage
            existingPkg.ReadLibraryRecord(False, intRecordID, LibraryDatabasePath, DataPath)
            patchPkg.ID = intRecordID
            If (existingPkg.CoverImage.Path.Length > 0) Then
                patchPkg.CoverImage.Path = existingPkg.CoverImage.Path
            End If

            patchPkg.Attributes = existingPkg.Attributes
            libWriter = New CvdbWriter(LibraryDatabasePath) With {.BinaryDataPath = DataPath}
            libWriter.UpdateLibraryRecordMainDetails(patchPkg)
        Catch ex2 As Threading.ThreadAbortException
            Throw ex2
        Catch ex2 As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex2, "Error occurred while UpdateRecordSeriesAndTagInfo.", "{A2D744EE-9260-454A-BD86-DB797F56166D}")
        Finally
            ' All three objects are disposed whether or not the update succeeded, and only those
            ' that were actually created.
            If (libWriter IsNot Nothing) Then
                libWriter.Dispose()
            End If
            If (existingPkg IsNot Nothing) Then
                existingPkg.Dispose()
            End If

            If (patchPkg IsNot Nothing) Then
                patchPkg.Dispose()
            End If
        End Try
    End Sub

End Class
