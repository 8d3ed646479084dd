' Provides the library window's preview panels, right-click menus and tool-menu launchers. Right
' mouse-down handlers build fresh context menus for the resource and podcast lists and route each
' item to an existing handler. The learning-object preview reads the current record id from
' txtSelectedRecordId, finds the package details, unzips the package into a temp folder and points
' the embedded browser at its entry file. The podcast channel update handler reads the same text
' box. Other menu handlers open modal dialogs or start executables that sit beside this program,
' and CheckDvrComponents uses OS checks and registry flags to decide which DVR menu items to
' enable.
Imports System.Data.OleDb
Imports System.IO
Imports Microsoft.Win32
Imports ElvaRia
Imports ElvaRia.Data.Local
Imports ElvaRia.Utils
Imports FenviNor
Imports SelvoRa
Imports CalnoRex
Imports CaptureAndConvert.Utilities

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ElvaRia.CvControls.Interfaces.ILibraryTreeView, IServiceProvider

    ' Accessors/Convenient handles to key paths

#Region "Member Variable"

#End Region

#Region "Controls"
#End Region


#Region "Resource event handlers"


    ''' <summary>
    ''' A new context menu is built on each right mouse-down and assigned to the list's ContextMenu,
    ''' so the menu that opens matches the spot clicked. Empty space offers only Add Resource, while
    ''' an item offers Open, Save As, Add, Delete and Rename. Other buttons leave the assigned menu
    ''' as it was.
    ''' </summary>
    Private Sub loResourcesListView_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles loResourcesListView.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If loResourcesListView.GetItemAt(e.X, e.Y) Is Nothing Then
                Dim ContextMenu1 As New System.Windows.Forms.ContextMenu
                Dim AddResourceMenuItem As New MenuItem
                AddResourceMenuItem.Text = "Add &Resource"

                ContextMenu1.MenuItems.Add(AddResourceMenuItem)
                AddHandler AddResourceMenuItem.Click, AddressOf Me.LOAddResource
                loResourcesListView.ContextMenu = ContextMenu1

            Else
                Dim ClickedItem As ListViewItem
                ClickedItem = loResourcesListView.GetItemAt(e.X, e.Y)

                Dim ContextMenu2 As New System.Windows.Forms.ContextMenu
                Dim OpenResourceMenuItem As New MenuItem
                OpenResourceMenuItem.Text = "Open"
                ContextMenu2.MenuItems.Add(OpenResourceMenuItem)

                Dim SaveAsMenuItem As New MenuItem
                SaveAsMenuItem.Text = "Save As..."
                ContextMenu2.MenuItems.Add(SaveAsMenuItem)

                ' A caption of "-" makes a separator line in a WinForms ContextMenu.
                ContextMenu2.MenuItems.Add("-")

                Dim AddResourceMenuItem As New MenuItem
                AddResourceMenuItem.Text = "Add &Resource"
                ContextMenu2.MenuItems.Add(AddResourceMenuItem)

                Dim DeleteResourceMenuItem As New MenuItem
                DeleteResourceMenuItem.Text = "Delete &Resource"
                ContextMenu2.MenuItems.Add(DeleteResourceMenuItem)

                ContextMenu2.MenuItems.Add("-")

                Dim RenameMenuItem As New MenuItem
                RenameMenuItem.Text = "Rename"
                ContextMenu2.MenuItems.Add(RenameMenuItem)

                ' Open reuses the double-click handler, so choosing Open does exactly what
                ' double-clicking the list does.
                AddHandler OpenResourceMenuItem.Click, AddressOf Me.LOResources_DblClick
                AddHandler SaveAsMenuItem.Click, AddressOf Me.LOSaveResource
                AddHandler AddResourceMenuItem.Click, AddressOf Me.LOAddResource
                AddHandler DeleteResourceMenuItem.Click, AddressOf Me.LORemoveResource
                AddHandler RenameMenuItem.Click, AddressOf Me.LORenameResource

                loResourcesListView.ContextMenu = ContextMenu2

            End If
        End If
    End Sub


#End Region

#Region "Drag and Drop Handlers"


    ''' <summary>
    ''' The drag event gives screen coordinates, so they are converted to the tree's client space
    ''' first. When the point lies inside the tree, the node under it becomes selected, or the
    ''' selection is cleared if no node is there.
    ''' </summary>
    Private Sub videoResourcesListView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles videoResourcesListView.DragOver
        Dim p As Point
        p = libraryTreeView.PointToClient(New Point(e.X, e.Y))
        If libraryTreeView.ClientRectangle.Contains(p) Then libraryTreeView.SelectedNode = libraryTreeView.GetNodeAt(p)

    End Sub

    ''' <summary>
    ''' Only file-drop data gets the Copy effect. Any other data leaves the effect unchanged.
    ''' </summary>
    Private Sub videoResourcesListView_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles videoResourcesListView.DragEnter
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            e.Effect = DragDropEffects.Copy
        End If
    End Sub

