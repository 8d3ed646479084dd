' Lets the user save a resource file to a chosen location, attach a new file as a resource, and
' delete resources, both in CLK browsing mode and in library-record mode. Each button and menu
' handler checks whether _browsingObject is a CLK and routes to the CLK helpers or to the
' library-record helpers. In library mode a resource is a CV_Resources row plus a file under
' DataPath's Resources folder, named from the row ID and the extension, and the record ID comes
' from txtSelectedRecordId. Adding writes the row before copying the file and removes the row
' again if the copy fails. Deleting removes the file first and then the row, and a new list item
' becomes currentItem and opens for renaming.
Imports System.IO
Imports ElvaRia
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Data.Local
Imports FenviNor
Imports ElvaRia.Upload.Manager
Imports ElvaRia.Publisher.LiteDataStore
Imports ElvaRia.Library.DownloadService.Client
Imports ElvaRia.Library.DownloadService.Components
Imports ElvaRia.Library.DownloadService.Ui.Logic
Imports ElvaRia.Cache.Manager

Partial Public Class LibraryMain
    Inherits Form
    Implements ILibraryTreeView
    Implements IServiceProvider

    ''' <summary>
    ''' Saves the first selected item of the audio list. In CLK mode its Tag holds a CLKFileItem,
    ''' and the file is copied directly here. Otherwise the Tag holds a numeric resource ID for
    ''' SaveResource to look up. With nothing selected, SelectedItems(0) throws and the user sees
    ''' the matching error message.
    ''' </summary>
    Private Sub AudioSaveResource(ByVal sender As Object, ByVal e As EventArgs)
        Dim strFullPath As String = Nothing
        If TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK Then
            Dim clkObject As ElvaRia.Components.CommonFolder.CLK = _browsingObject
            Dim SaveFile As SaveFileDialog = Nothing
            Try
                Dim fileItem As ElvaRia.Components.CommonFolder.CLKFileItem = audioResourcesListView.SelectedItems(0).Tag
                ' The item Path is relative to the folder of the CLK's BaseUrl: a BaseUrl of
                ' C:\Pkg\course.clk and a Path of media\a.mp3 give C:\Pkg\media\a.mp3.
                strFullPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(clkObject.BaseUrl), fileItem.Path)
                Dim file_type As String = DetermineFileType(System.IO.Path.GetExtension(strFullPath))
                ' An unknown type leaves the filter label empty, so the first filter entry shows
                ' only the extension in brackets.
                If file_type = "Unknown File Type" Then
                    file_type = ""
                End If
                SaveFile = New SaveFileDialog
                ' For an extension of .mp3 and a type name T, the filter becomes "T
                ' (.mp3)|*.mp3|All Files (*.*)|*.*": the source type is offered first and any type
                ' second.
                SaveFile.Filter = file_type & " (" & System.IO.Path.GetExtension(strFullPath) & ")|*" & System.IO.Path.GetExtension(strFullPath) & "|" & "All Files (*.*)|*.*"
                SaveFile.FileName = FilterIllegalCharacters(fileItem.Title)
                If SaveFile.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Cursor = Cursors.WaitCursor
                    Try
                        ' Overwrite is allowed because the save dialog, with its default overwrite
                        ' prompt, has already let the user confirm replacing an existing file.
                        File.Copy(strFullPath, SaveFile.FileName, True)
                    Catch ex As Exception
                        MsgBox(String.Format("ElvaRia Publisher encountered an error to save audio resource.{0}{1}Error: {2}", vbCrLf, vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Text)
                    End Try
                    Cursor = Cursors.Default
                End If
            Catch ex As Exception
                ' Copy errors are caught above, so whatever reaches here comes from the steps
                ' before the copy. An existing source gets a description built by CvUiUtil, and a
                ' missing source gets the raw error plus the path.
                If System.IO.File.Exists(strFullPath) Then
                    MsgBox(String.Format("Cannot open the specified resource file. The application used to open this file may not be installed on this computer.{0}" & vbCrLf & "{1}{2}" & vbCrLf & "Please contact your system administrator", vbCr, CvUiUtil.GetIOExcpetionDesription(strFullPath, SaveFile.FileName, ex, "resource"), vbCr), MsgBoxStyle.Exclamation, Text)
                Else
                    MsgBox(String.Format("ElvaRia Publisher encountered an error to save audio resource.{0}" & vbCrLf & "Error: {1}{2}" & vbCrLf & "Resource file: {3}{4}{5}" & vbCrLf & "For more information please visit {6}", vbCrLf, ex.Message, vbCrLf, strFullPath, vbCrLf, vbCrLf, ElvaRia.Resources.HelpSupport),
                        MsgBoxStyle.Exclamation, Text)
                End If
            End Try
        Else
            Dim intCurrentResource As Integer
            Try
                ' CInt fails on a Tag that is not numeric, and that failure lands in the Catch
                ' below instead of reaching SaveResource.
                intCurrentResource = CInt(audioResourcesListView.SelectedItems(0).Tag)
                Call SaveResource(intCurrentResource)
            Catch ex As Exception
                MsgBox(String.Format("ElvaRia Publisher encountered an error to save audio resource.{0}{1}Error: {2}", vbCrLf, vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Text)

            End Try
        End If
    End Sub

    ''' <summary>
    ''' The image, LO and podcast save handlers have no CLK branch. Their Tag is always converted to
    ''' a numeric resource ID and passed to SaveResource.
    ''' </summary>
    Private Sub ImageSaveResource(ByVal sender As Object, ByVal e As EventArgs)
        Dim intCurrentResource As Integer
        Try
            intCurrentResource = CInt(imageResourcesListView.SelectedItems(0).Tag)
            Call SaveResource(intCurrentResource)
        Catch ex As Exception
            MsgBox(String.Format("ElvaRia Publisher encountered an error to save image resource.{0}{1}Error: {2}", vbCrLf, vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Text)

        End Try
    End Sub

    Private Sub LOSaveResource(ByVal sender As Object, ByVal e As EventArgs)
        Dim intCurrentResource As Integer
        Try
            intCurrentResource = CInt(loResourcesListView.SelectedItems(0).Tag)
            Call SaveResource(intCurrentResource)
        Catch ex As Exception
            MsgBox(String.Format("ElvaRia Publisher encountered an error to save resource.{0}{1}Error: {2}", vbCrLf, vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Text)

        End Try
    End Sub

    Private Sub PodcastSaveResource(ByVal sender As Object, ByVal e As EventArgs)
        Dim intCurrentResource As Integer
        Try
            intCurrentResource = CInt(podcastResourceListView.SelectedItems(0).Tag)
            Call SaveResource(intCurrentResource)
        Catch ex As Exception
            MsgBox(String.Format("ElvaRia Publisher encountered an error to save podcast resource.{0}{1}Error: {2}", vbCrLf, vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Text)
        End Try
    End Sub


    ''' <summary>
    ''' Looks up one CV_Resources row by ID, asks where to save, and copies the stored file there.
    ''' Failures in the dialog and copy steps are shown to the user, while anything earlier is
    ''' logged and then shown.
    ''' </summary>
    Private Sub SaveResource(ByVal ResourceID As Integer)
        Dim strQuery, strFullpath As String
        Dim dbConnection As OleDb.OleDbConnection = Nothing
        Try
            ' OleDb binds parameters by position, so the single ? takes the value added below
            ' whatever name it is given.
            strQuery = "SELECT * FROM CV_Resources WHERE ID = ?;"

            Dim data As New Database

            dbConnection = data.GetConnection()
            Dim dbCommand As New OleDb.OleDbCommand(strQuery, dbConnection)
            dbCommand.Parameters.AddWithValue("ID", ResourceID)
            dbCommand.CommandTimeout = 30

            Dim dataAdaptor As New OleDb.OleDbDataAdapter
            dataAdaptor.SelectCommand = dbCommand

            Dim resourceSet As New DataSet
            ' The adapter opens a closed connection for the query and closes it again. The rows
            ' land in a table named Resources, which is read back on the next line.
            dataAdaptor.Fill(resourceSet, "Resources")

            Dim resourceTable As DataTable = resourceSet.Tables("Resources")
            Dim resourceRow As DataRow
            ' If no row matches, Item(0) throws and the outer Catch logs it and shows a message.
            resourceRow = resourceTable.Rows.Item(0)

            Dim SaveFile As SaveFileDialog = Nothing

            Try
                ' The stored file name is the row ID followed directly by the Filename column. If
                ' Filename held ".pdf", ID 42 would give Resources\42.pdf, the same
                ' ID-plus-extension form AddResourceToLibrary copies new files to.
                strFullpath = DataPath & "Resources\" & resourceRow.Item("ID") & resourceRow.Item("Filename")

                Dim file_type As String = DetermineFileType(System.IO.Path.GetExtension(strFullpath))
                If file_type = "Unknown File Type" Then
                    file_type = ""
                End If

                SaveFile = New SaveFileDialog
                SaveFile.Filter = file_type & " (" & System.IO.Path.GetExtension(strFullpath) & ")|*" & System.IO.Path.GetExtension(strFullpath) & "|" & "All Files (*.*)|*.*"

                ' CStr throws on a DBNull title, and the inner Catch below reports it.
                SaveFile.FileName = FilterIllegalCharacters(CStr(resourceRow.Item("ResourceTitle")))

                If SaveFile.ShowDialog = Windows.Forms.DialogResult.OK Then
                    Cursor = Cursors.WaitCursor
                    Try
                        File.Copy(strFullpath, SaveFile.FileName, True)

                    Catch ex As Exception
                        ' This error is caught inside the dialog branch, so the cursor is still
                        ' reset on the next line after a failed copy.
                        MsgBox(String.Format("ElvaRia Publisher encountered an error to save resource.{0}" & vbCrLf & "{1}", vbCrLf, CvUiUtil.GetIOExcpetionDesription(strFullpath, SaveFile.FileName, ex, "resource")), MsgBoxStyle.Exclamation, Text)
                    End Try
                    Cursor = Cursors.Default
                End If
            Catch ex As Exception
                ' File.Exists splits the report. If the stored file is present, the failure came
                ' from building the dialog or choosing the target. Otherwise the stored file is
                ' missing on disk and its path is shown.
                If System.IO.File.Exists(strFullpath) Then
                    MsgBox(String.Format("Cannot open the specified resource file. The application used To open this file may Not be installed On this computer.{0}" & vbCrLf & "{1}{2}" & vbCrLf & "Please contact your system administrator", vbCr, CvUiUtil.GetIOExcpetionDesription(strFullpath, SaveFile.FileName, ex, "resource"), vbCr), MsgBoxStyle.Exclamation, Text)

                Else
                    MsgBox(String.Format("ElvaRia Publisher encountered an error to save resource.{0}" & vbCrLf & "Error: {1}{2}" & vbCrLf & "Resource: {3}{4}" & vbCrLf & "For more information please visit {5}", vbCrLf, ex.Message, vbCr, strFullpath, vbCr, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Exclamation, Text)
                End If
            End Try
            ' The data objects are released only when nothing has escaped to the outer Catch. The
            ' Finally below still closes the connection on every path.
            resourceTable.Clear()
            resourceTable.Dispose()
            resourceSet.Dispose()
            dataAdaptor.Dispose()
            dbCommand.Connection.Dispose()
            dbCommand.Dispose()

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{5FFF1761-5750-4C2E-86B2-50B997CC0555}")
            MsgBox(String.Format("ElvaRia Publisher encountered an error to save resource.{0}{1}Error: {2}", vbCrLf, vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Text)
        Finally
            ' The Nothing check covers a failure in Database or GetConnection before a connection
            ' was assigned.
            If (dbConnection IsNot Nothing) Then dbConnection.Close()
        End Try
        ' DoEvents lets queued window messages, such as repaints after the dialog closes, run
        ' before the handler returns.
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Each of the characters \ / : * ? &lt; &gt; | and the double quote becomes one space, so the
    ''' length is unchanged. For example, "Q1: Intro/Overview?" becomes "Q1  Intro Overview ".
    ''' </summary>
    Private Function FilterIllegalCharacters(ByVal str As String) As String
        Dim chars As Char() = "\/:*?<>|".ToCharArray
        For i As Integer = 0 To chars.Length - 1
            str = str.Replace(CStr(chars(i)), " ")
        Next
        Return str.Replace("""", " ")
    End Function


#Region "AddResource"

    ''' <summary>
    ''' Video add button. In CLK mode the file goes into the CLK selected in the tree. Otherwise it
    ''' goes into the library record whose ID is in txtSelectedRecordId.
    ''' </summary>
    Private Sub AddResourceButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles addResourceButton.Click
        If TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK Then
            AddResource(videoResourcesListView)
        Else
            AddResourceToLibraryObject(videoResourcesListView, addResourceLabel)
        End If
    End Sub

    ''' <summary>
    ''' Same routing as the video button, but for the audio list and its prompt label.
    ''' </summary>
    Private Sub AudioAddResourceButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles audioAddResourceButton.Click
        If TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK Then
            AddResource(audioResourcesListView)
        Else
            AddResourceToLibraryObject(audioResourcesListView, audioAddResourceLabel)
        End If
    End Sub

    ''' <summary>
    ''' Podcast, image and LO adds always take the library-record path, with no CLK branch.
    ''' </summary>
    Private Sub PodcastAddResourceButton_Click(sender As Object, e As EventArgs) Handles BtnPodcastResourceAdd.Click
        AddResourceToLibraryObject(podcastResourceListView, podcastAddResourceLabel)
    End Sub

    Private Sub ImageAddResourceButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles imageAddResourceButton.Click
        AddResourceToLibraryObject(imageResourcesListView, imageAddResourceLabel)
    End Sub

    Private Sub LOAddResourceButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles loAddResourceButton.Click
        AddResourceToLibraryObject(loResourcesListView, loAddResourceLabel)
    End Sub

    ''' <summary>
    ''' Menu-item counterpart of the video add button, with the same CLK check.
    ''' </summary>
    Private Sub AddResource(ByVal sender As Object, ByVal e As EventArgs) Handles AddResourceMenuItem.Click
        If TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK Then
            AddResource(videoResourcesListView)
        Else
            AddResourceToLibraryObject(videoResourcesListView, addResourceLabel)
        End If
    End Sub
    ''' <summary>
    ''' Same routing as the audio add button.
    ''' </summary>
    Private Sub AudioAddResource(ByVal sender As Object, ByVal e As EventArgs)
        If TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK Then
            AddResource(audioResourcesListView)
        Else
            AddResourceToLibraryObject(audioResourcesListView, audioAddResourceLabel)
        End If
    End Sub

    Private Sub ImageAddResource(ByVal sender As Object, ByVal e As EventArgs)
        AddResourceToLibraryObject(imageResourcesListView, imageAddResourceLabel)
    End Sub

    Private Sub LOAddResource(ByVal sender As Object, ByVal e As EventArgs)
        AddResourceToLibraryObject(loResourcesListView, loAddResourceLabel)
    End Sub

#Region "AddResourceToCLK"
    ''' <summary>
    ''' Attaches a chosen file and appends it to the given list view, covering both the CLK case and
    ''' the record case through AddVideoResource. isAudio only picks which prompt label to hide: any
    ''' list other than the audio one hides the video label.
    ''' </summary>
    Private Sub AddResource(ByVal targetListView As ListView)
        Dim resourceItem As ListViewItem
        Dim intImageIndex As Integer
        Dim strTitle As String = Nothing
        Dim resourceId As Object = Nothing
        Dim resourceExt As String = Nothing
        Dim isAudio = False

        Try
            ' The names are compared case-insensitively, and Compare returns 0 when they match.
            If String.Compare(targetListView.Name, audioResourcesListView.Name, True) = 0 Then
                isAudio = True
            End If
            Dim openresource As New OpenFileDialog
            openresource.Filter = "All Files (*.*)|*.*|Adobe PDF Files (*.pdf)|*.pdf|Excel Spreadsheets (*.xls)|*.xls|Excel Spreadsheets (*.xlsx)|*.xlsx|Image Files (all types)|*.gif; *.jpg; *.jpeg; *.bmp; *.png; *.tiff; *.tif|Powerpoint Presentations (*.ppt)|*.ppt|Powerpoint Presentations (*.pptx)|*.pptx|Text Files (*.txt)|*.txt|Word Documents (*.doc)|*.doc|Word Documents (*.docx)|*.docx"
            If openresource.ShowDialog() = Windows.Forms.DialogResult.OK Then
                Cursor = Cursors.WaitCursor

                Dim fiFileInfo As New FileInfo(openresource.FileName)

                ' 62,914,560 bytes is 60 × 1024 × 1024. The user can still go ahead by answering
                ' Yes.
                If fiFileInfo.Length > 62914560 Then ' Approx. 60MB filesize
                    Cursor = Cursors.Default
                    If MsgBox("The selected file is larger than 60MB in size. A file of this size may cause excessive congestion on the network. ElvaRia recommends converting this resource into a format which uses compression to reduce the file size." & vbCr & vbCr & "For more information about file formats please visit " & ElvaRia.Resources.HelpSupport & vbCr & vbCr & "Do you still wish to add this resource?", MsgBoxStyle.Information Or MsgBoxStyle.YesNo, Text) = MsgBoxResult.No Then

                        ' Exit Sub inside the Try still runs the Finally. The prompt label stays
                        ' visible because it is hidden only further down.
                        Exit Sub
                    End If
                End If

                If isAudio Then
                    audioAddResourceLabel.Visible = False
                Else
                    addResourceLabel.Visible = False
                End If

                If TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK Then
                    ' The CLK comes from the Tag of the selected tree node. The returned file item
                    ' becomes the list item's Tag, which is the form AudioSaveResource expects in
                    ' CLK mode.
                    Dim clkFile As ElvaRia.Components.CommonFolder.CLKFileItem = AddCLKResource(libraryTreeView.SelectedNode.Tag, openresource.FileName)
                    strTitle = clkFile.Title
                    resourceId = clkFile
                    ' The extension is taken from the item's Path resolved against the CLK's
                    ' folder, the same way AudioSaveResource builds its source path.
                    resourceExt = System.IO.Path.GetExtension(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(CType(libraryTreeView.SelectedNode.Tag, ElvaRia.Components.CommonFolder.CLK).BaseUrl), clkFile.Path))
                Else
                    ' AddVideoResource logs and returns Nothing on failure. That case is reported
                    ' through the -1520 message below.
                    Dim attachedFile = CType(AddVideoResource(openresource.FileName), ClkPackage.AttachedFile)
                    If attachedFile Is Nothing Then Throw New InvalidOperationException("The selected file could not be added to the library record.")
                    strTitle = attachedFile.Title
                    ' In this branch the Tag is the integer ID, which the save and remove code
                    ' reads back with CInt or Integer.TryParse.
                    resourceId = attachedFile.ID
                    resourceExt = attachedFile.Extension
                    Dim libraryDataSource = GetService(Of DirectLibraryDataSource)()
                    ' The new ID is passed to the data source's LoadResourceItem after the record
                    ' writer has stored it.
                    libraryDataSource.LoadResourceItem(CInt(resourceId))
                End If
                resourceItem = New ListViewItem
                resourceItem.Text = strTitle
                resourceItem.Tag = resourceId
                targetListView.Items.Add(resourceItem)

                ' The icon comes from GetResourceImageIndex for the extension found above.
                intImageIndex = GetResourceImageIndex(resourceExt)
                resourceItem.ImageIndex = intImageIndex
                currentItem = resourceItem
                ' LabelEdit must be True before BeginEdit, which throws otherwise. The item just
                ' added is last in the list, so Count - 1 indexes it.
                targetListView.LabelEdit = True
                targetListView.SelectedItems.Clear()
                targetListView.Items(targetListView.Items.Count - 1).Selected = True
                targetListView.Items(targetListView.Items.Count - 1).BeginEdit()

            End If
        Catch ex As Exception
            ' The same -1520 message is used by AddResourceToLibraryObject, so both add paths
            ' report failures alike.
            MsgBox(String.Format("An error has occurred whilst adding a resource to ElvaRia. Error: -1520{0}" & vbCrLf & "Error: {1}{2}" & vbCrLf & "Please restart ElvaRia Publisher and try again.{3}{4}" & vbCrLf & "For more information please visit {5}", vbCr, ex.Message, vbCr, vbCr, vbCr, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Critical, Text)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
#End Region

#Region "AddResourcetoLibrary"
    ''' <summary>
    ''' Returns one more than the highest existing order number, falling back to Count + 1 when that
    ''' is not positive. Numbers {1, 2, 5} give 6. An empty list gives 0 and then 1. Numbers {-3}
    ''' give -2 and then 2.
    ''' </summary>
    Private Function GetNextResourceOrderNumber(clkPkg As FenviNor.ClkPackage) As Integer
        Dim nextOrder As Integer = 0
        If clkPkg.Resources.Count > 0 Then
            nextOrder = clkPkg.Resources.Max(Function(r) r.Number) + 1
        End If
        If nextOrder <= 0 Then
            nextOrder = clkPkg.Resources.Count + 1
        End If
        Return nextOrder
    End Function
    ''' <summary>
    ''' Returns Nothing when the dialog is cancelled, when the file is an .exe, or when the user
    ''' declines a large file. The caller treats Nothing as a signal to stop. Using disposes the
    ''' dialog on every return.
    ''' </summary>
    Private Function GetResourceFileFromUser() As String
        Dim dlg = New OpenFileDialog()
        dlg.Filter = "All Files (*.*)|*.*|Adobe PDF Files (*.pdf)|*.pdf|Excel Spreadsheets (*.xls)|*.xls|Excel Spreadsheets (*.xlsx)|*.xlsx|Image Files (all types)|*.gif; *.jpg; *.jpeg; *.bmp; *.png; *.tiff; *.tif|Powerpoint Presentations (*.ppt)|*.ppt|Powerpoint Presentations (*.pptx)|*.pptx|Text Files (*.txt)|*.txt|Word Documents (*.doc)|*.doc|Word Documents (*.docx)|*.docx"
        Using dlg
            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                Dim selectedResourceFile As String = dlg.FileName
                Dim fiFileInfo As New FileInfo(selectedResourceFile)
                ' The case-insensitive compare also rejects ".EXE".
                If (String.Compare(fiFileInfo.Extension, ".exe", True) = 0) Then
                    MsgBox(String.Format("Adding executable file as resource to the library is not permitted in {0}.", Me.Text), MsgBoxStyle.Exclamation, Me.Text)
                    Return Nothing
                ElseIf fiFileInfo.Length > 60000000 Then
                    If MsgBox("The selected file is larger than 60MB in size. A file of this size may cause excessive congestion on the network. ElvaRia recommends converting this resource into a format which uses compression to reduce the file size." & vbCr & vbCr & "For more information about file formats please visit " & ElvaRia.Resources.HelpSupport & vbCr & vbCr & "Do you still wish to add this resource?", MsgBoxStyle.Information Or MsgBoxStyle.YesNo, Text) = MsgBoxResult.No Then
                        Return Nothing
                    End If
                End If
                Return selectedResourceFile
            End If
            Return Nothing
        End Using
    End Function
    ''' <summary>
    ''' Unlike AddResource, this adds a second column holding the type name from DetermineFileType.
    ''' The Tag is the integer resource ID.
    ''' </summary>
    Private Function AddResourceToListView(targetListView As ListView, resourceId As Integer, title As String, extension As String) As ListViewItem
        Dim imageIndex As Integer = GetResourceImageIndex(extension)
        Dim typeStr As String = DetermineFileType(extension)
        Dim resourceItem = New ListViewItem With {.Text = title, .Tag = resourceId, .ImageIndex = imageIndex}
        resourceItem.SubItems.Add(typeStr)
        targetListView.Items.Add(resourceItem)
        Return resourceItem
    End Function
    ''' <summary>
    ''' Adds a chosen file to the current library record. The steps are: pick the file, renumber if
    ''' needed, read the package for the next order number, write the row, copy the file, then show
    ''' and select the new item for renaming.
    ''' </summary>
    Private Sub AddResourceToLibrary(datasource As DirectLibraryDataSource, targetListView As ListView, targetPromptLabel As Label)
        Dim clkPkg As ClkPackage = Nothing
        Try
            Dim resourceFile = GetResourceFileFromUser()
            If String.IsNullOrEmpty(resourceFile) Then Return
            Dim calculator = GetService(Of CvCalculator)()
            Dim resourceFileInfo As New FileInfo(resourceFile)
            ' A non-numeric record ID throws here, before any row is written, and reaches the
            ' -1520 message in AddResourceToLibraryObject.
            Dim libraryRecId As Integer = CInt(txtSelectedRecordId.Text)
            ' Renumbering runs before the package is read, so GetNextResourceOrderNumber sees the
            ' sorted order numbers.
            If datasource.DoesNeedToSortResourceOrder(libraryRecId) Then
                datasource.SortResourceOrder(libraryRecId)
            End If
            clkPkg = New ClkPackage
            clkPkg.ReadLibraryRecord(libraryRecId, datasource)
            Dim nextOrder = GetNextResourceOrderNumber(clkPkg)
            Dim resourceTitle = System.IO.Path.GetFileNameWithoutExtension(resourceFileInfo.FullName)
            ' The lower-cased extension is used both for the stored row and for the stored file
            ' name, so Notes.PDF is recorded as .pdf.
            Dim resourceExt = resourceFileInfo.Extension.ToLower()
            Dim resourceSize As Long = resourceFileInfo.Length
            Dim permissionValue = clkPkg.PermissionValue
            ' The checksum is computed from the source file before it is copied.
            Dim resourceChecksum = calculator.MD5CalcFile(resourceFileInfo.FullName)
            ' The database row is written before the file copy. If the copy below fails, that
            ' row is removed again and the method returns with no list item added.
            Dim newResourceId As Integer = datasource.AddResource(libraryRecId, nextOrder, resourceTitle, resourceExt, resourceSize, permissionValue, resourceChecksum)
            nextOrder += 1
            Dim destFolder = System.IO.Path.Combine(DataPath, "Resources\")
            ' For a new ID of 57 and an extension of .pdf, the stored file is Resources\57.pdf.
            Dim destFilename As String = String.Format("{0}{1}", newResourceId, resourceExt)
            Dim destFullPath As String = System.IO.Path.Combine(destFolder, destFilename)
            Try
                File.Copy(resourceFileInfo.FullName, destFullPath, True)
                ' File.Copy keeps the source's attributes, so a read-only source would produce a
                ' read-only stored copy. Setting Normal clears that.
                File.SetAttributes(destFullPath, System.IO.FileAttributes.Normal)
            Catch ex As Exception
                MsgBox(String.Format("There was an error whilst copying the selected resource to ElvaRia Publisher. Error: -1521{0}" & vbCrLf & "{1}", vbCr, CvUiUtil.GetIOExcpetionDesription(resourceFileInfo.FullName, destFullPath, ex, "video")), MsgBoxStyle.Exclamation, Me.Text)
                datasource.RemoveResource(newResourceId)
                Return
            End Try
            ' The list item takes the new ID as its Tag, the value the remove code later looks up.
            Dim resourceItem = AddResourceToListView(targetListView, newResourceId, resourceTitle, resourceExt)
            targetPromptLabel.Visible = False
            currentItem = resourceItem
            targetListView.LabelEdit = True
            targetListView.SelectedItems.Clear()
            resourceItem.Selected = True
            resourceItem.BeginEdit()
        Finally
            ' The package is disposed on every exit after it was created, including the early
            ' return after a failed copy.
            If (clkPkg IsNot Nothing) Then clkPkg.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' filmId stays 0 when the text box is empty or not a number, and the writer receives that 0.
    ''' Errors are logged and Nothing is returned, so the caller must check the result.
    ''' </summary>
    Private Function AddVideoResource(resourceFilePath As String) As ClkPackage.Resource
        Dim resource As ClkPackage.Resource = Nothing
        Dim filmId = 0
        Try
            If Not String.IsNullOrEmpty(txtSelectedRecordId.Text) Then
                Integer.TryParse(txtSelectedRecordId.Text, filmId)
            End If

            Using writer = New LibraryDataRecordWriter
                resource = writer.AddResource(filmId, resourceFilePath)
            End Using
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{AD281C67-4644-493F-8336-413032215A29}")
        End Try
        Return resource
    End Function
    ''' <summary>
    ''' GetService runs before the Try, so a failure there is not caught by this method. Once the
    ''' wait cursor is set, the Finally resets it on every path.
    ''' </summary>
    Private Sub AddResourceToLibraryObject(ByVal listviewobj As ListView, ByVal listviewlabel As Label)

        Dim selectedview As ListView = listviewobj
        Dim selectedlabel As Label = listviewlabel
        Dim datasource = GetService(Of DirectLibraryDataSource)()
        Try
            Cursor = Cursors.WaitCursor
            AddResourceToLibrary(datasource, selectedview, selectedlabel)
        Catch ex As Exception
            MsgBox(String.Format("An error has occurred whilst adding a resource to ElvaRia. Error: -1520{0}" & vbCrLf & "Error: {1}{2}" & vbCrLf & "Please restart ElvaRia Publisher and try again.{3}{4}For more information please visit ", vbCr, ex.Message, vbCr, vbCr, vbCr) & ElvaRia.Resources.HelpSupport & "", MsgBoxStyle.Critical, Text)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub

#End Region


#End Region

#Region "RemoveResource"
    ''' <summary>
    ''' Video remove button. In CLK mode it removes from the CLK. Otherwise it calls the
    ''' parameterless RemoveResource.
    ''' </summary>
    Private Sub RemoveResourceButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles removeResourceButton.Click
        If TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK Then
            RemoveCLKResource(videoResourcesListView)
        Else
            Call RemoveResource()
        End If
    End Sub

    ''' <summary>
    ''' Same split as the video button, for the audio list.
    ''' </summary>
    Private Sub AudioRemoveResourceButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles audioRemoveResourceButton.Click
        If TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK Then
            RemoveCLKResource(audioResourcesListView)
        Else
            AudioRemoveResource()
        End If
    End Sub

    ''' <summary>
    ''' Image and LO removals have no CLK branch.
    ''' </summary>
    Private Sub ImageRemoveResourceButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles imageRemoveResourceButton.Click
        ImageRemoveResource()
    End Sub

    Private Sub LORemoveResourceButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles loRemoveResourceButton.Click
        LORemoveResource()
    End Sub

    ''' <summary>
    ''' Menu-item counterpart of the video remove button.
    ''' </summary>
    Private Sub RemoveResource(ByVal sender As Object, ByVal e As EventArgs) Handles DeleteResourceMenuItem.Click
        If TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK Then
            RemoveCLKResource(videoResourcesListView)
        Else
            RemoveResource()
        End If
    End Sub
    Private Sub AudioRemoveResource(ByVal sender As Object, ByVal e As EventArgs)
        If TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK Then
            RemoveCLKResource(audioResourcesListView)
        Else
            AudioRemoveResource()
        End If
    End Sub

    Private Sub ImageRemoveResource(ByVal sender As Object, ByVal e As EventArgs)
        ImageRemoveResource()
    End Sub

    Private Sub LORemoveResource(ByVal sender As Object, ByVal e As EventArgs)
        LORemoveResource()
    End Sub
#End Region

#Region "RemoveResourcefromLibrary"
    ''' <summary>
    ''' Deletes every selected resource of the current library record after one confirmation. For
    ''' each item, the stored file is deleted first and then the row and the list item are removed.
    ''' </summary>
    Private Sub RemoveResourceFromLibrary(datasource As DirectLibraryDataSource, targetListView As ListView, targetPromptLabel As Label)
        ' Make sure that at least one resource item is selected in the list view
        If targetListView.SelectedItems Is Nothing OrElse targetListView.SelectedItems.Count <= 0 Then
            MsgBox("Please select the resource which you wish to delete and then click the Delete button", MsgBoxStyle.Information, Text)
            Exit Sub
        End If
        ' The count picks the wording of the prompt, so three selected items give "delete these 3
        ' resources".
        Dim numOfRemovingItems = targetListView.SelectedItems.Count
        Dim intResult = DialogResult.None
        If numOfRemovingItems > 1 Then
            ' MsgBoxResult.Cancel and DialogResult.Cancel share the value 2, so after the cast the
            ' check below catches Cancel from either prompt. OK lets the removal continue.
            intResult = CType(MsgBox("Are you sure you want to delete these " & numOfRemovingItems & " resources?", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, Text), DialogResult)
        Else
            intResult = CType(MsgBox("Are you sure you want to delete this resource?", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, Text), DialogResult)
        End If
        If intResult = DialogResult.Cancel Then Return

        ' The record ID must be numeric, otherwise CInt throws before the package is created.
        Dim libraryRecId As Integer = CInt(txtSelectedRecordId.Text)
        Dim clkPkg As New ClkPackage
        Try
            ' The record is read so that each resource's file path can be found by ID.
            clkPkg.ReadLibraryRecord(libraryRecId, datasource)
            For Each selectedItem As ListViewItem In targetListView.SelectedItems
                Dim tagId As Integer = 0
                If selectedItem.Tag IsNot Nothing Then
                    ' tagId stays 0 when the Tag is missing or not a number.
                    Integer.TryParse(selectedItem.Tag.ToString(), tagId)
                End If
                'Delete file from OS
                Try
                    ' A failure to find or delete the file is only logged. The row and the list
                    ' item are still removed below.
                    Dim resource As ClkPackage.AttachedFile = clkPkg.Resources.FirstOrDefault(Function(r) r.ID = tagId)
                    If (resource IsNot Nothing) Then
                        DeleteFile(resource.Path)
                    End If
                Catch ex As Exception
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{49066759-DA1D-4F27-AE68-6F70908D7862}")
                End Try
                'Delete file record from library
                datasource.RemoveResource(tagId)
                selectedItem.Remove()
            Next
            ' The prompt label reappears once the list is empty.
            targetPromptLabel.Visible = targetListView.Items.Count = 0
        Finally
            ' The package is disposed even if reading it or removing a resource throws.
            If (clkPkg IsNot Nothing) Then clkPkg.Dispose()
        End Try


    End Sub
#End Region


End Class
