' Keeps a subtitle-editing form in step with the bound subtitle item table and the media player:
' the editor panel, data grid selection, menus, title bar, speed box and time editors are
' refreshed from the currency position of dsSubtitle.CvSubtitleItem. Methods that may run off the
' UI thread re-post themselves with BeginInvoke and do the work on the UI thread. The shared flags
' blSuspendUiUpdate and blSuspendDataGridUpdate are raised while the code moves the position or
' fills controls, so that methods checking them return early instead of re-entering.
' UpdateEditorText also holds mutMainProcess while it reads the current row. All times are in
' 100-nanosecond ticks, the unit of the player's CurrentPositionIn100NanoSec.
Imports ElvaRia.ElvaRia2007.Base
Imports System.Text.RegularExpressions
Imports System.IO
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports DorvoVel.PlayerControl

Partial Friend Class ElvaRiaSubtitleEditForm
    Inherits System.Windows.Forms.Form

#Region "Form Updates"
    ''' <summary>
    ''' Copies the row at the current binding position into the time labels, time editors and text
    ''' box, and stores the row itself in txtSubtitleText.Tag, where ShowEditStartTimeControls and
    ''' ShowEditEndTimeControls read it back; an out-of-range position or a deleted row leaves the
    ''' editor as it was.
    ''' </summary>
    Private Sub UpdateEditorText()
        Try
            ' Checked before marshalling, so a suspended update is dropped rather than queued for
            ' later.
            If blSuspendUiUpdate Then Exit Sub
            If Me.InvokeRequired Then
                ' BeginInvoke returns at once; the same method runs again on the UI thread, where
                ' InvokeRequired is False and the else branch does the work.
                Me.BeginInvoke(New ProcedureDelegate(AddressOf UpdateEditorText))
            Else
                ' The Finally below releases the mutex, so every path past this point has to go
                ' through that Finally.
                If Not mutMainProcess.WaitOne() Then Exit Sub
                ' The caller's value is kept so a suspension set further up the stack is not
                ' cleared when this method ends.
                Dim blOriginalUIStatus As Boolean = blSuspendUiUpdate
                Dim bdmCurrency As CurrencyManager = Nothing
                Dim drwCurrent As CvSubtitleSet.CvSubtitleItemRow = Nothing
                Try
                    ' While this is True, a nested call to this method or to UpdatePlaybackSpeedUi
                    ' returns at once, so filling the controls below cannot loop back here.
                    blSuspendUiUpdate = True
                    bdmCurrency = Me.BindingContext(dsSubtitle, dsSubtitle.CvSubtitleItem.TableName)
                    ' With an empty table the position is -1, which this guard rejects before
                    ' Rows() is indexed.
                    If (bdmCurrency.Position >= 0) And (bdmCurrency.Position < dsSubtitle.CvSubtitleItem.Rows.Count) Then
                        drwCurrent = dsSubtitle.CvSubtitleItem.Rows(bdmCurrency.Position)
                        ' Reading fields of a deleted row throws DeletedRowInaccessibleException,
                        ' so such rows are skipped.
                        If drwCurrent.RowState <> DataRowState.Deleted Then
                            'update text
                            lblStartTime.Text = drwCurrent.StartTimeString
                            lblEndTime.Text = drwCurrent.EndTimeString
                            txtStartTimeEdit.TimeTicks = drwCurrent.StartTime
                            txtEndTimeEdit.TimeTicks = drwCurrent.EndTime
                            txtSubtitleText.Text = drwCurrent.Content
                            txtSubtitleText.Tag = drwCurrent
                            ' Puts the caret after the last character, so typing continues at the
                            ' end of the loaded text.
                            txtSubtitleText.SelectionStart = txtSubtitleText.TextLength
                        End If
                    Else
                        'remain no change
                    End If
                Catch exThread As System.Threading.ThreadAbortException
                    ' A thread abort is passed on rather than being logged and swallowed by the
                    ' general handler below.
                    Throw exThread
                Catch ex As Exception
                    CvLog.RecordMessage(ex, "Error occurred while updating editor text.", "{FB3303C3-D3EE-4a85-8E4B-922D11623F3F}")
                Finally
                    ' Restored to the saved value, not to False, before the mutex is released.
                    blSuspendUiUpdate = blOriginalUIStatus
                    mutMainProcess.ReleaseMutex()
                End Try
            End If
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            ' The outer handler also covers failures raised while marshalling to the UI thread.
            CvLog.RecordMessage(ex, "Error occurred while updating editor text.", "{E6D81140-03BC-4ed2-A125-86B8F36C3E22}")
        End Try
    End Sub

    ''' <summary>
    ''' Turns menus, playback controls and editor controls on or off together from the single flag.
    ''' </summary>
    Private Sub UpdateMainUiElements(ByVal blEnabled As Boolean)
        Try
            miFileOpenSubtitleFile.Enabled = blEnabled
            miFileSave.Enabled = blEnabled
            miFileSaveAs.Enabled = blEnabled
            miFileImport.Enabled = blEnabled
            ' When blAutoExportToLibrary is True, the export item's visibility is left untouched.
            If Not blAutoExportToLibrary Then miFileExport.Visible = blEnabled
            miEdit.Enabled = blEnabled
            miOption.Enabled = blEnabled

            trkProgress.Enabled = blEnabled
            lblCurrentTime.Enabled = blEnabled
            btnPlayOrPause.Enabled = blEnabled
            btnStop.Enabled = blEnabled
            pnlStartTime.Enabled = blEnabled
            pnlEndTime.Enabled = blEnabled
            txtSubtitleText.Enabled = blEnabled
            btnSaveEdit.Enabled = blEnabled
            btnCancelEdit.Enabled = blEnabled

        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while UpdateMainUiElements.", "{3FDA047C-934E-49e8-BF03-98789D765256}")
        End Try
    End Sub

    ''' <summary>
    ''' Blanks the editor, drops the row reference and hides the time editors; the suspension flag
    ''' is held and then restored so the field changes do not start another refresh.
    ''' </summary>
    Private Sub ClearEditorContent()
        Dim blOriginalUIStatus As Boolean = blSuspendUiUpdate
        Try
            blSuspendUiUpdate = True
            ' -1 marks that no start time is pending, which ShowEditStartTimeControls treats as
            ' nothing to show in Add mode.
            intNxtNewStartTime = -1

            lblStartTime.Text = String.Empty
            lblEndTime.Text = String.Empty
            txtSubtitleText.Text = String.Empty
            ' With the Tag cleared, the start and end edit methods find no row and keep their
            ' editors hidden in Edit mode.
            txtSubtitleText.Tag = Nothing

            HindEditingTextBox()

        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while clearing editor text.", "{6D8111EC-77B2-43cc-97D9-00B066A3593A}")
        Finally
            blSuspendUiUpdate = blOriginalUIStatus
        End Try
    End Sub

    ''' <summary>
    ''' Moves the currency position and the grid selection together to the row index in value, which
    ''' must be numeric and within the grid's row count. Example: value "3" in a 10-row grid where
    ''' row 3 is not selected sets the position to 3, clears the selection and selects row 3; if row
    ''' 3 is already the only selected row, nothing changes.
    ''' </summary>
    Private Sub SelectDataGridViewRecord(ByVal sender As Object, ByVal value As Object)
        Try

            ' Sometimes event handler like ItemDoubleClick are called in a thread different from windows. "Invoke" calls will handle this in case of occurence.
            If Me.InvokeRequired Then
                ' The two arguments are packed into an array because BeginInvoke passes parameters
                ' as an object array.
                Dim objInvoke() As Object = {sender, value}
                Me.BeginInvoke(New ProcedureWithParaDelegate(AddressOf SelectDataGridViewRecord), objInvoke)
                Exit Sub
            End If

            ' select last requested row and set row to corresponding position
            Dim bdmCurrency As CurrencyManager = Nothing
            Dim intRequestedRow As Integer = 0
            ' Set while a selection is being applied, so a re-entrant call made during that time
            ' is ignored.
            If blSuspendDataGridUpdate Then Exit Sub
            If Not IsNumeric(value) Then Exit Sub
            intRequestedRow = CInt(value)
            If intRequestedRow < 0 Then Exit Sub
            If intRequestedRow >= dgvSubtitleItem.Rows.Count Then Exit Sub
            Try
                ' Also acts when the requested row is selected together with others, so the
                ' selection collapses to that single row.
                If (Not dgvSubtitleItem.Rows(intRequestedRow).Selected) Or (dgvSubtitleItem.SelectedRows.Count > 1) Then
                    ' Raised before the position moves; any call back into this method before the
                    ' Finally below returns at once.
                    blSuspendDataGridUpdate = True
                    bdmCurrency = Me.BindingContext(dsSubtitle, dsSubtitle.CvSubtitleItem.TableName)
                    bdmCurrency.Position = intRequestedRow
                    dgvSubtitleItem.ClearSelection()
                    dgvSubtitleItem.Rows(intRequestedRow).Selected = True
                End If
            Catch exThread As System.Threading.ThreadAbortException
                Throw exThread
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Error occurred while selecting row." & vbCrLf & _
                                    "Row Number: " & intRequestedRow, "{627E1C33-FD5D-455b-AB82-8E4D391556DF}")
            Finally
                ' Reset to False in every case rather than restored to an earlier value.
                blSuspendDataGridUpdate = False
            End Try
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while selecting data grid view record.", "{A33B4E2E-CB7B-4091-9139-689D57B47AB4}")
        End Try
    End Sub

    ''' <summary>
    ''' Hooks the form's events to the application splash screen, only when one is configured and it
    ''' is a frmSplash; otherwise it returns without effect.
    ''' </summary>
    Private Sub BindWithSplashScreen()
        Dim frmScreen As frmSplash = Nothing

        Try
            If My.Application.SplashScreen Is Nothing Then Exit Sub
            If Not TypeOf (My.Application.SplashScreen) Is frmSplash Then Exit Sub
            frmScreen = My.Application.SplashScreen
            frmScreen.BindMainFormEvents(Me)
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while binding form to splash screen.", "{AC2E5F0E-E1B1-4ae3-AC99-AC96567E4882}")
        End Try
    End Sub

    ''' <summary>
    ''' Hides all three time editors, resets both group labels to "[Edit]" and sets intCntEditField
    ''' to Unknown, so no time field counts as being edited.
    ''' </summary>
    Private Sub HindEditingTextBox()
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf HindEditingTextBox))
            Else
                txtCurrentTimeEdit.Visible = False
                txtStartTimeEdit.Visible = False
                txtEndTimeEdit.Visible = False
                lblGrbStartTimeEdit.Text = "[Edit]"
                lblGrbEndTimeEdit.Text = "[Edit]"
                intCntEditField = EditField.Unknown
            End If
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while hinding editing text box.", "{1B5F738E-BD60-4c22-B572-9A49F67F4C05}")
        End Try
    End Sub

    ''' <summary>
    ''' Opens the start-time editor. In Edit mode it takes the start time from the row held in the
    ''' text box Tag; in Add mode it uses the pending intNxtNewStartTime. It then seeks the player
    ''' to that time.
    ''' </summary>
    Private Sub ShowEditStartTimeControls()
        Dim lngNewStartTime As Long = -1
        Dim drwCurrent As CvSubtitleSet.CvSubtitleItemRow = Nothing

        Try
            If cntPlayer Is Nothing Then Exit Sub
            If CurrentEditMode = EditMode.Edit Then
                ' Section playback is stopped and the player paused before the editor opens, so
                ' the position set below is not moved on by playback.
                StopPlayingSelectedSection()
                If (cntPlayer.State = CvPlayer.PlayerState.Playing) Then cntPlayer.Pause()

                'hide sub edit controls on other group box control
                HindEditingTextBox()

                'cache new subtitle start time for later use
                If txtSubtitleText.Tag Is Nothing Then
                ElseIf TypeOf (txtSubtitleText.Tag) Is CvSubtitleSet.CvSubtitleItemRow Then
                    drwCurrent = CType(txtSubtitleText.Tag, CvSubtitleSet.CvSubtitleItemRow)
                    If drwCurrent.RowState <> DataRowState.Deleted Then
                        ' lngNewStartTime keeps its -1 default when the Tag is empty, holds
                        ' another type or holds a deleted row, and then the editor stays hidden.
                        lngNewStartTime = drwCurrent.StartTime
                    End If
                End If

                If lngNewStartTime >= 0 Then
                    txtStartTimeEdit.TimeTicks = lngNewStartTime
                    txtStartTimeEdit.Visible = True
                    txtStartTimeEdit.BringToFront()
                    intCntEditField = EditField.StartTime

                    ' Seeking to the edited time shows the player at the point being changed.
                    cntPlayer.CurrentPositionIn100NanoSec = lngNewStartTime
                End If
            ElseIf CurrentEditMode = EditMode.Add Then
                ' set new start to current position of the player if in add mode

                If (cntPlayer.State = CvPlayer.PlayerState.Playing) Then cntPlayer.Pause()

                'hide sub edit controls on other group box control
                HindEditingTextBox()


                ' After ClearEditorContent this value is -1, so in Add mode the editor only opens
                ' once a start time has been stored.
                If intNxtNewStartTime >= 0 Then
                    cntPlayer.CurrentPositionIn100NanoSec = intNxtNewStartTime
                    txtStartTimeEdit.TimeTicks = intNxtNewStartTime
                    txtStartTimeEdit.Visible = True
                    txtStartTimeEdit.BringToFront()
                    intCntEditField = EditField.StartTime
                End If

            End If
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while showing edit start time controls.", "{AD374709-6BCB-466a-AD05-9539A5CE0D4B}")
        End Try
    End Sub

    ''' <summary>
    ''' Edit-mode counterpart of ShowEditStartTimeControls for the end time: it reads EndTime from
    ''' the row in the Tag, opens the end editor and seeks the player there.
    ''' </summary>
    Private Sub ShowEditEndTimeControls()
        Dim lngNewEndTime As Long = -1
        Dim drwCurrent As CvSubtitleSet.CvSubtitleItemRow = Nothing

        Try
            If cntPlayer Is Nothing Then Exit Sub
            If CurrentEditMode = EditMode.Edit Then
                StopPlayingSelectedSection()
                If cntPlayer.State = CvPlayer.PlayerState.Playing Then cntPlayer.Pause()

                'hide sub edit controls on other group box control
                HindEditingTextBox()

                'cache new subtitle end time for later use
                If txtSubtitleText.Tag Is Nothing Then
                ElseIf TypeOf (txtSubtitleText.Tag) Is CvSubtitleSet.CvSubtitleItemRow Then
                    drwCurrent = CType(txtSubtitleText.Tag, CvSubtitleSet.CvSubtitleItemRow)
                    If drwCurrent.RowState <> DataRowState.Deleted Then
                        lngNewEndTime = drwCurrent.EndTime
                    End If
                End If

                ' -1 remains when the Tag holds no usable row, so the editor is not shown and the
                ' player is not moved.
                If lngNewEndTime >= 0 Then
                    txtEndTimeEdit.TimeTicks = lngNewEndTime
                    txtEndTimeEdit.Visible = True
                    txtEndTimeEdit.BringToFront()
                    intCntEditField = EditField.EndTime

                    cntPlayer.CurrentPositionIn100NanoSec = lngNewEndTime
                End If
            ElseIf CurrentEditMode = EditMode.Add Then
            End If
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while show edit end time controls.", "{EDE7D24C-D253-4343-9F6E-AB5D9A67C439}")
        End Try
    End Sub

    ''' <summary>
    ''' Restyles the editor for the current mode. Add gives a 3D border, an "&amp;Add" button (Alt+A
    ''' accelerator), disabled time-edit labels, image 0 and a cleared editor; Edit gives a single
    ''' border, "&amp;Update", enabled labels and image 1. Any other mode only hides the undo
    ''' notice.
    ''' </summary>
    Private Sub UpdateEditModeUi()
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf UpdateEditModeUi))
            Else
                If CurrentEditMode = EditMode.Add Then
                    'text box
                    txtSubtitleText.BorderStyle = BorderStyle.Fixed3D
                    'save button
                    btnSaveEdit.Text = "&Add"
                    lblGrbStartTimeEdit.Enabled = False
                    lblGrbEndTimeEdit.Enabled = False
                    ptbEditMode.Image = imgEditMode.Images(0)

                    ' Clearing also resets intNxtNewStartTime to -1 and hides any open time
                    ' editor.
                    ClearEditorContent()
                ElseIf CurrentEditMode = EditMode.Edit Then
                    txtSubtitleText.BorderStyle = BorderStyle.FixedSingle
                    'save button
                    btnSaveEdit.Text = "&Update"
                    lblGrbStartTimeEdit.Enabled = True
                    lblGrbEndTimeEdit.Enabled = True
                    ptbEditMode.Image = imgEditMode.Images(1)
                End If
                ' hide undo notify
                lblUndoChanged.Visible = False
            End If
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating edit mode UI.", "{FC7AFDB3-3DF8-4795-8E8F-CC5DBEFE5449}")
        End Try
    End Sub

    ''' <summary>
    ''' Builds the window title and the details panel. The record titles are used as category, name
    ''' and chapter by position, so a list shorter than three adds nothing. Example: application
    ''' title "App" with a library record titled {"Cat", "Movie", "Ch1"} gives "App - Movie - Ch1".
    ''' </summary>
    Private Sub UpdateVideoDetails()
        Dim strTitle As String = String.Empty
        Dim lstRecordTitles As List(Of String) = New List(Of String)
        Try
            strTitle = My.Application.Info.Title

            ' Keeps the empty list when there is no file controller, so the Count checks below
            ' simply fail.
            If ctrlFile IsNot Nothing Then lstRecordTitles = ctrlFile.GetRecordTitle
            If ctrlFile Is Nothing Then
                ' do nothing
            ElseIf ctrlFile.RecordFromLibrary Or ctrlFile.IsRecordFromCLK Then
                If lstRecordTitles.Count >= 3 Then
                    strTitle = strTitle & " - " & lstRecordTitles(1) & " - " & lstRecordTitles(2)
                End If
            ElseIf ctrlFile.SourceSubtitleFilePath.Length > 0 Then
                ' GetFullPath resolves a relative subtitle path against the process's current
                ' directory.
                strTitle = strTitle & " - " & System.IO.Path.GetFullPath(ctrlFile.SourceSubtitleFilePath)
            End If

            Me.Text = strTitle

            'Update Information Panel
            If lstRecordTitles.Count >= 3 Then
                pnlVideoDetails.VideoCategory = lstRecordTitles(0)
                pnlVideoDetails.VideoName = lstRecordTitles(1)
                pnlVideoDetails.VideoChapter = lstRecordTitles(2)
            Else
                'do nothing
            End If


        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while setting up form title.", "{2452ED1E-81B8-4024-AC50-6E725A2614B8}")
            ' On any failure the title falls back to the bare application title.
            Me.Text = My.Application.Info.Title
        End Try
    End Sub

    ''' <summary>
    ''' Moves the binding position forward by one and returns the index it aimed at, even when no
    ''' move was possible. Example: with 5 rows, position 2 moves to 3 and returns 3; position 4
    ''' stays where it is and returns 5. It returns -1 on error.
    ''' </summary>
    Private Function SelectNextRecord() As Integer
        Dim blOriginalUIStatus As Boolean = blSuspendUiUpdate
        Dim intRowPosition As Integer = 0
        Dim bdmCurrency As CurrencyManager = Nothing
        Dim drwCurrent As CvSubtitleSet.CvSubtitleItemRow = Nothing

        Try
            bdmCurrency = Me.BindingContext(dsSubtitle, dsSubtitle.CvSubtitleItem.TableName)
            intRowPosition = bdmCurrency.Position + 1

            If dsSubtitle.CvSubtitleItem.Rows.Count = 0 Then
                'end reached         
            ElseIf (bdmCurrency.Position + 1) < dsSubtitle.CvSubtitleItem.Rows.Count Then
                ' Suspended while the position changes and UpdateCurrentSelection runs; the
                ' Finally restores the caller's value.
                blSuspendUiUpdate = True
                bdmCurrency.Position = intRowPosition
                UpdateCurrentSelection()
            Else
                'end reached
            End If

            Return intRowPosition
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while selecting the next record.", "{0F207422-716C-4c35-8C6F-A62F92BA8705}")
            Return -1
        Finally
            blSuspendUiUpdate = blOriginalUIStatus
        End Try
    End Function

    ''' <summary>
    ''' Works out whether a default image is needed: when the file controller or player is missing,
    ''' when the video path is empty, or when no file exists at that path.
    ''' </summary>
    Private Sub UpdateMovieDetails()
        Dim blRequestDefaultImage As Boolean = False
        Try
            If (ctrlFile Is Nothing) Or (cntPlayer Is Nothing) Then
                blRequestDefaultImage = True
            ElseIf ctrlFile.SourceVideoPath.Length = 0 Then
                blRequestDefaultImage = True
            ElseIf Not File.Exists(ctrlFile.SourceVideoPath) Then
                blRequestDefaultImage = True
            End If
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating movie details.", "{8CEA22A8-9741-4797-9D73-4AA38D23CA4A}")
        End Try
    End Sub

    ''' <summary>
    ''' Routes a requested time field to its editor and sets that group's label to "[Save]"; a
    ''' request for the current time is ignored, and any other value hides every time editor.
    ''' </summary>
    Private Sub SwitchTimeEdit(ByVal intNewEditField As EditField)
        Try
            If intNewEditField = EditField.StartTime Then
                ShowEditStartTimeControls()
                ' The label reads "[Save]" even when ShowEditStartTimeControls found no usable
                ' time; HindEditingTextBox sets it back to "[Edit]".
                UpdateControlText(lblGrbStartTimeEdit, "[Save]")
            ElseIf intNewEditField = EditField.EndTime Then
                ShowEditEndTimeControls()
                UpdateControlText(lblGrbEndTimeEdit, "[Save]")
            ElseIf intNewEditField = EditField.CurrentTime Then
                'do nothing here since we don't support teh editing current time
            Else
                HindEditingTextBox()

                'update controls
                If intCntEditField = EditField.StartTime Then
                    UpdateControlText(lblGrbStartTimeEdit, "[Save]")
                ElseIf intCntEditField = EditField.EndTime Then
                    UpdateControlText(lblGrbEndTimeEdit, "[Save]")
                End If
            End If
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while switching time edit.", "{9944E4EC-118E-4b78-BB5F-5B71E5050051}")
        End Try
    End Sub

    ''' <summary>
    ''' Switches to Add mode only when the form is not already in Add mode, the player is playing,
    ''' the current row is in range and the player has reached that row's start. Example: a row
    ''' starting at 50,000,000 ticks (5 s) with the player at 6 s switches and returns True; at 4 s
    ''' it returns False.
    ''' </summary>
    Private Function SwitchToAddMode() As Boolean
        Dim bdmCurrency As CurrencyManager = Nothing
        Dim drvCurrent As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Try
            ' if currenly in add mode, no action required
            If CurrentEditMode = EditMode.Add Then Exit Function
            ' The early exits return the Boolean default, False, so callers read every non-switch
            ' as False.
            If cntPlayer Is Nothing Then Exit Function
            If cntPlayer.State <> CvPlayer.PlayerState.Playing Then Exit Function
            bdmCurrency = Me.BindingContext(dsSubtitle, dsSubtitle.CvSubtitleItem.TableName)
            If (bdmCurrency.Position >= 0) And (bdmCurrency.Position < dsSubtitle.CvSubtitleItem.Rows.Count) Then
                drvCurrent = dsSubtitle.CvSubtitleItem.Rows(bdmCurrency.Position)
                If cntPlayer.CurrentPositionIn100NanoSec >= drvCurrent.StartTime Then
                    CurrentEditMode = EditMode.Add
                    Return True
                End If
            End If

        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while switch to add mode", "{D33D3DBB-EF4A-4b42-AB6A-7CA5BD65CDE8}")
            Return False
        End Try
    End Function

