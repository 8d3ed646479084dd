' Shows a dialog where the user picks a library folder, then copies one media item into that
' folder, both as database rows and as files on disk. On Load the form shows the item's title and
' type icon and builds the folder tree from the category list. That list comes from a
' DirectLibraryDataSource service when InitializeServices has supplied one, and from the library
' database file otherwise. Pressing OK runs SaveMove, which reads the target folder's permission
' value, copies the CV_Videos row with its CV_VideoChapters and CV_Resources rows and their files,
' then writes the folder, permission and home fields onto the copy. The new item's ID stays in
' DuplicateVideoID for the caller to read after the dialog closes.
Imports System.Linq
Imports ElvaRia.Upload.Components
Imports ElvaRia.Data.Local
Imports FenviNor

''' <summary>
''' The form is its own IServiceProvider, so the tree refresh and the tag copy look up a
''' DirectLibraryDataSource through GetService. That lookup returns Nothing until InitializeServices
''' has created the service container.
''' </summary>
Friend Class DuplicateItem
    Inherits Form
    Implements IServiceProvider

#Region "Constructors"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="DuplicateItem" /> class.
    ''' </summary>
    ''' <param name="videoID">The ID of the video.</param>
    Public Sub New(ByVal videoID As Integer, ByVal videoTitle As String, ByVal typeID As Integer, ByVal applicationName As String)
        MyBase.New()

        ' The ID, title and type are stored for the Load handler and SaveMove to read later.
        ' applicationName becomes the window caption, which SaveMove's permission-failure message
        ' box also uses as its title.
        Me.videoID = videoID
        Me.videoTitle = videoTitle
        Me.typeID = typeID

        Me.Text = applicationName

        Me.InitializeComponent()
    End Sub

#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Handles the Load event of the MoveVideo control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub MoveVideo_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        ' Each known type sets its own instruction text and moves its own icon to (73, 40). A
        ' typeID that matches none of these cases leaves the label and icons as designed, and the
        ' folder tree is still loaded below.
        If (typeID = ClkPackage.ObjectType.Video) Then
            descriptionLabel.Text = "Select a target folder to duplicate the following video to."
            objectName.Text = videoTitle

            videoIcon.Location = New System.Drawing.Point(73, 40)
            videoIcon.Visible = True

        ElseIf (typeID = ClkPackage.ObjectType.Audio) Then
            descriptionLabel.Text = "Select a target folder to duplicate the following audio object to."
            objectName.Text = videoTitle

            audioIcon.Location = New System.Drawing.Point(73, 40)
            audioIcon.Visible = True
            ' BringToFront puts this icon above any other control that overlaps the shared spot at
            ' (73, 40).
            audioIcon.BringToFront()

        ElseIf (typeID = ClkPackage.ObjectType.ImageCollection) Then
            descriptionLabel.Text = "Select a target folder to duplicate the following image collection to."
            objectName.Text = videoTitle

            imageIcon.Location = New System.Drawing.Point(73, 40)
            imageIcon.Visible = True
            imageIcon.BringToFront()

        ElseIf (typeID = ClkPackage.ObjectType.LearningObject) Then
            descriptionLabel.Text = "Select a target folder to duplicate the following learning object to."
            objectName.Text = videoTitle

            loIcon.Location = New System.Drawing.Point(73, 40)
            loIcon.Visible = True
            loIcon.BringToFront()

        ElseIf (typeID = ClkPackage.ObjectType.PodcastEpisodes) Then
            descriptionLabel.Text = "Select a target folder to duplicate the following Podcast to."
            objectName.Text = videoTitle

            podcastIcon.Location = New System.Drawing.Point(73, 40)
            podcastIcon.Visible = True
            podcastIcon.BringToFront()
        End If

        ' Refresh the category tree view
        RefreshCategoryTreeView()
    End Sub

    ''' <summary>
    ''' Handles the BeforeCollapse event of the folderTreeView control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="TreeViewCancelEventArgs"/> instance containing the event data.</param>
    Private Sub folderTreeView_BeforeCollapse(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles folderTreeView.BeforeCollapse
        ' Image index 2 marks the root node made by CreateTreeNode and is never changed. Every
        ' other node switches to index 1 when it collapses and to index 3 when it expands.
        ' SaveMove accepts only these two indexes as a target folder.
        If (e.Node.ImageIndex <> 2) Then
            e.Node.ImageIndex = 1
            e.Node.SelectedImageIndex = 1
        End If
    End Sub

    ''' <summary>
    ''' Handles the BeforeExpand event of the folderTreeView control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="TreeViewCancelEventArgs"/> instance containing the event data.</param>
    Private Sub folderTreeView_BeforeExpand(ByVal sender As Object, ByVal e As TreeViewCancelEventArgs) Handles folderTreeView.BeforeExpand
        ' The root keeps index 2 even when expanded, so it is never treated as a selectable
        ' folder.
        If (e.Node.ImageIndex <> 2) Then
            e.Node.ImageIndex = 3
            e.Node.SelectedImageIndex = 3
        End If
    End Sub

    ''' <summary>
    ''' Handles the Click event of the btnOK control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnOK.Click
        ' Both buttons stay disabled while SaveMove runs, so a second click cannot start another
        ' copy. SaveMove often closes the form itself. The re-enable below matters when it returns
        ' with the dialog still open, for example after the no-selection prompt.
        Try
            ' Disable from the OK button being pressed by the user
            btnOK.Enabled = False
            btnCancel.Enabled = False

            ' Set the cursor to the wait cursor
            Me.Cursor = Cursors.WaitCursor

            ' At this point, the selected folder should be highlighted
            SaveMove()

            ' Set the cursor back to the default cursor
            Me.Cursor = Cursors.Default

            ' Enable the OK button once the VideoMove process is completed
            btnOK.Enabled = True
            btnCancel.Enabled = True
        Catch oEx As Exception
            ' Reached only by exceptions that escape SaveMove's own handlers. The cursor and
            ' buttons are restored before the message, so the user can try another folder or
            ' cancel.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(oEx, Nothing, "{3F6B2C1D-8A4E-4B7F-9C2D-5E1A7B3C9D04}")
            Me.Cursor = Cursors.Default
            btnOK.Enabled = True
            btnCancel.Enabled = True
            MsgBox("ElvaRia Publisher was not able to duplicate this object.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Publisher")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the btnCancel control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs"/> instance containing the event data.</param>
    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        ' Closing here copies nothing, and DuplicateVideoID keeps its initial Nothing.
        Me.Close()
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Builds one node per category. ID 0 becomes the root, with image 2, a fixed caption and Tag
    ''' 0. Any other ID becomes a folder with image 1, its title, and its ID as the Tag. SaveMove
    ''' reads the Tag as the target category and sends image-2 nodes to the select-a-folder prompt,
    ''' so the root itself cannot be chosen.
    ''' </summary>
    Private Function CreateTreeNode(ByVal category As CvCategory) As TreeNode
        Dim treeNode As TreeNode = Nothing
        If Not (category.ID = 0) Then
            treeNode = New TreeNode()
            treeNode.ImageIndex = 1
            treeNode.SelectedImageIndex = 1
            treeNode.Text = category.Title
            treeNode.Tag = category.ID
        Else
            treeNode = New TreeNode()
            treeNode.ImageIndex = 2
            treeNode.SelectedImageIndex = 2
            treeNode.Text = "ElvaRia Digital Library"
            treeNode.Tag = 0
        End If

        Return treeNode
    End Function

    ''' <summary>
    ''' Mirrors the category hierarchy under parentNode, depth first, by calling itself for each
    ''' child. A null node or category adds nothing. Children are ordered by title, with ID breaking
    ''' ties, so folders with the same name keep a stable order.
    ''' </summary>
    Private Sub AddCategoryNodes(ByVal parentNode As TreeNode, ByVal parentCategory As CvCategory)
        If (parentNode Is Nothing = False _
         AndAlso parentCategory Is Nothing = False) Then

            Dim childCategoryList As IEnumerable(Of CvCategory) = Nothing

            childCategoryList = From childCategory In parentCategory.Children.Select(Function(childCategory) DirectCast(childCategory, CvCategory)) Order By childCategory.Title, childCategory.ID Select childCategory

            For Each childCategory As CvCategory In childCategoryList
                ' When typeID is 2, a child category whose ID equals videoID is left out together
                ' with its whole subtree. SaveMove applies the same test to the selected node.
                If Not (typeID = 2 And childCategory.ID = videoID) Then
                    Dim childNode As TreeNode = CreateTreeNode(childCategory)
                    If (childNode Is Nothing = False) Then
                        parentNode.Nodes.Add(childNode)

                        ' Add the sub-categories to the child's node in the tree.
                        AddCategoryNodes(childNode, childCategory)
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Clears and rebuilds the whole tree on each call, so no node from an earlier load survives.
    ''' </summary>
    Private Sub RefreshCategoryTreeView()
        Dim service As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
        If service IsNot Nothing Then
            ' The service is asked to LoadCategoryContent before its list is read. Without a
            ' service, the list is read straight from the database file at
            ' LibraryMain.LibraryDatabasePath, and Using disposes the reader afterwards.
            service.LoadCategoryContent()
        End If

        If service Is Nothing Then
            Using dbReader As New CvdbCollectionReader(LibraryMain.LibraryDatabasePath)
                categoryList = dbReader.GetLibraryCategoryList(Of CvCategory)()
            End Using
        Else
            categoryList = service.GetLibraryCategoryList(Of CvCategory)()
        End If

        ' categoryList is a Dictionary keyed by category ID, so (0) looks up the category whose ID
        ' is 0, not the first entry. If key 0 is absent, the Dictionary throws
        ' KeyNotFoundException.
        Dim rootCategory As CvCategory = categoryList(0)

        ' BeginUpdate and EndUpdate suppress repainting while every node is cleared and added
        ' again.
        folderTreeView.BeginUpdate()
        folderTreeView.Nodes.Clear()

        Dim rootNode As TreeNode = CreateTreeNode(rootCategory)
        folderTreeView.Nodes.Add(rootNode)

        AddCategoryNodes(rootNode, rootCategory)

        ' TopNode is the root just added. Expanding it raises BeforeExpand, which leaves its image
        ' 2 in place, and only the first folder level is shown.
        folderTreeView.TopNode.Expand()
        folderTreeView.EndUpdate()
    End Sub

    ''' <summary>
    ''' Disposes the service container and drops it, after which GetService returns Nothing. Any
    ''' error raised while disposing is swallowed.
    ''' </summary>
    Private Sub ReleaseResources()
        Try
            If (services Is Nothing = False) Then
                services.Dispose()
                services = Nothing
            End If
        Catch
        End Try
    End Sub

#End Region

#Region "Implementation of IServiceProvider"

    ''' <summary>
    ''' Created by InitializeServices with the caller's provider as its parent, so lookups the
    ''' container cannot answer itself are passed to that parent.
    ''' </summary>
    Private services As System.ComponentModel.Design.ServiceContainer

    Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
        Dim service As Object = Nothing
        ' With no container yet, every lookup returns Nothing. RefreshCategoryTreeView then falls
        ' back to the database file, and SaveMove skips the tag copy.
        If services Is Nothing = False Then
            service = services.GetService(serviceType)
        End If

        Return service
    End Function

    Public Sub InitializeServices(ByVal parentProvider As IServiceProvider)
        ' Must run before the form loads for the tree and the tag copy to reach a
        ' DirectLibraryDataSource.
        services = New System.ComponentModel.Design.ServiceContainer(parentProvider)
    End Sub

#End Region

#Region "Add, Save, Rollback, Insert, Move Methods"

    Private videoID As Integer
    Private videoTitle As String
    Private typeID As Integer
    ''' <summary>
    ''' Receives the selected node's Tag text once a copy has reached the category step.
    ''' </summary>
    Dim DuplicateCategoryID As String
    ''' <summary>
    ''' Maps category ID to category. RefreshCategoryTreeView fills it and reads key 0 as the root.
    ''' </summary>
    Private categoryList As Dictionary(Of Integer, CvCategory)
    ''' <summary>
    ''' Set to the new CV_Videos ID as soon as the main row is copied. It stays Nothing if the user
    ''' cancels or the copy fails before that point, so callers can test it after the dialog closes.
    ''' </summary>
    Public DuplicateVideoID As String = Nothing

    ''' <summary>
    ''' Duplicates the item into the selected folder.
    ''' </summary>
    Private Sub SaveMove()
        ' Runs in steps, and most steps have their own Try, so a failure is logged and later steps
        ' still run. The order is: read the target's permission, copy the CV_Videos row, copy
        ' chapter rows and files, copy resource rows and files, and reset the home fields. After
        ' that it sets the category and permissions and copies the tags.
        Dim newVideoID As String = Nothing
        Dim permissionValue As Integer = 0
        Dim homeStatus As Integer = 0
        Dim selectedCategoryID As Integer = 0
        Dim itemCounter As Integer = 0
        Dim myDB As Database = Nothing

        ' Nothing touches the database before these checks pass. With no selection, the dialog
        ' prompts and stays open. A node whose Tag is missing or not an Integer closes the dialog
        ' instead.
        Dim selectedNode As TreeNode = folderTreeView.SelectedNode
        If selectedNode Is Nothing Then
            MsgBox("Please select a folder to move the selected item into", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "ElvaRia Publisher")
            Exit Sub
        End If
        If (selectedNode.Tag Is Nothing OrElse (TypeOf selectedNode.Tag Is Integer) = False) Then
            Me.Close()
            Exit Sub
        End If

        selectedCategoryID = CInt(selectedNode.Tag)

        ' When typeID is 2, picking the category whose ID equals videoID closes without copying.
        ' AddCategoryNodes keeps that same category out of the tree.
        If (selectedCategoryID = videoID And typeID = 2) Then
            Me.Close()
        ElseIf (selectedNode.ImageIndex = 1 OrElse selectedNode.ImageIndex = 3) Then

            ' Images 1 and 3 mark collapsed and expanded folders. The root carries 2 and falls
            ' through to the prompt at the end.
            myDB = New Database()
            If myDB Is Nothing Then
                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Unable to connect to database.", "{9EDC9803-4593-4C65-AF6F-80B03F515AFC}")
                Me.Close()
                Exit Sub
            Else
                Try
                    ' The target folder's PermissionValue is read once here and later written onto
                    ' the copied video and its child rows.
                    Dim permString As String = String.Format("SELECT PermissionValue FROM CV_Categories WHERE ID = {0};", selectedCategoryID)

                    Using dbConnection As System.Data.OleDb.OleDbConnection = myDB.GetConnection()
                        If dbConnection Is Nothing = False Then
                            dbConnection.Open()
                        End If

                        Using dbCmd As New System.Data.OleDb.OleDbCommand(permString, dbConnection)
                            Dim permResult As Object = dbCmd.ExecuteScalar()
                            ' A missing row (Nothing) and a NULL column (DBNull) both count as
                            ' failure, since CInt cannot convert either one.
                            If permResult Is Nothing OrElse System.DBNull.Value.Equals(permResult) Then
                                Throw New InvalidOperationException("The target folder has no permission value.")
                            End If
                            permissionValue = CInt(permResult)
                        End Using

                        If dbConnection Is Nothing = False Then
                            dbConnection.Close()
                        End If

                    End Using
                Catch myException As Exception
                    ' If this read fails, the message shows and the dialog closes without
                    ' duplicating.
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(myException, Nothing, "{785D419E-44FD-4881-B4E1-3385AE934A3E}")
                    MsgBox("ElvaRia Publisher was not able to copy this item to the selected folder.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                    Me.Close()
                    Exit Sub
                End Try

                ' Only typeID 1, 3, 4, 5 and 6 are copied. Any other value leaves SaveMove after
                ' the permission read, without copying and with the dialog still open.
                If (typeID = 1) OrElse (typeID = 3) OrElse (typeID = 4) OrElse (typeID = 5) OrElse (typeID = 6) Then
                    Try
                        Dim query As String
                        Dim ChaptersCount As Integer = 0
                        Try
                            ' ChaptersCount is the progress denominator: chapter rows plus
                            ' resource rows plus 2. With 3 chapters and 1 resource it is 6, so the
                            ' bar reads 17, 33, 50, 67 and 83 as the main row, each chapter and
                            ' the resource finish, before the final 100. If a query fails, the
                            ' error is logged and the count keeps what was added so far.
                            query = "SELECT * FROM CV_VideoChapters WHERE VideoID = " & videoID & ";"
                            Dim ds As DataSet = myDB.GetDataOC(query, "VideoChapters")
                            ChaptersCount = ds.Tables(0).Rows.Count 'Return the count of how many rows in CV_VideoChapters are returned by this sql

                            query = "SELECT * FROM CV_Resources WHERE VideoID = " & videoID & ";"
                            Dim ResourcesDs As DataSet = myDB.GetDataOC(query, "Resources")
                            ChaptersCount += ResourcesDs.Tables(0).Rows.Count 'Add the count of how many rows in CV_Resources are returned by this sql
                            ChaptersCount += 2 'For Labels

                        Catch ex As Exception
                            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{EDBE54A4-9431-4E25-9DF7-82343ECD724D}")
                        End Try

                        '##################################################################
                        '########################### CV_VIDEOS ############################
                        '##################################################################
                        Try

                            ' The source row is read once. This DataRow supplies the copied column
                            ' values, HomeStatus, the cover file name, and the LocationRef and ID
                            ' used for the new location value.
                            query = "SELECT * FROM CV_Videos WHERE ID = " & videoID & ";" 'Obtain current field properties
                            Dim ds As DataSet = myDB.GetDataOC(query, "Videos")

                            Dim dr As DataRow = ds.Tables(0).Rows(0)

                            Dim insertQuery As String = ""
                            Dim i As Integer
                            Dim dotSeparator As String = Nothing

                            ' HomeStatus is kept aside because the copy's own HomeStatus is
                            ' rewritten near the end from this value.
                            If (dr IsNot Nothing AndAlso dr("HomeStatus") IsNot Nothing AndAlso System.DBNull.Value.Equals(dr("HomeStatus")) = False) Then
                                homeStatus = Convert.ToInt32(dr("HomeStatus"))
                            End If

                            ' Builds the SET list as fragments such as , [VideoTitle]='Intro'. It
                            ' takes every column except ID, CategoryID, CoverImageFile and
                            ' LocationRef, and only where the value is non-empty. NULLs have empty
                            ' ToString text, so those columns keep the placeholder's defaults.
                            ' String and DateTime values are quoted with embedded quotes doubled,
                            ' and other types are written as their bare ToString text.
                            For i = 0 To ds.Tables(0).Columns.Count - 1

                                'Skip ID field insertion
                                If ds.Tables(0).Columns(i).ToString() <> "ID" And ds.Tables(0).Columns(i).ToString() <> "CategoryID" And ds.Tables(0).Columns(i).ToString() <> "CoverImageFile" And ds.Tables(0).Columns(i).ToString() <> "LocationRef" And dr(i).ToString <> "" Then

                                    If (ds.Tables(0).Columns(i).DataType.Name = "String") Then
                                        insertQuery += ", [" & ds.Tables(0).Columns(i).ToString() & "]='" & Replace(dr(i).ToString(), "'", "''") & "'"
                                    ElseIf (ds.Tables(0).Columns(i).DataType.Name = "DateTime") Then
                                        insertQuery += ", [" & ds.Tables(0).Columns(i).ToString() & "]='" & Replace(dr(i).ToString(), "'", "''") & "'"
                                    Else
                                        insertQuery += ", [" & ds.Tables(0).Columns(i).ToString() & "]=" & Replace(dr(i).ToString(), "'", "''") & ""
                                    End If
                                Else
                                    ' CoverImageFile is used only for its extension, because the
                                    ' copy's cover is named after its new ID. A source name 17.jpg
                                    ' gives .jpg, and later 42.jpg for new ID 42.
                                    If (ds.Tables(0).Columns(i).ToString() = "CoverImageFile" AndAlso (String.IsNullOrEmpty(dr(i).ToString()) = False)) Then
                                        dotSeparator = System.IO.Path.GetExtension(dr(i).ToString())

                                        ' Path.GetExtension already returns the leading dot, so
                                        ' the prefix is added only when it is missing.
                                        If (String.IsNullOrEmpty(dotSeparator) = False AndAlso dotSeparator.StartsWith(".") = False) Then
                                            dotSeparator = "." & dotSeparator
                                        End If
                                    End If
                                End If
                            Next
                            ' Removes the comma before the first fragment so the list can follow
                            ' the fixed assignments and their own comma in the UPDATE.
                            insertQuery = insertQuery.Substring(1)

                            ' A placeholder row is inserted first so that the database assigns the
                            ' new ID. Its marker title and type let the following SELECT find that
                            ' row.
                            query = "INSERT INTO CV_Videos (VideoTitle, ObjectTypeID, Attributes) VALUES ('-1', 1, 0);"
                            myDB.ExecuteQueryOC(query)
                            ' Rows(0) is the newest row carrying the markers, so a placeholder left
                            ' by an earlier failed add is not taken.
                            query = "SELECT ID FROM CV_Videos WHERE  VideoTitle = '-1' AND ObjectTypeID = 1 ORDER BY ID DESC;"
                            ds = myDB.GetDataOC(query, "Videos")
                            newVideoID = CStr(ds.Tables(0).Rows(0)(0))
                            Dim locationHashDiv As Long = 0

                            ' The location value is scaled from the source ID to the new ID.
                            ' LocationRef 50000 on ID 10 gives 5000, and times new ID 42 gives
                            ' 210000. A zero LocationRef, or one that fails to convert, leaves 0,
                            ' and the product stays 0.
                            Try
                                If CLng(dr("LocationRef")) <> 0 Then
                                    locationHashDiv = CLng(CLng(dr("LocationRef")) / CLng(dr("ID")))
                                End If
                            Catch ex As Exception
                                Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{AF9CCFC5-3AC1-4A12-868A-38EFAC14ADB2}")
                            End Try

                            locationHashDiv = locationHashDiv * CLng(newVideoID)

                            If String.IsNullOrEmpty(dotSeparator) Then
                                ' The copy carries CategoryID -1 until the category step near the
                                ' end writes the selected folder. An exception that leaves the
                                ' outer Try before then keeps it at -1.
                                query = "UPDATE CV_Videos SET LocationRef=" & locationHashDiv.ToString & ", CategoryID = -1, " & insertQuery & " WHERE ID = " & newVideoID & ";"
                            Else
                                query = "UPDATE CV_Videos SET CoverImageFile='" & newVideoID & dotSeparator & "', LocationRef=" & locationHashDiv.ToString & ", CategoryID = -1, " & insertQuery & " WHERE ID = " & newVideoID & ";"
                            End If
                            myDB.ExecuteQueryOC(query)

                            ' IsLicencedVideo tests the new location value, not the source's. For
                            ' a true result, a LicenseKey is derived from the subscription key and
                            ' the new ID.
                            If IsLicencedVideo(locationHashDiv) Then
                                Dim licenseKey As String
                                Dim subscriptionInfo As Subscriptions = New Subscriptions(LibraryMain.isLocalManager, LibraryMain.LibraryDatabasePath, 1)
                                licenseKey = subscriptionInfo.GetLicenseKey()
                                ' The stored value is ((key remainder by 1764) times the new ID)
                                ' Mod 1432, multiplied by the key remainder by the new ID. The
                                ' CStr and CDbl round trip leaves that integer unchanged.
                                query = "UPDATE CV_Videos SET LicenseKey=" & CDbl(CStr((returnRemainder(licenseKey, 1764) * CInt(newVideoID)) Mod 1432)) * returnRemainder(licenseKey, CInt(newVideoID)) & " WHERE ID = " & newVideoID & ";"
                                myDB.ExecuteQueryOC(query)
                            End If

                            Try
                                'Copy video object cover image file
                                If Not String.IsNullOrEmpty(dotSeparator) Then
                                    Dim coverImgSourceFolder As String = System.IO.Path.Combine(LibraryMain.DataPath, "CoverImages\")
                                    Dim targetFile As String = String.Format("{0}{1}{2}", coverImgSourceFolder, newVideoID, dotSeparator)

                                    ' Any file already at the target name has its attributes
                                    ' cleared and is deleted first. File.Copy without overwrite
                                    ' throws when the target exists, and a read-only file cannot
                                    ' be deleted. A missing source cover is skipped without a log
                                    ' entry.
                                    If System.IO.File.Exists(targetFile) Then
                                        System.IO.File.SetAttributes(targetFile, IO.FileAttributes.Normal)
                                        System.IO.File.Delete(targetFile)
                                    End If

                                    Dim sourceFile As String = String.Format("{0}{1}", coverImgSourceFolder, dr("CoverImageFile"))
                                    If System.IO.File.Exists(sourceFile) Then
                                        System.IO.File.Copy(sourceFile, targetFile)
                                    End If

                                    ' DoEvents lets the dialog repaint the progress bar between
                                    ' file operations on the UI thread.
                                    System.Windows.Forms.Application.DoEvents()
                                End If

                            Catch ex As Exception
                                Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{758D78CA-1872-4B68-ADBB-3C448EBF01BA}")
                            End Try
                            ' The main row counts as the first of the ChaptersCount progress
                            ' units.
                            itemCounter = 1
                            duplicationProgressBar.Value = (itemCounter / ChaptersCount) * 100
                            DuplicateVideoID = newVideoID
                        Catch ex As Exception
                            ' A failure anywhere in the main-row step is logged here, and the
                            ' chapter and resource steps are still attempted.
                            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{EA78228B-159E-4FCA-BACC-7BBD1783CA99}")
                        End Try

                        '##################################################################
                        '########################### CV_VideoChapters ######################
                        '##################################################################

                        Try
                            ' Each source chapter gets a new row through the same
                            ' insert-placeholder, find-newest, update sequence as the main row,
                            ' with VideoID pointed at newVideoID.
                            query = "SELECT * FROM CV_VideoChapters WHERE VideoID = " & videoID & ";" 'Obtain current field properties
                            Dim ds As DataSet = myDB.GetDataOC(query, "VideoChapters")
                            Dim insertQuery As String = ""
                            Dim newID As String
                            Dim i As Integer = 0
                            For rowCounter As Integer = 0 To ds.Tables(0).Rows.Count - 1
                                Dim dr As DataRow = ds.Tables(0).Rows(rowCounter)

                                'Copy Video chapters FIELD

                                insertQuery = ""
                                i = 0
                                While i < ds.Tables(0).Columns.Count
                                    'Skip ID field insertion
                                    If ds.Tables(0).Columns(i).ToString() <> "ID" And ds.Tables(0).Columns(i).ToString() <> "VideoID" And dr(i).ToString <> "" Then
                                        If (ds.Tables(0).Columns(i).DataType.Name = "String") Then
                                            insertQuery += ", [" & ds.Tables(0).Columns(i).ToString() & "]='" & Replace(dr(i).ToString(), "'", "''") & "'"
                                        Else
                                            insertQuery += ", [" & ds.Tables(0).Columns(i).ToString() & "]=" & Replace(dr(i).ToString(), "'", "''") & ""
                                        End If
                                    End If
                                    i += 1
                                End While
                                insertQuery = insertQuery.Substring(1)
                                query = "INSERT INTO CV_VideoChapters (VideoID, ChapterTitle) VALUES (-1,'-1');"
                                myDB.ExecuteQueryOC(query)
                                query = "SELECT ID FROM CV_VideoChapters WHERE  VideoID = -1 AND ChapterTitle = '-1' ORDER BY ID DESC;"
                                newID = CStr(myDB.GetDataOC(query, "Videos").Tables(0).Rows(0)(0))
                                query = "UPDATE CV_VideoChapters SET VideoID=" & newVideoID & ", " & insertQuery & " WHERE ID = " & newID & ";"

                                myDB.ExecuteQueryOC(query)

                                ' The chapter file is copied when FileStatus is NULL, 0, or lacks
                                ' bit 16. A status of 1 gives 1 And 16 = 0 and is copied; 17 gives
                                ' 16 and is not.
                                Dim recordFileStatus As Integer? = If(System.DBNull.Value.Equals(dr("FileStatus")), Nothing, CInt(dr("FileStatus")))
                                If (recordFileStatus Is Nothing OrElse CBool(recordFileStatus) = False OrElse (recordFileStatus And 16) = 0) Then
                                    'Copy file if it is not linked to a Learning Object
                                    Try
                                        Dim filesDirPath As String = System.IO.Path.Combine(LibraryMain.DataPath, "Files\")
                                        ' Chapter files are named by row ID plus FileExtension, so
                                        ' the copy is the same content under the new chapter ID. A
                                        ' missing source is logged rather than thrown.
                                        Dim targetFilename As String = String.Format("{0}{1}{2}", filesDirPath, newID, dr("FileExtension"))

                                        If System.IO.File.Exists(targetFilename) = True Then
                                            System.IO.File.SetAttributes(targetFilename, IO.FileAttributes.Normal)

                                            System.IO.File.Delete(targetFilename)
                                        End If

                                        Dim sourceFilename As String = String.Format("{0}{1}{2}", filesDirPath, dr("ID"), dr("FileExtension"))
                                        If System.IO.File.Exists(sourceFilename) Then
                                            System.IO.File.Copy(sourceFilename, targetFilename)
                                        Else
                                            Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("The source chapter file does not exist: {0}", sourceFilename), "{E79BE1BB-E1EA-487B-A89F-9ABAC633CD48}")
                                        End If

                                        System.Windows.Forms.Application.DoEvents()
                                    Catch ex As Exception
                                        Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{8E7EE615-BD8A-4976-BDF7-C68EE26C373A}")
                                    End Try
                                End If

                                'Copy sub-tiles
                                Try
                                    ' Subtitles follow the same pattern, named by ID with .srt
                                    ' under Subtitles. A chapter without a subtitle file is
                                    ' skipped without a log entry.
                                    Dim targetFilename As String = String.Format("{0}\Subtitles\{1}.srt", LibraryMain.DataPath, newID)

                                    If System.IO.File.Exists(targetFilename) Then
                                        System.IO.File.SetAttributes(targetFilename, IO.FileAttributes.Normal)
                                        System.IO.File.Delete(targetFilename)
                                    End If

                                    Dim sourceFilename As String = String.Format("{0}\Subtitles\{1}.srt", LibraryMain.DataPath, CInt(dr("ID")))
                                    If System.IO.File.Exists(sourceFilename) Then
                                        System.IO.File.Copy(sourceFilename, targetFilename)
                                    End If

                                    System.Windows.Forms.Application.DoEvents()
                                Catch ex As Exception
                                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{E90E6938-5C1C-49C3-AC31-C34967A87734}")
                                End Try
                                ' Each finished chapter advances the bar by one unit, whether or
                                ' not its files were copied.
                                itemCounter = itemCounter + 1
                                duplicationProgressBar.Value = (itemCounter / ChaptersCount) * 100
                            Next rowCounter
                        Catch ex As Exception
                            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{A8E2B419-C098-432C-ABB0-67461E991C82}")
                        End Try

                        '##################################################################
                        '############################ CV_RESOURCES ########################
                        '##################################################################
                        Try
                            ' Resource rows are copied with the same placeholder sequence,
                            ' excluding only ID and VideoID.
                            query = "SELECT * FROM CV_Resources WHERE VideoID = " & videoID & ";" 'Obtain current field properties
                            Dim ds As DataSet = myDB.GetDataOC(query, "Resources")
                            Dim insertQuery As String = ""
                            Dim newID As String
                            Dim i As Integer = 0
                            For rowCounter As Integer = 0 To ds.Tables(0).Rows.Count - 1
                                Dim dr As DataRow = ds.Tables(0).Rows(rowCounter)
                                'Copy resource FIELD
                                insertQuery = ""
                                i = 0
                                While i < ds.Tables(0).Columns.Count
                                    'Skip ID field insertion
                                    If ds.Tables(0).Columns(i).ToString() <> "ID" And ds.Tables(0).Columns(i).ToString() <> "VideoID" And dr(i).ToString <> "" Then
                                        If (ds.Tables(0).Columns(i).DataType.Name = "String") Then
                                            insertQuery += ", [" & ds.Tables(0).Columns(i).ToString() & "]='" & Replace(dr(i).ToString(), "'", "''") & "'"
                                        Else
                                            insertQuery += ", [" & ds.Tables(0).Columns(i).ToString() & "]=" & Replace(dr(i).ToString(), "'", "''") & ""
                                        End If
                                    End If
                                    i += 1
                                End While
                                insertQuery = insertQuery.Substring(1)
                                query = "INSERT INTO CV_Resources (VideoID, ResourceTitle) VALUES (-1,'-1');"

                                myDB.ExecuteQueryOC(query)

                                query = "SELECT ID FROM CV_Resources WHERE  VideoID = -1 AND ResourceTitle = '-1' ORDER BY ID DESC;"
                                newID = CStr(myDB.GetDataOC(query, "Videos").Tables(0).Rows(0)(0))
                                query = "UPDATE CV_Resources SET VideoID=" & newVideoID & ", " & insertQuery & " WHERE ID = " & newID & ";"
                                myDB.ExecuteQueryOC(query)

                                'Copy resource file
                                Try

                                    ' Resource files are named by row ID followed by Filename. The
                                    ' source has no existence check, so a missing file throws here
                                    ' and is logged by the catch below, while the copied row
                                    ' stays.
                                    If System.IO.File.Exists(LibraryMain.DataPath & "\Resources\" & newID & dr("Filename")) Then
                                        System.IO.File.SetAttributes(LibraryMain.DataPath & "\Resources\" & newID & dr("Filename"), IO.FileAttributes.Normal)
                                        System.IO.File.Delete(LibraryMain.DataPath & "\Resources\" & newID & dr("Filename"))
                                    End If

                                    System.IO.File.Copy(LibraryMain.DataPath & "\Resources\" & dr("ID") & dr("Filename"), LibraryMain.DataPath & "\Resources\" & newID & dr("Filename"))
                                    System.Windows.Forms.Application.DoEvents()
                                Catch ex As Exception
                                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{EDEF3E1A-5E10-41C8-A3A1-5C9EEB2BA93E}")
                                End Try
                                itemCounter = itemCounter + 1
                                duplicationProgressBar.Value = (itemCounter / ChaptersCount) * 100
                            Next rowCounter
                        Catch ex As Exception
                            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{78F12146-1F03-4E04-8CAE-CEFF6A3CD5DB}")
                        End Try

                        Try
                            '##################################################################
                            '############################# CV_VIDEOS ##########################
                            '##################################################################

                            query = String.Format("UPDATE CV_Videos SET HomeURL = NULL, HomeEmbeddedLink = NULL, HomeID = NULL WHERE ID = {0};", newVideoID)
                            ' The copy starts with no home URL, embedded link or home ID.
                            myDB.ExecuteQueryOC(query)

                            ' Only bit 1 of the source HomeStatus carries over: 3 or 1 gives 1,
                            ' while 2 or 0 gives 0.
                            If (homeStatus > 0 AndAlso (homeStatus And 1) > 0) Then
                                query = String.Format("UPDATE CV_Videos SET HomeStatus = {0} WHERE ID = {1};", 1, newVideoID)
                            Else
                                query = String.Format("UPDATE CV_Videos SET HomeStatus = 0 WHERE ID = {0};", newVideoID)
                            End If

                            myDB.ExecuteQueryOC(query)
                        Catch threadException As Threading.ThreadAbortException
                            ' ThreadAbortException is passed on instead of being logged as an
                            ' ordinary failure.
                            Throw threadException
                        Catch ex As Exception
                            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{B7D41E29-6C3A-4F85-A1E0-2D9F8C6B5A13}")
                        End Try

                        '##################################################################
                        '############################# CV_CATEGORIES ######################
                        '##################################################################

                        query = "UPDATE CV_Videos SET CategoryID = '" & folderTreeView.SelectedNode.Tag.ToString & "' WHERE ID = " & newVideoID & ";"
                        ' The selected node's Tag replaces the -1 written earlier.
                        ' DuplicateCategoryID keeps the same text for the caller.
                        myDB.ExecuteQueryOC(query)
                        DuplicateCategoryID = folderTreeView.SelectedNode.Tag.ToString

                        '##################################################################
                        '############################# UPDATE PERM VALUE ##################
                        '##################################################################

                        query = "UPDATE CV_Videos SET PermissionValue =" & permissionValue & " WHERE ID =" & newVideoID & ";"
                        ' permissionValue, read from the target folder at the start of SaveMove,
                        ' goes onto the new video row.
                        myDB.ExecuteQueryOC(query)

                        ' Chapters are always copied from CV_VideoChapters, so their permission is
                        ' set there first. This picks the child table for the permission update by typeID.
                        query = "UPDATE CV_VideoChapters SET PermissionValue =" & permissionValue & " WHERE VideoID =" & newVideoID & ";"
                        myDB.ExecuteQueryOC(query)

                        ' For Video this repeats the chapter update above. When typeID matches no
                        ' case, query still holds that chapter update, and it is run again.
                        Select Case typeID

                            Case ClkPackage.ObjectType.Video
                                query = "UPDATE CV_VideoChapters SET PermissionValue =" & permissionValue & " WHERE VideoID =" & newVideoID & ";"

                            Case ClkPackage.ObjectType.Audio
                                query = "UPDATE CV_AudioChapters SET PermissionValue =" & permissionValue & " WHERE AudioID =" & newVideoID & ";"

                            Case ClkPackage.ObjectType.ImageCollection
                                query = "UPDATE CV_ImageFiles SET PermissionValue =" & permissionValue & " WHERE ImageID =" & newVideoID & ";"

                            Case ClkPackage.ObjectType.LearningObject
                                query = "UPDATE CV_LearningObjectFiles SET PermissionValue =" & permissionValue & " WHERE LearningObjectID =" & newVideoID & ";"

                            Case ClkPackage.ObjectType.PodcastEpisodes
                                query = "UPDATE CV_PodcastEpisodes SET PermissionValue =" & permissionValue & " WHERE VideoID =" & newVideoID & ";"

                        End Select

                        myDB.ExecuteQueryOC(query)

                        Dim originalObjectID As Integer = videoID
                        Dim newObjectID As Integer = CInt(newVideoID)

                        ' Duplicate the tags by REFERENCE
                        Dim tagService As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                        ' Tags are copied only when a DirectLibraryDataSource is registered.
                        ' Without InitializeServices, the copy gets none.
                        If tagService IsNot Nothing Then
                            tagService.CopyRecordTags(originalObjectID, newObjectID)
                        End If

                        ' 100% progress
                        duplicationProgressBar.Value = 100

                    Catch ex As Exception
                        ' Errors outside the per-step handlers, such as a failed category or
                        ' permission update, show this message. The dialog closes either way.
                        MsgBox("ElvaRia Publisher was not able to duplicate this object.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Publisher")
                    End Try

                    Me.Close()

                    Exit Sub
                End If
            End If

        Else
            MsgBox("Please select a folder to move the selected item into", MsgBoxStyle.OkOnly Or MsgBoxStyle.Information, "ElvaRia Publisher")

        End If

    End Sub

    ''' <summary>
    ''' Computes the remainder of the first 20 digits of licenseKey divided by moddedby, splitting
    ''' them into two 10-digit halves and adding the halves' remainders. For halves 0000000001 and
    ''' 0000000005 with moddedby 7: 10^10 Mod 7 is 4 and 5 Mod 7 is 5, and (4 + 5) Mod 7 gives 2.
    ''' The key must hold at least 20 characters.
    ''' </summary>
    Private Function returnRemainder(ByVal licenseKey As String, ByVal moddedby As Integer) As Integer
        Dim partOne As Double = CDbl(licenseKey.Substring(0, 10)) * 10000000000
        Dim partTwo As Long = CLng(licenseKey.Substring(10, 10))
        Return CInt((partOne Mod moddedby + partTwo Mod moddedby) Mod moddedby)
    End Function

    ''' <summary>
    ''' Returns True when locationRef is not a multiple of 8379. For example, 0 and 16758 give
    ''' False, while 210000 gives True.
    ''' </summary>
    Private Function IsLicencedVideo(ByVal locationRef As Long) As Boolean
        Try
            If (locationRef Mod 8379 <> 0) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, String.Format("Fail to determine if the video is licenced or not for the location reference - {0}", locationRef), "{C2A60450-6590-4DB1-802B-3322B9D9E31F}")
            Return False
        End Try
    End Function

#End Region

End Class
