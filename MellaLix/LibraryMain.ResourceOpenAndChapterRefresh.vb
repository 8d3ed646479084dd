' Handles the library form's actions on resource and chapter lists: removing a resource, renaming
' chapters or image files in place, opening a resource file through the shell, and reloading
' chapter lists. Several handlers branch on whether _browsingObject is a CLK. In that case they
' work on the CLK objects held in each item's Tag. Otherwise they treat the Tag as an id and
' resolve it through the DirectLibraryDataSource service. When that service is missing,
' GetClkResource and the video RefreshChapters query the CV_ tables directly over OleDb. Resource
' files outside CLK mode are located as DataPath & "Resources\" & id & extension, and the chapter
' refresh methods end by showing the add-chapter label for an empty list and enabling the chapter
' controls.
Imports System.Data.OleDb
Imports ElvaRia
Imports ElvaRia.Components
Imports ElvaRia.Components.CommonFolder
Imports System.IO
Imports ElvaRia.PlayerComponent
Imports AxSHDocVw
Imports FenviNor
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports ElvaRia.Library.LibraryBusinessLogic
Imports ElvaRia.Library
Imports ElvaRia.Library.Components
Imports ElvaRia.Data.Local
Imports System.Security.Cryptography
Imports ElvaRia.Data
Imports ElvaRia.CvControls.Interfaces
Imports ElvaRia.Exchange.Components
Imports ElvaRia.Components.ProfileManager
Imports ElvaRia.Library.FileHandler
Imports ElvaRia.Library.LibraryBusinessLogic.FileTypes

