Imports FenviNor
Imports System.ComponentModel
Imports System.Threading

Partial Friend Class ElvaRiaSubtitleEditForm
    Inherits System.Windows.Forms.Form

#Region "Private Data Members"

#Region "UI Control"

#End Region

#Region "Edit Value"

#End Region

#End Region

#Region "Private Data Structure"

#End Region

#Region "Form Event Handling"

    Private Sub btnNxtConflict_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNxtConflict.Click

        Dim dsCurrencyManager As CurrencyManager = Nothing '' The currency manager of the datagridview's datasource.

        Try
            dsCurrencyManager = CType(BindingContext(dsSubtitle, dsSubtitle.CvSubtitleItem.TableName), CurrencyManager)
            ' The scan starts after the current row and stops at the last row without wrapping.
            ' With no current row the position is -1, so the scan starts at 0. If no later row is
            ' in conflict, the selection is left unchanged.
            For intCntIndex As Integer = dsCurrencyManager.Position + 1 To dsSubtitle.CvSubtitleItem.Rows.Count - 1
                Dim rowItem As CvSubtitleSet.CvSubtitleItemRow = Nothing '' The current selected row.
                Try
                    ' The For bound is read once at entry. Setting the position below can raise
                    ' handlers that change the table, so the live count is checked again before
                    ' each row is read.
                    If intCntIndex >= 0 And intCntIndex < dsSubtitle.CvSubtitleItem().Rows.Count Then
                        rowItem = CType(dsSubtitle.CvSubtitleItem.Rows.Item(intCntIndex), CvSubtitleSet.CvSubtitleItemRow)
                        ' The state is stored as the enum name text, so rows match only when their
                        ' text equals "Conflict" exactly under a case-sensitive compare.
                        If String.Compare(rowItem.ItemState, [Enum].GetName(GetType(SubtitleItemState), SubtitleItemState.Conflict)) = 0 Then
                            dsCurrencyManager.Position = intCntIndex
                            dgvSubtitleItem.ClearSelection()
                            ' The same index is used for the table and the grid. This selects the
                            ' right row only while the grid lists rows in table order.
                            dgvSubtitleItem.Rows(intCntIndex).Selected = True
                            Exit For
                        End If
                    End If
                Catch ex As Threading.ThreadAbortException
                    ' ThreadAbortException is caught before the general handler so an abort is
                    ' passed on and not recorded as an error. The same pattern is used throughout.
                    Throw ex
                Catch ex As Exception
                    ' An error on one row is recorded and the scan goes on to the next row.
                    CvLog.RecordMessage(ex, "Error occurred while going to the previous subtitle item." & vbNewLine & _
                                          "Index: " & CStr(intCntIndex), _
                                          "{43643E84-147F-4a97-8FE9-3425EC14676E}")
                End Try
            Next
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while going to the next conflict subtitle row.", _
                          "{88922900-EE99-49f7-9363-FF132D9A3671}")
        End Try

    End Sub

    Private Sub chkRepeatPlaybackSelectedSection_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRepeatPlaybackSelectedSection.CheckedChanged

        Try
            ctrlPlayback.RepeatSelectedSection = chkRepeatPlaybackSelectedSection.Checked
            If chkRepeatPlaybackSelectedSection.Checked Then
                If Not cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Playing Then
                    ' The section covers Start up to, but not including, Start + Length. For
                    ' example, Start = 100,000,000 and Length = 50,000,000 (10 s and 5 s) keep any
                    ' position from 10 s up to just under 15 s. A position of exactly 15 s jumps
                    ' back to 10 s. While playing, only the repeat flag changes and the position
                    ' is not moved.
                    If cntPlayer.CurrentPositionIn100NanoSec < ctrlPlayback.SelectedSectionStart Or _
                       cntPlayer.CurrentPositionIn100NanoSec >= ctrlPlayback.SelectedSectionStart + ctrlPlayback.SelectedSectionLength Then
                        cntPlayer.CurrentPositionIn100NanoSec = ctrlPlayback.SelectedSectionStart
                    End If
                    cntPlayer.Play()
                End If
            End If
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while changing the repeat playback selected section option.", _
                          "{92E470E0-E865-4b9a-B6EC-61C370126FC0}")
        End Try

    End Sub

    Private Sub lblCurrentTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblCurrentTime.Click

        Try
            If cntPlayer Is Nothing Then Exit Sub
            If blDisableTimeLabelClick Then Exit Sub
            ' Playback is paused first so the value copied into the edit box matches the position
            ' the user then edits.
            If cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Playing Then cntPlayer.Pause()

            '' Change the ui state to allow user to change the current position in millseconds
            HindEditingTextBox()
            txtCurrentTimeEdit.TimeTicks = cntPlayer.CurrentPositionIn100NanoSec
            txtCurrentTimeEdit.Visible = True
            txtCurrentTimeEdit.BringToFront()

            '' Update the current edit field value
            intCntEditField = EditField.CurrentTime
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while clicking current time label.", _
                          "{FAD55207-5F0C-4474-9569-634A3E8BA439}")
        End Try

    End Sub

    Private Sub lblStartTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblStartTime.Click

        Try
            If Not blDisableTimeLabelClick Then ShowEditStartTimeControls()
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while clicking start time label.", _
                          "{40F12A6B-68F0-47a9-A1B4-3041CBC4A083}")
        End Try

    End Sub

    Private Sub lblGrbStartTimeEdit_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblGrbStartTimeEdit.LinkClicked

        Try
            ' Clicking the link while start time editing is active turns time editing off, so the
            ' link toggles.
            If Not intCntEditField = EditField.StartTime Then
                SwitchTimeEdit(EditField.StartTime)
            Else
                SwitchTimeEdit(EditField.Unknown)
            End If
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while clicking edit start time link label.", _
                          "{05C6C43A-8ADD-408f-8D7C-3152C20794BE}")
        End Try

    End Sub

    Private Sub lblEndTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lblEndTime.Click

        Try
            If Not blDisableTimeLabelClick Then ShowEditEndTimeControls()
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while clicking end time label.", _
                          "{2F40CDFA-C03D-47ff-920A-E4CAAD11AE4D}")
        End Try

    End Sub

    Private Sub lblGrbEndTimeEdit_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblGrbEndTimeEdit.LinkClicked

        Try
            ' Clicking the link while end time editing is active turns time editing off, so the
            ' link toggles.
            If Not intCntEditField = EditField.EndTime Then
                SwitchTimeEdit(EditField.EndTime)
            Else
                SwitchTimeEdit(EditField.Unknown)
            End If
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while clicking edit end time link label.", _
                          "{CC60B2DC-7E5C-4a8f-9016-9801DC5C34E7}")
        End Try

    End Sub

    Private Sub txtStartTimeEdit_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStartTimeEdit.GotFocus

        Console.WriteLine("txtStartTimeEdit_GotFocus")
        intCntEditField = EditField.StartTime

    End Sub

    Private Sub txtStartTimeEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtStartTimeEdit.LostFocus

        Console.WriteLine("txtStartTimeEdit_LostFocus")
        ' The field is cleared only if it still belongs to this box. If other code has already
        ' switched the edit field, for example clicking the current time label, that choice
        ' survives this LostFocus.
        If intCntEditField = EditField.StartTime Then
            intCntEditField = EditField.Unknown
        End If

    End Sub

    Private Sub txtEndTimeEdit_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEndTimeEdit.GotFocus

        Console.WriteLine("txtEndTimeEdit_GotFocus")
        intCntEditField = EditField.EndTime

    End Sub

    Private Sub txtEndTimeEdit_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtEndTimeEdit.LostFocus

        Console.WriteLine("txtEndTimeEdit_LostFocus")
        If intCntEditField = EditField.EndTime Then
            intCntEditField = EditField.Unknown
        End If

    End Sub

    Private Sub txtSubtitleText_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSubtitleText.GotFocus

        Try
            ' Mutex is held by thread, so a nested WaitOne on the UI thread does not block. Each
            ' WaitOne still needs its own ReleaseMutex, which is why the release sits in Finally.
            mutMainProcess.WaitOne()
            blSuspendDataGridUpdate = True '' The datagrid is not updated in the "text changed event" because
            ''    the "current row changed" event will be raised when user press tab key to finish edit
            ''    in add mode.
            SetSubtitleEditInfoText()

        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while the editor text area got focus.", _
                          "{405B52FD-B91B-44a7-AEAA-4904C241DC1B}")
        Finally
            mutMainProcess.ReleaseMutex()
        End Try

    End Sub

    Private Sub txtSubtitleText_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSubtitleText.KeyDown

        Dim intCntSelect As Integer = 0 '' Indicate whether to select any datagridview items.

        Try
            '' Support Tab to finish and create the next Item.
            If e.KeyCode = Keys.Tab And CurrentEditMode = EditMode.Add Then
                '' Complete and save the current subtitle item
                SaveCurrentNewSubtitleItem()

                '' Update state of the player control UI
                HindEditingTextBox()

                '' Update control to prevent the text box 
                e.SuppressKeyPress = True
                blFirstTabPress = True
            ElseIf e.KeyCode = Keys.Tab And CurrentEditMode = EditMode.Edit Then
                '' Complete and save the current subtitle item
                SaveCurrentSubtitleItemContentChange()

                '' Update state of the player control UI
                HindEditingTextBox()

                '' Move the cursor to the next item.
                intCntSelect = SelectNextRecord()
                If intCntSelect >= 0 Then
                    ' An index equal to the row count means the cursor moved past the last row, so
                    ' editing continues by adding a new item.
                    If intCntSelect >= dsSubtitle.CvSubtitleItem.Rows.Count Then
                        SwitchToAddMode()
                    End If
                End If

                '' Update control to prevent the text box 
                e.SuppressKeyPress = True
                blFirstTabPress = True

            Else
                If CurrentEditMode = EditMode.Edit Then
                    ' Any key other than Tab in edit mode offers undo, including keys that do not
                    ' change the text.
                    If lblUndoChanged.Visible = False Then
                        lblUndoChanged.Visible = True
                    End If
                End If
            End If
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling text editor key down event.", _
                          "{82B02D9C-C99D-4465-9B8A-88D8DDB60B11}")
        End Try

    End Sub

    Private Sub txtSubtitleText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSubtitleText.LostFocus

        Try
            '' Nothing to do for the moment
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling text editor lost focus event.", _
                          "{A8A49356-29ED-47ef-B669-BF71A20B872D}")
        End Try

    End Sub

    ''' <summary>
    ''' fix BTS-289
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub txtSubtitleText_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSubtitleText.TextChanged

        Dim blLastSuspendState As Boolean = blSuspendUiUpdate '' This will restore the UI update state

        Try

            If cntPlayer Is Nothing Then Exit Sub
            If blSuspendUiUpdate Then Exit Sub
            ' Text edits are handled only while blSuspendDataGridUpdate is True. Focus on the text
            ' box sets it, and Save or Cancel clears it, so text the program puts into the box at
            ' other times is not saved or treated as a new item.
            If Not blSuspendDataGridUpdate Then exit sub '' Fix BTS-258 Redesign the subtitle editor UI logic

            '' Update the suspension flag
            blSuspendUiUpdate = True
            If CurrentEditMode = EditMode.Add Then
                ' A negative value means the add process has not been started for the current
                ' item. OnStartTimeChanged stores a real start time here in add mode, which also
                ' stops a second initiation.
                If intNxtNewStartTime < 0 Then '' Fix the bug caused by the item changed event before the add mode is successfully initiated.
                    '' Initiate a new record editing process and update the editor text on form.
                    InitiateNewSubtitleItem()
                    lblGrbStartTimeEdit.Enabled = True
                Else
                    '' The edit info text has been rebuilded by the initiate process.
                    SetSubtitleEditInfoText()
                End If
            ElseIf CurrentEditMode = EditMode.Edit Then
                '' Update the combined text shown on starttime, endtime and text
                SaveCurrentSubtitleItemContentChange()
            End If

        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while the editor text area content changed.", _
                          "{3A2F1FD9-CD57-4166-B8C1-0CC73E94FEF2}")
        Finally
            blSuspendUiUpdate = blLastSuspendState
        End Try

    End Sub

    Private Sub btnStopPlayingSelectedSection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStopPlayingSelectedSection.Click

        Try
            StopPlayingSelectedSection()
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while pressing the stop playing selected section button.", _
                          "{14A583B6-3DAC-41f0-8C55-35E71563AE2B}")
        End Try

    End Sub

    Private Sub lblUndoChanged_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblUndoChanged.LinkClicked

        Try
            If CurrentEditMode = EditMode.Edit Then
                ' RichTextBox.Undo reverts one undo step of the box. The resulting TextChanged
                ' saves the reverted text into the row in the usual way.
                txtSubtitleText.Undo()
                lblUndoChanged.Visible = False
            End If
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while undoing the changes.", _
                          "{B00D98BD-5DA7-4f29-AF9D-0223BD86E912}")
        End Try

    End Sub

    Private Sub btnSaveEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSaveEdit.Click

        Try
            If CurrentEditMode = EditMode.Add Then
                '' Handle Save new item  
                SaveNewSubtitleItemIntoDataset()
            ElseIf CurrentEditMode = EditMode.Edit Then
                '' Handle Save edit item  
                SaveCurrentSubtitleItemContentChange()
            End If
            HindEditingTextBox()  '' Fix BTS-289: Update control visibility based on state of current text.
            ' Clearing the flag ends text handling until the box gets focus again. It also lets a
            ' stopped player reset the grid selection in OnPlayerStateChanged.
            blSuspendDataGridUpdate = False
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while trying to save edit content.", _
                          "{A880ACA2-CEEC-4ff9-91C7-A256C519DAE6}")
        End Try

    End Sub

    Private Sub btnCancelEdit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelEdit.Click

        Try
            UpdateCurrentSelection()
            HindEditingTextBox() '' Fix BTS-289: Update control visibility based on state of current text.
            blSuspendDataGridUpdate = False
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while trying to cancel edit content.", _
                          "{2C9D07D6-3FA0-4aba-8D1B-9619B7901A9A}")
        End Try

    End Sub

