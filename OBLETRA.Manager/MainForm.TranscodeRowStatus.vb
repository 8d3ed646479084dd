' Keeps each transcode job's status consistent in three places: its TCQTag, the persisted status
' written by WriteTranscodeStatus, and two XPTable grids. The all-shows queue table is consulted
' only when its panel is visible or when a job leaves it, while the single-show queue table is
' updated on every call. Every status method follows the same order: set or clear the tag's error
' text, persist the new status, copy it onto the tag, then find each grid's row by the tag's ID,
' rewrite its status, progress, action and icon cells, and invalidate it so it repaints. Progress
' methods write only the progress cell, and two of them drop values whose row no longer shows a
' matching running status. Terminal states take the job out of the shows list and shows table, and
' error states put an icon and the error text on the row's last cell.
Imports OBLETRA.Manager.Views.Show
Imports OBLETRA.Manager.Views.Group
Imports System.Data.SqlClient

Imports System.Net.WebException
Imports System.Net.HttpWebRequest
Imports XPTable.Models
Imports XPTable.Editors
Imports XPTable.Renderers
Imports XPTable.Events

Imports System.Xml.Serialization

Imports ElvaRia.Components.Configuration
Imports ElvaRia.PackageUtil

Imports CVCommon.CommonUI
Imports CVCommon.CVCommonEnum
Imports OBLETRA.Manager.Common.Components.CommonXMLnForCV247Portal


Partial Public Class MainForm
    Inherits System.Windows.Forms.Form
    Implements IServiceProvider

#Region "Fields"

#End Region

