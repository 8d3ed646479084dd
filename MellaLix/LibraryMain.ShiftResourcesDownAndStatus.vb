' Handles several events on the library main form. The shift-down handlers move a selected audio,
' image or LO resource one place lower in its list. Other handlers refresh the library and push-to
' queue, track the local library service, launch helper tools and drag nodes in the library tree.
' Each shift-down handler reads the selected resource's ResourceOrder from CV_Resources, writes
' two orders through Database.ExecuteInOneTransaction, reloads the record named in
' txtSelectedRecordId, rebuilds the list and reselects the moved item. The list items carry
' database record IDs in their Tag, so the lists must match the database for a shift to hit the
' right rows. The tree drag handlers work in sequence: DragEnter accepts the offered effect,
' ItemDrag starts a move for eligible nodes, and DragOver tracks and scrolls the drop target.
Imports System.Data.OleDb
Imports System.Xml.Linq
Imports ElvaRia
Imports ElvaRia.Data.Local
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Library.Components
Imports ElvaRia.Library.Components.Client
Imports ElvaRia.Library.DownloadService
Imports ElvaRia.Library.DownloadService.Ui
Imports ElvaRia.Library.DownloadService.Ui.Classic
Imports ElvaRia.Library.DownloadService.Ui.Logic
Imports ElvaRia.Library.DownloadService.Ui.Logic.Shared
Imports ElvaRia.PlayerComponent
Imports ElvaRia.Exchange.Components
Imports ElvaRia.Library.TaskManagement
Imports ElvaRia.Library.Training
Imports ElvaRia.Workspace.Components
Imports DigitalVideoRecorder
Imports ElvaRia.Publisher.LiteDataStore
Imports ElvaRia.VideoStitcher
Imports ElvaRia.Library.PdfReportGenerator
Imports ElvaRia.IntelligentSearch.Administration

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ElvaRia.CvControls.Interfaces.ILibraryTreeView, System.IServiceProvider


    ''' <summary>
    ''' Moves the selected audio resource one place down. For a CLK browsing object the whole move
    ''' goes to ShiftCLKResourceDown with the selected tree node's Tag. Otherwise the handler
    ''' rewrites the order in CV_Resources itself. Any exception is logged and reported in a message
    ''' box, and the Finally block restores the cursor on every exit, including the early Exit Sub.
    ''' </summary>
    Private Sub AudioShiftResourceDownButton_Click(sender As System.Object, e As System.EventArgs) Handles audioShiftResourceDownButton.Click
        Try
            If audioResourcesListView.SelectedItems.Count = 0 Then Exit Sub

            Cursor = Cursors.WaitCursor

            If TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK Then
                ShiftCLKResourceDown(libraryTreeView.SelectedNode.Tag)
            Else

                ' Index is the position in the list, used only for the UI. The Tag holds the
                ' CV_Resources ID used in SQL, and converting it to Integer throws into the Catch
                ' if it is not numeric.
                Dim SelectedID As Integer = audioResourcesListView.SelectedItems(0).Index
                Dim SelectedResourceRecordID As Integer = audioResourcesListView.SelectedItems(0).Tag

                ' The last item has nothing below it, so it is only reselected and focused. For
                ' example, with 5 items, index 4 meets 4 >= 4 and the handler returns without
                ' touching the database.
                If SelectedID >= audioResourcesListView.Items.Count - 1 Then
                    audioResourcesListView.SelectedItems(0).Selected = True
                    audioResourcesListView.SelectedItems(0).EnsureVisible()
                    audioResourcesListView.Focus()
                    Cursor = Cursors.Default
                    Return
                End If

                ' The item directly below the selection trades places with it, and its database ID
                ' also comes from its Tag.
                Dim PushToID As Integer = SelectedID + 1
                Dim PushToResourceRecordID As Integer = audioResourcesListView.Items(PushToID).Tag

                Dim SQL As String = "SELECT ResourceOrder FROM CV_Resources WHERE ID = ?;"
                ' If the query finds no row, this default of 1 is used, so the item below is
                ' written as 1 and the selected item as 2.
                Dim newResourceOrder As Integer = 1

                Dim loDatabase As New Database
                Dim Conn As OleDbConnection = loDatabase.GetConnection
                Dim ocmdCommand As New OleDbCommand(SQL, Conn)
                ocmdCommand.Parameters.AddWithValue("@ID", SelectedResourceRecordID)
                ocmdCommand.CommandTimeout = 30
                Dim oAdapter As New OleDbDataAdapter
                oAdapter.SelectCommand = ocmdCommand
                Dim ds As New DataSet
                oAdapter.Fill(ds, "select")
                Dim mtbl As DataTable = ds.Tables("select")

                Dim countOfRows As Object = 0
                ' A value that fails to convert is swallowed and leaves newResourceOrder
                ' unchanged. If several rows came back, the last convertible value would win.
                For Each sampleRow As DataRow In mtbl.Rows
                    Try
                        newResourceOrder = CInt(sampleRow("ResourceOrder"))
                    Catch ex As Exception
                    End Try
                    countOfRows += 1
                Next

                ds.Dispose()
                oAdapter.Dispose()
                ' The connection is closed here because it is opened again for the updates, and
                ' Open on an already open OleDbConnection throws.
                ocmdCommand.Connection.Close()
                ocmdCommand.Dispose()

                Dim sqlSetPushToResourceOrder As String = "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"
                Dim sqlSetSelectedResourceOrder As String = "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"

                Dim cmdSetPushToResourceOrder As New OleDbCommand(sqlSetPushToResourceOrder, Conn)
                ' Only the selected row's order is read. For example, if it is 3, the item below
                ' is written as 3 and the selected item as 4, so the selected resource now sorts
                ' after its neighbour.
                cmdSetPushToResourceOrder.Parameters.AddWithValue("@ResourceOrder", newResourceOrder)
                cmdSetPushToResourceOrder.Parameters.AddWithValue("@ID", PushToResourceRecordID)
                ' Both updates run on the shared connection inside one transaction, so either both
                ' orders are written or neither is.
                cmdSetPushToResourceOrder.Connection.Open()
                Dim cmdSetSelectedResourceOrder As New OleDbCommand(sqlSetSelectedResourceOrder, Conn)
                cmdSetSelectedResourceOrder.Parameters.AddWithValue("@ResourceOrder", newResourceOrder + 1)
                cmdSetSelectedResourceOrder.Parameters.AddWithValue("@ID", SelectedResourceRecordID)
                Database.ExecuteInOneTransaction(cmdSetPushToResourceOrder, cmdSetSelectedResourceOrder)

                ' After the transaction the connection is closed and the local reference is
                ' dropped; nothing else in this method uses it.
                Conn.Close()
                Conn = Nothing

                ' The record whose resources are on screen. CInt throws on empty or non-numeric
                ' text, and that exception lands in the Catch block after the database has already
                ' changed.
                Dim RecID As Integer = CInt(txtSelectedRecordId.Text)

                ' The data source reloads the record's resources so that the package read next
                ' sees the new ResourceOrder values.
                Dim lDs As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                lDs.LoadResource(RecID)

                ' The package is filled from the refreshed data source and passed to
                ' RefreshAudioResources to rebuild the list. Using disposes the package once the
                ' list is built.
                Using Pkg As New FenviNor.ClkPackage
                    Pkg.ReadLibraryRecord(RecID, lDs)
                    RefreshAudioResources(Pkg)
                End Using

                ' The item at SelectedID + 1 is selected, scrolled into view and focused. This is
                ' where the moved resource lands if the rebuilt list follows ResourceOrder, so
                ' repeated clicks keep moving the same resource down.
                audioResourcesListView.Items(SelectedID + 1).Selected = True
                audioResourcesListView.Items(SelectedID + 1).EnsureVisible()
                audioResourcesListView.Focus()
            End If

        Catch ex As Exception
            ' Every failure in this handler is logged with this handler's own identifier before
            ' the user sees the generic message.
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{C79154B8-035D-49C7-9AB4-FAD6178A2D0B}")
            MsgBox("The resource order could not be changed." _
                 & ControlChars.CrLf & ControlChars.CrLf _
                 & "Please check the resource list before trying again.", MsgBoxStyle.Exclamation, "ElvaRia")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Same shift-down steps as the audio handler, but for imageResourcesListView with
    ''' RefreshImageResources, and with no CLK branch, so every image shift writes CV_Resources
    ''' directly.
    ''' </summary>
    Private Sub ImageShiftResourceDownButton_Click(sender As System.Object, e As System.EventArgs) Handles imageShiftResourceDownButton.Click
        Try

            If imageResourcesListView.SelectedItems.Count = 0 Then Exit Sub

            Cursor = Cursors.WaitCursor

            Dim SelectedID As Integer = imageResourcesListView.SelectedItems(0).Index
            Dim SelectedResourceRecordID As Integer = imageResourcesListView.SelectedItems(0).Tag

            ' For the last image in the list there is nothing below, so it is only reselected. For
            ' example, 3 items at index 2 give 2 >= 2.
            If SelectedID >= imageResourcesListView.Items.Count - 1 Then
                imageResourcesListView.SelectedItems(0).Selected = True
                imageResourcesListView.SelectedItems(0).EnsureVisible()
                imageResourcesListView.Focus()
                Cursor = Cursors.Default
                Exit Sub
            End If

            Dim PushToID As Integer = SelectedID + 1
            Dim PushToResourceRecordID As Integer = imageResourcesListView.Items(PushToID).Tag

            Dim SQL As String = "SELECT ResourceOrder FROM CV_Resources WHERE ID = ?;"
            ' With no row or an unconvertible ResourceOrder, the updates fall back to orders 1 and
            ' 2.
            Dim newResourceOrder As Integer = 1

            Dim loDatabase As New Database
            Dim Conn As OleDbConnection = loDatabase.GetConnection
            Dim ocmdCommand As New OleDbCommand(SQL, Conn)
            ocmdCommand.Parameters.AddWithValue("@ID", SelectedResourceRecordID)
            ocmdCommand.CommandTimeout = 30
            Dim oAdapter As New OleDbDataAdapter
            oAdapter.SelectCommand = ocmdCommand
            Dim ds As New DataSet
            oAdapter.Fill(ds, "select")
            Dim mtbl As DataTable = ds.Tables("select")

            Dim countOfRows As Object = 0
            For Each sampleRow As DataRow In mtbl.Rows
                Try
                    newResourceOrder = CInt(sampleRow("ResourceOrder"))
                Catch ex As Exception
                End Try
                countOfRows += 1
            Next

            ds.Dispose()
            oAdapter.Dispose()
            ' The read closes the shared connection so that the Open further down does not meet an
            ' already open connection.
            ocmdCommand.Connection.Close()
            ocmdCommand.Dispose()

            Dim sqlSetPushToResourceOrder As String = "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"
            Dim sqlSetSelectedResourceOrder As String = "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"

            Dim cmdSetPushToResourceOrder As New OleDbCommand(sqlSetPushToResourceOrder, Conn)
            cmdSetPushToResourceOrder.Parameters.AddWithValue("@ResourceOrder", newResourceOrder)
            cmdSetPushToResourceOrder.Parameters.AddWithValue("@ID", PushToResourceRecordID)
            ' The shared connection is reopened so both UPDATE commands run on it inside
            ' Database.ExecuteInOneTransaction.
            cmdSetPushToResourceOrder.Connection.Open()
            Dim cmdSetSelectedResourceOrder As New OleDbCommand(sqlSetSelectedResourceOrder, Conn)
            ' If the selected image had order 5, the image below becomes 5 and the selected one
            ' becomes 6.
            cmdSetSelectedResourceOrder.Parameters.AddWithValue("@ResourceOrder", newResourceOrder + 1)
            cmdSetSelectedResourceOrder.Parameters.AddWithValue("@ID", SelectedResourceRecordID)
            Database.ExecuteInOneTransaction(cmdSetPushToResourceOrder, cmdSetSelectedResourceOrder)

            Conn.Close()
            Conn = Nothing

            ' A non-numeric record ID here throws after the orders are already written, and the
            ' user then sees the error message.
            Dim RecID As Integer = CInt(txtSelectedRecordId.Text)

            Dim lDs As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
            lDs.LoadResource(RecID)

            Using Pkg As New FenviNor.ClkPackage
                Pkg.ReadLibraryRecord(RecID, lDs)
                RefreshImageResources(Pkg)
            End Using

            ' Reselects at the old index plus one, which matches the moved image only if
            ' RefreshImageResources lists by ResourceOrder.
            imageResourcesListView.Items(SelectedID + 1).Selected = True
            imageResourcesListView.Items(SelectedID + 1).EnsureVisible()
            imageResourcesListView.Focus()

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{80EEA0C3-7688-4027-8ABA-0F216F3E34C9}")
            MsgBox("The resource order could not be changed." _
                 & ControlChars.CrLf & ControlChars.CrLf _
                 & "Please check the resource list before trying again.", MsgBoxStyle.Exclamation, "ElvaRia")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' The LO counterpart of the shift-down handlers. It uses loResourcesListView and
    ''' RefreshLOResources, with no CLK branch, and follows the same read, two-update transaction,
    ''' reload and reselect steps.
    ''' </summary>
    Private Sub LOShiftResourceDownButton_Click(sender As System.Object, e As System.EventArgs) Handles loShiftResourceDownButton.Click
        Try
            If loResourcesListView.SelectedItems.Count = 0 Then Exit Sub

            Cursor = Cursors.WaitCursor

            Dim SelectedID As Integer = loResourcesListView.SelectedItems(0).Index
            Dim SelectedResourceRecordID As Integer = loResourcesListView.SelectedItems(0).Tag

            ' The last LO item cannot move down, so the handler returns after reselecting it.
            If SelectedID >= loResourcesListView.Items.Count - 1 Then
                loResourcesListView.SelectedItems(0).Selected = True
                loResourcesListView.SelectedItems(0).EnsureVisible()
                loResourcesListView.Focus()
                Cursor = Cursors.Default
                Exit Sub
            End If

            Dim PushToID As Integer = SelectedID + 1
            Dim PushToResourceRecordID As Integer = loResourcesListView.Items(PushToID).Tag

            Dim SQL As String = "SELECT ResourceOrder FROM CV_Resources WHERE ID = ?;"
            ' A missing row or an unconvertible ResourceOrder leaves this at 1, giving orders 1
            ' and 2 to the two rows.
            Dim newResourceOrder As Integer = 1

            Dim loDatabase As New Database
            Dim Conn As OleDbConnection = loDatabase.GetConnection
            Dim ocmdCommand As New OleDbCommand(SQL, Conn)
            ocmdCommand.Parameters.AddWithValue("@ID", SelectedResourceRecordID)
            ocmdCommand.CommandTimeout = 30
            Dim oAdapter As New OleDbDataAdapter
            oAdapter.SelectCommand = ocmdCommand
            Dim ds As New DataSet
            oAdapter.Fill(ds, "select")
            Dim mtbl As DataTable = ds.Tables("select")

            Dim countOfRows As Object = 0
            For Each sampleRow As DataRow In mtbl.Rows
                Try
                    newResourceOrder = CInt(sampleRow("ResourceOrder"))
                Catch ex As Exception
                End Try
                countOfRows += 1
            Next

            ds.Dispose()
            oAdapter.Dispose()
            ocmdCommand.Connection.Close()
            ocmdCommand.Dispose()

            Dim sqlSetPushToResourceOrder As String = "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"
            Dim sqlSetSelectedResourceOrder As String = "UPDATE CV_Resources SET ResourceOrder=? WHERE ID=?;"

            Dim cmdSetPushToResourceOrder As New OleDbCommand(sqlSetPushToResourceOrder, Conn)
            cmdSetPushToResourceOrder.Parameters.AddWithValue("@ResourceOrder", newResourceOrder)
            cmdSetPushToResourceOrder.Parameters.AddWithValue("@ID", PushToResourceRecordID)
            ' Reopens the connection that the read closed, so the transaction has an open
            ' connection for both updates.
            cmdSetPushToResourceOrder.Connection.Open()
            Dim cmdSetSelectedResourceOrder As New OleDbCommand(sqlSetSelectedResourceOrder, Conn)
            ' The selected LO resource receives the read order plus one, one step after the item
            ' below, which receives the read order itself.
            cmdSetSelectedResourceOrder.Parameters.AddWithValue("@ResourceOrder", newResourceOrder + 1)
            cmdSetSelectedResourceOrder.Parameters.AddWithValue("@ID", SelectedResourceRecordID)
            Database.ExecuteInOneTransaction(cmdSetPushToResourceOrder, cmdSetSelectedResourceOrder)

            Conn.Close()
            Conn = Nothing

            Dim RecID As Integer = CInt(txtSelectedRecordId.Text)

            Dim lDs As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
            lDs.LoadResource(RecID)

            Using Pkg As New FenviNor.ClkPackage
                Pkg.ReadLibraryRecord(RecID, lDs)
                RefreshLOResources(Pkg)
            End Using

            ' Selection follows the resource to its new position so the user can keep pressing the
            ' button.
            loResourcesListView.Items(SelectedID + 1).Selected = True
            loResourcesListView.Items(SelectedID + 1).EnsureVisible()
            loResourcesListView.Focus()

        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{12FCCC59-96C3-4399-9C3B-242749704C57}")
            MsgBox("The resource order could not be changed." _
                 & ControlChars.CrLf & ControlChars.CrLf _
                 & "Please check the resource list before trying again.", MsgBoxStyle.Exclamation, "ElvaRia")
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub


    ''' <summary>
    ''' Shows the connection settings UI and then tests hasValidDataSource. Only a failure to obtain
    ''' a data source produces a message; success needs no further action here.
    ''' </summary>
    Private Sub connectToLibraryMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles connectToLibraryMenuItem.Click
        ShowServerConnectionSettingUi()
        If Not hasValidDataSource Then
            MsgBox("A remote management connection to ElvaRia could not be obtained." & vbCrLf & vbCrLf & _
                   "Please contact your system administrator to ensure that ElvaRia is accessible by a ElvaRia Publisher.", MsgBoxStyle.OkOnly, Me.Text)
        End If
    End Sub

    ''' <summary>
    ''' Switches the menus and toolbar to the connected state. It hides the connect item and its
    ''' separator, and enables the server details, view, help and tools menus, the library tree and
    ''' the add and remove buttons. It is declared as a Function with no return type and no Return,
    ''' so callers get Nothing.
    ''' </summary>
    Private Function connectToRemoteRenvoVelServer()
        connectToLibraryMenuItem.Visible = False
        separator3MenuItem.Visible = False
        serverDetailsMenuItem.Visible = True
        serverDetailsMenuItem.Enabled = True
        viewMenuItem.Enabled = True
        helpMenuItem.Enabled = True
        toolsMenuItem.Enabled = True
        libraryTreeView.Enabled = True
        addVideoButton.Enabled = True
        addFolderButton.Enabled = True
        removeItemButton.Enabled = True
    End Function

    ''' <summary>
    ''' Chooses between a light and a full refresh, depending on whether the collection view is
    ''' showing its notification page.
    ''' </summary>
    Private Sub refreshMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles refreshMenuItem.Click
        Dim showNotificationPage As Boolean = False
        Try
            If Not collectionViewController Is Nothing Then
                showNotificationPage = collectionViewController.IsNotificationPageShown()
            End If
        Catch ex As Exception
            ' If the check throws, the error is logged and showNotificationPage stays False, so
            ' the full tree refresh runs instead.
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{17FD7FC1-1B43-448A-B148-B0AB7ED8D98F}")
        End Try

        ' With the notification page shown, only the push-to queue is refreshed, and a failed
        ' update is reported to the user.
        If showNotificationPage Then
            If Not RefreshPushToItem() Then
                Dim message As String = "Push-To list is not updated successfully. Please try again later."
                MessageBox.Show(message, DefaultApplicationTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            ' Otherwise the tree is refreshed through RefreshTreeViewInThread and the queue is
            ' updated, and the queue result is not reported.
            RefreshTreeViewInThread()
            RefreshPushToItem()
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the record manager reports a successful UpdateNotificationQueue. It
    ''' is False when the WPF service provider or the record manager is missing.
    ''' EndpointNotFoundException returns False without logging, and if UpdateNotificationQueue
    ''' throws it, the cover-image update is skipped. Any other exception is logged and the current
    ''' result is kept, so a True result survives a failure in UpdateMissingCoverImages.
    ''' </summary>
    Private Function RefreshPushToItem() As Boolean
        Dim result As Boolean = False
        Try
            If Not wpfUiServiceProvider Is Nothing Then
                Dim recordManager As IRecordManager = wpfUiServiceProvider.GetService(Of IRecordManager)()
                If Not recordManager Is Nothing Then
                    result = recordManager.UpdateNotificationQueue()
                End If
            End If
            UiServiceProvider.UpdateMissingCoverImages()
        Catch ex As System.ServiceModel.EndpointNotFoundException
            Return False
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{CC8E8283-157A-4947-9A0F-F8503625C69D}")
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Each timer tick re-reads the service state and updates the menus.
    ''' </summary>
    Private Sub statusCheckTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles statusCheckTimer.Tick
        UpdateStatus()
    End Sub

    ''' <summary>
    ''' The enabled state of the start and stop menu items serves as the last known service state.
    ''' As a result, the menus, tray text and status bar change only when the state flips.
    ''' </summary>
    Private Sub UpdateStatus()
        Dim srvServerStatus As System.ServiceProcess.ServiceController = Nothing
        Try
            ' The controller is created by service name. Reading Status throws if no such service
            ' exists, and that exception is logged in the Catch.
            srvServerStatus = New System.ServiceProcess.ServiceController("ElvaRia Library Server")
            If srvServerStatus Is Nothing Then Return


            If srvServerStatus.Status = System.ServiceProcess.ServiceControllerStatus.Running Then
                ' Running with the stop item already enabled means nothing changed since the last
                ' tick, so nothing is touched. If both items start out disabled, the first tick
                ' sets them.
                If Not stopServerMenuItem.Enabled Then
                    startServerMenuItem.Enabled = False
                    stopServerMenuItem.Enabled = True
                    ' The online/offline menu items and the tray tooltip are managed only when
                    ' this instance is the local manager; the status bar panel is always updated.
                    If isLocalManager Then
                        menuServerOnline.Enabled = False
                        menuServerOffline.Enabled = True
                        icnSystemTray.Text = "ElvaRia Publisher Service - Online"
                    End If
                    serverStatusBarPanel.Text = "ElvaRia Publisher Service Status: Online"
                End If
            Else
                If Not startServerMenuItem.Enabled Then
                    startServerMenuItem.Enabled = True
                    stopServerMenuItem.Enabled = False
                    If isLocalManager Then
                        menuServerOnline.Enabled = True
                        menuServerOffline.Enabled = False
                        icnSystemTray.Text = "ElvaRia Publisher Service - Offline"
                    End If
                    serverStatusBarPanel.Text = "ElvaRia Publisher Service Status: Offline"
                End If
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{FE8C282B-0289-49D4-89DD-2E8AD974DF5D}")
        Finally
            ' The controller is disposed on every tick, whether the status read succeeded or
            ' failed.
            If srvServerStatus IsNot Nothing Then srvServerStatus.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Creates the recorder window for card 0 and keeps it in cdvrApp before showing it. When
    ''' CreateDVR returns Nothing, no window is shown.
    ''' </summary>
    Private Sub cdvrMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cdvrMenuItem.Click
        Dim CardID As Integer = 0
        Try
            Dim launched As Boolean = False
            Dim app As CDVRMultipleCaptureDevices = CreateDVR(CardID, launched)
            If Not IsNothing(app) Then
                cdvrApp = app
                cdvrApp.Show()
            End If
        Catch ex As Exception
            ' Creation failures are not logged; the exception message is only shown to the user
            ' with a request to restart.
            MsgBox(String.Format("ElvaRia Publisher could not launch the ElvaRia Digital Video Recorder!{0}" & vbCrLf & "Error: {1}{2}" & vbCrLf & "Please restart ElvaRia Publisher.", vbCr, ex.Message, vbCr), MsgBoxStyle.Exclamation, "ElvaRia")
        End Try
    End Sub

    Private Sub localSystemInfoMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles localSystemInfoMenuItem.Click
        Try
            ' The path is built from the Common Program Files folder. If the program is missing
            ' there, Process.Start throws and the message below is shown.
            System.Diagnostics.Process.Start(Environment.GetFolderPath(Environment.SpecialFolder.CommonProgramFiles) & "\Microsoft Shared\MSInfo\msinfo32.exe")
        Catch ex As Exception
            MsgBox(String.Format("Microsoft System Information could not be opened.{0}" & vbCrLf & "Error: {1}", vbCrLf, ex.Message), MsgBoxStyle.Exclamation, "ElvaRia")
        End Try
    End Sub

#Region "ElvaRia Tree View Control"
    ''' <summary>
    ''' Starts a move drag only for eligible tree nodes. Every other node starts no drag.
    ''' </summary>
    Private Sub libraryTreeView_ItemDrag(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles libraryTreeView.ItemDrag
        Try
            ' Nodes tagged with a CLK folder, or with the single MediaStoreSubFolder instance
            ' (compared by reference with Is), always start a move drag.
            If TypeOf e.Item.Tag Is ElvaRia.Components.CommonFolder.CLK OrElse e.Item.Tag Is ElvaRia.Components.CommonFolder.MediaStoreSubFolder.Instance Then
                Me.DoDragDrop(e.Item, DragDropEffects.Move)
            ElseIf e.Item.ImageIndex = 0 Or e.Item.imageindex = 1 Or e.Item.ImageIndex = 8 Or e.Item.ImageIndex = 3 Or e.Item.ImageIndex = 4 Or e.Item.ImageIndex = 5 Or e.Item.ImageIndex = 6 Then
                Try
                    ' A node whose Tag is listed in InvalidVideos gets the licence message instead
                    ' of a drag.
                    If InvalidVideos.Contains(CType(e.Item, TreeNode).Tag) Then
                        MsgBox("The licence period for this video has expired. It is currently not available to ElvaRia users." & vbCrLf & vbCrLf & _
                               "Please contact ElvaRia to obtain a valid licence for this ElvaRia video." & vbCrLf & vbCrLf & _
                               "For more information please visit " & ElvaRia.Resources.HelpSupport, MsgBoxStyle.Information, Me.Text)
                    Else
                        Me.DoDragDrop(e.Item, DragDropEffects.Move)
                    End If
                Catch ex As Exception
                    ' If the InvalidVideos check itself throws, the drag still proceeds.
                    Me.DoDragDrop(e.Item, DragDropEffects.Move)
                End Try

            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{B909D632-2D14-4625-8CB9-6E6DC9D7C992}")
        End Try

    End Sub

    ''' <summary>
    ''' Runs repeatedly while something is dragged over the tree. It highlights the node under the
    ''' pointer and scrolls the tree near its top and bottom edges.
    ''' </summary>
    Private Sub libraryTreeView_DragOver(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles libraryTreeView.DragOver
        Dim targetPoint As Point = libraryTreeView.PointToClient(New Point(e.X, e.Y))

        ' Select the node at the mouse position.
        libraryTreeView.SelectedNode = libraryTreeView.GetNodeAt(targetPoint)

        ' External file drops get the Copy effect. Any other data keeps the effect that DragEnter
        ' set.
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then

            e.Effect = DragDropEffects.Copy
            libraryTreeView.SelectedNode = libraryTreeView.GetNodeAt(targetPoint)
            ' Pending window messages are processed so that the newly selected node can be painted
            ' while the drag loop runs.
            Application.DoEvents()

        End If

        Try
            Dim pt As Point = libraryTreeView.PointToClient(New Point(e.X, e.Y))
            ' Within 10 pixels of the top, the previous sibling, else the parent, else the node
            ' itself is made visible. For example, at y = 4 over a first child, the parent scrolls
            ' into view.
            If pt.Y < 10 Then
                ' Get the node at the mouse position.
                Dim myNode As TreeNode = libraryTreeView.GetNodeAt(pt)
                If Not myNode Is Nothing Then
                    Dim PrevNode As TreeNode = myNode.PrevNode
                    If Not PrevNode Is Nothing Then
                        PrevNode.EnsureVisible()
                    Else
                        Dim oPNode As TreeNode = myNode.Parent
                        If Not oPNode Is Nothing Then
                            oPNode.EnsureVisible()
                        Else
                            myNode.EnsureVisible()
                        End If
                    End If
                End If
            ElseIf pt.Y > libraryTreeView.Height - 5 Then
                ' Within 5 pixels of the bottom, the next sibling is made visible, or the node
                ' itself when it is the last child. GetNodeAt may find no node there, in which
                ' case nothing scrolls.
                Dim myNode As TreeNode = libraryTreeView.GetNodeAt(pt)
                If Not myNode Is Nothing Then
                    Dim NextNode As TreeNode = myNode.NextNode
                    If Not NextNode Is Nothing Then
                        NextNode.EnsureVisible()
                    Else
                        myNode.EnsureVisible()
                    End If
                End If
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{C28119C6-09E4-4F5D-9B56-40951FE54A52}")
        End Try

    End Sub

    ''' <summary>
    ''' Accepts whatever effect the drag source allows, so both tree moves and file drops can enter.
    ''' DragOver then sets Copy for file drops.
    ''' </summary>
    Private Sub libraryTreeView_DragEnter(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles libraryTreeView.DragEnter
        e.Effect = e.AllowedEffect
    End Sub
#End Region

End Class