Partial Public Class LibraryMain
    Inherits Form

    ''' <summary>
    ''' Each Remove variant passes its own resource list and add-resource label to
    ''' RemoveResourceFromLibrary.
    ''' </summary>
    Private Sub RemoveResource()
        Dim listview = videoResourcesListView
        Dim label = addResourceLabel
        Dim datasource = Me.GetService(Of DirectLibraryDataSource)()
        Try
            ' Any exception from the removal is logged under this method's fixed identifier and
            ' not shown to the user, so the form stays usable after a failed removal.
            RemoveResourceFromLibrary(datasource, listview, label)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{3A36A5C1-FE2C-4A52-A6F9-D77B0C3E98AF}")
        End Try
    End Sub

    ''' <summary>
    ''' Audio counterpart of RemoveResource. The Remove variants differ only in the list view, the
    ''' label and the log identifier, so a change to the removal flow itself belongs in
    ''' RemoveResourceFromLibrary.
    ''' </summary>
    Private Sub AudioRemoveResource()
        Dim listview = audioResourcesListView
        Dim label = audioAddResourceLabel
        Dim datasource = Me.GetService(Of DirectLibraryDataSource)()
        Try
            RemoveResourceFromLibrary(datasource, listview, label)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{9743695F-FFFF-49A4-AAC1-9C0C1100DCB9}")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the image resource list and its label.
    ''' </summary>
    Private Sub ImageRemoveResource()
        Dim listview = imageResourcesListView
        Dim label = imageAddResourceLabel
        Dim datasource = Me.GetService(Of DirectLibraryDataSource)()
        Try
            RemoveResourceFromLibrary(datasource, listview, label)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{CF0C64D7-2D50-46D0-954A-2A31A97C8A9A}")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the lo resource list and its label.
    ''' </summary>
    Private Sub LORemoveResource()
        Dim listview = loResourcesListView
        Dim label = loAddResourceLabel
        Dim datasource = Me.GetService(Of DirectLibraryDataSource)()
        Try
            RemoveResourceFromLibrary(datasource, listview, label)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{D3BD04E8-6FED-4191-BF70-2363743F21E4}")
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern for the podcast resource list and its label.
    ''' </summary>
    Private Sub RemovePodcastResource()
        Dim listview = podcastResourceListView
        Dim label = podcastAddResourceLabel
        Dim datasource = Me.GetService(Of DirectLibraryDataSource)()
        Try
            RemoveResourceFromLibrary(datasource, listview, label)
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{B63D8547-423F-45AC-A1C5-E821EF44E79D}")
        End Try
    End Sub

    ''' <summary>
    ''' This Handles all 'successful' Model changes, dispatched from the user inputting
    ''' a new chapter name on the UI.
    ''' </summary>
    Private Sub Chapters_AfterLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs) Handles chaptersListView.AfterLabelEdit
        ' In CLK mode the CLKChapter in the selected item's Tag is renamed in memory first.
        ' RenameCLKChapterTitle's result then goes straight into CancelEdit, so a True return
        ' reverts the label on screen.
        If TypeOf _browsingObject Is CLK Then
            Dim label = e.Label
            ' Assumes one item is selected during the edit and that its Tag holds a CLKChapter in
            ' this mode.
            Dim chapter = DirectCast(chaptersListView.SelectedItems(0).Tag, CLKChapter)
            ' e.Label is Nothing when the user leaves the text unchanged. In that case the title
            ' is kept, but RenameCLKChapterTitle is still called.
            If chapter IsNot Nothing AndAlso Not String.IsNullOrEmpty(label) Then chapter.Title = label
            e.CancelEdit = RenameCLKChapterTitle(DirectCast(libraryTreeView.SelectedNode.Tag, CLK), chapter, chaptersListView)
        Else
            ' Outside CLK mode the selected item identifies the chapter by its database id, and
            ' the label text comes from GetLabelContent.
            Dim chapterIdInVideoDB = GetFirstSelectedItemId(chaptersListView)
            Dim label = GetLabelContent(e)

            ' An id of zero or less, or an empty label, rejects the edit. For example, id 0 with
            ' label "Intro" sets CancelEdit and the list keeps its old text.
            If chapterIdInVideoDB <= 0 OrElse String.IsNullOrEmpty(label) Then
                e.CancelEdit = True
                Return
            End If

            Dim datasource = Me.GetService(Of DirectLibraryDataSource)()

            ' The update runs only when the stored title differs from the new one. If the update
            ' throws, CancelEdit restores the old text so the list matches what is stored, and the
            ' exception is not logged.
            If datasource.IsVideoChapterTitleChanged(chapterIdInVideoDB, label) Then
                Try
                    datasource.UpdateVideoChapterTitle(chapterIdInVideoDB, label)
                Catch ex As Exception
                    e.CancelEdit = True
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' This Handles all 'successful' Model changes, dispatched from the user inputting
    ''' a new chapter name on the UI.
    ''' </summary>
    Private Sub AudioChapters_AfterLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs) Handles audioChaptersListView.AfterLabelEdit
        ' Mirrors Chapters_AfterLabelEdit for the audio chapter list, using the audio title check
        ' and update. Keep the two handlers in step when changing either.
        If TypeOf _browsingObject Is CLK Then
            Dim label = e.Label
            Dim chapter = DirectCast(audioChaptersListView.SelectedItems(0).Tag, CLKChapter)
            If chapter IsNot Nothing AndAlso Not String.IsNullOrEmpty(label) Then chapter.Title = label
            e.CancelEdit = RenameCLKChapterTitle(DirectCast(libraryTreeView.SelectedNode.Tag, CLK), chapter, audioChaptersListView)
        Else
            Dim chapterIdInAudioDB = GetFirstSelectedItemId(audioChaptersListView)
            Dim label = GetLabelContent(e)

            ' Same rejection rule as the video handler: a non-positive id or empty label cancels
            ' the edit.
            If chapterIdInAudioDB <= 0 OrElse String.IsNullOrEmpty(label) Then
                e.CancelEdit = True
                Return
            End If

            Dim datasource = Me.GetService(Of DirectLibraryDataSource)()

            ' A failed update cancels the edit so the displayed title stays equal to the stored
            ' one.
            If datasource.IsAudioChapterTitleChanged(chapterIdInAudioDB, label) Then
                Try
                    datasource.UpdateAudioChapterTitle(chapterIdInAudioDB, label)
                Catch ex As Exception
                    e.CancelEdit = True
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the same reject, compare, then update flow as the chapter handlers, but has no CLK
    ''' branch, so image files are always renamed through the data source by id.
    ''' </summary>
    Private Sub ImageFiles_AfterLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs) Handles imageFilesListView.AfterLabelEdit
        Dim imageFileId = GetFirstSelectedItemId(imageFilesListView)
        Dim label = GetLabelContent(e)

        If imageFileId <= 0 OrElse String.IsNullOrEmpty(label) Then
            e.CancelEdit = True
            Return
        End If

        Dim datasource = Me.GetService(Of DirectLibraryDataSource)()

        If datasource.IsImageFileTitleChanged(imageFileId, label) Then
            Try
                datasource.UpdateImageFileTitle(imageFileId, label)
            Catch ex As Exception
                e.CancelEdit = True
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Bound both to double-clicking the video resource list and to the Open Resource menu item, so
    ''' both gestures share one path.
    ''' </summary>
    Private Sub VideoResources_DblClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles videoResourcesListView.DoubleClick, OpenResourceMenuItem.Click
        Dim resourcePath As String = Nothing
        If TypeOf _browsingObject Is CLK Then
            Dim clk = CType(_browsingObject, CLK)
            Dim resource = DirectCast(videoResourcesListView.SelectedItems(0).Tag, CLKFileItem)
            ' The CLK resource path is resolved against the directory of the CLK's BaseUrl. For
            ' example, BaseUrl C:\pkgs\a\pkg.xml and Path res\x.pdf give C:\pkgs\a\res\x.pdf. If
            ' resource.Path is rooted, Path.Combine returns it unchanged.
            resourcePath = Path.Combine(Path.GetDirectoryName(clk.BaseUrl), resource.Path)
        Else
            Dim selectedResourceId = GetFirstSelectedItemId(videoResourcesListView)
            ' Unlike the audio, lo and image handlers, this one checks the id and the lookup
            ' result and returns silently on either.
            If selectedResourceId <= 0 Then
                Return
            End If
            Dim datasource = Me.GetService(Of DirectLibraryDataSource)()
            Dim resource = GetClkResource(selectedResourceId, datasource)
            If resource Is Nothing Then
                Return
            End If
            ' No separator is inserted after DataPath, so it must end with one. For example,
            ' DataPath C:\Data\, ID 12 and Extension .pdf give C:\Data\Resources\12.pdf.
            resourcePath = String.Format("{0}Resources\{1}{2}", DataPath, resource.ID, resource.Extension)
        End If
        Try
            ' Starting a document path opens it with the application the shell associates with its
            ' extension.
            Process.Start(resourcePath)
        Catch ex As Exception
            ' File.Exists separates the two failure cases. An existing file means no application
            ' could open it, while a missing file gets a message that shows the path and the help
            ' link.
            If File.Exists(resourcePath) Then
                MsgBox(String.Format("Cannot open the specified resource file. The application used to open this file may not be installed on this computer.{0}" & vbCrLf & _
                                "Error: {1}{2}" & vbCrLf & _
                                "Please contact your system administrator", vbCr, ex.Message, vbCr), MsgBoxStyle.Exclamation, Me.Text)
            Else
                MsgBox(String.Format("ElvaRia Publisher detected an error to open specified resource file.{0}" & vbCrLf & _
                                 "Error: {1}{2}" & vbCrLf & _
                                "Resource file: {3}{4}" & vbCrLf & _
                                "For more information please visit {5}", vbCr, ex.Message, vbCr, resourcePath, vbCr, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Exclamation, Me.Text)

            End If
        End Try
    End Sub

    ''' <summary>
    ''' Get resource information from CV_Resources table.
    ''' </summary>
    Private Function GetClkResource(ByVal resourceId As Integer, ByVal datasource As ILibraryDataSource) As ClkPackage.Resource
        Dim resource As ClkPackage.Resource = Nothing

        ' With no data source, the row is read through a new OleDb connection. Any failure is
        ' logged and Nothing is returned, including no matching row, because Rows(0) throws on an
        ' empty table.
        If datasource Is Nothing Then
            Dim clkDB As OleDbConnection = Nothing
            Try
                Dim queryString As String = "SELECT * FROM CV_Resources WHERE ID = ?;"
                Dim db As Database = New Database()

                clkDB = db.GetConnection()

                Dim resourceCmd = New OleDbCommand(queryString, clkDB)
                ' OleDb binds ? placeholders by position, so the parameter name is only a label
                ' and the order of AddWithValue calls must match the query.
                resourceCmd.Parameters.AddWithValue("@ID", resourceId)
                resourceCmd.CommandTimeout = 30
                Dim resourceAdapter = New OleDbDataAdapter() With {.SelectCommand = resourceCmd}
                Dim resourceSet = New DataSet()

                resourceAdapter.Fill(resourceSet, "Resources")
                Dim resourceTable As DataTable = resourceSet.Tables("Resources")
                Dim row As DataRow = resourceTable.Rows(0)

                resource = New ClkPackage.Resource() With { _
                 .ID = row("ID"), _
                 .Extension = row("Filename") _
                }
                resourceTable.Clear()

                resourceTable.Dispose()
                resourceSet.Dispose()
                resourceAdapter.Dispose()
                resourceCmd.Connection.Dispose()
                resourceCmd.Dispose()
            Catch ex As Exception
                Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{FAB7A933-D140-4CFB-B540-F4A38D09D1FD}")
            Finally
                ' The Finally block closes the connection whether or not the read succeeded. clkDB
                ' stays Nothing if GetConnection itself failed.
                If clkDB IsNot Nothing Then
                    clkDB.Close()
                End If
            End Try
        Else
            ' With a data source, the lookup is delegated entirely to GetResourceInfo.
            resource = datasource.GetResourceInfo(resourceId)
        End If

        Return resource
    End Function

    ''' <summary>
    ''' Follows the same CLK and data-source path building as VideoResources_DblClick. Outside CLK
    ''' mode the Tag is cast to Integer and looked up without an id or null check.
    ''' </summary>
    Private Sub AudioResources_DblClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles audioResourcesListView.DoubleClick
        Dim resourcePath As String = Nothing
        ' The outer Try ends the handler with no message on any failure before Process.Start, such
        ' as no selected item or a failed lookup.
        Try
            If TypeOf _browsingObject Is CLK Then
                Dim clk = CType(_browsingObject, CLK)
                Dim resource = DirectCast(audioResourcesListView.SelectedItems(0).Tag, CLKFileItem)
                resourcePath = Path.Combine(Path.GetDirectoryName(clk.BaseUrl), resource.Path)
            Else
                Dim resourceId As Integer = CType(audioResourcesListView.SelectedItems(0).Tag, Integer)
                Dim datasource = Me.GetService(Of DirectLibraryDataSource)()
                Dim resource = datasource.GetResourceInfo(resourceId)
                resourcePath = String.Format("{0}Resources\{1}{2}", DataPath, resource.ID, resource.Extension)
            End If
            Try
                Process.Start(resourcePath)
            Catch ex As Exception
                If File.Exists(resourcePath) Then
                    MsgBox(String.Format("Cannot open the specified resource file. The application used to open this file may not be installed on this computer.{0}" & vbCrLf & _
                                    "Error: {1}{2}" & vbCrLf & _
                                    "Please contact your system administrator", vbCr, ex.Message, vbCr), MsgBoxStyle.Exclamation, Me.Text)
                Else
                    ' Unlike the video handler, this message does not include the resource path.
                    MsgBox(String.Format("Cannot find the select resource file. Error: -1802{0}" & vbCrLf & _
                                     "Error: {1}{2}" & vbCrLf & _
                                    "For more information please visit {3}", vbCr, ex.Message, vbCr, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Exclamation, Me.Text)

                End If
            End Try
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Has no CLK branch, so lo resources are always resolved by id through the data source. Errors
    ''' before Process.Start are dropped by the outer Try.
    ''' </summary>
    Private Sub LOResources_DblClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles loResourcesListView.DoubleClick
        Try
            Dim resourceId As Integer = CType(loResourcesListView.SelectedItems(0).Tag, Integer)
            Dim datasource = Me.GetService(Of DirectLibraryDataSource)()
            Dim resource = datasource.GetResourceInfo(resourceId)
            Dim resourcePath As String = String.Format("{0}Resources\{1}{2}", DataPath, resource.ID, resource.Extension)
            Try
                Process.Start(resourcePath)
            Catch ex As Exception
                If File.Exists(resourcePath) Then
                    MsgBox(String.Format("Cannot open the specified resource file. The application used to open this file may not be installed on this computer.{0}" & vbCrLf & _
                                    "Error: {1}{2}" & vbCrLf & _
                                    "Please contact your system administrator", vbCr, ex.Message, vbCr), MsgBoxStyle.Exclamation, Me.Text)
                Else
                    MsgBox(String.Format("Cannot find the select resource file. Error: -1802{0}" & vbCrLf & _
                                     "Error: {1}{2}" & vbCrLf & _
                                    "For more information please visit {3}", vbCr, ex.Message, vbCr, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Exclamation, Me.Text)

                End If
            End Try
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as LOResources_DblClick, applied to the image resource list.
    ''' </summary>
    Private Sub ImageResources_DblClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles imageResourcesListView.DoubleClick
        Try
            Dim resourceId As Integer = CType(imageResourcesListView.SelectedItems(0).Tag, Integer)
            Dim datasource = Me.GetService(Of DirectLibraryDataSource)()
            Dim resource = datasource.GetResourceInfo(resourceId)
            Dim resourcePath As String = String.Format("{0}Resources\{1}{2}", DataPath, resource.ID, resource.Extension)
            Try
                Process.Start(resourcePath)
            Catch ex As Exception
                If File.Exists(resourcePath) Then
                    MsgBox(String.Format("Cannot open the specified resource file. The application used to open this file may not be installed on this computer.{0}" & vbCrLf & _
                                    "Error: {1}{2}" & vbCrLf & _
                                    "Please contact your system administrator", vbCr, ex.Message, vbCr), MsgBoxStyle.Exclamation, Me.Text)
                Else
                    MsgBox(String.Format("Cannot find the select resource file. Error: -1802{0}" & vbCrLf & _
                                     "Error: {1}{2}" & vbCrLf & _
                                    "For more information please visit {3}", vbCr, ex.Message, vbCr, ElvaRia.Resources.HelpSupport), MsgBoxStyle.Exclamation, Me.Text)

                End If
            End Try
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the video chapter list for one video id. It uses the data source's in-memory rows
    ''' when available and otherwise queries CV_VideoChapters directly.
    ''' </summary>
    Private Sub RefreshChapters(ByVal vidId As Integer)
        Try
            Dim datasource = Me.GetService(Of DirectLibraryDataSource)()
            If datasource Is Nothing Then
                Dim db As Database = New Database()

                Dim clkDB As OleDbConnection = db.GetConnection()

                chaptersListView.Items.Clear()

                ' Rows come back ordered by ChapterNumber, with a single positional parameter
                ' bound to VideoID.
                Dim chapterQueryString As String = "SELECT * FROM CV_VideoChapters WHERE VideoID=? ORDER BY ChapterNumber;"
                Dim chapterCmd As New OleDbCommand(chapterQueryString, clkDB)
                chapterCmd.Parameters.AddWithValue("@VideoID", vidId)
                chapterCmd.CommandTimeout = 30

                Dim chapterAdapter As New OleDbDataAdapter
                chapterAdapter.SelectCommand = chapterCmd

                Dim chapterSet As New DataSet
                chapterAdapter.Fill(chapterSet, "Chapters")

                Dim chapterTable As DataTable
                chapterTable = chapterSet.Tables("Chapters")

                Dim row As DataRow
                Dim count As Integer = 0

                For Each row In chapterTable.Rows
                    chaptersListView.Items.Add(row("ChapterTitle").ToString)
                    ' count is the index of the item just added. It ends as the row count, which
                    ' decides the label's visibility below. The Tag holds the id as a string here
                    ' but as the row's ID value in the data-source branch, so code that reads Tags
                    ' sees either form.
                    chaptersListView.Items(count).Tag = row("ID").ToString
                    chaptersListView.Items(count).ImageIndex = 1
                    ' The second column shows ChapterTime formatted by TimeNotation.
                    chaptersListView.Items(count).SubItems.Add(TimeNotation(row("ChapterTime")))
                    count += 1
                Next

                ' An empty result shows the add-chapter hint. The chapter controls are enabled in
                ' both cases.
                If count = 0 Then
                    lblAddChapter.Visible = True
                Else
                    lblAddChapter.Visible = False
                End If

                chaptersListView.Enabled = True
                addChapterButton.Enabled = True
                removeChapterButton.Enabled = True
                SubtitleButton.Enabled = True

                chapterTable.Clear()
                chapterSet.Dispose()
                chapterAdapter.Dispose()
                chapterCmd.Connection.Dispose()
                chapterCmd.Dispose()
                clkDB.Close()
            Else
                ' ThenBy ID gives a fixed order to chapters that share a ChapterNumber. The direct
                ' query orders only by ChapterNumber.
                Dim chapters = datasource.RawData.CV_VideoChapters.Where(Function(chapterRow) chapterRow.VideoID = vidId).OrderBy(Function(chapterRow) chapterRow.ChapterNumber).ThenBy(Function(chapterRow) chapterRow.ID).Select(Function(chapterRow) chapterRow)
                chaptersListView.Items.Clear()

                For Each chapter In chapters
                    Dim chapterItem = New ListViewItem() With {.Text = chapter.ChapterTitle, .Tag = chapter.ID, .ImageIndex = 1}
                    chapterItem.SubItems.Add(TimeNotation(chapter.ChapterTime))
                    chaptersListView.Items.Add(chapterItem)
                Next

                ' Visibility is taken from the list's item count after filling, which gives the
                ' same result as the count variable in the other branch.
                lblAddChapter.Visible = (chaptersListView.Items.Count = 0)
                chaptersListView.Enabled = True
                addChapterButton.Enabled = True
                removeChapterButton.Enabled = True
                SubtitleButton.Enabled = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Overload for a ClkPackage. Chapters appear in the package's own order with no sorting, and
    ''' each Tag holds chapter.ID.
    ''' </summary>
    Private Sub RefreshChapters(ByVal clkPkg As ClkPackage)
        Try
            chaptersListView.Items.Clear()
            For Each chapter In clkPkg.Chapters
                Dim chapterItem = New ListViewItem() With {.Text = chapter.Title, .Tag = chapter.ID, .ImageIndex = 1}
                chapterItem.SubItems.Add(TimeNotation(chapter.Time))
                chaptersListView.Items.Add(chapterItem)
            Next
            ' The hint depends on the package's chapter count, which equals the number of items
            ' just added.
            lblAddChapter.Visible = (clkPkg.Chapters.Count = 0)
            chaptersListView.Enabled = True
            addChapterButton.Enabled = True
            removeChapterButton.Enabled = True
            SubtitleButton.Enabled = True
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Always queries CV_AudioChapters over OleDb, with no data-source branch. vidId is bound to
    ''' AudioID. Unlike the video refresh, SubtitleButton is not touched.
    ''' </summary>
    Private Sub RefreshAudioChapters(ByVal vidId As Integer)

        Dim clkDB As OleDbConnection = Nothing
        Try
            Dim db As Database = New Database()

            clkDB = db.GetConnection()

            audioChaptersListView.Items.Clear()
            Dim chapterQueryString As String = "SELECT * FROM CV_AudioChapters WHERE AudioID=? ORDER BY ChapterNumber;"
            Dim chapterCmd As New OleDbCommand(chapterQueryString, clkDB)
            chapterCmd.Parameters.AddWithValue("@AudioID", vidId)
            chapterCmd.CommandTimeout = 30
            Dim chapterAdapter As New OleDbDataAdapter
            chapterAdapter.SelectCommand = chapterCmd
            Dim chapterSet As New DataSet
            chapterAdapter.Fill(chapterSet, "Chapters")
            Dim chapterTable As DataTable
            chapterTable = chapterSet.Tables("Chapters")
            Dim row As DataRow
            Dim count As Integer = 0
            ' Same index-tracking fill as the video query path. Each Tag holds the chapter id as a
            ' string.
            For Each row In chapterTable.Rows
                audioChaptersListView.Items.Add(row("ChapterTitle").ToString)
                audioChaptersListView.Items(count).Tag = row("ID").ToString
                audioChaptersListView.Items(count).ImageIndex = 1
                audioChaptersListView.Items(count).SubItems.Add(TimeNotation(row("ChapterTime")))
                count = count + 1
            Next
            If count = 0 Then
                audioAddChapterLabel.Visible = True
            Else
                audioAddChapterLabel.Visible = False
            End If
            audioChaptersListView.Enabled = True
            audioAddChapterButton.Enabled = True
            audioRemoveChapterButton.Enabled = True
            chapterTable.Clear()
            chapterSet.Dispose()
            chapterAdapter.Dispose()
            chapterCmd.Connection.Dispose()
            chapterCmd.Dispose()
        Catch ex As Exception
            ' Failures are logged with a message, and the Finally block closes the connection
            ' whether or not loading finished.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "An error occurred while loading the audio chapters.", "{1D797510-1EF8-4E7E-9524-656D42CB3D89}")
        Finally
            If clkDB IsNot Nothing Then clkDB.Close()
        End Try
    End Sub

End Class