#End Region

#Region "Subtitle Item Row handling method"

#Region "Subtitle Item Row Control and manipulate"

    ''' <summary>
    ''' Suspend UI and datagridview updating process at the beginning to minimise the refreshing process.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub OnRemoveSelectedSubtitleItems()

        Dim blLastSuspendUiUpdateState As Boolean = blSuspendUiUpdate '' Keep the previous state of the suspension flag.
        Dim blLastSuspendDataGridUpdate As Boolean = blSuspendDataGridUpdate '' Keep the previous state of the data grid update suspension flag.

        Try
            '' Only process when user is focused on the dataGridView.
            If dgvSubtitleItem.Focused Then
                '' Update the suspension flag
                blSuspendDataGridUpdate = True
                '' Remove selected items from datagrid view
                RemoveSelectedSubtitleItems()

                '' The clear edit control, update current selection and repaint player grid invoking process
                '' should be performed in a batch, and suspend the ui refreshing process might improve speed. 
                blSuspendUiUpdate = True

                '' Clear content from the text edit area
                ClearEditorContent()

                '' Update the row number
                UpdateCurrentSelection()

                '' Repaint and update the number of rows in grid view
                If cntPlayer IsNot Nothing Then cntPlayer.RepaintRenderer()

            End If

        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while removing selected subtitle items.", _
                          "{8F2EE81C-7B4A-45c8-938F-0F97FE780A70}")
        Finally
            '' Restore the previous state when change the text caused.
            blSuspendDataGridUpdate = blLastSuspendDataGridUpdate
            blSuspendUiUpdate = blLastSuspendUiUpdateState
        End Try

    End Sub

    Private Sub OnSelectAllSubtitleItems()

        dgvSubtitleItem.SelectAll()

    End Sub

    Private Sub OnDeselectSubtitleItems()

        dgvSubtitleItem.ClearSelection()

    End Sub