#End Region

#Region "Event Handlers to make LO Preview work"
    ''' <summary>
    ''' The browser keeps fixed margins of 62 px in height and 18 px in width inside the panel. The
    ''' link label is then laid over the browser, inset by 1 px on every side. For example, a
    ''' 400x300 panel gives a 382x238 browser and a 380x236 label. The browser has to be resized
    ''' first because the label's size comes from the browser's new size.
    ''' </summary>
    Private Sub previewLearningObjectPanel_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles previewLearningObjectPanel.Resize
        LOPreviewAxWebBrowser.Height = previewLearningObjectPanel.Height - 62
        LOPreviewAxWebBrowser.Width = previewLearningObjectPanel.Width - 18

        Dim rawX As Integer = LOPreviewAxWebBrowser.Location.X + 1
        Dim rawY As Integer = LOPreviewAxWebBrowser.Location.Y + 1

        previewObjectLinkLabel.Location = New Point(rawX, rawY)
        previewObjectLinkLabel.Size = New Size(LOPreviewAxWebBrowser.Width - 2, LOPreviewAxWebBrowser.Height - 2)
    End Sub

    ''' <summary>
    ''' Preview flow: record id, then package details, then unzip into
    ''' %TEMP%\ElvaRia\LearningObjects\&lt;id&gt;\, then navigate. Errors show a message box. The
    ''' lines after the Try run on both paths, so the label is always hidden and the cursor reset.
    ''' </summary>
    Private Sub previewObjectLinkLabel_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles previewObjectLinkLabel.LinkClicked
        Me.Cursor = Cursors.WaitCursor
        Try
            previewObjectLinkLabel.Text = "Loading ..."
            ' DoEvents lets the label repaint with "Loading ..." before the blocking lookup and
            ' unzip begin.
            Application.DoEvents()

            ' Text that is not numeric makes CType throw, and the Catch below reports it.
            Dim learningObjectID As Integer = CType(Me.txtSelectedRecordId.Text, Integer)
            ' If the service lookup gives Nothing, GetClkLearningObject queries the database
            ' itself.
            Dim datasource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()

            Dim newObject As FenviNor.ClkPackage.LearningObject = GetClkLearningObject(learningObjectID, datasource)

            ' Path.GetTempPath ends with a separator, and the folder is given a trailing backslash
            ' so that the entry point can be appended straight to it.
            Dim unzippedFolder = String.Format("{0}ElvaRia\LearningObjects\{1}\", System.IO.Path.GetTempPath(), newObject.ID)
            If (Not Directory.Exists(unzippedFolder)) Then
                Directory.CreateDirectory(unzippedFolder)
            End If

            ' The package file is named by its ID plus its stored extension. For example, ID 42
            ' with ".zip" gives DataPath & "LearningObjects\42.zip". The format assumes that
            ' DataPath ends with a separator.
            Dim zippedFile = String.Format("{0}LearningObjects\{1}{2}", DataPath, newObject.ID, newObject.Extension)
            Dim extractedLearningObject As LearningObject.LearningObject = New LearningObject.LearningObject(zippedFile)
            extractedLearningObject.Unzip(unzippedFolder)

            Dim entryFile = String.Format("{0}{1}", unzippedFolder, newObject.EntryPoint)
            ' When the entry file is missing, the browser is pointed at the extracted folder
            ' instead.
            If File.Exists(entryFile) Then
                LOPreviewAxWebBrowser.Navigate(entryFile)
            Else
                LOPreviewAxWebBrowser.Navigate(unzippedFolder)
            End If
        Catch ex As Exception
            MsgBox(String.Format("ElvaRia Publisher encountered an error while loading resource file{0}" & vbCrLf & "Error: {1}", vbCrLf, ex.Message))
        End Try

        ' These lines run after success and after a caught error alike, so they restore the label
        ' and cursor in both cases.
        previewObjectLinkLabel.Visible = False
        previewObjectLinkLabel.Text = "Preview Learning Object"
        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' With a data source, the work is handed to GetLearningObjectInfo. Without one, the method
    ''' runs an OleDb query on CV_LearningObjectFiles filtered by LearningObjectID and builds the
    ''' result from the ID, EntryPoint and FileExtension columns. Only the integer's digits go into
    ''' the SQL text.
    ''' </summary>
    Private Function GetClkLearningObject(ByVal recordID As Integer, ByVal datasource As ILibraryDataSource) As FenviNor.ClkPackage.LearningObject
        Dim result As FenviNor.ClkPackage.LearningObject = Nothing

        Dim command As OleDbCommand
        Dim adapter As OleDbDataAdapter
        Dim DB As Database
        Dim sql As String
        Dim entryPoint As String, fileExt As String, fileId As Integer
        Dim readError As Exception = Nothing

        If (datasource Is Nothing) Then
            sql = "SELECT * FROM CV_LearningObjectFiles WHERE LearningObjectID=" & recordID.ToString & ";"
            DB = New Database
            Dim conn As OleDbConnection = DB.GetConnection()
            command = New OleDbCommand(sql, conn)
            command.CommandTimeout = 30
            adapter = New OleDbDataAdapter()
            adapter.SelectCommand = command

            Dim dsData As DataSet = New DataSet
            adapter.Fill(dsData, "LearningObjectFile")

            Dim dtData As DataTable = dsData.Tables("LearningObjectFile")
            ' Each row overwrites all three values, so with several rows the last row wins. With
            ' no rows the loop never runs, and the result gets ID 0 and Nothing for both entry
            ' point and extension.
            For Each datRow As DataRow In dtData.Rows

                Try
                    ' CType throws on a DBNull EntryPoint, and the Catch sends that to index.html
                    ' too. So null, missing and empty entry points all become index.html.
                    entryPoint = CType(datRow("EntryPoint"), String)
                    If entryPoint = "" Then entryPoint = "index.html"
                Catch ex As Exception
                    entryPoint = "index.html"
                End Try

                ' A failed read here is passed to the caller once the database objects are released.
                Try
                    fileExt = CType(datRow("FileExtension"), String)
                Catch ex As Exception
                    readError = ex
                End Try

                Try
                    ' If both the extension read and the ID read fail, readError keeps only the ID
                    ' exception because it is assigned last.
                    fileId = CType(datRow("ID"), Integer)
                Catch ex As Exception
                    readError = ex
                End Try


            Next
            dsData.Dispose()
            adapter.Dispose()

            command.Connection.Close()
            command.Dispose()
            conn.Close()
            If readError IsNot Nothing Then Throw readError

            ' This point is reached only when readError stayed Nothing, that is when both the
            ' extension and the ID were read without error.
            result = New FenviNor.ClkPackage.LearningObject With {
                .ID = fileId,
                .EntryPoint = entryPoint,
                .Extension = fileExt
            }
        Else
            result = datasource.GetLearningObjectInfo(recordID)
        End If

        Return result
    End Function


    ''' <summary>
    ''' Any failure while previewing is logged, not shown. Finally restores the cursor even when an
    ''' exception is thrown.
    ''' </summary>
    Private Sub ImageFilesListView_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles imageFilesListView.SelectedIndexChanged
        Try
            Me.Cursor = Cursors.WaitCursor
            DisplayImagePreview()
        Catch eImagePreview As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(eImagePreview, Nothing, "{17DC6B58-E58D-441B-95E5-A81DB1FEA6F8}")
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' A preview appears only when exactly one image is selected. With zero or several selected,
    ''' the current preview stays. The item's Tag holds the file path as a String. Errors from
    ''' ImageOpenFile are swallowed here, so they never reach the caller's log.
    ''' </summary>
    Private Sub DisplayImagePreview()
        If imageFilesListView.SelectedItems.Count = 1 Then
            Dim ImageToOpen As String
            ImageToOpen = CType(imageFilesListView.SelectedItems(0).Tag, String)
            Try
                Me.ImageOpenFile(ImageToOpen)
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region


