' Handles the editor's recovery of auto-saved subtitle data, counts conflicting subtitle items,
' and manages the video player's lifetime and its links to the form's controls. InitializePlayer
' loads the subtitle data first, then opens the video through LoadVideo, then binds the new player
' to the subtitle bar, trackbar, grid, text box and playback controller. DisposePlayer undoes this
' in reverse order, saves the navigation-speed settings that LoadVideo reads back, and releases
' the player. The section-playback methods move the shared CurrencyManager position over
' dsSubtitle and drive ctrlPlayback and cntPlayer from the selected row. Callbacks that may arrive
' on other threads re-post themselves to the UI thread before touching cntPlayer.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports ElvaRia.Components.FootpedalLibrary

Partial Class ElvaRiaSubtitleEditForm
    Inherits System.Windows.Forms.Form

#Region " Declaration "

#End Region

    '''<summary>Restored  the auto saved file from last times</summary>
    Private Sub RestoreAutoSavedData()
        ' Stays None unless an auto-saved file exists; it is reused for both the restore prompt
        ' and the save dialog result.
        Dim enResult As System.Windows.Forms.DialogResult = DialogResult.None
        Dim strMsg As String = String.Empty
        Dim dlgFile As System.Windows.Forms.SaveFileDialog = Nothing

        Try
            ' Without a file controller or an auto-save path, there is nothing to check, so the
            ' method returns before touching the file system.
            If ctrlFile Is Nothing Then
                Exit Sub
            ElseIf ctrlFile.AutoSavedFilePath.Length = 0 Then
                Exit Sub
            End If

            If System.IO.File.Exists(ctrlFile.AutoSavedFilePath) Then
                ' The prompt defaults to Button2 (No), so pressing Enter keeps the current data
                ' and leads to the save-a-copy path instead of overwriting it.
                enResult = MessageBox.Show(My.Application.Info.Title & " detects that there is auto-saved file from last operation." & ControlChars.NewLine & ControlChars.NewLine & _
                    "This is probably because the application exited abnormally last time." & ControlChars.NewLine & ControlChars.NewLine & _
                    "Do you want to restore the data from auto-saved file?" & ControlChars.NewLine & ControlChars.NewLine & _
                    "Yes to restore the data;" & ControlChars.NewLine & _
                    "No to save the auto-saved file from last time to another file.", _
                    My.Application.Info.Title, MessageBoxButtons.YesNo, _
                    MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)

                If enResult = DialogResult.Yes Then        'Restore the session.

                    ' The current data is cleared before appending so that the restored session
                    ' replaces it rather than being merged with it.
                    ctrlFile.ClearSubtitleData()
                    ctrlFile.AppendSubtitleData(ctrlFile.AutoSavedFilePath)
                    ' Conflict status is refreshed because the restored rows may carry conflict
                    ' states that the UI has not shown yet.
                    UpdateConflictStatus()

                    ' Auto-saving restarts only on this restore path, after the data has been
                    ' reloaded.
                    ctrlFile.StartAutoSaveProcess()

                ElseIf enResult = DialogResult.No Then

                    ' This message only warns the user; the code in this method does not delete
                    ' the auto-saved file itself.
                    MessageBox.Show("The old auto-saved file will be DELETED after this process." & ControlChars.NewLine & ControlChars.NewLine & _
                        "We strongly recommand to save a copy of this file.", My.Application.Info.Title, _
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    dlgFile = New System.Windows.Forms.SaveFileDialog
                    dlgFile.Filter = FILE_DIALOG_FILTER_SUBTITLE_FILE

                    ' Any result other than OK, such as the user cancelling, skips the copy, and
                    ' nothing is written.
                    enResult = dlgFile.ShowDialog()

                    If enResult = DialogResult.OK Then

                        Try
                            ' Overwrites an existing target file. A failed copy is logged,
                            ' and the user is told.
                            System.IO.File.Copy(ctrlFile.AutoSavedFilePath, dlgFile.FileName, True)
                        Catch ex As System.Threading.ThreadAbortException
                            ' ThreadAbortException is rethrown everywhere in this class so that
                            ' the general Exception handler below does not log it or treat it as
                            ' an ordinary failure.
                            Throw

                        Catch ex As Exception
                            CvLog.RecordMessage(ex, "Error occurred while saving the old auto-saved file.", "{7A7E7FBE-F723-4069-88C0-6B1B29B7F862}")
                            MessageBox.Show("The auto-saved file could not be saved to the selected file." & ControlChars.NewLine & ControlChars.NewLine & _
                                ex.Message, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                    End If

                End If
            End If

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while restoring auto saved data.", "{1770D20B-826F-42f2-8BF4-321C973BC955}")
        Finally
            ' The dialog is created only on the No path, so the null check lets this Finally run
            ' safely on every exit, including early Exit Sub and exceptions.
            If dlgFile IsNot Nothing Then dlgFile.Dispose()
        End Try

    End Sub

    '''<summary>Determines total number of conflicts.</summary>
    '''<remarks>
    '''A conflict occurs when the subtitle item's state is Conflict.
    ''' </remarks>
    '''<returns>
    '''-1 if error occurred while getting the number of conflicts; otherwise, the number of conflicts.
    ''' </returns>
    Private Function GetNumberOfConflicts() As Integer
        ' Starts at zero, so an empty CvSubtitleItem table gives 0 rather than -1; only an
        ' exception yields -1.
        Dim intRtn As Integer = 0
        Dim strSubtitleItemState As String = String.Empty
        Dim rwSubtitle As CvSubtitleSet.CvSubtitleItemRow

        Try
            ' The enum member name gives the text stored in ItemState, so the count follows any
            ' rename of the Conflict member.
            strSubtitleItemState = System.Enum.GetName(GetType(SubtitleItemState), SubtitleItemState.Conflict)
            For Each rwSubtitle In dsSubtitle.CvSubtitleItem.Rows
                ' The comparison ignores case, so a state stored as "conflict" or "CONFLICT" is
                ' still counted.
                If String.Compare(rwSubtitle.ItemState, strSubtitleItemState, True) = 0 Then
                    intRtn += 1
                End If
            Next

            Return intRtn

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while getting number of conflicts.", "{9B906165-8477-4c88-A93D-2B3F616FA530}")
            Return -1
        End Try

    End Function

