' Edits the form's subtitle table: gap-filling inserts, a two-step capture of a new item's start
' and end from the player position, content edits, removals, conflict marking, and saving to the
' library or a file. The start captured by InitiateNewSubtitleItem is kept in intNxtNewStartTime,
' and SaveNewSubtitleItemIntoDataset later closes that item at the current position. Most steps
' run under mutMainProcess. The methods that touch controls first move themselves onto the UI
' thread with BeginInvoke. After each change the table is committed with AcceptChanges, and the
' grid selection and the start, end and text editor are brought in line with the affected row.
Imports System.Threading
Imports ElvaRia.Components.CommonFolder

Partial Friend Class ElvaRiaSubtitleEditForm
    Inherits System.Windows.Forms.Form

#Region "Private Constants and Variables"

#Region "Subtitle View and Edit"

#Region "Supportive Utility Variables"

#End Region

#End Region

#End Region

#Region "Declaration of Form Objects"

#End Region

#Region "Properties of Form Objects"


#End Region

#Region "Form Methods"

#Region "Subtitle View and Edit Related Methods"

#Region "Controller Supportive Methods"

#Region "Subtitle Data Manipulation"

#Region "Insert Subtitle Item"

    ''' <summary>
    ''' Insert new subtitle item into the subtitle dataset
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InsertNewSubtitleItem()

        ' Creates an empty item that fills the gap before the current grid row. Its start is the
        ' previous row's end (0 for the first row) and its end is the current row's start. For
        ' example, if the previous row ends at 5s and the current row starts at 8s, the new 5s–8s
        ' row is placed at the current index and the current row moves down one. On an empty table
        ' the new item spans 0 to the player's full duration.
        Dim intStartTime As Long = 0
        Dim intEndTime As Long = 0
        Dim drSubtitleItem As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Dim drCurrentSubtitleItem As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Dim drNewSubtitleItem As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Dim cmMainDataManager As CurrencyManager = Nothing

        ' WaitOne with no timeout blocks until this thread owns the mutex. The inner Finally
        ' releases it on every path out of the inner Try, including the Exit Try statements.
        Try
            ' blSuspendDataGridUpdate stays raised for the whole insert and is cleared in Finally,
            ' even when the insert fails.
            If mutMainProcess.WaitOne Then
                Try
                    'Set the flag
                    blSuspendDataGridUpdate = True

                    'Initiate the new properties
                    If cntPlayer Is Nothing Then
                        ' Without a player there is no duration to span an empty table, so nothing
                        ' is inserted. Finally still releases the mutex.
                        Exit Try
                    Else
                        ' The CurrencyManager for the subtitle table in the form's BindingContext
                        ' supplies the grid's current row index, which the table rows are then
                        ' read by.
                        cmMainDataManager = CType(BindingContext.Item(dsSubtitle, dsSubtitle.CvSubtitleItem.TableName), CurrencyManager)

                        ' Position is only read as a row index here, inside the non-empty branch.
                        ' When the table is empty it may be -1.
                        If dsSubtitle.CvSubtitleItem.Rows.Count > 0 Then
                            'When subtitle dataset is not empty

                            'Get the current subtitle item
                            drCurrentSubtitleItem = CType(dsSubtitle.CvSubtitleItem.Rows(cmMainDataManager.Position), CvSubtitleSet.CvSubtitleItemRow)

                            'Get the previous subtitle item
                            If cmMainDataManager.Position - 1 < 0 Then
                                ' At the first row there is no earlier item, so the gap starts at
                                ' time zero.
                                intStartTime = 0
                            Else
                                'Get the subtitle item selected in the datagrid
                                drSubtitleItem = CType(dsSubtitle.CvSubtitleItem.Rows(cmMainDataManager.Position - 1), CvSubtitleSet.CvSubtitleItemRow)

                                intStartTime = drSubtitleItem.EndTime
                            End If

                            'The end time of the new subtitle item should be the start time
                            'of the current subtitle item
                            intEndTime = drCurrentSubtitleItem.StartTime
                        Else
                            'When subtitle dataset is empty

                            intStartTime = 0
                            ' The player duration and the stored times appear to be in
                            ' 100-nanosecond ticks. Elsewhere in this class such values are passed
                            ' straight to New TimeSpan.
                            intEndTime = cntPlayer.DurationIn100NanoSec
                        End If

                        'Insert the new subtitle record
                        drNewSubtitleItem = dsSubtitle.CvSubtitleItem.NewCvSubtitleItemRow
                        drNewSubtitleItem.StartTime = intStartTime
                        drNewSubtitleItem.EndTime = intEndTime
                        ' Math.Max keeps the index at 0 when Position is -1, as it can be for an
                        ' empty table.
                        dsSubtitle.CvSubtitleItem.Rows.InsertAt(drNewSubtitleItem, Math.Max(0, cmMainDataManager.Position))
                        ' Committing right away leaves the new row Unchanged rather than Added, so
                        ' the table holds no pending row changes.
                        dsSubtitle.CvSubtitleItem.AcceptChanges()

                        lblStartTime.Text = drNewSubtitleItem.StartTimeString
                        lblEndTime.Text = drNewSubtitleItem.EndTimeString
                        ' The Tag holds the row the text box edits.
                        ' SaveCurrentSubtitleItemContentChange writes the box's text into whatever
                        ' row is stored here.
                        txtSubtitleText.Tag = drNewSubtitleItem

                        Exit Try
                    End If
                Catch ex As ThreadAbortException
                    ' Thread aborts are passed on rather than logged, so the general handler below
                    ' does not absorb them.
                    Throw ex
                Catch ex As Exception
                    'Record and raise the error
                    CvLog.RecordMessage(ex, "Error occurred while inserting new subtitle item.", "{C92366FA-EA23-4f51-A3C5-681E5B833DE9}")
                Finally
                    'Clear all flag
                    blSuspendDataGridUpdate = False

                    mutMainProcess.ReleaseMutex()
                End Try
            Else
                ' Reached only if WaitOne returns False.
                Exit Try
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            'Record and raise the error
            CvLog.RecordMessage(ex, "Error occurred while inserting a new subtitle item in a selected area.", "{C60A27C0-A5FC-44f0-AF4E-C6F07A4FC56D}")
        End Try
    End Sub

    ''' <summary>
    ''' Initiate a new subtitle item
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitiateNewSubtitleItem()
        'Check if the program is invoked from a cross thread call
        If Me.InvokeRequired Then
            ' BeginInvoke queues the call on the UI thread and returns at once, so the caller
            ' continues before the start time is captured.
            BeginInvoke(New ProcedureDelegate(AddressOf InitiateNewSubtitleItem))
            Exit Sub
        End If

        ' This variable is declared but not read in the method.
        Dim drCurrentSubtitleItem As CvSubtitleSet.CvSubtitleItemRow = Nothing

        Try
            ' This check runs before the mutex is taken, so a missing player never blocks on it.
            If cntPlayer Is Nothing Then
                Exit Try
            End If

            If mutMainProcess.WaitOne Then
                Try

                    ' The captured start time is shared form state. It stays pending until
                    ' SaveNewSubtitleItemIntoDataset uses it as the new item's start, and a
                    ' negative value means no item is pending.
                    intNxtNewStartTime = GetDelayedCurrentPosition()

                    ' A negative position leaves the editor untouched, so the previous pending
                    ' start time, if any, stays in effect.
                    If intNxtNewStartTime >= 0 Then
                        'Update the UI
                        lblStartTime.Text = CvConverter.ConvertToTimeString(New TimeSpan(intNxtNewStartTime))
                        ' The end stays blank until the item is saved, because the end is taken
                        ' from the player position at save time.
                        lblEndTime.Text = String.Empty
                        lblGrbStartTimeEdit.Enabled = True
                        ' Clearing the Tag keeps content saves from writing the text box into a
                        ' previously opened row while a new item is being captured.
                        txtSubtitleText.Tag = Nothing
                    End If

                    Exit Try
                Catch ex As ThreadAbortException
                    Throw ex
                Catch ex As Exception
                    'Record and raise the error
                    CvLog.RecordMessage(ex, "Error occurred while initiating new subtitle item.", "{16229FF0-1A99-47f3-93A8-8C6F66067A65}")
                Finally
                    mutMainProcess.ReleaseMutex()
                End Try
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            'Record and raise the error
            CvLog.RecordMessage(ex, "Error occurred while initiating new subtitle item.", "{9290ED1E-20EB-471d-A209-9A7D36BEEB4B}")
        End Try
    End Sub

    ''' <summary>
    ''' Save current new subtitle item, and initiate next one automatically if option is set
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveCurrentNewSubtitleItem()
        ' The suspend flag's prior value is kept so that Finally restores it to that value rather
        ' than forcing it to False.
        Dim blTempSuspendUiUpdate As Boolean = blSuspendUiUpdate
        Try
            'If current UI mode is new subtitle view mode
            If CurrentEditMode = EditMode.Add And intNxtNewStartTime >= 0 Then
                ' If this is called off the UI thread, the save is queued with BeginInvoke and may
                ' not have happened yet when the next lines run.
                SaveNewSubtitleItemIntoDataset()

                ' UI updates are suspended while Add mode is set again after the save.
                blSuspendUiUpdate = True
                CurrentEditMode = EditMode.Add

                ' With the auto-create option checked, the next item's start is captured at once,
                ' so consecutive items can be timed back to back.
                If miOptionAutoCreateNew.Checked = True Then
                    InitiateNewSubtitleItem()
                End If

                ' Exit Sub inside Try still runs Finally, so the suspend flag is restored here
                ' too.
                Exit Sub
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            'Record and raise the error
            CvLog.RecordMessage(ex, "Error occurred while saving current new subtitle item.", "{C90E3F7D-D0AB-4d4c-A8FE-303AC4524D14}")
        Finally
            blSuspendUiUpdate = blTempSuspendUiUpdate
        End Try
    End Sub

    ''' <summary>
    ''' Save current subtitle item in the temp UI control objects
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveNewSubtitleItemIntoDataset()

        ' Closes the pending new item at the current player position and inserts it where its
        ' start time fits among the neighbouring rows. The search starts at the grid's current row
        ' and walks toward the new start time. The three direction flags record which kinds of
        ' rows, smaller, equal or larger start, have been passed. A crossing from one kind to
        ' another marks the insertion point.
        Dim blInsertAtCurrent As Boolean = False
        Dim blStartFromSmaller As Boolean = False
        Dim blBothEqual As Boolean = False
        Dim blStartFromLarger As Boolean = False

        Dim intListIndex As Integer = -1
        Dim intAddIndex As Integer = -1
        Dim intEndTime As Long = 0

        Dim drCompareSubtitleItem As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Dim drNewSubtitleItem As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Dim cmMainDataManager As CurrencyManager = Nothing
        Try
            'Check if the program is invoked from a cross thread call
            If Me.InvokeRequired Then
                ' The method re-enters itself on the UI thread before touching controls or the
                ' binding context.
                BeginInvoke(New ProcedureDelegate(AddressOf SaveNewSubtitleItemIntoDataset))
                Exit Sub
            End If

            If cntPlayer Is Nothing Then
                Exit Try
            ElseIf intNxtNewStartTime >= 0 Then
                ' The end is the current delayed player position. If it lies before the pending
                ' start, nothing is saved and the start stays pending.
                intEndTime = GetDelayedCurrentPosition()

                If intNxtNewStartTime <= intEndTime Then
                    'Insert the new subtitle record
                    drNewSubtitleItem = dsSubtitle.CvSubtitleItem.NewCvSubtitleItemRow
                    drNewSubtitleItem.StartTime = intNxtNewStartTime
                    drNewSubtitleItem.EndTime = intEndTime
                    ' The text box content becomes the new item's text.
                    drNewSubtitleItem.Content = GetTrimmedSubtitleContentFromTextBox()

                    'Search backward to see which position it should be inserted
                    cmMainDataManager = CType(BindingContext.Item(dsSubtitle, dsSubtitle.CvSubtitleItem.TableName), CurrencyManager)
                    intListIndex = cmMainDataManager.Position
                    ' The search starts at the current grid row, clamped to 0 when nothing is
                    ' current.
                    If intListIndex < 0 Then intListIndex = 0
                    While intListIndex >= 0 And intListIndex < dsSubtitle.CvSubtitleItem.Rows.Count
                        Try
                            drCompareSubtitleItem = CType(dsSubtitle.CvSubtitleItem.Rows(intListIndex), CvSubtitleSet.CvSubtitleItemRow)

                            ' Walking forward past rows with smaller starts continues until a row
                            ' that is equal or larger has been seen. For example, with starts 0,
                            ' 100 and 200, Position 0 and a new start of 150, the index goes 0, 1,
                            ' 2. At 200 the smaller flag is already set, so the item is inserted
                            ' at 2.
                            If drCompareSubtitleItem.StartTime < drNewSubtitleItem.StartTime Then
                                'The insertion point is the index of drItemToVerify + 1,
                                'If another set of data have been inserted after drRecentSetItem, the insertion point should be drRecentSetIndex + 1

                                blStartFromSmaller = True

                                If blBothEqual Then
                                    intListIndex += 1
                                    blInsertAtCurrent = True
                                ElseIf blStartFromLarger Then
                                    intListIndex += 1
                                    blInsertAtCurrent = True
                                Else
                                    intListIndex += 1
                                End If
                            ElseIf drCompareSubtitleItem.StartTime = drNewSubtitleItem.StartTime Then
                                blBothEqual = True

                                If blStartFromLarger Then
                                    intListIndex -= 1
                                Else
                                    intListIndex += 1
                                End If
                            ElseIf drCompareSubtitleItem.StartTime > drNewSubtitleItem.StartTime Then
                                blStartFromLarger = True

                                If blBothEqual Then
                                    blInsertAtCurrent = True
                                ElseIf blStartFromSmaller Then
                                    blInsertAtCurrent = True
                                Else
                                    intListIndex -= 1
                                End If
                            End If

                            ' The loop otherwise ends only when the index leaves the range 0 to
                            ' Rows.Count - 1.
                            If blInsertAtCurrent Then Exit While

                        Catch ex As ThreadAbortException
                            Throw ex
                        Catch ex As Exception
                            'Record and raise the error
                            CvLog.RecordMessage(ex, "Error occurred while searching for suitable row to insert a new subtitle item.", "{4D4EC16C-D7CE-46ee-9E3A-2C2C48B41EFD}")
                        End Try
                    End While

                    ' When no crossing was found, the flags tell which end the walk ran off.
                    ' Walking forward past all smaller or equal rows appends the item, and walking
                    ' backward past all larger rows puts it first.
                    If blInsertAtCurrent Then
                        dsSubtitle.CvSubtitleItem.Rows.InsertAt(drNewSubtitleItem, intListIndex)
                    ElseIf blStartFromSmaller Then
                        dsSubtitle.CvSubtitleItem.AddCvSubtitleItemRow(drNewSubtitleItem)
                    ElseIf blBothEqual Then
                        dsSubtitle.CvSubtitleItem.AddCvSubtitleItemRow(drNewSubtitleItem)
                    ElseIf blStartFromLarger Then
                        dsSubtitle.CvSubtitleItem.Rows.InsertAt(drNewSubtitleItem, 0)

                        intListIndex = 0
                    Else
                        ' This branch is reached only when the table is empty, so the appended row
                        ' is row 0. The clamped intListIndex of 0 already points to it.
                        dsSubtitle.CvSubtitleItem.AddCvSubtitleItemRow(drNewSubtitleItem)
                    End If

                    ' Conflict marks are recomputed after the commit, because the new row may
                    ' overlap its neighbours.
                    dsSubtitle.CvSubtitleItem.AcceptChanges()
                    UpdateConflictStatus()

                    ' Moving Position and the grid selection to intListIndex makes the new row
                    ' current. In the append cases the forward walk has left intListIndex at the
                    ' old row count, which is the new row's index.
                    cmMainDataManager.Position = intListIndex

                    lblStartTime.Text = drNewSubtitleItem.StartTimeString
                    lblEndTime.Text = drNewSubtitleItem.EndTimeString
                    ' The saved row becomes the edit target, so later text changes go to it.
                    txtSubtitleText.Tag = drNewSubtitleItem

                    dgvSubtitleItem.ClearSelection()
                    dgvSubtitleItem.Rows(intListIndex).Selected = True
                End If
            End If

        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            'Record and raise the error
            CvLog.RecordMessage(ex, "Error occurred while saving created subtitle item", "{B01ACB70-A66B-4a61-8C5F-EAE4FE70A9E3}")
        End Try
    End Sub