#End Region

#Region "Dialog box controller"

    Private Function GetFormByTypeID(ByVal lpStrFormTypeID As String) As Form

        Dim frmForm As Form = Nothing  '' Indicate the form that would be used.

        Try
            ' An unknown ID returns Nothing, and DisplayOptionForm then shows nothing.
            Select Case lpStrFormTypeID
                Case "{913B53B8-7662-47d3-8C5E-8D097BCE6007}"
                    frmForm = New frmPlayback()
                Case "{D8D6C207-B99B-4384-9861-9448D722614F}"
                    frmForm = New frmNavigation()
                Case "{8DA4E4B0-6A54-42b3-BEFF-F1B7CFD6B2EB}"
                    frmForm = New frmPreference()
            End Select
            Return frmForm
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while getting form by form type ID." & vbNewLine & _
                          "Form Type ID: " & lpStrFormTypeID, _
                          "{D94B84DB-203F-4d25-9C03-6D04876E2686}")
            Return Nothing
        End Try

    End Function

    Private Sub DisplayOptionForm(ByVal lpStrFormTypeID As String)

        Dim frmPlayerPresenter As ICvPlayerController = Nothing
        Dim frmTextPresenter As ICvTextController = Nothing

        Dim frmOption As Form = Nothing '' Indicate the form which is being displayed.

        Dim lpFrmEntry As Form '' A value used in loop statement to check against each opened forms.

        Try
            '' Iterate through all the opened form and determine whether the specified form is already opened.
            For Each lpFrmEntry In Me.OwnedForms()
                Try
                    If lpFrmEntry.Disposing Then

                    ElseIf lpFrmEntry.IsDisposed Then

                    ElseIf CStr(lpFrmEntry.Tag) = lpStrFormTypeID Then
                        frmOption = lpFrmEntry
                    End If
                    If frmOption IsNot Nothing Then Exit For
                Catch ex As Threading.ThreadAbortException
                    Throw ex
                Catch ex As Exception
                    CvLog.RecordMessage(ex, "Error occurred while getting opened option form." & vbNewLine & _
                                         "Form ID: " & lpStrFormTypeID, _
                                         "{B0F33435-0AE4-461f-8890-D5C4375295F8}")
                End Try
            Next

            '' Determine whether the form should be created
            If frmOption Is Nothing Then
                frmOption = GetFormByTypeID(lpStrFormTypeID)
                If Not frmOption Is Nothing Then
                    '' Handle custom data pass.
                    If TypeOf frmOption Is ICvPlayerController Then
                        frmPlayerPresenter = CType(frmOption, ICvPlayerController)
                        frmPlayerPresenter.MainPlayer = cntPlayer
                    End If
                    If TypeOf frmOption Is ICvTextController Then
                        frmTextPresenter = CType(frmOption, ICvTextController)
                        frmTextPresenter.TextController = ctrlText
                    End If

                    '' Display form
                    frmOption.StartPosition = FormStartPosition.CenterScreen
                    frmOption.Tag = lpStrFormTypeID
                    ' The form is owned before Show so it is found in OwnedForms on the next call
                    ' and stays in front of this form.
                    Me.AddOwnedForm(frmOption)
                    frmOption.Show()
                End If
            Else
                '' Update the current display state
                frmOption.WindowState = FormWindowState.Normal

                '' Update the location of the form
                frmOption.Left = CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width - frmOption.Width) / 2)
                frmOption.Top = CInt((System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height - frmOption.Height) / 2)

                '' Display the form
                frmOption.Activate()
            End If
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while displaying an option form." & vbNewLine & _
                          "Form ID: " & lpStrFormTypeID, _
                          "{03A1437D-EA67-4209-9774-A58C921DF3CA}")
        End Try

    End Sub

    Private Sub DisplayAdjustPlaybackSpeedRateForm()

        ' These IDs must match the cases in GetFormByTypeID, or no form is shown.
        DisplayOptionForm("{913B53B8-7662-47d3-8C5E-8D097BCE6007}")

    End Sub

    Private Sub DisplayAdjustNavigationSpeedForm()

        DisplayOptionForm("{D8D6C207-B99B-4384-9861-9448D722614F}")

    End Sub

    Private Sub DisplayPreferenceOptionForm()

        DisplayOptionForm("{8DA4E4B0-6A54-42b3-BEFF-F1B7CFD6B2EB}")

    End Sub