#Region "Player"

    '''<summary>Runs a process of initializing the player.</summary>
    Private Sub InitializePlayer()
        Try

            ' With no file controller, parameters are initialized and no video is loaded;
            ' UpdatePlaybackUi and Activate below still run.
            If ctrlFile Is Nothing Then
                InitializeParameters()
            ElseIf ctrlFile.SourceVideoPath.Length = 0 OrElse _
                File.Exists(ctrlFile.SourceVideoPath) = False Then
                MessageBox.Show("Cannot find movie file." & ControlChars.NewLine & ControlChars.NewLine & _
                    ctrlFile.SourceVideoPath, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else

                ' Subtitle data is loaded only when a source subtitle path is set and the file
                ' exists; otherwise the dataset keeps whatever rows it already holds.
                If ctrlFile.SourceSubtitleFilePath.Length > 0 AndAlso File.Exists(ctrlFile.SourceSubtitleFilePath) Then
                    State = "Loading subtitle data..."
                    ctrlFile.LoadCurrentSubtitleData()
                    UpdateConflictStatus()
                End If

                State = "Loading video..."
                ' The stored start offset (in 100-nanosecond units) is passed so that playback
                ' opens at the saved position instead of the beginning.
                LoadVideo(ctrlFile.SourceVideoPath, ctrlFile.SourceVideoStartSeekingPostion)

                State = "Loading video details..."
                UpdateVideoDetails()

                ' Add is set first so that the mode is defined even when no player was created
                ' below.
                CurrentEditMode = EditMode.Add
                ' cntPlayer can still be Nothing here when LoadVideo returned early and no earlier
                ' player existed, in which case binding and menu updates are skipped.
                If cntPlayer IsNot Nothing Then
                    State = "Analysing subtitle data Status..."
                    ' An empty table means there is nothing to edit, so the form stays in Add
                    ' mode; any rows switch it to Edit and sync the current selection.
                    If dsSubtitle.CvSubtitleItem.Rows.Count = 0 Then
                        CurrentEditMode = EditMode.Add
                    Else
                        CurrentEditMode = EditMode.Edit
                        UpdateCurrentSelection()
                    End If

                    State = "Initializing player user interface..."
                    ' Binding happens only after the video is open, because the trackbar range and
                    ' the subtitle bar both read from the loaded player.
                    BindPlayerToSubtitleBar()
                    BindPlayerToTrackBar()
                    BindPlayerToDataGridView()
                    BindPlayerToEditingTextBox()
                    BindPlayerToPlaybackController()

                    UpdateMainUiElements(True)

                    'Show/hide export sub menu item
                    If ctrlFile.RecordFromLibrary() Or ctrlFile.IsRecordFromCLK() Then
                        miFileOpenMovieFile.Visible = False
                        miFileRecentOpenedMovieFiles.Visible = False
                        miFileSepMovieOpen.Visible = False
                        If Not blAutoExportToLibrary Then miFileExport.Visible = True
                    Else
                        miFileOpenMovieFile.Visible = True
                        miFileRecentOpenedMovieFiles.Visible = True
                        miFileSepMovieOpen.Visible = True
                        miFileExport.Visible = False
                    End If
                End If
            End If

            'Update UI
            UpdatePlaybackUi()

            Me.Activate()

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while initializing cntPlayer.", "{95468E62-E6E1-411c-AEAC-B3AAF9C8ED18}")
        End Try
    End Sub

    '''<summary>Disposes the player.</summary>
    Private Sub DisposePlayer()

        Try
            'Reset the edit mode so that several event
            'handler(s) would not be enabled when
            'playing the video. The event handler(s)
            'shouldn't be enabled since no text should 
            'be previewed. One of the reasons is that
            'the event handler would attempt to update
            'text box while unbinding the DataGridView.
            CurrentEditMode = EditMode.Normal

            ' Controllers are unbound before the player is disposed so that none of them reads
            ' from cntPlayer after it is released.
            UnbindPlayerFromPlaybackController()

            UnbindPlayerFromEditingTextBox()

            UnbindPlayerFromDataGridView()

            UnbindPlayerFromTrackBar()

            ' Pending window messages are processed, and then the UI thread blocks for one second
            ' before the subtitle bar stops monitoring; the form does not respond during that
            ' pause.
            System.Windows.Forms.Application.DoEvents()
            System.Threading.Thread.Sleep(1000)
            UnbindPlayerFromSubtitleBar()

            ' Clearing the data and the video path after unbinding means that no bound control is
            ' still showing rows while they are removed.
            ctrlFile.ClearSubtitleData()
            ctrlFile.SourceVideoPath = String.Empty

            If cntPlayer IsNot Nothing Then
                ' Update properties' values
                My.Settings.PlaybackNavigationSpeed = cntPlayer.PlaybackControl.NaviSpeed.Speed
                My.Settings.PlaybackNavigationSpeedScale = cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale
                My.Settings.PlaybackNavigationAccuracy = cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy
                If cntPlayer IsNot Nothing Then cntPlayer.Dispose()
                cntPlayer = Nothing
            End If

            ' The UI elements are disabled whether or not a player existed.
            UpdateMainUiElements(False)

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while disposing cntPlayer.", "{FCC806E7-63CF-453c-A72C-AC3A153C8F18}")
        End Try

    End Sub

    '''<summary>Loads a video file into the cntPlayer.</summary>
    '''<param name="lpSrcFilePath">A string which contains the path to the video file.</param>
    Private Sub LoadVideo(ByVal lpSrcFilePath As String, Optional ByVal lpStartSeekPosition As Long = 0)
        ' Holds the navigation settings copied from My.Settings before they are applied to the new
        ' player.
        Dim speed As PlayerControl.CvPlaybackControl.NavigationSpeed = Nothing
        Try
            ' A missing file leaves any existing player untouched; the caller still continues with
            ' UpdateVideoDetails and binding.
            If Not File.Exists(lpSrcFilePath) Then
                MsgBox(My.Application.Info.Title & " could not find the selected video file." & _
                    ControlChars.NewLine & ControlChars.NewLine & _
                    lpSrcFilePath, MsgBoxStyle.Exclamation, My.Application.Info.Title)
                ' Skips the rest of the load. Nothing is passed to the caller.
                Exit Sub
            End If

            ' The event handlers are detached before the old player is disposed so that its events
            ' can no longer reach this form.
            If cntPlayer IsNot Nothing Then
                RemoveHandler cntPlayer.PlayerStateChanged, AddressOf OnPlayerStateChanged
                RemoveHandler cntPlayer.PlaybackControl.PlaySpeed.PlaybackRateChanged, AddressOf OnPlaybackRateChanged
                cntPlayer.Dispose()
            End If

            cntPlayer = New PlayerControl.CvPlayer()
            ' The player draws into pnlPlayer, whose window handle is passed as the owner.
            cntPlayer.Owner = pnlPlayer.Handle.ToInt32
            cntPlayer.SourceMovie = lpSrcFilePath
            ' Applies last saved settings/properties
            speed = New PlayerControl.CvPlaybackControl.NavigationSpeed()
            speed.Speed = My.Settings.PlaybackNavigationSpeed
            speed.NavigationSpeedScale = My.Settings.PlaybackNavigationSpeedScale
            speed.NavigationAccuracy = My.Settings.PlaybackNavigationAccuracy
            cntPlayer.PlaybackControl.NaviSpeed = speed

            ' The seek happens after Open, and only for a positive offset; 0 or a negative value
            ' leaves the player at its default start.
            cntPlayer.Open()
            If lpStartSeekPosition > 0 Then
                cntPlayer.CurrentPositionIn100NanoSec = lpStartSeekPosition
            End If

            ' The handlers are attached only after opening and seeking, so state changes raised
            ' during Open are not delivered to the form.
            AddHandler cntPlayer.PlayerStateChanged, AddressOf OnPlayerStateChanged
            AddHandler cntPlayer.PlaybackControl.PlaySpeed.PlaybackRateChanged, AddressOf OnPlaybackRateChanged

            Me.BringToFront()

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            ' Any failure from creating, opening or seeking the player is reported to the user as
            ' an unsupported format, while the real exception is logged.
            MsgBox(My.Application.Info.Title & " detected that the selected video file is not of a video format supported by " & My.Application.Info.Title & ".", _
                MsgBoxStyle.Information, My.Application.Info.Title)
            CvLog.RecordMessage(ex, "Error occurred while opening the video file.", "{3A988726-342B-4aca-AC07-D9B4799650CE}")
        End Try
    End Sub

