' Deletes video chapters, audio chapters and images selected in the form's list views, and opens
' the advanced edit dialog for video and audio records, as part of the LibraryMain form. Each
' delete method follows the same path. It asks the user to confirm, then handles each selected
' list item in turn: it reads the item's row from the OleDb database, deletes its data files under
' DataPath, deletes the row and its CV_LessonContent links, and drops the list item. After the
' shared connection is closed, the ids collected along the way are passed to the
' DirectLibraryDataSource service so that its own copy of each record is removed too. The edit
' methods take ids from the tree node, show a modal dialog, and then either rebuild the whole tree
' or reload only the edited record.
Imports System.IO
Imports ElvaRia
Imports ElvaRia.Library.Components
Imports ElvaRia.Library.Components.Interfaces
Imports System.Collections.Generic
Imports ElvaRia.Library.Components.Client
Imports ElvaRia.Options
Imports ElvaRia.Upload.Components
Imports Shell32
Imports ElvaRia.CvControls
Imports ElvaRia.Data.Local
Imports ElvaRia.Library.Api.Client
Imports ZalroNex.Api.Client
Imports ElvaRia.Import
Imports System.IO.Path
Imports Microsoft.Win32
Imports MellaLix.Classic.LibraryMain
Imports ElvaRia.CvControls.LibraryTreeView
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Components.ProfileManager
Imports System.Linq
Imports System.Data
Imports System.Data.OleDb
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.CommonFolder.AccessLevel
Imports ElvaRia.Library.Api.Client.v1_0
Imports ElvaRia.Library.DownloadService.Client
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Library.DownloadService
Imports System.Web.Services
Imports System.ServiceModel
Imports ElvaRia.Cache
Imports ElvaRia.Library.Api.Client.Client
Imports System.ServiceModel.Channels

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ILibraryTreeView, IServiceProvider


    ''' <summary>
    ''' Deletes the selected video chapters, then recomputes the duration from the chapters left in
    ''' the list. When silentMode is True, the prompts are skipped and no duration update is made.
    ''' In that case resultNum stays 0, which differs from MsgBoxResult.Cancel (2), so deletion goes
    ''' ahead on whatever is currently selected.
    ''' </summary>
    Private Sub RemoveChapter(Optional ByVal silentMode As Boolean = False)

        Dim db As New Database
        Dim conn As OleDbConnection = db.GetConnection()
        Dim sqlString As String

        Dim resultNum As Integer
        ' Despite its name, this value comes from txtSelectedRecordId and is used only as the
        ' record id passed to UpdateVideoDuration. CInt throws if the text box is empty or not
        ' numeric, and that happens before any prompt is shown.
        Dim chapterId As Integer = CInt(txtSelectedRecordId.Text)

        Dim libraryDb As DirectLibraryDataSource = GetService(Of DirectLibraryDataSource)()

        If silentMode = False Then
            ' With nothing selected, the user is told and the method returns before any database
            ' work.
            If chaptersListView.SelectedItems.Count <= 0 Then
                MsgBox("Please select the chapter you wish to delete and then click the Delete button", MsgBoxStyle.Information, Text)
                Return
            Else
                If chaptersListView.SelectedItems.Count > 1 Then
                    ' The count is placed in the question so the user sees how many chapters will
                    ' go.
                    resultNum = MsgBox("Are you sure you want to delete these " & chaptersListView.SelectedItems.Count & " chapters?", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, Text)
                Else
                    resultNum = MsgBox("Are you sure you want to delete this chapter?", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, Text)
                End If
            End If
        End If

        ' An OkCancel box returns either Ok or Cancel. Anything other than Cancel proceeds,
        ' including the default 0 in silent mode.
        If resultNum <> MsgBoxResult.Cancel Then
            ' Ids gathered here are replayed against the DirectLibraryDataSource only after the
            ' OleDb work has finished and the connection has been closed.
            Dim chapterIds = New List(Of Integer)

            Try
                For Each item As ListViewItem In chaptersListView.SelectedItems()
                    Try
                        ' A Tag that cannot be converted is simply left out of the later
                        ' data-source removal.
                        chapterIds.Add(CInt(item.Tag))
                    Catch
                    End Try
                    ' The chapter row is fetched first because its ID and FileExtension columns
                    ' are needed to build the names of the files to delete.
                    sqlString = "SELECT * FROM CV_VideoChapters WHERE ID = ?;"
                    Dim sqlCmd As New OleDbCommand(sqlString, conn)
                    sqlCmd.Parameters.AddWithValue("@ID", CInt(item.Tag))
                    sqlCmd.CommandTimeout = 30
                    Dim sqlAdapter As New OleDbDataAdapter
                    sqlAdapter.SelectCommand = sqlCmd

                    Dim fileSetObj As DataSet = New DataSet
                    ' Fill opens the connection itself when it is closed and closes it again
                    ' afterwards. The connection is therefore closed again by the time the delete
                    ' commands call Open below.
                    sqlAdapter.Fill(fileSetObj, "Resources")
                    Dim fileTable As DataTable = fileSetObj.Tables("Resources")

                    ' When no row matches, no files or rows are touched, but the list item is
                    ' still removed further down.
                    If fileTable.Rows.Count > 0 Then
                        Dim fileRow As DataRow = fileTable.Rows(0)

                        ' The data file is named by the row ID plus the stored extension. For
                        ' example, ID 42 with ".mp4" gives DataPath & "Files\42.mp4", so DataPath
                        ' must end with a path separator.
                        If System.IO.File.Exists(DataPath & "Files\" & fileRow("ID") & fileRow("FileExtension")) Then
                            ' Resetting the attributes to Normal first lets File.Delete remove a
                            ' read-only file, which it would otherwise refuse.
                            System.IO.File.SetAttributes(DataPath & "Files\" & fileRow("ID") & fileRow("FileExtension"), System.IO.FileAttributes.Normal)
                            System.IO.File.Delete(DataPath & "Files\" & fileRow("ID") & fileRow("FileExtension"))
                        End If

                        Dim subtitlesPath As String = ""

                        ' Subtitles are keyed by the same chapter ID with a fixed .srt extension,
                        ' whatever the media file's extension is.
                        subtitlesPath = DataPath & "Subtitles\" & fileRow("ID") & ".srt"

                        If System.IO.File.Exists(subtitlesPath) Then
                            System.IO.File.SetAttributes(subtitlesPath, System.IO.FileAttributes.Normal)
                            System.IO.File.Delete(subtitlesPath)
                        End If

                        ' Each delete command opens and closes the connection around its own
                        ' execute. This leaves the connection closed for the next item's Fill.
                        sqlString = "DELETE FROM CV_VideoChapters WHERE ID = ?;"
                        Dim sqlCommand As New OleDbCommand(sqlString, conn)
                        sqlCommand.Parameters.AddWithValue("@ID", CInt(item.Tag))
                        sqlCommand.Connection.Open()

                        Try
                            sqlCommand.ExecuteNonQuery()
                        Catch ex As Exception
                            ' The failure is shown but not rethrown, so the lesson-link delete and
                            ' the list removal still run for this item.
                            MsgBox(String.Format("This video chapter could not be located in ElvaRia. It may have been recently deleted by another ElvaRia Publisher user.{0}" & vbCrLf & "Error: {1}", ControlChars.Cr, ex.Message), MsgBoxStyle.Exclamation, Text)
                        End Try
                        sqlCommand.Connection.Close()

                        ' Lesson links for video chapters are the CV_LessonContent rows with Type
                        ' 1. The audio and image removals use the same table with Types 3 and 4.
                        sqlString = "DELETE FROM CV_LessonContent WHERE ContentID = ? AND Type = 1;"
                        sqlCommand = New OleDbCommand(sqlString, conn)
                        sqlCommand.Parameters.AddWithValue("@ContentID", CInt(item.Tag))
                        sqlCommand.Connection.Open()

                        ' A failed delete here only shows a message, so a chapter can leave the
                        ' list while its lesson links remain.
                        Try
                            sqlCommand.ExecuteNonQuery()
                        Catch ex As Exception
                            MsgBox(String.Format("The lesson links for this video chapter could not be removed from ElvaRia.{0}" & vbCrLf & "Error: {1}", ControlChars.Cr, ex.Message), MsgBoxStyle.Exclamation, Text)

                        End Try

                        sqlCommand.Connection.Close()
                    End If

                    ' The item is removed whether or not a row was found and whether or not the
                    ' deletes succeeded.
                    item.Remove()

                    ' These objects are created anew for every item, so each one is disposed
                    ' before the next pass.
                    fileTable.Dispose()

                    sqlAdapter.Dispose()
                    sqlCmd.Dispose()
                Next

                ' The add-chapter label is shown again once the last chapter has gone from the
                ' list.
                If chaptersListView.Items.Count = 0 Then
                    lblAddChapter.Visible = True
                End If
            Catch ex As Exception
                ' Any other exception, such as a failed Fill or a failed CInt on a Tag, ends the
                ' loop here. Items already processed stay deleted, and the rest of the selection
                ' is left untouched.
                MsgBox(String.Format("ElvaRia Publisher has encountered an error whilst removing the selected chapters from the ElvaRia database. Error: -1530{0}" & vbCrLf & "Error: {1}{2}" & vbCrLf & "Please restart ElvaRia Publisher and try again.", ControlChars.Cr, ex.Message, ControlChars.Cr), MsgBoxStyle.Exclamation, Text)
            End Try

            ' The connection is closed before the data-source calls, so the OleDb connection is
            ' not held open while they run.
            conn.Close()

            Try
                For Each id In chapterIds
                    ' Errors are logged under a fixed identifier rather than shown. Because the
                    ' loop sits inside the Try, one failure skips every id after it.
                    libraryDb.RemoveVideoChapter(id)
                Next
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{A5845A1E-1093-43FE-A41F-46FEA1C8966C}")
            End Try

            If Not silentMode Then
                Try
                    Dim nduration As Long
                    Dim totalDuration As TimeSpan = New TimeSpan
                    ' The durations of the remaining chapters are summed from the text of the
                    ' second column. If ConvertTimeNotationToSecond gives 90 and 120 for two
                    ' chapters, totalDuration is 210 seconds. With no chapters left, it stays
                    ' zero.
                    If chaptersListView.Items.Count > 0 Then
                        For Each chapterItem As ListViewItem In chaptersListView.Items
                            Dim s1 As String
                            s1 = chapterItem.SubItems(1).Text
                            nduration = ConvertTimeNotationToSecond(s1)
                            totalDuration = totalDuration.Add(TimeSpan.FromSeconds(nduration))
                        Next
                    End If
                    ' The summed seconds are converted to an Integer and turned into the readable
                    ' text that is both stored and shown.
                    Dim new_video_duration As String = DurationUtils.ToReadableDuration(CInt(totalDuration.TotalSeconds))
                    ' The writer's properties are set before UpdateVideoDuration is called, and
                    ' the Using block disposes the writer even if the update throws.
                    Using writer As New FenviNor.CvdbWriter(LibraryDatabasePath)
                        writer.AcceptConcurrencyIssue = True
                        writer.BinaryDataPath = DataPath
                        writer.UpdateVideoDuration(chapterId, new_video_duration, libraryDb.RawData)
                    End Using
                    ' The text box changes only after the write succeeds. On failure it keeps its
                    ' old value, and the error is only logged.
                    durationTextBox.Text = new_video_duration
                Catch ex As Exception
                    FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{F6E0AD0C-B085-4D72-BA9C-22D63E2A8AAE}")
                End Try
            End If

        End If

    End Sub

    ''' <summary>
    ''' Deletes the selected audio chapters in the same way as RemoveChapter, with these
    ''' differences: it always prompts, it has no subtitle file to remove, and it uses the Audio
    ''' folder and CV_AudioChapters. It also recomputes the duration inside the main Try through
    ''' UpdateAudioDuration.
    ''' </summary>
    Private Sub AudioRemoveChapter()
        Dim db As New Database
        Dim conn As OleDbConnection = db.GetConnection()

        ' With no selection, only a message is shown, and the connection object from above is left
        ' unused.
        If audioChaptersListView.SelectedItems.Count <= 0 Then
            MsgBox("Please select the chapter you wish to delete and then click the Delete button", MsgBoxStyle.Information, Text)
        Else
            Dim sqlString As String
            Dim resultNum As Integer
            If audioChaptersListView.SelectedItems.Count > 1 Then
                resultNum = MsgBox("Are you sure you want to delete these " & audioChaptersListView.SelectedItems.Count & " chapters?", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, Text)
            Else
                resultNum = MsgBox("Are you sure you want to delete this chapter?", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, Text)
            End If

            ' Only Cancel stops the deletion; Ok proceeds.
            If resultNum <> MsgBoxResult.Cancel Then
                Dim chapterIds = New List(Of Integer)

                Try
                    For Each item As ListViewItem In audioChaptersListView.SelectedItems()
                        Try
                            chapterIds.Add(CInt(item.Tag))
                        Catch
                        End Try
                        ' The row supplies the ID and FileExtension that name the audio file on
                        ' disk.
                        sqlString = "SELECT * FROM CV_AudioChapters WHERE ID = ?;"
                        Dim sqlCmd As New OleDbCommand(sqlString, conn)
                        sqlCmd.Parameters.AddWithValue("@ID", CInt(item.Tag))
                        sqlCmd.CommandTimeout = 30
                        Dim sqlAdapter As New OleDbDataAdapter
                        sqlAdapter.SelectCommand = sqlCmd

                        Dim fileSetObj As DataSet = New DataSet
                        sqlAdapter.Fill(fileSetObj, "Chapters")
                        Dim fileTable As DataTable = fileSetObj.Tables("Chapters")

                        If fileTable.Rows.Count > 0 Then
                            Dim fileRow As DataRow = fileTable.Rows(0)

                            ' For example, ID 5 with ".mp3" resolves to DataPath & "Audio\5.mp3".
                            ' The read-only flag is cleared so that File.Delete can remove the
                            ' file.
                            If System.IO.File.Exists(DataPath & "Audio\" & fileRow("ID") & fileRow("FileExtension")) Then
                                System.IO.File.SetAttributes(DataPath & "Audio\" & fileRow("ID") & fileRow("FileExtension"), System.IO.FileAttributes.Normal)
                                System.IO.File.Delete(DataPath & "Audio\" & fileRow("ID") & fileRow("FileExtension"))
                            End If

                            sqlString = "DELETE FROM CV_AudioChapters WHERE ID = ?;"
                            Dim sqlCommand As New OleDbCommand(sqlString, conn)
                            sqlCommand.Parameters.AddWithValue("@ID", CInt(item.Tag))
                            sqlCommand.Connection.Open()

                            Try
                                sqlCommand.ExecuteNonQuery()
                            Catch ex As Exception
                                MsgBox(String.Format("This video chapter could not be located in ElvaRia. It may have been recently deleted by another ElvaRia Publisher user.{0}" & vbCrLf & "Error: {1}", ControlChars.Cr, ex.Message), MsgBoxStyle.Exclamation, Text)
                            End Try
                            ' The connection is closed between commands so that the next item's
                            ' Fill finds it in the state it expects.
                            sqlCommand.Connection.Close()


                            ' Audio chapters' lesson links are the CV_LessonContent rows with Type
                            ' 3.
                            sqlString = "DELETE FROM CV_LessonContent WHERE ContentID = ? AND Type = 3;"
                            sqlCommand = New OleDbCommand(sqlString, conn)
                            sqlCommand.Parameters.AddWithValue("@ContentID", CInt(item.Tag))
                            sqlCommand.Connection.Open()

                            Try
                                sqlCommand.ExecuteNonQuery()
                            Catch ex As Exception
                                MsgBox(String.Format("The lesson links for this audio chapter could not be removed from ElvaRia.{0}" & vbCrLf & "Error: {1}", ControlChars.Cr, ex.Message), MsgBoxStyle.Exclamation, Text)

                            End Try

                            sqlCommand.Connection.Close()


                        End If

                        ' The item leaves the list even when no matching row was found.
                        item.Remove()

                        fileTable.Dispose()

                        sqlAdapter.Dispose()
                        sqlCmd.Dispose()
                    Next
                    ' This runs only if the whole loop finished. Whatever UpdateAudioDuration
                    ' returns becomes the text box value.
                    audioDurationTextBox.Text = UpdateAudioDuration(CInt(txtSelectedRecordId.Text))
                Catch ex As Exception
                    MsgBox(String.Format("ElvaRia Publisher has encountered an error whilst removing the selected chapters from the ElvaRia database. Error: -1530{0}" & vbCrLf & "Error: {1}{2}" & vbCrLf & "Please restart ElvaRia Publisher and try again.", ControlChars.Cr, ex.Message, ControlChars.Cr), MsgBoxStyle.Exclamation, Text)
                End Try

                ' This check sits outside the Try, so the label is updated even after a failure
                ' part way through the loop.
                If audioChaptersListView.Items.Count = 0 Then
                    audioAddChapterLabel.Visible = True
                End If

                ' The connection is closed before the data-source calls below.
                conn.Close()

                Try
                    Dim audioId As Integer = CInt(txtSelectedRecordId.Text)
                    Dim libraryDb As DirectLibraryDataSource = GetService(Of DirectLibraryDataSource)()

                    ' Each collected id is also removed from the data source. A failure is logged
                    ' under a fixed identifier and skips the ids that remain.
                    For Each id In chapterIds
                        libraryDb.RemoveAudioChapter(id)
                    Next
                Catch ex As Exception
                    FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{CD7B7A9D-D6F1-451D-ACA0-5C01E274D2AB}")
                End Try

            End If

        End If
    End Sub

    ''' <summary>
    ''' Deletes the selected images and their "t_" prefixed companion files. It then removes their
    ''' rows, their Type 4 lesson links and their data-source entries, with the same confirm, delete
    ''' and close order as the chapter methods.
    ''' </summary>
    Private Sub ImageRemoveFile()
        Dim db As New Database
        Dim conn As OleDbConnection = db.GetConnection()

        If imageFilesListView.SelectedItems.Count <= 0 Then
            MsgBox("Please select the image you wish to delete and then click the Delete button", MsgBoxStyle.Information, Text)
        Else
            Dim sqlString As String
            Dim resultNum As Integer
            If imageFilesListView.SelectedItems.Count > 1 Then
                ' The prompt reports how many images are about to be deleted.
                resultNum = MsgBox("Are you sure you want to delete these " & imageFilesListView.SelectedItems.Count & " images?", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, Text)
            Else
                resultNum = MsgBox("Are you sure you want to delete this image?", MsgBoxStyle.Question Or MsgBoxStyle.OkCancel, Text)
            End If

            If resultNum <> MsgBoxResult.Cancel Then
                Dim imageIds = New List(Of Integer)

                Try
                    For Each item As ListViewItem In imageFilesListView.SelectedItems()
                        Try
                            imageIds.Add(CInt(item.Tag))
                        Catch
                        End Try
                        ' The image row is read first so that its ID and FileExtension can name
                        ' both files on disk.
                        sqlString = "SELECT * FROM CV_ImageFiles WHERE ID = ?;"
                        Dim sqlCmd As New OleDbCommand(sqlString, conn)
                        sqlCmd.Parameters.AddWithValue("@ID", CInt(item.Tag))
                        sqlCmd.CommandTimeout = 30
                        Dim sqlAdapter As New OleDbDataAdapter
                        sqlAdapter.SelectCommand = sqlCmd

                        Dim fileSetObj As DataSet = New DataSet
                        sqlAdapter.Fill(fileSetObj, "Images")
                        Dim fileTable As DataTable = fileSetObj.Tables("Images")

                        If fileTable.Rows.Count > 0 Then
                            Dim imageRow As DataRow = fileTable.Rows(0)

                            ' The main image is DataPath & "Images\" plus the ID and the
                            ' extension. The read-only flag is cleared so that the delete is not
                            ' refused.
                            If System.IO.File.Exists(DataPath & "Images\" & imageRow("ID") & imageRow("FileExtension")) Then
                                System.IO.File.SetAttributes(DataPath & "Images\" & imageRow("ID") & imageRow("FileExtension"), System.IO.FileAttributes.Normal)
                                System.IO.File.Delete(DataPath & "Images\" & imageRow("ID") & imageRow("FileExtension"))
                            End If

                            ' For example, ID 7 with ".png" also removes Images\t_7.png. Each file
                            ' is checked on its own, so a missing one does not stop the other from
                            ' being deleted.
                            If System.IO.File.Exists(DataPath & "Images\" & "t_" & imageRow("ID") & imageRow("FileExtension")) Then
                                System.IO.File.SetAttributes(DataPath & "Images\" & "t_" & imageRow("ID") & imageRow("FileExtension"), System.IO.FileAttributes.Normal)
                                System.IO.File.Delete(DataPath & "Images\" & "t_" & imageRow("ID") & imageRow("FileExtension"))
                            End If

                            sqlString = "DELETE FROM CV_ImageFiles WHERE ID = ?;"
                            Dim sqlCommand As New OleDbCommand(sqlString, conn)
                            sqlCommand.Parameters.AddWithValue("@ID", CInt(item.Tag))
                            sqlCommand.Connection.Open()

                            Try
                                sqlCommand.ExecuteNonQuery()
                            Catch ex As Exception
                                MsgBox(String.Format("This image could not be located in ElvaRia. It may have been recently deleted by another ElvaRia Publisher user.{0}" & vbCrLf & "Error: {1}", ControlChars.Cr, ex.Message), MsgBoxStyle.Exclamation, Text)
                            End Try
                            sqlCommand.Connection.Close()

                            ' Image lesson links are the CV_LessonContent rows with Type 4.
                            sqlString = "DELETE FROM CV_LessonContent WHERE ContentID = ? AND Type = 4;"
                            sqlCommand = New OleDbCommand(sqlString, conn)
                            sqlCommand.Parameters.AddWithValue("@ContentID", CInt(item.Tag))
                            sqlCommand.Connection.Open()

                            Try
                                sqlCommand.ExecuteNonQuery()
                            Catch ex As Exception
                                MsgBox(String.Format("The lesson links for this image could not be removed from ElvaRia.{0}" & vbCrLf & "Error: {1}", ControlChars.Cr, ex.Message), MsgBoxStyle.Exclamation, Text)

                            End Try

                            sqlCommand.Connection.Close()
                        End If

                        ' The list item is removed whatever happened to the row and the files.
                        item.Remove()

                        fileTable.Dispose()

                        sqlAdapter.Dispose()
                        sqlCmd.Dispose()
                    Next
                Catch ex As Exception
                    ' Any exception in the loop stops it. Images processed before the failure stay
                    ' deleted, and their ids are already collected.
                    MsgBox("ElvaRia Publisher has encountered an error whilst removing the selected chapters from the ElvaRia database. Error: -1530" & ex.Message & vbCr & vbCr & "Please restart ElvaRia Publisher and try again.", MsgBoxStyle.Exclamation, Text)
                End Try

                ' The add-image label reappears only when the list is empty.
                If imageFilesListView.Items.Count = 0 Then
                    lblAddImageFile.Visible = True
                End If

                conn.Close()

                Try
                    Dim imageId As Integer = CInt(txtSelectedRecordId.Text)
                    Dim libraryDb As DirectLibraryDataSource = GetService(Of DirectLibraryDataSource)()

                    ' Each collected image id is removed from the data source in turn. Errors are
                    ' logged rather than shown.
                    For Each id In imageIds
                        libraryDb.RemoveImageFile(id)
                    Next
                Catch ex As Exception
                    FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{0758A234-45CB-4F4F-93F1-E2D128EDBB84}")
                End Try

            End If

        End If
    End Sub

    ''' <summary>
    ''' Launches the edit form for a Video Object
    ''' </summary>
    Private Sub EditVideo()
        Try
            Dim folderID As Int32 = 0
            Dim videoID As Int32 = 0

            Try
                ' Node supplies the video id from its Tag. A Tag that is not numeric leaves
                ' videoID at 0, because TryParse fails without throwing.
                If Node.Tag IsNot Nothing Then
                    Int32.TryParse(Node.Tag.ToString(), videoID)
                End If
            Catch
                'do nothing
            End Try

            Try
                ' A node with no parent throws here, and the empty Catch leaves folderID at 0.
                If Node.Parent.Tag IsNot Nothing Then
                    Int32.TryParse(Node.Parent.Tag.ToString(), folderID)
                End If
            Catch
                'do nothing
            End Try

            Dim videoExists As Boolean = False
            Dim newTitle As String = String.Empty

            ' do not move this below the EditVideoAdvancedForm object scope below
            ' We MUST ensure that we DIspose all connections in here before refreshing this data below
            Using editVideoForm As New EditVideoAdvancedForm(videoID, folderID, Me)
                ' ShowDialog blocks until the dialog closes. DoesExist and Title are therefore
                ' read from the dialog's final state before Using disposes it.
                editVideoForm.ShowDialog(Me)
                videoExists = editVideoForm.DoesExist
                newTitle = editVideoForm.Title
            End Using

            Dim LocalDataSource As DirectLibraryDataSource = GetService(Of DirectLibraryDataSource)()

            ' If the record no longer exists after editing, the whole tree is refreshed instead of
            ' a single node.
            If Not videoExists Then
                RefreshTreeViewInThread()
            Else
                ' A Title of "-1", or an empty selected record id, leaves the details and the tree
                ' as they are.
                If newTitle = "-1" OrElse String.IsNullOrEmpty(txtSelectedRecordId.Text) Then
                    ' do nothing
                Else
                    ' The id comes from txtSelectedRecordId rather than videoID. The record
                    ' content is reloaded before RefreshVideoDetails and RefreshTreeNode read from
                    ' the data source.
                    Dim id As Int32 = CInt(txtSelectedRecordId.Text)
                    LocalDataSource.LoadRecordContent(id, FenviNor.ClkPackage.ObjectType.Video)
                    RefreshVideoDetails(id, LocalDataSource)
                    RefreshTreeNode(CInt(txtSelectedRecordId.Text), newTitle, libraryTreeView.SelectedNode, 0)
                End If
            End If
        Catch ex As Exception
            ' ex.ToString() puts the exception type and stack trace into the message, with blank
            ' lines around the restart advice.
            MsgBox(String.Format("An error has occurred whilst editing this video's details. Error: -1590{0}{0}Please restart ElvaRia Publisher and try again.{0}{0}Details: {1}", ControlChars.NewLine, ex.ToString()), MsgBoxStyle.Exclamation, Text)
        End Try
        ' Focus returns to the tree after both a successful edit and an error message.
        libraryTreeView.Focus()
    End Sub

    ''' <summary>
    ''' Launches the edit audio form for an Audio object
    ''' </summary>
    Private Sub EditAudio()
        Try
            Dim folderID As Int32 = 0
            Dim audioID As Int32 = 0
            Try
                ' The audio id comes from the node Tag and stays 0 when the Tag does not parse.
                If Node.Tag IsNot Nothing Then
                    Int32.TryParse(Node.Tag.ToString(), audioID)
                End If
            Catch
                'do nothing
            End Try

            Try
                ' A missing parent throws inside this Try and leaves folderID at 0.
                If Node.Parent.Tag IsNot Nothing Then
                    Int32.TryParse(Node.Parent.Tag.ToString(), folderID)
                End If
            Catch
                'do nothing
            End Try

            Dim audioExists As Boolean = False
            Dim newTitle As String = String.Empty
            Dim LocalDataSource As DirectLibraryDataSource

            ' do not move this below the EditAudioAdvancedForm object scope below
            ' We MUST ensure that we DIspose all connections in here before refreshing this data below
            Using EditAudioForm As New EditVideoAdvancedForm(audioID, folderID, Me)

                ' The same advanced edit form is used for audio. It is switched to audio
                ' attributes before ShowDialog, because the modal call does not return until the
                ' dialog closes.
                EditAudioForm.SetEditFormAttributes(FenviNor.ClkPackage.ObjectType.Audio)

                EditAudioForm.ShowDialog(Me)
                audioExists = EditAudioForm.DoesExist
                newTitle = EditAudioForm.Title

            End Using

            LocalDataSource = GetService(Of DirectLibraryDataSource)()

            ' A deleted record triggers a full tree refresh, as in EditVideo.
            If Not audioExists Then
                RefreshTreeViewInThread()
            Else
                ' A Title of "-1" skips the reload.
                If newTitle = "-1" Then
                    'do nothing
                Else
                    ' Unlike EditVideo, this method reloads by the id parsed from the node Tag and
                    ' does not check txtSelectedRecordId.
                    LocalDataSource.LoadRecordContent(audioID, FenviNor.ClkPackage.ObjectType.Audio)
                    RefreshAudioDetails(audioID, LocalDataSource)
                    RefreshTreeNode(audioID, newTitle, libraryTreeView.SelectedNode, 0)
                End If
            End If

        Catch ex As Exception
            MsgBox(String.Format("An error has occurred whilst editing this audio object's details. Error: -1590{0}{0}Please restart ElvaRia Publisher and try again.{0}{0}Details: {1}", ControlChars.NewLine, ex.ToString()), MsgBoxStyle.Exclamation, Text)
        End Try
        ' Focus goes back to the tree whether the edit succeeded or failed.
        libraryTreeView.Focus()
    End Sub

    ''' <summary>
    ''' This handler only forwards to ImportVideoModule. It has no Handles clause, so it runs only
    ''' when attached with AddHandler.
    ''' </summary>
    Private Sub MenuImportVidButton_Click(sender As Object, e As System.EventArgs)
        ImportVideoModule()
    End Sub

End Class