#End Region

#Region "Subtitle Details"

    ''' <summary>
    ''' Shows the player's rate as a whole percentage in the speed box; a rate of 1.5 gives 150.
    ''' CInt rounds half to even, so 0.125 gives 12.
    ''' </summary>
    Private Sub UpdatePlaybackSpeedUi()
        Try
            If cntPlayer Is Nothing Then Exit Sub
            If blSuspendUiUpdate Then Exit Sub
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf UpdatePlaybackSpeedUi))
            Else
                Dim intPlaybackRate As Integer = 0
                Try
                    intPlaybackRate = CInt(cntPlayer.PlaybackControl.PlaySpeed.PlaybackRate * 100)
                    ' The integer is converted to text implicitly when it is assigned to the combo
                    ' box.
                    cmbPlaybackSpeed.Text = intPlaybackRate
                Catch ex As Exception
                    ' Rethrown so the outer handler logs it with this method's message.
                    Throw ex
                End Try
            End If
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating speed display.", "{D59B10F2-A3AE-4117-BC4F-990B9A402B5C}")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Cycles the status label through one, two and three dots and then blank, keeping the step
    ''' count in the label's Tag. Example: Tag 3 becomes 4, which is above 3, so the text is cleared
    ''' and Tag goes back to 0.
    ''' </summary>
    Private Sub SignalActivityIndicator()
        Dim intLastStep As Integer = 0
        Try
            ' An empty Tag converts to 0, so the first call adds one dot.
            intLastStep = lblStatusBarActivityIndicator.Tag
            intLastStep += 1
            If intLastStep > 3 Then
                lblStatusBarActivityIndicator.Text = String.Empty
                intLastStep = 0
            Else
                lblStatusBarActivityIndicator.Text &= "."
            End If
            lblStatusBarActivityIndicator.Tag = intLastStep
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds the text controller's InputDelay to the player position, taking it as milliseconds (1
    ''' ms = 10,000 ticks). Example: 30,000,000 ticks (3 s) with a delay of -500 gives 25,000,000. A
    ''' result before the source's starting seek position falls back to the undelayed position, and
    ''' negatives clamp to 0. It returns -1 on error.
    ''' </summary>
    Private Function GetDelayedCurrentPosition() As Long
        Dim intPosition As Long = -1
        Try
            intPosition = cntPlayer.CurrentPositionIn100NanoSec + (10000 * Convert.ToDouble(ctrlText.InputDelay))
            ' make sure it doesn't run into the negative number, otherwise, when user goes to the next subtitle 
            ' it will tend to select the wrong record
            If intPosition < ctrlFile.SourceVideoStartSeekingPostion Then intPosition = cntPlayer.CurrentPositionIn100NanoSec  'electrician cd problem
            ' zero is min
            If intPosition < 0 Then intPosition = 0
            Return intPosition
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while getting delayed current position.", "{D14A7283-9757-45eb-8CD6-D35B07F47F42}")
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Finds the row whose start-to-end span contains the given tick position by walking from the
    ''' current binding position: back when the row starts later, forward when it ends earlier.
    ''' Example, rows 0-10 s, 12-20 s and 22-30 s, starting at row 0: 25 s walks forward to index 2;
    ''' 11 s steps forward and then back, so it returns -1. Walking past the last row ends the loop
    ''' with Rows.Count as the result.
    ''' </summary>
    Private Function GetSubtitleItemIndexByPosition(ByVal intCntPosition As Long) As Integer
        Dim blFoundTheCurrentIndex As Boolean = False
        Dim blPassedTheBestIndex As Boolean = False
        Dim blPassedTheBestIndex_Reverse As Boolean = False
        Dim intBestIndex As Integer = -1
        Dim bdmCurrency As CurrencyManager = Nothing

        Try
            bdmCurrency = Me.BindingContext(dsSubtitle, dsSubtitle.CvSubtitleItem.TableName)
            ' With an empty list the position is -1, the loop never runs and -1 is returned.
            intBestIndex = bdmCurrency.Position

            Do While (intBestIndex >= 0) And (intBestIndex < dsSubtitle.CvSubtitleItem.Rows.Count)
                Dim drvCurrent As CvSubtitleSet.CvSubtitleItemRow = Nothing
                Try
                    drvCurrent = CType(dsSubtitle.CvSubtitleItem.Rows(intBestIndex), CvSubtitleSet.CvSubtitleItemRow)
                    'determine whether the index is good
                    If (drvCurrent.StartTime <= intCntPosition) And (drvCurrent.EndTime >= intCntPosition) Then
                        blFoundTheCurrentIndex = True
                    ElseIf drvCurrent.StartTime > intCntPosition Then
                        blPassedTheBestIndex_Reverse = True
                        intBestIndex -= 1
                    ElseIf drvCurrent.EndTime < intCntPosition Then
                        blPassedTheBestIndex = True
                        intBestIndex += 1
                    End If

                    'if already pass the best index in both direction, it means no index contain that time within the data,
                    If blPassedTheBestIndex And blPassedTheBestIndex_Reverse Then
                        intBestIndex = -1
                        Exit Do
                    End If

                    If blFoundTheCurrentIndex = True Then Exit Do
                Catch exDelete As System.Data.DeletedRowInaccessibleException
                    ' AcceptChanges removes the deleted rows and commits every other pending
                    ' change in the table, setting added and modified rows back to Unchanged; the
                    ' loop then retries the same index against the compacted rows.
                    dsSubtitle.CvSubtitleItem.AcceptChanges()
                Catch exSys As Exception
                    ' Any other failure ends the search and is logged by the outer handler, which
                    ' returns -1.
                    Throw exSys
                End Try
            Loop

            Return intBestIndex
        Catch exThread As System.Threading.ThreadAbortException
            Throw exThread
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while getting subtitle item index by time position.", "{9054DDAA-E4BE-4c8b-BD43-04CED9BEE728}")
            Return -1
        End Try
    End Function

End Class
