Imports System.IO
Imports System.Threading
Imports FenviNor
Imports DorvoVel.PlayerControl
Imports System.Text.RegularExpressions

Partial Friend Class ElvaRiaSubtitleEditForm
    Inherits System.Windows.Forms.Form

    ' ===========================================
    ' Generic file dialog filter definitions
    ' ===========================================

    ' ===========================================
    ' Member Variable Definitions
    ' ===========================================
    ' Proprty for win forms control binding object list.

    ' ======================================================================
    ' User clicks on the elvaria subtitle file recovery menu item
    ' ======================================================================
    Private Sub miFileRecoverAutoSaveData_Click(sender As System.Object, e As System.EventArgs) Handles miFileRecoverAutoSaveData.Click
        ' Local variable(s).
        Dim blDlgCancel As Boolean = False
        Dim intMsgResult As DialogResult = DialogResult.None

        Try
            ' Check if recovery auto saved file exists.
            If IO.File.Exists(ctrlFile.AutoSavedFilePath) Then
                ' Check if player has underlying subtitle file, if yes, asks user whether to save these file.
                If ctrlFile.SubtitleDataChanged Then
                    ' Ask the user whether subtitle changes should be committed.
                    intMsgResult = MessageBox.Show(My.Application.Info.Title &
                                         " detects subtitles for this video have been changed." & vbCrLf & vbCrLf & _
                                         "Do you want to save these changes?", _
                                         My.Application.Info.Title, _
                                         MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, _
                                         MessageBoxDefaultButton.Button3)

                    If intMsgResult = DialogResult.Yes Then

                        ' Save the underlying subtitle data to corresponding file.
                        SaveCurrentSubtitleData(blDlgCancel)

                    ElseIf intMsgResult <> DialogResult.No Then

                        ' Any result other than Yes or No counts as cancel, including closing the
                        ' box. The default button is the third one, Cancel, so pressing Enter also
                        ' keeps the current data.
                        blDlgCancel = True

                    End If
                End If

                ' Nothing has been cleared yet at this point, so returning leaves the loaded
                ' subtitles exactly as they were.
                If blDlgCancel Then Return

                ' Reopen the auto saved.
                ctrlFile.ClearSubtitleData()        ' Clear underlying subtitle data.

                ' The data is cleared first because AppendSubtitleData adds to whatever is already
                ' loaded, as import relies on. Without the clear, the recovered lines would be
                ' merged into the current ones.
                ctrlFile.AppendSubtitleData(ctrlFile.AutoSavedFilePath)       ' Append auto saved file to the subtitle data.

                ' Reset the UI to show first subtitle item.
                UpdateCurrentSelection()

                ' Update video details for the current subtitle item.
                UpdateVideoDetails()
            Else
                ' Hide the subtitle recovery menu.
                miFileRecoverAutoSaveData.Visible = False
            End If
        Catch ex As ThreadAbortException
            ' Rethrown so a thread abort is not logged as an ordinary error.
            Throw ex
        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
            "Error occurred while recovering auto saved file.", _
            "{C58E65CF-FF6A-412e-BEC2-CCFAA8A91A71}")
        End Try
    End Sub

    ' ==========================================================================
    ' User clicks on the file save menu item.
    ' ==========================================================================
    Private Sub miFileSave_Click(sender As System.Object, e As System.EventArgs) Handles miFileSave.Click
        ' Local variables
        Dim blDlgCancel As Boolean = False
        Dim intDlgResult As DialogResult = DialogResult.None
        Dim dlgSaveFile As SaveFileDialog = Nothing

        ' The pending new item and any in-place edit are committed into the data first. Otherwise
        ' the file written below would miss them.
        Try
            ' Check if there is subtitle item created but not save before.
            SaveCurrentNewSubtitleItem()

            ' Check if there is subtitle item being updated but not save before.
            SaveCurrentSubtitleItemContentChange()

            ' Save underlying subtitle file.
            SaveCurrentSubtitleData(blDlgCancel)

        Catch ex As ThreadAbortException
            Throw ex

        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                                "Error occurred while saving subtitle file.", _
                                "{6E5ABC02-07BD-4ff2-A3A8-9097F758BC2D}")
            Return
        Finally
            ' Free up resources.
            If dlgSaveFile IsNot Nothing Then
                dlgSaveFile.Dispose()
            End If
        End Try
    End Sub

    ' =======================================================================
    ' The user clicks on the file save as menu item.
    ' =======================================================================
    Private Sub miFileSaveAs_Click(sender As System.Object, e As System.EventArgs) Handles miFileSaveAs.Click
        Dim strNewFilePath As String = String.Empty

        Try
            ' Save subtitle data to another file.
            SaveCurrentSubtitleDataAs(strNewFilePath, True)
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                                "Error occurred while save subtitle file to another name.", _
                                "{295C0D53-B626-406b-8974-54B270BD87E3}")
        End Try
    End Sub


    ' ======================================================================
    ' User clicks on the file import menu.
    ' ======================================================================
    Private Sub miFileImport_Click(sender As System.Object, e As System.EventArgs) Handles miFileImport.Click
        ' Local variable(s).
        Dim intMsgResult As DialogResult
        Dim intOriginalSubtitleItemCount As Integer = 0
        Dim dlgImportOpenFile As OpenFileDialog = Nothing

        ' Initialise local variable(s).
        intMsgResult = DialogResult.None

        Try
            ' Initialise and configure the open file dialog.
            dlgImportOpenFile = New OpenFileDialog
            dlgImportOpenFile.Filter = FILE_DIALOG_FILTER_SUBTITLE_FILE

            ' Show open file dialog and handles the result.
            intMsgResult = dlgImportOpenFile.ShowDialog(Me)

            ' Only OK imports anything. Cancelling the dialog leaves the loaded data unchanged.
            If intMsgResult = Windows.Forms.DialogResult.OK Then

                ' Record the original subtitle item count.
                intOriginalSubtitleItemCount = Me.dsSubtitle.CvSubtitleItem.Rows.Count
                ' Grid refreshes stay off while AppendSubtitleData adds rows, so the grid does not
                ' refresh once per appended row.
                Me.blSuspendDataGridUpdate = True

                ' Attent to open and import subtitle file.
                ctrlFile.AppendSubtitleData(dlgImportOpenFile.FileName)
                UpdateConflictStatus()

                ' Grid updates resume once the append has returned, so later edits show in the
                ' grid again.
                Me.blSuspendDataGridUpdate = False
            End If
        Catch ex As ThreadAbortException
            Throw ex

        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                                "Error occurred while importing subtitle data.", _
                                "{F7C729F6-3338-4f50-BE63-C12A7CEFE7F2}")
            Me.blSuspendDataGridUpdate = False
            Return
        Finally
            ' Free up resources.
            If dlgImportOpenFile IsNot Nothing Then
                dlgImportOpenFile.Dispose()
            End If
        End Try
    End Sub

    '=======================================================================
    ' User clicks on the file export menu.
    '=======================================================================
    Private Sub miFileExport_Click(sender As System.Object, e As System.EventArgs) Handles miFileExport.Click
        Dim intMsgResult As DialogResult = DialogResult.None
        Dim intNumberOfConflict As Integer = 0
        Dim dlgSaveFile As SaveFileDialog
        Dim strBackupFilePath As String = String.Empty

        dlgSaveFile = Nothing

        Try
            ' Check if this file is from the ElvaRia library, export option available only for file from the library.
            If ctrlFile.RecordFromLibrary Then

                ' Check if there is any data conflict in this file.
                intNumberOfConflict = GetNumberOfConflicts()

                ' A negative count means the analysis itself failed, which is separate from a
                ' positive number of conflicts. Either case blocks the export.
                If intNumberOfConflict < 0 Then

                    ' There is error while analysing the subtitle file. Application cannot proceed.
                    MessageBox.Show("ElvaRia Subtitle Editor encountered an error while analyzing current data conflict." & vbCrLf & vbCrLf & _
                                    "Data cann't be exported to library at the moment.", _
                                    My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return
                ElseIf intNumberOfConflict > 0 Then

                    ' There are data conflict in the subtitle data, show error message to user.
                    MessageBox.Show(My.Application.Info.Title & " detects there is data conflict in the subtitle data." & vbCrLf & vbCrLf & _
                                    "The program cannot export the subtitle data to library at the moment." & vbCrLf & vbCrLf & _
                                      "Please resolve the conflict and try again.", _
                                      My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Return
                End If

                ' Break up if we don't have proper subtitle file path and video file path.
                If ctrlFile.SourceSubtitleFilePath.Length = 0 Then Return

                ' Check the location of the subtitle file, see if user attempt to save to the same location.
                If String.Compare(ctrlFile.SourceSubtitleFilePath, ctrlFile.RecordSubtitleDataLibraryPath, True) = 0 Then

                    ' USer save the file in the original place, no backup is needed. We can save the file straight away.
                    ctrlFile.SaveCurrentSubtitleData()
                    ' A source that is already the library file is written in place. There is no
                    ' backup prompt and no "exported" message.
                    Return
                End If


                ' This is reached only when the source path differs from the library path,
                ' compared ignoring case. The backup question is asked only if the library already
                ' has a file for this record.
                If IO.File.Exists(ctrlFile.RecordSubtitleDataLibraryPath) Then
                    ' Show the user there is exsting subtitle file for this record.
                    intMsgResult = MessageBox.Show(My.Application.Info.Title & " detects there is existing subtitle file for this record in the library." & vbCrLf & vbCrLf & _
                                                   "Do you want to backup the current subtitle file?", _
                                                   My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)

                    ' Yes backs up first and then exports. No exports straight over the existing
                    ' library file. Cancel stops without changing anything.
                    If intMsgResult = Windows.Forms.DialogResult.Yes Then

                        ' User wants to backup the existing subtitle file to somewhere else.
                        dlgSaveFile = New SaveFileDialog()       ' Use save file dialog to allow the user to backup the current subtitle data.

                        ' Configure the save file dialog.
                        dlgSaveFile.Filter = FILE_DIALOG_FILTER_SUBTITLE_FILE
                        dlgSaveFile.Title = "Please choose the backup location and filename"

                        ' Show save as dialog and allow the user to backup the underline subtitle file.
                        intMsgResult = dlgSaveFile.ShowDialog(Me)
                        ' The backup must finish before the library file is overwritten. If the
                        ' backup throws, the catch below skips the export entirely.
                        If intMsgResult = Windows.Forms.DialogResult.OK Then
                            ' Backup up the existing subtitle file to another file.
                            ctrlFile.BackupCurrentRecordLibrarySubtitleData(dlgSaveFile.FileName)
                        Else
                            ' User cancel the backup, don't export the file.
                            Return
                        End If
                    ElseIf intMsgResult = Windows.Forms.DialogResult.Cancel Then
                        ' The previous task is cancelled. No extra action is needed. 
                        Return
                    End If
                End If


                ' Export current subtitle data to the library.
                ctrlFile.ExportCurrentSubtitleDataToLibrary()

                ' Show done.
                MessageBox.Show("Subtitle data has been exported to the library.", _
                                My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Information)

            Else
                MessageBox.Show(My.Application.Info.Title & " cann't identify the location the subtitle data should be saved to." & vbCrLf & vbCrLf & _
                                "This video is not from ElvaRia Library.", _
                                My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

        Catch ex As ThreadAbortException
            Throw ex

        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                                "Error occurred while exporting subtitle data to the library.", _
                                "{D6ACB607-AE5C-4c82-8E7E-E1D3159E2CA9}")
        Finally
            ' The dialog exists only when the user chose to back up, hence the null check.
            If dlgSaveFile IsNot Nothing Then
                dlgSaveFile.Dispose()
            End If
        End Try

    End Sub

    ' ============================================================================
    ' User clicks on the file preferece option menu item.
    ' ============================================================================
    Private Sub miFilePreferenceOption_Click(sender As System.Object, e As System.EventArgs) Handles miFilePreferenceOption.Click
        Try
            ' Handle the user clicks on the preference option menu.
            DisplayPreferenceOptionForm()
        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                                "Error occurred while trying to open preference from.", _
                                "{CB90E732-38AB-447e-AFFF-45CE4E6EB917}")
        End Try
    End Sub

    ' ==========================================================================
    ' User clicks on the finish menu item
    ' ==========================================================================
    Private Sub miFileSaveAndExitOption_Click(sender As System.Object, e As System.EventArgs) Handles miFileSaveAndExitOption.Click
        ' False is passed as a literal, so no cancel outcome from the save is looked at and the
        ' form closes. If the save throws, the catch logs it and the form stays open.
        Try
            ' Check if there is subtitle item created but not save before.
            SaveCurrentNewSubtitleItem()

            ' Check if there is subtitle item being updated but not save before.
            SaveCurrentSubtitleItemContentChange()

            ' Save underlying subtitle file.
            SaveCurrentSubtitleData(False)

            ' Close the form.
            Me.Close()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                                "Error occurred while saving subtitle file.", _
                                "{6E5ABC02-07BD-4ff2-A3A8-9097F758BC2D}")
        End Try
    End Sub

    ' ==========================================================================
    ' User clicks on the exit menu item, i.e. close the form.
    ' ==========================================================================
    Private Sub miFileExit_Click(sender As System.Object, e As System.EventArgs) Handles miFileExit.Click
        Try
            ' Close the form.
            Me.Close()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                                "Error occurred while closing form.", _
                                "{00E6ADE3-02D5-432f-8562-A78A30BA4707}")
        End Try
    End Sub

