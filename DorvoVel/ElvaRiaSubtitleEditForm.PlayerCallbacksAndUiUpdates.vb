' Keeps the subtitle edit form's controls in step with the media player `cntPlayer`, and writes
' player positions back into subtitle rows while a start or end time is being edited. Player,
' track bar and timer callbacks can arrive off the UI thread, so the UI helpers re-post themselves
' through `BeginInvoke`. The shared flags `blSuspendUiUpdate` and `blSuspendDataGridUpdate` are
' raised while one update runs, and the timer and callback handlers return early while those flags
' are set, which stops feedback loops between the player, the track bar and the grid.
' `txtSubtitleText.Tag` holds the subtitle row the editor is showing, and a rich text box's `Tag`
' holds the last markup rendered into it. Every handler rethrows `ThreadAbortException` and sends
' other exceptions to `CvLog` rather than letting them reach the caller.
Imports System.Threading
Imports ElvaRia.Components.Networking.TCP
Imports FenviNor
Imports DorvoVel.PlayerControl
Partial Friend Class ElvaRiaSubtitleEditForm
    Inherits System.Windows.Forms.Form

#Region "Fields"

#End Region

#Region "Event Handlers"


    ''' <summary>
    ''' Ends start-time editing by passing `EditField.Unknown` to `SwitchTimeEdit`; in
    ''' `UpdateSelectedTime` that field value writes nothing back to any row.
    ''' </summary>
    Private Sub OnStartTimeEditingComplete(sender As Object, e As CvEventArgs)
        Try
            SwitchTimeEdit(EditField.Unknown)
        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while start time edit complete.",
                                "{4835CF0A-A09B-4f33-A075-08BCAB6B4EBB}")
        End Try
    End Sub

    ''' <summary>
    ''' Reacts only while the end time is the active edit field. The typed value is clamped to the
    ''' range 0 to the media duration, and the player is seeked to it. After that,
    ''' `UpdateSelectedTime` copies the player position into the row's `EndTime`. The seek must come
    ''' first, because `UpdateSelectedTime` reads the player position, not the text box.
    ''' </summary>
    Private Sub OnEndTimeChanged(sender As Object, e As CvEventArgs)
        Dim newItem As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Try
            If cntPlayer Is Nothing Then Exit Sub

            If intCntEditField = EditField.EndTime Then
                ' Example: with a duration of 600,000,000 ticks (60 s), an entry of 700,000,000 is
                ' cut back to 600,000,000, and a negative entry becomes 0.
                If txtEndTimeEdit.TimeTicks < 0 Then
                    txtEndTimeEdit.TimeTicks = 0
                ElseIf txtEndTimeEdit.TimeTicks > cntPlayer.DurationIn100NanoSec Then
                    txtEndTimeEdit.TimeTicks = cntPlayer.DurationIn100NanoSec
                End If
                cntPlayer.CurrentPositionIn100NanoSec = txtEndTimeEdit.TimeTicks
                UpdateSelectedTime()
                UpdateEditorText()
                Me.UpdateSelectedPlayingbackSection()
            End If

        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling end time changed event.",
                                "{A4C33816-70BE-44fc-BC46-41D5A8DC9148}")
        End Try
    End Sub

    ''' <summary>
    ''' Ends end-time editing in the same way as the start-time handler, by passing
    ''' `EditField.Unknown` to `SwitchTimeEdit`.
    ''' </summary>
    Private Sub OnEndTimeEditingComplete(sender As Object, e As CvEventArgs)
        Try
            SwitchTimeEdit(EditField.Unknown)
        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while end time edit complete.",
                                "{C88AE9EB-C452-41df-8E6B-00C826C07117}")
        End Try
    End Sub

    ''' <summary>
    ''' Forwards the player's position update request unchanged to `UpdatePlayerCurrentPosition`,
    ''' adding only the logging guard around it.
    ''' </summary>
    Private Sub OnRequestPlayerCurrentPositionUpdate(sender As Object, value As Object)
        Try
            UpdatePlayerCurrentPosition(sender, value)
        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling cntPlayer current position update request.",
                                "{71B60B6F-4C4E-4251-AC8F-761C4675D559}")

        End Try
    End Sub

    ''' <summary>
    ''' Forwards the player's state update request unchanged to `UpdatePlayerPlaybackState`, adding
    ''' only the logging guard around it.
    ''' </summary>
    Private Sub OnRequestPlayerStateUpdate(sender As Object, value As Object)
        Try
            UpdatePlayerPlaybackState(sender, value)
        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling cntPlayer current state update request.",
                                "{7CE6B7A5-4BD6-49d4-AB87-3AE31861817D}")

        End Try
    End Sub

    ''' <summary>
    ''' Runs when a `PlaybackController` finishes a selected section. It pauses a playing player and
    ''' moves the position to the section end, which is start plus length. It then lets the grid
    ''' follow that position. A sender of any other type is ignored.
    ''' </summary>
    Private Sub OnPlaybackControlFinishSectionPlayback(sender As Object, e As CvEventArgs)
        Dim cntController As PlaybackController = Nothing
        Try
            If sender Is Nothing Or cntPlayer Is Nothing Then Exit Sub
            If TypeOf (sender) Is PlaybackController Then
                cntController = CType(sender, PlaybackController)

                If cntPlayer.State = CvPlayer.PlayerState.Playing Then cntPlayer.Pause()

                ' Example: a section starting at 50,000,000 ticks with a length of 20,000,000
                ' leaves the position at 70,000,000 ticks (7 s).
                UpdatePlayerCurrentPosition(sender,
                                            cntController.SelectedSectionStart + cntController.SelectedSectionLength)
                UpdateDataGridViewByPlayerCurrentPosition()
            End If

        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex,
                                "Error occurred while handling playback controller finishes section playback event.",
                                "{2F90ACFD-021D-4d7d-997D-149772A55072}")
        End Try
    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Renders the subtitle text carried in a `CvEventArgs` message into the preview box. A
    ''' timeout, a `Nothing` state or any other state type does nothing.
    ''' </summary>
    Private Sub WaitForSubtitleBarCallbackOrTimeout(lpState As Object, blIsTimeout As Boolean)
        Try
            If blIsTimeout Then Exit Sub

            If lpState Is Nothing Then
            ElseIf TypeOf (lpState) Is CvEventArgs Then
                UpdateControlRichText(txtSubtitlePreview, CType(lpState, CvEventArgs).Message)
            End If

        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling subtitle bar callback or timeout event.",
                                "{B1D857C5-BC45-4a07-AE23-7471FB1B3B67}")
        End Try
    End Sub


    ''' <summary>
    ''' A timeout refreshes the track bar from the player. A signal instead carries a track bar
    ''' value in milliseconds in `Message`; it seeks the player there and then syncs the grid. The
    ''' whole handler is skipped while `blSuspendUiUpdate` is set, so a grid update in progress is
    ''' not disturbed.
    ''' </summary>
    Private Sub WaitForTrackBarCallbackOrTimeout(lpState As Object, blIsTimeout As Boolean)
        Dim tgvArgs As CvEventArgs = Nothing

        Try
            If blSuspendUiUpdate Then Exit Sub
            If cntPlayer Is Nothing Then Exit Sub

            If blIsTimeout Then
                UpdateTrackBarValue()
            Else
                ' A state that is not a `CvEventArgs` fails this cast, and the general catch below
                ' logs it.
                tgvArgs = CType(lpState, CvEventArgs)
                ' Compares in seconds: the message's milliseconds divided by 1000 against the
                ' duration's ticks divided by 10,000,000. A position past the end is not seeked,
                ' but the grid is still synced.
                If CType(tgvArgs.Message, Integer)/1000 <= cntPlayer.DurationIn100NanoSec/1E+07 Then
                    ' Converts milliseconds to 100 ns ticks. Example: 2500 ms becomes 10,000,000 ×
                    ' 2500 / 1000 = 25,000,000 ticks.
                    cntPlayer.CurrentPositionIn100NanoSec = 10000000L*CType(tgvArgs.Message, Integer)/1000
                End If
                UpdateDataGridViewByPlayerCurrentPosition()
            End If

        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling trackbar callback or timeout event.",
                                "{9210C09E-FF69-462e-B973-4B5B00900C0A}")
        End Try
    End Sub

    ''' <summary>
    ''' Only a timeout does anything here: it moves the grid selection to the player position.
    ''' `blSuspendDataGridUpdate` additionally blocks this path while `UpdateSelectedTime` is
    ''' writing a row. A signalled state is ignored.
    ''' </summary>
    Private Sub WaitForDataGridViewCallbackOrTimeout(lpState As Object, blIsTimeout As Boolean)
        Try
            If blSuspendUiUpdate Then Exit Sub
            If cntPlayer Is Nothing Then Exit Sub

            If blIsTimeout Then
                If blSuspendDataGridUpdate Then Exit Sub

                UpdateDataGridViewByPlayerCurrentPosition()
            End If
        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling datagrid view callback or timeout event.",
                                "{5CFBE7FD-CCEA-466f-B23A-DBF965B977FD}")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the speed list with nine values from 40 to 160 in steps of 15, with 100 in the middle.
    ''' `UpdatePlaybackSpeedUi` then runs after the list exists.
    ''' </summary>
    Private Sub InitializePlaybackSpeedControls()
        Try
            cmbPlaybackSpeed.Items.Clear()
            cmbPlaybackSpeed.Items.Add(40)
            cmbPlaybackSpeed.Items.Add(55)
            cmbPlaybackSpeed.Items.Add(70)
            cmbPlaybackSpeed.Items.Add(85)
            cmbPlaybackSpeed.Items.Add(100)
            cmbPlaybackSpeed.Items.Add(115)
            cmbPlaybackSpeed.Items.Add(130)
            cmbPlaybackSpeed.Items.Add(145)
            cmbPlaybackSpeed.Items.Add(160)

            UpdatePlaybackSpeedUi()

        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while initializing playback speed controls.",
                                "{1A8D419B-24F6-45f9-AB3D-1C1155D1308C}")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the track bar and the time labels from the player position. The track bar works in
    ''' milliseconds. A call from a worker thread re-posts itself to the UI thread and returns at
    ''' once.
    ''' </summary>
    Private Sub UpdateTrackBarValue()
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf UpdateTrackBarValue))
                Exit Sub
            End If

            Dim tgvVal As Integer = 0
            ' Nothing is refreshed while `btnRefresh` is disabled.
            If Not btnRefresh.Enabled Then Exit Sub
            Try
                ' Positions before the source video's seek start are shown at that start point, so
                ' the bar never sits left of it.
                If cntPlayer.CurrentPositionIn100NanoSec < ctrlFile.SourceVideoStartSeekingPostion Then

                    tgvVal = CInt(ctrlFile.SourceVideoStartSeekingPostion/1E+07*1000)
                Else

                    ' Ticks to milliseconds: 35,000,000 ticks / 10,000,000 × 1000 = 3500.
                    tgvVal = CInt(cntPlayer.CurrentPositionIn100NanoSec/1E+07*1000)
                End If

                ' Values outside 0 to `trkProgress.Maximum` are skipped, because assigning them to
                ' `Value` would throw. The current-time label is then left unchanged too, while
                ' the duration label below is always refreshed.
                If tgvVal >= 0 And tgvVal <= trkProgress.Maximum Then
                    trkProgress.Value = tgvVal
                    lblCurrentTime.Text = CvConverter.ConvertToTimeString(TimeSpan.FromTicks(cntPlayer.CurrentPositionIn100NanoSec))
                End If

                lblDuration.Text = CvConverter.ConvertToTimeString(TimeSpan.FromTicks(cntPlayer.DurationIn100NanoSec))

            Catch threadEx As ThreadAbortException
                Throw threadEx
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Error occurred while updating the track bar value.",
                                    "{639B4CB1-16CD-481d-8622-177AF3143E33}")
            End Try

        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating the track bar value.",
                                "{C1B1EC23-A1D1-435a-B494-56FCE12FCBF7}")
        End Try
    End Sub

    ''' <summary>
    ''' Selects the grid row and editor content for the subtitle at the player position.
    ''' `mutMainProcess` serialises this with other work that holds the same mutex.
    ''' </summary>
    Private Sub UpdateDataGridViewByPlayerCurrentPosition()
        Dim blOriginSuspendState As Boolean = blSuspendUiUpdate
        Dim blRootChanged As Boolean = False
        Dim intSubtitleItemIndex As Integer = 0
        Dim tgvPlaybackPosition As Long = 0
        Dim newItem As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Try
            If cntPlayer Is Nothing Or dsSubtitle Is Nothing Then Exit Sub
            ' Re-entry is blocked here: this method raises `blSuspendUiUpdate` itself, so a nested
            ' call or a timer callback arriving during the update returns immediately.
            If blSuspendUiUpdate Or blSuspendDataGridUpdate Then Exit Sub

            ' `WaitOne` with no timeout blocks until the mutex is owned. The `Finally` below
            ' restores the flag and releases the mutex on every exit path, including `Exit Try`.
            If mutMainProcess.WaitOne Then
                Try
                    blSuspendUiUpdate = True

                    ' With a multi-row selection the grid is left alone, so following playback
                    ' does not collapse the user's selection.
                    If dgvSubtitleItem.SelectedRows.Count > 1 Then Exit Try

                    tgvPlaybackPosition = cntPlayer.CurrentPositionIn100NanoSec
                    ' An index outside the table's rows, for example when no item is found, skips
                    ' both the editor refresh and the row selection.
                    intSubtitleItemIndex = GetSubtitleItemIndexByPosition(tgvPlaybackPosition)

                    If intSubtitleItemIndex >= 0 And intSubtitleItemIndex <
                       dsSubtitle.CvSubtitleItem.Rows.Count Then
                        newItem = CType(dsSubtitle.CvSubtitleItem.Rows.Item(intSubtitleItemIndex),
                                        CvSubtitleSet.CvSubtitleItemRow)

                        ' The editor is refreshed only when the row under the player differs from
                        ' the row already held in `txtSubtitleText.Tag`. This avoids overwriting
                        ' text on every tick while the position stays inside one subtitle.
                        If txtSubtitleText.Tag Is Nothing Then
                            blRootChanged = True
                        Else
                            If TypeOf txtSubtitleText.Tag Is CvSubtitleSet.CvSubtitleItemRow Then
                                If Not CType(txtSubtitleText.Tag, CvSubtitleSet.CvSubtitleItemRow).Equals(newItem) Then _
                                    blRootChanged = True
                            End If
                        End If

                        ' Outside `EditMode.Edit` the labels and text are left as they are, but
                        ' the grid row is still selected below.
                        If blRootChanged And Me.CurrentEditMode = EditMode.Edit Then
                            UpdateControlText(lblStartTime, newItem.StartTimeString)
                            UpdateControlText(lblEndTime, newItem.EndTimeString)
                            UpdateControlText(txtSubtitleText, newItem.Content)
                            txtSubtitleText.Tag = newItem
                        End If

                        SelectDataGridViewRecord(Me, intSubtitleItemIndex)
                    End If

                Catch threadEx As ThreadAbortException
                    Throw threadEx
                Catch ex As Exception
                    CvLog.RecordMessage(ex, "Error occurred while updating the data grid view.",
                                        "{35CA43F9-8E52-4f3a-9FC5-3833D23BBEAA}")
                Finally
                    blSuspendUiUpdate = blOriginSuspendState
                    mutMainProcess.ReleaseMutex()
                End Try
            End If


        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating the data grid view.",
                                "{4B9F2292-C6DF-4c07-AD23-FBE9D92126D9}")
        End Try
    End Sub

    ''' <summary>
    ''' Sets the `Text` of a control to a string. When called off the UI thread, the call is
    ''' re-queued with the same two arguments through `BeginInvoke`. A `Nothing` argument, a
    ''' non-control sender or a non-string value is ignored.
    ''' </summary>
    Private Sub UpdateControlText(sender As Object, value As Object)
        Dim args As Object()
        Try
            If Me.InvokeRequired Then
                args = {sender, value}
                Me.BeginInvoke(New ProcedureWithParaDelegate(AddressOf UpdateControlText), args)
                Exit Sub
            End If
            Dim strValue As String = String.Empty
            Dim sbxLabel As Control = Nothing
            Try
                If sender Is Nothing Or value Is Nothing Then Exit Try
                If TypeOf sender Is Control And TypeOf value Is String Then
                    sbxLabel = CType(sender, Control)
                    strValue = CType(value, String)
                    sbxLabel.Text = strValue
                End If
            Catch threadEx As ThreadAbortException
                Throw threadEx
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Error occurred while updating control text.",
                                    "{D568FD5A-7F41-426c-B207-569ECB1B0A38}")
            End Try
        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating the control text.",
                                "{1340F84B-0175-4583-B2A6-E0EDD9AD5FE0}")
        End Try
    End Sub

    ''' <summary>
    ''' Renders subtitle markup into a `RichTextBox`: text between `&lt;i&gt;` and `&lt;/i&gt;` is
    ''' shown in italic, and everything else in regular style. The trimmed text is stored in `Tag`,
    ''' and an identical case-sensitive repeat returns without redrawing. Errors inside the
    ''' rendering go to the console, not `CvLog`.
    ''' </summary>
    Private Sub UpdateControlRichText(sender As Object, value As Object)
        Dim args As Object()
        Dim intTagPosition As Integer
        Dim intLastPosition As Integer

        Try
            If sender Is Nothing Then Exit Sub
            If Not TypeOf (sender) Is RichTextBox Then Exit Sub

            If Me.InvokeRequired Then
                args = {sender, value}
                Me.BeginInvoke(New ProcedureWithParaDelegate(AddressOf UpdateControlRichText), args)
                Exit Sub
            End If

            ' `intLastPosition` is -1 before the first tag. After that it points at the start of
            ' the last `</i>` found, which is why the regular text resumes at `intLastPosition +
            ' 4`.
            intLastPosition = -1
            intTagPosition = -1
            Dim strValue As String = String.Empty
            Dim strBuffer As String = String.Empty
            Dim sbxLabel As RichTextBox = Nothing
            Try
                If sender Is Nothing Or value Is Nothing Then Exit Try
                sbxLabel = CType(sender, RichTextBox)
                strValue = CType(value, String).Trim()
                If sbxLabel.Tag Is Nothing Then
                ElseIf TypeOf sbxLabel.Tag Is String Then
                    If String.Compare(CType(sbxLabel.Tag, String), strValue, False) = 0 Then Exit Try
                End If

                sbxLabel.Clear()
                ' Trace for "a <i>b</i> c": `<i>` is at 2, so "a " is appended regular. `</i>` is
                ' at 6, so "b" (from 5, length 1) is appended italic. No further `<i>` follows, so
                ' the text from 10, " c", is appended regular and the loop ends at length 12.
                While intLastPosition < strValue.Length
                    If intLastPosition >= 0 Then
                        intTagPosition = strValue.IndexOf("<i>", intLastPosition)
                    Else
                        intTagPosition = strValue.IndexOf("<i>")
                    End If

                    If intTagPosition < 0 Then
                        If intLastPosition >= 0 Then
                            strBuffer = strValue.Substring(intLastPosition + 4)
                        Else
                            strBuffer = strValue
                        End If
                        intLastPosition = strValue.Length
                        AppendSubtitleText(sbxLabel, strBuffer, FontStyle.Regular)
                    Else
                        If intLastPosition >= 0 Then
                            strBuffer = strValue.Substring(intLastPosition + 4, intTagPosition - intLastPosition - 4)
                        Else
                            strBuffer = strValue.Substring(0, intTagPosition - 0)
                        End If
                        AppendSubtitleText(sbxLabel, strBuffer, FontStyle.Regular)

                        intLastPosition = strValue.IndexOf("</i>", intTagPosition)
                        If intLastPosition >= 0 Then
                            strBuffer = strValue.Substring(intTagPosition + 3, intLastPosition - intTagPosition - 3)
                        Else
                            strBuffer = strValue.Substring(intTagPosition + 3)
                            intLastPosition = strValue.Length
                        End If
                        AppendSubtitleText(sbxLabel, strBuffer, FontStyle.Italic)
                    End If
                End While

                sbxLabel.Tag = strValue
            Catch ex As Exception
                Console.WriteLine(ex.ToString)
            End Try
        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating control rich text.",
                                "{82639DD2-9795-4ddf-A96A-11C3C39DDFE0}")
        End Try
    End Sub

    ''' <summary>
    ''' Appends text to the box and then selects just the appended range, so that centring and the
    ''' preview font with the given style apply only to it. `Nothing` arguments and empty text add
    ''' nothing.
    ''' </summary>
    Private Sub AppendSubtitleText(lpCtrlRichTextBox As RichTextBox, lpStrText As String, intFontStyle As FontStyle)
        Dim intStartPoint As Integer = 0
        Try
            If lpCtrlRichTextBox Is Nothing Or lpStrText Is Nothing Then Exit Sub
            If lpStrText.Length > 0 Then
                intStartPoint = lpCtrlRichTextBox.TextLength
                lpCtrlRichTextBox.AppendText(lpStrText)
                lpCtrlRichTextBox.SelectionStart = intStartPoint
                lpCtrlRichTextBox.SelectionLength = lpStrText.Length
                lpCtrlRichTextBox.SelectionAlignment = HorizontalAlignment.Center
                lpCtrlRichTextBox.SelectionFont = New Font(FontFamily.GenericSansSerif, CvConstants.SUBTITLE_TEXT_PREVIEW_FONT_SIZE, intFontStyle)
            End If

        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Update the selected subtitle item time according to the active 
    ''' cntPlayer current position.
    ''' </summary>
    Private Sub UpdateSelectedTime()
        ' The original `blSuspendDataGridUpdate` value is kept so that the `Finally` block can
        ' restore it; this method raises the flag while it writes.
        Dim blIsPlayerPlaying As Boolean = False
        Dim blOriginDGVUpdateState As Boolean
        blOriginDGVUpdateState = blSuspendDataGridUpdate
        Dim currRow As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Dim selectedRow As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Dim selectedData As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Dim curManager As CurrencyManager = Nothing

        Try

            ' Raising the flag before any check means the early `Exit Sub` lines below still pass
            ' through `Finally`. That restores the flag and resumes playback if it was paused
            ' here.
            blSuspendDataGridUpdate = True

            If cntPlayer Is Nothing Then Exit Sub

            ' Playback is paused while the row is written, so that the position read below does
            ' not move. `Finally` restarts it only if this method paused it.
            If cntPlayer.State = CvPlayer.PlayerState.Playing Then
                cntPlayer.Pause()
                blIsPlayerPlaying = True
            End If

            curManager = CType(Me.BindingContext(dsSubtitle, dsSubtitle.CvSubtitleItem.TableName), CurrencyManager)
            Select Case intCntEditField
                Case EditField.Unknown
                ' For the current-time field, only the current-time editor is set; no row changes,
                ' and `UpdateConflictStatus` still runs.
                Case EditField.CurrentTime
                    txtCurrentTimeEdit.TimeTicks = cntPlayer.CurrentPositionIn100NanoSec
                Case EditField.StartTime
                    ' The row being edited comes from `txtSubtitleText.Tag`. A missing row, a
                    ' deleted row or a `Tag` of another type ends the method before
                    ' `UpdateConflictStatus`.
                    If txtSubtitleText.Tag Is Nothing Then Exit Sub
                    If TypeOf txtSubtitleText.Tag Is CvSubtitleSet.CvSubtitleItemRow Then
                        selectedRow = CType(txtSubtitleText.Tag, CvSubtitleSet.CvSubtitleItemRow)
                        If selectedRow.RowState = DataRowState.Deleted Then Exit Sub
                        selectedRow.StartTime = cntPlayer.CurrentPositionIn100NanoSec

                        ' `AcceptChanges` returns the row to `Unchanged` immediately after the new
                        ' start time is written.
                        selectedRow.AcceptChanges()
                        txtStartTimeEdit.TimeTicks = cntPlayer.CurrentPositionIn100NanoSec
                        txtCurrentTimeEdit.TimeTicks = cntPlayer.CurrentPositionIn100NanoSec
                        Me.UpdateTrackBarValue()
                    Else
                        Exit Sub
                    End If

                Case EditField.EndTime
                    If txtSubtitleText.Tag Is Nothing Then Exit Sub
                    If TypeOf txtSubtitleText.Tag Is CvSubtitleSet.CvSubtitleItemRow Then
                        selectedRow = CType(txtSubtitleText.Tag, CvSubtitleSet.CvSubtitleItemRow)
                        If selectedRow.RowState = DataRowState.Deleted Then Exit Sub
                        ' Same steps as the start-time case, applied to `EndTime` and the end-time
                        ' editor.
                        selectedRow.EndTime = cntPlayer.CurrentPositionIn100NanoSec
                        selectedRow.AcceptChanges()

                        txtCurrentTimeEdit.TimeTicks = cntPlayer.CurrentPositionIn100NanoSec
                        txtEndTimeEdit.TimeTicks = cntPlayer.CurrentPositionIn100NanoSec

                        Me.UpdateTrackBarValue()
                    End If

            End Select
            ' Reached only when no early exit was taken; it then refreshes the conflict status
            ' after the time change.
            UpdateConflictStatus()
        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating selected time.",
                                "{6659A17B-F9AE-487c-B566-7B9D4FD9B445}")
        Finally
            blSuspendDataGridUpdate = blOriginDGVUpdateState
            If Not cntPlayer Is Nothing And blIsPlayerPlaying Then
                cntPlayer.Play()
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Shows the row at the binding context's current position in the labels and editor, stores it
    ''' in `txtSubtitleText.Tag` for the time edits, and selects it in the grid. A position outside
    ''' the table does nothing.
    ''' </summary>
    Private Sub UpdateCurrentSelection()
        Dim curManager As CurrencyManager = Nothing
        Dim currRow As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Try
            curManager = CType(Me.BindingContext(dsSubtitle, dsSubtitle.CvSubtitleItem.TableName), CurrencyManager)
            If curManager.Position >= 0 And curManager.Position < dsSubtitle.CvSubtitleItem.Rows.Count Then
                currRow = CType(dsSubtitle.CvSubtitleItem.Rows.Item(curManager.Position),
                                CvSubtitleSet.CvSubtitleItemRow)

                UpdateControlText(lblStartTime, currRow.StartTimeString)
                UpdateControlText(lblEndTime, currRow.EndTimeString)
                UpdateControlText(txtSubtitleText, currRow.Content)
                ' `UpdateControlText` may only queue the text when called off the UI thread. The
                ' caret is therefore moved to the end only when this already runs on the UI
                ' thread.
                If Not txtSubtitleText.InvokeRequired Then txtSubtitleText.SelectionStart = txtSubtitleText.TextLength
                txtSubtitleText.Tag = currRow

                SelectDataGridViewRecord(Me, curManager.Position)
            End If
        Catch threadEx As ThreadAbortException
            Throw threadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating current selection.",
                                "{CE3A0ED5-63C6-4dcc-A8B1-BAF2BD1DC2E5}")
        End Try
    End Sub

#End Region

End Class