#Region "Exchange Menu Item Click Event Handlers"
    Private Sub lomMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles lomMenuItem.Click
    End Sub

    ''' <summary>
    ''' The executable is looked for in the running program's own folder rather than the working
    ''' directory, so the launch does not depend on where the program was started from.
    ''' </summary>
    Private Sub exchangeMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles exchangeMenuItem.Click
        Try
            Dim exchangeAppPath = "ElvaRiaExchange.exe"
            exchangeAppPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), exchangeAppPath)

            ' If ElvaRiaExchange.exe is not beside this executable, the click does nothing.
            If System.IO.File.Exists(exchangeAppPath) Then
                System.Diagnostics.Process.Start(exchangeAppPath)
            End If
        Catch eLaunchExchange As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(eLaunchExchange, "An error occurred while starting up ElvaRia Exchange", "{F0C8F61B-D1AE-4997-BEEE-DABE3B360AB0}")
        End Try
    End Sub

#End Region


#Region "Menu Item Click Event Handlers"

    ''' <summary>
    ''' The cache folder under the startup path is created if needed before the podcast form opens.
    ''' The form receives the audio folder, the library database path and the cache folder. Using
    ''' disposes the modal form once it closes, and any error is shown with its message.
    ''' </summary>
    Private Sub podcastMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles podcastDLMenuItem.Click
        Try
            Dim podcastCacheDir As String = System.Windows.Forms.Application.StartupPath & "\PodcastManagerCache\"
            If Not Directory.Exists(podcastCacheDir) Then
                Directory.CreateDirectory(podcastCacheDir)
            End If

            Using PodcastForm As New DalneZo.PodCastForm(DataPath & "Audio\", LibraryDatabasePath, podcastCacheDir)
                PodcastForm.ShowDialog()
            End Using

        Catch podcastManagerLaunchException As Exception
            MsgBox("ElvaRia Publisher encountered an error while opening the Podcast Manager." & vbCrLf & vbCrLf & podcastManagerLaunchException.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try
    End Sub


    ''' <summary>
    ''' There are three outcomes. If the new local cache exists, its online dashboard opens and
    ''' nothing else runs. If the old cache feature is disabled, a warning is shown. Otherwise the
    ''' cache manager executable next to this program is started, if it is there. Every exception is
    ''' only logged.
    ''' </summary>
    Private Sub LocalCacheManagerMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles mnuLocalCacheManager.Click
        Try
            'Check if the new Local Cache exists, if so, we should bypass other old LC logic
            If (NewLocalCache.HasExisted()) Then
                ' Passing a URL to Process.Start hands it to the shell, which opens it in the
                ' default browser.
                Process.Start(OnlineLinkUtil.GetLocalCacheOnlineDashboardUrl)
                Exit Sub
            End If

            'Old way to handle Local Cache


            If Not LibraryMain.LocalCacheEnabled Then
                Dim messageLocalCacheDisabled = String.Empty
                ' isLocalManager only picks the wording, blaming either the system or the ElvaRia
                ' Publisher Server for the disabled feature.
                If (isLocalManager) Then
                    messageLocalCacheDisabled = "You are unable to launch the LocalCache Manager Utility as the Local Cache feature is currently disabled in the system."
                Else
                    messageLocalCacheDisabled = "You are unable to launch the LocalCache Manager Utility as the Local Cache feature is currently disabled in the ElvaRia Publisher Server."
                End If

                MessageBox.Show(Me, messageLocalCacheDisabled, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            ' This uses the same resolution as the Exchange launcher. If the file is missing,
            ' nothing happens and no message appears.
            Dim cacheAppPath = LOCALCACHEMANAGER_EXECUTABLE_NAME
            cacheAppPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Application.ExecutablePath), cacheAppPath)

            If System.IO.File.Exists(cacheAppPath) Then
                System.Diagnostics.Process.Start(cacheAppPath)
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{6BFBB90D-947A-422F-AA5C-E325EC5EC134}")
        End Try
    End Sub

    Private Sub backupUtilityMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles backupUtilityMenuItem.Click

        Try
            ' The backup dialog is shown only when SelvoRaUtility.dll is in the startup
            ' folder.
            If File.Exists(Application.StartupPath & "\SelvoRaUtility.dll") Then
                ' Using disposes the backup form once the modal dialog closes. Errors are shown
                ' with their message.
                Using backupForm As New CVBackupForm()
                    backupForm.ShowDialog()
                End Using
            End If
        Catch backupUtilityLaunchException As Exception
            MsgBox("ElvaRia Publisher encountered an error while running the backup utility." & vbCrLf & vbCrLf & backupUtilityLaunchException.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' MultiSelect is switched on before the loop. With it off, selecting each item in turn would
    ''' deselect the one before, and only the last item would stay selected.
    ''' </summary>
    Private Sub chaptersListView_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles chaptersListView.KeyDown
        If e.KeyCode = Keys.A AndAlso e.Control Then
            Me.chaptersListView.MultiSelect = True
            For Each item As ListViewItem In Me.chaptersListView.Items
                item.Selected = True
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unlike podcastMenuItem_Click, this builds the cache path from AppPath, does not create the
    ''' folder and has no Catch, so errors reach the caller. The tree is refreshed after the dialog
    ''' closes, whatever the dialog did.
    ''' </summary>
    Private Sub podcastChnlMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles podcastChnlMenuItem.Click
        Dim podcastCacheDir As String = AppPath & "\PodcastManagerCache\"
        Using PodcastChannelForm As New DalneZo.PodcastChannelManager(LibraryDatabasePath, podcastCacheDir)
            PodcastChannelForm.ShowDialog()
        End Using

        RefreshTreeViewInThread()
    End Sub