#Region "Handle Edit menu instance data chage"

    ' ===============================================================================================
    ' This event is triggered before user click & show the Edit menu dropdown menu items
    ' ===============================================================================================
    Private Sub miEdit_DropDownOpening(sender As Object, e As System.EventArgs) Handles miEdit.DropDownOpening
    End Sub

    ' ===============================================================================================
    ' User selects all subtitle items in the ui.
    ' ===============================================================================================
    Private Sub miEditSelectAll_Click(sender As System.Object, e As System.EventArgs) Handles miEditSelectAll.Click
        ' Select all subtitle items in the ui.
        dgvSubtitleItem.SelectAll()
    End Sub

    ' ===============================================================================================
    ' User clears the subtitle item selection within ui.
    ' ===============================================================================================
    Private Sub miEditClearSelection_Click(sender As System.Object, e As System.EventArgs) Handles miEditClearSelection.Click
        ' Clear all selected subtitle items in the ui.
        dgvSubtitleItem.ClearSelection()
    End Sub

    ' ============================================================================================
    ' User clicking on the new item menu item, allow the user to create a new subtitle item
    ' If user clicks the new item shortcut key, Shift + Ins or Shift + O, 
    ' no addition text field is allowed. Only contents from player control can be copied since keyboard
    ' shortcut key will capture the text one by one within the text field.
    ' ============================================================================================
    Private Sub miEditCreateNewSubtitleItem_Click(sender As System.Object, e As System.EventArgs) Handles miEditCreateNewSubtitleItem.Click
        Try

            ' Check if there is existing elvaria player instance running.
            If cntPlayer Is Nothing Then Return

            ' Break up if procedure comes from the underlying player control.
            If blSuspendUiUpdate Then Return

            ' Handlers that check this flag return at once while playback is stopped and the mode
            ' is switched, as this handler does above.
            blSuspendUiUpdate = True

            ' Stop playing back of current selected subtitle selection.
            StopPlayingSelectedSection()

            ' In Add mode the scroll handler tracks the start time for the next new item instead
            ' of editing the selected one.
            CurrentEditMode = EditMode.Add

            ' The flag is cleared so later user actions are handled again.
            blSuspendUiUpdate = False

        Catch ex As ThreadAbortException
            Throw ex

        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                                "Error occurred while creating new subtitle item.", _
                                "{C4297C2D-FA18-4225-817B-2B354DEDCE0D}")
            blSuspendUiUpdate = False
        End Try
    End Sub

    ' ==============================================================
    ' Save the current created subtitle item in the UI.
    ' ==============================================================
    Private Sub miEditSaveCreatedItem_Click(sender As Object, e As System.EventArgs) Handles miEditSaveCreatedItem.Click
        Try
            ' Try reserve this opportunity.
            If mutMainProcess.WaitOne() Then
                Try
                    ' Save current new subtitle item
                    SaveCurrentNewSubtitleItem()
                Catch ex As ThreadAbortException
                    Throw ex
                Catch ex As Exception
                    CvLog.RecordMessage(ex, "Error occurred while saving new created subtitle item", _
                                           "{F42E65B3-14D4-48f9-8D6B-DA111874B13B}")
                Finally
                    ' The release sits in the inner Finally, so it runs only after a successful
                    ' wait and on every exit path from the save.
                    mutMainProcess.ReleaseMutex()
                End Try
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                                "Error occurred while saving new created subtitle item.", _
                                "{8FDDF121-C4B5-4106-BAC7-C42B105B51B0}")
        End Try
    End Sub

    ' ========================================================================================
    ' Remove current selected subtitle item.
    ' ========================================================================================
    Private Sub miEditRemoveSelectedSubtitleItems_Click(sender As System.Object, e As System.EventArgs) Handles miEditRemoveSelectedSubtitleItems.Click
        ' Remove the selected subtitle item.
        OnRemoveSelectedSubtitleItems()
    End Sub

