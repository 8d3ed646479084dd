' Copies and decrypts cached chapter videos into a working folder, deletes chapters from disk and
' from the library database, and reports merge progress and failures on the form. Chapter loading
' and chapter removal each clean up after themselves. A failed copy removes every file copied so
' far, and removal deletes the chapter's video and subtitle files before one batched set of
' database statements and an in-memory update. The progress members update labels, buttons and the
' progress bar through UI helpers and pump messages with Application.DoEvents, so they can run
' while long work occupies the UI thread. The MsgBox2 overloads re-enter themselves through Invoke
' so dialogs appear on the UI thread, and the logging helpers serialize writes to the shared
' logger under syncLocLog.
Option Explicit On

Imports System.IO
Imports System.Threading
Imports ElvaRia.CvControls
Imports CalbeVex
Imports CaptureAndConvert
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Data.Local
Imports ElvaRia.Data.Local.Models
Imports ElvaRia.Res
Imports ElvaRia.Proxy
Imports FenviNor
Imports System.Data.OleDb

Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IServiceProvider, IProgressMonitor

#Region "Events"
#End Region

#Region "Members"
    ''' <summary>
    ''' Link or path that the help link label passes to Process.Start when clicked.
    ''' </summary>
    Private _kbArticle As String

#End Region

    ''' <summary>
    ''' Loads selected chapters from local cache repository.
    ''' </summary>
    ''' <param name="targetDirPath"></param>
    ''' <param name="videoLocalCacheFileList"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function LoadSelectedChaptersFromLocalCache(targetDirPath As String, videoLocalCacheFileList As List(Of String)) As List(Of String)
        ' Collects the decrypted copies in copy order. It is replaced by Nothing once any copy
        ' fails, so callers get either every chapter that had a usable path or Nothing.
        Dim fileList As New List(Of String)
        Dim crypto As FenviNor.CvCrypto = Nothing
        ' Set by a failed copy, an exception or a missing target file. It stops the loop and
        ' triggers removal of every copy made so far.
        Dim hasErrorOccurred As Boolean = False
        Try
            ' A stop request or a blank target folder returns Nothing without touching the disk. A
            ' Nothing file list instead falls through and returns the empty list.
            If isStopped OrElse String.IsNullOrEmpty(targetDirPath) Then
                Return Nothing
            End If

            If videoLocalCacheFileList IsNot Nothing Then
                ' One decryptor serves every file and is disposed in Finally however the method
                ' ends.
                crypto = New FenviNor.CvCrypto

                If Not Directory.Exists(targetDirPath) Then
                    Directory.CreateDirectory(targetDirPath)
                End If

                For Each videoLocalCacheFilePath As String In videoLocalCacheFileList
                    ' Blank entries are logged and skipped rather than treated as failures, so the
                    ' result can be shorter than the input list.
                    If String.IsNullOrEmpty(videoLocalCacheFilePath) Then
                        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Invalid cache file path.", "{CB780DD9-B63B-43C8-9202-43887C5204BD}")
                        Continue For
                    End If

                    ' The target keeps the cache file's base name with an .mp4 extension. A cache
                    ' entry C:\cache\123.dat with target folder D:\work is copied to
                    ' D:\work\123.mp4.
                    Dim sourceVideoFileName As String = $"{IO.Path.GetFileNameWithoutExtension(videoLocalCacheFilePath)}.mp4"
                    Dim sourceDir As String = IO.Path.GetDirectoryName(videoLocalCacheFilePath)
                    Dim targetVideoFilePath As String = IO.Path.Combine(targetDirPath, sourceVideoFileName)

                    Try
                        ' A False result from the copy routine counts as a failure just like an
                        ' exception. Each exception type below shows its own message on the UI
                        ' thread through MsgBox2.
                        If Not CopyFileWithProgressUpdate(videoLocalCacheFilePath, targetVideoFilePath, True) Then
                            hasErrorOccurred = True
                        End If
                    Catch ex1 As UnauthorizedAccessException
                        hasErrorOccurred = True
                        MsgBox2("The current user account does not have permission to access " & "ElvaRia cache video folder:" & vbCrLf & vbCrLf & sourceDir & vbCrLf & vbCrLf & "Please ensure that the current user can read and write to this folder and then try again.", MsgBoxStyle.Exclamation, Text)
                    Catch ex1 As DirectoryNotFoundException
                        hasErrorOccurred = True
                        MsgBox2("ElvaRia local cache data directory could not be located at the following path:" & vbCrLf & vbCrLf & sourceDir & vbCrLf & vbCrLf & "Please ensure that this folder can be accessed and then try again.", MsgBoxStyle.Exclamation, Text)
                    Catch ex1 As FileNotFoundException
                        hasErrorOccurred = True
                        MsgBox2("An error has occurred whilst trying to locate the following video cache file:" & vbCrLf & vbCrLf & ex1.FileName, MsgBoxStyle.Exclamation, Text)
                    Catch ex1 As IOException
                        hasErrorOccurred = True
                        MsgBox2("An I/O error has occurred whilst transferring the compressed video from " & "ElvaRia cache data file system." & vbCr & vbCr & "Please try again." & vbCr & vbCr & "For more information please visit http://" & Resources.LocalWebSite & "/support/", MsgBoxStyle.Critical, Text)
                    Catch ex1 As Exception
                        hasErrorOccurred = True
                        MsgBox2("An error has occurred whilst copying the video cache file to your file system." & vbCr & vbCr & String.Format("Please restart {0} and try again.", "ElvaRia Chapter Concatenator") & vbCr & vbCr & "For more information please visit http://" & Resources.LocalWebSite & "", MsgBoxStyle.Critical, Text)
                    End Try

                    ' The failed file's partly written target is removed here because it was never
                    ' added to fileList, so the cleanup after the loop would not reach it. The
                    ' loop then stops at the first failure.
                    If hasErrorOccurred Then
                        Try
                            If Not String.IsNullOrEmpty(targetVideoFilePath) AndAlso File.Exists(targetVideoFilePath) Then
                                File.Delete(targetVideoFilePath)
                            End If
                        Catch ex As Exception
                            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "An error occurred while deleting the temp local cache file.", "{B4C16157-03D7-4099-9E66-2B9B8484DB0A}")
                        End Try

                        Exit For
                    End If

                    ' The copy is decrypted in place, so the path added to the list points at
                    ' decrypted data.
                    If File.Exists(targetVideoFilePath) Then
                        crypto?.DecryptFile(targetVideoFilePath)
                        fileList.Add(targetVideoFilePath)
                    Else
                        ' A copy call that reported success but left no file behind is still
                        ' treated as a failure.
                        hasErrorOccurred = True
                        MsgBox2("Unable to copy the file from " & sourceDir & " to " & targetVideoFilePath & vbCr & vbCr &
                                "Chapters merging/editing operation is aborted. Please ensure sufficient file access permission is granted for the current user and then try again later." & vbCr & vbCr & "For more information please visit http://" & Resources.LocalWebSite & "", MsgBoxStyle.Critical, Text)
                        Exit For
                    End If
                Next

                ' Every file copied before the failure is deleted and the result becomes Nothing,
                ' so no partial set is handed back.
                If hasErrorOccurred AndAlso fileList IsNot Nothing Then
                    For Each filePath In fileList
                        Try
                            If Not String.IsNullOrEmpty(filePath) AndAlso File.Exists(filePath) Then
                                File.Delete(filePath)
                            End If
                        Catch ex As Exception
                            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "An error occurred while cleaning up the temp local cache files.", "{B0C2F0A3-CE10-42AC-AE30-A1A3E0E8C30D}")
                        End Try
                    Next
                    fileList = Nothing
                End If
            End If
        Catch ex As Exception
            ' An unexpected exception, including one raised by decryption, gets the same cleanup
            ' and is logged instead of propagating. The method then returns Nothing.
            If fileList IsNot Nothing Then
                For Each filePath In fileList
                    Try
                        If Not String.IsNullOrEmpty(filePath) AndAlso File.Exists(filePath) Then
                            File.Delete(filePath)
                        End If
                    Catch ex1 As Exception
                        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex1, "An error occurred while cleaning up the temp local cache files due to exception caught.", "{25A8C835-B551-4310-A12E-39E199018028}")
                    End Try
                Next
                fileList = Nothing
            End If

            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{E3D01CC8-43FD-43B7-967E-BDCA623BC170}")
        Finally
            If crypto IsNot Nothing Then
                crypto.Dispose()
            End If
        End Try

        Return fileList
    End Function

    ''' <summary>
    ''' Checks whether the selected video is MP4.
    ''' </summary>
    ''' <param name="videoFilePath"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsMP4Video(videoFilePath As String) As Boolean
        ' The extension is compared case-insensitively, so clip.MP4 and clip.mp4 both give True
        ' while clip.mp4.tmp gives False. Any exception from the path call is logged and yields
        ' False.
        Dim isMp4 = False

        Try
            Dim Extension As String = Path.GetExtension(videoFilePath)
            If String.Compare(Extension, ".mp4", True) = 0 Then
                isMp4 = True
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{DE92F037-9C11-47DA-B737-A45DC6760706}")
        End Try

        Return isMp4
    End Function

    ''' <summary>
    ''' Deletes the file by the specified file path.
    ''' </summary>
    ''' <param name="filePath"></param>
    ''' <remarks></remarks>
    Private Sub DeleteFile(filePath As String)
        Try
            ' Blank paths and missing files do nothing. The read-only flag is cleared first
            ' because File.Delete refuses read-only files, and any other failure is logged, not
            ' thrown.
            If String.IsNullOrEmpty(filePath) Then
                Exit Sub
            End If

            If File.Exists(filePath) Then
                IO.File.SetAttributes(filePath, IO.FileAttributes.Normal)
                IO.File.Delete(filePath)
            End If
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{93926383-8A87-42A3-BF03-793F6D0CC607}")
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected chapters under specific parent video.
    ''' </summary>
    ''' <param name="videoDBRecordID">DB record ID</param>
    ''' <remarks></remarks>
    Private Sub RemoveChapters(videoDBRecordID As Integer, chapterDBRecordIds() As Integer, Optional silentMode As Boolean = False)
        ' Removes chapters from disk, then from the database, then from the in-memory library, in
        ' that order. Silent mode skips the selection check, the confirmation and the duration
        ' update.
        Dim directLibraryDS = DirectCast(Me, IServiceProvider).GetService(Of DirectLibraryDataSource)()

        If Not silentMode Then
            ' The grid selection only gates the confirmation and sets its wording. The IDs
            ' actually removed are the ones passed in chapterDBRecordIds.
            If dgvVideos.SelectedRows.Count <= 0 Then
                MsgBox2("Please select the chapter you wish to delete and then click the Delete button", MsgBoxStyle.Information, Text)
                Exit Sub
            End If

            Dim res As MsgBoxResult
            If dgvVideos.SelectedRows.Count > 1 Then
                res = MsgBox2("Are you sure you want to delete these " & dgvVideos.SelectedRows.Count & " chapters?", MsgBoxStyle.Question + MsgBoxStyle.OkCancel, Text)
            Else
                res = MsgBox2("Are you sure you want to delete this chapter?", MsgBoxStyle.Question + MsgBoxStyle.OkCancel, Text)
            End If
            ' Cancel returns before anything is touched.
            If res = MsgBoxResult.Cancel Then Exit Sub
        End If

        Dim db As New Database
        Dim cnn As OleDbConnection = db.GetConnection
        Dim cmd As OleDbCommand
        Dim sqlStr As String
        Dim da As OleDbDataAdapter
        Dim ds As DataSet
        Dim dt As DataTable
        Dim row As DataRow

        ' Every ID is kept for the in-memory removal below, even when no database row exists for
        ' it.
        Dim chapterDbRecordIDList As New List(Of Integer)
        ' Gathers the DELETE statements of all chapters so they run together in one
        ' ExecuteNonQuery call after the loop.
        Dim oleDbTransactionParameter As New OleDbTransactionParameter
        For Each chapterDBRecordId In chapterDBRecordIds
            Try
                chapterDbRecordIDList.Add(chapterDBRecordId)
            Catch
            End Try
            ' retrieve resource file extension from database
            sqlStr = "SELECT * FROM CV_VideoChapters WHERE ID = @chapterDBRecordId;"
            cmd = New OleDbCommand(sqlStr, cnn)
            cmd.Parameters.Add(New OleDbParameter("@chapterDBRecordId", chapterDBRecordId.ToString))
            cmd.CommandTimeout = 30
            da = New OleDbDataAdapter
            da.SelectCommand = cmd
            ds = New DataSet
            da.Fill(ds, "Resources")
            dt = ds.Tables("Resources")
            If dt.Rows.Count > 0 Then
                row = dt.Rows(0)
                ' Stored files are named after the row ID plus its stored extension. ID 42 with
                ' extension .mp4 resolves to DataPath & Files\42.mp4, and its subtitle to DataPath
                ' & Subtitles\42.srt. DataPath is joined by plain concatenation, so it must end
                ' with a separator. Both files are deleted right away, before the batched
                ' statements run.
                Dim fi_Video As New FileInfo(DataPath & "Files\" & row("ID") & row("FileExtension"))
                If fi_Video.Exists Then
                    fi_Video.Attributes = FileAttributes.Normal
                    fi_Video.Delete()
                End If

                Dim fi_Subtitle As String = ""
                fi_Subtitle = DataPath & "Subtitles\" & row("ID") & ".srt"
                If System.IO.File.Exists(fi_Subtitle) Then
                    IO.File.SetAttributes(fi_Subtitle, IO.FileAttributes.Normal)
                    System.IO.File.Delete(fi_Subtitle)
                End If

                ' Each found chapter adds two statements: one for its chapter row and one for the
                ' lesson-content rows of Type 1 that reference it.
                sqlStr = "DELETE FROM CV_VideoChapters WHERE ID = @chapterDBRecordId;"
                Dim item As New OleDbTransactionParameter.OleDbTransactionParameterItem()
                item.SqlStatement = sqlStr
                item.Parameters.Add(New OleDbParameter("@chapterDBRecordId", chapterDBRecordId.ToString))
                oleDbTransactionParameter.Items.Add(item)

                sqlStr = "DELETE FROM CV_LessonContent WHERE ContentID = @chapterDBRecordId AND Type = 1;"
                item = New OleDbTransactionParameter.OleDbTransactionParameterItem()
                item.SqlStatement = sqlStr
                item.Parameters.Add(New OleDbParameter("@chapterDBRecordId", chapterDBRecordId.ToString))
                oleDbTransactionParameter.Items.Add(item)
            End If

            ' close and dispose the database objects
            dt.Dispose()
            da.Dispose()
            cmd.Dispose()
        Next

        Try
            ' If the batch fails, a message is shown and the method returns before the in-memory
            ' removal and the duration update.
            cnn.ExecuteNonQuery(oleDbTransactionParameter)
        Catch ex As Exception
            MsgBox2(String.Format("{0} has encountered an error whilst removing the selected chapters from the ElvaRia database. Error: -1530" & vbCr & vbCr & "Please restart {1} and try again.", "ElvaRia Chapter Concatenator", "ElvaRia Chapter Concatenator"), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Text)
            Exit Sub
        End Try
        cnn.Close()

        Try
            ' IDs are removed from the in-memory library in list order. An exception ends the
            ' ForEach, so it is logged and the remaining IDs stay in memory.
            chapterDbRecordIDList.ForEach(New Action(Of Integer)(AddressOf directLibraryDS.RemoveVideoChapter))
        Catch ex As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{A5845A1E-1093-43FE-A41F-46FEA1C8966C}")
        End Try

        'Only update duration with the user initiated action
        If Not silentMode Then
            ' Only rows not marked Deleted and belonging to this video count. Remaining chapters
            ' of 90 and 30 seconds give 120 seconds, which CInt converts to an Integer before
            ' formatting.
            Try
                Dim sumDuration As TimeSpan
                ' The new duration is the sum of the chapters the video still has (ChapterTime is
                ' in seconds).
                For Each chapter In directLibraryDS.RawData.CV_VideoChapters.Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso r.VideoID = videoDBRecordID)
                    sumDuration = sumDuration.Add(TimeSpan.FromSeconds(chapter.ChapterTime))
                Next
                Dim duration As String = ElvaRia.Components.MediaEditor.DurationUtils.ToReadableDuration(CInt(sumDuration.TotalSeconds))

                Using dbWriter As New CvdbWriter(LibraryDatabasePath)
                    ' The writer accepts concurrency issues and uses DataPath for binary data. Any
                    ' error in this block is only logged.
                    dbWriter.AcceptConcurrencyIssue = True
                    dbWriter.BinaryDataPath = DataPath
                    dbWriter.UpdateVideoDuration(videoDBRecordID, duration, directLibraryDS.RawData)
                End Using
            Catch ex As Exception
                FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, Nothing, "{F6E0AD0C-B085-4D72-BA9C-22D63E2A8AAE}")
            End Try
        End If
    End Sub

    Private Sub HandleVideoDownloadError(videoDownloadErr As Exception)
        ' Reports the failure on the status label, which also logs it, and then records the
        ' exception with its own context message.
        UpdateMessage("Failed to download the video.")
        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(videoDownloadErr, "Video download is aborted during video merging/editing operation.", "{EA273A4D-0361-4CCE-86EC-21784CD7101C}")
    End Sub

    Private Sub HandleVideoDownloadCompleteForVideoMerging(item As CVVideoBinding, sourceClkPkg As FenviNor.ClkPackage, loadedFilePaths As List(Of String), chapterIdList As List(Of Integer), progressForm As MainForm)
        UpdateMessage("Videos are successfully downloaded.")
        ' Merging runs synchronously here. Its Boolean result selects either the success message
        ' or the failure handling below.
        Dim mergeStatus As Boolean = ExecuteVideoMergingProcess(item, sourceClkPkg, loadedFilePaths, chapterIdList)

        If mergeStatus Then
            UpdateMessage("Video chapters are merged successfully.")
        Else
            UpdateMessage("Video chapters failed to be merged.")
            Try
                ' A stop request or a missing item skips marking the row. The queue signal further
                ' down depends only on isStopped.
                If isStopped OrElse IsNothing(item) Then
                    Exit Try
                End If

                ' CVVideoBinding is compared with Is below, so it is a reference type.
                ' selectedChapter and itemChapter are the same object as item.
                Dim selectedChapter As CVVideoBinding = item
                ' The failure count is increased and the item marked failed before its grid row is
                ' found by reference identity against DataBoundItem.
                selectedChapter.NumberOfFailures += 1
                item.MergeStatus = MergeStates.MergeFailure
                Dim itemChapter = selectedChapter
                itemChapter.errorIcon = My.Resources.Exclamation

                'Find the associated row
                Dim selectedRow = dgvVideos.Rows.Cast(Of DataGridViewRow).FirstOrDefault(Function(row As DataGridViewRow) row.DataBoundItem Is itemChapter)

                'Update the corresponding view cell
                Dim errorStatusCell As System.Windows.Forms.DataGridViewCell = selectedRow.Cells(2)
                ' Cell index 2 of the matching row receives the exclamation image and the tooltip
                ' through the UI helper.
                If Not IsNothing(errorStatusCell) Then
                    CalbeVex.Instance().UpdateDataGridViewCellItem(errorStatusCell, My.Resources.Exclamation)
                    CalbeVex.Instance().UpdateDataGridViewCellItemTooltip(errorStatusCell, "Click to open the conversion log file.")
                End If
            Catch ex As Exception
                LogException(ex)
            End Try

            ' Signals _queueEvent unless a stop was requested. In this method that happens only on
            ' the failure path.
            If Not isStopped Then
                _queueEvent.Set()
            End If
        End If
    End Sub

    Protected Sub SelectVideo(mergedChapterItem As CVVideoBinding)
        ' A call from another thread is marshalled to the grid's thread and re-enters this method
        ' there. On that thread the current row selection is cleared.
        If dgvVideos.InvokeRequired Then
            dgvVideos.Invoke(New MethodInvoker(Of CVVideoBinding)(AddressOf SelectVideo), mergedChapterItem)
            Exit Sub
        End If

        dgvVideos.SelectedRows.Clear()
    End Sub

    Private Function GetNumberOfVideosToConvert() As Integer
        ' Counts the rows that IsRowSelected reports as checked.
        Return dgvVideos.Rows.Cast(Of DataGridViewRow).Where(
            Function(row)
                Return IsRowSelected(row)
            End Function).Count()
    End Function


    Private Function MsgBox2(Prompt As Object, Optional Buttons As MsgBoxStyle = Nothing, Optional Title As Object = "ElvaRia Chapter Concatenator") As MsgBoxResult
        ' Off the UI thread the call is re-entered through Invoke, which waits for the user's
        ' answer and returns it. The default Buttons value of Nothing equals 0, a plain OK box.
        If InvokeRequired Then
            Return CType(Invoke(New Func(Of Object, MsgBoxStyle, Object, MsgBoxResult)(AddressOf MsgBox2), Prompt, Buttons, Title), MsgBoxResult)
        End If
        Return MsgBox(Prompt, Buttons, Title)
    End Function

    Private Function MsgBox2(ownerWindow As IWin32Window, messageText As String, caption As String, buttons As System.Windows.Forms.MessageBoxButtons, icons As System.Windows.Forms.MessageBoxIcon, defaultButton As System.Windows.Forms.MessageBoxDefaultButton) As DialogResult
        ' Uses the same marshalling as the overload above, for MessageBox.Show with an owner
        ' window and a default button.
        If InvokeRequired Then
            Return CType(Invoke(New Func(Of IWin32Window, String, String, System.Windows.Forms.MessageBoxButtons, System.Windows.Forms.MessageBoxIcon, _
                System.Windows.Forms.MessageBoxDefaultButton, DialogResult)(AddressOf MsgBox2), ownerWindow, messageText, caption, buttons, icons, _
                defaultButton), DialogResult)
        End If
        Return MessageBox.Show(ownerWindow, messageText, caption, buttons, icons, defaultButton)
    End Function

    Private Sub SelectAllDataGridViewItems(selectAll As Boolean)
        ' Writes selectAll into the check-box column of every grid row.
        Iterate(Of DataGridViewRow) _
        (
            dgvVideos.Rows.Cast(Of DataGridViewRow)(),
            Sub(row)
                row.Cells(CheckBoxIndex).Value = selectAll
            End Sub
        )
    End Sub

    Private Sub SyncDataGridViewItemsCheckedState()
        Iterate(Of DataGridViewRow) _
        (
            dgvVideos.Rows.Cast(Of DataGridViewRow)(),
            Sub(row)
                Dim selected As Boolean = CBool(row.Cells(CheckBoxIndex).Value)
            End Sub
        )
    End Sub

    Private Function IsRowSelected(r As DataGridViewRow) As Boolean
        ' Compares the first cell's value with True using late binding. A row counts as selected
        ' only when that cell holds True, so an empty cell reads as unselected.
        Return r.Cells(0).Value = True
    End Function

    Public Sub LogException(ex As Exception)
        ' syncLocLog serializes logger calls coming from worker and UI threads. This overload
        ' records only the exception, with an empty message and context.
        SyncLock syncLocLog
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "", "")
        End SyncLock
    End Sub

    Public Sub Log(msg As String)
        SyncLock syncLocLog
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, msg, "")
        End SyncLock
    End Sub

    Public Sub LnLog(msg As String)
        SyncLock syncLocLog
            ' LnLog puts a line break before the time stamp and message, while LogLn puts it after
            ' them.
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, vbCrLf & CalbeVex.Instance().NowTimeString & msg, "")
        End SyncLock
    End Sub

    Public Sub LogLn(msg As String)
        SyncLock syncLocLog
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, CalbeVex.Instance().NowTimeString & msg & vbCrLf, "")
        End SyncLock
    End Sub

