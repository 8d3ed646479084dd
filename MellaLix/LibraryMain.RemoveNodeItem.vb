' Deletes the library item behind the selected tree node, choosing the work by the node's
' ImageIndex: 1 or 8 is a category folder (not the root), while 0, 3, 4, 5 and 6 are single video,
' audio, image collection, learning object and podcast items. For a single item the user confirms
' once. Files under DataPath, found through the item's chapter, resource and cover-image rows, are
' deleted first, because those rows supply the paths. Its CV_Videos, CV_Resources and per-type
' child rows are deleted next, and then the node is removed. A folder's contents are offered one
' by one through DeleteForm and the matching Remove...ByID helpers, and the category row goes only
' once no CV_Videos row still names it.
#Region "Imports"

Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.IO
Imports System.ServiceModel

Imports ElvaRia.Base
Imports ElvaRia.Base.Extensions.Collection
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Components.Logic.Forms
Imports ElvaRia.Components.OS
Imports ElvaRia.CvControls
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.CvIO
Imports ElvaRia.CvIO.Directory
Imports ElvaRia.Data.Local
Imports ElvaRia.Library.Api.Client
Imports ElvaRia.Library.Components
Imports ElvaRia.Library.Components.Client
Imports ElvaRia.Library.DownloadService
Imports ElvaRia.Library.DownloadService.Client
Imports ElvaRia.Library.DownloadService.Ui.Classic
Imports ElvaRia.Library.DownloadService.Ui.Logic
Imports ElvaRia.License
Imports ElvaRia.License.Validator
Imports ElvaRia.Options
Imports ElvaRia.Player.Ui.Windows
Imports ElvaRia.Upload.Components.Progress
Imports ElvaRia.Upload.Components.Upload
Imports ElvaRia.Upload.Forms
Imports ElvaRia.Upload.Manager
Imports ElvaRia.Update
Imports FenviNor.Log

Imports ElvaRia.Components.MediaEditor

#End Region

''' <summary>
''' The main form that appears when the ElvaRia Publisher is opened.
''' It contains method members associated with the library tree view.
''' The library tree view contains an object tree of resources contained 
''' in the users library.
''' </summary>
Partial Public Class LibraryMain
  Inherits System.Windows.Forms.Form

  Implements ILibraryTreeView, IServiceProvider