#End Region


#Region "Event Handlers to make Podcast Manager work"
    Private Sub podcastEpisodeListView_DoubleClick(sender As Object, e As System.EventArgs) Handles podcastEpisodeListView.DoubleClick
        If podcastEpisodeListView.SelectedItems.Count > 0 Then
            ' Episode items carry an indexable Tag. Element 0 is passed to PlayPodcast, and
            ' element 1 is the description used for the tooltip. Only the first selected item is
            ' played.
            PlayPodcast(CType(podcastEpisodeListView.SelectedItems(0).Tag(0), String))
        End If
    End Sub

    Private Sub audioDescriptionTextBox_TextChanged(sender As Object, e As System.EventArgs) Handles audioDescriptionTextBox.TextChanged
    End Sub

#End Region

#Region "Podcast Episode ListView Context Menu Event handlers"

    ''' <summary>
    ''' A menu is assigned only when the right-click lands on an item. A right-click on empty space
    ''' assigns nothing, so the list keeps whatever menu it had.
    ''' </summary>
    Private Sub podcastEpisodeListView_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles podcastEpisodeListView.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If Not (podcastEpisodeListView.GetItemAt(e.X, e.Y) Is Nothing) Then
                Try
                    Dim ClickedItem As ListViewItem
                    ClickedItem = podcastEpisodeListView.GetItemAt(e.X, e.Y)

                    Dim ContextMenuPodcastEpisode As New System.Windows.Forms.ContextMenu
                    Dim PlayPodcastEpisodeMenuItem As New MenuItem
                    PlayPodcastEpisodeMenuItem.Text = "Play Podcast"

                    ContextMenuPodcastEpisode.MenuItems.Add(PlayPodcastEpisodeMenuItem)
                    AddHandler PlayPodcastEpisodeMenuItem.Click, AddressOf Me.PlayPodcastClick
                    podcastEpisodeListView.ContextMenu = ContextMenuPodcastEpisode
                Catch
                End Try
            End If
        End If
    End Sub

