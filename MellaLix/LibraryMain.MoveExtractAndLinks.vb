' Handles clicks and commands on the library main form. Clicks on the detail text boxes open an
' advanced edit dialog for the selected record. When the dialog closes, the handler either
' rebuilds the tree because the record is gone, or reloads the record, redraws its detail panel
' and renames its node through RefreshTreeNode. Other handlers block label edits on folders, stop
' closing while the recorder is still running, bulk-import package files into a newly inserted
' category, pass the move button to the record or category move form, and open child forms for
' extracting and for link management. Throughout, a tree node's ImageIndex acts as the record
' type, and its Tag holds the record id either as an Int32 or as its string form. Child forms come
' from GetLibraryChildForm under a key and are shown modelessly with ShowChildForm, and most
' errors are logged with an identifier string rather than shown.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports System.IO
Imports System.Web.HttpUtility
Imports System.Xml.XPath
Imports efd.clickXML.CXMLClient
Imports ElvaRia
Imports ElvaRia.Data.Local
Imports DigitalVideoRecorder
Imports ElvaRia.Windows.WindowsServices
Imports ElvaRia.Upload.Components.au.com.elvaria.home
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Forms
Imports FenviNor
Imports FenviNor.Log
Imports ElvaRia.Upload.Manager
Imports ElvaRia.Cache.Manager
Imports FenviNor.XStandardUtil
Imports ElvaRia.Library.Components.Configuration
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Components.CommonFolder
Imports Microsoft.Win32
Imports ElvaRia.Options
Imports ElvaRia.Library.Components.DeviceMonitoring
Imports ElvaRia.CvControls
Imports ElvaRia.CvControls.Extensions
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Upload.Components.Data
Imports ElvaRia.Components.OS