#Region "Methods"

  ''' <summary>
  ''' Removes a node from the library treeview and the database
  ''' </summary>
  Private Sub RemoveNodeItem(ByVal datasource As DirectLibraryDataSource)
    ' Nothing is removed while packageImporterAsync is set. This early exit also skips the status
    ' label refresh at the end of the method.
    If Me.packageImporterAsync IsNot Nothing Then
      Exit Sub
    End If
    ' The selected node is the only target. Its Tag carries the database ID that every query below
    ' concatenates through CInt. The datasource argument is used only by the video branch.
    Dim createNode As TreeNode = libraryTreeView.SelectedNode
    If createNode Is Nothing Then
      Exit Sub
    End If

    ' The converted value is discarded and any conversion error is swallowed, so this block
    ' changes no state.
    Try
      Dim parent As Integer = CInt(createNode.Tag)

    Catch

    End Try

    ' Nodes(0) is compared by reference, so the root is excluded even if it uses image 1 or 8. The
    ' root then matches none of the later ImageIndex tests and ends in the final Else, which only
    ' reselects it.
    If (createNode.ImageIndex = 1 OrElse createNode.ImageIndex = 8) AndAlso createNode IsNot libraryTreeView.Nodes(0) Then
      ' User wants to delete a Category Folder
      If createNode.GetNodeCount(True) = 0 Then
        ' GetNodeCount(True) counts descendants at every depth, so this path runs only for a
        ' folder with nothing beneath it in the tree. The CV_Categories row is then deleted
        ' without querying CV_Videos. The connection is declared outside the Try so that the
        ' Finally can close it.
        Dim objConnection As OleDb.OleDbConnection = Nothing
        Try
          Dim sqlStr As String
          ' The ID is built inside the Try, so a Tag that cannot convert is reported through the
          ' message box rather than escaping the method.
          sqlStr = "DELETE FROM CV_Categories WHERE ID = " & CInt(createNode.Tag) & ";"

          Dim dbObject As New Database
          objConnection = dbObject.GetConnection

          'Create a new instance of the System.Data.OleDb.OleDbCommand object
          Dim objCommand As New OleDb.OleDbCommand(sqlStr, objConnection)

          'Open the connection to the database
          objConnection.Open()
          ' The delete runs before the node is touched. If it throws, control jumps to the Catch,
          ' and the node and its contentNodeList entry stay in place.
          objCommand.ExecuteNonQuery()

          'Close the connection to the database.
          objCommand.Dispose()
          ' Removing the node does not clear its Tag, so the next line can still build the key
          ' from it.
          createNode.Remove()
          ' Keys take the form Category_ followed by the Tag; a folder with Tag 12 is stored as
          ' "Category_12".
          contentNodeList.Remove(String.Format("Category_{0}", createNode.Tag))

        Catch ex As Exception
          ' The text joins Chr(13) with vbCrLf, so each break is CR, CR, LF. The fixed code -1070
          ' is shared with the message for the subject-folder delete further down.
          MsgBox("An error has occurred whilst removing the selected library folder from database. Error: -1070" & Chr(13) & vbCrLf & "Error: " & ex.Message & Chr(13) & vbCrLf & "Please restart ElvaRia Publisher and try again.", MsgBoxStyle.Critical, Me.Text)
        Finally
          ' The connection is closed on both success and failure, and the variable is reset so it
          ' cannot be closed twice here.
          If objConnection IsNot Nothing Then
            objConnection.Close()
            objConnection = Nothing
          End If
        End Try
      Else

        ' The five item queries differ only in ObjectTypeID: 1 video, 3 audio, 4 image collection,
        ' 5 learning object and 6 podcast, matching the Remove...ByID helper each pass calls.
        ' Ordering by VideoTitle makes the prompts appear alphabetically within each type.
        Dim strSQLVideos As String = "SELECT ID, VideoTitle FROM CV_Videos WHERE ObjectTypeID=1 AND CategoryID = " & CInt(createNode.Tag) & " ORDER BY VideoTitle;"
        Dim strSQLAudio As String = "SELECT ID, VideoTitle FROM CV_Videos WHERE ObjectTypeID=3 AND CategoryID = " & CInt(createNode.Tag) & " ORDER BY VideoTitle;"
        Dim strSQLImages As String = "SELECT ID, VideoTitle FROM CV_Videos WHERE ObjectTypeID=4 AND CategoryID = " & CInt(createNode.Tag) & " ORDER BY VideoTitle;"
        Dim strSQLLearningObject As String = "SELECT ID, VideoTitle FROM CV_Videos WHERE ObjectTypeID=5 AND  CategoryID = " & CInt(createNode.Tag) & " ORDER BY VideoTitle;"
        Dim strSQLPodcast As String = "SELECT ID, VideoTitle FROM CV_Videos WHERE ObjectTypeID=6 AND  CategoryID = " & CInt(createNode.Tag) & " ORDER BY VideoTitle;"

        ' Child categories are read from the database, not from the tree. These setup lines sit
        ' outside any Try, so a failure here propagates to the caller.
        Dim strSQL As String = "SELECT ID FROM CV_Categories WHERE ParentID = " & CInt(createNode.Tag) & ";"
        Dim dbObject As New Database
        Dim objConnection As OleDb.OleDbConnection = dbObject.GetConnection
        Dim objCommand As New OleDb.OleDbCommand(strSQL, objConnection)
        ' CommandTimeout is in seconds, so each of these queries may wait up to 30 seconds.
        objCommand.CommandTimeout = 30
        Dim objDataAdapter As New OleDb.OleDbDataAdapter
        objDataAdapter.SelectCommand = objCommand
        Dim objDataSet As New DataSet
        ' The connection is still closed at this point. Fill opens it for the query and closes it
        ' again, which is why no explicit Open appears before the item passes.
        objDataAdapter.Fill(objDataSet, "Categories")
        Dim objDataTable As DataTable = objDataSet.Tables("Categories")
        ' Any row means the folder has subfolders in the database. In that case nothing is
        ' deleted, and only the warning at the end of this block is shown.
        If objDataTable.Rows.Count = 0 Then ' No Sub Folders so delete videos.
          ' The flag is shared by all five type passes. After the user picks OK (delete all) on
          ' any prompt, the remaining items of that type and of every later type are deleted
          ' without further prompts. For example, choosing OK on the second of three videos
          ' deletes the third video and all audio, images, learning objects and podcasts silently.
          Dim boolDeleteAll As Boolean = False
          Try
            Dim objCommand2 As New OleDb.OleDbCommand(strSQLVideos, objConnection)
            objCommand2.CommandTimeout = 30
            Dim objDataAdapter2 As New OleDb.OleDbDataAdapter
            objDataAdapter2.SelectCommand = objCommand2
            Dim objDataSet2 As New DataSet
            objDataAdapter2.Fill(objDataSet2, "Videos")
            Dim objDataTable2 As DataTable = objDataSet2.Tables("Videos")
            Dim objDataRow2 As DataRow
            ' Each row carries the item's ID and title. The title is shown in the prompt and is
            ' also passed to the helper together with the shared connection and Database object.
            For Each objDataRow2 In objDataTable2.Rows
              Try
                If boolDeleteAll Then
                  RemoveVideoByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                Else
                  Dim objDelete As New DeleteForm
                  objDelete.Text = "Delete Video?"
                  objDelete.QuestionLabel.Text = "Are you sure you want to delete the following video?"
                  objDelete.ChapterLabel.Text = CStr(objDataRow2("VideoTitle"))
                  ' Yes deletes this item only. OK deletes it and switches on delete-all. No skips
                  ' it. Cancel leaves only this type's loop, so the next type's pass still begins
                  ' with its own prompts unless delete-all is already on.
                  Dim intResult As DialogResult = objDelete.ShowDialog()
                  Select Case intResult
                    Case DialogResult.Yes
                      RemoveVideoByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                    Case DialogResult.OK
                      RemoveVideoByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                      boolDeleteAll = True
                    Case DialogResult.No
                      ' Do Nothing
                    Case DialogResult.Cancel
                      Exit For
                  End Select
                End If
              Catch ex As Exception
                ' A failure on one item is written to the debug output only, and the loop moves on
                ' to the next row.
                Debug.WriteLine(ex.Message)
              End Try
            Next ' VideoID
            objDataSet2.Dispose()
            objDataAdapter2.Dispose()
            ' objCommand2 was built on the shared objConnection, so this closes that connection.
            ' The next pass's Fill then opens it again.
            objCommand2.Connection.Close()
            objCommand2.Dispose()
          Catch ex As Exception
            ' A failure in the query or the cleanup abandons the rest of the video pass, but the
            ' audio pass below still runs.
            Debug.WriteLine(ex.Message)
          End Try

          ' The audio pass mirrors the video pass with ObjectTypeID 3 and RemoveAudioByID. It
          ' keeps the delete-all choice made during earlier prompts.
          Try
            Dim objCommand2 As New OleDb.OleDbCommand(strSQLAudio, objConnection)
            objCommand2.CommandTimeout = 30
            Dim objDataAdapter2 As New OleDb.OleDbDataAdapter
            objDataAdapter2.SelectCommand = objCommand2
            Dim objDataSet2 As New DataSet
            objDataAdapter2.Fill(objDataSet2, "Audio")
            Dim objDataTable2 As DataTable = objDataSet2.Tables("Audio")
            Dim objDataRow2 As DataRow
            For Each objDataRow2 In objDataTable2.Rows
              Try
                If boolDeleteAll Then
                  RemoveAudioByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                Else
                  Dim objDelete As New DeleteForm
                  objDelete.Text = "Delete Audio?"
                  objDelete.QuestionLabel.Text = "Are you sure you want to delete the following audio object?"
                  objDelete.ChapterLabel.Text = CStr(objDataRow2("VideoTitle"))
                  ' The dialog results mean the same as in the video pass. Cancel stops only the
                  ' audio loop.
                  Dim intResult As DialogResult = objDelete.ShowDialog()
                  Select Case intResult
                    Case DialogResult.Yes
                      RemoveAudioByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                    Case DialogResult.OK
                      RemoveAudioByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                      boolDeleteAll = True
                    Case DialogResult.No
                      ' Do Nothing
                    Case DialogResult.Cancel
                      Exit For
                  End Select
                End If
              Catch ex As Exception
                ' A per-item failure is logged to debug output, and the remaining audio rows are
                ' still processed.
                Debug.WriteLine(ex.Message)
              End Try
            Next ' VideoID
            objDataSet2.Dispose()
            objDataAdapter2.Dispose()
            objCommand2.Connection.Close()
            objCommand2.Dispose()
          Catch ex As Exception
            Debug.WriteLine(ex.Message)
          End Try

          ' Image collections use ObjectTypeID 4 and RemoveImageCollectionByID, with the same
          ' prompt and delete-all handling as the earlier passes.
          Try
            Dim objCommand2 As New OleDb.OleDbCommand(strSQLImages, objConnection)
            objCommand2.CommandTimeout = 30
            Dim objDataAdapter2 As New OleDb.OleDbDataAdapter
            objDataAdapter2.SelectCommand = objCommand2
            Dim objDataSet2 As New DataSet
            objDataAdapter2.Fill(objDataSet2, "Images")
            Dim objDataTable2 As DataTable = objDataSet2.Tables("Images")
            Dim objDataRow2 As DataRow
            For Each objDataRow2 In objDataTable2.Rows
              Try
                If boolDeleteAll Then
                  RemoveImageCollectionByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                Else
                  Dim objDelete As New DeleteForm
                  objDelete.Text = "Delete Image Collection?"
                  objDelete.QuestionLabel.Text = "Are you sure you want to delete the following image collection?"
                  objDelete.ChapterLabel.Text = CStr(objDataRow2("VideoTitle"))
                  ' Yes, OK, No and Cancel behave as in the video pass. OK makes the later
                  ' learning object and podcast passes run without prompts.
                  Dim intResult As DialogResult = objDelete.ShowDialog()
                  Select Case intResult
                    Case DialogResult.Yes
                      RemoveImageCollectionByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                    Case DialogResult.OK
                      RemoveImageCollectionByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                      boolDeleteAll = True
                    Case DialogResult.No
                      ' Do Nothing
                    Case DialogResult.Cancel
                      Exit For
                  End Select
                End If
              Catch ex As Exception
                Debug.WriteLine(ex.Message)
              End Try
            Next ' VideoID
            objDataSet2.Dispose()
            objDataAdapter2.Dispose()
            objCommand2.Connection.Close()
            objCommand2.Dispose()
          Catch ex As Exception
            Debug.WriteLine(ex.Message)
          End Try

          ' Learning objects use ObjectTypeID 5 and RemoveLearningObjectByID, with the same flow
          ' as the earlier passes.
          Try
            Dim objCommand2 As New OleDb.OleDbCommand(strSQLLearningObject, objConnection)
            objCommand2.CommandTimeout = 30
            Dim objDataAdapter2 As New OleDb.OleDbDataAdapter
            objDataAdapter2.SelectCommand = objCommand2
            Dim objDataSet2 As New DataSet
            objDataAdapter2.Fill(objDataSet2, "LearningObjects")
            Dim objDataTable2 As DataTable = objDataSet2.Tables("LearningObjects")
            Dim objDataRow2 As DataRow
            For Each objDataRow2 In objDataTable2.Rows
              Try
                If boolDeleteAll Then
                  RemoveLearningObjectByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                Else
                  Dim objDelete As New DeleteForm
                  objDelete.Text = "Delete Learning Object?"
                  objDelete.QuestionLabel.Text = "Are you sure you want to delete the following learning object?"
                  objDelete.ChapterLabel.Text = CStr(objDataRow2("VideoTitle"))
                  ' Cancel here exits only the learning object loop, so podcast prompts still
                  ' follow.
                  Dim intResult As DialogResult = objDelete.ShowDialog()
                  Select Case intResult
                    Case DialogResult.Yes
                      RemoveLearningObjectByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                    Case DialogResult.OK
                      RemoveLearningObjectByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                      boolDeleteAll = True
                    Case DialogResult.No
                      ' Do Nothing
                    Case DialogResult.Cancel
                      Exit For
                  End Select
                End If
              Catch ex As Exception
                Debug.WriteLine(ex.Message)
              End Try
            Next ' VideoID
            objDataSet2.Dispose()
            objDataAdapter2.Dispose()
            objCommand2.Connection.Close()
            objCommand2.Dispose()
          Catch ex As Exception
            Debug.WriteLine(ex.Message)
          End Try

          ' Podcasts use ObjectTypeID 6 and RemovePodcastByID, and this is the last type pass
          ' before the remaining-item check.
          Try
            Dim objCommand2 As New OleDb.OleDbCommand(strSQLPodcast, objConnection)
            objCommand2.CommandTimeout = 30
            Dim objDataAdapter2 As New OleDb.OleDbDataAdapter
            objDataAdapter2.SelectCommand = objCommand2
            Dim objDataSet2 As New DataSet
            ' The table name matches the learning object pass, but objDataSet2 is a fresh DataSet
            ' here, so the two passes do not share the name.
            objDataAdapter2.Fill(objDataSet2, "LearningObjects")
            Dim objDataTable2 As DataTable = objDataSet2.Tables("LearningObjects")
            Dim objDataRow2 As DataRow
            For Each objDataRow2 In objDataTable2.Rows
              Try
                If boolDeleteAll Then
                  RemovePodcastByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                Else
                  Dim objDelete As New DeleteForm
                  objDelete.Text = "Delete Podcast?"
                  objDelete.QuestionLabel.Text = "Are you sure you want to delete the following Podcast?"
                  objDelete.ChapterLabel.Text = CStr(objDataRow2("VideoTitle"))
                  ' The dialog results behave as in the earlier passes. After this loop, only the
                  ' remaining-item check decides whether the folder itself goes.
                  Dim intResult As DialogResult = objDelete.ShowDialog()
                  Select Case intResult
                    Case DialogResult.Yes
                      RemovePodcastByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                    Case DialogResult.OK
                      RemovePodcastByID(CInt(objDataRow2("ID")), CStr(objDataRow2("VideoTitle")), objConnection, dbObject)
                      boolDeleteAll = True
                    Case DialogResult.No
                      ' Do Nothing
                    Case DialogResult.Cancel
                      Exit For
                  End Select
                End If
              Catch ex As Exception
                Debug.WriteLine(ex.Message)
              End Try
            Next ' VideoID
            objDataSet2.Dispose()
            objDataAdapter2.Dispose()
            objCommand2.Connection.Close()
            objCommand2.Dispose()
          Catch ex As Exception
            Debug.WriteLine(ex.Message)
          End Try

          ' This query counts every CV_Videos row still in the category, whatever its type. It
          ' therefore also catches items that the user skipped with No or left behind with Cancel.
          Dim strSQLDelete As String = "SELECT ID FROM CV_Videos WHERE CategoryID=" & CInt(createNode.Tag) & ";"
          Dim strSQLDeleteSSub As String = "SELECT ID FROM CV_Videos WHERE ObjectTypeID=" & "3" & " AND CategoryID=" & CInt(createNode.Tag) & ";"
          Dim strSQLDeleteSubCat As String = "SELECT ID FROM CV_Videos WHERE ObjectTypeID=" & "4" & " AND CategoryID=" & CInt(createNode.Tag) & ";"
          Dim strSQLDeleteSubJcat As String = "SELECT ID FROM CV_Videos WHERE ObjectTypeID=" & "5" & " AND CategoryID=" & CInt(createNode.Tag) & ";"
          ' The flag starts False, so a failing count query keeps the category rather than
          ' deleting it.
          Dim boolDelete As Boolean = False
          Try
            Dim objCommand2 As New OleDb.OleDbCommand(strSQLDelete, objConnection)
            objCommand2.CommandTimeout = 30
            Dim objDataAdapter2 As New OleDb.OleDbDataAdapter
            objDataAdapter2.SelectCommand = objCommand2
            Dim objDataSet2 As New DataSet
            ' Fill opens and closes the shared connection again for this count.
            objDataAdapter2.Fill(objDataSet2, "Videos")
            Dim objDataTable2 As DataTable = objDataSet2.Tables("Videos")
            objDataTable2.Dispose()

            objDataSet2.Dispose()
            objDataAdapter2.Dispose()
            objCommand2.Connection.Close()
            objCommand2.Dispose()
            ' Zero remaining rows means the passes above deleted everything. For example,
            ' declining one of four videos leaves 1 row, the flag stays False and the folder is
            ' kept.
            If objDataTable2.Rows.Count = 0 Then
              boolDelete = True
            End If
          Catch ex As Exception
            Debug.WriteLine(ex.Message)
          End Try
          ' The category row is deleted only when the folder holds no items.
          If boolDelete Then
            Try
              Dim strDeleteSQL As String
              strDeleteSQL = "DELETE FROM CV_Categories WHERE ID = " & CInt(createNode.Tag) & ";"
              Dim objDeleteCommand As New OleDb.OleDbCommand(strDeleteSQL, objConnection)
              ' ExecuteNonQuery, unlike Fill, needs an open connection, so the shared connection
              ' is opened explicitly and closed again afterwards.
              objDeleteCommand.Connection.Open()
              objDeleteCommand.ExecuteNonQuery()
              objDeleteCommand.Connection.Close()
              objDeleteCommand.Dispose()
              ' As in the empty-folder path, the node and its Category_ key are removed only after
              ' the delete has succeeded.
              createNode.Remove()
              contentNodeList.Remove(String.Format("Category_{0}", createNode.Tag))
            Catch Exception As System.Exception
              ' The error is reported, and the node stays in the tree.
              MsgBox("An error has occurred whilst deleting the selected subject folder from the database. Error: -1070" & Chr(13) & vbCrLf & "Error: " & Exception.Message & Chr(13) & vbCrLf & "Please restart ElvaRia Publisher and try again.", MsgBoxStyle.Critical, Me.Text)
            End Try
          Else
            ' When items remain, the category row and node are kept, and RefreshTreeViewInThread
            ' is called instead.
            RefreshTreeViewInThread()
          End If

          ' The outer query objects and the shared connection are released only on this path.
          ' Closing the same connection more than once is harmless for an OleDbConnection.
          objDataTable.Dispose()
          objDataSet.Dispose()
          objDataAdapter.Dispose()
          objCommand.Connection.Close()
          objCommand.Dispose()
          objConnection.Close()
          objConnection.Dispose()
          objConnection = Nothing
        Else
          ' The folder has child categories in the database, so its items are not offered for
          ' deletion.
          MsgBox("A folder must be empty before it can be deleted from ElvaRia Publisher.", MsgBoxStyle.Exclamation, Me.Text)
        End If
      End If
    ElseIf createNode.ImageIndex = 0 Then
      ' We have a video folder.
      If MsgBox("Are you sure you want to delete the following video?" & vbCrLf & vbCrLf & createNode.Text, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Delete Video?") = MsgBoxResult.Yes Then
        ' The connection is declared outside the Try so that the Finally can close it even when a
        ' query fails.
        Dim objConnection As OleDb.OleDbConnection = Nothing

        Try
          'Delete the video file from the user directory then delete the video record from the database.
          Dim strSQL, strSQLResources, strSQLCoverImage As String
          ' The three queries find the files that belong to this video: chapter media and
          ' subtitles, attached resources, and the cover image. They must run before the record
          ' deletes below, because the paths come from these rows.
          strSQL = "SELECT ID, FileExtension FROM CV_VideoChapters WHERE VideoID = " & CInt(createNode.Tag) & ";"
          strSQLResources = "SELECT ID, Filename FROM CV_Resources WHERE VideoID = " & CInt(createNode.Tag) & ";"
          strSQLCoverImage = "SELECT CoverImageFile FROM CV_Videos WHERE ID = " & CInt(createNode.Tag) & ";"
          Dim dbObject As New Database
          objConnection = dbObject.GetConnection
          ' The connection is opened once here. Because Fill leaves an already open connection
          ' open, all three queries in this block share the one open connection.
          objConnection.Open()
          Dim objCommand As New OleDb.OleDbCommand(strSQL, objConnection)
          objCommand.CommandTimeout = 30
          Dim objDataAdapter As New OleDb.OleDbDataAdapter()
          objDataAdapter.SelectCommand = objCommand
          Dim objDataSet As New DataSet
          objDataAdapter.Fill(objDataSet, "Chapters")
          Dim objDataTable As DataTable = objDataSet.Tables("Chapters")
          Dim objDataRow As DataRow
          For Each objDataRow In objDataTable.Rows
            Try
              ' The path is plain concatenation, so DataPath must already end with a separator.
              ' For example, chapter ID 42 with FileExtension ".mp4" gives DataPath &
              ' "Files\42.mp4". Missing files are skipped without error.
              If File.Exists(DataPath & "Files\" & objDataRow("ID") & objDataRow("FileExtension")) Then
                ' The attributes are reset to Normal first, because File.Delete refuses read-only
                ' files.
                File.SetAttributes(DataPath & "Files\" & objDataRow("ID") & objDataRow("FileExtension"), FileAttributes.Normal)
                File.Delete(DataPath & "Files\" & objDataRow("ID") & objDataRow("FileExtension"))
              End If
              Dim subtitles As String = ""
              ' Subtitles are keyed by chapter ID alone; chapter 42 maps to Subtitles\42.srt.
              subtitles = DataPath & "Subtitles\" & objDataRow("ID") & ".srt"
              If File.Exists(subtitles) Then
                File.SetAttributes(subtitles, FileAttributes.Normal)
                File.Delete(subtitles)
              End If
            Catch ex As Exception
              ' A file that cannot be deleted is reported, and the loop continues with the next
              ' chapter.
              MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            End Try
          Next ' Chapter
          objDataSet.Dispose()
          objDataAdapter.Dispose()
          objCommand.Dispose()

          Dim objCommand2 As New OleDb.OleDbCommand(strSQLResources, objConnection)
          objCommand2.CommandTimeout = 30
          Dim objDataAdapter2 As New OleDb.OleDbDataAdapter()
          objDataAdapter2.SelectCommand = objCommand2
          Dim objDataSet2 As New DataSet
          objDataAdapter2.Fill(objDataSet2, "Resources")
          Dim objDataTable2 As DataTable = objDataSet2.Tables("Resources")
          Dim objDataRow2 As DataRow
          For Each objDataRow2 In objDataTable2.Rows
            Try
              ' The ID and Filename are joined with no separator, so resource 7 named "notes.pdf"
              ' is looked up as Resources\7notes.pdf.
              If File.Exists(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename")) Then
                File.SetAttributes(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename"), FileAttributes.Normal)
                File.Delete(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename"))
              End If
            Catch ex As Exception
              ' Resource files fail independently: one message box appears per file, and the loop
              ' continues.
              MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            End Try
          Next
          objDataSet2.Dispose()
          objDataAdapter2.Dispose()
          objCommand2.Dispose()


          ' The cover image name is held on the item's own CV_Videos row, so at most one row is
          ' expected.
          Dim objCommand3 As New OleDb.OleDbCommand(strSQLCoverImage, objConnection)
          objCommand3.CommandTimeout = 30
          Dim objDataAdapter3 As New OleDb.OleDbDataAdapter()
          objDataAdapter3.SelectCommand = objCommand3
          Dim objDataSet3 As New DataSet
          objDataAdapter3.Fill(objDataSet3, "Images")
          Dim objDataTable3 As DataTable = objDataSet3.Tables("Images")
          Dim objDataRow3 As DataRow
          For Each objDataRow3 In objDataTable3.Rows
            Try

              ' The DBNull test comes before ToString, and names that are blank after trimming
              ' spaces are skipped, so only a real file name is joined to CoverImages\.
              If Not objDataRow3("CoverImageFile") Is DBNull.Value Then
                If Not objDataRow3("CoverImageFile").ToString.Trim(" "c) = "" Then
                  If File.Exists(DataPath & "CoverImages\" & objDataRow3("CoverImageFile")) Then
                    File.SetAttributes(DataPath & "CoverImages\" & objDataRow3("CoverImageFile"), FileAttributes.Normal)
                    File.Delete(DataPath & "CoverImages\" & objDataRow3("CoverImageFile"))
                  End If
                End If
              End If
            Catch ex As Exception
              MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            End Try

          Next
          objDataSet3.Dispose()
          objDataAdapter3.Dispose()
          objCommand3.Dispose()
        Catch ex As Exception
          ' File pass failures that escape the per-file handlers are logged and shown. The record
          ' deletes below still run.
          FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{C41A7402-4B3C-4AAF-9ACC-3AFF3F0FEF4A}")
          MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        Finally
          ' The Finally closes the file-pass connection on both success and failure, and the
          ' record deletes then use a fresh one.
          If objConnection IsNot Nothing Then
            objConnection.Close()
            objConnection = Nothing
          End If
        End Try

        ' The CV_Videos row is deleted first, then its resources and then its chapters, all on one
        ' connection. If a statement throws, the later statements are not run and the node stays
        ' in the tree.
        Try
          Dim strDeleteSQL, strDeleteSQLResources, strDeleteSQLChapters As String
          strDeleteSQL = "DELETE FROM CV_Videos WHERE ID = " & CInt(createNode.Tag) & ";"
          strDeleteSQLResources = "DELETE FROM CV_Resources WHERE VideoID = " & CInt(createNode.Tag) & ";"
          strDeleteSQLChapters = "DELETE FROM CV_VideoChapters WHERE VideoID = " & CInt(createNode.Tag) & ";"
          Dim dbObject As New Database
          ' A new Database object and connection are used because the earlier connection was
          ' closed and cleared in the Finally above.
          objConnection = dbObject.GetConnection
          Dim objCommand As New OleDb.OleDbCommand(strDeleteSQL, objConnection)
          objConnection.Open()
          objCommand.ExecuteNonQuery()
          objCommand.Dispose()

          Dim objCommand2 As New OleDb.OleDbCommand(strDeleteSQLResources, objConnection)
          ' No Open is needed here, because the connection opened for the first delete stays open
          ' until the Finally.
          objCommand2.ExecuteNonQuery()
          objCommand2.Dispose()

          Dim objCommand3 As New OleDb.OleDbCommand(strDeleteSQLChapters, objConnection)
          objCommand3.ExecuteNonQuery()
          objCommand3.Dispose()

          ' The node is removed only after all three deletes have succeeded.
          createNode.Remove()

        Catch ex As Exception
          MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        Finally
          If objConnection IsNot Nothing Then
            objConnection.Close()
            objConnection = Nothing
          End If
        End Try

        Try
          ' TidyTags runs only in this video branch, whether or not the record deletes succeeded,
          ' and any error it raises is ignored.
          datasource.TidyTags()
        Catch
        End Try
      End If
    ElseIf createNode.ImageIndex = 3 Then
      ' We have an Audio Folder
      If MsgBox("Are you sure you want to delete the following audio object?" & vbCrLf & vbCrLf & createNode.Text, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Delete Audio?") = MsgBoxResult.Yes Then
        ' Audio items keep their chapter rows in CV_AudioChapters, keyed by AudioID, with files
        ' under Audio\. Their resource and cover-image rows are still found in CV_Resources and
        ' CV_Videos by the same ID as a video's.
        Try
          'Delete the video file from the user directory then delete the video record from the database.
          Dim strSQL, strSQLResources, strSQLCoverImage As String
          strSQL = "SELECT ID, FileExtension FROM CV_AudioChapters WHERE AudioID = " & CInt(createNode.Tag) & ";"
          strSQLResources = "SELECT ID, Filename FROM CV_Resources WHERE VideoID = " & CInt(createNode.Tag) & ";"
          strSQLCoverImage = "SELECT CoverImageFile FROM CV_Videos WHERE ID = " & CInt(createNode.Tag) & ";"
          Dim dbObject As New Database
          ' The connection is not opened here, so each Fill in this block opens and closes it
          ' around its own query.
          Dim objConnection As OleDb.OleDbConnection = dbObject.GetConnection
          Dim objCommand As New OleDb.OleDbCommand(strSQL, objConnection)
          objCommand.CommandTimeout = 30
          Dim objDataAdapter As New OleDb.OleDbDataAdapter()
          objDataAdapter.SelectCommand = objCommand
          Dim objDataSet As New DataSet
          objDataAdapter.Fill(objDataSet, "Chapters")
          Dim objDataTable As DataTable = objDataSet.Tables("Chapters")
          Dim objDataRow As DataRow
          For Each objDataRow In objDataTable.Rows
            Try
              ' A chapter with ID 9 and FileExtension ".mp3" maps to DataPath & "Audio\9.mp3".
              ' Unlike the video branch, no subtitle file is looked for.
              If File.Exists(DataPath & "Audio\" & objDataRow("ID") & objDataRow("FileExtension")) Then
                File.SetAttributes(DataPath & "Audio\" & objDataRow("ID") & objDataRow("FileExtension"), FileAttributes.Normal)
                File.Delete(DataPath & "Audio\" & objDataRow("ID") & objDataRow("FileExtension"))
              End If
            Catch ex As Exception
              MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            End Try
          Next ' Chapter
          objDataSet.Dispose()
          objDataAdapter.Dispose()
          objCommand.Connection.Close()
          objCommand.Dispose()

          Dim objCommand2 As New OleDb.OleDbCommand(strSQLResources, objConnection)
          objCommand2.CommandTimeout = 30
          Dim objDataAdapter2 As New OleDb.OleDbDataAdapter()
          objDataAdapter2.SelectCommand = objCommand2
          Dim objDataSet2 As New DataSet
          objDataAdapter2.Fill(objDataSet2, "Resources")
          Dim objDataTable2 As DataTable = objDataSet2.Tables("Resources")
          Dim objDataRow2 As DataRow
          For Each objDataRow2 In objDataTable2.Rows
            Try
              ' Resource files use the same ID-plus-Filename naming as in the video branch.
              If File.Exists(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename")) Then
                File.SetAttributes(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename"), FileAttributes.Normal)
                File.Delete(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename"))
              End If
            Catch ex As Exception
              MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            End Try
          Next
          objDataSet2.Dispose()
          objDataAdapter2.Dispose()
          objCommand2.Connection.Close()
          objCommand2.Dispose()


          Dim objCommand3 As New OleDb.OleDbCommand(strSQLCoverImage, objConnection)
          objCommand3.CommandTimeout = 30
          Dim objDataAdapter3 As New OleDb.OleDbDataAdapter()
          objDataAdapter3.SelectCommand = objCommand3
          Dim objDataSet3 As New DataSet
          objDataAdapter3.Fill(objDataSet3, "Images")
          Dim objDataTable3 As DataTable = objDataSet3.Tables("Images")
          Dim objDataRow3 As DataRow
          For Each objDataRow3 In objDataTable3.Rows
            Try

              If Not objDataRow3("CoverImageFile") Is DBNull.Value Then
                ' Trim is called late-bound on the Object value here, not through ToString as in
                ' the video branch. A value that does not support it raises, and the per-row
                ' handler reports it.
                If objDataRow3("CoverImageFile").trim(" ") <> "" Then
                  If File.Exists(DataPath & "CoverImages\" & objDataRow3("CoverImageFile")) Then
                    File.SetAttributes(DataPath & "CoverImages\" & objDataRow3("CoverImageFile"), FileAttributes.Normal)
                    File.Delete(DataPath & "CoverImages\" & objDataRow3("CoverImageFile"))
                  End If
                End If
              End If
            Catch ex As Exception
              MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            End Try

          Next
          objDataSet3.Dispose()
          objDataAdapter3.Dispose()
          objCommand3.Connection.Close()
          objCommand3.Dispose()
          ' The connection is closed and cleared only when the whole file pass succeeds. The
          ' record deletes below do not reuse it.
          objConnection.Close()
          objConnection.Dispose()
          objConnection = Nothing
        Catch ex As Exception
          ' A failing query ends the file pass, but the record deletes below still run, whatever
          ' files were left on disk.
          MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

        ' The connection is held in a variable outside the Try so that the Finally can close it.
        ' The objConnection inside the Try is local to that block.
        Dim objDeleteConnection As OleDb.OleDbConnection = Nothing
        Try
          Dim strDeleteSQL, strDeleteSQLResources, strDeleteSQLChapters As String
          strDeleteSQL = "DELETE FROM CV_Videos WHERE ID = " & CInt(createNode.Tag) & ";"
          strDeleteSQLResources = "DELETE FROM CV_Resources WHERE VideoID = " & CInt(createNode.Tag) & ";"
          strDeleteSQLChapters = "DELETE FROM CV_AudioChapters WHERE AudioID = " & CInt(createNode.Tag) & ";"
          Dim dbObject As New Database
          Dim objConnection As OleDb.OleDbConnection = dbObject.GetConnection
          objDeleteConnection = objConnection
          Dim objCommand As New OleDb.OleDbCommand(strDeleteSQL, objConnection)

          ' Each delete opens the connection, runs, and closes it again. If the first statement
          ' throws, the resource and chapter rows are left in place and the node stays.
          objCommand.Connection.Open()
          objCommand.ExecuteNonQuery()
          objCommand.Connection.Close()
          objCommand.Dispose()

          Dim objCommand2 As New OleDb.OleDbCommand(strDeleteSQLResources, objConnection)
          objCommand2.Connection.Open()
          objCommand2.ExecuteNonQuery()
          objCommand2.Connection.Close()
          objCommand2.Dispose()

          Dim objCommand3 As New OleDb.OleDbCommand(strDeleteSQLChapters, objConnection)
          objCommand3.Connection.Open()
          objCommand3.ExecuteNonQuery()
          objCommand3.Connection.Close()
          objCommand3.Dispose()

          ' The node is removed only after the CV_Videos, CV_Resources and CV_AudioChapters
          ' deletes have all succeeded.
          createNode.Remove()
        Catch ex As Exception
          MsgBox("ElvaRia Publisher could not delete audio object from database, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        Finally
          If objDeleteConnection IsNot Nothing Then
            objDeleteConnection.Close()
          End If
        End Try
      End If
    ElseIf createNode.ImageIndex = 4 Then
      ' We have an Image Folder
      If MsgBox("Are you sure you want to delete the following image collection?" & vbCrLf & vbCrLf & createNode.Text, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Delete Image Collection?") = MsgBoxResult.Yes Then
        ' Image collections keep their file rows in CV_ImageFiles, keyed by ImageID, with files
        ' under Images\. This branch has no cover-image pass.
        Try
          'Delete the video file from the user directory then delete the video record from the database.
          Dim strSQL, strSQLResources As String
          strSQL = "SELECT ID, FileExtension FROM CV_ImageFiles WHERE ImageID = " & CInt(createNode.Tag) & ";"
          strSQLResources = "SELECT ID, Filename FROM CV_Resources WHERE VideoID = " & CInt(createNode.Tag) & ";"
          Dim dbObject As New Database
          Dim objConnection As OleDb.OleDbConnection = dbObject.GetConnection
          Dim objCommand As New OleDb.OleDbCommand(strSQL, objConnection)
          objCommand.CommandTimeout = 30
          Dim objDataAdapter As New OleDb.OleDbDataAdapter()
          objDataAdapter.SelectCommand = objCommand
          Dim objDataSet As New DataSet
          objDataAdapter.Fill(objDataSet, "Chapters")
          Dim objDataTable As DataTable = objDataSet.Tables("Chapters")
          Dim objDataRow As DataRow
          For Each objDataRow In objDataTable.Rows
            Try
              ' An image file with ID 3 and FileExtension ".png" maps to DataPath &
              ' "Images\3.png". Files that are already missing are skipped.
              If File.Exists(DataPath & "Images\" & objDataRow("ID") & objDataRow("FileExtension")) Then
                File.SetAttributes(DataPath & "Images\" & objDataRow("ID") & objDataRow("FileExtension"), FileAttributes.Normal)
                File.Delete(DataPath & "Images\" & objDataRow("ID") & objDataRow("FileExtension"))
              End If
            Catch ex As Exception
              MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            End Try
          Next ' Chapter
          objDataSet.Dispose()
          objDataAdapter.Dispose()
          objCommand.Connection.Close()
          objCommand.Dispose()

          Dim objCommand2 As New OleDb.OleDbCommand(strSQLResources, objConnection)
          objCommand2.CommandTimeout = 30
          Dim objDataAdapter2 As New OleDb.OleDbDataAdapter()
          objDataAdapter2.SelectCommand = objCommand2
          Dim objDataSet2 As New DataSet
          objDataAdapter2.Fill(objDataSet2, "Resources")
          Dim objDataTable2 As DataTable = objDataSet2.Tables("Resources")
          Dim objDataRow2 As DataRow
          For Each objDataRow2 In objDataTable2.Rows
            Try
              ' Resource files are named ID followed by Filename under Resources\, as in the other
              ' branches.
              If File.Exists(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename")) Then
                File.SetAttributes(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename"), FileAttributes.Normal)
                File.Delete(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename"))
              End If
            Catch ex As Exception
              MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            End Try
          Next
          objDataSet2.Dispose()
          objDataAdapter2.Dispose()
          objCommand2.Connection.Close()
          objCommand2.Dispose()
          objConnection.Close()
          objConnection.Dispose()
          objConnection = Nothing
        Catch ex As Exception
          ' If the file pass fails, the error is shown, and the database rows are still deleted
          ' below.
          MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

        ' The delete connection is held outside the Try so that the Finally can close it after a
        ' failure.
        Dim objDeleteConnection As OleDb.OleDbConnection = Nothing
        Try
          Dim strDeleteSQL, strDeleteSQLResources, strDeleteSQLChapters As String
          strDeleteSQL = "DELETE FROM CV_Videos WHERE ID = " & CInt(createNode.Tag) & ";"
          strDeleteSQLResources = "DELETE FROM CV_Resources WHERE VideoID = " & CInt(createNode.Tag) & ";"
          ' The image file rows are deleted last, after the item's CV_Videos and CV_Resources
          ' rows.
          strDeleteSQLChapters = "DELETE FROM CV_ImageFiles WHERE ImageID = " & CInt(createNode.Tag) & ";"
          Dim dbObject As New Database
          Dim objConnection As OleDb.OleDbConnection = dbObject.GetConnection
          objDeleteConnection = objConnection
          Dim objCommand As New OleDb.OleDbCommand(strDeleteSQL, objConnection)

          ' Each statement opens and closes the shared connection itself. A failure stops the
          ' remaining statements and keeps the node.
          objCommand.Connection.Open()
          objCommand.ExecuteNonQuery()
          objCommand.Connection.Close()
          objCommand.Dispose()
          Dim objCommand2 As New OleDb.OleDbCommand(strDeleteSQLResources, objConnection)

          objCommand2.Connection.Open()
          objCommand2.ExecuteNonQuery()
          objCommand2.Connection.Close()
          objCommand2.Dispose()
          Dim objCommand3 As New OleDb.OleDbCommand(strDeleteSQLChapters, objConnection)

          objCommand3.Connection.Open()
          objCommand3.ExecuteNonQuery()
          objCommand3.Connection.Close()
          objCommand3.Dispose()
          ' The node leaves the tree only after all three image deletes have succeeded.
          createNode.Remove()
        Catch ex As Exception
          MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        Finally
          If objDeleteConnection IsNot Nothing Then
            objDeleteConnection.Close()
          End If
        End Try
      End If
    ElseIf createNode.ImageIndex = 5 Then
      ' We have a Learning Object Folder
      If MsgBox("Are you sure you want to delete the following learning object?" & vbCrLf & vbCrLf & createNode.Text, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Delete Learning Object?") = MsgBoxResult.Yes Then
        ' Learning objects keep their file rows in CV_LearningObjectFiles, keyed by
        ' LearningObjectID, with files under LearningObjects\. As with image collections, no cover
        ' image is looked up.
        Try
          'Delete the video file from the user directory then delete the video record from the database.
          Dim strSQL, strSQLResources As String
          strSQL = "SELECT ID, FileExtension FROM CV_LearningObjectFiles WHERE LearningObjectID = " & CInt(createNode.Tag) & ";"
          strSQLResources = "SELECT ID, Filename FROM CV_Resources WHERE VideoID = " & CInt(createNode.Tag) & ";"
          Dim dbObject As New Database
          Dim objConnection As OleDb.OleDbConnection = dbObject.GetConnection
          Dim objCommand As New OleDb.OleDbCommand(strSQL, objConnection)
          objCommand.CommandTimeout = 30
          Dim objDataAdapter As New OleDb.OleDbDataAdapter()
          objDataAdapter.SelectCommand = objCommand
          Dim objDataSet As New DataSet
          objDataAdapter.Fill(objDataSet, "Chapters")
          Dim objDataTable As DataTable = objDataSet.Tables("Chapters")
          Dim objDataRow As DataRow
          For Each objDataRow In objDataTable.Rows
            Try
              ' A file row with ID 5 and FileExtension ".zip" maps to DataPath &
              ' "LearningObjects\5.zip".
              If File.Exists(DataPath & "LearningObjects\" & objDataRow("ID") & objDataRow("FileExtension")) Then
                File.SetAttributes(DataPath & "LearningObjects\" & objDataRow("ID") & objDataRow("FileExtension"), FileAttributes.Normal)
                File.Delete(DataPath & "LearningObjects\" & objDataRow("ID") & objDataRow("FileExtension"))
              End If
            Catch ex As Exception
              MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            End Try
          Next ' Chapter
          objDataSet.Dispose()
          objDataAdapter.Dispose()
          objCommand.Connection.Close()
          objCommand.Dispose()

          Dim objCommand2 As New OleDb.OleDbCommand(strSQLResources, objConnection)
          objCommand2.CommandTimeout = 30
          Dim objDataAdapter2 As New OleDb.OleDbDataAdapter()
          objDataAdapter2.SelectCommand = objCommand2
          Dim objDataSet2 As New DataSet
          objDataAdapter2.Fill(objDataSet2, "Resources")
          Dim objDataTable2 As DataTable = objDataSet2.Tables("Resources")
          Dim objDataRow2 As DataRow
          For Each objDataRow2 In objDataTable2.Rows
            Try
              ' Resource files are matched by ID and Filename joined with no separator, as in the
              ' other branches.
              If File.Exists(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename")) Then
                File.SetAttributes(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename"), FileAttributes.Normal)
                File.Delete(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename"))
              End If
            Catch ex As Exception
              MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            End Try
          Next
          objDataSet2.Dispose()
          objDataAdapter2.Dispose()
          objCommand2.Connection.Close()
          objCommand2.Dispose()
          objConnection.Close()
          objConnection.Dispose()
          objConnection = Nothing
        Catch ex As Exception
          ' If the file pass fails, the error is shown, and the record deletes below still go
          ' ahead.
          MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

        ' The connection variable lives outside the Try so that the Finally can close it.
        Dim objDeleteConnection As OleDb.OleDbConnection = Nothing
        Try
          Dim strDeleteSQL, strDeleteSQLResources, strDeleteSQLChapters As String
          strDeleteSQL = "DELETE FROM CV_Videos WHERE ID = " & CInt(createNode.Tag) & ";"
          strDeleteSQLResources = "DELETE FROM CV_Resources WHERE VideoID = " & CInt(createNode.Tag) & ";"
          ' The learning object's file rows are deleted by LearningObjectID, after the shared
          ' CV_Videos and CV_Resources rows.
          strDeleteSQLChapters = "DELETE FROM CV_LearningObjectFiles WHERE LearningObjectID = " & CInt(createNode.Tag) & ";"
          Dim dbObject As New Database
          Dim objConnection As OleDb.OleDbConnection = dbObject.GetConnection
          objDeleteConnection = objConnection
          Dim objCommand As New OleDb.OleDbCommand(strDeleteSQL, objConnection)
          ' Each delete opens and closes the connection around itself. The first failure skips the
          ' rest and keeps the node.
          objCommand.Connection.Open()
          objCommand.ExecuteNonQuery()
          objCommand.Connection.Close()
          objCommand.Dispose()

          Dim objCommand2 As New OleDb.OleDbCommand(strDeleteSQLResources, objConnection)
          objCommand2.Connection.Open()
          objCommand2.ExecuteNonQuery()
          objCommand2.Connection.Close()
          objCommand2.Dispose()

          Dim objCommand3 As New OleDb.OleDbCommand(strDeleteSQLChapters, objConnection)
          objCommand3.Connection.Open()
          objCommand3.ExecuteNonQuery()
          objCommand3.Connection.Close()
          objCommand3.Dispose()
          ' The node is removed only after all three learning object deletes have succeeded.
          createNode.Remove()
        Catch ex As Exception
          MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        Finally
          If objDeleteConnection IsNot Nothing Then
            objDeleteConnection.Close()
          End If
        End Try
      End If
    ElseIf createNode.ImageIndex = 6 Then
      ' We have a Podcast Folder
      If MsgBox("Are you sure you want to delete the following Podcast?" & vbCrLf & vbCrLf & createNode.Text, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "Delete Podcast?") = MsgBoxResult.Yes Then
        ' For podcasts, only resource and cover-image files are deleted from disk. The episode
        ' rows are queried here, and later deleted from CV_PodcastEpisodes by VideoID.
        Try
          'Delete the video file from the user directory then delete the video record from the database.
          Dim strSQL, strSQLResources, strSQLCoverImage As String
          strSQL = "SELECT ID FROM CV_PodcastEpisodes WHERE VideoID = " & CInt(createNode.Tag) & ";"
          strSQLResources = "SELECT ID, Filename FROM CV_Resources WHERE VideoID = " & CInt(createNode.Tag) & ";"
          strSQLCoverImage = "SELECT CoverImageFile FROM CV_Videos WHERE ID = " & CInt(createNode.Tag) & ";"
          Dim dbObject As New Database
          Dim objConnection As OleDb.OleDbConnection = dbObject.GetConnection
          Dim objCommand As New OleDb.OleDbCommand(strSQL, objConnection)
          objCommand.CommandTimeout = 30
          Dim objDataAdapter As New OleDb.OleDbDataAdapter()
          objDataAdapter.SelectCommand = objCommand
          Dim objDataSet As New DataSet
          objDataAdapter.Fill(objDataSet, "Chapters")
          Dim objDataTable As DataTable = objDataSet.Tables("Chapters")

          objDataSet.Dispose()
          objDataAdapter.Dispose()
          objCommand.Connection.Close()
          objCommand.Dispose()

          Dim objCommand2 As New OleDb.OleDbCommand(strSQLResources, objConnection)
          objCommand2.CommandTimeout = 30
          Dim objDataAdapter2 As New OleDb.OleDbDataAdapter()
          objDataAdapter2.SelectCommand = objCommand2
          Dim objDataSet2 As New DataSet
          objDataAdapter2.Fill(objDataSet2, "Resources")
          Dim objDataTable2 As DataTable = objDataSet2.Tables("Resources")
          Dim objDataRow2 As DataRow
          For Each objDataRow2 In objDataTable2.Rows
            Try
              ' Resource files follow the same ID-plus-Filename naming under Resources\ as the
              ' other item types.
              If File.Exists(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename")) Then
                File.SetAttributes(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename"), FileAttributes.Normal)
                File.Delete(DataPath & "Resources\" & objDataRow2("ID") & objDataRow2("Filename"))
              End If
            Catch ex As Exception
              MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            End Try
          Next
          objDataSet2.Dispose()
          objDataAdapter2.Dispose()
          objCommand2.Connection.Close()
          objCommand2.Dispose()


          Dim objCommand3 As New OleDb.OleDbCommand(strSQLCoverImage, objConnection)
          objCommand3.CommandTimeout = 30
          Dim objDataAdapter3 As New OleDb.OleDbDataAdapter()
          objDataAdapter3.SelectCommand = objCommand3
          Dim objDataSet3 As New DataSet
          objDataAdapter3.Fill(objDataSet3, "Images")
          Dim objDataTable3 As DataTable = objDataSet3.Tables("Images")
          Dim objDataRow3 As DataRow
          For Each objDataRow3 In objDataTable3.Rows
            Try
              ' There is no DBNull test in this branch. A null cover name converts to an empty
              ' string through ToString, so it is skipped by the blank check.
              If Not objDataRow3("CoverImageFile").ToString.Trim(" "c) = "" Then
                If File.Exists(DataPath & "CoverImages\" & objDataRow3("CoverImageFile")) Then
                  File.SetAttributes(DataPath & "CoverImages\" & objDataRow3("CoverImageFile"), FileAttributes.Normal)
                  File.Delete(DataPath & "CoverImages\" & objDataRow3("CoverImageFile"))
                End If
              End If
            Catch ex As Exception
              MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            End Try

          Next
          objDataSet3.Dispose()
          objDataAdapter3.Dispose()
          objCommand3.Connection.Close()
          objCommand3.Dispose()
          objConnection.Close()
          objConnection.Dispose()
          objConnection = Nothing
        Catch ex As Exception
          ' A failing query ends the file pass early, and the record deletes below still run.
          MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

        ' Failures in these deletes are reported. The node then stays in the tree.
        Dim objDeleteConnection As OleDb.OleDbConnection = Nothing
        Try
          Dim strDeleteSQL, strDeleteSQLResources, strDeleteSQLChapters As String
          strDeleteSQL = "DELETE FROM CV_Videos WHERE ID = " & CInt(createNode.Tag) & ";"
          strDeleteSQLResources = "DELETE FROM CV_Resources WHERE VideoID = " & CInt(createNode.Tag) & ";"
          ' Episode rows are matched by VideoID, the same key used for this item's CV_Resources
          ' rows.
          strDeleteSQLChapters = "DELETE FROM CV_PodcastEpisodes WHERE VideoID = " & CInt(createNode.Tag) & ";"
          Dim dbObject As New Database
          Dim objConnection As OleDb.OleDbConnection = dbObject.GetConnection
          objDeleteConnection = objConnection
          Dim objCommand As New OleDb.OleDbCommand(strDeleteSQL, objConnection)
          ' Each statement opens and closes the shared connection. The CV_Videos row goes first,
          ' then resources, then episodes.
          objCommand.Connection.Open()
          objCommand.ExecuteNonQuery()
          objCommand.Connection.Close()
          objCommand.Dispose()

          Dim objCommand2 As New OleDb.OleDbCommand(strDeleteSQLResources, objConnection)
          objCommand2.Connection.Open()
          objCommand2.ExecuteNonQuery()
          objCommand2.Connection.Close()
          objCommand2.Dispose()

          Dim objCommand3 As New OleDb.OleDbCommand(strDeleteSQLChapters, objConnection)
          objCommand3.Connection.Open()
          objCommand3.ExecuteNonQuery()
          objCommand3.Connection.Close()
          objCommand3.Dispose()
          ' The node is removed only after all three podcast deletes have succeeded.
          createNode.Remove()
        Catch ex As Exception
          MsgBox("ElvaRia Publisher could not delete file, Error : " & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        Finally
          If objDeleteConnection IsNot Nothing Then
            objDeleteConnection.Close()
          End If
        End Try
      End If
    Else
      ' Any other image index, including the root folder, is not deletable here. The node is only
      ' reselected.
      libraryTreeView.SelectedNode = createNode
    End If
    ' The status label refresh runs after every branch, including declined confirmations. It is
    ' skipped only by the two early exits at the start of the method.
    CountSyncAudioVideosAndUpdateStatusLabel(True)
  End Sub

#End Region

End Class
