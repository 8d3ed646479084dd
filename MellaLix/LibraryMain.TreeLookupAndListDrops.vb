' Partial form code that finds and selects items in the library tree, accepts dragged files into
' the video, audio and image lists, opens several child windows, and slides the media store panel
' in and out. The tree lookups walk `libraryTreeView` either from the RootFolder node or
' recursively from a given node, matching on each node's Tag. Drop handlers read the selected
' record's id from `txtSelectedRecordId`. They disable the tree while files are added and always
' re-enable it afterwards. The open and close timers move `MediaStorePanel` 20 pixels per tick
' until it reaches a layout edge.
Imports System.Data.OleDb
Imports System.IO
Imports System.ComponentModel
Imports System.Math
Imports System.Threading
Imports System.ComponentModel.Design
Imports System.ServiceProcess

Imports DigitalVideoRecorder
Imports DigitalVideoRecorder.MainForm
Imports CaptureAndConvert
Imports CaptureAndConvert.AdvancedMPEG4Series
Imports CaptureAndConvert.Setup
Imports CaptureAndConvert.ViewForms
Imports CaptureAndConvert.ExtensionForms

Imports ElvaRia
Imports ElvaRia.Data.Local

Imports ElvaRia.Library.DownloadService.Ui.Classic
Imports ElvaRia.Library.DownloadService.Ui.Logic
Imports ElvaRia.Library.DownloadService
Imports ElvaRia.Library.DownloadService.Client
Imports ElvaRia.Player.Ui.Windows
Imports ElvaRia.Options
Imports ElvaRia.Publisher.LiteDataStore
Imports ElvaRia.PlayerComponent.Wmp

Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Components.CommonFolder.Entities
Imports ElvaRia.Components.CommonFolder.Entities.Resources
Imports ElvaRia.Components.CommonFolder.Cloud

Imports ProfileManager = ElvaRia.Components.ProfileManager
Imports PdfReportGenerator = ElvaRia.Library.PdfReportGenerator
Imports ConfigurationManager = ElvaRia.Components.Configuration.ConfigurationManager
Imports UploadManagerForm = ElvaRia.Upload.Manager.SyncManagerForm
Imports LibraryUiServices = ElvaRia.Library.Ui.Services
Imports CustomTaskForm = ElvaRia.Update.CustomTaskForm
Imports ObjectExtensions = CaptureAndConvert.ObjectExtensions

