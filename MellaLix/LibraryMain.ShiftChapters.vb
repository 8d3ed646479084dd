' Moves a selected video chapter, audio chapter or image file one place up or down in its list by
' rewriting the stored numbers of that item and its neighbour. Each handler asks for confirmation
' through the shared ReorderWarningShown flag, disables its button and shows a wait cursor. The
' chapter handlers then either pass a CLK to ShiftCLKChapterUp or ShiftCLKChapterDown, or read the
' selected row's number from the database. On the database path, the neighbour's new number and
' the selected row's new number are written as a pair through Database.ExecuteInOneTransaction.
' The record is then reloaded through the DirectLibraryDataSource service into a ClkPackage, the
' list is rebuilt, and the moved item is selected again. Any exception is logged and reported to
' the user, and each Finally block restores the cursor and button on every exit path.
Imports System.Windows.Forms
Imports ElvaRia
Imports ElvaRia.Components.Common
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Components.iWarehouse
Imports ElvaRia.Components.Product
Imports ElvaRia.CvControls.CarouselControl
Imports ZalroNex
Imports ElvaRia.Resources
Imports FenviNor
Imports ElvaRia.Library.Components
Imports ElvaRia.Library.Services
Imports ElvaRia.CvControls
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Base
Imports ElvaRia.Data.Local
Partial Public Class LibraryMain
    Inherits System.Windows.Forms.Form
    Implements ElvaRia.CvControls.Interfaces.ILibraryTreeView
    Implements IServiceProvider


#Region "Private variables"