#End Region


#Region "Podcast Resource Event Handlers"
    '- Added EditMode Handler for Podcast Resources Listview

    Private Sub podcastResourceListView_AfterLabelEdit(sender As Object, e As System.Windows.Forms.LabelEditEventArgs) Handles podcastResourceListView.AfterLabelEdit
        ' The edit is cancelled, which puts the old label back, when there is no positive item id
        ' or the new text is empty. The title is written only when the data source reports that it
        ' differs from the stored one.
        Dim id As Integer = GetFirstSelectedItemId(podcastResourceListView)
        Dim content As String = GetLabelContent(e)

        If (id <= 0 OrElse String.IsNullOrEmpty(content)) Then
            e.CancelEdit = True
            Exit Sub
        End If

        Dim datasource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
        If (datasource.IsResourceTitleChanged(id, content)) Then
            datasource.UpdateResourceTitle(id, content)
        End If
    End Sub

    ''' <summary>
    ''' The item's Tag holds the resource id. The file path is built as
    ''' DataPath\Resources\&lt;id&gt;&lt;extension&gt; and handed to Process.Start, which opens it
    ''' with the associated application.
    ''' </summary>
    Private Sub podcastResourceListView_DoubleClick(sender As Object, e As System.EventArgs) Handles podcastResourceListView.DoubleClick
        Try
            ' With no selection this throws, and the outer Catch reports it.
            Dim resourceID As Integer = CType(podcastResourceListView.SelectedItems(0).Tag, Integer)

            Dim newResource As FenviNor.ClkPackage.Resource = _
                Me _
                .GetService(Of DirectLibraryDataSource)() _
                .GetResourceInfo(resourceID)

            Dim resourceFile = String.Format("{0}Resources\{1}{2}", DataPath, newResource.ID, newResource.Extension)

            Try
                Process.Start(resourceFile)
            Catch exResourceOpenException As Exception
                ' The two failures are told apart by whether the file exists. If it exists, no
                ' program is associated with it. If it doesn't, the message shows the system
                ' error, the full path and the help link.
                If System.IO.File.Exists(resourceFile) Then
                    MsgBox("Cannot open the specified resource file. The application used to open this file may not be installed on this computer." & _
                               vbCr + vbCr + _
                               "Please contact your system administrator", MsgBoxStyle.Exclamation, Me.Text)
                Else
                    MsgBox(exResourceOpenException.Message & vbCr + vbCr + resourceFile + _
                           vbCrLf + vbCrLf + "For more information please visit " + ElvaRia.Resources.HelpSupport, MsgBoxStyle.Exclamation, Me.Text)
                End If
            End Try

        Catch ResourceOpenError As Exception
            MsgBox("ElvaRia Publisher encountered an error while opening the resource." & vbCrLf & vbCrLf & ResourceOpenError.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

    End Sub

    '- Added event handling for Podcast Resources
    Private Sub BtnPodcastResourceDelete_Click(sender As Object, e As System.EventArgs) Handles BtnPodcastResourceDelete.Click
        ' The context menu's Delete item is wired to this handler, so the button and the menu run
        ' the same removal.
        RemovePodcastResource()
    End Sub

    '- Added Context Menu - Mousedown event handling
    Private Sub podcastResourceListView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles podcastResourceListView.MouseDown
        ' This follows the same pattern as the resource list's menu. Here Add goes to
        ' PodcastAddResourceButton_Click, and Open goes to podcastResourceListView_DoubleClick.
        If e.Button = Windows.Forms.MouseButtons.Right Then
            If podcastResourceListView.GetItemAt(e.X, e.Y) Is Nothing Then
                Dim ContextMenu1 As New System.Windows.Forms.ContextMenu
                Dim AddPodcastResourceMenuItem As New MenuItem
                AddPodcastResourceMenuItem.Text = "Add &Resource"

                'Add the menu item to the ContextMenu
                ContextMenu1.MenuItems.Add(AddPodcastResourceMenuItem)

                'Add add_Click handler
                AddHandler AddPodcastResourceMenuItem.Click, AddressOf Me.PodcastAddResourceButton_Click

                'Set the systems default context menu as your desired custom one
                podcastResourceListView.ContextMenu = ContextMenu1
            Else

                'If item is found that is clicked
                Dim ClickedItem As ListViewItem
                ClickedItem = podcastResourceListView.GetItemAt(e.X, e.Y)

                'Declare a new context menu
                Dim ContextMenu2 As New System.Windows.Forms.ContextMenu

                'Declare and add Menu Items
                Dim OpenResourceMenuItem As New MenuItem
                OpenResourceMenuItem.Text = "Open"
                ContextMenu2.MenuItems.Add(OpenResourceMenuItem)

                Dim SaveAsMenuItem As New MenuItem
                SaveAsMenuItem.Text = "Save As..."
                ContextMenu2.MenuItems.Add(SaveAsMenuItem)

                ContextMenu2.MenuItems.Add("-")

                Dim AddPodcastResourceMenuItem As New MenuItem
                AddPodcastResourceMenuItem.Text = "Add &Resource"
                ContextMenu2.MenuItems.Add(AddPodcastResourceMenuItem)

                Dim DeletePodcastResourceMenuItem As New MenuItem
                DeletePodcastResourceMenuItem.Text = "Delete &Resource"
                ContextMenu2.MenuItems.Add(DeletePodcastResourceMenuItem)

                ContextMenu2.MenuItems.Add("-")

                Dim RenameMenuItem As New MenuItem
                RenameMenuItem.Text = "Rename"
                ContextMenu2.MenuItems.Add(RenameMenuItem)

                'Add the click handlers
                AddHandler OpenResourceMenuItem.Click, AddressOf Me.podcastResourceListView_DoubleClick
                AddHandler SaveAsMenuItem.Click, AddressOf Me.PodcastSaveResource
                'Add add_Click handler
                AddHandler AddPodcastResourceMenuItem.Click, AddressOf Me.PodcastAddResourceButton_Click
                'Add delete_Click handlers
                AddHandler DeletePodcastResourceMenuItem.Click, AddressOf Me.BtnPodcastResourceDelete_Click
                ' Add rename_Click handlers
                AddHandler RenameMenuItem.Click, AddressOf Me.PodcastRenameResource

                'Set the systems default context menu as your desired custom one
                podcastResourceListView.ContextMenu = ContextMenu2

            End If
        End If
    End Sub

#End Region


    Private Sub ldapAccessManagerMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ldapAccessManagerMenuItem.Click

        Try
            Using accessManagerForm As New AccessManagerForm()
                ' The dialog is modal with this form as its owner. Errors show the full exception
                ' text from ToString, not just the Message used elsewhere.
                accessManagerForm.ShowDialog(Me)
            End Using
        Catch ex As Exception
            MsgBox("ElvaRia LDAP Access Manager has encountered an error." & vbCrLf & vbCrLf & ex.ToString, MsgBoxStyle.Exclamation, Me.Text)
        End Try

    End Sub

#Region "Podcast Episode Tooltip Event Handlers"

    ''' <summary>
    ''' MouseMove fires very often, so HoveredItem caches the last item under the pointer and the
    ''' tooltip work runs only when that item changes. Off any item, the tooltip is cleared. Over an
    ''' item, the tooltip shows Tag(1) wrapped at 80 characters.
    ''' </summary>
    Private Sub podcastEpisodeListView_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles podcastEpisodeListView.MouseMove
        Try
            Dim item As ListViewItem = podcastEpisodeListView.GetItemAt(e.X, e.Y)
            If item Is HoveredItem Then Exit Sub

            HoveredItem = item
            Dim currentToolTipText As String = formTooltip.GetToolTip(podcastEpisodeListView)

            If (item Is Nothing) Then
                ' The tooltip is cleared only when it still holds text or is Nothing, so moving
                ' across empty space doesn't reset it again and again.
                If (currentToolTipText Is Nothing OrElse currentToolTipText.Length > 0) Then
                    formTooltip.SetToolTip(podcastEpisodeListView, String.Empty)
                End If
                Exit Sub
            End If

            Dim wordwrappedText As String = WordWrap(CStr(item.Tag(1)), 80)
            ' When the wrapped text already matches the current tooltip, SetToolTip is skipped.
            If currentToolTipText = wordwrappedText Then Exit Sub

            formTooltip.SetToolTip(podcastEpisodeListView, wordwrappedText)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{C9271203-6EF5-4597-912F-844514402E86}")
        End Try
    End Sub

    ''' <summary>
    ''' WordWrap scans backwards from the current limit for a space and swaps it for vbNewLine, then
    ''' moves the limit on by iWidth. The limit counts from the start of the string, including the
    ''' breaks already added. For example, with width 10, "aaaa bbbbb cccc" has a space at index 10,
    ''' which becomes a break, giving "aaaa bbbbb" and "cccc". If no space is found at indexes 1 to
    ''' limit, wrapping stops and the rest stays as it is.
    ''' </summary>
    Private Function WordWrap(strText As String, iWidth As Integer) As String ' iWidth used to determine the max width of each line. This number of characters/word is returned 
        Dim strLine As String             ' Used as chars counter for strSentence 
        Dim strResult As String = strText   ' The string to return
        Dim i As Long                     ' Loop counter
        Dim lMax As Long = iWidth         ' Will be the limit of strSentence 
        Dim spaceFound As Boolean
        If strText.Length <= iWidth Then  ' Make sure text is longer than the width property
            Return strText
        End If
        Do While strResult.Length >= lMax   ' Continue looking for spaces
            spaceFound = False
            ' When the length equals lMax, Math.Min keeps the index inside the string. The scan
            ' starts at the index just past the width, so a line can hold exactly iWidth
            ' characters.
            For i = Math.Min(lMax, strResult.Length - 1) To 1 Step -1        ' read the current line backwards 
                strLine = CStr(strResult(CInt(i)))    ' read char by char
                If strLine = " " Then
                    ' Found the last space in the line 
                    strResult = strResult.Remove(CInt(i), 1)     ' Remove the space
                    ' vbNewLine is two characters replacing one, so each break adds one to the
                    ' length. That added character counts toward the next limit.
                    strResult = strResult.Insert(CInt(i), vbNewLine)  ' Insert a newline in the same position (effectively replacing spaces with newlines).
                    lMax += iWidth                  ' increase the max limit, ready for the next loop 
                    spaceFound = True
                    Exit For
                End If
            Next
            If Not spaceFound Then Exit Do
        Loop
        Return strResult
    End Function

#End Region

    Private Sub updateChannelBtn_Click(sender As System.Object, e As System.EventArgs) Handles updateChannelBtn.Click
        ' The conditions short-circuit, so the node is read only when one is selected. Image index
        ' 6 is the tree node kind this button acts on.
        If (Me.txtSelectedRecordId.Text <> "") AndAlso (libraryTreeView.SelectedNode IsNot Nothing) AndAlso (libraryTreeView.SelectedNode.ImageIndex = 6) Then
            Me.Cursor = Cursors.WaitCursor
            Try
                ' The channel manager fetches the episode list and is disposed. After that the
                ' data source reloads that channel's episodes and the chapter list is rebuilt.
                ' There is no Catch, so errors reach the caller after Finally resets the cursor.
                Using podcastChannel As New DalneZo.PodcastChannelManager(LibraryDatabasePath, DataPath)
                    podcastChannel.UpdateEpisodeList(CInt(Me.txtSelectedRecordId.Text))
                End Using

                Dim channelId As Integer = CType(Me.txtSelectedRecordId.Text, Integer)
                Dim datasource As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                datasource.LoadPodcastEpisode(channelId)

                RefreshPodcastChannelChapters(CType(Me.txtSelectedRecordId.Text, Integer))
            Finally
                Me.Cursor = Cursors.Default
            End Try
        End If
    End Sub


#Region "DVR"

    ''' <summary>
    ''' The MP3 encoder check runs only on older Windows, and any failure text is collected in
    ''' registryText. A warning dialog appears only when there is text and the registry allows it.
    ''' Two registry flags, forced to 1 on Windows 7 through 10, then decide which DVR menu items to
    ''' enable. Neither item is ever disabled here.
    ''' </summary>
    Private Sub CheckDvrComponents()
        Dim registryText As String = String.Empty

        Try
            Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Checking DVR components...", "{5253B39A-A51C-4881-BBA4-24711859E0A2}")

            Try
                ' Version.Major below 6 means Windows versions before Vista, and only there does
                ' the encoder filter check run.
                If (Environment.OSVersion.Version.Major < 6) Then CaptureAndConvert.Utilities.DirectShowUtils.CheckMP3EncoderFilter()
            Catch xc As Exception
                registryText &= "- Error encountered trying to register MP3 encoder filters" & vbCrLf & vbCrLf
            End Try

            Dim okKey As RegistryKey = Nothing
            Dim errDlg As errorDialog_Directshow_Prechecks = Nothing
            Try
                ' registryText is non-empty only when the MP3 check threw, so the dialog path runs
                ' only then.
                If (registryText.Length > 0) Then
                    okKey = Registry.LocalMachine.OpenSubKey("Software\Elvaria\ElvaRia Library", False)
                    ' A default of 1 means a missing value still shows the warning, while 0 or
                    ' less hides it.
                    If CInt(okKey.GetValue("ShowDvrCheckWarnings", 1)) > 0 Then

                        errDlg = New errorDialog_Directshow_Prechecks()
                        errDlg.SetDetails(registryText)
                        errDlg.Show()
                        ' The dialog is modeless and stays open, so the reference is cleared to
                        ' keep Finally from disposing a visible window. Finally disposes it only
                        ' if an error comes before this line.
                        errDlg = Nothing
                    End If
                End If
            Catch x2 As Exception
                Log.LoggerManager(Of GeneralLogger).RecordMessage(x2, Nothing, "{3ED86B09-C747-4755-9EF3-0D460FBF5ACD}")
            Finally
                If (errDlg IsNot Nothing) Then errDlg.Dispose()
                If (okKey IsNot Nothing) Then okKey.Close()
            End Try

        Catch ex As Exception
            ' This outer message gives no details. The log line in Finally is written whether or
            ' not the check failed.
            MsgBox("ElvaRia Publisher encountered an error while checking DVR components." & vbCrLf _
                       & vbCrLf, MsgBoxStyle.Critical, DefaultApplicationTitle)
        Finally
            Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "DVR components check is done.", "{41464961-F2EF-409F-B676-681DD39869BB}")
        End Try

        Dim AlwaysShowDVR As Integer = 0
        Try
            ' A missing key makes OpenSubKey return Nothing. The resulting exception is logged and
            ' the flag stays 0. The key is opened read-only.
            AlwaysShowDVR = CInt(Registry.LocalMachine.OpenSubKey("Software\Elvaria\ElvaRia Library", False).GetValue("AlwaysShowDVRMenuItem", 0))
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{D4C17E06-06BB-4D35-AD20-15535FF33F1E}")
        End Try

        Dim AlwaysShow247 As Integer = 0
        Try
            ' This works like the DVR flag. A missing key or value leaves 0, and exceptions are
            ' only logged.
            AlwaysShow247 = CInt(Registry.LocalMachine.OpenSubKey("Software\Elvaria\ElvaRia Library", False).GetValue("AlwaysShow247MenuItem", 0))
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{29C52825-B8D9-4311-810A-D21C23928CBD}")
        End Try

        Dim osd As New OperatingSystemDetector()
        osd.QueryForProperties()
        ' On these Windows versions both items are enabled whatever the registry holds.
        If osd.IsWindows7 OrElse osd.IsWindows8 OrElse osd.IsWindows8_1 OrElse osd.IsWindows10 Then
            AlwaysShowDVR = 1
            AlwaysShow247 = 1
        End If
        osd = Nothing

        ' Only a value of exactly 1 enables an item. Any other value leaves the item as it was.
        If (AlwaysShow247 = 1) Then Manager247MenuItem.Enabled = True

        If AlwaysShowDVR = 1 Then cdvrMenuItem.Enabled = True

    End Sub



#End Region

    Private Sub findMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles findMenuItem.Click
        Try
            ' A search form that was closed no longer has a handle, so a new one is made.
            ' Otherwise the open form is reused and brought to the front, which allows only one
            ' search window.
            If (searchFrm Is Nothing OrElse Not searchFrm.IsHandleCreated) Then
                searchFrm = Nothing
                searchFrm = New SearchForm(Me, Me)
            End If

            searchFrm.Show()
            searchFrm.BringToFront()
        Catch exSearchLibraryError As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(exSearchLibraryError, Nothing, "{C72375A1-0ABD-40F2-8551-B78EAC897B94}")
        End Try
    End Sub

    ''' <summary>
    ''' Selection is handed to the overload, starting at the first root node, so the tree must hold
    ''' at least one node. The window is then made visible, brought forward and given tree focus. A
    ''' minimized window becomes maximized rather than returning to its earlier size.
    ''' </summary>
    Public Sub SelectItemFromLibraryTree(ByVal id As String) Implements ElvaRia.CvControls.Interfaces.ILibraryTreeView.SelectItemFromLibraryTree
        'Select and/or load up item given ID
        SelectItemFromLibraryTree(libraryTreeView.Nodes(0), id)

        Me.Visible = True
        Me.BringToFront()

        libraryTreeView.Focus()

        If Me.WindowState = FormWindowState.Minimized Then
            Me.WindowState = FormWindowState.Maximized
        End If
    End Sub

End Class