#End Region
#Region "Handle Option menu item change"

    ' ==================================================================================
    ' Handle the option menu item clickback
    ' ==================================================================================
    Private Sub miOptionAdjustPlaybackSpeed_Click(sender As Object, e As System.EventArgs) Handles miOptionAdjustPlaybackSpeed.Click
        ' Handle the request to adjust playback speed.
        DisplayAdjustPlaybackSpeedRateForm()
    End Sub

    ' ==================================================================================
    ' Handle the option menu item clickback
    ' ==================================================================================
    Private Sub miOptionAdjustNavigationSpeed_Click(sender As Object, e As System.EventArgs) Handles miOptionAdjustNavigationSpeed.Click
        ' Handles the request to adjust navigation speed
        DisplayAdjustNavigationSpeedForm()
    End Sub

    ' ==================================================================================
    ' User wants to reset all saved setting.
    ' ==================================================================================
    Private Sub miOptionResetAllSettings_Click(sender As Object, e As EventArgs) Handles miOptionResetAllSettings.Click

        Dim intDlgResult As DialogResult = DialogResult.None
        Try
            ' Asks user to confirm the reset task.
            intDlgResult = MessageBox.Show("This operation will reset all of your customised settings." & vbCrLf & vbCrLf & _
                                            "Do you want to continue?", My.Application.Info.Title, _
                                                MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button2)
            ' The default button is No, so pressing Enter keeps the settings. After the reset,
            ' LoadUserSettings reapplies the default values to the form.
            If intDlgResult = Windows.Forms.DialogResult.Yes Then

                ' User decides to reset all customised settings.
                My.Settings.Reset()

                ' Reload the default value to the application.
                LoadUserSettings()

            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            ' Handle exception and log the message accordingly.
            CvLog.RecordMessage(ex, "Error occurred while handling reset all saved settings.", _
                               "{DF76D253-12F8-4427-8BEB-29AC23992E55}")
        End Try
    End Sub