#End Region


    ''' <summary>
    ''' Moves the selected video chapter up by giving the chapter above it the selected chapter's
    ''' current number and giving the selected chapter that number minus one. For example, if the
    ''' selected chapter holds ChapterNumber 4 at index 3, the row at index 2 is written as 4 and
    ''' the selected row as 3. The list is then rebuilt and index 2 is selected.
    ''' </summary>
    Private Sub ShiftChapterUpButton_Click(sender As Object, e As EventArgs) Handles ShiftChapterUpButton.Click
        Dim SelectedChapterIndex As Integer
        Dim SelectedChapter As Integer
        Dim PreviousChapterIndex As Integer
        Dim PreviousChapter As Integer

        Try
            ' With nothing selected there is nothing to move. Exit Sub inside the Try still runs
            ' the Finally block, which only restores the cursor and the button.
            If Me.chaptersListView.SelectedItems.Count = 0 Then Exit Sub

            ' ReorderWarningShown is shared by all five handlers, so one Yes in any of them
            ' suppresses the prompt for the rest. Answering No leaves the flag False, so the
            ' prompt appears again on the next click.
            If Me.ReorderWarningShown = False Then
                If MsgBox("This feature alters the order in which chapters are displayed within a video." _
                     & ControlChars.CrLf & ControlChars.CrLf _
                     & "Do you still wish to alter the order of this chapter within this video?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "ElvaRia") = MsgBoxResult.No Then Exit Sub
                Me.ReorderWarningShown = True
            End If

            ' The button stays disabled and the wait cursor stays on until the Finally block,
            ' which resets both whether the swap succeeds, fails or returns early.
            Me.ShiftChapterUpButton.Enabled = False
            Me.Cursor = Cursors.WaitCursor

            ' For a CLK, the list and database steps below are skipped and the selected tree
            ' node's Tag is passed on instead. If no node is selected this throws, and the Catch
            ' below logs it and tells the user.
            If TypeOf (Me._browsingObject) Is CLK Then
                Me.ShiftCLKChapterUp(DirectCast(Me.libraryTreeView.SelectedNode.Tag, CLK))

            Else
                ' Index is the item's position in the list and Tag holds its row ID. Positions
                ' decide which item is the neighbour, while IDs address the UPDATE statements.
                SelectedChapterIndex = Me.chaptersListView.SelectedItems(0).Index
                SelectedChapter = CInt(Me.chaptersListView.SelectedItems(0).Tag)
                ' The top item has nothing above it, so it is reselected and the handler returns
                ' without reading or writing the database.
                If SelectedChapterIndex = 0 Then
                    Me.chaptersListView.SelectedItems(0).Selected = True
                    Me.chaptersListView.SelectedItems(0).EnsureVisible()
                    Me.chaptersListView.Focus()
                    Me.Cursor = Cursors.Default
                    Me.ShiftChapterUpButton.Enabled = True
                    Exit Sub
                End If

                PreviousChapterIndex = SelectedChapterIndex - 1
                ' The neighbour is found by list position. The list order must therefore match the
                ' stored chapter order for the right pair to be exchanged.
                PreviousChapter = CInt(Me.chaptersListView.Items(PreviousChapterIndex).Tag)

                Dim myCommand As String
                ' Only the selected row's number is read, and the neighbour's new number is
                ' derived from it. OLE DB binds "?" placeholders by position, so the single
                ' parameter added below fills the VideoID slot whatever its name.
                myCommand = "SELECT ChapterNumber" _
                    & " FROM CV_VideoChapters" _
                    & " WHERE VideoID = ?" _
                    & " AND ID = " & SelectedChapter & ";"

                ' The value 1 stays in place if the query returns no rows, so the neighbour would
                ' then be written as 1 and the selected chapter as 0.
                Dim newChapterNumber As Integer = 1
                Dim db As Database = New Database
                Dim dbConn As System.Data.OleDb.OleDbConnection
                Dim queryCommand As System.Data.OleDb.OleDbCommand
                Dim queryAdapter As System.Data.OleDb.OleDbDataAdapter
                Dim oleDbDataSet As System.Data.DataSet
                Dim myDataTable As System.Data.DataTable
                Dim chapterRow As System.Data.DataRow
                Dim RC As Object

                dbConn = db.GetConnection()

                queryCommand = New System.Data.OleDb.OleDbCommand(myCommand, dbConn)
                ' CInt on the record ID text throws if the box is empty or not numeric. That lands
                ' in the Catch below before anything is written.
                queryCommand.Parameters.AddWithValue("@VideoID", CInt(Me.txtSelectedRecordId.Text))
                queryCommand.CommandTimeout = 30
                queryAdapter = New System.Data.OleDb.OleDbDataAdapter()
                queryAdapter.SelectCommand = queryCommand
                oleDbDataSet = New System.Data.DataSet()
                queryAdapter.Fill(oleDbDataSet, "select")
                myDataTable = oleDbDataSet.Tables("select")

                RC = 0
                ' VideoID and ID together should match a single row; if several come back, the
                ' last row's number is kept. A value that cannot convert to Integer is skipped,
                ' leaving the earlier value, or the default of 1, in place.
                For Each chapterRow In myDataTable.Rows
                    Try
                        newChapterNumber = CInt(chapterRow("ChapterNumber"))
                    Catch ex As Exception
                    End Try
                    RC += 1
                Next
                oleDbDataSet.Dispose()
                queryAdapter.Dispose()
                queryCommand.Connection.Close()
                queryCommand.Dispose()

                ' The neighbour takes N and the selected row takes N-1, whatever the neighbour
                ' held before. The pair's relative order is reversed, and when the neighbour held
                ' N-1 the two numbers are exactly exchanged.
                Dim updateStringTop As String
                updateStringTop = "UPDATE CV_VideoChapters" _
                    & " SET ChapterNumber=" & newChapterNumber _
                    & " WHERE ID=" & PreviousChapter.ToString() & ";"
                Dim updateStringBottom As String
                updateStringBottom = "UPDATE CV_VideoChapters" _
                    & " SET ChapterNumber=" & (newChapterNumber - 1) _
                    & " WHERE ID=" & SelectedChapter.ToString() & ";"
                Dim oleDbCommandTop As System.Data.OleDb.OleDbCommand
                oleDbCommandTop = New System.Data.OleDb.OleDbCommand(updateStringTop, dbConn)
                ' Both updates run on the connection inside one transaction, so either both
                ' numbers are written or neither is.
                oleDbCommandTop.Connection.Open()
                Dim oleDbCommandBottom As System.Data.OleDb.OleDbCommand
                oleDbCommandBottom = New System.Data.OleDb.OleDbCommand(updateStringBottom, dbConn)
                Database.ExecuteInOneTransaction(oleDbCommandTop, oleDbCommandBottom)
                dbConn = Nothing

                ' The list is rebuilt from stored data instead of being rearranged in place, so it
                ' shows the numbers that were actually written.
                Dim libraryRecordId As Integer = CInt(Me.txtSelectedRecordId.Text)
                Dim source As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                ' LoadVideoChapter is called on the source before ReadLibraryRecord reads this
                ' record from it, so the package is built after the chapters for this record have
                ' been loaded.
                source.LoadVideoChapter(libraryRecordId)
                ' The Using block disposes the package once RefreshChapters has rebuilt the list
                ' from it.
                Using recordPackage As New ClkPackage()
                    recordPackage.ReadLibraryRecord(libraryRecordId, source)
                    Me.RefreshChapters(recordPackage)
                End Using

                ' After the rebuild, the moved chapter is expected one position higher. Selection
                ' follows it there, which relies on the rebuilt list being ordered by chapter
                ' number.
                Me.chaptersListView.Items(SelectedChapterIndex - 1).Selected = True
                Me.chaptersListView.Items(SelectedChapterIndex - 1).EnsureVisible()
                Me.chaptersListView.Focus()
            End If

            Exit Sub
        Catch ex As Exception
            ' Any failure in this handler is logged with its own identifier, and the user is
            ' told the move did not complete. Each handler passes a different identifier.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{021B0640-35D3-48D8-BA5B-9E354423083F}")
            ' The message is shown after logging, and the Finally block still re-enables the
            ' button and resets the cursor.
            MsgBox("The chapter order could not be changed." _
                 & ControlChars.CrLf & ControlChars.CrLf _
                 & "Please check the chapter list before trying again.", MsgBoxStyle.Exclamation, "ElvaRia")

            Exit Sub
        Finally
            Me.Cursor = Cursors.Default
            Me.ShiftChapterUpButton.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Performs the same upward swap as the video handler, but on CV_AudioChapters filtered by
    ''' AudioID. It refreshes the list through LoadAudioChapter and RefreshAudioChapters.
    ''' </summary>
    Private Sub AudioShiftChapterUpButton_Click(sender As Object, e As EventArgs) Handles audioShiftChapterUpButton.Click
        Dim SelectedChapterIndex As Integer
        Dim SelectedChapter As Integer
        Dim PreviousChapterIndex As Integer
        Dim PreviousChapter As Integer

        Try
            If Me.audioChaptersListView.SelectedItems.Count = 0 Then Exit Sub

            If Me.ReorderWarningShown = False Then
                If MsgBox("This feature alters the order in which chapters are displayed within an audio object." _
                     & ControlChars.CrLf & ControlChars.CrLf _
                     & "Do you still wish to alter the order of this chapter within this audio object?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "ElvaRia") = MsgBoxResult.No Then Exit Sub
                Me.ReorderWarningShown = True
            End If

            Me.audioShiftChapterUpButton.Enabled = False
            Me.Cursor = Cursors.WaitCursor

            ' CLK objects go to the same ShiftCLKChapterUp that the video handler uses. The tree's
            ' selected node supplies the CLK, not the audio list.
            If TypeOf (Me._browsingObject) Is CLK Then
                Me.ShiftCLKChapterUp(DirectCast(Me.libraryTreeView.SelectedNode.Tag, CLK))
            Else
                SelectedChapterIndex = Me.audioChaptersListView.SelectedItems(0).Index
                SelectedChapter = CInt(Me.audioChaptersListView.SelectedItems(0).Tag)
                ' The first audio chapter cannot move up, so the handler reselects it and leaves
                ' without any database work.
                If SelectedChapterIndex = 0 Then
                    Me.audioChaptersListView.SelectedItems(0).Selected = True
                    Me.audioChaptersListView.SelectedItems(0).EnsureVisible()
                    Me.audioChaptersListView.Focus()
                    Me.Cursor = Cursors.Default
                    Me.audioShiftChapterUpButton.Enabled = True
                    Exit Sub
                End If

                PreviousChapterIndex = SelectedChapterIndex - 1
                ' The chapter immediately above in the audio list is the one whose number is
                ' rewritten to the selected chapter's current number.
                PreviousChapter = CInt(Me.audioChaptersListView.Items(PreviousChapterIndex).Tag)

                Dim myCommand As String
                ' The audio record ID fills the positional "?", while the selected chapter's ID is
                ' placed in the text of the query.
                myCommand = "SELECT ChapterNumber" _
                    & " FROM CV_AudioChapters" _
                    & " WHERE AudioID = ?" _
                    & " AND ID = " & SelectedChapter & ";"

                ' If no row matches, the defaults give the neighbour 1 and the selected chapter 0.
                Dim newChapterNumber As Integer = 1
                Dim db As Database = New Database
                Dim dbConn As System.Data.OleDb.OleDbConnection
                Dim queryCommand As System.Data.OleDb.OleDbCommand
                Dim queryAdapter As System.Data.OleDb.OleDbDataAdapter
                Dim oleDbDataSet As System.Data.DataSet
                Dim myDataTable As System.Data.DataTable
                Dim chapterRow As System.Data.DataRow
                Dim RC As Object

                dbConn = db.GetConnection()

                queryCommand = New System.Data.OleDb.OleDbCommand(myCommand, dbConn)
                ' A non-numeric record ID text throws here and is reported through the Catch, with
                ' no rows changed.
                queryCommand.Parameters.AddWithValue("@AudioID", CInt(Me.txtSelectedRecordId.Text))
                queryCommand.CommandTimeout = 30
                queryAdapter = New System.Data.OleDb.OleDbDataAdapter()
                queryAdapter.SelectCommand = queryCommand
                oleDbDataSet = New System.Data.DataSet()
                queryAdapter.Fill(oleDbDataSet, "select")
                myDataTable = oleDbDataSet.Tables("select")

                RC = 0
                For Each chapterRow In myDataTable.Rows
                    Try
                        ' A conversion failure keeps the prior value instead of stopping the loop.
                        newChapterNumber = CInt(chapterRow("ChapterNumber"))
                    Catch ex As Exception
                    End Try
                    RC += 1
                Next
                oleDbDataSet.Dispose()
                queryAdapter.Dispose()
                queryCommand.Connection.Close()
                queryCommand.Dispose()

                Dim updateStringTop As String
                updateStringTop = "UPDATE CV_AudioChapters" _
                    & " SET ChapterNumber=" & newChapterNumber _
                    & " WHERE ID=" & PreviousChapter.ToString() & ";"
                Dim updateStringBottom As String
                updateStringBottom = "UPDATE CV_AudioChapters" _
                    & " SET ChapterNumber=" & (newChapterNumber - 1) _
                    & " WHERE ID=" & SelectedChapter.ToString() & ";"
                Dim oleDbCommandTop As System.Data.OleDb.OleDbCommand
                oleDbCommandTop = New System.Data.OleDb.OleDbCommand(updateStringTop, dbConn)
                ' The connection was closed after the read, so it is opened again before the two
                ' updates are passed to ExecuteInOneTransaction.
                oleDbCommandTop.Connection.Open()
                Dim oleDbCommandBottom As System.Data.OleDb.OleDbCommand
                oleDbCommandBottom = New System.Data.OleDb.OleDbCommand(updateStringBottom, dbConn)
                Database.ExecuteInOneTransaction(oleDbCommandTop, oleDbCommandBottom)
                ' This only clears the local variable; the command objects still refer to the
                ' connection.
                dbConn = Nothing

                Dim libraryRecordId As Integer = CInt(Me.txtSelectedRecordId.Text)
                Dim source As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                ' The audio chapters are loaded into the shared data source before the package
                ' reads the record, so the rebuilt list reflects the new numbers.
                source.LoadAudioChapter(libraryRecordId)
                Using recordPackage As New ClkPackage()
                    recordPackage.ReadLibraryRecord(libraryRecordId, source)
                    Me.RefreshAudioChapters(recordPackage)
                End Using

                ' The moved audio chapter should now sit one index higher, so that item is
                ' selected and scrolled into view.
                Me.audioChaptersListView.Items(SelectedChapterIndex - 1).Selected = True
                Me.audioChaptersListView.Items(SelectedChapterIndex - 1).EnsureVisible()
                Me.audioChaptersListView.Focus()
            End If

            Exit Sub
        Catch ex As Exception
            ' This identifier is distinct from the other handlers' identifiers, so a log entry
            ' shows which button failed.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{849F2995-D554-4F62-9C3D-0F1B1559C6AA}")
            MsgBox("The chapter order could not be changed." _
                 & ControlChars.CrLf & ControlChars.CrLf _
                 & "Please check the chapter list before trying again.", MsgBoxStyle.Exclamation, "ElvaRia")

            Exit Sub
        Finally
            Me.Cursor = Cursors.Default
            Me.audioShiftChapterUpButton.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Reorders image files by their ImageNumber in CV_ImageFiles, filtered by ImageID. Unlike the
    ''' chapter handlers it has no CLK branch, so the database path runs whatever _browsingObject
    ''' holds.
    ''' </summary>
    Private Sub ImageShiftFileUpButton_Click(sender As Object, e As EventArgs) Handles imageShiftFileUpButton.Click
        Dim SelectedFileIndex As Integer
        Dim SelectedFile As Integer
        Dim PreviousFileIndex As Integer
        Dim PreviousFile As Integer

        Try
            ' Returning with nothing selected still passes through the Finally block.
            If Me.imageFilesListView.SelectedItems.Count = 0 Then Exit Sub

            ' The same flag the chapter handlers set is checked here, so a confirmation given for
            ' chapters also skips this image prompt.
            If Me.ReorderWarningShown = False Then
                If MsgBox("This feature alters the order in which images are displayed within an image collection." _
                     & ControlChars.CrLf & ControlChars.CrLf _
                     & "Do you still wish to alter the order of this image within this image collection?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "ElvaRia") = MsgBoxResult.No Then Exit Sub
                Me.ReorderWarningShown = True
            End If
            Me.imageShiftFileUpButton.Enabled = False
            Me.Cursor = Cursors.WaitCursor

            SelectedFileIndex = Me.imageFilesListView.SelectedItems(0).Index
            SelectedFile = CInt(Me.imageFilesListView.SelectedItems(0).Tag)
            ' The first image cannot move up. It is reselected and the handler returns; the
            ' Finally block repeats the cursor and button reset.
            If SelectedFileIndex = 0 Then
                Me.imageFilesListView.SelectedItems(0).Selected = True
                Me.imageFilesListView.SelectedItems(0).EnsureVisible()
                Me.imageFilesListView.Focus()
                Me.Cursor = Cursors.Default
                Me.imageShiftFileUpButton.Enabled = True
                Exit Sub
            End If

            PreviousFileIndex = SelectedFileIndex - 1
            ' The image above by list position receives the selected image's number, so the list
            ' must be in stored order.
            PreviousFile = CInt(Me.imageFilesListView.Items(PreviousFileIndex).Tag)

            Dim myCommand As String
            ' The ImageID slot is bound by position, and the file's own ID is placed in the
            ' statement text.
            myCommand = "SELECT ImageNumber" _
                & " FROM CV_ImageFiles" _
                & " WHERE ImageID = ?" _
                & " AND ID = " & SelectedFile & ";"

            ' With no matching row, the image above becomes number 1 and the selected image number
            ' 0.
            Dim newFileNumber As Integer = 1
            Dim db As Database = New Database
            Dim dbConn As System.Data.OleDb.OleDbConnection
            Dim queryCommand As System.Data.OleDb.OleDbCommand
            Dim queryAdapter As System.Data.OleDb.OleDbDataAdapter
            Dim oleDbDataSet As System.Data.DataSet
            Dim myDataTable As System.Data.DataTable
            Dim fileRow As System.Data.DataRow
            Dim RC As Object

            dbConn = db.GetConnection()

            queryCommand = New System.Data.OleDb.OleDbCommand(myCommand, dbConn)
            ' The record ID comes from the text box; an unconvertible value raises before any
            ' query runs.
            queryCommand.Parameters.AddWithValue("@ImageID", CInt(Me.txtSelectedRecordId.Text))
            queryCommand.CommandTimeout = 30
            queryAdapter = New System.Data.OleDb.OleDbDataAdapter()
            queryAdapter.SelectCommand = queryCommand
            oleDbDataSet = New System.Data.DataSet()
            queryAdapter.Fill(oleDbDataSet, "select")
            myDataTable = oleDbDataSet.Tables("select")

            RC = 0
            ' If several rows match, the last one read sets newFileNumber, and values that fail
            ' conversion are ignored.
            For Each fileRow In myDataTable.Rows
                Try
                    newFileNumber = CInt(fileRow("ImageNumber"))
                Catch ex As Exception
                End Try
                RC += 1
            Next
            oleDbDataSet.Dispose()
            queryAdapter.Dispose()
            queryCommand.Connection.Close()
            queryCommand.Dispose()

            Dim updateStringTop As String
            ' For example, if the selected image holds ImageNumber 7 at index 5, the image at
            ' index 4 becomes 7 and the selected image becomes 6, so their display order flips.
            updateStringTop = "UPDATE CV_ImageFiles" _
                & " SET ImageNumber=" & newFileNumber _
                & " WHERE ID=" & PreviousFile.ToString() & ";"
            Dim updateStringBottom As String
            updateStringBottom = "UPDATE CV_ImageFiles" _
                & " SET ImageNumber=" & (newFileNumber - 1) _
                & " WHERE ID=" & SelectedFile.ToString() & ";"
            Dim oleDbCommandTop As System.Data.OleDb.OleDbCommand
            oleDbCommandTop = New System.Data.OleDb.OleDbCommand(updateStringTop, dbConn)
            ' The connection closed after the read is reopened so both UPDATE commands can run on
            ' it together.
            oleDbCommandTop.Connection.Open()
            Dim oleDbCommandBottom As System.Data.OleDb.OleDbCommand
            oleDbCommandBottom = New System.Data.OleDb.OleDbCommand(updateStringBottom, dbConn)
            Database.ExecuteInOneTransaction(oleDbCommandTop, oleDbCommandBottom)
            dbConn = Nothing

            Dim libraryRecordId As Integer = CInt(Me.txtSelectedRecordId.Text)
            Dim source As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
            ' LoadImageFile refreshes the source's image data for this record before the package
            ' reads it.
            source.LoadImageFile(libraryRecordId)
            Using recordPackage As New ClkPackage()
                recordPackage.ReadLibraryRecord(libraryRecordId, source)
                Me.RefreshImageFiles(recordPackage)
            End Using

            ' The moved image is expected at the previous index after RefreshImageFiles rebuilds
            ' the list, so that item is selected.
            Me.imageFilesListView.Items(SelectedFileIndex - 1).Selected = True
            Me.imageFilesListView.Items(SelectedFileIndex - 1).EnsureVisible()
            Me.imageFilesListView.Focus()

            Exit Sub
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{8AF94968-00A2-4469-8B6D-90F2FBBABA56}")
            ' The wording refers to images instead of chapters, but the logging and Finally
            ' cleanup follow the same pattern as the chapter handlers.
            MsgBox("The image order could not be changed." _
                 & ControlChars.CrLf & ControlChars.CrLf _
                 & "Please check the image list before trying again.", MsgBoxStyle.Exclamation, "ElvaRia")

            Exit Sub
        Finally
            Me.Cursor = Cursors.Default
            Me.imageShiftFileUpButton.Enabled = True
        End Try

    End Sub

    ''' <summary>
    ''' Moves the selected video chapter down, mirroring the up handler: the chapter below takes the
    ''' selected chapter's number N and the selected chapter takes N+1. For example, if the selected
    ''' chapter holds 2 at index 1, the row at index 2 becomes 2 and the selected row 3, then index
    ''' 2 is selected.
    ''' </summary>
    Private Sub ShiftChapterDownButton_Click(sender As Object, e As EventArgs) Handles ShiftChapterDownButton.Click
        Dim SelectedChapterIndex As Integer
        Dim SelectedChapter As Integer
        Dim NextChapterIndex As Integer
        Dim NextChapter As Integer
        Try
            If Me.chaptersListView.SelectedItems.Count = 0 Then Exit Sub

            If Me.ReorderWarningShown = False Then
                If MsgBox("This feature alters the order in which chapters are displayed within a video." _
                     & ControlChars.CrLf & ControlChars.CrLf _
                     & "Do you still wish to alter the order of this chapter within this video?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "ElvaRia") = MsgBoxResult.No Then Exit Sub
                Me.ReorderWarningShown = True
            End If

            Me.ShiftChapterDownButton.Enabled = False
            Me.Cursor = Cursors.WaitCursor

            ' CLK objects are handed to ShiftCLKChapterDown with the tree's selected node,
            ' skipping all list and database steps.
            If TypeOf (Me._browsingObject) Is CLK Then
                Me.ShiftCLKChapterDown(DirectCast(Me.libraryTreeView.SelectedNode.Tag, CLK))

            Else
                SelectedChapterIndex = Me.chaptersListView.SelectedItems(0).Index
                SelectedChapter = CInt(Me.chaptersListView.SelectedItems(0).Tag)
                ' The last item has nothing below it. The >= test also covers an index past the
                ' end, and the handler reselects and returns.
                If SelectedChapterIndex >= Me.chaptersListView.Items.Count - 1 Then
                    Me.chaptersListView.SelectedItems(0).Selected = True
                    Me.chaptersListView.SelectedItems(0).EnsureVisible()
                    Me.chaptersListView.Focus()
                    Me.Cursor = Cursors.Default
                    Me.ShiftChapterDownButton.Enabled = True
                    Exit Sub
                End If

                NextChapterIndex = SelectedChapterIndex + 1
                ' The chapter immediately below by list position is the one that takes over the
                ' selected chapter's number.
                NextChapter = CInt(Me.chaptersListView.Items(NextChapterIndex).Tag)

                Dim myCommand As String
                myCommand = "SELECT ChapterNumber" _
                    & " FROM CV_VideoChapters" _
                    & " WHERE VideoID = ?" _
                    & " AND ID = " & SelectedChapter & ";"

                ' If the query returns no row, the chapter below is written as 1 and the selected
                ' chapter as 2.
                Dim newChapterNumber As Integer = 1
                Dim db As Database = New Database
                Dim dbConn As System.Data.OleDb.OleDbConnection
                Dim queryCommand As System.Data.OleDb.OleDbCommand
                Dim queryAdapter As System.Data.OleDb.OleDbDataAdapter
                Dim oleDbDataSet As System.Data.DataSet
                Dim myDataTable As System.Data.DataTable
                Dim chapterRow As System.Data.DataRow
                Dim RC As Object

                dbConn = db.GetConnection()

                queryCommand = New System.Data.OleDb.OleDbCommand(myCommand, dbConn)
                ' The VideoID value fills the single positional placeholder; the parameter name is
                ' not used for binding.
                queryCommand.Parameters.AddWithValue("@VideoID", CInt(Me.txtSelectedRecordId.Text))
                queryCommand.CommandTimeout = 30
                queryAdapter = New System.Data.OleDb.OleDbDataAdapter()
                queryAdapter.SelectCommand = queryCommand
                oleDbDataSet = New System.Data.DataSet()
                queryAdapter.Fill(oleDbDataSet, "select")
                myDataTable = oleDbDataSet.Tables("select")

                RC = 0
                For Each chapterRow In myDataTable.Rows
                    Try
                        newChapterNumber = CInt(chapterRow("ChapterNumber"))
                    Catch ex As Exception
                    End Try
                    RC += 1
                Next
                oleDbDataSet.Dispose()
                queryAdapter.Dispose()
                queryCommand.Connection.Close()
                queryCommand.Dispose()

                Dim updateStringTop As String
                ' The neighbour receives N and the selected row N+1, so the selected chapter ends
                ' up after its neighbour whatever the neighbour held, and the two are exactly
                ' exchanged when the neighbour held N+1.
                updateStringTop = "UPDATE CV_VideoChapters" _
                    & " SET ChapterNumber=" & newChapterNumber _
                    & " WHERE ID=" & NextChapter.ToString() & ";"
                Dim updateStringBottom As String
                updateStringBottom = "UPDATE CV_VideoChapters" _
                    & " SET ChapterNumber=" & (newChapterNumber + 1) _
                    & " WHERE ID=" & SelectedChapter.ToString() & ";"
                Dim oleDbCommandTop As System.Data.OleDb.OleDbCommand
                oleDbCommandTop = New System.Data.OleDb.OleDbCommand(updateStringTop, dbConn)
                ' The read step closed the connection, so it is reopened before the paired updates
                ' run.
                oleDbCommandTop.Connection.Open()
                Dim oleDbCommandBottom As System.Data.OleDb.OleDbCommand
                oleDbCommandBottom = New System.Data.OleDb.OleDbCommand(updateStringBottom, dbConn)
                Database.ExecuteInOneTransaction(oleDbCommandTop, oleDbCommandBottom)
                dbConn = Nothing

                Dim libraryRecordId As Integer = CInt(Me.txtSelectedRecordId.Text)
                Dim source As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                ' Chapters are reloaded into the data source before ReadLibraryRecord builds the
                ' package that RefreshChapters displays.
                source.LoadVideoChapter(libraryRecordId)
                Using recordPackage As New ClkPackage()
                    recordPackage.ReadLibraryRecord(libraryRecordId, source)
                    Me.RefreshChapters(recordPackage)
                End Using

                ' The moved chapter should now appear one position lower, so selection and
                ' scrolling follow it to that index.
                Me.chaptersListView.Items(SelectedChapterIndex + 1).Selected = True
                Me.chaptersListView.Items(SelectedChapterIndex + 1).EnsureVisible()
                Me.chaptersListView.Focus()
            End If

            Exit Sub
        Catch ex As Exception
            ' The Catch reports the failure, and the Finally block re-enables the down button and
            ' resets the cursor.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{2E251C8D-C494-4B1B-A57E-D2368B369119}")
            MsgBox("The chapter order could not be changed." _
                 & ControlChars.CrLf & ControlChars.CrLf _
                 & "Please check the chapter list before trying again.", MsgBoxStyle.Exclamation, "ElvaRia")

            Exit Sub
        Finally
            Me.Cursor = Cursors.Default
            Me.ShiftChapterDownButton.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Performs the same downward swap as the video handler, against CV_AudioChapters keyed by
    ''' AudioID, and refreshes through LoadAudioChapter and RefreshAudioChapters.
    ''' </summary>
    Private Sub AudioShiftChapterDownButton_Click(sender As Object, e As EventArgs) Handles audioShiftChapterDownButton.Click
        Dim SelectedChapterIndex As Integer
        Dim SelectedChapter As Integer
        Dim NextChapterIndex As Integer
        Dim NextChapter As Integer

        Try
            If Me.audioChaptersListView.SelectedItems.Count = 0 Then Exit Sub

            ' This prompt uses the same flag as every other handler, so it is shown at most until
            ' one of them gets a Yes.
            If Me.ReorderWarningShown = False Then
                If MsgBox("This feature alters the order in which chapters are displayed." _
                     & ControlChars.CrLf & ControlChars.CrLf _
                     & "Do you still wish to alter the order of this chapter within this audio object?", MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, "ElvaRia") = MsgBoxResult.No Then Exit Sub
                Me.ReorderWarningShown = True
            End If

            Me.audioShiftChapterDownButton.Enabled = False
            Me.Cursor = Cursors.WaitCursor

            If TypeOf (Me._browsingObject) Is CLK Then
                ' CLK objects take the shared ShiftCLKChapterDown path; if no tree node is
                ' selected the cast throws and the Catch handles it.
                Me.ShiftCLKChapterDown(DirectCast(Me.libraryTreeView.SelectedNode.Tag, CLK))

            Else
                SelectedChapterIndex = Me.audioChaptersListView.SelectedItems(0).Index
                SelectedChapter = CInt(Me.audioChaptersListView.SelectedItems(0).Tag)
                ' The last audio chapter cannot move down, so no database work is done for it.
                If SelectedChapterIndex >= Me.audioChaptersListView.Items.Count - 1 Then
                    Me.audioChaptersListView.SelectedItems(0).Selected = True
                    Me.audioChaptersListView.SelectedItems(0).EnsureVisible()
                    Me.audioChaptersListView.Focus()
                    Me.Cursor = Cursors.Default
                    Me.audioShiftChapterDownButton.Enabled = True
                    Exit Sub
                End If

                NextChapterIndex = SelectedChapterIndex + 1
                ' The audio chapter below by list position receives the selected chapter's current
                ' number.
                NextChapter = CInt(Me.audioChaptersListView.Items(NextChapterIndex).Tag)

                Dim myCommand As String
                myCommand = "SELECT ChapterNumber" _
                    & " FROM CV_AudioChapters" _
                    & " WHERE AudioID = ?" _
                    & " AND ID = " & SelectedChapter & ";"

                ' With no matching row, the audio chapter below becomes 1 and the selected chapter
                ' 2.
                Dim newChapterNumber As Integer = 1
                Dim db As Database = New Database
                Dim dbConn As System.Data.OleDb.OleDbConnection
                Dim queryCommand As System.Data.OleDb.OleDbCommand
                Dim queryAdapter As System.Data.OleDb.OleDbDataAdapter
                Dim oleDbDataSet As System.Data.DataSet
                Dim myDataTable As System.Data.DataTable
                Dim chapterRow As System.Data.DataRow
                Dim RC As Object

                dbConn = db.GetConnection()

                queryCommand = New System.Data.OleDb.OleDbCommand(myCommand, dbConn)
                queryCommand.Parameters.AddWithValue("@AudioID", CInt(Me.txtSelectedRecordId.Text))
                queryCommand.CommandTimeout = 30
                queryAdapter = New System.Data.OleDb.OleDbDataAdapter()
                queryAdapter.SelectCommand = queryCommand
                oleDbDataSet = New System.Data.DataSet()
                queryAdapter.Fill(oleDbDataSet, "select")
                myDataTable = oleDbDataSet.Tables("select")

                RC = 0
                For Each chapterRow In myDataTable.Rows
                    Try
                        ' Values that fail conversion are skipped, so newChapterNumber keeps its
                        ' earlier value.
                        newChapterNumber = CInt(chapterRow("ChapterNumber"))
                    Catch ex As Exception
                    End Try
                    RC += 1
                Next
                oleDbDataSet.Dispose()
                queryAdapter.Dispose()
                queryCommand.Connection.Close()
                queryCommand.Dispose()

                Dim updateStringTop As String
                ' For example, if the selected audio chapter holds 5 and the one below holds 6,
                ' the one below becomes 5 and the selected chapter 6.
                updateStringTop = "UPDATE CV_AudioChapters" _
                    & " SET ChapterNumber=" & newChapterNumber _
                    & " WHERE ID=" & NextChapter.ToString() & ";"
                Dim updateStringBottom As String
                updateStringBottom = "UPDATE CV_AudioChapters" _
                    & " SET ChapterNumber=" & (newChapterNumber + 1) _
                    & " WHERE ID=" & SelectedChapter.ToString() & ";"
                Dim oleDbCommandTop As System.Data.OleDb.OleDbCommand
                oleDbCommandTop = New System.Data.OleDb.OleDbCommand(updateStringTop, dbConn)
                ' The connection is reopened here because it was closed after the read above.
                oleDbCommandTop.Connection.Open()
                Dim oleDbCommandBottom As System.Data.OleDb.OleDbCommand
                oleDbCommandBottom = New System.Data.OleDb.OleDbCommand(updateStringBottom, dbConn)
                Database.ExecuteInOneTransaction(oleDbCommandTop, oleDbCommandBottom)
                dbConn = Nothing

                Dim libraryRecordId As Integer = CInt(Me.txtSelectedRecordId.Text)
                Dim source As DirectLibraryDataSource = Me.GetService(Of DirectLibraryDataSource)()
                ' Audio chapter data is reloaded for this record before the package is read and
                ' the list rebuilt.
                source.LoadAudioChapter(libraryRecordId)
                Using recordPackage As New ClkPackage()
                    recordPackage.ReadLibraryRecord(libraryRecordId, source)
                    Me.RefreshAudioChapters(recordPackage)
                End Using

                ' Selection moves to the next index, where the moved audio chapter is expected
                ' after the rebuild.
                Me.audioChaptersListView.Items(SelectedChapterIndex + 1).Selected = True
                Me.audioChaptersListView.Items(SelectedChapterIndex + 1).EnsureVisible()
                Me.audioChaptersListView.Focus()
            End If

            Exit Sub
        Catch ex As Exception
            ' A failure anywhere in the swap or refresh ends here, and the Finally block still
            ' restores the button and cursor.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{1BC7B5CE-5071-4129-AD16-892C9405E24E}")
            MsgBox("The chapter order could not be changed." _
                 & ControlChars.CrLf & ControlChars.CrLf _
                 & "Please check the chapter list before trying again.", MsgBoxStyle.Exclamation, "ElvaRia")

            Exit Sub
        Finally
            Me.Cursor = Cursors.Default
            Me.audioShiftChapterDownButton.Enabled = True
        End Try
    End Sub

End Class
