' Deletes videos and podcasts from the library, renames resources in four list views, maps file
' extensions to descriptions and icon indexes, formats seconds as a clock string, and saves a
' selected resource to a location the user picks. Deletion runs in a fixed order: it reads the
' linked file rows, deletes those files from under DataPath, deletes the database rows on the
' caller's shared OleDb connection, and then asks the DirectLibraryDataSource service to drop the
' record. The shared field _browsingObject decides whether renames and saves work on an in-memory
' CLK package item or on the library database through the data source service.
Imports System.IO
Imports System.Data.OleDb
Imports ElvaRia
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Data.Local

Imports LearningObject
Imports System.Windows.Forms

Imports FenviNor.ClkPackageUtil
Imports ElvaRia.Components.ProfileManager
Imports FenviNor
Imports ElvaRia.Components.CommonFolder

Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ILibraryTreeView
    Implements IServiceProvider


    ''' <summary>
    ''' Deletes a video learning object in three phases: files on disk, then its rows in three
    ''' tables, then the data source's record. Returns True only when all three DELETE statements
    ''' run without error; otherwise it keeps the default False. A failed file delete shows a
    ''' message but does not change the result. Every command shares cn, which is closed when the
    ''' method ends.
    ''' </summary>
    Private Function RemoveLearningObjectByID(ByVal ID As Integer, ByVal videoTitle As String, ByVal cn As OleDbConnection, ByVal db As Database) As Boolean

        ' File cleanup runs first because the file paths are built from the ID and extension
        ' columns of rows that the later DELETEs remove.
        Try
            Dim sqlGetChapterListID = "SELECT ID, FileExtension FROM CV_LearningObjectFiles WHERE LearningObjectID = ?;"
            Dim sqlGetResourcesListID = "SELECT ID, Filename FROM CV_Resources WHERE VideoID = ?;"
            Dim cmdGetChapterListID As New OleDbCommand(sqlGetChapterListID, cn)
            cmdGetChapterListID.Parameters.AddWithValue("@ID", ID)
            cmdGetChapterListID.CommandTimeout = 30
            Dim adpGetChapterListID As New OleDbDataAdapter
            Dim dstGetChapterListID As New DataSet
            Dim rows As DataRowCollection
            Dim row As DataRow


            adpGetChapterListID.SelectCommand = cmdGetChapterListID
            ' Fill opens cn itself if it is closed and returns it to that state, so the queries
            ' need no explicit Open.
            adpGetChapterListID.Fill(dstGetChapterListID, "Chapters")
            rows = dstGetChapterListID.Tables("Chapters").Rows
            ' Each chapter row names one file: its ID followed by its stored extension. For
            ' example, ID 42 with ".mp4" gives DataPath & "LearningObjects\42.mp4", so DataPath
            ' needs a trailing separator for the file to land in that folder.
            For Each row In rows
                ' The per-row Try lets one undeletable file show its message while the loop
                ' carries on with the remaining rows.
                Try
                    If System.IO.File.Exists(DataPath & "LearningObjects\" & row("ID") & row("FileExtension")) Then

                        ' Resetting attributes to Normal clears a read-only flag, which
                        ' File.Delete would otherwise refuse.
                        System.IO.File.SetAttributes(DataPath & "LearningObjects\" & row("ID") & row("FileExtension"), System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(DataPath & "LearningObjects\" & row("ID") & row("FileExtension"))
                    End If

                Catch ex As Exception
                    MsgBox("ElvaRia Publisher could not delete file, Error : " + ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                End Try
            Next
            dstGetChapterListID.Dispose()
            adpGetChapterListID.Dispose()
            ' This leaves cn closed, which the explicit Open calls in the delete block require,
            ' because opening an already open connection throws.
            cmdGetChapterListID.Connection.Close()
            cmdGetChapterListID.Dispose()


            'Delete the resource file which link to video
            Dim cmdGetVideoResourcesListID As New OleDbCommand(sqlGetResourcesListID, cn)
            cmdGetVideoResourcesListID.Parameters.AddWithValue("@ID", ID)
            cmdGetVideoResourcesListID.CommandTimeout = 30
            Dim adpGetVideoResourcesListID As New OleDbDataAdapter
            Dim dstGetVideoResourcesListID As New DataSet
            Dim VideoResourcesrows As DataRowCollection
            Dim ResourceRow As DataRow

            adpGetVideoResourcesListID.SelectCommand = cmdGetVideoResourcesListID
            adpGetVideoResourcesListID.Fill(dstGetVideoResourcesListID, "Resources")
            VideoResourcesrows = dstGetVideoResourcesListID.Tables("Resources").Rows
            For Each ResourceRow In VideoResourcesrows
                Try
                    ' Resource files are stored as the resource row ID followed by the full stored
                    ' file name, so ID 7 with "notes.pdf" gives "Resources\7notes.pdf".
                    If System.IO.File.Exists(DataPath & "Resources\" & ResourceRow("ID") & ResourceRow("Filename")) Then
                        System.IO.File.SetAttributes(DataPath & "Resources\" & ResourceRow("ID") & ResourceRow("Filename"), System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(DataPath & "Resources\" & ResourceRow("ID") & ResourceRow("Filename"))
                    End If
                Catch ex As Exception
                    MsgBox("ElvaRia Publisher could not delete file, Error : " + ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                End Try
            Next
            dstGetVideoResourcesListID.Dispose()
            adpGetVideoResourcesListID.Dispose()
            cmdGetVideoResourcesListID.Connection.Close()
            cmdGetVideoResourcesListID.Dispose()

        Catch ex As Exception
            MsgBox("ElvaRia Publisher could not delete file, Error : " + ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

        ' Each DELETE opens and closes cn around itself. OleDb binds ? placeholders by position,
        ' so the "@ID" name only labels the single value.
        Try
            Dim sqlRemoveDataVideo = "DELETE FROM CV_Videos WHERE ID = ?;"
            Dim sqlRemoveVideoChapter = "DELETE FROM CV_LearningObjectFiles WHERE LearningObjectID = ?;"
            Dim sqlRemoveVideoResources = "DELETE FROM CV_Resources WHERE VideoID = ?;"
            Dim cmdRemoveData As New OleDbCommand(sqlRemoveDataVideo, cn)
            cmdRemoveData.Parameters.AddWithValue("@ID", ID)
            cmdRemoveData.Connection.Open()
            cmdRemoveData.ExecuteNonQuery()
            cmdRemoveData.Connection.Close()
            cmdRemoveData.Dispose()

            Dim cmdRemoveChapter As New OleDbCommand(sqlRemoveVideoChapter, cn)
            cmdRemoveChapter.Parameters.AddWithValue("@ID", ID)
            cmdRemoveChapter.Connection.Open()
            cmdRemoveChapter.ExecuteNonQuery()
            cmdRemoveChapter.Connection.Close()
            cmdRemoveChapter.Dispose()

            Dim cmdRemoveResources As New OleDbCommand(sqlRemoveVideoResources, cn)
            cmdRemoveResources.Parameters.AddWithValue("@ID", ID)
            cmdRemoveResources.Connection.Open()
            cmdRemoveResources.ExecuteNonQuery()
            cmdRemoveResources.Connection.Close()
            cmdRemoveResources.Dispose()
            ' This is reached only if all three statements succeed. An exception in any of them
            ' skips the statements after it and leaves those tables untouched.
            RemoveLearningObjectByID = True
        Catch ex As Exception
            MsgBox("ElvaRia Publisher could not delete file, Error : " + ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        Finally
            ' cn is closed whether or not the deletes succeeded, so the caller gets it back
            ' closed.
            cn.Close()
        End Try

        ' The data source is told to drop the content for this ID even when the database deletes
        ' failed. Any exception from this call is discarded without a message.
        Try
            GetService(Of DirectLibraryDataSource).RemoveRecordContent(ID, ClkPackage.ObjectType.Video)
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Podcast counterpart of RemoveLearningObjectByID. It deletes only the linked resource files,
    ''' since there is no chapter file step. It then deletes the CV_Videos row, the
    ''' CV_PodcastEpisodes rows and the CV_Resources rows, and returns True only when all three
    ''' deletes succeed.
    ''' </summary>
    Private Function RemovePodcastByID(ByVal ID As Integer, ByVal videoTitle As String, ByVal cn As OleDbConnection, ByVal db As Database) As Boolean

        Try
            'Delete the resource file which link to podcast
            Dim sqlGetVideoResourcesListID = "SELECT ID, Filename FROM CV_Resources WHERE VideoID = ?;"
            Dim cmdGetVideoResourcesListID As New OleDbCommand(sqlGetVideoResourcesListID, cn)
            cmdGetVideoResourcesListID.Parameters.AddWithValue("@ID", ID)
            cmdGetVideoResourcesListID.CommandTimeout = 30
            Dim adpGetVideoResourcesListID As New OleDbDataAdapter
            Dim dstGetVideoResourcesListID As New DataSet
            Dim VideoResourcesrows As DataRowCollection
            Dim ResourceRow As DataRow

            adpGetVideoResourcesListID.SelectCommand = cmdGetVideoResourcesListID
            ' As in the video method, Fill manages the connection's open state itself.
            adpGetVideoResourcesListID.Fill(dstGetVideoResourcesListID, "Resources")
            VideoResourcesrows = dstGetVideoResourcesListID.Tables("Resources").Rows
            For Each ResourceRow In VideoResourcesrows
                Try
                    ' Same naming rule as for video resources: row ID followed by the stored file
                    ' name under DataPath & "Resources\".
                    If System.IO.File.Exists(DataPath & "Resources\" & ResourceRow("ID") & ResourceRow("Filename")) Then
                        System.IO.File.SetAttributes(DataPath & "Resources\" & ResourceRow("ID") & ResourceRow("Filename"), System.IO.FileAttributes.Normal)
                        System.IO.File.Delete(DataPath & "Resources\" & ResourceRow("ID") & ResourceRow("Filename"))
                    End If


                Catch ex As Exception
                    MsgBox("ElvaRia Publisher could not delete file, Error : " + ex.Message, MsgBoxStyle.Exclamation, Me.Text)
                End Try
            Next
            dstGetVideoResourcesListID.Dispose()
            adpGetVideoResourcesListID.Dispose()
            cmdGetVideoResourcesListID.Connection.Close()
            cmdGetVideoResourcesListID.Dispose()

        Catch ex As Exception
            MsgBox("ElvaRia Publisher could not delete file, Error : " + ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try

        ' Same open/execute/close pattern. A failure in any statement skips those after it, and
        ' the message is shown once.
        Try
            Dim sqlRemoveDataVideo = "DELETE FROM CV_Videos WHERE ID = ?;"
            Dim sqlRemoveData = "DELETE FROM CV_PodcastEpisodes WHERE VideoID = ?;"
            Dim sqlRemoveDataResource = "DELETE FROM CV_Resources WHERE VideoID = ?;"
            Dim cmdRemoveDataVideo As New OleDbCommand(sqlRemoveDataVideo, cn)
            cmdRemoveDataVideo.Parameters.AddWithValue("@ID", ID)
            cmdRemoveDataVideo.Connection.Open()
            cmdRemoveDataVideo.ExecuteNonQuery()
            cmdRemoveDataVideo.Connection.Close()
            cmdRemoveDataVideo.Dispose()

            Dim cmdRemoveData As New OleDbCommand(sqlRemoveData, cn)
            cmdRemoveData.Parameters.AddWithValue("@ID", ID)
            cmdRemoveData.Connection.Open()
            cmdRemoveData.ExecuteNonQuery()
            cmdRemoveData.Connection.Close()
            cmdRemoveData.Dispose()

            Dim cmdRemoveDataResource As New OleDbCommand(sqlRemoveDataResource, cn)
            cmdRemoveDataResource.Parameters.AddWithValue("@ID", ID)
            cmdRemoveDataResource.Connection.Open()
            cmdRemoveDataResource.ExecuteNonQuery()
            cmdRemoveDataResource.Connection.Close()
            cmdRemoveDataResource.Dispose()
            RemovePodcastByID = True
        Catch ex As Exception
            MsgBox("ElvaRia Publisher could not delete file, Error : " + ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        Finally
            cn.Close()
        End Try

        Try
            ' The record is dropped as a Podcast object type here, and any exception is again
            ' discarded.
            GetService(Of DirectLibraryDataSource).RemoveRecordContent(ID, ClkPackage.ObjectType.Podcast)
        Catch
        End Try
    End Function

    ''' <summary>
    ''' Formats a count of seconds as hh:mm:ss with at least two digits per field. For 3725, sec is
    ''' 5 and (3725-5)/60 is 62, so min is 2 and hr is (62-2)/60 = 1, giving "01:02:05". Hours are
    ''' not capped, so 360000 seconds gives "100:00:00".
    ''' </summary>
    Private Function TimeNotation(ByVal seconds As Integer) As String
        Try
            Dim sec As Integer
            Dim min As Integer
            Dim hr As Integer
            sec = seconds Mod 60
            ' Subtracting sec first makes the division exact, so the Double that / produces
            ' converts to Integer with no rounding.
            min = (((seconds - sec) / (60)) Mod 60)
            hr = ((((seconds - sec) / 60 - min) / 60))
            Dim tsec As String = sec.ToString
            Dim tmin As String = min.ToString
            TimeNotation = (hr.ToString.PadLeft(2, "0") & ":" & tmin.PadLeft(2, "0") & ":" & tsec.PadLeft(2, "0"))
        Catch ex As Exception
            ' Any exception during formatting yields a zero clock string instead of propagating.
            TimeNotation = "00:00:00"
        End Try
    End Function


    ''' <summary>
    ''' Commits a renamed video resource. When browsing a CLK package, the change goes only to the
    ''' in-memory CLKFileItem and the package rename call. Otherwise the new title goes to the data
    ''' source.
    ''' </summary>
    Private Sub VideoResources_AfterLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs) Handles videoResourcesListView.AfterLabelEdit
        ' We are browsing View so don't update anything in DB
        If TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK Then
            ' e.Label is Nothing when the user cancels or leaves the text unchanged, and the empty
            ' check treats that like an empty title.
            Dim newTitle As String = e.Label
            Dim fileItem As CLKFileItem = CType(videoResourcesListView.SelectedItems(0).Tag, CLKFileItem)
            If Not IsNothing(fileItem) AndAlso Not String.IsNullOrEmpty(newTitle) Then
                fileItem.Title = newTitle
            End If
            ' The label edit is reverted whenever RenameCLKResourceTitle returns True. The package
            ' passed in comes from the tree's selected node, not from _browsingObject.
            e.CancelEdit = RenameCLKResourceTitle(CType(libraryTreeView.SelectedNode.Tag, ElvaRia.Components.CommonFolder.CLK), fileItem)
            Exit Sub
        End If

        Dim resourceId As Integer = GetFirstSelectedItemId(videoResourcesListView)
        Dim newResTitle As String = GetLabelContent(e)

        ' An empty title is refused by cancelling the edit, so the list item keeps its old text.
        If String.IsNullOrEmpty(newResTitle) Then
            e.CancelEdit = True
            Exit Sub
        End If

        Dim lds = GetService(Of DirectLibraryDataSource)()
        ' The write is skipped when the title matches what the data source already holds. If
        ' UpdateResourceTitle throws, a message is shown but the edit is not cancelled, so the
        ' list keeps the typed title.
        If lds.IsResourceTitleChanged(resourceId, newResTitle) Then
            Try
                lds.UpdateResourceTitle(resourceId, newResTitle)

            Catch ex As Exception
                MsgBox(String.Format("This resource could not be located in ElvaRia. It may have been recently removed by another ElvaRia Publisher user.{0}" & vbCrLf & "Error: {1}", vbCr, ex.Message), MsgBoxStyle.Exclamation, Me.Text)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Audio counterpart of the video handler. In database mode it also rejects a non-positive id
    ''' before touching the data source.
    ''' </summary>
    Private Sub AudioResources_AfterLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs) Handles audioResourcesListView.AfterLabelEdit
        ' We are browsing View so don't update anything in DB
        If TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK Then
            Dim newTitle As String = e.Label
            Dim fileItem As CLKFileItem = CType(audioResourcesListView.SelectedItems(0).Tag, CLKFileItem)
            If Not IsNothing(fileItem) AndAlso Not String.IsNullOrEmpty(newTitle) Then
                fileItem.Title = newTitle
            End If
            e.CancelEdit = RenameCLKResourceTitle(CType(libraryTreeView.SelectedNode.Tag, ElvaRia.Components.CommonFolder.CLK), fileItem)
            Exit Sub
        End If

        Dim resourceId As Integer = GetFirstSelectedItemId(audioResourcesListView)
        Dim newResTitle As String = GetLabelContent(e)

        ' A non-positive id from GetFirstSelectedItemId or an empty title cancels the edit without
        ' any database call.
        If resourceId <= 0 OrElse String.IsNullOrEmpty(newResTitle) Then
            e.CancelEdit = True
            Exit Sub
        End If

        Dim lds = GetService(Of DirectLibraryDataSource)()
        If lds.IsResourceTitleChanged(resourceId, newResTitle) Then
            Try
                lds.UpdateResourceTitle(resourceId, newResTitle)

            Catch ex As Exception
                MsgBox(String.Format("This resource could not be located in ElvaRia. It may have been recently removed by another ElvaRia Publisher user.{0}" & vbCrLf & "Error: {1}", vbCr, ex.Message), MsgBoxStyle.Exclamation, Me.Text)
            End Try

        End If
    End Sub

    ''' <summary>
    ''' Image resource renames have no CLK branch. Every edit goes through the data source path with
    ''' the same id and title checks.
    ''' </summary>
    Private Sub ImageResources_AfterLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs) Handles imageResourcesListView.AfterLabelEdit
        Dim resourceId As Integer = GetFirstSelectedItemId(imageResourcesListView)
        Dim newResTitle As String = GetLabelContent(e)

        If resourceId <= 0 OrElse String.IsNullOrEmpty(newResTitle) Then
            e.CancelEdit = True
            Exit Sub
        End If

        Dim lds = GetService(Of DirectLibraryDataSource)()
        If lds.IsResourceTitleChanged(resourceId, newResTitle) Then
            Try
                lds.UpdateResourceTitle(resourceId, newResTitle)

            Catch ex As Exception
                MsgBox(String.Format("This resource could not be located in ElvaRia. It may have been recently removed by another ElvaRia Publisher user.{0}" & vbCrLf & "Error: {1}", vbCr, ex.Message), MsgBoxStyle.Exclamation, Me.Text)
            End Try

        End If

    End Sub


    ''' <summary>
    ''' The learning-object resource list follows the same database-only rename path as the image
    ''' list.
    ''' </summary>
    Private Sub LOResources_AfterLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs) Handles loResourcesListView.AfterLabelEdit

        Dim resourceId As Integer = GetFirstSelectedItemId(loResourcesListView)
        Dim newResTitle As String = GetLabelContent(e)

        If resourceId <= 0 OrElse String.IsNullOrEmpty(newResTitle) Then
            e.CancelEdit = True
            Exit Sub
        End If

        Dim lds = GetService(Of DirectLibraryDataSource)()
        If lds.IsResourceTitleChanged(resourceId, newResTitle) Then
            Try
                lds.UpdateResourceTitle(resourceId, newResTitle)

            Catch ex As Exception
                MsgBox(String.Format("This resource could not be located in ElvaRia. It may have been recently removed by another ElvaRia Publisher user.{0}" & vbCrLf & "Error: {1}", vbCr, ex.Message), MsgBoxStyle.Exclamation, Me.Text)
            End Try

        End If

    End Sub

    ''' <summary>
    ''' Maps a file extension, including its leading dot and compared case-insensitively, to a
    ''' readable type description. Unlisted extensions lose their first character and are
    ''' upper-cased, so ".zip" becomes "ZIP File".
    ''' </summary>
    Private Function DetermineFileType(ByVal str As String) As String

        str = str.ToLower
        If str = ".pdf" Then
            DetermineFileType = "Adobe Acrobat Document"
        ElseIf str = ".doc" Then
            DetermineFileType = "Microsoft Word Document"
        ElseIf str = ".docx" Then
            DetermineFileType = "Microsoft Word Document"
        ElseIf str = ".xls" Then
            DetermineFileType = "Microsoft Excel Worksheet"
        ElseIf str = ".xlsx" Then
            DetermineFileType = "Microsoft Excel Worksheet"
        ElseIf str = ".ppt" Then
            DetermineFileType = "Microsoft PowerPoint Presentation"
        ElseIf str = ".pptx" Then
            DetermineFileType = "Microsoft PowerPoint Presentation"
        ElseIf str = ".swf" Then
            DetermineFileType = "Shockwave Media File"
        ElseIf str = ".txt" Then
            DetermineFileType = "Text File"
        ElseIf str = ".exe" Then
            DetermineFileType = "Application Resource"
        ElseIf str = ".jpg" Or str = ".jpeg" Then
            DetermineFileType = "JPEG Image File"
        ElseIf str = ".gif" Then
            DetermineFileType = "GIF Image File"
        ElseIf str = ".bmp" Then
            DetermineFileType = "Bitmap Image File"
        ElseIf str = ".htm" Or str = ".html" Then
            DetermineFileType = "Web Resource"
        Else
            Try
                ' An empty string makes Remove throw, which is the only path to "Unknown File
                ' Type".
                DetermineFileType = str.Remove(0, 1).ToUpper + " File"
            Catch ex As Exception
                DetermineFileType = "Unknown File Type"
            End Try
        End If

    End Function

    ''' <summary>
    ''' Maps an extension, compared case-insensitively, to an index from 0 to 7. Old and new Office
    ''' formats share a slot, so ".doc" and ".docx" both give 1. Every other extension gives 7,
    ''' including the image and HTML types that DetermineFileType names.
    ''' </summary>
    Private Function GetResourceImageIndex(ByVal extension As String) As Integer

        extension = extension.ToLower
        If extension = ".pdf" Then
            GetResourceImageIndex = 0
        ElseIf extension = ".doc" Then
            GetResourceImageIndex = 1
        ElseIf extension = ".docx" Then
            GetResourceImageIndex = 1
        ElseIf extension = ".xls" Then
            GetResourceImageIndex = 2
        ElseIf extension = ".xlsx" Then
            GetResourceImageIndex = 2
        ElseIf extension = ".ppt" Then
            GetResourceImageIndex = 3
        ElseIf extension = ".pptx" Then
            GetResourceImageIndex = 3
        ElseIf extension = ".exe" Then
            GetResourceImageIndex = 4
        ElseIf extension = ".swf" Then
            GetResourceImageIndex = 5
        ElseIf extension = ".txt" Then
            GetResourceImageIndex = 6
        Else
            GetResourceImageIndex = 7

        End If

    End Function

    ''' <summary>
    ''' Handles the save menu item. When browsing a CLK package, it copies the file out of the
    ''' package's folder. Otherwise it passes the selected item's Tag, as an Integer resource id, to
    ''' the SaveResource overload.
    ''' </summary>
    Private Sub SaveResource(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveResourceMenuItem.Click
        If TypeOf _browsingObject Is ElvaRia.Components.CommonFolder.CLK Then

            Dim currentCLK As ElvaRia.Components.CommonFolder.CLK = CType(_browsingObject, ElvaRia.Components.CommonFolder.CLK)
            Dim resourcePath As String
            ' The file comes from the first selected item of the video resources list. Its Path is
            ' resolved against the folder part of the package's BaseUrl.
            Dim fileItem As CLKFileItem = CType(videoResourcesListView.SelectedItems(0).Tag, CLKFileItem)
            resourcePath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(currentCLK.BaseUrl), fileItem.Path)

            Try
                Dim FileTypeStr As String = DetermineFileType(System.IO.Path.GetExtension(resourcePath))
                ' "Unknown File Type" only arises for a path with no extension. It is blanked so
                ' the filter label does not show that text.
                If FileTypeStr = "Unknown File Type" Then
                    FileTypeStr = ""
                End If

                Dim saver As New SaveFileDialog
                ' For ".pdf" the filter becomes "Adobe Acrobat Document (.pdf)|*.pdf|All Files
                ' (*.*)|*.*", and the first pair is the one selected by default.
                saver.Filter = FileTypeStr + " (" + System.IO.Path.GetExtension(resourcePath) + ")|*" + System.IO.Path.GetExtension(resourcePath) + "|All Files (*.*)|*.*"
                saver.FileName = FilterIllegalCharacters(fileItem.Title)
                If saver.ShowDialog = DialogResult.OK Then
                    Cursor = Cursors.WaitCursor
                    Try
                        ' Overwrite is True because the dialog asks about replacing an existing
                        ' file by default. This inner Catch keeps a copy failure from skipping the
                        ' cursor reset below.
                        System.IO.File.Copy(resourcePath, saver.FileName, True)
                    Catch ex As Exception
                        MsgBox(String.Format("ElvaRia Publisher encountered an error save resources.{0}" + vbCrLf + "Error: {1}", vbCrLf, ex.Message), MsgBoxStyle.Exclamation, Me.Text)
                    End Try
                    Cursor = Cursors.Default
                End If
            Catch ex As Exception

                ' The outer message depends on whether the source file exists. If it is present,
                ' the failure is reported as a problem opening it. If it is absent, a generic save
                ' error with the help link is shown.
                If System.IO.File.Exists(resourcePath) Then
                    MsgBox(String.Format("Cannot open the specified resource file. The application used to open this file may not be installed on this computer.{0}" + vbCrLf + _
                            "Resource file name: {1}{2}" + vbCrLf + "Error: {3}{4}" + vbCrLf + "Please contact your system administrator", _
                            vbCr, _
                            If(Not IsNothing(resourcePath), resourcePath, "not available"), vbCr, ex.Message, vbCr), MsgBoxStyle.Exclamation, Me.Text)
                Else
                    MsgBox(String.Format("ElvaRia Publisher encountered an error save resources.{0}" + vbCrLf + "Error: {1}{2}" + vbCrLf + "Resource name: {3}{4}" + vbCrLf + _
                                        "For more information please visit {5}", _
                                        vbCr, ex.Message, vbCr, resourcePath, vbCr, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Exclamation, Me.Text)
                End If
            End Try
        Else
            Try
                ' In database mode the Tag holds the resource id. A non-numeric Tag or an empty
                ' selection throws here, and the Catch reports it.
                SaveResource(CInt(videoResourcesListView.SelectedItems(0).Tag))
            Catch ex As Exception
                MsgBox(String.Format("ElvaRia Publisher encountered an error save resources.{0}" + vbCrLf + "Error: {1}", vbCr, ex.Message), MsgBoxStyle.Exclamation, Me.Text)
            End Try
        End If
    End Sub


End Class