#End Region
#Region "Handle Help menu item change"

    ' ==================================================================================
    ' Click on the about menu item
    ' ==================================================================================
    Private Sub miHelpAbout_Click(sender As Object, e As System.EventArgs) Handles miHelpAbout.Click
        ' Local variables
        Dim frmAboutBox As frmAbout = Nothing

        Try
            ' Initialise local variable
            frmAboutBox = New frmAbout()

            ' Show about box
            frmAboutBox.ShowDialog(Me)

        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex,
                        "Error occurred while showing the about box.",
                        "{41FD7F57-C4DB-4097-9066-009DF4CF94B7}")
        Finally
            ' The about box is disposed even if showing it throws.
            If frmAboutBox IsNot Nothing Then
                frmAboutBox.Dispose()
            End If
        End Try
    End Sub

#End Region

    ' ========================================================================================
    ' Handle the clicking event for the player and data panel.
    ' ========================================================================================
    Private Sub grbPlayerAndData_Click(sender As System.Object, e As System.EventArgs) Handles grbPlayerAndData.Click
        Try
            ' Clicking the background deselects the time fields, so the next scroll only moves the
            ' current-time display.
            SwitchTimeEdit(EditField.Unknown)
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                                "Error occurred while clicking the cntPlayer and data panel.", _
                                "{EECF093E-9802-44f2-9767-024E1C1CDE56}")
        End Try
    End Sub

    ' =========================================================================================
    ' Handle the clicking event for the cntPlayer panel.
    ' =========================================================================================
    Private Sub pnlPlayer_Click(sender As System.Object, e As System.EventArgs) Handles pnlPlayer.Click
        Try
            ' Update the info text within the panel.
            SetPlayerInfoText()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                                "Error occurred while handling cntPlayer panel click event.", _
                                "{FC682D63-E783-42ed-A2C8-9DE52CFD530B}")
        End Try
    End Sub

    ' ===========================================================================================
    ' Player panel's size changed.
    ' ===========================================================================================
    Private Sub pnlPlayer_SizeChanged(sender As Object, e As EventArgs) Handles pnlPlayer.SizeChanged
        Try

            ' Update UI background.
            Me.Update()
            Console.WriteLine("pnlPlayer_SizeChanged {0} {1}", pnlPlayer.Width, pnlPlayer.Height)
        Catch ex As Exception
            ' Log the exception messages
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ' ===========================================================================================
    ' Player panel is repainted.
    ' ===========================================================================================
    Private Sub pnlPlayer_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles pnlPlayer.Paint
        Try
            ' The panel can paint before a player exists, so the renderer is repainted only when
            ' there is one.
            If cntPlayer IsNot Nothing Then
                cntPlayer.RepaintRenderer()
                Console.WriteLine("pnlPlayer_Paint")
            End If
        Catch ex As Exception
            ' Log the exception messages
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ' ===========================================================================================
    ' Player panel's location changed.
    ' ============================================================================================
    Private Sub pnlPlayer_LocationChanged(sender As Object, e As System.EventArgs) Handles pnlPlayer.LocationChanged
        Try
            ' The renderer is redrawn after the panel moves, so the video follows the panel.
            If cntPlayer IsNot Nothing Then
                cntPlayer.RepaintRenderer()
            End If
        Catch ex As Exception
            ' Log the exception messages
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ' ============================================================================================
    ' User enter playback speed, hit enter and confirm the ch make sure the change is applied
    ' ============================================================================================
    Private Sub cmbPlaybackSpeed_KeyDown(sender As Object, e As KeyEventArgs) Handles cmbPlaybackSpeed.KeyDown
        ' Local variables
        Dim dbPlaybackRate As Double = 0

        Try
            ' Avoid the algorith break on the empty combo box.
            If cmbPlaybackSpeed.Text.Trim.Length = 0 Then Return

            ' The typed value is a whole percent, so 150 becomes a rate of 1.5. Only Enter applies
            ' it, so partial typing does not change the speed.
            If e.KeyCode = Keys.Enter Then
                ' User hit enter, change the playback speed.

                ' Initialise local variables.
                blSuspendUiUpdate = True

                ' Convert the new playback speed to the double float.
                dbPlaybackRate = CInt(cmbPlaybackSpeed.Text) / 100

                ' cntPlayer must be valid when user changes the playback speed.
                If Not cntPlayer Is Nothing Then

                    ' Handle the request to adjust the playback speed.
                    cntPlayer.PlaybackControl.PlaySpeed.PlaybackRate = dbPlaybackRate

                End If

                ' The flag covers only the rate change itself and is cleared before the speed UI
                ' is refreshed.
                blSuspendUiUpdate = False

                ' Update playback speed UI to reflect current playback rate.
                UpdatePlaybackSpeedUi()

            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            ' Log the exception messages
            Console.WriteLine(ex.ToString)
            blSuspendUiUpdate = False
        End Try
    End Sub

    ' ============================================================================================
    ' Playback speed changed, make change to the cntPlayer.
    ' ============================================================================================
    Private Sub cmbPlaybackSpeed_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmbPlaybackSpeed.SelectedIndexChanged
        ' Local variables
        Dim dbPlaybackRate As Double = 0

        Try
            ' Empty text is skipped because CInt cannot convert it. A value picked from the list
            ' is applied the same way as a typed one: 75 becomes 0.75.
            If cmbPlaybackSpeed.Text.Trim.Length > 0 Then

                ' Initialise local variables.
                blSuspendUiUpdate = True

                ' Convert the new playback speed to the double float.

                dbPlaybackRate = CInt(cmbPlaybackSpeed.Text) / 100

                ' cntPlayer must be valid when user changes the playback speed.
                If Not cntPlayer Is Nothing Then

                    ' Handle the request to adjust the playback speed.
                    cntPlayer.PlaybackControl.PlaySpeed.PlaybackRate = dbPlaybackRate

                End If

                ' The flag is cleared before the refresh, matching the Enter-key path.
                blSuspendUiUpdate = False

                ' Update playback speed UI to reflect current playback rate.
                UpdatePlaybackSpeedUi()
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            ' Log the exception messages
            Console.WriteLine(ex.ToString)
        End Try
    End Sub

    ' ===========================================================================================
    ' User scrolls the slider to the desired playback location.
    ' ===========================================================================================
    Private Sub trkProgress_Scroll(sender As System.Object, e As System.EventArgs) Handles trkProgress.Scroll
        ' Local variable(s).

        Try
            ' Waits for the mutex before touching the player or the edit fields, so saving a new
            ' item or starting a cell edit cannot interleave with a scroll.
            Me.mutMainProcess.WaitOne()

            ' Set UI update suspending flag to prevent other evnets acting on this one.
            blSuspendUiUpdate = True

            ' Player must not be running and being modified by other procedure
            If cntPlayer.State <> CvPlayer.PlayerState.Playing _
                AndAlso (Me.intCntEditField = EditField.StartTime _
                     Or Me.intCntEditField = EditField.EndTime) Then

                ' player only can be change the modification of corresponding time field is StartTime or EndTime.
                ' Change the position of the player on the basis of track position.

                ' Set current position
                If trkProgress.Value * 10000L < ctrlFile.SourceVideoStartSeekingPostion Then
                    ' Make sure new position is not before start time.
                    cntPlayer.CurrentPositionIn100NanoSec = ctrlFile.SourceVideoStartSeekingPostion
                Else
                    ' Allow user to change to the current position.
                    ' Convert from milisec ( trkbar ) to 100 ns ( player )
                    cntPlayer.CurrentPositionIn100NanoSec = trkProgress.Value * 10000L
                End If

            End If

            ' Check if required to update sub time for edit field.
            If Me.CurrentEditMode = EditMode.Edit Then

                ' The selected item's time follows the bar only in Edit mode and only when a time
                ' field is selected.
                If Me.intCntEditField <> EditField.Unknown Then

                    UpdateSelectedTime()

                End If
            End If

            ' Sub time has been handled, allow UI process to be called.
            blSuspendUiUpdate = False

            ' Update UI text to show time if it is required.

            If Me.CurrentEditMode = EditMode.Edit Or _
               Me.CurrentEditMode = EditMode.Normal Then

                ' Normal and Edit modes just refresh the editor text. Add mode keeps its own start
                ' time below.
                UpdateEditorText()

            ElseIf Me.CurrentEditMode = EditMode.Add Then

                ' Special treatment for editor while in the mode of adding sub items.
                ' For start time, the start time is controlled by underlying player.
                ' New sub item will be avaiable after start time > intNxtNewStartTime.

                If cntPlayer IsNot Nothing Then

                    ' In Add mode with the start-time field selected, the next start time follows
                    ' the player to wherever it now is. With any other field, it only ever moves
                    ' backward to the earliest position reached. Example: next start 12 s, scroll
                    ' to 8 s gives 8 s; a later scroll to 15 s leaves it at 8 s.
                    If Me.intCntEditField = EditField.StartTime Then
                        ' Always reaplce nxt new start time with current time from cntPlayer if unknown.

                        intNxtNewStartTime = cntPlayer.CurrentPositionIn100NanoSec

                    Else
                        ' Should change if and only if current time > old new start time
                        If cntPlayer.CurrentPositionIn100NanoSec < intNxtNewStartTime Then

                            ' The label is refreshed here because the start-time branch further
                            ' down only runs when the start-time field is selected.
                            intNxtNewStartTime = cntPlayer.CurrentPositionIn100NanoSec

                            ' Update time label with new start time.
                            lblStartTime.Text = CvConverter.ConvertToTimeString(New TimeSpan(intNxtNewStartTime))

                        End If

                    End If
                End If
            End If


            ' With no field selected, or the current-time field selected, the scroll only moves
            ' the current-time display. The position is handed to the track callback through
            ' cntTrkState and the signal rather than written to a label here. Example: a bar value
            ' of 2500 ms is 25,000,000 ticks (2.5 s). If that is below a 5 s seeking start, the
            ' message is clamped to "5000".
            If Me.intCntEditField = EditField.Unknown Or _
               Me.intCntEditField = EditField.CurrentTime Then

                ' All other UI has been updated, update the UI for the current time field.

                ' Set event handler.

                ' Make sure new position is not before start time.
                If trkProgress.Value * 10000L < ctrlFile.SourceVideoStartSeekingPostion Then
                    ' Reset the value to the start time only if the parent form requires the trkbar only to be able to scroll after start time.
                    cntTrkState.Message = CType(ctrlFile.SourceVideoStartSeekingPostion / 10000, String)
                Else
                    ' Message carries the track position as milliseconds in text form. When the
                    ' bar sits before the seeking start, that start is given in ticks and divided
                    ' by 10,000 to get milliseconds. Example: a start of 50,000,000 ticks is sent
                    ' as "5000".
                    cntTrkState.Message = CType(trkProgress.Value, String)
                End If

                ' Set the signal to update current time for UI.
                cntTrkSigHandle.Set()

            ElseIf Me.intCntEditField = EditField.StartTime AndAlso _
                Me.CurrentEditMode = EditMode.Add Then
                ' Update UI start time according to the latest time position

                ' Update start time edit control.
                txtStartTimeEdit.TimeTicks = intNxtNewStartTime

                ' Update time label with new start time.
                lblStartTime.Text = CvConverter.ConvertToTimeString(New TimeSpan(intNxtNewStartTime))
            End If

        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                               "Error occurred while clicking current time label.", _
                               "{F0EC9D07-A6CF-441b-B8EE-E8BA3840309B}")
            blSuspendUiUpdate = False
            ' The Finally below still runs after this Return and releases the mutex.
            Return
        Finally
            ' Runs on every exit, including the Return in the catch, so handlers waiting on the
            ' mutex are not left blocked.
            Me.mutMainProcess.ReleaseMutex()
        End Try
    End Sub

    ' =============================================================================================
    ' User double click on the playback speed label
    ' ==============================================================================================
    Private Sub lblPlaybackSpeedTitle_DoubleClick(sender As Object, e As EventArgs) Handles lblPlaybackSpeedTitle.DoubleClick
        ' Handle the request to adjust playback speed.
        DisplayAdjustPlaybackSpeedRateForm()
    End Sub

    ' ===========================================================================================
    ' User press playback button, control play back of current video file.
    ' ===========================================================================================
    Private Sub btnPlayOrPause_Click(sender As System.Object, e As System.EventArgs) Handles btnPlayOrPause.Click

        ' The button stays disabled for the duration of the play or pause call. The Finally
        ' re-enables it even when there is no player and the Return is taken.
        Try

            ' Disable the play & pause button to prevent press button too fast.
            btnPlayOrPause.Enabled = False

            ' Check if the cntPlayer has been created.
            If cntPlayer Is Nothing Then Return

            ' Any state other than Playing, such as paused or stopped, starts playback. Focus then
            ' moves to the text box so typing can begin at once.
            If cntPlayer.State = CvPlayer.PlayerState.Playing Then
                ' The state of the cntPlayer must be paused.
                cntPlayer.Pause()

            Else
                ' Since the cntPlayer is ready to be playback or pause, start to playback the cntPlayer.
                cntPlayer.Play()

                ' Set the focus on the subtitle edit text after start to play the cntPlayer.
                txtSubtitleText.Focus()


            End If
        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                                "Error occurred while press play or pause button.",
                                "{957B4C04-A517-4063-89A3-87459CEDF14C}")

        Finally
            ' Finally, re-enable the button to allow the user press this button again.
            btnPlayOrPause.Enabled = True
        End Try
    End Sub

    ' ====================================================================================================
    ' If user press stop button, stop playback and reset current position to start position
    ' ====================================================================================================
    Private Sub btnStop_Click(sender As System.Object, e As System.EventArgs) Handles btnStop.Click
        Try
            ' Check if cntPlayer availble
            If cntPlayer Is Nothing Then Return

            ' Stop playback
            cntPlayer.Stop()

        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                                "Error occurred while stop button is pressed.", _
                                "{3277F19E-2F8B-4578-9650-2340214935C6}")
        End Try
    End Sub

    ' ==================================================================================================
    ' User click to begin edit a particular sub item, update changes to the corresponding time box
    ' ==================================================================================================
    Private Sub dgSubtitleItem_CellBeginEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles dgvSubtitleItem.CellBeginEdit
        Try
            ' The flag is set under the mutex so it cannot change halfway through a scroll update.
            If Me.mutMainProcess.WaitOne Then

                Try
                    Me.blSuspendDataGridUpdate = True

                Catch ex As ThreadAbortException
                    Throw ex
                Catch ex As Exception
                    ' Log the exception messages
                    CvLog.RecordMessage(ex, _
                                        "Error occurred while beginning editing the cell.", _
                                        "{80DB8005-AC5F-47df-B7B4-E51909E3E22F}")
                Finally
                    ' Released in Finally so a logging failure cannot keep the mutex held.
                    Me.mutMainProcess.ReleaseMutex()
                End Try
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            ' Log the exception messages
            CvLog.RecordMessage(ex, _
                                "Error occurred while beginning to edit cell.", _
                                "{043A0628-CC9A-429f-A4D7-51AA713B47F2}")
        End Try
    End Sub

End Class