Partial Public Class LibraryMain
    Inherits Form
    Implements ILibraryTreeView
    Implements IServiceProvider

    ''' <summary>
    ''' Acts only when a record id is displayed and the selected node has image index 6. The dialog
    ''' is set up for podcast episodes, but the reload below uses the Podcast type, so the channel
    ''' record is what gets refreshed. A dialog Title of "-1" skips the refresh altogether.
    ''' </summary>
    Private Sub PodcastDetailsTextBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles podcastDescriptionTextBox.MouseDown, podcastItemCodeTextBox.MouseDown, podcastProducerTextBox.MouseDown, podcastTitleTextBox.MouseDown, podcastAgeGroupTextBox.MouseDown, podcastSourceTextBox.MouseDown, podcastPublisherTextBox.MouseDown
        Try
            If txtSelectedRecordId.Text <> "" And libraryTreeView.SelectedNode.ImageIndex = 6 Then
                ' CType throws on a non-numeric id, and the Catch below reports it with the fixed
                ' error message.
                Dim editAdvancedForm As New EditVideoAdvancedForm(CType(txtSelectedRecordId.Text, Integer), 0, Me)
                editAdvancedForm.SetEditFormAttributes(ClkPackage.ObjectType.PodcastEpisodes)
                editAdvancedForm.ShowDialog(Me)
                ' The data source is fetched only after the modal dialog returns, because it is
                ' needed only for the refresh branch.
                Dim directSource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                ' When DoesExist is false, the record is treated as deleted, so the whole tree is
                ' rebuilt instead of one node being renamed.
                If Not editAdvancedForm.DoesExist Then
                    'podcast has been deleted.
                    RefreshTreeViewInThread()
                ElseIf editAdvancedForm.Title <> "-1" Then
                    'refresh podcast channel info
                    Dim id As Integer = CInt(txtSelectedRecordId.Text)
                    ' The record content is reloaded before RefreshPodcastChannelDetails runs, so
                    ' the panel shows the values the dialog saved and not the earlier ones.
                    directSource.LoadRecordContent(id, ClkPackage.ObjectType.Podcast)
                    RefreshPodcastChannelDetails(id, directSource)
                    ' The search starts at the selected node itself with image index 6. That node
                    ' is renamed when its Tag is an Int32 equal to the id; otherwise only its
                    ' descendants are checked.
                    RefreshTreeNode(CInt(txtSelectedRecordId.Text), editAdvancedForm.Title, libraryTreeView.SelectedNode, 6)
                End If
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' here after its DoesExist and Title values have been read.
                editAdvancedForm.Dispose()
            End If
            ' Focus goes back to the tree so that the clicked read-only text box does not keep it.
            libraryTreeView.Focus()
        Catch ex As Exception
            MsgBox("An error has occurred whilst retrieving the podcast details from the ElvaRia database. Error: -1220", MsgBoxStyle.Exclamation, Text)
        End Try
    End Sub

    ''' <summary>
    ''' When the node's Tag holds a CLK object, that object is edited through the CLK form. Any
    ''' other Tag falls back to the record-id based editor for Audio. This handler has no Try block
    ''' and no image-index check.
    ''' </summary>
    Private Sub AudioDetailsTextBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles audioYearTextBox.MouseDown, audioDurationTextBox.MouseDown, audioTitleTextBox.MouseDown, audioDescriptionTextBox.MouseDown, audioSourceTextBox.MouseDown, audioItemCodeTextBox.MouseDown, audioProducerTextBox.MouseDown, audioAgeGroupTextBox.MouseDown
        Dim cacheInfo As CLK = TryCast(libraryTreeView.SelectedNode.Tag, CLK)
        If cacheInfo IsNot Nothing Then
            InvokeAdvancedCLKEditForm(cacheInfo)
        Else
            InvokeAdvancedEditForm(ClkPackage.ObjectType.Audio)
        End If
    End Sub

    'modified on 11 July 2007 for the Image Collection Details Textboxes
    Private Sub ImageDetailsTextBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles imageTitleTextBox.MouseDown, imageProducerTextBox.MouseDown, imageAgeGroupTextBox.MouseDown, imageItemCodeTextBox.MouseDown, imageSourceTextBox.MouseDown, imageDescriptionTextBox.MouseDown, imageYearTextBox.MouseDown
        ' Same flow as the podcast handler, but for image index 4 and the ImageCollection type,
        ' and the error message includes the exception text.
        Try
            If txtSelectedRecordId.Text <> "" And libraryTreeView.SelectedNode.ImageIndex = 4 Then
                Dim editAdvancedForm As New EditVideoAdvancedForm(CType(txtSelectedRecordId.Text, Integer), 0, Me)
                editAdvancedForm.SetEditFormAttributes(ClkPackage.ObjectType.ImageCollection)
                editAdvancedForm.ShowDialog(Me)
                Dim directSource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                If Not editAdvancedForm.DoesExist Then
                    ' The record was removed in the dialog, so the tree is rebuilt in full.
                    RefreshTreeViewInThread()
                ElseIf editAdvancedForm.Title <> "-1" Then
                    Dim id As Integer = CInt(txtSelectedRecordId.Text)
                    ' The image collection is reloaded first so RefreshImageDetails reads the
                    ' values the dialog saved.
                    directSource.LoadRecordContent(id, ClkPackage.ObjectType.ImageCollection)
                    RefreshImageDetails(id, directSource)
                    ' Only a node with image index 4 and this id is renamed, so a video or audio
                    ' node that shares the same numeric id is left alone.
                    RefreshTreeNode(CInt(txtSelectedRecordId.Text), editAdvancedForm.Title, libraryTreeView.SelectedNode, 4)
                End If
                editAdvancedForm.Dispose()
            End If
            libraryTreeView.Focus()
        Catch ex As Exception
            MsgBox(String.Format("An error has occurred whilst retrieving the image collection details from the ElvaRia database. Error: -1220{0}" & vbCrLf & "Error: {1}", vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Text)
        End Try
    End Sub

    ''' <summary>
    ''' Same flow again, for learning objects at image index 5.
    ''' </summary>
    Private Sub loDetailsTextBox_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles loDescriptionTextBox.MouseDown, loSourceTextBox.MouseDown, loItemCodeTextBox.MouseDown, loProducerTextBox.MouseDown, loYearTextBox.MouseDown, loTitleTextBox.MouseDown, loAgeGroupTextBox.MouseDown
        Try
            If txtSelectedRecordId.Text <> "" And libraryTreeView.SelectedNode.ImageIndex = 5 Then
                Dim editAdvancedForm As New EditVideoAdvancedForm(CType(txtSelectedRecordId.Text, Integer), 0, Me)
                editAdvancedForm.SetEditFormAttributes(ClkPackage.ObjectType.LearningObject)
                editAdvancedForm.ShowDialog(Me)
                Dim directSource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                If Not editAdvancedForm.DoesExist Then
                    ' The record no longer exists, so the tree is rebuilt.
                    RefreshTreeViewInThread()
                ElseIf editAdvancedForm.Title <> "-1" Then
                    Dim id As Integer = CInt(txtSelectedRecordId.Text)
                    ' The learning object is reloaded before its detail panel is redrawn.
                    directSource.LoadRecordContent(id, ClkPackage.ObjectType.LearningObject)
                    RefreshLearningObjectDetails(id, directSource)
                    RefreshTreeNode(CInt(txtSelectedRecordId.Text), editAdvancedForm.Title, libraryTreeView.SelectedNode, 5)
                End If
                editAdvancedForm.Dispose()
            End If
            libraryTreeView.Focus()
        Catch ex As Exception
            MsgBox(String.Format("An error has occurred whilst retrieving the learning object details from the ElvaRia database. Error: -1220{0}" & vbCrLf & "Error: {1}", vbCr, ex.Message), MsgBoxStyle.Exclamation, Text)
        End Try
    End Sub

    ''' <summary>
    ''' Depth-first search that sets the Text of nodes whose Tag is an Int32 equal to id and whose
    ''' ImageIndex equals nodeTypeImageIndex. Example: with id 42 and index 4, a node tagged 42 with
    ''' ImageIndex 0 is not renamed. Once a direct child matches, Exit For stops that level, but
    ''' subtrees of earlier siblings have already been searched, so matches in different branches
    ''' can all be renamed.
    ''' </summary>
    Private Sub RefreshTreeNode(ByVal id As Integer, ByVal newText As String, ByVal topNode As TreeNode, ByVal nodeTypeImageIndex As Integer)
        Try
            ' A missing start node simply leaves the tree unchanged.
            If topNode Is Nothing Then
            Else
                ' The start node is tested first, so a caller passing the matching node itself
                ' gets it renamed without any descent.
                If (topNode.Tag IsNot Nothing) AndAlso (TypeOf topNode.Tag Is Int32) AndAlso ((CType(topNode.Tag, Int32) = id) And topNode.ImageIndex = nodeTypeImageIndex) Then
                    topNode.Text = newText
                Else
                    For Each node As TreeNode In topNode.Nodes
                        If (node IsNot Nothing) AndAlso (TypeOf node.Tag Is Int32) AndAlso ((CType(node.Tag, Int32) = id) And node.ImageIndex = nodeTypeImageIndex) Then
                            node.Text = newText
                            Exit For
                        Else
                            If node.Nodes IsNot Nothing Then
                                ' Recursing with the child as the new top node re-tests that
                                ' child, which is harmless because it has already failed the same
                                ' test.
                                RefreshTreeNode(id, newText, node, nodeTypeImageIndex)
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Errors are logged only, so a failed rename leaves the old text with no message to
            ' the user.
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{CD2A9423-3750-48A5-8B96-967E30E36319}")
        End Try
    End Sub

    ''' <summary>
    ''' Label editing is cancelled for the first root node and for nodes tagged with a folder
    ''' object, so only content nodes can be renamed in place.
    ''' </summary>
    Private Sub LibraryTreeView_BeforeLabelEdit(ByVal sender As System.Object, ByVal e As NodeLabelEditEventArgs) Handles libraryTreeView.BeforeLabelEdit
        Dim cancelEdit As Boolean = False

        If e.Node Is libraryTreeView.Nodes.Item(0) OrElse TypeOf e.Node.Tag Is IFolder OrElse TypeOf e.Node.Tag Is RootFolder Then
            cancelEdit = True
        End If
        e.CancelEdit = cancelEdit
    End Sub

    ''' <summary>
    ''' When the recorder instance is still alive, the user is warned and the close is cancelled. An
    ''' exception from that check is swallowed, so the form then closes.
    ''' </summary>
    Private Sub LibraryMain_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Try
            If Not IsDVRDisposed(cdvrApp) Then
                MsgBox(String.Format("{0} has detected that the ElvaRia Digital Video Recorder is still running.", Text) & vbNewLine & vbNewLine _
                     & String.Format("Please close the ElvaRia Digital Video Recorder before exiting the {0}.", Text), MsgBoxStyle.Exclamation, Me.Text)
                e.Cancel = True
            End If
        Catch ex As Exception
        End Try
        ' The volume level is saved even when the close was cancelled above. If the service is
        ' missing, the call throws and is logged, and the close is not blocked.
        Dim volumeLevelMonitor As ApplicationVolumeLevelMonitor = CType(GetService(GetType(ApplicationVolumeLevelMonitor)), ApplicationVolumeLevelMonitor)
        Try
            volumeLevelMonitor.MarkVolumeLevel()
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurred while saving application volume level.", "{C1DF1C92-33EE-43A8-A63B-0A246CE4FC39}")
        End Try
    End Sub

    ''' <summary>
    ''' Lets the user pick several package files, inserts a new top-level category, reads back its
    ''' id and adds a node for it under the first root node. Each selected file is then imported
    ''' into that node, and the tree is rebuilt once at the end. Nothing happens when the dialog is
    ''' cancelled.
    ''' </summary>
    Public Sub BulkImportVideoModule()
        Dim ofd As New OpenFileDialog
        ofd.RestoreDirectory = True
        ofd.Filter = "ElvaRia Video Package (*.clk)|*.clk"
        ofd.Multiselect = True

        If ofd.ShowDialog() = DialogResult.OK Then
            Dim sourceFiles() As String = ofd.FileNames()

            'Insert the new category into the cv_Categories table as a show all records...
            Dim parentCategoryName As String = "New Videos"
            ' Each call inserts another row with this title, so running the import again creates
            ' another category of the same name.
            Dim strSQL As String = "INSERT INTO CV_Categories (ParentID, CategoryTitle) VALUES (0, 'New Videos');"
            Dim dt As New Database
            Dim cnDatabase As OleDbConnection = dt.GetConnection()

            'Run the query to add the new category code into the Categories table...
            Dim cmdGroupCode As OleDbCommand = New OleDbCommand(strSQL, cnDatabase)
            ' The command opens its connection itself, and Finally closes it even when the insert
            ' fails.
            cmdGroupCode.Connection.Open()
            Try
                cmdGroupCode.ExecuteNonQuery()
            Finally
                cmdGroupCode.Connection.Close()
            End Try

            'Return the newly created category's CategoryID...
            strSQL = "SELECT * FROM CV_Categories WHERE CategoryTitle = '" & parentCategoryName & "' ORDER BY ID DESC;"
            Dim cmdCatID As OleDbCommand = New OleDbCommand(strSQL, cnDatabase)
            cmdCatID.CommandTimeout = 30
            Dim daCatID As New OleDbDataAdapter
            daCatID.SelectCommand = cmdCatID
            Dim ctSet As New DataSet
            ' The adapter opens and closes the connection itself when it is closed, so no explicit
            ' Open is needed here.
            daCatID.Fill(ctSet, "Categories")
            Dim catTable As DataTable = ctSet.Tables("Categories")
            ' If no row matched, Rows(0) throws and the exception leaves this method, because this
            ' part is outside any Try.
            Dim catID As Integer = CInt(catTable.Rows(0)("ID"))

            'close off the connections and datasets...
            catTable.Dispose()
            ctSet.Dispose()
            cmdCatID.Connection.Dispose()
            cmdCatID.Dispose()
            cnDatabase.Close()
            cnDatabase.Dispose()

            ' Image index 1 is the index that the move handler treats as a category, so the new
            ' node can be moved like other folders. Its Tag holds the id as a string.
            Dim newVideosNode As New TreeNode
            newVideosNode.ImageIndex = 1
            newVideosNode.SelectedImageIndex = 1
            newVideosNode.Text = "New Videos"
            newVideosNode.Tag = catID.ToString

            ' The node is added before any import starts, because each importer receives it as its
            ' target node.
            libraryTreeView.Nodes(0).Nodes.Add(newVideosNode)

            For Each strSourceFilePath As String In sourceFiles
                Try
                    ' An import starts only when no importer is held in the field. The field is
                    ' cleared at the end of every pass, so each file gets a new importer.
                    If packageImporterAsync Is Nothing Then
                        ' The extension test ignores case, so a file ending in ".CLK" is
                        ' accepted as well.
                        If String.Equals(System.IO.Path.GetExtension(strSourceFilePath), ".clk", StringComparison.OrdinalIgnoreCase) Then
                            ' The chosen paths were already copied into sourceFiles, so the dialog
                            ' is no longer needed.
                            ofd.Dispose()
                            Me.Refresh()
                            Me.Cursor = Cursors.AppStarting

                            ' Each importer gets this form and the new category node so the
                            ' imported content lands under that category.
                            packageImporterAsync = New CVPackageImporterAsync(Me)
                            packageImporterAsync.FileName = strSourceFilePath
                            packageImporterAsync.SelectedNode = newVideosNode
                            Try
                                ' A package that fails validation ends the whole method: later
                                ' files are not imported and the final tree refresh does not run.
                                If Not packageImporterAsync.ValidateElvaRiaPackage(strSourceFilePath) Then
                                    packageImporterAsync = Nothing
                                    Me.Cursor = Cursors.Default
                                    Exit Sub
                                End If
                            Catch ex As ArgumentException
                                ' An ArgumentException from validation marks only this file as
                                ' bad, and the loop moves on to the next one.
                                packageImporterAsync = Nothing
                                MessageBox.Show(Me, "The source package file is not a valid ElvaRia Video package. Or the file is corrupted.", Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Continue For
                            End Try
                            packageImporterAsync.CopyElvaRiaFilesAsync()
                        Else
                            ' A wrong extension shows a message and the loop continues with the
                            ' next file.
                            MsgBox("The selected file is not a valid ElvaRia Video Package." & vbCr & vbCr _
                                    & "Please ensure that the file is compatible with ElvaRia 2004." & vbCr & vbCr _
                                    & "For more information, please visit " & ElvaRia.Resources.HelpSupport, MsgBoxStyle.Exclamation, Text)
                        End If
                        packageImporterAsync = Nothing
                    End If
                Catch ex As Exception
                    Me.Cursor = Cursors.Default
                    ' Any other failure is shown with the exception text, the importer is cleared,
                    ' and the next file is still attempted.
                    MsgBox(String.Format("An error has occurred while importing, please restart ElvaRia Publisher. Error: -1060{0}" & vbCrLf & "Error: {1}{2}" & vbCrLf & "If the problem persists, contact technical support.", vbCr, ex.Message, vbCr), MsgBoxStyle.Critical, Text)
                    packageImporterAsync = Nothing
                End Try
                Me.Cursor = Cursors.Default
            Next
            ' A single rebuild after all files keeps the tree from being rebuilt once per package.
            RefreshTreeViewInThread()
        End If
    End Sub

    ''' <summary>
    ''' Chooses between the record move form and the category move form from the selected node's
    ''' ImageIndex. The nullable flag is True for a record, False for a folder, and Nothing for an
    ''' unsupported node, which gets a message. Example: ImageIndex 0 moves a Video record with
    ''' index 1, while 1 or 8 moves a category with index 2.
    ''' </summary>
    Private Sub MoveItemButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles moveItemButton.Click
        Try
            ' GUI management
            Dim node As TreeNode = libraryTreeView.SelectedNode
            Dim directSource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()

            Dim doesRecordExist As Boolean? = Nothing

            Dim recordName As String = Me.Text
            ' The Tag is converted before the type check, so a node with a non-numeric Tag throws
            ' here and is only logged, with no message to the user.
            Dim recordObjectID As Integer = CInt(node.Tag)
            Dim recordObjectType As ClkPackage.ObjectType = Nothing
            Dim recordNodeName As String = node.Text
            Dim imageIndex As Integer = -1 'update later
            Select Case node.ImageIndex

                Case 0 ' category 
                    recordObjectType = ClkPackage.ObjectType.Video
                    imageIndex = 1
                    doesRecordExist = True

                Case 1, 8 ' Show all  or note
                    recordObjectType = ClkPackage.ObjectType.Category
                    imageIndex = 2
                    doesRecordExist = False

                Case 3 ' for Audio type
                    recordObjectType = ClkPackage.ObjectType.Audio
                    imageIndex = 3
                    doesRecordExist = True

                Case 4 ' for Image Collection
                    recordObjectType = ClkPackage.ObjectType.ImageCollection
                    imageIndex = 4
                    doesRecordExist = True

                Case 5 ' for learning object 
                    recordObjectType = ClkPackage.ObjectType.LearningObject
                    imageIndex = 5
                    doesRecordExist = True

                Case 6 ' for podcast 
                    recordObjectType = ClkPackage.ObjectType.Podcast
                    imageIndex = 6
                    doesRecordExist = True

                Case Else ' fall through 
                    doesRecordExist = Nothing ' no move process
            End Select
            ' Nothing comes only from Case Else, so any node type not listed above ends here.
            If doesRecordExist.HasValue = False Then
                MsgBox("Please select a video or folder and try again.", MsgBoxStyle.Information, "ElvaRia")
            Else
                If doesRecordExist = True Then ' is record
                    ' The form's own caption is passed as the record name, and the node name is
                    ' passed separately as recordNodeName.
                    MoveRecordInMoveForm( _
                                   recordName, _
                                   libraryTreeView, _
                                   contentNodeList, _
                                   node, _
                                   imageIndex, _
                                   recordObjectID, _
                                   recordNodeName, _
                                   recordObjectType)
                Else ' is folder
                    MoveCategoryInMoveForm( _
                                       recordName, _
                                       libraryTreeView, _
                                       contentNodeList, _
                                       node, _
                                       imageIndex, _
                                       recordObjectID, _
                                       recordNodeName)
                End If ' is record or folder
            End If
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{FA652CD9-ED86-4BB3-B233-C59F33A01116}")
        End Try
    End Sub

    ''' <summary>
    ''' The organise dialog is disposed by Using, and the tree is rebuilt afterwards whatever the
    ''' dialog returned, since content may have been reorganised.
    ''' </summary>
    Private Sub OrganiseContentMenuItemButton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Using dlg As New DataOrganization.OrganizeContentForm()
            dlg.ShowDialog(Me)
        End Using

        RefreshTreeViewInThread()
    End Sub

    ''' <summary>
    ''' Opens the extract form for the selected record. It first checks that the package utility
    ''' library exists in the application folder and reports a missing file before doing anything
    ''' else. Only nodes whose Tag parses as an integer and whose ImageIndex is 0, 3 or 4 get a
    ''' form.
    ''' </summary>
    Private Sub ExtractVideoFromLibraryServer(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim nodeType As Integer = 0
        Dim videoID As Integer = 0
        Dim packageUtilPath As String = Nothing
        Dim currentNode As TreeNode = Nothing
        Dim extractForm As ExtractObject = Nothing

        Try
            packageUtilPath = System.IO.Path.Combine(AppPath, "FenviNor.dll")
            If Not System.IO.File.Exists(packageUtilPath) Then
                MsgBox("ElvaRia could not locate FenviNor.dll" + vbCrLf + vbCrLf + _
                    "Please re-install the application and try again." + vbCrLf + vbCrLf + _
                    "File: " + vbCrLf + packageUtilPath, MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, Me.Text)
                Exit Sub
            End If

            currentNode = libraryTreeView.SelectedNode
            If currentNode IsNot Nothing AndAlso _
                currentNode.Tag IsNot Nothing AndAlso _
                Int32.TryParse(CStr(currentNode.Tag), videoID) Then 'get the video id here

                nodeType = currentNode.ImageIndex
                If nodeType = 0 Or nodeType = 3 Or nodeType = 4 Then
                    ' The child form is looked up by record id. A form that comes back with
                    ' RecordID 0 or less has not been given its record yet, so the id is set here.
                    extractForm = Me.GetLibraryChildForm(Of ExtractObject)(videoID, Me)
                    If extractForm.RecordID <= 0 Then
                        extractForm.RecordID = videoID
                    End If
                    Me.ShowChildForm(extractForm, False)
                End If
            End If
        Catch aThreadEx As Threading.ThreadAbortException
            ' ThreadAbortException is rethrown so that the general handler below does not log it
            ' as an ordinary error.
            Throw aThreadEx
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{08BD4BD1-0E79-4045-A296-A15A95B73723}")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the online library page for a media id held in the clicked menu item's Tag. It needs
    ''' customer info with a non-empty GUID, and it shows a message when no link can be generated.
    ''' Passing the link to Process.Start opens it with the shell's default handler.
    ''' </summary>
    Private Sub mnuOpenHomeLink_OnClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If ((customerInfo Is Nothing) OrElse (customerInfo.CustomerGuid = Guid.Empty)) Then
                MessageBox.Show(Me, String.Format("Unable to validate your school's identity.{0}{0}Please make sure that the proxy settings is correct and Internet connectivity is available and then restart the ElvaRia Publisher.", System.Environment.NewLine), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            If TypeOf sender Is MenuItem Then
                Dim clickedItem As MenuItem = CType(sender, MenuItem)
                If Not (clickedItem.Tag Is Nothing) Then
                    Dim mediaID As String = Convert.ToString(clickedItem.Tag)
                    Dim onlineLibraryLink As String = GenerateOnlineLibraryLink(mediaID)
                    If (Not String.IsNullOrEmpty(onlineLibraryLink)) Then
                        Process.Start(onlineLibraryLink)
                    Else
                        MessageBox.Show(Me, String.Format("You are not able to watch this video as the video link cannot be retrieved from ElvaRia Online.{0}{0}Please make sure the Internet connectivity is available and try again.", System.Environment.NewLine), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                Else
                    ' A menu item without a Tag is logged rather than reported, so the user sees
                    ' nothing happen.
                    LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "The home link is not available. Please check the database.", "{AEF7A075-4551-4CD8-859E-7765EA4A6ED3}")
                End If
            Else
                LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "The event was raised by an invalid object.", "{B503C19A-70BD-43D7-83D6-253B174842D5}")
            End If
        Catch aThreadEx As Threading.ThreadAbortException
            Throw aThreadEx
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurs while opening online link.", "{9C0DAE55-BC2B-4FE7-8553-B2018BB50026}")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the home link manager for a video node (ImageIndex 0) or an audio node (ImageIndex 3).
    ''' When IsIntelEncoderSupported returns false, the handler stops with a message.
    ''' </summary>
    Private Sub menuRetrieveHomeLink_OnClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If (Not IsIntelEncoderSupported()) Then
                MsgBox("This manual online synchronization is not supported on Windows XP." + vbCrLf + "The video will be synchronized to online automatically via ElvaRia Online Upload Service.", MsgBoxStyle.Information, Me.Text)
                Exit Sub
            End If

            Dim selectedNode As TreeNode = libraryTreeView.SelectedNode
            If Not (selectedNode Is Nothing OrElse selectedNode.Tag Is Nothing) Then
                Dim nodeType As Integer = selectedNode.ImageIndex
                If nodeType = 0 OrElse nodeType = 3 Then
                    Dim uploadRecordID As Integer = 0
                    ' When the Tag does not parse, TryParse leaves the id at 0, and the check
                    ' below then skips the rest silently.
                    Int32.TryParse(selectedNode.Tag.ToString(), uploadRecordID)
                    If (uploadRecordID > 0) Then
                        ' An audio title must have at least one chapter, and every chapter
                        ' extension must be supported. Otherwise the user is told why and which
                        ' types are accepted.
                        If (nodeType = 3) Then
                            Dim chapterAudioExts As List(Of String) = Me.GetService(Of DirectLibraryDataSource).GetAudioChapterExtensions(uploadRecordID)
                            If chapterAudioExts Is Nothing OrElse chapterAudioExts.Count = 0 Then
                                MsgBox(String.Format("Failed to synchronise this audio title to Online because it contains no audio chapter.{0}{0}Please add aduio chapter (supported audio type: {1}) to this title and then try again.", System.Environment.NewLine, String.Join(", ", ElvaRia.Upload.Components.VideoUtility.GetSupportedAudioTypes())), MsgBoxStyle.Information, Me.Text)
                                Exit Sub
                            Else
                                Dim unsupportedExts As List(Of String) = ElvaRia.Upload.Components.VideoUtility.GetUnSupportedAudioTypes(chapterAudioExts)
                                If (unsupportedExts.Count > 0) Then
                                    MsgBox(String.Format("Failed to synchronise this audio title to Online because its chapters contain following unsupported audio type:{0}{1}{0}{0}Only the following audio types are currently supported in ElvaRia Publisher:{0}{2}", System.Environment.NewLine, String.Join(System.Environment.NewLine, unsupportedExts), String.Join(System.Environment.NewLine, ElvaRia.Upload.Components.VideoUtility.GetSupportedAudioTypes())), MsgBoxStyle.Information, Me.Text)
                                    Exit Sub
                                End If
                            End If
                        End If
                        ' The form key includes the record id, so each record has its own home
                        ' link manager window.
                        Dim linkManager As frmLinkManager = Me.GetLibraryChildForm(Of frmLinkManager)(String.Format("Home - {0}", uploadRecordID))
                        If (Not linkManager Is Nothing) Then
                            linkManager.RecordId = uploadRecordID
                            linkManager.MainLinkType = ElvaRia.Upload.Components.Data.LinkType.Home
                            linkManager.EnableBinaryDataRemoval = AllowBinaryDataRemoval
                        End If
                        Me.ShowChildForm(linkManager, False)
                    End If
                End If
            End If
        Catch aThreadEx As Threading.ThreadAbortException
            Throw aThreadEx
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{75E2B636-A824-4C72-9D62-7BDB32346F5B}")
        End Try
    End Sub

    ''' <summary>
    ''' Same flow as the home link manager, but with no audio chapter check, and under its own key
    ''' string so it is kept apart from the home window for the same record.
    ''' </summary>
    Private Sub menuRetrieveHdPlusLink_OnClick(ByVal sender As Object, ByVal e As EventArgs)
        Try
            If (Not IsIntelEncoderSupported()) Then
                MsgBox("This manual online synchronization is not supported on Windows XP." + vbCrLf + "The video will be synchronized to online automatically via ElvaRia Online Upload Service.", MsgBoxStyle.Information, Me.Text)
                Exit Sub
            End If

            Dim selectedNode As TreeNode = libraryTreeView.SelectedNode
            If Not (selectedNode Is Nothing OrElse selectedNode.Tag Is Nothing) Then
                Dim nodeType As Integer = selectedNode.ImageIndex
                If nodeType = 0 OrElse nodeType = 3 Then
                    Dim uploadRecordID As Integer = 0
                    Int32.TryParse(CStr(selectedNode.Tag), uploadRecordID)
                    If (uploadRecordID > 0) Then
                        Dim linkManager As frmLinkManager = Me.GetLibraryChildForm(Of frmLinkManager)(String.Format("Home - HdPlus - {0}", uploadRecordID))
                        If (Not linkManager Is Nothing) Then
                            ' Home and HdPlus are combined bitwise, so the manager receives both
                            ' link types in one value.
                            Dim hdPlusLinkType As LinkType = LinkType.Home Or LinkType.HdPlus
                            linkManager.RecordId = uploadRecordID
                            linkManager.MainLinkType = hdPlusLinkType
                            linkManager.EnableBinaryDataRemoval = AllowBinaryDataRemoval
                        End If
                        Me.ShowChildForm(linkManager, False)
                    End If
                End If
            End If
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurs while opening HD Plus link manager.", "{3B7E5C21-9A44-4F0D-8E61-2C5D7A90B1F3}")
        End Try
    End Sub

    ''' <summary>
    ''' Only a video node (ImageIndex 0) opens the re-encode manager. Convert.ToInt32 throws on a
    ''' non-numeric Tag, and that error is logged.
    ''' </summary>
    Private Sub ReencodeToWmvMenuItem_OnClick(ByVal sender As Object, ByVal e As EventArgs)

        Dim currentNode As TreeNode = Nothing
        Dim recordId As Integer = 0
        Dim linkManager As frmLinkManager = Nothing
        Try
            currentNode = libraryTreeView.SelectedNode
            If currentNode IsNot Nothing AndAlso currentNode.ImageIndex = 0 Then
                recordId = Convert.ToInt32(currentNode.Tag)
                linkManager = Me.GetLibraryChildForm(Of frmLinkManager)(String.Format("Wmv Encode - {0}", recordId))
                If linkManager IsNot Nothing Then
                    linkManager.RecordId = recordId
                    linkManager.MainLinkType = ElvaRia.Upload.Components.Data.LinkType.WmvEncode
                    linkManager.EnableBinaryDataRemoval = AllowBinaryDataRemoval
                End If
                Me.ShowChildForm(linkManager, False)
            End If
        Catch aThreadEx As Threading.ThreadAbortException
            Throw aThreadEx
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{E963AF7B-DF32-482b-B552-9B6E7EA0B23C}")
        End Try
    End Sub

    ''' <summary>
    ''' No node check is made here: with no selected node, the Tag access throws and is logged.
    ''' Convert.ToInt32 turns a Nothing Tag into 0.
    ''' </summary>
    Private Sub menuDisplayWirelessLink_OnClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim selectedRecordID As Integer = 0
        Dim selectedNode As TreeNode = Nothing
        Dim wirelessLinkForm As frmRetrieveWirelessLink = Nothing
        Try
            selectedNode = libraryTreeView.SelectedNode
            selectedRecordID = Convert.ToInt32(selectedNode.Tag)
            wirelessLinkForm = Me.GetLibraryChildForm(Of frmRetrieveWirelessLink)(selectedRecordID)
            wirelessLinkForm.DatabasePath = LibraryDatabasePath
            ' The same Tag is converted again, so MediaID always equals the id used as the form
            ' key.
            wirelessLinkForm.MediaID = Convert.ToInt32(selectedNode.Tag)
            Me.ShowChildForm(wirelessLinkForm, False)
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurs while displaying wireless link.", "{6D2F8A14-0C57-4E9B-B3A2-71E4F5C8D096}")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the wireless link manager for video nodes only. Unlike the other link managers, it
    ''' does not set EnableBinaryDataRemoval.
    ''' </summary>
    Private Sub menuRetrieveWirelessLink_OnClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim currentNode As TreeNode = Nothing
        Dim selectedRecordID As Integer = 0
        Dim linkManager As frmLinkManager = Nothing
        Try
            currentNode = libraryTreeView.SelectedNode
            If currentNode IsNot Nothing AndAlso currentNode.ImageIndex = 0 Then
                selectedRecordID = Convert.ToInt32(currentNode.Tag)
                linkManager = Me.GetLibraryChildForm(Of frmLinkManager)(String.Format("Wireless - {0}", selectedRecordID))
                If linkManager IsNot Nothing Then
                    linkManager.RecordId = selectedRecordID
                    linkManager.MainLinkType = ElvaRia.Upload.Components.Data.LinkType.Wireless
                End If
                Me.ShowChildForm(linkManager, False)
            End If
        Catch aThreadEx As Threading.ThreadAbortException
            Throw aThreadEx
        Catch ex As Exception
            LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurs while opening wireless link manager.", "{A41C9E73-5B28-4D6F-9F05-E38B2D7C6A15}")
        End Try
    End Sub

End Class