#Region "DataGridView"

    '''<summary>Starts playing the current selected section.</summary>
    '''<remarks>Current selection of a DataGridView is required.</remarks>
    Private Sub StartPlayingCurrentSection()
        ' The row is read from the table by the CurrencyManager's position, so the grid selection
        ' and the played section stay in step.
        Dim rwSubtitle As CvSubtitleSet.CvSubtitleItemRow = Nothing
        Dim crrSubtitle As CurrencyManager = Nothing

        Try
            'Get the source edit controller
            crrSubtitle = Me.BindingContext(dsSubtitle, dsSubtitle.CvSubtitleItem.TableName)

            ' And evaluates both bounds; an empty table (Count 0) or position -1 skips playback
            ' entirely.
            If crrSubtitle.Position >= 0 And crrSubtitle.Position < dsSubtitle.CvSubtitleItem.Rows.Count Then
                rwSubtitle = dsSubtitle.CvSubtitleItem.Rows.Item(crrSubtitle.Position)

                ctrlPlayback.RepeatSelectedSection = chkRepeatPlaybackSelectedSection.Checked
                ctrlPlayback.SelectedSectionStart = rwSubtitle.StartTime
                ' Times are in 100-nanosecond units; a row from 20,000,000 to 50,000,000 gives a
                ' length of 30,000,000, which is 3 seconds.
                ctrlPlayback.SelectedSectionLength = rwSubtitle.EndTime - rwSubtitle.StartTime
                ' Monitoring starts before the seek and Play below, with the section already set.
                ctrlPlayback.StartMonitoring()

                ' The player seeks to the section start even when it is already playing; Play is
                ' skipped in that case.
                cntPlayer.CurrentPositionIn100NanoSec = rwSubtitle.StartTime
                If cntPlayer.State <> PlayerControl.CvPlayer.PlayerState.Playing Then
                    '1. This statement is a significant statement!!!
                    '2. Play however does not guarantee the result is playing.
                    '3. Therefore, we have to do a check later (GetPlayerFeedBack)
                    cntPlayer.Play()
                End If

                ' The repeat checkbox and stop button are shown only after a section has actually
                ' been set up.
                chkRepeatPlaybackSelectedSection.Visible = True
                btnStopPlayingSelectedSection.Visible = True
            End If

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while starting playing selected section.", "{D008724D-3E50-41a3-8C65-1B326AA402C9}")
        End Try
    End Sub

    '''<summary>Starts playing the next selected section if possible.</summary>
    Private Sub StartPlayingNextSection()
        Dim intIdx As Integer = 0
        Dim crrSubtitle As CurrencyManager = Nothing

        Try
            crrSubtitle = Me.BindingContext(dsSubtitle, dsSubtitle.CvSubtitleItem.TableName)
            ' With 5 rows and position 4, the index becomes 5, which fails the Count check, so the
            ' last row is a no-op rather than wrapping around.
            intIdx = crrSubtitle.Position + 1

            If intIdx >= 0 And intIdx < dsSubtitle.CvSubtitleItem.Rows.Count Then
                crrSubtitle.Position = intIdx
                UpdateCurrentSelection()
                StartPlayingCurrentSection()
            End If

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while starting playing next selected section.", "{7EF4D0AB-BCAA-430c-87AF-943A37934D75}")
        End Try
    End Sub

    '''<summary>Starts playing the previous selected section if possible.</summary>
    Private Sub StartPlayingPreviousSection()
        Dim intIdx As Integer = 0
        Dim crrSubtitle As CurrencyManager = Nothing

        Try
            crrSubtitle = Me.BindingContext(dsSubtitle, dsSubtitle.CvSubtitleItem.TableName)
            ' At position 0 the index becomes -1, so the first row does nothing.
            intIdx = crrSubtitle.Position - 1

            If intIdx >= 0 And intIdx < dsSubtitle.CvSubtitleItem.Rows.Count Then
                crrSubtitle.Position = intIdx
                UpdateCurrentSelection()
                StartPlayingCurrentSection()
            End If

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while starting playing previous selected section.", "{C1129E59-A027-4021-A300-66F9EA2CF968}")
        End Try
    End Sub

    '''<summary>Stops playing the current selected section.</summary>
    Private Sub StopPlayingSelectedSection()
        Try
            ' A start of -1 and a length of 0 are the "no section" values;
            ' UpdateSelectedPlayingbackSection checks for start >= 0 and length > 0 before
            ' refreshing.
            ctrlPlayback.SelectedSectionStart = -1
            ctrlPlayback.SelectedSectionLength = 0

            chkRepeatPlaybackSelectedSection.Visible = False
            btnStopPlayingSelectedSection.Visible = False

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while stopping playing selected section.", "{8410AF98-8B62-4417-8403-93DEF486FAC9}")
        End Try
    End Sub

#End Region

#Region "Event"

    '''<summary>Updates the cntPlayer's current position.</summary>
    '''<param name="sender">An object that specifies the origin of the raised event.</param>
    '''<param name="value">A value containing the current position in 100 nano-seconds.</param>
    Private Sub UpdatePlayerCurrentPosition(ByVal sender As Object, ByVal value As Object)
        Try
            ' When called off the UI thread, the same method is queued with BeginInvoke and this
            ' call returns at once; the position update happens later on the UI thread.
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureWithParaDelegate(AddressOf UpdatePlayerCurrentPosition), New Object() {sender, value})
                Exit Sub
            End If

            Dim lng As Long = 0
            Try

                ' Values that are not numeric are ignored, and the player position is left
                ' unchanged.
                If IsNumeric(value) Then
                    lng = CLng(value)
                    If cntPlayer.CurrentPositionIn100NanoSec < ctrlFile.SourceVideoStartSeekingPostion Then
                        lng = ctrlFile.SourceVideoStartSeekingPostion
                    End If
                    cntPlayer.CurrentPositionIn100NanoSec = lng
                End If

            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Error occurred while updating cntPlayer's current position.", "{DA66E181-33E3-401d-ADD1-410EFAA93EB7}")
            End Try

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating cntPlayer's current position.", "{1B598A7C-1165-4442-BEB6-643DCA1CE55A}")
        End Try
    End Sub

    '''<summary>Updates the cntPlayer's current playback state.</summary>
    '''<param name="sender">An object that specifies the origin of the raised event.</param>
    '''<param name="value">A value containing the playback state.</param>
    Private Sub UpdatePlayerPlaybackState(ByVal sender As Object, ByVal value As Object)
        Try
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureWithParaDelegate(AddressOf UpdatePlayerPlaybackState), New Object() {sender, value})
                Exit Sub
            End If

            ' Unknown is the fallback if the cast below throws before assigning.
            Dim enPlayerPlayerState As PlayerControl.CvPlayer.PlayerState = PlayerControl.CvPlayer.PlayerState.Unknown

            Try
                ' An invalid value makes CType throw; the inner handler logs it, and the player
                ' state is not changed.
                enPlayerPlayerState = CType(value, PlayerControl.CvPlayer.PlayerState)
                ' No action is taken when the requested state equals the current one, so repeated
                ' notifications do not restart or re-pause playback.
                If cntPlayer.State <> enPlayerPlayerState Then
                    If enPlayerPlayerState = PlayerControl.CvPlayer.PlayerState.Playing Then
                        cntPlayer.Play()
                    ElseIf enPlayerPlayerState = PlayerControl.CvPlayer.PlayerState.Paused Then
                        ' Pause is sent only from Playing; a paused request while Stopped leaves
                        ' the player stopped.
                        If cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Playing Then
                            cntPlayer.Pause()
                        End If
                    ElseIf enPlayerPlayerState = PlayerControl.CvPlayer.PlayerState.Stopped Then
                        cntPlayer.Stop()
                    End If
                End If

            Catch ex As System.Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Error occurred while updating cntPlayer's playback state.", "{7EDB4AD2-2EB6-405f-BC35-86A823CD45AE}")
            End Try

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating cntPlayer's playback state.", "{86FEF12E-00B3-468b-AA6E-5415463711C6}")
        End Try
    End Sub

    '''<summary>Updates the selected playback section.</summary>
    Private Sub UpdateSelectedPlayingbackSection()
        Dim rwSubtitle As CvSubtitleSet.CvSubtitleItemRow = Nothing

        Try
            If ctrlPlayback Is Nothing Then Exit Sub

            ' The section is refreshed only while one is active, using the row stored in the text
            ' box's Tag, so edits to its times take effect in the repeat range.
            If ctrlPlayback.SelectedSectionStart >= 0 And ctrlPlayback.SelectedSectionLength > 0 Then
                If txtSubtitleText.Tag Is Nothing Then Exit Sub
                If TypeOf txtSubtitleText.Tag Is CvSubtitleSet.CvSubtitleItemRow Then

                    rwSubtitle = CType(txtSubtitleText.Tag, CvSubtitleSet.CvSubtitleItemRow)
                    ctrlPlayback.SelectedSectionStart = rwSubtitle.StartTime
                    ctrlPlayback.SelectedSectionLength = rwSubtitle.EndTime - rwSubtitle.StartTime
                End If
            End If

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating selected playing back section.", "{420150CB-CC34-40be-8AF2-DF7B1444DB81}")
        End Try
    End Sub