#End Region

#Region "Event Handling"

    ''' <summary>
    ''' Suspend UI and datagridview updating process at the beginning to minimise the refreshing process.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnPlayerStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            '' When transiting into other state from playing, new edit item should be created.
            HindEditingTextBox()
            ctrlPlayback.PauseMonitoring = True
            If cntPlayer Is Nothing Then
            ElseIf cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Playing Then
            ElseIf cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Paused Then
            ElseIf cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Stopped Then
                If CurrentEditMode = EditMode.Add Then
                    '' NOTE: the new item creation event would occur when the text field receives focus
                    '' and is manageable by the system too. So nothing needs to be done here.
                End If

                If dsSubtitle.CvSubtitleItem.Rows.Count > 0 Then
                    '' Nothing to do here; the selection is updated below.
                End If

                '' Select the current index row when no selected items are under control.
                If Not blSuspendDataGridUpdate Then
                    UpdateCurrentSelection()
                End If

                cntPlayer.CurrentPositionIn100NanoSec = 0 '' Workaround for position is not updated.
            End If

            UpdatePlaybackUi()

        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling cntPlayer state changed event.", _
                          "{B9341C2C-9CEA-4571-A743-FA4DD3ECB13B}")
        End Try

    End Sub

    ''' <summary>
    ''' Update the speed rate shown based on the current settings of the player control.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub OnPlaybackRateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            UpdatePlaybackSpeedUi()
        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling playback rate change event.", _
                          "{A2813B5A-87BD-4b16-B7A1-537D9B99F058}")
        End Try

    End Sub

    Private Sub OnCurrentTimeChanged(ByVal sender As Object, ByVal e As CvEventArgs)

        Try
            If cntPlayer Is Nothing Then Exit Sub

            '' Make sure the value is within range
            If txtCurrentTimeEdit.TimeTicks < 0 Then
                txtCurrentTimeEdit.TimeTicks = 0
            ElseIf txtCurrentTimeEdit.TimeTicks > cntPlayer.DurationIn100NanoSec Then
                txtCurrentTimeEdit.TimeTicks = cntPlayer.DurationIn100NanoSec
            ElseIf txtCurrentTimeEdit.TimeTicks < ctrlFile.SourceVideoStartSeekingPostion Then
                txtCurrentTimeEdit.TimeTicks = ctrlFile.SourceVideoStartSeekingPostion
            End If

            '' Update the information in the elements
            UpdatePlayerCurrentPosition(sender, txtCurrentTimeEdit.TimeTicks)

        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling current time changed event.", _
                          "{5CB9BBEA-31C8-4205-AF67-924088B7DBB4}")
        End Try

    End Sub

    Private Sub OnStartTimeChanged(ByVal sender As Object, ByVal e As CvEventArgs)

        Dim rowItem As CvSubtitleSet.CvSubtitleItemRow = Nothing '' Indicate the subtitle item which
        '' user is interested in.

        Try
            '' Make the values within the range
            If cntPlayer Is Nothing Then Exit Sub

            ' Changes to the box count only while the start time field is the active edit field.
            ' Values set by the program while another field is active do not move the player or
            ' change the row.
            If intCntEditField = EditField.StartTime Then
                If txtStartTimeEdit.TimeTicks < 0 Then
                    txtStartTimeEdit.TimeTicks = 0
                ElseIf txtStartTimeEdit.TimeTicks > cntPlayer.DurationIn100NanoSec Then
                    txtStartTimeEdit.TimeTicks = cntPlayer.DurationIn100NanoSec
                ElseIf txtStartTimeEdit.TimeTicks < ctrlFile.SourceVideoStartSeekingPostion Then
                    txtStartTimeEdit.TimeTicks = ctrlFile.SourceVideoStartSeekingPostion
                End If

                '' Update the current position of the video
                cntPlayer.CurrentPositionIn100NanoSec = txtStartTimeEdit.TimeTicks

                '' Solving the bug in updating initial start time validation value after user has
                '' updated the start time of the first row.
                If CurrentEditMode = EditMode.Edit Then
                    UpdateSelectedTime()
                    '' Auto change editing text block
                    UpdateEditorText()
                    '' Refresh selected playing section to reflect user action
                    UpdateSelectedPlayingbackSection()
                ElseIf CurrentEditMode = EditMode.Add Then
                    '' Update the should be next start time; 
                    intNxtNewStartTime = txtStartTimeEdit.TimeTicks
                    '' Update the record start time edit time edit box
                    lblStartTime.Text = CvConverter.ConvertToTimeString(txtStartTimeEdit.Time)
                End If
            End If

        Catch ex As Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling start time changed event.", _
                          "{93F73CCC-0572-45ce-BB4B-A069AC4E8D24}")
        End Try

    End Sub

#End Region

#End Region

End Class
