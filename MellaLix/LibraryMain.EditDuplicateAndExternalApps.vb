Imports ElvaRia
Imports ElvaRia.Components
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Data.Local
Imports ElvaRia.PlayerComponent
Imports SelvoRaUtility
Imports RenvoVel
Imports FenviNor
Imports MellaLix.ExtensionMethods
Imports DigitalVideoRecorder
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.ServiceProcess
Imports System.Xml.Linq

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements CvControls.Interfaces.ILibraryTreeView
    Implements IServiceProvider

    Private Const DefaultApplicationTitle As String = "ElvaRia Publisher"


#Region "Button Handlers/Methods to edit AND restore selected node from the Library Treeview"

#Region "Library Treeview->Main-Level Menu Buttons->Edit->Video"

    Private Sub EditImageCollection()
        Try

            Dim selectedRecordId = 0
            Dim selectedRecordParentId = 0
            Try
                ' TryParse leaves the id at 0 when the Tag is not integer text. The empty
                ' Catch also keeps 0 if the field node is Nothing.
                If Not node.Tag Is Nothing Then Integer.TryParse(node.Tag.ToString, selectedRecordId)
            Catch
            End Try
            Try
                ' A root node has no Parent, so this throws. The empty Catch leaves the parent
                ' id at 0 in that case.
                If Not node.Parent.Tag Is Nothing Then Integer.TryParse(node.Parent.Tag.ToString, selectedRecordParentId)
            Catch
            End Try

            Dim recordExists As Boolean = False
            Dim recordTitle As String = String.Empty
            Dim dLib As DirectLibraryDataSource

            Using evaf As New EditVideoAdvancedForm(selectedRecordId, selectedRecordParentId, Me)
                ' Passes the same value as the image index that EditItemButton_Click
                ' dispatches on for this branch.
                evaf.SetEditFormAttributes(ClkPackage.ObjectType.ImageCollection)
                evaf.ShowDialog(Me)
                ' Read the results while the form is still in scope. The Using block disposes
                ' it on the next line.
                recordExists = evaf.DoesExist
                recordTitle = evaf.Title
            End Using

            dLib = GetService(Of DirectLibraryDataSource)()

            ' A missing record rebuilds the whole tree. A title of "-1" skips both the reload
            ' and the refresh, so the fields keep what is already shown.
            If recordExists = False Then
                'The record the user edited appears to not exist in ElvaRia database any more (perhaps it was deleted by another user while the user was editing it?), so refresh the treeview to remove the invalid item
                RefreshTreeViewInThread()

            Else
                'If there is no error/exception, reload video properties and then reload the record in the library Treeview
                If recordTitle <> "-1" Then
                    'If it failed, the Title would = -1, so we should not bother refreshing the details below and thereby destroying the data we have retrieved earlier for display in text fields
                    'Reload the record details from the ElvaRia Database
                    dLib.LoadRecordContent(selectedRecordId, FenviNor.ClkPackage.ObjectType.ImageCollection)
                    'Refresh the text fields with the new (updated) values
                    RefreshAudioDetails(selectedRecordId, dLib)
                    'Select the item on the Library Treeview
                    RefreshTreeNode(selectedRecordId, recordTitle, libraryTreeView.SelectedNode, libraryTreeView.SelectedNode.ImageIndex)
                End If
            End If

        Catch ex As Exception
            MsgBox(String.Format("An error has occurred whilst editing this image collection's details. Error: -1590{0}{0}Please restart ElvaRia Publisher and try again.{0}{0}Details: {1}", vbNewLine, ex.ToString), MsgBoxStyle.Exclamation, Text)
        End Try

        ' Focus is restored after the Try, so it also happens after the error message.
        libraryTreeView.Focus()

    End Sub

    Private Sub EditLearningObject()
        Try

            Dim selectedRecordId = 0
            Dim selectedRecordParentId = 0
            Try
                If Not node.Tag Is Nothing Then Integer.TryParse(node.Tag.ToString, selectedRecordId)
            Catch
            End Try
            Try
                If Not node.Parent.Tag Is Nothing Then Integer.TryParse(node.Parent.Tag.ToString, selectedRecordParentId)
            Catch
            End Try

            Dim recordExists As Boolean = False
            Dim recordTitle As String = String.Empty
            Dim dLib As DirectLibraryDataSource

            Using evaf As New EditVideoAdvancedForm(selectedRecordId, selectedRecordParentId, Me)
                ' Passes the same value as the image index that EditItemButton_Click
                ' dispatches on for this branch.
                evaf.SetEditFormAttributes(ClkPackage.ObjectType.LearningObject)
                evaf.ShowDialog(Me)
                recordExists = evaf.DoesExist
                recordTitle = evaf.Title
            End Using

            dLib = GetService(Of DirectLibraryDataSource)()

            If recordExists = False Then
                'The record the user edited appears to not exist in ElvaRia database any more (perhaps it was deleted by another user while the user was editing it?), so refresh the treeview to remove the invalid item
                RefreshTreeViewInThread()

            Else
                'If there is no error/exception, reload video properties and then reload the record in the library Treeview
                If recordTitle <> "-1" Then
                    'If it failed, the Title would = -1, so we should not bother refreshing the details below and thereby destroying the data we have retrieved earlier for display in text fields
                    'Reload the record details from the ElvaRia Database
                    dLib.LoadRecordContent(selectedRecordId, FenviNor.ClkPackage.ObjectType.LearningObject)
                    'Refresh the text fields with the new (updated) values
                    RefreshAudioDetails(selectedRecordId, dLib)

                    'Select the item on the Library Treeview
                    RefreshTreeNode(selectedRecordId, recordTitle, libraryTreeView.SelectedNode, libraryTreeView.SelectedNode.ImageIndex)
                End If
            End If

        Catch ex As Exception
            MsgBox(String.Format("An error has occurred whilst editing this learning object's details. Error: -1590{0}{0}Please restart ElvaRia Publisher and try again.{0}{0}Details: {1}", vbNewLine, ex.ToString), MsgBoxStyle.Exclamation, Text)
        End Try

        libraryTreeView.Focus()

    End Sub

    Private Sub EditPodcast()
        Try

            Dim selectedRecordId = 0
            Dim selectedRecordParentId = 0
            Try
                If Not node.Tag Is Nothing Then Integer.TryParse(node.Tag.ToString, selectedRecordId)
            Catch
            End Try
            Try
                If Not node.Parent.Tag Is Nothing Then Integer.TryParse(node.Parent.Tag.ToString, selectedRecordParentId)
            Catch
            End Try

            Dim recordExists As Boolean = False
            Dim recordTitle As String = String.Empty
            Dim dLib As DirectLibraryDataSource

            Using evaf As New EditVideoAdvancedForm(selectedRecordId, selectedRecordParentId, Me)
                ' Passes the same value as the image index that EditItemButton_Click
                ' dispatches on for this branch.
                evaf.SetEditFormAttributes(ClkPackage.ObjectType.PodcastEpisodes)
                evaf.ShowDialog(Me)
                recordExists = evaf.DoesExist
                recordTitle = evaf.Title
            End Using

            dLib = GetService(Of DirectLibraryDataSource)()

            If recordExists = False Then
                'The record the user edited appears to not exist in ElvaRia database any more (perhaps it was deleted by another user while the user was editing it?), so refresh the treeview to remove the invalid item
                RefreshTreeViewInThread()

            Else
                'If there is no error/exception, reload video properties and then reload the record in the library Treeview
                If recordTitle <> "-1" Then
                    'If it failed, the Title would = -1, so we should not bother refreshing the details below and thereby destroying the data we have retrieved earlier for display in text fields
                    'Reload the record details from the ElvaRia Database
                    dLib.LoadRecordContent(selectedRecordId, FenviNor.ClkPackage.ObjectType.Podcast)
                    'Refresh the text fields with the new (updated) values
                    RefreshPodcastChannelDetails(selectedRecordId, dLib)
                    'Select the item on the Library Treeview
                    RefreshTreeNode(selectedRecordId, recordTitle, libraryTreeView.SelectedNode, libraryTreeView.SelectedNode.ImageIndex)
                End If
            End If

        Catch ex As Exception
            MsgBox(String.Format("An error has occurred whilst editing this podcast's details. Error: -1590{0}{0}Please restart ElvaRia Publisher and try again.{0}{0}Details: {1}", vbNewLine, ex.ToString), MsgBoxStyle.Exclamation, Text)
        End Try

        libraryTreeView.Focus()

    End Sub

    ''' <summary>
    ''' Each item type opens its editor only while no package import is running
    ''' (packageImporterAsync is Nothing). An item has a single image index, so at most one
    ''' branch runs.
    ''' </summary>
    Private Sub EditItemButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Not node Is Nothing Then
            If node.ImageIndex = 0 AndAlso packageImporterAsync Is Nothing Then
                EditVideo()
            End If
            If node.ImageIndex = 3 AndAlso packageImporterAsync Is Nothing Then
                EditAudio()
            End If
            If node.ImageIndex = 4 AndAlso packageImporterAsync Is Nothing Then
                EditImageCollection()
            End If
            If node.ImageIndex = 5 AndAlso packageImporterAsync Is Nothing Then
                EditLearningObject()
            End If
            If node.ImageIndex = 6 AndAlso packageImporterAsync Is Nothing Then
                EditPodcast()
            End If
            ' Playlist renames are not blocked by a running import, unlike the editors above.
            If node.ImageIndex = 1 Or node.ImageIndex = 8 Then
                'User wants to edit a playlist, which I noted sort of leaves the item hanging 'nowhere' in the Treeview. Decided rather than a full "edit" from the Mnu, we could just do an inline edit and let the user type in a new name for their playlist
                node.BeginEdit()
            End If
        End If
    End Sub

#End Region

#Region "Library Treeview->Main-Level Menu Buttons->Edit chapters"
    Private Sub MnuEditChapters_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Try
            Dim objClkPackage As FenviNor.ClkPackage = Nothing
            Dim fileNames As List(Of String) = Nothing
            Dim chapterIds As List(Of Integer) = Nothing
            Dim localCacheFolder As String = Nothing
            Dim result As Object = Nothing
            Dim videoDownloadProgressForm As DigitalVideoRecorder.frmDVRVideoTranscodingProgress = Nothing
            ' For video records the text box holds a numeric id, and CInt throws on an empty
            ' or non-numeric value. The Catch at the end of this method only logs it, so the
            ' user sees no message.
            objClkPackage = LoadClkPackageData(CInt(txtSelectedRecordId.Text.Trim))
            If objClkPackage Is Nothing Then
                MessageBox.Show(Me, "Unable to load the video details. Please ensure ElvaRia database is accessible and then try again.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            End If
            ' Chapters being Nothing and an empty Chapters list get the same warning. A single
            ' chapter skips the merge prompt below.
            If objClkPackage.Chapters Is Nothing Or (objClkPackage.Chapters IsNot Nothing AndAlso objClkPackage.Chapters.Count = 0) Then
                MessageBox.Show(Me, "Unable to edit this video as it contains no chapter. Please select another video and try again.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return
            ElseIf objClkPackage.Chapters.Count > 1 Then
                Dim userPrompt As String = "This video contains more than one chapter and the chapters have to be merged before editing." & vbNewLine & vbNewLine & "Do you want to proceed?"
                ' The default button is No, so pressing Enter cancels the merge.
                If MessageBox.Show(Me, userPrompt, DefaultApplicationTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.No Then
                    Return
                End If
            End If
            fileNames = New List(Of String)
            ' Chapter ids are ordered by chapter number. fileNames starts empty and is passed
            ' to ValidateVideoChapters. From here on its Count is treated as the number of
            ' chapter files required.
            chapterIds = (From chapter In objClkPackage.Chapters Order By chapter.Number Select chapter.ID).ToList

            ' The result codes are: 0 loads from the video data repository, 4 goes through the
            ' local cache, and every other listed code warns and returns. A value not listed
            ' falls through the Select, and neither branch below runs, so nothing happens.
            result = ValidateVideoChapters(objClkPackage, chapterIds, fileNames)
            Select Case result
                Case 0
                    'Do nothing. Continue to video chapters editing operation.
                Case -1
                    MessageBox.Show(Me, "Exception occurs while validating video type of the chapters", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                Case 1
                    MessageBox.Show(Me, "Only .wmv, .avi and .mp4 videos are supported for video editing operation in the current version.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                Case 2
                    MessageBox.Show(Me, "Unable to edit video chapters due to a mixture of .wmv and .avi files in this video.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                Case 3
                    MessageBox.Show(Me, "Unable to retrieve the video information. Video chapters editing operation failed.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                Case 4
                    'Continue with the local cache handling below.
                Case 5
                    MessageBox.Show(Me, "Missing chapter checksum. Video chapters editing operation failed.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
                Case 6
                    MessageBox.Show(Me, "The selected chapter(s) do not have consistent file status. Video chapters editing operation failed.", Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return
            End Select
            videoDownloadProgressForm = Nothing
            If result = 0 Then
                videoDownloadProgressForm = New frmDVRVideoTranscodingProgress(objClkPackage.CvdbRecord.Title, True)
                videoDownloadProgressForm.ResetUIControls(False)
                videoDownloadProgressForm.Show()
                If videoDownloadProgressForm IsNot Nothing Then
                    videoDownloadProgressForm.UpdateMessage("Loading video(s) from video data repository...")
                End If

                ' The enclosing Try has already returned by the time this task and its
                ' continuation run. Exceptions thrown inside them are therefore neither logged
                ' nor shown by this method's Catch.
                Dim insertSmcfFileTask As New Task(Of List(Of String))(Function()
                                                                            Return InsertSMCFsToClkPackage(objClkPackage, chapterIds, fileNames)
                                                                        End Function)
                insertSmcfFileTask.ContinueWith(Sub(t)
                                                    ' The editor opens only when every required chapter
                                                    ' file came back. For example, 3 file names with 2
                                                    ' returned paths shows the error text and unlocks
                                                    ' the progress form instead.
                                                    If Not t.Result Is Nothing AndAlso t.Result.Count > 0 AndAlso t.Result.Count = fileNames.Count Then
                                                        OpenVideoInEditor(t.Result, chapterIds)

                                                    Else
                                                        If (videoDownloadProgressForm IsNot Nothing) Then
                                                            videoDownloadProgressForm.UpdateMessage("Error occurred whilst loading chapter(s) from video data repository...")
                                                            videoDownloadProgressForm.UnlockUIControls(True)
                                                        End If
                                                    End If
                                                End Sub)
                insertSmcfFileTask.Start()
            ElseIf result = 4 Then
                'Insert video chapters to cache folder
                localCacheFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "ElvaRia\VideoEditor")
                ' A partial hit counts as missing. If 2 of 3 chapters are cached, the user is
                ' still asked to download, and links are requested for every file name, not
                ' only the missing ones.
                Dim chapterCacheFiles As List(Of String) = GetChapterLocalCacheFiles(fileNames)
                If chapterCacheFiles Is Nothing OrElse chapterCacheFiles.Count <> fileNames.Count Then
                    'Video chapters are missing in cache. 
                    Dim userPrompt As String = "Chapter files are missing in local repository and ElvaRia Publisher is attempting to download them from Online." +
                                                String.Format("{0}{1}Would you like to continue?", Environment.NewLine, Environment.NewLine)

                    If MessageBox.Show(Me, userPrompt, Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2) = DialogResult.Yes Then
                        Dim listOfDownloadLinks As List(Of String) = Nothing
                        listOfDownloadLinks = GetChapterFileDownloadLinks(objClkPackage, fileNames)
                        ' Both a null list and a count mismatch abort the edit.
                        If listOfDownloadLinks Is Nothing OrElse listOfDownloadLinks.Count <> fileNames.Count Then
                            Dim errorMessage As String = "There is a chapter missing online link. The video can not be edited."
                            If listOfDownloadLinks Is Nothing Then
                                If fileNames.Count > 1 Then
                                    errorMessage = String.Format("There are {0} chapters missing online link. The video can not be edited.", fileNames.Count)
                                End If
                            Else
                                'Can't get online link for some of the video chapters
                                Dim numberOfChapterWithoutLink As Integer = fileNames.Count - listOfDownloadLinks.Count
                                If numberOfChapterWithoutLink > 1 Then
                                    errorMessage = String.Format("There are {0} chapters missing online link. The video can not be edited.", numberOfChapterWithoutLink)
                                End If
                            End If
                            MessageBox.Show(Me, errorMessage, Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return
                        End If
                        'Start AsyncVideoDownloader object to download missing video chapters
                        videoDownloadProgressForm = New frmDVRVideoTranscodingProgress(objClkPackage.CvdbRecord.Title, True)
                        videoDownloadProgressForm.ResetUIControls(False)
                        videoDownloadProgressForm.Show()
                        ' Both handlers are attached before StartDownloading, so no completion
                        ' or error event can fire before anyone is listening.
                        Dim asyncDownloader As New AsyncVideoDownloader(objClkPackage, listOfDownloadLinks, chapterIds, CurrentProxy, videoDownloadProgressForm)
                        AddHandler asyncDownloader.DownloadError, AddressOf HandleVideoDownloadError
                        AddHandler asyncDownloader.DownloadCompleted, AddressOf HandleVideoDownloadCompleteForVideoEditing
                        ' The cache sits under CommonApplicationData in ElvaRia\VideoEditor,
                        ' so every user on the machine shares the same chapter files.
                        asyncDownloader.StartDownloading(localCacheFolder)
                    Else
                        Return
                    End If
                Else
                    'Create progress form before attempting to retrieve the required chapters from local cache for Video Editor
                    videoDownloadProgressForm = New frmDVRVideoTranscodingProgress(objClkPackage.CvdbRecord.Title, True)
                    videoDownloadProgressForm.ResetUIControls(False)
                    videoDownloadProgressForm.Show()
                    If videoDownloadProgressForm IsNot Nothing Then
                        videoDownloadProgressForm.UpdateMessage("Loading video(s) from local cache repository...")
                    End If
                    'This task will populate required video chapters to local cache folder. When it completes, proceeds with launching Video Editor
                    Dim populateChapterCacheTask As New Task(Of List(Of String))(Function()
                                                                                     Return PopulateRequiredVideoChaptersInCache(objClkPackage, fileNames)
                                                                                 End Function)
                    ' Opening the editor from the cache path is left entirely to
                    ' OnVideoChaptersInCacheReady.
                    populateChapterCacheTask.ContinueWith(AddressOf OnVideoChaptersInCacheReady)
                    populateChapterCacheTask.Start()
                End If
            End If
        Catch ex As Exception
            ' The GUID tags this log entry so it can be told apart from the other handlers'
            ' entries.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{76783C54-847A-455E-BB0A-521603DB4B94}")
        End Try
    End Sub
#End Region


#Region "Library Treeview->Main-Level Menu Buttons->Duplicate video"
    Private Sub DuplicateItemButton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Try

            ' This local shadows the node field on purpose, so duplication always acts on the
            ' current tree selection.
            Dim node As TreeNode = libraryTreeView.SelectedNode
            If node Is Nothing Then Return

            Dim DuplicatedID As String = Nothing

            ' Only items with image index 0 can be duplicated. Any other selection does
            ' nothing.
            If node.ImageIndex = 0 Then
                'when a user wants to duplicate a CLK or edit media
                Dim SelectedRecordID As Integer
                ' CInt throws if the Tag is not numeric text, and that lands in the logging
                ' Catch.
                SelectedRecordID = CInt(node.Tag)

                Using DuplicateItem As New DuplicateItem(SelectedRecordID, libraryTreeView.SelectedNode.Text, ClkPackage.ObjectType.Video, Me.Text)
                    DuplicateItem.InitializeServices(Me)
                    DuplicateItem.ShowDialog()
                    DuplicatedID = DuplicateItem.DuplicateVideoID
                End Using

                ' An empty id means the user cancelled or the duplication failed. The tree is
                ' then left untouched.
                If String.IsNullOrEmpty(DuplicatedID) Then
                    'the user has cancelled the duplication or have encountered an error while duplicating
                    Exit Sub
                End If

                Dim dLib As DirectLibraryDataSource = GetService(Of DirectLibraryDataSource)()
                ' The whole library is reloaded and the tree rebuilt so the new copy appears.
                ' The old node object is only used afterwards for its Tag.
                dLib.LoadAllLibraryContent()
                RefreshTreeView(dLib)

                ' Expand the Treeview objects up to the video they're after, as if we expand everything, it looks wrong if there are a lot of folders
                ExpandTreeViewObject(node.Tag, node.ImageIndex)
                If Not String.IsNullOrEmpty(DuplicatedID) Then
                    'if a duplicate event was completed, then highlight the duplicated file
                    SelectItemFromLibraryTree(DuplicatedID)
                End If
            End If

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{3F1EC691-7C86-43E7-821F-C99144C15FA6}")
        End Try
    End Sub

#End Region

#Region "Library Treeview->Main-Level Menu Buttons->Edit->Advanced..."
    'Here we manually want to edit a video file using the advanced window for editing video information.
    'Once successful, modify the details on screen to show to user their changed value. i.e. the keywords or the captions

#Region "Handle Video Advanced Edit"

    ''' <summary>
    ''' Any mouse press on these read-only detail boxes opens the advanced edit form for the
    ''' selected item.
    ''' </summary>
    Private Sub VideoDetailsTextBox_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles descriptionTextBox.MouseDown, itemCodeTextBox.MouseDown, producerTextBox.MouseDown, yearTextBox.MouseDown, durationTextBox.MouseDown, videoTitleTextBox.MouseDown, ageGroupTextBox.MouseDown, ratingTextBox.MouseDown, txtSeriesName.MouseDown
        Try
            ' Fix so that the group text box's right click menu opens                
            If libraryTreeView Is Nothing OrElse libraryTreeView.SelectedNode Is Nothing Then Exit Sub

            ' A tree node's Tag can hold either a CLK instance or a record id. The Tag decides
            ' which edit form opens.
            If TypeOf libraryTreeView.SelectedNode.Tag Is ElvaRia.Components.CommonFolder.CLK Then
                InvokeAdvancedCLKEditForm(DirectCast(libraryTreeView.SelectedNode.Tag, ElvaRia.Components.CommonFolder.CLK))
            Else
                InvokeAdvancedEditForm(FenviNor.ClkPackage.ObjectType.Video)
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{7FCF7E94-0EF7-4E9F-AA91-2D854A5DF96D}")
        End Try
    End Sub

    Private Sub InvokeAdvancedCLKEditForm(ByVal clk As ElvaRia.Components.CommonFolder.CLK)
        Try
            Using EditForm As New EditCLKVideoAdvancedForm(clk, Me)
                ' Audio CLKs use the audio attributes. Every other object type uses the video ones.
                If clk.ObjectTypeValue = FenviNor.ClkPackage.ObjectType.Audio Then
                    EditForm.SetEditFormAttributes(ClkPackage.ObjectType.Audio)
                Else
                    EditForm.SetEditFormAttributes(ClkPackage.ObjectType.Video)
                End If
                EditForm.ShowDialog(Me)
                ' The form's Result is Nothing when nothing is to be saved. An empty id text
                ' also skips the save.
                If Not EditForm Is Nothing AndAlso EditForm.Result IsNot Nothing AndAlso Not String.IsNullOrEmpty(txtSelectedRecordId.Text) Then
                    ' For a CLK node the selected-record text box is used as a file path. The
                    ' XML returned by Result.Save is written there, replacing the file, before
                    ' the screen and the tree node are refreshed.
                    EditForm.Result.Save.Save(txtSelectedRecordId.Text, SaveOptions.None)
                    RefreshCLKDetails(EditForm.Result)

                    'If other parts of the application are pointing to the original CLK instance, it needs to be refreshed too.
                    libraryTreeView.SelectedNode.Tag = EditForm.Result
                    libraryTreeView.SelectedNode.Text = EditForm.Result.Title
                End If
            End Using
            libraryTreeView.Focus()
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{13324F28-82A1-464F-9199-BC345C299139}")
        End Try
    End Sub

    ''' <summary>
    ''' Invokes EditVideoAdvancedForm to modify an object that has been selected from the library treeview.
    ''' </summary>
    ''' <param name="objectType"></param>
    Private Sub InvokeAdvancedEditForm(ByVal objectType As FenviNor.ClkPackage.ObjectType)
        Try
            ' And does not short-circuit, so SelectedNode.ImageIndex is evaluated even when
            ' the id text is empty. With no selected node this throws and ends in the error
            ' message. The image index check keeps the form from opening for an item of
            ' another type.
            If Not String.IsNullOrEmpty(txtSelectedRecordId.Text) And libraryTreeView.SelectedNode.ImageIndex = GetLibraryTreeImageIndexByObjectType(objectType) Then
                'The user must have selected an item - display the Advanced Edit Screen
                'All details are manually entered, and then the system checks the details to see if we need to make any changes
                'to the item in ElvaRia. If any changes are made, we save the new details on the library database here (the details are
                'used to show userdetails in the item on the Treeview itself), and if anything changed, we make the repackage option
                'screen appear
                Using EditForm As New EditVideoAdvancedForm(CInt(txtSelectedRecordId.Text), 0, Me)
                    'Show the form slightly differently for videos, audio etc.
                    EditForm.SetEditFormAttributes(objectType)
                    EditForm.ShowDialog(Me)

                    Dim dLib As DirectLibraryDataSource

                    dLib = GetService(Of DirectLibraryDataSource)()

                    'Handle import
                    If Not EditForm.DoesExist Then
                        'The record the user edited appears to not exist in ElvaRia database any more (perhaps it was deleted by another user while the user was editing it?), so refresh the treeview to remove the invalid item
                        RefreshTreeViewInThread()
                    Else
                        'If there is no error/exception, reload video properties and then reload the record in the library Treeview
                        If Not EditForm Is Nothing AndAlso Not String.IsNullOrEmpty(EditForm.Title) AndAlso EditForm.Title <> "-1" AndAlso
                           Not String.IsNullOrEmpty(txtSelectedRecordId.Text) Then
                            'If it failed, the Title would = -1, so we should not bother refreshing the details below and thereby destroying the data we have retrieved earlier for display in text fields
                            'Reload the record details from the ElvaRia Database
                            Dim recordId = CInt(txtSelectedRecordId.Text)
                            dLib.LoadRecordContent(recordId, objectType)
                            ' Only audio and video refresh the detail text fields. The other
                            ' three types just reload the record and update the tree node.
                            Select Case objectType
                                Case FenviNor.ClkPackage.ObjectType.Audio
                                    'Refresh the text fields with the new (updated) values
                                    RefreshAudioDetails(recordId, dLib)

                                Case FenviNor.ClkPackage.ObjectType.Video
                                    RefreshVideoDetails(recordId, dLib)

                                Case FenviNor.ClkPackage.ObjectType.ImageCollection

                                Case FenviNor.ClkPackage.ObjectType.LearningObject

                                Case FenviNor.ClkPackage.ObjectType.Podcast

                            End Select
                            'Select the item on the Library Treeview
                            RefreshTreeNode(recordId, EditForm.Title, libraryTreeView.SelectedNode, GetLibraryTreeImageIndexByObjectType(objectType))
                        End If

                    End If
                End Using
            End If
            ' Focus is restored only on success, because this line is inside the Try.
            libraryTreeView.Focus()
        Catch ex As Exception
            ' Image collections, learning objects and podcasts keep the "Unknown" message.
            Dim advancedMessage As String = "Unknown"
            Select Case objectType
                Case FenviNor.ClkPackage.ObjectType.Audio
                    advancedMessage = "An error has occurred whilst retrieving the audio details from the ElvaRia database. Error: -1220"
                Case FenviNor.ClkPackage.ObjectType.ImageCollection

                Case FenviNor.ClkPackage.ObjectType.LearningObject

                Case FenviNor.ClkPackage.ObjectType.Podcast

                Case FenviNor.ClkPackage.ObjectType.Video
                    advancedMessage = "An error has occurred whilst retrieving the video details from the ElvaRia database. Error: -1220"
            End Select
            MsgBox(advancedMessage, MsgBoxStyle.Exclamation, Text)
        End Try

    End Sub


#End Region


#End Region


#Region "Library Treeview->Main-Level Menu Buttons->Others->Open with media publisher manager"

    Private Function CanMediaPublisherAppBeFound() As Boolean
        If System.IO.File.Exists(GetMediaPublisherAppPath()) = True Then
            Return True
        Else
            'The required Media Publisher Manager file could not be found
            Return False
        End If
    End Function

    Private Function GetMediaPublisherAppPath() As String
        ' For example, an executable in C:\App resolves to C:\App\Media Publisher
        ' Manager\ElvaRia.MediaPublisher.Manager.exe.
        Return Path.Combine(Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), "Media Publisher Manager"), "ElvaRia.MediaPublisher.Manager.exe")
    End Function

    Private Sub OpenWithMediaPublisherManagerMenuItem_OnClick(ByVal sender As Object, ByVal e As System.EventArgs)
        InvokeMediaPublisherManager(GetMediaPublisherAppPath)
    End Sub

    Private Sub InvokeMediaPublisherManager(ByVal pathToManager As String)
        ' A missing Manager executable, an empty id, or a non-video selection silently does
        ' nothing.
        If System.IO.File.Exists(pathToManager) Then
            'The required Media Publisher Manager file exists
            If txtSelectedRecordId.Text <> "" AndAlso Me.libraryTreeView.SelectedNode IsNot Nothing AndAlso Me.libraryTreeView.SelectedNode.ImageIndex = 0 Then
                'The user must have selected an item
                Try
                    ' The record id is passed as the only command-line argument.
                    System.Diagnostics.Process.Start(pathToManager, txtSelectedRecordId.Text)
                Catch ex As Exception
                    MsgBox("Failed to start the Media Publisher Manager." + System.Environment.NewLine + System.Environment.NewLine + ex.Message, MsgBoxStyle.Exclamation, Text)
                End Try
            End If
        End If
    End Sub

#End Region

#End Region

#Region "Utility methods"

    Private Function GetBatchUploaderAppPath() As String
        ' Same folder as the Media Publisher Manager, with the BatchUploader executable.
        Return Path.Combine(Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), "Media Publisher Manager"), "ElvaRia.MediaPublisher.BatchUploader.exe")
    End Function

    Private Function CanBatchUploaderAppBeFound() As Boolean
        Return System.IO.File.Exists(GetBatchUploaderAppPath())
    End Function

    Private Sub InitializeBatchUploader()
        ' Visibility is decided once, when this runs. Later changes on disk do not show or
        ' hide the menu item.
        mnuBatchUploader.Visible = CanBatchUploaderAppBeFound()
    End Sub

    Private Sub mnuBatchUploader_Click(sender As Object, e As EventArgs) Handles mnuBatchUploader.Click
        Dim path = GetBatchUploaderAppPath()
        ' Checked again because the file can be removed after the menu item was made visible.
        If System.IO.File.Exists(path) Then
            Try
                System.Diagnostics.Process.Start(path)
            Catch ex As Exception
                MsgBox("Failed to start the Batch Uploader." + System.Environment.NewLine + System.Environment.NewLine + ex.Message, MsgBoxStyle.Exclamation, Text)
            End Try
        End If
    End Sub

#End Region
End Class