#Region "Progress Update"
    ''' <summary>
    ''' Shows the title both as label text and as tooltip, then resets the bar to 0 and sets the
    ''' monitor range to 0 through 100 through the form's IProgressMonitor view.
    ''' </summary>
    Private Sub InitProgressbar(videoTitle As String)
        'Update video title
        CvUiUtil.UpdateControlText(lblVideoTitleValue, videoTitle)
        CalbeVex.Instance().UpdateComponentTooltip(tlpVideoTitle, lblVideoTitleValue, videoTitle)

        UpdateMessage("Look for next video...")

        'Initialize progress bar
        CvUiUtil.UpdateControlValue(prgProgress, 0)
        Dim pMonitor = CType(Me, IProgressMonitor)
        pMonitor.Minimum = 0
        pMonitor.Maximum = 100
    End Sub

    Public Sub UpdateVideoTitle(title As String) Implements ElvaRia.Components.MediaEditor.IProgressMonitor.UpdateVideoTitle
        'Update video title
        CvUiUtil.UpdateControlText(lblVideoTitleValue, title)
        CalbeVex.Instance().UpdateComponentTooltip(tlpVideoTitle, lblVideoTitleValue, title)

        ' DoEvents lets the label repaint while the UI thread is busy. It also handles other
        ' pending input, so click handlers can run before this returns.
        Application.DoEvents()
    End Sub

    Public Sub EnableStartMergeControl(toEnable As Boolean) Implements IProgressMonitor.EnableStartMergeControl
        EnableControl(btnStartMerge, toEnable)
    End Sub

    Public Sub EnableStopMergeControl(toEnable As Boolean) Implements IProgressMonitor.EnableStopMergeControl
        EnableControl(btnStopMerge, toEnable)
    End Sub

    ''' <summary>
    ''' The start and stop buttons share one spot. Each Show method hides the other button, then
    ''' enables its own and makes it visible.
    ''' </summary>
    Public Sub ShowStartMergeControl() Implements IProgressMonitor.ShowStartMergeControl
        'Hide stop button if it is visible
        CvUiUtil.UpdateControlVisibleStatus(btnStopMerge, False)
        EnableControl(btnStartMerge, True)
        CvUiUtil.UpdateControlVisibleStatus(btnStartMerge, True)
    End Sub

    Public Sub ShowStopMergeControl() Implements IProgressMonitor.ShowStopMergeControl
        'Hide start button if it is visible
        CvUiUtil.UpdateControlVisibleStatus(btnStartMerge, False)
        EnableControl(btnStopMerge, True)
        CvUiUtil.UpdateControlVisibleStatus(btnStopMerge, True)
    End Sub

    ''' <summary>
    ''' Disabled controls get a muted back and fore color, while enabled ones get an accent back
    ''' color with white text. The enabled flag is set last.
    ''' </summary>
    Private Sub EnableControl(ctrl As Control, toEnable As Boolean)
        If Not toEnable Then
            CvUiUtil.UpdateControlBackColor(ctrl, Color.FromArgb(215, 215, 215))
            CvUiUtil.UpdateControlForeColor(ctrl, Color.FromArgb(151, 151, 151))
        Else
            CvUiUtil.UpdateControlBackColor(ctrl, Color.FromArgb(248, 152, 29))
            CvUiUtil.UpdateControlForeColor(ctrl, Color.White)
        End If
        CvUiUtil.UpdateControlEnableStatus(ctrl, toEnable)
    End Sub

    ''' <summary>
    ''' Sets the status label, pumps messages so it repaints, and logs the same text with the
    ''' optional exception.
    ''' </summary>
    Public Sub UpdateMessage(msg As String, Optional ex As Exception = Nothing) Implements ElvaRia.Components.MediaEditor.IProgressMonitor.UpdateMessage
        CvUiUtil.UpdateControlText(lblMessageValue, msg)
        Application.DoEvents()
        FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, msg, "")
    End Sub
#End Region
    ''' <summary>
    ''' Forwards every move of the form to EventMovePosition with the form as sender.
    ''' </summary>
    Private Sub MainForm_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        RaiseEvent EventMovePosition(Me, e)
    End Sub

    ''' <summary>
    ''' Process.Start hands _kbArticle to the shell, so it must hold a link or path when the label
    ''' is clicked.
    ''' </summary>
    Private Sub lnklblHelp_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnklblHelp.LinkClicked
        System.Diagnostics.Process.Start(_kbArticle)
    End Sub

End Class