#End Region

#Region "Edit Subtitle Item"

    ''' <summary>
    ''' Writes the text box content into the row stored in its Tag and commits that row alone. A
    ''' deleted row is not written to. Instead the editor is cleared and shows a notice, selected so
    ''' that typing replaces it.
    ''' </summary>
    Private Sub SaveCurrentSubtitleItemContentChange()
        Dim drCurrentSubtitleItem As CvSubtitleSet.CvSubtitleItemRow = Nothing

        Try
            If mutMainProcess.WaitOne Then
                Try
                    ' With no Tag, as after InitiateNewSubtitleItem, there is no row to write to.
                    If txtSubtitleText.Tag Is Nothing Then
                        Exit Try
                    End If

                    If TypeOf txtSubtitleText.Tag Is CvSubtitleSet.CvSubtitleItemRow Then
                        'Get the current opened subtitle item
                        drCurrentSubtitleItem = CType(txtSubtitleText.Tag, CvSubtitleSet.CvSubtitleItemRow)

                        If drCurrentSubtitleItem.RowState = DataRowState.Deleted Then
                            ClearEditorContent()
                            txtSubtitleText.Text = "(This subtitle item has been removed)"
                            txtSubtitleText.SelectAll()
                        Else
                            'Write current text in the textbox to the subtitle content
                            drCurrentSubtitleItem.Content = GetTrimmedSubtitleContentFromTextBox()

                            ' Committing just this row keeps its edit from showing as a pending
                            ' change in the table.
                            drCurrentSubtitleItem.AcceptChanges()
                        End If
                    End If

                    Exit Try
                Catch ex As ThreadAbortException
                    Throw ex
                Catch ex As Exception
                    'Record and raise the error
                    CvLog.RecordMessage(ex, "Error occurred while saving current subtitle item content.", "{1F6E7D09-241D-47a2-80DC-D3E3B914A6D5}")
                Finally
                    mutMainProcess.ReleaseMutex()
                End Try
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            'Record and raise the error
            CvLog.RecordMessage(ex, "Error occurred while saving current subtitle item.", "{00D91163-16BD-415b-90CF-536AE27D2B26}")
        End Try
    End Sub

    ''' <summary>
    ''' Remove current selected subtitle items
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveSelectedSubtitleItems()
        ' Removes the grid's selected rows one by one from the table. Because the grid may not
        ' reflect a removal right away, the loop advances to the next selected row only when the
        ' same grid index comes up twice in a row. For example, a first selected index of 3
        ' removes table row 3. If the grid still reports 3 on the next pass, the loop index is
        ' increased instead of removing again. After the loop an empty table switches the editor
        ' back to Add mode.
        Dim intLoop As Integer = 0
        Dim intReviewedIndex As Integer = -1

        Try
            'Check if the dataset is being updated
            If blUpdatingDataSet = True Then
                Exit Sub
            End If

            If mutMainProcess.WaitOne Then
                Try
                    blUpdatingDataSet = True

                    While intLoop < dgvSubtitleItem.SelectedRows.Count
                        Dim intCurrentRowIndex As Integer = -1
                        intCurrentRowIndex = dgvSubtitleItem.SelectedRows(intLoop).Index

                        ' The Rows.Count check means a repeated index with an empty table does not
                        ' advance the loop. Such an index is then handled by the removal branch
                        ' below.
                        If intReviewedIndex = intCurrentRowIndex And dsSubtitle.CvSubtitleItem.Rows.Count >= 1 Then
                            'Data removed cannot update dgvSubtitleItem control immediately,
                            'so when more than one row is selected in dgvSubtitleItem control,
                            'and if the selectedRow.Index value is same as its immediately last value,
                            'then the program shall just increase the integer loop index variable

                            intLoop = intLoop + 1
                        ElseIf intCurrentRowIndex >= 0 Then
                            dsSubtitle.CvSubtitleItem.Rows.RemoveAt(intCurrentRowIndex)
                        End If

                        'Update with current review index
                        intReviewedIndex = intCurrentRowIndex
                    End While

                    ' Removed rows are committed together after the loop.
                    dsSubtitle.CvSubtitleItem.AcceptChanges()

                    dgvSubtitleItem.ClearSelection()

                    If dsSubtitle.CvSubtitleItem.Rows.Count = 0 Then
                        CurrentEditMode = EditMode.Add
                    End If

                    Exit Try
                Catch ex As ThreadAbortException
                    Throw ex
                Catch ex As Exception
                    'Record and raise the error
                    CvLog.RecordMessage(ex, "Error occurred while removing selected subtitle items.", "{7CE9E81A-9752-43b2-879E-EEB3F6EB37A5}")
                Finally
                    blUpdatingDataSet = False

                    mutMainProcess.ReleaseMutex()
                End Try
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            'Record and raise the error
            CvLog.RecordMessage(ex, "Error occurred while error occurred while removing selected subtitle items.", "{039FF7AB-08F5-45f9-968E-DC65C623B93D}")
        End Try
    End Sub

    ''' <summary>
    ''' Marks every row that overlaps the row before it as Conflict and shows or hides the conflict
    ''' counter and navigation buttons. The state name comes from SubtitleItemState.Conflict through
    ''' Enum.GetName. Only adjacent rows in table order are compared. For starts and ends 0–10, 5–15
    ''' and 20–30, the second row starts before the first ends, so both are flagged and the count
    ''' becomes 1. The third row does not overlap, but the second is flagged, so the count becomes
    ''' 2. The total is 2.
    ''' </summary>
    Private Sub UpdateConflictStatus()
        Dim intConflictCount As Integer = 0

        Dim drCompareSubtitleItem As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Dim strConflictState As String = String.Empty
        Dim intLoop As Integer

        Dim drPreSubtitleItem As CvSubtitleSet.CvSubtitleItemRow = Nothing

        Try
            If mutMainProcess.WaitOne Then
                Try
                    'Update the code name
                    strConflictState = System.Enum.GetName(GetType(SubtitleItemState), SubtitleItemState.Conflict)

                    'Analyze the subtitles to see if there is any conflict
                    For intLoop = 0 To dsSubtitle.CvSubtitleItem.Rows.Count - 1
                        drCompareSubtitleItem = Nothing
                        Try
                            drCompareSubtitleItem = CType(dsSubtitle.CvSubtitleItem.Rows(intLoop), CvSubtitleSet.CvSubtitleItemRow)

                            'Reset the item state
                            drCompareSubtitleItem.ItemState = String.Empty

                            ' The first row has no predecessor, so it is only reset.
                            If drPreSubtitleItem Is Nothing Then
                                'Skip if the current row is invalid
                            ElseIf drPreSubtitleItem.EndTime <= drCompareSubtitleItem.StartTime Then
                                'No conflict here

                                'Count the last item if it was flagged as conflict
                                If String.Compare(drPreSubtitleItem.ItemState, strConflictState) = 0 Then
                                    intConflictCount += 1
                                End If
                            Else
                                'Flag current pair conflict
                                drPreSubtitleItem.ItemState = strConflictState
                                drCompareSubtitleItem.ItemState = strConflictState
                                intConflictCount += 1
                            End If

                            'If current entry is the last one 
                            'and current row's state was forcedly changed to "Conflict"
                            If intLoop = dsSubtitle.CvSubtitleItem.Rows.Count - 1 And drCompareSubtitleItem.ItemState = strConflictState Then
                                intConflictCount += 1
                            End If

                            'Update the pre-item flag
                            drPreSubtitleItem = drCompareSubtitleItem
                        Catch ex As ThreadAbortException
                            Throw ex
                        Catch ex As Exception
                            ' A row that fails is logged with its index, and the loop moves on to
                            ' the next row.
                            CvLog.RecordMessage(ex, "Error occurred while analyzing the conflict subtitle items." & vbCrLf & "Index: " & intLoop, "{88A2C71D-B8BF-4e22-AEE5-EB71C4D4F9FF}")
                        End Try
                    Next

                    ' Zero conflicts hides the counter and both navigation buttons.
                    If intConflictCount > 0 Then
                        'Update notificaiton UI
                        lblNumOfConflicts.Text = "Number of Conflicts: " & intConflictCount
                        lblNumOfConflicts.Visible = True

                        'Update buttons
                        btnPreConflict.Visible = True
                        btnNxtConflict.Visible = True
                    Else
                        'Clear UI
                        lblNumOfConflicts.Text = String.Empty
                        lblNumOfConflicts.Visible = False

                        'Clear the button
                        btnPreConflict.Visible = False
                        btnNxtConflict.Visible = False
                    End If

                    Exit Try
                Catch ex As ThreadAbortException
                    Throw ex
                Catch ex As Exception
                    'Record and raise the error
                    CvLog.RecordMessage(ex, "Error occurred while updating conflict status.", "{2BAA61F0-29A0-4bb9-90F2-DA2CCE70C23E}")
                Finally
                    mutMainProcess.ReleaseMutex()
                End Try
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            'Record and raise the error
            CvLog.RecordMessage(ex, "Error occurred while updating the conflict status.", "{92362621-C21E-4903-9643-BBCED8D1E08D}")
        End Try
    End Sub

    ''' <summary>
    ''' Saves the current data and reports through blCancelled whether the user cancelled, so the
    ''' caller can stop its own work. Library records may be saved in place only with no conflicts;
    ''' otherwise the user is offered a save elsewhere without changing the source. Other records
    ''' are saved to their source path, or through a Save As dialog when no source path is set.
    ''' Conflicts or a failed check prompt the user first. In each three-button prompt Cancel is the
    ''' default, and No continues without saving, except in the last prompt, where No saves to the
    ''' current file.
    ''' </summary>
    Private Sub SaveCurrentSubtitleData(ByRef blCancelled As Boolean)
        Dim intResult As DialogResult = Windows.Forms.DialogResult.None
        Dim strTargetFilePath As String = String.Empty
        Dim intNumOfConflicts As Integer = 0

        Try
            blCancelled = False

            ' A negative conflict count is handled as a failed check.
            intNumOfConflicts = GetNumberOfConflicts()

            If ctrlFile.RecordFromLibrary Then
                If intNumOfConflicts < 0 Then
                    intResult = MessageBox.Show(My.Application.Info.Title & " encountered an error while getting number of data conflicts." & vbCrLf & vbCrLf & My.Application.Info.Title & " cannot save your data to library." & vbCrLf & vbCrLf & "Do you want to save the data to some other location instead?", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button3)

                    If intResult = DialogResult.Yes Then
                        'Save current subtitle data as a different file
                        SaveCurrentSubtitleDataAs(strTargetFilePath, False)
                    ElseIf intResult <> Windows.Forms.DialogResult.No Then
                        blCancelled = True
                    End If
                ElseIf intNumOfConflicts = 0 Then
                    ' With no source file yet, the record's library path becomes the source, so
                    ' the save writes straight into the library.
                    If ctrlFile.SourceSubtitleFilePath.Length = 0 Then
                        'When the Subtitle's Source path is empty,
                        'assign the source path as the record's library path
                        ctrlFile.SourceSubtitleFilePath = ctrlFile.RecordSubtitleDataLibraryPath
                        ctrlFile.SaveCurrentSubtitleData()
                    Else
                        'If the hosted data is from library
                        'just save current data
                        ctrlFile.SaveCurrentSubtitleData()

                        'Then export the current file in the library again
                        If String.Compare(ctrlFile.SourceSubtitleFilePath, ctrlFile.RecordSubtitleDataLibraryPath, True) <> 0 Then
                            'Current subtitle data isn't exported in the library

                            If blAutoExportToLibrary Then
                                'is set to auto export, then set the result from confirmation as yes
                                intResult = Windows.Forms.DialogResult.Yes
                            End If

                            If intResult <> Windows.Forms.DialogResult.Yes Then
                                'Ask user to decide
                                intResult = MessageBox.Show("Current subtitle data hasn't been exported to library yet." & vbCrLf & vbCrLf & "Do you want to export the data now?", My.Application.Info.Title, MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                            End If

                            If intResult = Windows.Forms.DialogResult.Yes Then
                                'Export the current subtitle data
                                ctrlFile.ExportCurrentSubtitleDataToLibrary()
                            End If

                        End If

                    End If
                Else
                    intResult = MessageBox.Show(My.Application.Info.Title & " detected there is subtitle data conflict, and cannot save your data to the library." & vbCrLf & vbCrLf & "Please resolve the conflict, and try again." & vbCrLf & vbCrLf & "Do you want to save your data to some other place instead?", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button3)

                    If intResult = DialogResult.Yes Then
                        'Save current subtitle data as a different file
                        SaveCurrentSubtitleDataAs(strTargetFilePath, False)
                    ElseIf intResult <> Windows.Forms.DialogResult.No Then
                        blCancelled = True
                    End If
                End If
            Else
                If intNumOfConflicts < 0 Then
                    intResult = MessageBox.Show(My.Application.Info.Title & " encountered an error while checking subtitle conflict." & vbCrLf & vbCrLf & "Do you still want to save the data?", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Error, MessageBoxDefaultButton.Button3)

                    If intResult = Windows.Forms.DialogResult.Yes Then
                        If ctrlFile.SourceSubtitleFilePath.Length = 0 Then
                            'Save current subtitle data as a different file
                            SaveCurrentSubtitleDataAs(strTargetFilePath, True)
                        Else
                            'Save current subtitle data directly
                            ctrlFile.SaveCurrentSubtitleData()
                        End If
                    ElseIf intResult <> Windows.Forms.DialogResult.No Then
                        blCancelled = True
                    End If
                ElseIf intNumOfConflicts = 0 Then
                    If ctrlFile.SourceSubtitleFilePath.Length = 0 Then
                        'Save current subtitle data as a different file
                        SaveCurrentSubtitleDataAs(strTargetFilePath, True)
                    Else
                        'Save current subtitle data directly
                        ctrlFile.SaveCurrentSubtitleData()
                    End If
                ElseIf intNumOfConflicts > 0 Then
                    If ctrlFile.SourceSubtitleFilePath.Length = 0 Then
                        intResult = MessageBox.Show(My.Application.Info.Title & " detects there is subtitle data conflict." & vbCrLf & vbCrLf & "Do you still want to save it?", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button3)

                        If intResult = Windows.Forms.DialogResult.Yes Then
                            'Save current subtitle data as a different file
                            SaveCurrentSubtitleDataAs(strTargetFilePath, True)
                        ElseIf intResult <> Windows.Forms.DialogResult.No Then
                            blCancelled = True
                        End If
                    Else
                        'Ask to save current data as other file or the source file
                        intResult = MessageBox.Show(My.Application.Info.Title & " detects there is subtitle data conflict." & vbCrLf & vbCrLf & "Do you still want to save it to another file instead?" & vbCrLf & vbCrLf & "Press Yes to save the current data to another file;" & vbCrLf & "No to save the current data to the current file." & vbCrLf & "Cancel to cancel the operation.", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button3)

                        If intResult = Windows.Forms.DialogResult.Yes Then
                            'Save current subtitle data as a different file
                            SaveCurrentSubtitleDataAs(strTargetFilePath, True)
                        ElseIf intResult = Windows.Forms.DialogResult.No Then
                            'Save current subtitle data directly
                            ctrlFile.SaveCurrentSubtitleData()
                        Else
                            blCancelled = True
                        End If
                    End If
                End If
            End If

            ' The title and details are refreshed after every path, including a cancel.
            UpdateVideoDetails()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            'Record and raise the error
            CvLog.RecordMessage(ex, "Error occurred while saving current subtitle data.", "{9B366329-EFB0-4d16-A629-31A9C8553A5B}")
        End Try
    End Sub

    ''' <summary>
    ''' Shows a Save As dialog and saves to the chosen file. With blChangeSource the file becomes
    ''' the new source and the movie's subtitle entry is updated; without it only a copy is written
    ''' and the source is left as it was. The chosen path is passed back through lpDesFilePath. If
    ''' the dialog is cancelled, nothing is saved and the argument keeps its trimmed input value.
    ''' </summary>
    Private Sub SaveCurrentSubtitleDataAs(ByRef lpDesFilePath As String, ByVal blChangeSource As Boolean)
        Dim intResult As DialogResult = Windows.Forms.DialogResult.None
        Dim dialSaveFile As SaveFileDialog = Nothing

        Try
            ' A Nothing argument becomes an empty string, so the trim and the error log can use it
            ' safely.
            If lpDesFilePath Is Nothing Then
                lpDesFilePath = String.Empty
            Else
                lpDesFilePath = lpDesFilePath.Trim
            End If

            dialSaveFile = New SaveFileDialog
            dialSaveFile.Filter = FILE_DIALOG_FILTER_SUBTITLE_FILE
            dialSaveFile.Title = "Save subtitle data as..."

            intResult = dialSaveFile.ShowDialog(Me)

            If intResult = Windows.Forms.DialogResult.OK Then
                lpDesFilePath = dialSaveFile.FileName

                If blChangeSource Then
                    'Update the source subtitle's path as the new file path
                    ctrlFile.SourceSubtitleFilePath = lpDesFilePath

                    'Save current subtitle data
                    ctrlFile.SaveCurrentSubtitleData()

                    'Update current movie's entry
                    UpdateCurrentMovieSubtitleEditEntry()
                Else
                    'Save current subtitle data into the target file
                    ctrlFile.SaveCurrentSubtitleData(lpDesFilePath)
                End If
            End If

            'Update the title
            UpdateVideoDetails()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            'Record and raise the error
            CvLog.RecordMessage(ex, "Error occurred while saving current subtitle data as other file." & vbCrLf & "Destination File: " & lpDesFilePath, "{077394ED-1E74-445d-A646-5ED746EB6EAC}")
        Finally
            ' The dialog is disposed on every path, including after errors.
            If dialSaveFile Is Nothing = False Then
                dialSaveFile.Dispose()
            End If
        End Try
    End Sub

#End Region

#End Region

#End Region

#End Region

#End Region

End Class
