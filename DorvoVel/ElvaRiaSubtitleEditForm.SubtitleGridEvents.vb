Imports System.Xml.XPath
Imports System.Threading
Imports System.ComponentModel

Imports ElvaRia.Core.Base.CvComponents.CvCommonFolder
Imports ElvaRia.Core.Base.CvControls.CvRichTextBoxControl
Imports ElvaRia.Core.Base.CvStringUtils
Imports ElvaRia.Core.Base.CvControls.CvLib
Imports ElvaRia.Core.Base.CvControls.CvCvsToStl

Imports FenviNor.CvPackage
Imports FenviNor.CvPackage.Package
Imports FenviNor.CvPackage.Cvpj
Imports FenviNor.CvPackage.Cvsl
Imports FenviNor.CvPackage.Cvsa

Imports CaptureAndConvert.CvDirectShow
Imports ElvaRia.Components.FootPedal

Partial Friend Class ElvaRiaSubtitleEditForm
    Inherits Form

    '-------------------------------------------------------------------------------
    ' Others:
    '   Private member variables.
    '-------------------------------------------------------------------------------


#Region "Others regarding the data grid"

    ' The subtitle table object.

    ' Subtitle item context menu

#End Region


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles when ending editing a cell.
    '-------------------------------------------------------------------------------
    Private Sub dgSubtitleItem_CellEndEdit(ByVal sender As Object, _
                                           ByVal e As DataGridViewCellEventArgs) Handles dgvSubtitleItem.CellEndEdit

        Try
            ' WaitOne blocks until this thread owns the mutex, so the flag reset is serialized
            ' with the other handlers that take mutMainProcess. ReleaseMutex runs only on the path
            ' where the mutex was acquired.
            If (mutMainProcess.WaitOne) Then
                Try
                    ' Reset the suspend update flag
                    blSuspendDataGridUpdate = False
                Catch exThreadAbort As Threading.ThreadAbortException
                    ' The thread abort is caught first and rethrown so that the general handler
                    ' below does not log an abort as an editing error.
                    Throw exThreadAbort
                Catch ex As Exception
                    CvLog.RecordMessage(ex, "Error occurred while ending editing the cell.", "{94885290-90F6-40f9-A91D-CF576970A184}")
                Finally
                    mutMainProcess.ReleaseMutex()
                End Try
            End If
        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while ending editing cell.", "{08BB3017-CC2A-444d-894F-F35397790CA3}")
        End Try

    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles CellClick event of the datagridview.
    '   This is used only for the time column. If the time column is clicked, the
    '   cursor will be positioned to the right position.
    '-------------------------------------------------------------------------------
    Private Sub dgvSubtitleItem_CellClick(ByVal sender As Object, _
                                          ByVal e As DataGridViewCellEventArgs) Handles _
                                                dgvSubtitleItem.CellClick
        Dim rwSubtitleItem As CvSubtitleSet.CvSubtitleItemRow = Nothing

        Try
            ' Seek only when exactly one row is selected and the clicked row is a real table row.
            ' The grid's new-row placeholder has index Rows.Count, and the header row has -1.
            If Not ((dgvSubtitleItem.SelectedRows.Count <> 1) Or (e.RowIndex < 0) Or (e.RowIndex >= Me.dsSubtitle.CvSubtitleItem.Rows.Count)) Then

                ' This relies on the grid row index equal to the index in CvSubtitleItem.Rows,
                ' i.e. the grid shows the table rows in table order.
                rwSubtitleItem = Me.dsSubtitle.CvSubtitleItem.Rows.Item(e.RowIndex)

                ' The column is matched by DataPropertyName rather than by index, so moving the
                ' grid columns does not change which time is used.
                If dgvSubtitleItem.CurrentCell.OwningColumn.DataPropertyName = dsSubtitle.CvSubtitleItem.StartTimeStringColumn.ColumnName Then

                    ' Start time was selected.
                    ' The current position is set to the start position with this subtitle item
                    cntPlayer.CurrentPositionIn100NanoSec = rwSubtitleItem.StartTime

                ElseIf dgvSubtitleItem.CurrentCell.OwningColumn.DataPropertyName = dsSubtitle.CvSubtitleItem.EndTimeStringColumn.ColumnName Then

                    ' The end time was selectd.
                    ' The current position is set to the end position with this subtitle item
                    cntPlayer.CurrentPositionIn100NanoSec = rwSubtitleItem.EndTime

                End If

            End If

        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while clicking a cell.", "{EDF8C930-7459-42ba-B343-782F5D9494D6}")
        End Try

    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles the CellPainting event of the Subtitle Item datagrid.
    ' Others:
    '   Paint the column headings and the unselected odd rows of the datagrid.
    '-------------------------------------------------------------------------------
    Private Sub dgvSubtitleItem_CellPainting(ByVal sender As Object, _
                                             ByVal e As DataGridViewCellPaintingEventArgs) Handles _
                                                dgvSubtitleItem.CellPainting

        Try

            ' A RowIndex below zero is the column header row. It gets a vertical blue gradient
            ' with white text.
            If (e.RowIndex < 0) Then

                ' Column heading
                Using brHeader As New Drawing2D.LinearGradientBrush(e.CellBounds, Color.DodgerBlue, _
                    Color.DarkBlue, Drawing2D.LinearGradientMode.Vertical)
                    e.Graphics.FillRectangle(brHeader, e.CellBounds)
                End Using

                ' Only LineAlignment is set, so the header text is centred vertically and left at
                ' the default near alignment horizontally.
                Using sfHeader As New StringFormat() With { _
                                            .LineAlignment = StringAlignment.Center _
                                      }
                    e.Graphics.DrawString(e.FormattedValue, e.CellStyle.Font, Brushes.White, _
                                          e.CellBounds, sfHeader)
                End Using

                ' Handled stops the grid from painting the default header over the gradient.
                e.Handled = True

            ElseIf (e.RowIndex Mod 2) = 1 AndAlso (e.State And DataGridViewElementStates.Selected) = 0 AndAlso (e.ColumnIndex >= 0) Then

                ' Data row.
                e.Graphics.FillRectangle(Brushes.LightCyan, e.CellBounds)
                ' The border and content are painted after the background fill; PaintContent alone
                ' would leave the cell without its grid lines.
                e.Paint(e.CellBounds, DataGridViewPaintParts.Border)
                e.PaintContent(e.CellBounds)

                ' Without Handled the default painting would overwrite the cyan background. Only
                ' odd, unselected data cells reach here; ColumnIndex -1 (the row header) keeps
                ' default painting.
                e.Handled = True

            End If

        Catch ex As Exception
            ' Painting errors go to the console only, not to CvLog, because this runs on every
            ' repaint.
            Console.WriteLine(ex.ToString())
        End Try

    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles the SelectionChanged event of the Subtitle Item datagrid
    ' Others:
    '   If the current cell is not empty, set the current postion of the media player
    '   to the start time of the current subtitle item.
    '-------------------------------------------------------------------------------
    Private Sub dgSubtitleItem_SelectionChanged(ByVal sender As System.Object, _
                                                ByVal e As System.EventArgs) Handles _
                                                    dgvSubtitleItem.SelectionChanged
        Dim cmmSubtitle As CurrencyManager = Nothing
        Dim rwSubtitleItem As CvSubtitleSet.CvSubtitleItemRow = Nothing

        Try
            ' These checks run before taking the mutex. While the context menu is open or a UI
            ' update is suspended, a selection change must not move the player.
            If (cntPlayer Is Nothing Or _
                blSuspendUiUpdate Or _
                blSuspendDataGridUpdate) Then

                Exit Sub

            End If

            ' CurrentCell can be Nothing while the grid rebinds. A row index of Rows.Count is the
            ' new-row placeholder, which has no table row.
            If (dgvSubtitleItem.CurrentCell Is Nothing) Then
                Exit Sub
            ElseIf (dgvSubtitleItem.CurrentCell.RowIndex >= Me.dsSubtitle.CvSubtitleItem.Rows.Count) Then
                Exit Sub
            End If

            If (mutMainProcess.WaitOne()) Then

                Try
                    ' Make the editing text box hind
                    Me.HindEditingTextBox()

                    cmmSubtitle = Me.BindingContext(Me.dsSubtitle, Me.dsSubtitle.CvSubtitleItem.TableName)
                    ' The binding position is checked separately from the grid's current cell;
                    ' both must point inside the table before a row is read.
                    If ((cmmSubtitle.Position < 0) Or (cmmSubtitle.Position >= Me.dsSubtitle.CvSubtitleItem.Rows.Count)) Then
                        Exit Sub
                    End If

                    rwSubtitleItem = Me.dsSubtitle.CvSubtitleItem.Rows.Item(Me.dgvSubtitleItem.CurrentCell.RowIndex)
                    ' Reading StartTime from a deleted row throws, so deleted rows are skipped
                    ' entirely.
                    If (rwSubtitleItem.RowState <> DataRowState.Deleted) Then
                        ' First of all, stop playing selected section
                        Me.StopPlayingSelectedSection()

                        ' If the subtitle item is not deleted, set player's current position
                        cntPlayer.CurrentPositionIn100NanoSec = rwSubtitleItem.StartTime
                        ' After the seek, a stopped player is put into paused state. A playing or
                        ' paused player keeps its state.
                        If (cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Stopped) Then
                            cntPlayer.Pause()
                        End If

                        ' Update the subtitle text.
                        UpdateEditorText()
                    End If
                Catch exThreadAbort As Threading.ThreadAbortException
                    Throw exThreadAbort
                Catch ex As Exception
                    CvLog.RecordMessage(ex, "Error occurred while handling current cell item changed event.", "{70232718-F5AD-4ee4-9F56-623B6E821202}")
                Finally
                    ' Exit Sub inside the Try still runs this Finally, so the early exit above
                    ' does not leave the mutex held.
                    mutMainProcess.ReleaseMutex()
                End Try

            End If

        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling current cell item changed event.", "{91985530-0B6F-4752-8F87-85B2B6AE8287}")
        End Try
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles the KeyDown event of the Subtitle Item datagrid
    '-------------------------------------------------------------------------------
    Private Sub dgSubtitleItem_KeyDown(ByVal sender As System.Object, _
                                       ByVal e As System.Windows.Forms.KeyEventArgs) Handles _
                                        dgvSubtitleItem.KeyDown
        ' nothing needs to do here
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles the Resize event of the datagridview.
    ' Others:
    '   Capture the width changes. Because the width of the Subtitle Item column
    '   won't change when re-size the datagrid view, we need to update it manually.
    '   Use the record of the previous width of the datagridview and maintain
    '   a record of the original width of the datagridview. 
    '   If the value of the new width is not equal to the the original value, 
    '   then we need to change the width of the subtitle item datagrid view column
    '   but not the ending width of the Subtitle Item column.
    '-------------------------------------------------------------------------------
    Private Sub dgSubtitleItem_Resize(ByVal sender As System.Object, _
                                      ByVal e As System.EventArgs) Handles dgvSubtitleItem.Resize
        ' The text column takes up the whole width change of the grid. For example, a grid going
        ' from 600 to 650 pixels widens the column by 50; shrinking to 580 narrows it by 20.
        ' intOrgDataGridWidth must hold the grid width from before the first resize. If the new
        ' column width falls below its MinimumWidth, the assignment throws. The exception is
        ' logged, and intOrgDataGridWidth is then not updated either.
        Try
            ' Update the width of subtitles column
            dgvSubtitleColSubtitleText.Width += (dgvSubtitleItem.Width - intOrgDataGridWidth)

            ' Update the original dategrid width.
            intOrgDataGridWidth = dgvSubtitleItem.Width

        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while resizing the subtitle datatable.", "{6FB29FFB-00C8-4b23-A54B-A1FB81A0F820}")
        End Try
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles the Enter event of the Subtitle Item datagrid
    '-------------------------------------------------------------------------------
    Private Sub dgSubtitleItem_Enter(ByVal sender As System.Object, _
                                     ByVal e As System.EventArgs) Handles dgvSubtitleItem.Enter
        '   Nothing needs to do here.
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handler
    '   Handles the Leave event of the datagridview.
    '-------------------------------------------------------------------------------
    Private Sub dgSubtitleItem_Leave(ByVal sender As System.Object, _
                                     ByVal e As System.EventArgs) Handles dgvSubtitleItem.Leave
        ' nothing is done here.
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles the GotFocus event of the datagridview
    '-------------------------------------------------------------------------------
    Private Sub dgSubtitleItem_GotFocus(ByVal sender As System.Object, _
                                        ByVal e As System.EventArgs) Handles dgvSubtitleItem.GotFocus
        ' Nothing
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handler
    '   Handles the LostFocus event of the datagridview
    '-------------------------------------------------------------------------------
    Private Sub dgSubtitleItem_LostFocus(ByVal sender As System.Object, _
                                         ByVal e As System.EventArgs) Handles dgvSubtitleItem.LostFocus
        ' Nothing
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles the CellMoeuseUp event of the datagridview
    ' Others:
    '   Nothing
    '-------------------------------------------------------------------------------
    Private Sub dgSubtitleItem_CellMouseUp(ByVal sender As System.Object, _
                                           ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles _
                                                dgvSubtitleItem.CellMouseUp
        ' Nothing
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles the CellMouseClick event of datagridview
    ' Others:
    '   Nothing
    '-------------------------------------------------------------------------------
    Private Sub dgSubtitleItem_CellMouseClick(ByVal sender As System.Object, _
                                              ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles _
                                                dgvSubtitleItem.CellMouseClick
        ' Nothing
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles CellMouseDown event of the subtitle item datagridview.
    ' Others:
    '   Change the mode to edit mode.
    '-------------------------------------------------------------------------------
    Private Sub dgSubtitleItem_CellMouseDown(ByVal sender As System.Object, _
                                             ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles _
                                                dgvSubtitleItem.CellMouseDown
        Dim intColumnIndex As Integer = 0, intRowIndex As Integer = 0
        Dim cmmSubtitleSet As CurrencyManager = Nothing

        Try

            ' Without a player none of the mode or selection changes below are made.
            If (Me.cntPlayer Is Nothing) Then
                Exit Sub
            End If

            ' Reset the suspend updating data grid flag.
            blSuspendDataGridUpdate = False

            ' Reset the current editing mode to edit mode.
            CurrentEditMode = EditMode.Edit

            ' Get the currency manger for the subtitle 
            cmmSubtitleSet = Me.BindingContext(Me.dsSubtitle, Me.dsSubtitle.CvSubtitleItem.TableName)

            ' Stop the player if it's playing.
            If (Me.cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Playing) Then
                ' Only a playing player is paused. A stopped or already paused player is left
                ' alone.
                Me.cntPlayer.Pause()
            End If


            ' Multi-row selections are left untouched so that the user's selection is not
            ' collapsed to one row.
            If (dgvSubtitleItem.SelectedRows.Count <> 1) Then
                '   Only one row can be selected by the datagrid.
                '   So we do nothing here.
                Exit Sub
            End If

            ' Get the index of the row and column.
            intRowIndex = e.RowIndex
            ' -1 is the column header, and Rows.Count is the new-row placeholder; neither has a
            ' table row to bind to.
            If ((intRowIndex >= 0) And (intRowIndex < Me.dsSubtitle.CvSubtitleItem.Rows.Count)) Then

                ' Save the current row index
                cmmSubtitleSet.Position = e.RowIndex

                ' Save the current column index
                intColumnIndex = e.ColumnIndex

                ' -1 is the row header. Column index 2 is taken to be the subtitle text column.
                If (intColumnIndex < 0) Then
                    ' If no column is specified, we select the subtitle text column.
                    intColumnIndex = 2
                End If

                ' Setting CurrentCell can change the selection, so the row at the binding position
                ' is selected explicitly afterwards.
                dgvSubtitleItem.CurrentCell = dgvSubtitleItem(intColumnIndex, intRowIndex)
                dgvSubtitleItem.Rows(cmmSubtitleSet.Position).Selected = True
            End If
        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling CellMouseDown event.", "{5CE82BED-4E8D-43d2-92A2-02CC857D47CF}")
        End Try

    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles a CellContentClick event
    ' Others:
    '   Nothing
    '-------------------------------------------------------------------------------
    Private Sub dgSubtitleItem_CellContentClick(ByVal sender As System.Object, _
                                                ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _
                                                    dgvSubtitleItem.CellContentClick
        Try
        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while clicking the datagrid view cell content.", "{3291B689-900C-4e1f-91B6-4D008A3D59FD}")
        End Try
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles DoubleClick event of datagridivew.
    ' Others:
    '   Nothing.
    '-------------------------------------------------------------------------------
    Private Sub dgSubtitleItem_DoubleClick(ByVal sender As System.Object, _
                                           ByVal e As System.EventArgs) Handles _
                                              dgvSubtitleItem.DoubleClick
        Try
        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while double clicking a subtitle item.", "{C8150539-1171-43db-B6F6-EA8D31EDE511}")
        End Try

    End Sub


    ' Handles the double click action on a cell contents.
    Private Sub dgvSubtitleItem_CellContentDoubleClick(ByVal sender As Object, _
                                                       ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles _
                                                            dgvSubtitleItem.CellContentDoubleClick
        Try
            ' CurrentCell may be Nothing; the resulting exception is caught and logged below.
            ' Cells in other columns are ignored.
            If (dgvSubtitleItem.CurrentCell.OwningColumn.DataPropertyName = dsSubtitle.CvSubtitleItem.StartTimeStringColumn.ColumnName) Then
                Me.SwitchTimeEdit(EditField.StartTime)
            ElseIf (dgvSubtitleItem.CurrentCell.OwningColumn.DataPropertyName = dsSubtitle.CvSubtitleItem.EndTimeStringColumn.ColumnName) Then
                Me.SwitchTimeEdit(EditField.EndTime)
            End If

        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while doulbe click a cell content.", "{9E56CE6A-DBEC-4be4-B2EE-BE262F66C44C}")
        End Try
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handler
    '   Handles the Openning event of the subtitle item context menu 
    ' Others:
    '   Nothing
    '-------------------------------------------------------------------------------
    Private Sub cmsSubtitleItem_Opening(ByVal sender As Object, _
                                        ByVal e As System.ComponentModel.CancelEventArgs) _
                                        Handles cmsSubtitleItem.Opening
        Dim cmmSubtitleSet As CurrencyManager = Nothing
        Dim blAllSequence As Boolean
        Dim intLastIndex As Integer, intIndex As Integer
        Dim drwSelectRow As DataGridViewRow

        Try

            ' Once the context menu is popup, we suspend the update of the data grid
            blSuspendDataGridUpdate = True

            ' Get the currency manger for the subtitle 
            cmmSubtitleSet = Me.BindingContext(Me.dsSubtitle, Me.dsSubtitle.CvSubtitleItem.TableName)
            ' -1 means the binding has no current row, so only Add is shown. Insert and Remove
            ' keep whatever visibility they had from the last opening.
            If (cmmSubtitleSet.Position = -1) Then

                cmsSubtitleItemAdd.Visible = True

            ElseIf (cmmSubtitleSet.Position > (Me.dsSubtitle.CvSubtitleItem.Rows.Count - 1)) Then

                ' Empty row
                cmsSubtitleItemAdd.Visible = True
                cmsSubtitleItemInsert.Visible = False
                cmsSubtitleItemRemove.Visible = False

                ' Remove, insert and update should not be enabled.
            ElseIf (Me.dgvSubtitleItem.SelectedRows.Count = 0) Then

                ' Empty row
                cmsSubtitleItemAdd.Visible = True
                cmsSubtitleItemInsert.Visible = False
                cmsSubtitleItemRemove.Visible = False

                ' Remove, insert and update should not be enabled.
            ElseIf (Me.dgvSubtitleItem.SelectedRows.Count = 1) Then

                ' For time update
                cmsSubtitleItemUpdateTimeWithCurrent.Visible = True

                ' Add and insert should be enabled.
                cmsSubtitleItemAdd.Visible = True
                cmsSubtitleItemInsert.Visible = True

                ' Remove should be enabled.
                cmsSubtitleItemRemove.Visible = True

            ElseIf (Me.dgvSubtitleItem.SelectedRows.Count > 1) Then

                ' Only add and remove should be enabled.
                cmsSubtitleItemAdd.Visible = True
                cmsSubtitleItemInsert.Visible = False
                cmsSubtitleItemRemove.Visible = True

                ' Check if the rows are sequencetial.
                intLastIndex = -1
                blAllSequence = True
                Try
                    ' Rows are consecutive when each index differs from the previous one by
                    ' exactly 1 in either direction, because SelectedRows is not guaranteed to be
                    ' in ascending order. For example 5, 4, 3 passes, but 3, 5 stops the loop at
                    ' the second row.
                    For intIndex = 0 To Me.dgvSubtitleItem.SelectedRows.Count - 1
                        ' Set to nothing first
                        drwSelectRow = Nothing

                        ' Get the row 
                        drwSelectRow = Me.dgvSubtitleItem.SelectedRows.Item(intIndex)

                        ' Check if the last index is inited and the current related on the last
                        If (intLastIndex <> -1) Then
                            If (drwSelectRow.Index = (intLastIndex + 1)) Or _
                                (drwSelectRow.Index = (intLastIndex - 1)) Then
                                ' Related
                            Else
                                ' Not related
                                blAllSequence = False
                            End If
                        End If

                        ' Save the index
                        intLastIndex = drwSelectRow.Index

                        ' Check if need break.
                        If (Not blAllSequence) Then
                            Exit For
                        End If
                    Next intIndex

                Catch exThreadAbort As Threading.ThreadAbortException
                    Throw exThreadAbort
                Catch ex As Exception
                    CvLog.RecordMessage(ex, "Error occurred while checking if the selection are continuous.", "{4E06A988-58C7-4438-AF28-59507034BF12}")
                End Try

            End If

            ' Play From Here is offered only for a paused player with exactly one selected row.
            ' With no player, the items keep their previous visibility.
            If (cntPlayer Is Nothing) Then

                ' The playback is not ready.
                ' Plays from here or this section should not be enabled

            ElseIf (cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Paused) Then

                ' only one row can be selected in this case.
                If (Me.dgvSubtitleItem.SelectedRows.Count = 1) Then
                    cmsSubtitleItemPlayFromHere.Visible = True
                    cmsSubtitleItemSepPlayback.Visible = True
                Else
                    cmsSubtitleItemPlayFromHere.Visible = False
                    cmsSubtitleItemSepPlayback.Visible = False
                End If
            Else
                cmsSubtitleItemPlayFromHere.Visible = False
                cmsSubtitleItemSepPlayback.Visible = False
            End If

            ' Is the time column selected?
            If (Me.dgvSubtitleItem.CurrentCell Is Nothing) Then

                ' Update is disabled here.
                cmsSubtitleItemUpdateTimeWithCurrent.Visible = False
                cmsSubtitleItemSepUpdateTime.Visible = False

            ElseIf ((Me.dgvSubtitleItem.CurrentCell.RowIndex < 0) Or (Me.dgvSubtitleItem.CurrentCell.RowIndex >= Me.dsSubtitle.CvSubtitleItem.Rows.Count)) Then

                ' Update is disabled here
                cmsSubtitleItemUpdateTimeWithCurrent.Visible = False
                cmsSubtitleItemSepUpdateTime.Visible = False

            ElseIf ((Me.dgvSubtitleItem.CurrentCell.ColumnIndex < 0) Or (Me.dgvSubtitleItem.CurrentCell.ColumnIndex >= 2)) Then

                ' Update is disabled here
                cmsSubtitleItemUpdateTimeWithCurrent.Visible = False
                cmsSubtitleItemSepUpdateTime.Visible = False

            Else

                ' Update is enabled here
                cmsSubtitleItemUpdateTimeWithCurrent.Visible = True
                cmsSubtitleItemSepUpdateTime.Visible = True

            End If

        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling subtitle context menu openning event.", "{C1660F8C-C033-4809-A5D0-39014E2E431C}")
        End Try

    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles Close event of the subtitle item context menu
    ' Others:
    '   Nothing
    '-------------------------------------------------------------------------------
    Private Sub cmsSubtitleItem_Closed(ByVal sender As Object, _
                                       ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs) Handles _
                                                cmsSubtitleItem.Closed


        Try
            ' The flag is reset under the same mutex that SelectionChanged holds while it reads
            ' the grid.
            If (mutMainProcess.WaitOne) Then

                Try
                    ' Resume the data grid update once the menu is closed.
                    blSuspendDataGridUpdate = False
                Catch exThreadAbort As Threading.ThreadAbortException
                    Throw exThreadAbort
                Catch ex As Exception
                    CvLog.RecordMessage(ex, "Error occurred when subtitle item context menu closed.", "{1AB03E14-014F-4d21-B300-7CBD614394FF}")
                Finally
                    mutMainProcess.ReleaseMutex()
                End Try
            End If
        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred when subtitle item context menu closed.", "{9F720451-B73E-40b5-8552-9A53E9C948A1}")
        End Try
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles the Click event of the Play From Here menu item.
    ' Others:
    '   Start playing from the selected row.
    '-------------------------------------------------------------------------------
    Private Sub cmsPlayFromHere_Click(ByVal sender As Object, _
                                      ByVal e As System.EventArgs) Handles _
                                        cmsSubtitleItemPlayFromHere.Click
        Try

            ' A playing player is not restarted. Any section playback is stopped first so that its
            ' end point does not halt this playback.
            If (cntPlayer Is Nothing) Then
                Exit Sub
            ElseIf (cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Playing) Then
                Exit Sub
            End If

            ' Stop playing the selected section
            Me.StopPlayingSelectedSection()
            Me.cntPlayer.Play()

        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while play from here event.", "{4B751D5F-3A94-4ff8-832F-E59404A4B66F}")
        End Try
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles the Click event of the Play This Section Only menu item.
    ' Others:
    '   Start playing from the start of the section and stop at the end of the 
    '   section.
    '-------------------------------------------------------------------------------
    Private Sub cmsSubtitleItemPlayThisSectionOnly_Click(ByVal sender As System.Object, _
                                                         ByVal e As System.EventArgs) Handles _
                                                            cmsSubtitleItemPlayCurrentSectionOnly.Click
        Try
            ' Set the current mode to edit mode.
            CurrentEditMode = EditMode.Edit

            ' Start playing from start of current section
            Me.StartPlayingCurrentSection()
        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while start to play the selected section.", "{38F53FDF-F08D-4da5-8D6D-757DF4D5C2C5}")
        End Try
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles Click event the Update With Current Time menu element of subtitle
    '   item context menu.
    ' Others:
    '   Update the current time to the selected time cell of selected row.
    '-------------------------------------------------------------------------------
    Private Sub cmsSubtitleItemUpdateTimeWithCurrent_Click(ByVal sender As System.Object, _
                                                           ByVal e As System.EventArgs) Handles _
                                                                cmsSubtitleItemUpdateTimeWithCurrent.Click
        Dim rwCurSubtitleItem, rwPreSubtitleItem, rwNextSubtitleItem As CvSubtitleSet.CvSubtitleItemRow
        rwPreSubtitleItem = Nothing
        rwCurSubtitleItem = Nothing
        rwNextSubtitleItem = Nothing

        Try
            ' Only a single selected row is updated. The current cell decides whether the start or
            ' the end time is set.
            If (Me.dgvSubtitleItem.SelectedRows.Count = 1) Then

                ' Get the subtitle item related to the selected table.
                If (Me.dgvSubtitleItem.CurrentCell.OwningColumn.DataPropertyName = dsSubtitle.CvSubtitleItem.StartTimeStringColumn.ColumnName) Then

                    ' We update the start time 
                    rwCurSubtitleItem = Me.dsSubtitle.CvSubtitleItem.Rows(Me.dgvSubtitleItem.CurrentCell.RowIndex)

                    ' Update the start time.
                    rwCurSubtitleItem.StartTime = cntPlayer.CurrentPositionIn100NanoSec

                    If (Me.dgvSubtitleItem.CurrentCell.RowIndex > 0) Then
                        ' Not the first row
                        rwPreSubtitleItem = Me.dsSubtitle.CvSubtitleItem.Rows(Me.dgvSubtitleItem.CurrentCell.RowIndex - 1)
                        ' The previous line is clipped so that it ends no later than the new
                        ' start. For example, a previous end of 12.0 s with a new start of 11.5 s
                        ' sets the previous end to 11.5 s. Only the directly preceding row is
                        ' adjusted.
                        If (rwPreSubtitleItem.EndTime > rwCurSubtitleItem.StartTime) Then
                            rwPreSubtitleItem.EndTime = rwCurSubtitleItem.StartTime
                        End If
                    End If

                    ' Accept changes.
                    Me.dsSubtitle.AcceptChanges()

                ElseIf (Me.dgvSubtitleItem.CurrentCell.OwningColumn.DataPropertyName = dsSubtitle.CvSubtitleItem.EndTimeStringColumn.ColumnName) Then

                    ' We update the end time
                    rwCurSubtitleItem = Me.dsSubtitle.CvSubtitleItem.Rows(Me.dgvSubtitleItem.CurrentCell.RowIndex)

                    ' Update the end time.
                    rwCurSubtitleItem.EndTime = cntPlayer.CurrentPositionIn100NanoSec

                    ' Adjust the start time of the next item
                    If ((Me.dgvSubtitleItem.CurrentCell.RowIndex + 1) < Me.dsSubtitle.CvSubtitleItem.Rows.Count) Then
                        ' Not the last row
                        rwNextSubtitleItem = Me.dsSubtitle.CvSubtitleItem.Rows(Me.dgvSubtitleItem.CurrentCell.RowIndex + 1)
                        ' The next line is pushed so that it starts no earlier than the new end.
                        ' For example, a new end of 20.0 s and a next start of 19.5 s move the
                        ' next start to 20.0 s.
                        If (rwCurSubtitleItem.EndTime > rwNextSubtitleItem.StartTime) Then
                            rwNextSubtitleItem.StartTime = rwCurSubtitleItem.EndTime
                        End If
                    End If

                    ' Accapt changes.
                    Me.dsSubtitle.AcceptChanges()

                End If
            End If
        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating time with current time.", "{0796D9F1-8837-4e3e-A7D6-D81D4EB26588}")
        End Try
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles Click event the Add menu element of subtitle item context menu.
    ' Others:
    '   Add a new subtitle item.
    '-------------------------------------------------------------------------------
    Private Sub cmsSubtitleItemAdd_Click(ByVal sender As System.Object, _
                                         ByVal e As System.EventArgs) Handles _
                                            cmsSubtitleItemAdd.Click

        Try

            ' The flag guards against re-entry. While it is set, SelectionChanged also ignores the
            ' selection changes that switching the edit mode may cause.
            If (blSuspendUiUpdate) Then
                Exit Sub
            End If

            ' Suspend the UI update
            blSuspendUiUpdate = True

            '-------------------------------------------------------------------------------
            ' In Edit mode:
            '   Switch to Add at the current position
            ' In Add mode:
            '   Cancel the add mode
            ' In Insert mode:
            '   This case should have been trapped before calling this method
            '-------------------------------------------------------------------------------
            CurrentEditMode = EditMode.Add

            ' Resume the UI update
            blSuspendUiUpdate = False


        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            ' Resume the UI update
            blSuspendUiUpdate = False
            CvLog.RecordMessage(ex, "Error occurred while adding new item.", "{09FA7830-0986-4680-A873-1A6E7CF43BB3}")
        End Try

    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles Click event the Split menu element of subtitle item context menu.
    '-------------------------------------------------------------------------------
    Private Sub cmsSubtitleItemSplit_Click(ByVal sender As System.Object, _
                                           ByVal e As System.EventArgs) Handles _
                                            cmsSubtitleItemSplit.Click
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles Click event the Merge menu element of subtitle item context menu.
    '-------------------------------------------------------------------------------
    Private Sub cmsSubtitleItemMerge_Click(ByVal sender As System.Object, _
                                           ByVal e As System.EventArgs) Handles _
                                                cmsSubtitleItemMerge.Click
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles Click event the Delete menu element of subtitle item context menu.
    ' Others:
    '   Remove the current subtitle item rows.
    '-------------------------------------------------------------------------------
    Private Sub cmsSubtitleItemRemove_Click(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) Handles _
                                                cmsSubtitleItemRemove.Click
        ' Delete the selected subtitle items.
        Me.OnRemoveSelectedSubtitleItems()
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles Click event the Insert menu element of subtitle item context menu.
    '-------------------------------------------------------------------------------
    Private Sub cmsSubtitleItemInsert_Click(ByVal sender As System.Object, _
                                            ByVal e As System.EventArgs) Handles _
                                                 cmsSubtitleItemInsert.Click
        Try
            ' Insert a new subtitle item
            Me.InsertNewSubtitleItem()
        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while inserting a new subtitle item.", "{9D0F0477-7879-4027-8B80-3F6872844515}")
        End Try
    End Sub


    '-------------------------------------------------------------------------------
    ' Event handlers
    '   Handles pre-confligt button.
    '-------------------------------------------------------------------------------
    Private Sub btnPreConflict_Click(ByVal sender As System.Object, _
                                     ByVal e As System.EventArgs) Handles btnPreConflict.Click
        Dim cmmSubtitleItem As CurrencyManager = Nothing
        Dim intIndex As Integer

        Try
            ' The search starts from the row above the binding position. With a position of 0 or
            ' -1 the loop does not run and the selection is unchanged.
            cmmSubtitleItem = Me.BindingContext(Me.dsSubtitle, Me.dsSubtitle.CvSubtitleItem.TableName)

            For intIndex = cmmSubtitleItem.Position - 1 To 0 Step -1
                Dim rwSessionItem As CvSubtitleSet.CvSubtitleItemRow = Nothing
                Try
                    ' Rows can be removed while the loop runs, so each index is checked against
                    ' the current row count.
                    If ((intIndex >= 0) And (intIndex < Me.dsSubtitle.CvSubtitleItem.Rows.Count)) Then
                        rwSessionItem = Me.dsSubtitle.CvSubtitleItem.Rows(intIndex)
                        ' ItemState holds the enum name as text. The comparison is case-sensitive
                        ' and uses the current culture.
                        If (String.Compare(rwSessionItem.ItemState, [Enum].GetName(GetType(SubtitleItemState), SubtitleItemState.Conflict)) = 0) Then
                            ' The first conflicting row found above the current one becomes both
                            ' the binding position and the only selected grid row.
                            cmmSubtitleItem.Position = intIndex
                            Me.dgvSubtitleItem.ClearSelection()
                            Me.dgvSubtitleItem.Rows.Item(intIndex).Selected = True
                            Exit Sub
                        End If
                    End If
                Catch exThreadAbort As Threading.ThreadAbortException
                    Throw exThreadAbort
                Catch ex As Exception
                    CvLog.RecordMessage(ex, "Error occurred while going to the previous subtitle item." + vbCrLf + _
                                       "Index: " + CStr(intIndex), _
                                       "{43643E84-147F-4a97-8FE9-3425EC14676E}")
                End Try
            Next intIndex

        Catch exThreadAbort As Threading.ThreadAbortException
            Throw exThreadAbort
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while going to the previous conflict subtitle row.", "{3C143381-4650-4976-AF31-979127CF1283}")
        End Try
    End Sub


End Class