#Region "Method"

    ''' <summary>
    ''' Writes a copy progress value into the progress cell (index 4) of the job's row. A missing
    ''' row is logged and skipped, so a progress tick for a job that is not on screen does no harm.
    ''' Unlike the transcode and subtitle variants, this method does not check the row's status text
    ''' first.
    ''' </summary>
    Private Sub UpdateFileCopyProgress(ByVal tcTag As TCQTag, ByVal barValue As Integer)
        Try
            Log("UpdateFileCopyProgress, barValue = " & barValue)
            ' The last value is also kept in curVideoConversionProgress, so it is recorded even
            ' when neither grid holds the job's row.
            Me.curVideoConversionProgress = barValue

            Dim tblRow As Row
            ' The shows table is searched only while its panel is visible.
            If transcodeQueueForShowsPanel.Visible = True Then
                Log("transcodeQueueForShowsPanel is visible")
                tblRow = GetRowFromTranscodeQueueForShowsTable(tcTag.ID)
                If Not IsNothing(tblRow) Then
                    tblRow.Cells(4).Data = barValue
                Else
                    Log("tblRow in transcodeQueueForShowsPanel is null")
                End If
            End If

            ' The single-show table is searched whatever the panel state.
            tblRow = GetRowFromTranscodeQueueForAShowTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                tblRow.Cells(4).Data = barValue
            Else
                Log("tblRow in transcodeQueueForAShowTable is null")
            End If

        Catch ex As Exception
            ' Any exception, including one from a row lookup, is rethrown to the caller instead of
            ' being logged here.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Writes a transcode progress value, found through the TCQTag stored on the given row, into
    ''' exactly one grid: the shows table when its panel is visible, otherwise the single-show
    ''' table. The value is written only while the row's status text equals the Transcoding or
    ''' Chapterising string. A late tick that arrives after the row has moved on, for example to
    ''' Importing at 95, therefore cannot pull the bar back. Exceptions are logged and swallowed, so
    ''' a failed tick never interrupts the caller.
    ''' </summary>
    Friend Sub UpdateTranscodeProgress(ByVal tcqTblRow As Row, ByVal barValue As Integer)
        Try
            Dim tblRow As Row

            If Me.transcodeQueueForShowsPanel.Visible Then
                tblRow = GetRowFromTranscodeQueueForShowsTable(DirectCast(tcqTblRow.Tag, TCQTag).ID)
                If Not IsNothing(tblRow) Then
                    If tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.Transcoding) Or _
                        tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.Chapterising) Then
                        tblRow.Cells(4).Data = barValue
                    End If
                End If
            Else
                tblRow = GetRowFromTranscodeQueueForAShowTable(DirectCast(tcqTblRow.Tag, TCQTag).ID)
                If Not IsNothing(tblRow) Then
                    If tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.Transcoding) Or _
                        tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.Chapterising) Then
                        tblRow.Cells(4).Data = barValue
                    End If
                End If
            End If
        Catch ex As Exception
            ' The exception is swallowed here, unlike in the status methods below, which rethrow.
            Log("Encountered an exception in UpdateTranscodeProgress" & vbCrLf & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the same single-grid routing as UpdateTranscodeProgress, but accepts a value only while
    ''' the row reads as RippingSubtitle, the status set by
    ''' UpdateTranscodeRowStatusToSubtitleRipping. Once UpdateTranscodeRowStatusToSubtitleImporting
    ''' sets 99, further ripping ticks are ignored.
    ''' </summary>
    Private Sub UpdateSubtitleSpliceProgress(ByVal tcqTblRow As Row, ByVal barValue As Integer)
        Try
            Dim tblRow As Row
            If Me.transcodeQueueForShowsPanel.Visible Then
                tblRow = GetRowFromTranscodeQueueForShowsTable(DirectCast(tcqTblRow.Tag, TCQTag).ID)
                If Not IsNothing(tblRow) Then
                    ' Both tables check the same subtitle ripping status text. The progress value
                    ' is dropped unless the cell text matches it exactly.
                    If tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.RippingSubtitle) Then
                        tblRow.Cells(4).Data = barValue
                    End If
                End If
            Else
                tblRow = GetRowFromTranscodeQueueForAShowTable(DirectCast(tcqTblRow.Tag, TCQTag).ID)
                If Not IsNothing(tblRow) Then
                    If tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.RippingSubtitle) Then
                        tblRow.Cells(4).Data = barValue
                    End If
                End If
            End If
        Catch ex As Exception
            Log("Encountered an exception in UpdateSubtitleSpliceProgress" & vbCrLf & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Puts a job back in the conversion queue and resets its row to a fresh Queued state. The
    ''' method scans convertQueueList for a row whose TCQTag has the same ID. If one is found it
    ''' returns before touching the tag or the grid, so re-queuing a job that is already waiting
    ''' does nothing and does not reset its progress. Only the single-show table row passed in is
    ''' updated and repainted.
    ''' </summary>
    Private Sub UpdateTranscodeRowStatusToQueued(ByRef tcTblRow As Row)
        Try
            Dim tcTag As TCQTag = DirectCast(tcTblRow.Tag, TCQTag)

            ' The scan holds the list's SyncRoot, so it cannot overlap with other code that
            ' changes the list while holding the same lock.
            SyncLock convertQueueList.SyncRoot
                For Each tcq As Row In convertQueueList
                    If DirectCast(tcq.Tag, TCQTag).ID = tcTag.ID Then
                        Return
                    End If
                Next
            End SyncLock
            ' This line is reached only when no queued row has this ID, so this method adds each
            ' ID at most once.
            convertQueueList.Add(tcTblRow)

            'Now Update tcTag Status to Queued
            tcTag.ErrorMsg = ""
            ' ErrorMsg is cleared before the status is persisted, so a previous failure's text is
            ' not written out with the Queued status, and it matches the icon cleared below.
            WriteTranscodeStatus(tcTag, VideoEditingStatus.Queued)
            tcTag.VideoEditStatus = VideoEditingStatus.Queued

            'Update the status column
            tcTblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.Queued)
            'As the Tag Status is Queued Now, so update the Action
            tcTblRow.Cells(5).Text = GetActionStr(Actions.Cancel)
            tcTblRow.Cells(5).Enabled = True
            ' Progress restarts from 0, so a re-queued job that failed at, say, 95 shows an empty
            ' bar again.
            tcTblRow.Cells(4).Data = 0
            ' Cell index 6 holds the error icon and tooltip. The guard covers rows that never
            ' received that cell, because the error methods add it only on the first failure.
            If Not IsNothing(tcTblRow.Cells(6)) Then
                tcTblRow.Cells(6).Image = Nothing
                tcTblRow.Cells(6).ToolTipText = ""
            End If

            ' Only the single-show table is repainted, and the row passed in is looked for there.
            transcodeQueueForAShowTable.InvalidateRow(tcTblRow)


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Marks the job as transcoding. It clears ErrorMsg, persists the status, then gives both grids
    ''' the Transcoding text and an enabled Cancel action. The progress cell is left alone so that
    ''' ticks from UpdateTranscodeProgress, which requires this status text, can take over. The
    ''' Finally block restores the default cursor whether or not the update succeeded.
    ''' </summary>
    Friend Sub UpdateTranscodeRowStatusToTranscoding(ByVal tcTag As TCQTag)
        Try
            'Now Update the Status and Progress Columns

            tcTag.ErrorMsg = ""
            WriteTranscodeStatus(tcTag, VideoEditingStatus.Transcoding)
            tcTag.VideoEditStatus = VideoEditingStatus.Transcoding

            Dim tblRow As Row
            If Me.transcodeQueueForShowsPanel.Visible Then
                tblRow = GetRowFromTranscodeQueueForShowsTable(tcTag.ID)
                If Not IsNothing(tblRow) Then
                    tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.Transcoding)
                    tblRow.Cells(5).Text = GetActionStr(Actions.Cancel)
                    tblRow.Cells(5).Enabled = True
                    ' disableActionRowID is reset to 0 whenever a row enters a running state, in
                    ' either grid.
                    disableActionRowID = 0
                    transcodeQueueForShowsTable.InvalidateRow(tblRow)

                    If Not IsNothing(tblRow.Cells(6)) Then
                        tblRow.Cells(6).Image = Nothing
                        tblRow.Cells(6).ToolTipText = ""
                    End If
                End If
            End If

            ' The single-show table is updated on every call, whether or not the shows row was
            ' handled above.
            tblRow = GetRowFromTranscodeQueueForAShowTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.Transcoding)
                tblRow.Cells(5).Text = GetActionStr(Actions.Cancel)
                tblRow.Cells(5).Enabled = True
                disableActionRowID = 0
                transcodeQueueForAShowTable.InvalidateRow(tblRow)
                If Not IsNothing(tblRow.Cells(6)) Then
                    tblRow.Cells(6).Image = Nothing
                    tblRow.Cells(6).ToolTipText = ""
                End If

                ' Only the single-show path clears this flag. It is cleared even when the shows
                ' panel is hidden, as long as the job's row is in the single-show table.
                _disableTranscodeForAShowTableContextMenu = False

            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same steps as the Transcoding update but with the Chapterising text, which
    ''' UpdateTranscodeProgress also accepts, so progress continues on the same bar. ErrorMsg and
    ''' the icon cell are not touched here, so whatever they held when chapterising began stays on
    ''' the tag and the row. The Finally block restores the default cursor.
    ''' </summary>
    Friend Sub UpdateTranscodeRowStatusToChapterising(ByVal tcTag As TCQTag)
        Try
            'Now Update the Status and Progress Columns
            WriteTranscodeStatus(tcTag, VideoEditingStatus.Chapterising)
            tcTag.VideoEditStatus = VideoEditingStatus.Chapterising

            Dim tblRow As Row
            If Me.transcodeQueueForShowsPanel.Visible Then
                tblRow = GetRowFromTranscodeQueueForShowsTable(tcTag.ID)
                If Not IsNothing(tblRow) Then
                    tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.Chapterising)
                    tblRow.Cells(5).Text = GetActionStr(Actions.Cancel)
                    tblRow.Cells(5).Enabled = True
                    disableActionRowID = 0
                    transcodeQueueForShowsTable.InvalidateRow(tblRow)
                End If
            End If

            tblRow = GetRowFromTranscodeQueueForAShowTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.Chapterising)
                tblRow.Cells(5).Text = GetActionStr(Actions.Cancel)
                tblRow.Cells(5).Enabled = True
                disableActionRowID = 0
                transcodeQueueForAShowTable.InvalidateRow(tblRow)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Moves the job into the import step. In both grids the progress cell is fixed at 95 and the
    ''' action cell is disabled, so the job can no longer be cancelled from either table. Transcode
    ''' ticks stop being accepted because the status text now reads Importing.
    ''' </summary>
    Private Sub UpdateTranscodeRowStatusToVideoImporting(ByVal tcTag As TCQTag)
        Try
            'Now Update the Status and Progress Columns
            tcTag.ErrorMsg = ""
            WriteTranscodeStatus(tcTag, VideoEditingStatus.Importing)
            tcTag.VideoEditStatus = VideoEditingStatus.Importing

            Dim tblRow As Row
            If Me.transcodeQueueForShowsPanel.Visible Then
                tblRow = GetRowFromTranscodeQueueForShowsTable(tcTag.ID)
                If Not IsNothing(tblRow) Then
                    tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.Importing)
                    tblRow.Cells(4).Data = 95
                    tblRow.Cells(5).Text = GetActionStr(Actions.Cancel)
                    tblRow.Cells(5).Enabled = False
                    ' The shows table is repainted as a whole here, while the single-show table
                    ' repaints just the row.
                    transcodeQueueForShowsTable.Invalidate()
                End If
            End If

            tblRow = GetRowFromTranscodeQueueForAShowTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.Importing)
                tblRow.Cells(4).Data = 95
                ' The single-show row keeps its current action text; only its enabled state
                ' changes.
                tblRow.Cells(5).Enabled = False
                transcodeQueueForAShowTable.InvalidateRow(tblRow)
            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Finishes a job whose output was exported, and the job always leaves the shows list first.
    ''' The persisted status comes from the SaveFiles bit of TransCodeMode: a clear bit gives
    ''' Completed and a set bit gives NotImported. The displayed text comes from the MP3 and M4A
    ''' bits instead. For a mode with both SaveFiles and MP3 set, the tag holds NotImported while
    ''' the cell reads AudioExported. There is no Try block, so exceptions reach the caller
    ''' unchanged.
    ''' </summary>
    Private Sub UpdateTranscodeRowStatusToAudioExported(ByVal tcTag As TCQTag, _
                                                        ByVal removeTblRowFromTranscodeQueueForShowsPanel As Boolean)
        '*** Update Queue for Shows Table ****
        RemoveRowFromTranscodeQueueForShowsList(tcTag.ID)

        'Following code is for updating Queue for a Show Table
        tcTag.ErrorMsg = ""
        tcTag.ImportingVideoFileList = Nothing
        ' SaveFiles is one bit in a flag set. Masking with And and comparing with 0 tests that bit
        ' alone, whatever the MP3 or M4A bits hold.
        If (tcTag.TransCodeMode And TCQTransCodeMode.SaveFiles) = 0 Then
            WriteTranscodeStatus(tcTag, VideoEditingStatus.Completed)
            tcTag.VideoEditStatus = VideoEditingStatus.Completed
        Else
            WriteTranscodeStatus(tcTag, VideoEditingStatus.NotImported)
            tcTag.VideoEditStatus = VideoEditingStatus.NotImported
        End If

        Dim tblRow As Row
        If Me.transcodeQueueForShowsPanel.Visible Then
            tblRow = GetRowFromTranscodeQueueForShowsTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                ' The caller decides whether the finished row disappears from the shows table or
                ' stays there with a full bar. Either way it has already been removed from the
                ' shows list.
                If removeTblRowFromTranscodeQueueForShowsPanel Then
                    transcodeQueueForShowsTable.TableModel.Rows.Remove(tblRow)
                    transcodeQueueForShowsTable.Invalidate()
                Else
                    tblRow.Cells(4).Data = 100
                End If
            End If
        End If

        tblRow = GetRowFromTranscodeQueueForAShowTable(tcTag.ID)
        If Not IsNothing(tblRow) Then
            ' For example, a mode with only the M4A bit set masks to M4A, so the row reads
            ' AudioExported, while a mode with neither audio bit reads Completed.
            If (tcTag.TransCodeMode And TCQTransCodeMode.MP3) = TCQTransCodeMode.MP3 OrElse _
                (tcTag.TransCodeMode And TCQTransCodeMode.M4A) = TCQTransCodeMode.M4A Then
                tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.AudioExported)
            Else
                tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.Completed)
            End If

            tblRow.Cells(4).Data = 100
            ' The action becomes AddToLibrary and is enabled, unlike the disabled action after an
            ' import completes.
            tblRow.Cells(5).Text = GetActionStr(Actions.AddToLibrary)
            tblRow.Cells(5).Enabled = True
            If Not IsNothing(tblRow.Cells(6)) Then
                tblRow.Cells(6).Image = Nothing
                tblRow.Cells(6).ToolTipText = ""
            End If
            transcodeQueueForAShowTable.InvalidateRow(tblRow)
        End If

    End Sub


    ''' <summary>
    ''' Follows the same flow as the AudioExported completion, for a job whose import has finished:
    ''' the status is chosen by the SaveFiles bit and the text by the audio bits, with AudioImported
    ''' in place of AudioExported. The action cell differs: it gets the literal text "Completed" and
    ''' is disabled, so nothing further can be started from this row.
    ''' </summary>
    Private Sub UpdateTranscodeRowStatusToVideoImportingCompleted(ByVal tcTag As TCQTag, _
                                                        ByVal removeTblRowFromTranscodeQueueForShowsPanel As Boolean)
        '*** Update Queue for Shows Table ****
        RemoveRowFromTranscodeQueueForShowsList(tcTag.ID)

        'Following code is for updating Queue for a Show Table
        tcTag.ErrorMsg = ""
        tcTag.ImportingVideoFileList = Nothing
        If (tcTag.TransCodeMode And TCQTransCodeMode.SaveFiles) = 0 Then
            WriteTranscodeStatus(tcTag, VideoEditingStatus.Completed)
            tcTag.VideoEditStatus = VideoEditingStatus.Completed
        Else
            WriteTranscodeStatus(tcTag, VideoEditingStatus.NotImported)
            tcTag.VideoEditStatus = VideoEditingStatus.NotImported

        End If

        Dim tblRow As Row
        If Me.transcodeQueueForShowsPanel.Visible Then
            tblRow = GetRowFromTranscodeQueueForShowsTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                If removeTblRowFromTranscodeQueueForShowsPanel Then
                    transcodeQueueForShowsTable.TableModel.Rows.Remove(tblRow)
                    transcodeQueueForShowsTable.Invalidate()
                Else
                    tblRow.Cells(4).Data = 100
                End If
            End If
        End If

        tblRow = GetRowFromTranscodeQueueForAShowTable(tcTag.ID)
        If Not IsNothing(tblRow) Then
            If (tcTag.TransCodeMode And TCQTransCodeMode.MP3) = TCQTransCodeMode.MP3 OrElse _
                (tcTag.TransCodeMode And TCQTransCodeMode.M4A) = TCQTransCodeMode.M4A Then
                tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.AudioImported)
            Else
                tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.Completed)
            End If

            tblRow.Cells(4).Data = 100
            ' A literal is used here instead of GetActionStr, so this text is not affected by any
            ' mapping that function applies.
            tblRow.Cells(5).Text = "Completed"
            tblRow.Cells(5).Enabled = False
            If Not IsNothing(tblRow.Cells(6)) Then
                tblRow.Cells(6).Image = Nothing
                tblRow.Cells(6).ToolTipText = ""
            End If
            transcodeQueueForAShowTable.InvalidateRow(tblRow)
        End If

    End Sub

    ''' <summary>
    ''' Marks the job as ripping subtitles. The status is persisted and shown in both grids with an
    ''' enabled Cancel action, and it is the only status UpdateSubtitleSpliceProgress accepts.
    ''' ErrorMsg is not cleared. The Finally block restores the default cursor.
    ''' </summary>
    Private Sub UpdateTranscodeRowStatusToSubtitleRipping(ByVal tcTag As TCQTag)
        Try
            'Now Update the Status and Progress Columns
            WriteTranscodeStatus(tcTag, VideoEditingStatus.RippingSubtitle)
            tcTag.VideoEditStatus = VideoEditingStatus.RippingSubtitle

            Dim tblRow As Row
            If Me.transcodeQueueForShowsPanel.Visible Then
                tblRow = GetRowFromTranscodeQueueForShowsTable(tcTag.ID)
                If Not IsNothing(tblRow) Then
                    tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.RippingSubtitle)
                    tblRow.Cells(5).Text = GetActionStr(Actions.Cancel)
                    tblRow.Cells(5).Enabled = True
                    transcodeQueueForShowsTable.InvalidateRow(tblRow)
                End If
            End If

            tblRow = GetRowFromTranscodeQueueForAShowTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.RippingSubtitle)
                tblRow.Cells(5).Text = GetActionStr(Actions.Cancel)
                tblRow.Cells(5).Enabled = True
                transcodeQueueForAShowTable.InvalidateRow(tblRow)
            End If

        Catch ex As Exception
            Throw ex
        Finally
            Me.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Enters the subtitle import step. Progress is fixed at 99, one below the completed value, and
    ''' the action cell is disabled in both grids. Because the status text changes, further subtitle
    ''' ripping ticks are ignored.
    ''' </summary>
    Private Sub UpdateTranscodeRowStatusToSubtitleImporting(ByVal tcTag As TCQTag)
        Try
            'Now Update the Status and Progress Columns
            WriteTranscodeStatus(tcTag, VideoEditingStatus.ImportingSubtitle)
            tcTag.VideoEditStatus = VideoEditingStatus.ImportingSubtitle

            Dim tblRow As Row
            If Me.transcodeQueueForShowsPanel.Visible Then
                tblRow = GetRowFromTranscodeQueueForShowsTable(tcTag.ID)
                If Not IsNothing(tblRow) Then
                    tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.ImportingSubtitle)
                    tblRow.Cells(4).Data = 99
                    tblRow.Cells(5).Text = GetActionStr(Actions.Cancel)
                    tblRow.Cells(5).Enabled = False
                    transcodeQueueForShowsTable.Invalidate()
                End If
            End If

            tblRow = GetRowFromTranscodeQueueForAShowTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.ImportingSubtitle)
                tblRow.Cells(4).Data = 99
                tblRow.Cells(5).Enabled = False
                transcodeQueueForAShowTable.InvalidateRow(tblRow)
            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Completes subtitle ripping. The single-show row shows the completed status at 100, with the
    ''' AddToLibrary action enabled and its icon cleared.
    ''' </summary>
    Private Sub UpdateTranscodeRowStatusToSubtitleRippingCompleted(ByVal tcTag As TCQTag)
        Try
            '*** Update Queue for Shows Table ****
            RemoveRowFromTranscodeQueueForShowsList(tcTag.ID)

            tcTag.ErrorMsg = ""
            tcTag.ImportingVideoFileList = Nothing
            WriteTranscodeStatus(tcTag, VideoEditingStatus.RippingSubtitleCompleted)
            tcTag.VideoEditStatus = VideoEditingStatus.RippingSubtitleCompleted


            Dim tblRow As Row

            ' There is no visibility check here, unlike in the running-state methods, so the row
            ' is removed even from a hidden shows table.
            tblRow = GetRowFromTranscodeQueueForShowsTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                transcodeQueueForShowsTable.TableModel.Rows.Remove(tblRow)
                transcodeQueueForShowsTable.Invalidate()
            End If

            tblRow = GetRowFromTranscodeQueueForAShowTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.RippingSubtitleCompleted)
                tblRow.Cells(4).Data = 100
                tblRow.Cells(5).Text = GetActionStr(Actions.AddToLibrary)
                tblRow.Cells(5).Enabled = True
                If Not IsNothing(tblRow.Cells(6)) Then
                    tblRow.Cells(6).Image = Nothing
                    tblRow.Cells(6).ToolTipText = ""

                End If
                transcodeQueueForAShowTable.InvalidateRow(tblRow)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Records a transcode failure. The job leaves the shows list and the shows table, and both
    ''' VideoEditStatus and LastVideoEditStatus become TranscodingError; none of the status methods
    ''' here reset LastVideoEditStatus. The single-show row keeps its last progress value, gets the
    ''' AddToLibrary action, and shows an error icon with the message as its tooltip.
    ''' </summary>
    Private Sub UpdateTranscodeRowStatusToTranscodingError(ByVal tcTag As TCQTag)
        Try
            '**** Update the Queue for Shows Table ****
            RemoveRowFromTranscodeQueueForShowsList(tcTag.ID)
            ' A message already set by the code that detected the failure is kept, and only an
            ' empty one is replaced with a generic text naming the file from EqTag. ErrorMsg must
            ' not be Nothing, because Equals is called on it.
            If tcTag.ErrorMsg.Equals(String.Empty) Then _
                tcTag.ErrorMsg = "Video [" & tcTag.EqTag.FileName & "] could not be transcoded!"

            WriteTranscodeStatus(tcTag, VideoEditingStatus.TranscodingError)
            tcTag.VideoEditStatus = VideoEditingStatus.TranscodingError
            tcTag.LastVideoEditStatus = VideoEditingStatus.TranscodingError

            Dim tblRow As Row
            tblRow = GetRowFromTranscodeQueueForShowsTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                transcodeQueueForShowsTable.TableModel.Rows.Remove(tblRow)
                transcodeQueueForShowsTable.Invalidate()
            End If

            '**** Update the Queue for a Show Table ****
            tblRow = GetRowFromTranscodeQueueForAShowTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.TranscodingError)
                tblRow.Cells(5).Text = GetActionStr(Actions.AddToLibrary)
                tblRow.Cells(5).Enabled = True
                ' When the row has no error cell yet, one is created and appended so that later
                ' methods find it at index 6. Otherwise the existing cell gets the icon and the
                ' new tooltip.
                If IsNothing(tblRow.Cells(6)) Then
                    Dim cell As New Cell("")
                    AddIconToXPTblCell(cell, transcodeErrorIcon, New CellPadding(2, 0, 0, 0))
                    cell.ToolTipText = tcTag.ErrorMsg
                    tblRow.Cells.Add(cell)
                Else
                    AddIconToXPTblCell(tblRow.Cells(6), transcodeErrorIcon, New CellPadding(2, 0, 0, 0))
                    tblRow.Cells(6).ToolTipText = tcTag.ErrorMsg
                End If
                transcodeQueueForAShowTable.InvalidateRow(tblRow)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Records a failure to import into the library server, using the same steps as the transcoding
    ''' error but with its own default message and status. Progress is set back to 95, the value
    ''' shown while importing, so the bar shows where the job stopped.
    ''' </summary>
    Private Sub UpdateTranscodeRowStatusToVideoImportingError(ByVal tcTag As TCQTag)
        Try
            '**** Update the Queue for Shows Table ****
            RemoveRowFromTranscodeQueueForShowsList(tcTag.ID)

            If tcTag.ErrorMsg.Equals(String.Empty) Then _
                tcTag.ErrorMsg = "Video [" & tcTag.EqTag.FileName & "] could not be imported into the ElvaRia Library Server!"

            WriteTranscodeStatus(tcTag, VideoEditingStatus.ImportingError)
            tcTag.VideoEditStatus = VideoEditingStatus.ImportingError
            tcTag.LastVideoEditStatus = VideoEditingStatus.ImportingError

            Dim tblRow As Row
            tblRow = GetRowFromTranscodeQueueForShowsTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                transcodeQueueForShowsTable.TableModel.Rows.Remove(tblRow)
                transcodeQueueForShowsTable.Invalidate()
            End If

            '**** Update the Queue for a Show Table ****
            tblRow = GetRowFromTranscodeQueueForAShowTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.ImportingError)
                tblRow.Cells(4).Data = 95
                tblRow.Cells(5).Text = GetActionStr(Actions.AddToLibrary)
                tblRow.Cells(5).Enabled = True
                If IsNothing(tblRow.Cells(6)) Then
                    Dim cell As New Cell("")
                    AddIconToXPTblCell(cell, transcodeErrorIcon, New CellPadding(2, 0, 0, 0))
                    cell.ToolTipText = tcTag.ErrorMsg
                    tblRow.Cells.Add(cell)
                Else
                    AddIconToXPTblCell(tblRow.Cells(6), transcodeErrorIcon, New CellPadding(2, 0, 0, 0))
                    tblRow.Cells(6).ToolTipText = tcTag.ErrorMsg
                End If
                transcodeQueueForAShowTable.InvalidateRow(tblRow)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Records a subtitle extraction failure using the same steps as the other error methods.
    ''' Progress is set to 100, and the subtitle error icon is used instead of the transcode error
    ''' icon.
    ''' </summary>
    Private Sub UpdateTranscodeRowStatusToSubtitleRippingError(ByVal tcTag As TCQTag)
        Try
            '**** Update the Queue for Shows Table ****
            RemoveRowFromTranscodeQueueForShowsList(tcTag.ID)

            If tcTag.ErrorMsg.Equals(String.Empty) Then _
                tcTag.ErrorMsg = "Encountered an error whilst extracting subtitle."

            WriteTranscodeStatus(tcTag, VideoEditingStatus.RippingSubtitleError)
            tcTag.VideoEditStatus = VideoEditingStatus.RippingSubtitleError
            tcTag.LastVideoEditStatus = VideoEditingStatus.RippingSubtitleError

            Dim tblRow As Row
            tblRow = GetRowFromTranscodeQueueForShowsTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                transcodeQueueForShowsTable.TableModel.Rows.Remove(tblRow)
                transcodeQueueForShowsTable.Invalidate()
            End If

            '**** Update the Queue for a Show Table ****
            tblRow = GetRowFromTranscodeQueueForAShowTable(tcTag.ID)

            If Not IsNothing(tblRow) Then
                tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.RippingSubtitleError)
                tblRow.Cells(4).Data = 100
                tblRow.Cells(5).Text = GetActionStr(Actions.AddToLibrary)
                tblRow.Cells(5).Enabled = True
                If IsNothing(tblRow.Cells(6)) Then
                    Dim cell As New Cell("")
                    ' This icon is shared with the subtitle import failure below.
                    AddIconToXPTblCell(cell, srtImportingErrorIcon, New CellPadding(2, 0, 0, 0))
                    cell.ToolTipText = tcTag.ErrorMsg
                    tblRow.Cells.Add(cell)
                Else
                    AddIconToXPTblCell(tblRow.Cells(6), srtImportingErrorIcon, New CellPadding(2, 0, 0, 0))
                    tblRow.Cells(6).ToolTipText = tcTag.ErrorMsg
                End If
                transcodeQueueForAShowTable.InvalidateRow(tblRow)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Records a subtitle import failure with its own default message and status. Progress goes to
    ''' 100 and AddToLibrary is enabled. The subtitle error icon is shown with the message as its
    ''' tooltip.
    ''' </summary>
    Private Sub UpdateTranscodeRowStatusToSubtitleImportingError(ByVal tcTag As TCQTag)
        Try
            RemoveRowFromTranscodeQueueForShowsList(tcTag.ID)

            ' The existing message wins when it is not empty, so a specific reason set earlier is
            ' not overwritten by this generic one.
            If tcTag.ErrorMsg.Equals(String.Empty) Then _
                tcTag.ErrorMsg = "Encountered an error whilst importing subtitle."


            WriteTranscodeStatus(tcTag, VideoEditingStatus.ImportingSubtitleError)
            tcTag.VideoEditStatus = VideoEditingStatus.ImportingSubtitleError
            tcTag.LastVideoEditStatus = VideoEditingStatus.ImportingSubtitleError

            Dim tblRow As Row
            tblRow = GetRowFromTranscodeQueueForShowsTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                transcodeQueueForShowsTable.TableModel.Rows.Remove(tblRow)
                transcodeQueueForShowsTable.Invalidate()
            End If

            '**** Update the Queue for a Show Table ****
            tblRow = GetRowFromTranscodeQueueForAShowTable(tcTag.ID)
            If Not IsNothing(tblRow) Then
                tblRow.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.ImportingSubtitleError)
                tblRow.Cells(4).Data = 100
                tblRow.Cells(5).Text = GetActionStr(Actions.AddToLibrary)
                tblRow.Cells(5).Enabled = True
                If IsNothing(tblRow.Cells(6)) Then
                    Dim cell As New Cell("")
                    AddIconToXPTblCell(cell, srtImportingErrorIcon, New CellPadding(2, 0, 0, 0))
                    cell.ToolTipText = tcTag.ErrorMsg
                    tblRow.Cells.Add(cell)
                Else
                    AddIconToXPTblCell(tblRow.Cells(6), srtImportingErrorIcon, New CellPadding(2, 0, 0, 0))
                    tblRow.Cells(6).ToolTipText = tcTag.ErrorMsg
                End If
                transcodeQueueForAShowTable.InvalidateRow(tblRow)
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

#End Region

End Class