Imports ElvaRia.CvControls
Imports ElvaRia.LibraryComponents

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements CvControls.Interfaces.ILibraryTreeView, System.IServiceProvider



    ''' <summary>
    ''' Searches the folder part of the tree for the node whose Tag equals workingItem. When found,
    ''' it selects that node and raises and focuses the form. Returns Nothing if the tree is empty,
    ''' has no RootFolder node, or no match exists.
    ''' </summary>
    Public Function SelectWorkingItemFromLibraryTree(ByVal workingItem As CLK) As TreeNode Implements CvControls.Interfaces.ILibraryTreeView.SelectWorkingItemFromLibraryTree

        ' Stays Nothing until one of the search passes below finds a node, and each later pass
        ' runs only while it is still Nothing.
        Dim resultNode As TreeNode = Nothing

        ' Guards the Nodes(0) access below; an empty tree returns Nothing at the Else branch.
        If libraryTreeView.Nodes.Count > 0 Then

            ' Only the direct children of the first top-level node are checked, and the first
            ' child whose Tag is a RootFolder becomes the starting point for the search.
            Dim rootFolderNode = libraryTreeView.Nodes(0).Nodes.Cast(Of Object).Select(Function(node) DirectCast(node, TreeNode)).Where(Function(node) node.Tag IsNot Nothing AndAlso TypeOf node.Tag Is RootFolder).FirstOrDefault()
            ' Without a RootFolder child there is nothing to search, so nothing is selected or
            ' shown.
            If rootFolderNode Is Nothing Then
                Return Nothing
            End If

            ' Without checking for "ElvaRia.Components.CommonFolder.IFolder", a clk node may share the same tag as a Folder node.
            Dim folderNodes = rootFolderNode.Flatten(Function(n) n.Nodes.Cast(Of TreeNode))

            ' First, find from lowest level, e.g. clk root
            If resultNode Is Nothing Then

                ' CLK
                Dim actualNode = (From folderNode In folderNodes.Where(Function(folderNode) folderNode.Tag IsNot Nothing AndAlso TypeOf folderNode.Tag Is ElvaRia.Components.CommonFolder.IFolder) From clkNode In folderNode.Nodes Where CType(clkNode, TreeNode).Tag IsNot Nothing AndAlso CType(clkNode, TreeNode).Tag.Equals(workingItem) Select CType(clkNode, TreeNode)).FirstOrDefault()

                ' The query keeps only flattened nodes tagged with an IFolder, then takes their
                ' direct children whose Tag equals workingItem. The first such child in flattened
                ' order is kept, or Nothing if none matches.
                resultNode = actualNode
            End If

            ' Secondly, find from clk parent, e.g. clk folder
            If resultNode Is Nothing Then

                ' CLK
                Dim actualNode = (From folderNode In folderNodes.Where(Function(folderNode) folderNode.Tag IsNot Nothing AndAlso TypeOf folderNode.Tag Is ElvaRia.Components.CommonFolder.IFolder) From clkNode In folderNode.Nodes Where CType(clkNode, TreeNode).Tag IsNot Nothing AndAlso CType(clkNode, TreeNode).Tag.Equals(workingItem) Select CType(clkNode, TreeNode)).FirstOrDefault()

                ' Reached only when the previous pass left resultNode as Nothing; this pass runs
                ' the same folder-children query again.
                resultNode = actualNode
            End If

            ' take last, e.g. clk category
            If resultNode Is Nothing Then

                ' CLK
                Dim actualNode = (From folderNode In folderNodes.Where(Function(folderNode) folderNode.Tag IsNot Nothing AndAlso TypeOf folderNode.Tag Is ElvaRia.Components.CommonFolder.IFolder) From clkNode In folderNode.Nodes Where CType(clkNode, TreeNode).Tag IsNot Nothing AndAlso CType(clkNode, TreeNode).Tag.Equals(workingItem) Select CType(clkNode, TreeNode)).FirstOrDefault()

                ' Last attempt; if this leaves resultNode as Nothing, the tree and window are left
                ' untouched.
                resultNode = actualNode
            End If

            ' Selection and window changes happen only for a real match, so a failed lookup does
            ' not steal focus.
            If resultNode IsNot Nothing Then

                ' select node and bring window to front
                libraryTreeView.SelectedNode = resultNode
                ' Expands collapsed ancestors and scrolls so the selected node is on screen.
                resultNode.EnsureVisible()

                ' Makes sure the form is shown before bringing it forward, so a hidden library
                ' window reappears.
                Me.Visible = True
                Me.BringToFront()
                ' Focus goes to the tree so the selection highlight is active and keyboard
                ' navigation starts from the found node.
                libraryTreeView.Focus()

                ' A minimized window is restored as maximized, not to its previous normal size.
                If (Me.WindowState = FormWindowState.Minimized) Then Me.WindowState = FormWindowState.Maximized

            End If

            ' Returns the same node that was selected, or Nothing when every pass failed.
            Return resultNode

        Else

            Return Nothing

        End If

    End Function

    ''' <summary>
    ''' True only when the node is tagged with a CLK whose Title compares equal to workingItemTitle.
    ''' String.Compare returning 0 means equal, and ignoreCase decides whether "Intro" matches
    ''' "intro". Nodes that are Nothing, untagged, or tagged with anything else give False.
    ''' </summary>
    Private Function IsWorkingItemTitleTheSame(ByVal node As TreeNode, ByVal workingItemTitle As String, ByVal ignoreCase As Boolean) As Boolean

        If (node IsNot Nothing AndAlso node.Tag IsNot Nothing AndAlso TypeOf node.Tag Is CLK) Then
            Return String.Compare(CType(node.Tag, CLK).Title, workingItemTitle, ignoreCase) = 0
        End If

        Return False

    End Function

    ''' <summary>
    ''' Opens the subtitle editor for the record whose id is shown in `txtSelectedRecordId`. CInt
    ''' throws if that text is not numeric.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SubtitleButton.Click
        ' The form gets the record id and the data path; it is shown non-modally, so the library
        ' stays usable while it is open.
        Dim subtitleDialog As New EditSubtitlesForm(CInt(Me.txtSelectedRecordId.Text), Me.DataPath)
        subtitleDialog.Show()
    End Sub

    ''' <summary>
    ''' Walks the whole subtree from node depth-first and selects every node matching id. Because
    ''' the walk never stops early, the last match visited ends up as the tree's SelectedNode.
    ''' </summary>
    Public Sub SelectItemFromLibraryTree(ByVal node As System.Windows.Forms.TreeNode, ByVal id As String)

        ' Working folder nodes are never selected themselves, but their children are still visited
        ' by the loop below.
        If Not IsWorkingFolderNode(node) Then

            ' The Tag must equal id and the node's image index must not be 1, 2 or 8. Nodes drawn
            ' with those icons are skipped even when their Tag matches.
            If node.Tag = id AndAlso node.ImageIndex <> 2 AndAlso node.ImageIndex <> 1 AndAlso Not node.ImageIndex = 8 Then
                Me.libraryTreeView.SelectedNode = node
            End If

        End If

        ' False counts only direct children; deeper levels are reached through the recursive call.
        Dim nodeCount As Integer = node.GetNodeCount(False)
        If nodeCount > 0 Then

            For index As Integer = 0 To nodeCount - 1
                SelectItemFromLibraryTree(node.Nodes(index), id)
            Next

        End If

    End Sub

    ''' <summary>
    ''' Depth-first, parent-before-children search that returns the first node whose Tag equals id,
    ''' or Nothing if none does. Unlike SelectItemFromLibraryTree it stops at the first hit and
    ''' excludes only image index 2.
    ''' </summary>
    Public Function FindItemInLibraryTree(ByVal node As TreeNode, ByVal id As String) As TreeNode
        ' A working folder node never matches, but its children are still searched in the Else
        ' branch.
        If Not IsWorkingFolderNode(node) AndAlso (node.Tag = id And Not node.ImageIndex = 2) Then
            Return node
        Else
            Dim nodeCount As Integer = node.GetNodeCount(False)
            If nodeCount > 0 Then
                For index As Integer = 0 To nodeCount - 1
                    ' Each child subtree is searched fully before the next sibling, so an earlier
                    ' sibling's descendant wins over a later sibling.
                    Dim searchResult As TreeNode = FindItemInLibraryTree(node.Nodes(index), id)
                    If searchResult IsNot Nothing Then Return searchResult
                Next
            End If
            ' No match anywhere below this node.
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Adds dropped files as chapters of the selected video record. Nothing is added while a CLK is
    ''' being browsed.
    ''' </summary>
    Private Sub chaptersListView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles chaptersListView.DragDrop
        If TypeOf Me._browsingObject Is CLK Then

            ' Cannot add files to a content learning file.
            Return

        End If

        ' Any failure, including a non-numeric record id, is logged; the Finally block then
        ' re-enables the tree and resets the cursor.
        Try

            ' The tree is disabled so the selection, and with it the record id, cannot change
            ' while files are being added.
            DisableViews()
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim id As Integer = CType(txtSelectedRecordId.Text, Integer)
                Dim filePaths() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
                ' An empty drop array is ignored rather than passed on as an empty list.
                If filePaths IsNot Nothing AndAlso filePaths.Length > 0 Then
                    Dim list As New List(Of String)(filePaths)
                    ' The list keeps the drop order, so chapters are added in the order the shell
                    ' supplied the paths.
                    AddFilesToVideoChapters(id, list)
                End If
            End If

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{753F1087-374C-4AC1-86D3-4ED56897F8E4}")
        Finally
            EnableViews()
            Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Deletes CV_Videos rows with VideoTitle and CoverImageFile both '-1', but only if such rows
    ''' are seen on two reads taken one second apart. Any error is shown in a message box.
    ''' </summary>
    Private Sub CleanUpFailedImports()

        Try

            Dim importDatabase As New Database
            Dim importDbConnection As OleDbConnection = importDatabase.GetConnection
            Dim importDbCommand As OleDbCommand
            Dim importDbDataReader As OleDbDataReader
            Dim importDbSQL As String
            ' Both flags must be True before anything is deleted.
            Dim firstCheck As Boolean = False
            Dim secondCheck As Boolean = False

            importDbSQL = "SELECT ID FROM CV_Videos WHERE  VideoTitle = '-1' AND CoverImageFile = '-1';"
            importDbCommand = New OleDbCommand(importDbSQL, importDbConnection)
            importDbCommand.CommandTimeout = 30
            ' The connection opened here stays open for both reads and the delete, which reuses
            ' it; it is closed only at the end of the Try block.
            importDbCommand.Connection.Open()
            importDbDataReader = importDbCommand.ExecuteReader()

            ' HasRows is enough here; the IDs themselves are never read.
            firstCheck = importDbDataReader.HasRows
            ' The reader must be closed before the same command can run again on this connection.
            importDbDataReader.Close()

            ' The one-second pause separates the two reads, so a row must still exist after it to
            ' count.
            System.Threading.Thread.Sleep(1000)

            ' Re-runs the identical select to get the second sample.
            importDbDataReader = importDbCommand.ExecuteReader()

            secondCheck = importDbDataReader.HasRows
            importDbDataReader.Close()

            ' If no such rows exist, or they vanish between the two reads, the table is left
            ' alone.
            If firstCheck And secondCheck Then
                ' The delete matches on both VideoTitle and CoverImageFile, the same as the select.
                importDbSQL = "DELETE FROM CV_Videos WHERE VideoTitle = '-1' AND CoverImageFile = '-1';"
                Dim deleteDbCommand As New OleDbCommand(importDbSQL, importDbConnection)
                deleteDbCommand.CommandTimeout = 30
                deleteDbCommand.ExecuteNonQuery()
            End If

            importDbCommand.Connection.Close()

        Catch ex As Exception

            ' Errors are only reported, so startup or callers continue after a failed cleanup.
            MsgBox(ex.Message.ToString(), MsgBoxStyle.Exclamation, DefaultApplicationTitle)

        End Try

    End Sub

    ''' <summary>
    ''' Shows the data exporter options modally.
    ''' </summary>
    Private Sub DataExporterMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DataExporterMenuItem.Click

        Dim optionsForm As New DataExporterOptionsForm

        optionsForm.ShowDialog()
        ' ShowDialog blocks until the dialog closes, so this call runs only after the form has
        ' been dismissed.
        optionsForm.BringToFront()

    End Sub

    ''' <summary>
    ''' Launches the manager executable from the application's startup folder, or reports that it
    ''' cannot be found.
    ''' </summary>
    Private Sub Manager247MenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Manager247MenuItem.Click

        Dim path As String = System.IO.Path.Combine(Application.StartupPath(), "TalmeNexManager.exe")
        ' Checking that the file exists first gives a readable message instead of a Process.Start
        ' exception.
        If (System.IO.File.Exists(path)) Then
            Process.Start(path)
        Else
            MsgBox("ElvaRia Publisher was unable to locate the ElvaRia 24-7 Manager application.", MsgBoxStyle.Critical, DefaultApplicationTitle)
        End If

    End Sub

    ''' <summary>
    ''' Accepts a file drop on the chapters list only when every dragged file has an extension in
    ''' validVideoFileTypeList. One bad file rejects the whole drop, and drops are refused while a
    ''' CLK is browsed.
    ''' </summary>
    Private Sub chaptersListView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles chaptersListView.DragOver
        If TypeOf Me._browsingObject Is CLK Then

            ' Cannot add files to a content learning file.
            e.Effect = DragDropEffects.None

        Else
            ' Data that is not a file drop leaves e.Effect unchanged.
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim NamesArray() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
                For index As Integer = 0 To NamesArray.Length - 1
                    ' Paths are lowercased before the extension is taken; the comparison below
                    ' ignores case as well.
                    NamesArray(index) = NamesArray(index).ToLower()
                    Dim newFileExtension As String = ".unknown"
                    Try
                        ' If GetExtension throws, the ".unknown" default stays, which should not
                        ' be in the valid list, so the drop is refused.
                        newFileExtension = System.IO.Path.GetExtension(NamesArray(index))
                    Catch ex As Exception
                        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Unable to get the file extension", "{21F80E29-B2C1-4462-84BC-233385197645}")
                    End Try
                    ' The first file whose extension is not listed sets None and exits, so the
                    ' Copy below is reached only when every file passed.
                    If Not validVideoFileTypeList.Contains(newFileExtension, StringComparer.CurrentCultureIgnoreCase) Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If
                Next
                e.Effect = DragDropEffects.Copy
            End If
        End If
    End Sub

    '------------------- Audio Listview: Drag and drop Audio files into the library --------------------

    Private Sub audioChaptersListView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles audioChaptersListView.DragOver
        ' Same all-or-nothing rule as the chapters list, with a fixed set of audio extensions.
        If TypeOf Me._browsingObject Is CLK Then

            ' Cannot add files to a content learning file.
            e.Effect = DragDropEffects.None

        Else

            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim NamesArray() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
                For index As Integer = 0 To NamesArray.Length - 1
                    ' Lowercasing lets "Song.MP3" pass the ".mp3" test below.
                    NamesArray(index) = NamesArray(index).ToLower()
                    ' Only the name's ending is tested; for example "clip.aiff" and "clip.aifc"
                    ' pass, while "clip.ogg" sets None.
                    If Not (NamesArray(index).EndsWith(".mp3") Or NamesArray(index).EndsWith(".wav") Or NamesArray(index).EndsWith(".snd") Or NamesArray(index).EndsWith(".au") Or NamesArray(index).EndsWith(".aif") Or NamesArray(index).EndsWith(".aifc") Or NamesArray(index).EndsWith(".aiff")) Then
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If
                Next
                ' Reached only when every dragged name ended with one of the accepted extensions.
                e.Effect = DragDropEffects.Copy
            End If
        End If
    End Sub

    ''' <summary>
    ''' Paired with EnableViews in Finally blocks, so the tree is re-enabled even when adding files
    ''' fails.
    ''' </summary>
    Private Sub DisableViews()
        libraryTreeView.Enabled = False
    End Sub

    Private Sub EnableViews()
        libraryTreeView.Enabled = True
    End Sub

    ''' <summary>
    ''' Adds dropped image files to the selected record, showing a wait cursor and a disabled tree
    ''' while it works.
    ''' </summary>
    Private Sub imageFilesListView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles imageFilesListView.DragDrop

        ' Declared outside the Try so each stays defined in every branch.
        Dim recordId As Integer = 0
        Dim filePaths() As String = Nothing
        Dim filePathList As ArrayList = Nothing

        Try

            Cursor = Cursors.WaitCursor
            DisableViews()

            If e.Data.GetDataPresent(DataFormats.FileDrop) Then

                ' Hides the "add image file" hint once files arrive.
                lblAddImageFile.Visible = False
                BringToFront()
                ' Throws if the record id text is not an integer; the Catch below turns that into
                ' a message box.
                recordId = CType(txtSelectedRecordId.Text, Integer)
                filePaths = CType(e.Data.GetData(DataFormats.FileDrop), String())
                ' A missing file array becomes an empty ArrayList, so AddImageFiles always gets a
                ' list and never Nothing.
                If (filePaths Is Nothing) Then filePathList = New ArrayList Else filePathList = New ArrayList(filePaths)
                AddImageFiles(recordId, filePathList)

            End If

        Catch ex As Exception

            ' The message joins the error text, a restart hint using the form's title, and the
            ' help support resource.
            MsgBox(String.Format("An error has occurred whilst adding an image file to ElvaRia. Error: -1510{0}" & vbCrLf & "Error: {1}{2}" & vbCrLf & "Please restart {3} and try again.{4}" & vbCrLf & "{5}For more information please visit {6}", vbCr, ex.Message, vbCr, Me.Text, vbCr, vbCr, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Critical, Me.Text)

        Finally

            ' Always runs, so the tree and cursor recover after both success and failure.
            EnableViews()
            Cursor = Cursors.Default

        End Try

    End Sub

    ''' <summary>
    ''' All-or-nothing image check: every dragged file must end in .jpg, .bmp, .gif, .jpeg or .png,
    ''' compared after lowercasing.
    ''' </summary>
    Private Sub imageFilesListView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles imageFilesListView.DragOver
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            Dim NamesArray() As String = CType(e.Data.GetData(DataFormats.FileDrop), String())
            For index As Integer = 0 To NamesArray.Length - 1
                NamesArray(index) = NamesArray(index).ToLower()
                If Not (NamesArray(index).EndsWith(".jpg") Or NamesArray(index).EndsWith(".bmp") Or NamesArray(index).EndsWith(".gif") Or NamesArray(index).EndsWith(".jpeg") Or NamesArray(index).EndsWith(".png")) Then
                    e.Effect = DragDropEffects.None
                    Exit Sub
                End If
            Next
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

    ''' <summary>
    ''' Opens the upload manager child form, first registering this form as its ILibraryTreeView
    ''' service so it can call back into the tree.
    ''' </summary>
    Private Sub homeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles homeMenuItem.Click
        Try
            Dim uploadManagerForm As UploadManagerForm
            uploadManagerForm = Me.GetLibraryChildForm(Of UploadManagerForm)()
            If (Not uploadManagerForm Is Nothing) Then
                Dim container As ServiceContainer = CType(uploadManagerForm.Services, ServiceContainer)
                ' The service is added only when missing, so reopening the form does not try to
                ' register the same service type twice.
                If (uploadManagerForm.GetServiceInType(Of CvControls.Interfaces.ILibraryTreeView)() Is Nothing) Then
                    container.AddService(GetType(CvControls.Interfaces.ILibraryTreeView), Me)
                End If
                ' The False argument differs from the True used for the cache manager below.
                ShowChildForm(uploadManagerForm, False)
            End If
        Catch threadAbortException As ThreadAbortException
            ' Thread aborts are rethrown; every other exception is swallowed and the click does
            ' nothing.
            Throw threadAbortException
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Opens the cache manager child form, with the same rethrow-abort, swallow-everything-else
    ''' handling as the upload manager.
    ''' </summary>
    Private Sub wirelessMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles wirelessMenuItem.Click
        Dim offlinePackageForm As ElvaRia.Cache.Manager.CacheManager = Nothing
        Try
            offlinePackageForm = Me.GetLibraryChildForm(Of ElvaRia.Cache.Manager.CacheManager)()
            ShowChildForm(offlinePackageForm, True)
        Catch threadAbortException As ThreadAbortException
            Throw threadAbortException
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Maximizes the window; if the first attempt throws, it tries once more, and a second failure
    ''' is not caught.
    ''' </summary>
    Private Sub SecretMaximizeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SecretMaximizeMenuItem.Click
        Try
            WindowState = FormWindowState.Maximized
        Catch exx As Exception
            WindowState = FormWindowState.Maximized
        End Try
    End Sub

    ''' <summary>
    ''' Hides every details, chapters and resources panel plus both players. ShowGroupBoxes is the
    ''' exact reverse.
    ''' </summary>
    Private Sub HideGroupBoxes()
        videoDetailsGroupBox.Visible = False
        audioDetailsGroupBox.Visible = False
        imageDetailsGroupBox.Visible = False
        loDetailsGroupBox.Visible = False
        podcastDetailsGroupBox.Visible = False
        chaptersGroupBox.Visible = False
        audioChaptersGroupBox.Visible = False
        imageFilesGroupBox.Visible = False
        PodcastEpisodesGroupBox.Visible = False
        resourcesGroupBox.Visible = False
        loResourcesGroupBox.Visible = False
        audioResourcesGroupBox.Visible = False
        imageResourcesGroupBox.Visible = False
        podcastResourcesGroupBox.Visible = False
        previewLearningObjectPanel.Visible = False
        embeddedMediaPlayer.Visible = False
        audioPlayer.Visible = False
    End Sub

    Private Sub ShowGroupBoxes()
        videoDetailsGroupBox.Visible = True
        audioDetailsGroupBox.Visible = True
        imageDetailsGroupBox.Visible = True
        loDetailsGroupBox.Visible = True
        podcastDetailsGroupBox.Visible = True
        chaptersGroupBox.Visible = True
        audioChaptersGroupBox.Visible = True
        imageFilesGroupBox.Visible = True
        PodcastEpisodesGroupBox.Visible = True
        resourcesGroupBox.Visible = True
        loResourcesGroupBox.Visible = True
        audioResourcesGroupBox.Visible = True
        imageResourcesGroupBox.Visible = True
        podcastResourcesGroupBox.Visible = True
        previewLearningObjectPanel.Visible = True

        ' Unlike HideGroupBoxes, this also re-enables both players, so a player disabled elsewhere
        ' becomes usable again.
        embeddedMediaPlayer.Visible = True
        embeddedMediaPlayer.Enabled = True
        audioPlayer.Visible = True
        audioPlayer.Enabled = True
    End Sub

    ''' <summary>
    ''' Slides the media store panel right by 20 pixels per tick until its left edge reaches the
    ''' right edge of `videoLibraryGroupBox`, then snaps it there. For example, with the group box
    ''' at X 10 and width 200, a panel at 195 moves to 215, and the next tick stops the timer and
    ''' sets it to 210.
    ''' </summary>
    Private Sub mediaStoreOpenTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mediaStoreOpenTimer.Tick
        If (MediaStorePanel.Location.X < (Me.videoLibraryGroupBox.Location.X + Me.videoLibraryGroupBox.Width)) Then
            MediaStorePanel.Location = New Point(MediaStorePanel.Location.X + 20, MediaStorePanel.Location.Y)
        Else
            mediaStoreOpenTimer.Stop()
            MediaStorePanel.Location = New Point(Me.videoLibraryGroupBox.Location.X + Me.videoLibraryGroupBox.Width, MediaStorePanel.Location.Y)
        End If
        ' The transparent background is reapplied on every tick, not just once.
        MediaStorePanel.BackColor = Color.Transparent
    End Sub

    ''' <summary>
    ''' Slides the panel left by 20 pixels per tick while its right edge is beyond the tree view's
    ''' right edge, then stops and hides it. The final position can land up to 19 pixels short of
    ''' that edge.
    ''' </summary>
    Private Sub mediaStoreCloseTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mediaStoreCloseTimer.Tick

        If MediaStorePanel.Location.X + MediaStorePanel.Width > Me.libraryTreeView.Location.X + Me.libraryTreeView.Width Then
            MediaStorePanel.Location = New Point(MediaStorePanel.Location.X - 20, MediaStorePanel.Location.Y)
        Else
            mediaStoreCloseTimer.Stop()
            MediaStorePanel.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' A click on the library group box closes an open media store panel by starting the close
    ''' animation.
    ''' </summary>
    Private Sub videoLibraryGroupBox_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles videoLibraryGroupBox.MouseDown
        If MediaStorePanel.Visible = True Then
            mediaStoreCloseTimer.Start()
        End If
    End Sub

    ''' <summary>
    ''' Merges chapters only if the record's LocationRef is an exact multiple of its id times 8379;
    ''' otherwise it says ElvaRia videos cannot be merged. For example, id 3 gives 25137, so
    ''' LocationRef 50274 allows the merge.
    ''' </summary>
    Private Sub MenuItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItem5.Click, MergeChaptersMenuItem.Click
        Try
            Dim conversionConstant As Long = CLng(txtSelectedRecordId.Text) * 8379L
            Dim LocationBaseConverted As Long
            Dim SelectLocationBase As String
            Dim ConversionDatabase As New Database
            Dim ConversionDbConnection As OleDbConnection = ConversionDatabase.GetConnection()
            Dim ConversionDbCommand As OleDbCommand
            ' The id is converted to Integer before being put into the SQL, so non-numeric text
            ' throws before any query runs.
            SelectLocationBase = "SELECT LocationRef FROM CV_Videos WHERE ID = " & CType(txtSelectedRecordId.Text, Integer) & ";"
            ConversionDbConnection.Open()
            Try
                ConversionDbCommand = New OleDbCommand(SelectLocationBase, ConversionDbConnection)
                ' If no row exists, ExecuteScalar returns Nothing and CLng gives 0, which passes
                ' the check below because 0 Mod any non-zero value is 0.
                LocationBaseConverted = CLng(ConversionDbCommand.ExecuteScalar)
            Finally
                ConversionDbConnection.Close()
            End Try
            ' An id of 0 makes the divisor 0; Long Mod then throws, and the Catch shows the merge
            ' error message.
            If (LocationBaseConverted Mod conversionConstant = 0) Then
                MergeChaptersClick(sender, e)
            Else
                MsgBox("Chapters from ElvaRia videos cannot be merged", MsgBoxStyle.Information, Text)
            End If
        Catch ex As Exception
            ' Covers both database errors and merge failures, and suggests joining the chapters
            ' manually.
            MsgBox("ElvaRia Publisher encountered an error while merging the chapters  " & vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf & "If this problem persists, an alternative solution is to manually extract the chapters and join them with a 3rd party video compression tool", MsgBoxStyle.Exclamation, Text)
        End Try
    End Sub


End Class