#End Region

    '''<summary>Updates the playback user interface.</summary>
    Private Sub UpdatePlaybackUi()
        Try
            ' States other than Paused, Playing and Stopped leave the button text as it is.
            If cntPlayer Is Nothing Then
                Exit Sub
            ElseIf cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Paused Then
                UpdateControlText(btnPlayOrPause, "Play")
            ElseIf cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Playing Then
                UpdateControlText(btnPlayOrPause, "Pause")
            ElseIf cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Stopped Then
                UpdateControlText(btnPlayOrPause, "Play")
            End If

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while ", "")
        End Try
    End Sub

#Region "Binding"

    '''<summary>Binds the player to the subtitle bar.</summary>
    Private Sub BindPlayerToSubtitleBar()
        Try
            If cntPlayer IsNot Nothing Then
                'Register call back
                ctrlSubtitlePreview.RegisteredWaitHandle = ThreadPool.RegisterWaitForSingleObject( _
                    ctrlSubtitlePreview.SignalHandle, New WaitOrTimerCallback(AddressOf WaitForSubtitleBarCallbackOrTimeout), _
                    ctrlSubtitlePreview.State, CvConstants.MAX_CONTROL_UPDATE_FREQUENCY, False)
                ' The player and dataset are assigned after the wait is registered and before
                ' monitoring starts, so the preview has both when it begins.
                ctrlSubtitlePreview.MainPlayer = cntPlayer
                ctrlSubtitlePreview.Data = dsSubtitle
                ctrlSubtitlePreview.StartMonitoring()
            End If

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while binding cntPlayer to subtitle bar.", "{B5B0BF8A-F94A-422c-A4E3-8901695B23AC}")
        End Try

    End Sub

    '''<summary>Unbinds the player to the subtitle bar.</summary>
    Private Sub UnbindPlayerFromSubtitleBar()
        Try
            If ctrlSubtitlePreview IsNot Nothing Then
                ' Monitoring stops before Data and MainPlayer are cleared, so the preview does not
                ' read from them after they become Nothing.
                ctrlSubtitlePreview.StopMonitoring()

                ctrlSubtitlePreview.Data = Nothing
                ctrlSubtitlePreview.MainPlayer = Nothing
            End If

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while unbinding cntPlayer from subtitle bar.", "{5DB3E518-8BAD-4289-8F88-B92D2CA105EE}")
        End Try
    End Sub

    '''<summary>Binds the player to the trackbar.</summary>
    Private Sub BindPlayerToTrackBar()
        Try
            If cntPlayer IsNot Nothing Then
                ' Duration is converted from 100-nanosecond units to milliseconds: 900,000,000 (90
                ' s) divided by 10,000,000 and multiplied by 1000 gives a Maximum of 90,000.
                trkProgress.Maximum = (cntPlayer.DurationIn100NanoSec / 10000000) * 1000
                ' With a Maximum of 90,000, SmallChange becomes 900 (1%) and LargeChange becomes
                ' 9,000 (10%); the Double results are converted to Integer on assignment.
                trkProgress.SmallChange = trkProgress.Maximum / 100
                trkProgress.LargeChange = trkProgress.Maximum / 10

                ' The registered handle is kept in cntTrkRegHandle so that the repeating trackbar
                ' callback can be unregistered later.
                cntTrkRegHandle = ThreadPool.RegisterWaitForSingleObject( _
                    cntTrkSigHandle, New WaitOrTimerCallback(AddressOf WaitForTrackBarCallbackOrTimeout), _
                    cntTrkState, CvConstants.TRACKBAR_UPDATE_FREQUENCY, False)
            End If

        Catch ex As System.Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while binding cntPlayer to trackbar.", "{68DBE23F-BD07-4bca-84ED-78E7EEBB060B}")
        End Try
    End Sub

#End Region

#End Region

End Class
