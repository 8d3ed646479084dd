' Handles the editor window's lifetime, its repainting and keyboard shortcuts, and the File menu
' commands that switch videos or subtitle files. Each File command and the close handler share one
' pattern: if the subtitles have changed, the user is asked to save. Answering Yes calls
' SaveCurrentSubtitleData, which can set the cancel flag. Answering Cancel stops the command.
' Switching videos always runs DisposePlayer, then sets the ctrlFile paths, then InitializePlayer,
' then AddCurrentEditEntryToRecentOpenedEditEntryList. Keyboard actions are serialized through
' mutMainProcess. In most handlers a ThreadAbortException is rethrown and any other exception is
' logged and swallowed.
Imports ElvaRia.Components.CommonFolder.SystemSettings
Imports ElvaRia.Components.CommonFolder.SystemStatus
Imports DorvoVel.PlayerControl
Imports ElvaRia.Components.CommonFolder.CapturingAndConversion
Imports ElvaRia.Components.CommonFolder
Imports FenviNor
Imports ElvaRia.Components.FootpedalLibrary.FootpedalController
Imports System.Threading
Imports System.Data
Imports Microsoft.Win32
Imports System.IO
Imports ElvaRia.CvControls




Partial Friend Class ElvaRiaSubtitleEditForm
    Inherits Form


    ''' <summary>
    ''' Backing store for ProcessProgress. It starts at 0 and is written only by the property
    ''' setter.
    ''' </summary>
    Private intProcProgress As Integer = 0




    ''' <summary>
    ''' Every assignment raises ProcessProgressChanged, even when the new value equals the old one.
    ''' Listeners get an empty CvEventArgs and must read ProcessProgress themselves.
    ''' </summary>
    Friend Property ProcessProgress As Integer
        Get
            Return intProcProgress
        End Get
        Set(value As Integer)
            intProcProgress = value
            RaiseEvent ProcessProgressChanged(Me, New CvEventArgs())
        End Set
    End Property

    ''' <summary>
    ''' The designer controls are built first. Then the log is cleaned and restarted, and then
    ''' InitializeParameters runs. ctrlFile.SourceVideoStartSeekingPostion is read only after
    ''' InitializeParameters, so the File menu layout depends on what it sets up.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        CvLog.CleanUpLog()
        CvLog.StartLogging()
        InitializeParameters()
        ' With a positive start seek position, the File menu is emptied and holds only a new "Save
        ' and Exit..." item. The open, recent, new and clear File items below can then no longer
        ' be reached from the menu.
        If ctrlFile.SourceVideoStartSeekingPostion > 0L Then
            miFileSaveAndExitOption = New ToolStripMenuItem()
            miFileSaveAndExitOption.Name = "miFileSaveAndExit"
            miFileSaveAndExitOption.Size = New System.Drawing.Size(206, 22)
            miFileSaveAndExitOption.Text = "Save and Exit..."
            miFile.DropDownItems.Clear()
            miFile.DropDownItems.AddRange(New ToolStripItem() {miFileSaveAndExitOption})
        End If
    End Sub

    ''' <summary>
    ''' cntPlayer is Nothing until InitializePlayer succeeds and after DisposePlayer. Every repaint
    ''' handler in this file therefore checks it before calling RepaintRenderer.
    ''' </summary>
    Private Sub ElvaRiaSubtitleEditForm_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        Try
            If cntPlayer IsNot Nothing Then
                cntPlayer.RepaintRenderer()
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling form activated event.", "{297763D8-8547-4cc9-8FE0-A6D2CCF0A9CE}")
        End Try
    End Sub

    ''' <summary>
    ''' Startup order matters. The environment is checked, the editing box is hidden and the player
    ''' is created. Only if a player exists are auto-saved data restored, the auto-save process
    ''' started and user settings loaded.
    ''' </summary>
    Private Sub ElvaRiaSubtitleEditForm_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            UpdateMainUiElements(False)
            VerifyEnvironment()
            State = "Initialising user interface..."
            HindEditingTextBox()
            InitializePlayer()
            ' If InitializePlayer leaves no player, the form closes at once and nothing after this
            ' runs. The closing handlers still run, and each of them allows for a Nothing player.
            If cntPlayer Is Nothing Then
                Close()
                Exit Sub
            End If
            ' Auto-saved data are restored before ctrlFile starts its auto-save process, so the
            ' restore comes first in the sequence.
            RestoreAutoSavedData()
            ctrlFile.StartAutoSaveProcess()
            LoadUserSettings()
            intProcCount = intNumProcOnLoad - 1
            State = "Done"
            lblPlayerPanelTitle.Text = pnlVideoDetails.VideoName
            btnPlayOrPause.Select()
            pnlInfo.InformationText = "Click the Play button to start creating subtitles for this video"
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while loading the subtitle editor main form.", "{CB4EA607-C9AC-40e4-B588-A58DF5CF4EC3}")
        End Try
    End Sub

    Private Sub ElvaRiaSubtitleEditForm_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        Try
            If cntPlayer IsNot Nothing Then
                cntPlayer.RepaintRenderer()
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while main form location changed event.", "{638592E1-701A-409f-AD03-8E7A6C8D2905}")
        End Try
    End Sub

    ''' <summary>
    ''' Playback is stopped first, and then the save prompt decides whether the window may close.
    ''' User settings are saved only when closing goes ahead. If an exception is logged here,
    ''' e.Cancel is left untouched and the window still closes.
    ''' </summary>
    Private Sub ElvaRiaSubtitleEditForm_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim blCancel As Boolean = False
        Dim dlgResult As DialogResult = DialogResult.None
        Dim dlgSave As SaveFileDialog = Nothing
        Try
            If cntPlayer IsNot Nothing AndAlso cntPlayer.State = CvPlayer.PlayerState.Playing Then
                cntPlayer.Stop()
            End If
            If ctrlFile.SubtitleDataChanged() Then
                ' Button3 is Cancel, so pressing Enter on this prompt neither saves nor discards.
                dlgResult = MessageBox.Show("The subtitles for this video have been changed. Do you want to save these changes?", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
                If dlgResult = DialogResult.Yes Then
                    SaveCurrentSubtitleData(blCancel)
                ElseIf dlgResult <> DialogResult.No Then
                    blCancel = True
                End If
            End If
            If Not blCancel Then
                SaveUserSettings()
            End If
            e.Cancel = blCancel
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling form closing event.", "{C4D52671-1CC9-4ccc-A52A-CE653B914125}")
        Finally
            If dlgSave IsNot Nothing Then
                dlgSave.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Teardown order: the last end time is read while the grid and dataset still exist. Then the
    ''' player is disposed, the grid and track wait registrations are unregistered and their handles
    ''' closed, and the controllers are disposed. Last, the mutex is closed and logging stops.
    ''' Unlike the other handlers, every exception is logged here, with no rethrow.
    ''' </summary>
    Private Sub ElvaRiaSubtitleEditForm_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Dim lngEndPoint As Long = 0L
        Dim rowLastItem As CvSubtitleSet.CvSubtitleItemRow
        Try
            If dgvSubtitleItem.RowCount > 0 Then
                ' The grid's last row index is used to look up a row in dsSubtitle.CvSubtitleItem.
                ' This relies on the grid rows matching the table rows one to one and in the same
                ' order.
                rowLastItem = CType(dsSubtitle.CvSubtitleItem.Rows(dgvSubtitleItem.RowCount - 1), CvSubtitleSet.CvSubtitleItemRow)
                lngEndPoint = rowLastItem.EndTime
            End If
            DisposePlayer()
            If cntDgvRegHandle IsNot Nothing Then
                cntDgvRegHandle.Unregister(Nothing)
            End If
            If cntDgvSigHandle IsNot Nothing Then
                cntDgvSigHandle.Close()
            End If
            If cntTrkRegHandle IsNot Nothing Then
                cntTrkRegHandle.Unregister(Nothing)
            End If
            If cntTrkSigHandle IsNot Nothing Then
                cntTrkSigHandle.Close()
            End If
            If ctrlPlayback IsNot Nothing Then
                ctrlPlayback.Dispose()
            End If
            If ctrlSubtitlePreview IsNot Nothing Then
                ctrlSubtitlePreview.Dispose()
            End If
            If ctrlFile IsNot Nothing Then
                ctrlFile.Dispose()
            End If
            If mutMainProcess IsNot Nothing Then
                mutMainProcess.Close()
            End If
            ' EndTime is logged both raw and as a TimeSpan built from ticks of 100 ns. For
            ' example, 36000000000 is logged as "endPoint: 36000000000, [01:00:00]". With an empty
            ' grid it logs 0 and 00:00:00.
            CvLog.RecordMessage(Nothing, String.Format("endPoint: {0}, [{1}]", lngEndPoint.ToString(), New TimeSpan(lngEndPoint).ToString()), "{9B9A8A31-9B1D-47BD-AFDC-9AB38FB6C79F}")
            CvLog.StopLogging()
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while main form closed.", "{9E6AD254-CC41-4ebe-94EA-CFDE0C96DBA9}")
        End Try
    End Sub

    Private Sub ElvaRiaSubtitleEditForm_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        Try
            If cntPlayer IsNot Nothing Then
                cntPlayer.RepaintRenderer()
            End If
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while painting the main form.", "{B17D76F3-7A53-45f6-9639-65E2D20A072A}")
        End Try
    End Sub

    ''' <summary>
    ''' Keys are ignored while blSuspendUiUpdate is set. Otherwise the handler waits on
    ''' mutMainProcess with no timeout, so the UI thread blocks until any other holder releases it.
    ''' The Finally always releases the mutex and repaints.
    ''' </summary>
    Private Sub DorvoVel_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            If blSuspendUiUpdate Then
                Exit Sub
            End If
            If mutMainProcess.WaitOne() Then
                Try
                    ' VB And and Or are not short-circuit here, and And binds tighter than Or.
                    ' Ctrl+Shift+P is tested first, so the next branch only sees the Pause key
                    ' alone or Ctrl+P without Shift.
                    If e.Control And e.Shift And e.KeyCode = Keys.P Then
                        ' With no selected section (start below 0 or length 0), the mode becomes
                        ' Edit and the current section starts playing. Otherwise, selected-section
                        ' playback is stopped, and the player is also stopped if it is no longer
                        ' playing.
                        If ctrlPlayback.SelectedSectionStart < 0L Or ctrlPlayback.SelectedSectionLength = 0L Then
                            CurrentEditMode = EditMode.Edit
                            StartPlayingCurrentSection()
                        Else
                            StopPlayingSelectedSection()
                            If cntPlayer.State <> CvPlayer.PlayerState.Playing Then
                                cntPlayer.Stop()
                            End If
                        End If
                    ElseIf e.KeyCode = Keys.Pause Or e.Control And e.KeyCode = Keys.P Then
                        If cntPlayer IsNot Nothing Then
                            ' Play and pause toggle. Paused and Stopped both resume playing, and
                            ' any other state pauses.
                            If cntPlayer.State = CvPlayer.PlayerState.Paused Or cntPlayer.State = CvPlayer.PlayerState.Stopped Then
                                cntPlayer.Play()
                            Else
                                cntPlayer.Pause()
                            End If
                        End If
                    ElseIf e.Control And Not e.Shift And Not e.Alt And (e.KeyCode = Keys.Right Or e.KeyCode = Keys.OemPeriod Or e.KeyCode = Keys.C) Then
                        If cntPlayer IsNot Nothing Then
                            cntPlayer.CurrentPositionIn100NanoSec += cntPlayer.PlaybackControl.NaviSpeed.Speed
                        End If
                    ElseIf e.Control And e.Shift And Not e.Alt And (e.KeyCode = Keys.Right Or e.KeyCode = Keys.OemPeriod Or e.KeyCode = Keys.C) Then
                        If cntPlayer IsNot Nothing Then
                            cntPlayer.CurrentPositionIn100NanoSec += cntPlayer.PlaybackControl.NaviSpeed.Speed * cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale
                        End If
                    ElseIf e.Control And Not e.Shift And Not e.Alt And (e.KeyCode = Keys.Left Or e.KeyCode = Keys.Oemcomma Or e.KeyCode = Keys.X) Then
                        If cntPlayer IsNot Nothing Then
                            cntPlayer.CurrentPositionIn100NanoSec -= cntPlayer.PlaybackControl.NaviSpeed.Speed
                        End If
                    ElseIf e.Control And e.Shift And Not e.Alt And (e.KeyCode = Keys.Left Or e.KeyCode = Keys.Oemcomma Or e.KeyCode = Keys.X) Then
                        If cntPlayer IsNot Nothing Then
                            cntPlayer.CurrentPositionIn100NanoSec -= cntPlayer.PlaybackControl.NaviSpeed.Speed * cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale
                        End If
                    ElseIf Not e.Control And Not e.Shift And Not e.Alt And e.KeyCode = Keys.Delete Then
                        OnRemoveSelectedSubtitleItems()
                    ElseIf Not e.Control And Not e.Shift And Not e.Alt And e.KeyCode = Keys.Escape AndAlso dgvSubtitleItem.Focused Then
                        OnDeselectSubtitleItems()
                    End If
                Catch ex As ThreadAbortException
                    Throw ex
                Catch ex As Exception
                    CvLog.RecordMessage(ex, "Error occurred while handling the key down event.", "{05BE84AF-8B69-4c23-BB61-79B38E980785}")
                Finally
                    mutMainProcess.ReleaseMutex()
                    If cntPlayer IsNot Nothing Then
                        cntPlayer.RepaintRenderer()
                    End If
                End Try
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling the key down event.", "{25553114-9F38-42f6-8C3C-05923A3AAC5C}")
        End Try
    End Sub

    ''' <summary>
    ''' Opening the menu strip fully stops playback rather than pausing it.
    ''' </summary>
    Private Sub msEditor_MenuActivate(sender As Object, e As EventArgs) Handles msEditor.MenuActivate
        If cntPlayer IsNot Nothing AndAlso cntPlayer.State = CvPlayer.PlayerState.Playing Then
            cntPlayer.Stop()
        End If
    End Sub

    Private Sub msEditor_Invalidated(sender As Object, e As InvalidateEventArgs) Handles msEditor.Invalidated
        Try
            If cntPlayer IsNot Nothing Then
                cntPlayer.RepaintRenderer()
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while menu invalidated.", "{BA9708A1-5700-4e84-AEE8-B52024EB538C}")
        End Try
    End Sub

    ''' <summary>
    ''' The save prompt appears only when a video is already loaded and its subtitles changed. The
    ''' player is rebuilt only on OK. UpdateVideoDetails runs even when the open dialog is
    ''' cancelled.
    ''' </summary>
    Private Sub miFileOpenMovieFile_Click(sender As Object, e As EventArgs) Handles miFileOpenMovieFile.Click
        Dim blCancel As Boolean = False
        Dim dlgResult As DialogResult = DialogResult.None
        Dim dlgOpen As OpenFileDialog = Nothing
        Try
            If ctrlFile.SourceVideoPath.Length <> 0 AndAlso ctrlFile.SubtitleDataChanged() Then
                dlgResult = MessageBox.Show("Current subtitle content is changed. Do you want to save the changes?", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
                If dlgResult = DialogResult.Yes Then
                    SaveCurrentSubtitleData(blCancel)
                ElseIf dlgResult <> DialogResult.No Then
                    blCancel = True
                End If
            End If
            If blCancel Then
                Exit Sub
            End If
            dlgOpen = New OpenFileDialog()
            dlgOpen.Filter = FILE_DIALOG_FILTER_VIDEO_FILE
            dlgOpen.Title = "Open Video File"
            dlgResult = dlgOpen.ShowDialog(Me)
            If dlgResult = DialogResult.OK Then
                DisposePlayer()
                ctrlFile.SourceVideoPath = dlgOpen.FileName
                InitializePlayer()
                AddCurrentEditEntryToRecentOpenedEditEntryList()
            End If
            UpdateVideoDetails()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while opening a vidoe file.", "{D6E26F1E-01B2-4abf-8FD8-7CAEE73D4CAF}")
        Finally
            If dlgOpen IsNot Nothing Then
                dlgOpen.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Opens a recent edit entry stored in the clicked menu item's Tag. The save prompt runs before
    ''' the sender is checked, so an invalid sender can still trigger a save.
    ''' </summary>
    Private Sub OnRecentOpenedVideoMenuItemClick(sender As Object, e As EventArgs)
        Dim blCancel As Boolean = False
        Dim dlgResult As DialogResult = DialogResult.None
        Dim miItem As ToolStripMenuItem = Nothing
        Dim editEntry As CvMovieSubtitleEditEntry = Nothing
        Try
            If ctrlFile.SourceVideoPath.Length <> 0 AndAlso ctrlFile.SubtitleDataChanged() Then
                dlgResult = MessageBox.Show("Current subtitle content is changed. Do you want to save the changes?", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
                If dlgResult = DialogResult.Yes Then
                    SaveCurrentSubtitleData(blCancel)
                ElseIf dlgResult <> DialogResult.No Then
                    blCancel = True
                End If
            End If
            If blCancel Then
                Exit Sub
            End If
            If sender Is Nothing Then
                Exit Sub
            End If
            If TypeOf sender Is ToolStripMenuItem Then
                miItem = CType(sender, ToolStripMenuItem)
                ' A missing Tag or a Tag that is not a CvMovieSubtitleEditEntry gets the same
                ' "cannot find" error. An empty video path uses a Hand icon and a missing video
                ' file uses an Exclamation icon, and in all these cases nothing is loaded.
                If miItem.Tag Is Nothing Then
                    MessageBox.Show(My.Application.Info.Title & " cannot find the file.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                ElseIf TypeOf miItem.Tag Is CvMovieSubtitleEditEntry Then
                    editEntry = CType(miItem.Tag, CvMovieSubtitleEditEntry)
                    If editEntry.SourceVideoPath.Length = 0 Then
                        MessageBox.Show(My.Application.Info.Title & " cannot locate the file: " & vbCrLf & vbCrLf & editEntry.SourceVideoPath, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                    ElseIf Not File.Exists(editEntry.SourceVideoPath) Then
                        MessageBox.Show(My.Application.Info.Title & " cannot find the file." & vbCrLf & vbCrLf & editEntry.SourceVideoPath, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    Else
                        ' A missing subtitle file only triggers a warning. The video still opens,
                        ' and the missing subtitle path is still assigned to ctrlFile.
                        If editEntry.SourceSubtitleFilePath.Length <> 0 AndAlso Not File.Exists(editEntry.SourceSubtitleFilePath) Then
                            MessageBox.Show(My.Application.Info.Title & " cannot find the subtitle data file." & vbCrLf & vbCrLf & editEntry.SourceSubtitleFilePath, My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        End If
                        DisposePlayer()
                        ' Both paths are set before InitializePlayer, after the old player is
                        ' disposed. This keeps the order used when opening from the file dialog.
                        ctrlFile.SourceVideoPath = editEntry.SourceVideoPath
                        ctrlFile.SourceSubtitleFilePath = editEntry.SourceSubtitleFilePath
                        InitializePlayer()
                        AddCurrentEditEntryToRecentOpenedEditEntryList()
                    End If
                Else
                    MessageBox.Show(My.Application.Info.Title & " cannot find the file.", My.Application.Info.Title, MessageBoxButtons.OK, MessageBoxIcon.Hand)
                End If
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while openning recently opened video.", "{AEB23B66-F4CB-4b0c-8481-9E90B84F97B3}")
        End Try
    End Sub

    ''' <summary>
    ''' Clearing the recent list needs no save prompt, since it does not touch the current
    ''' subtitles.
    ''' </summary>
    Private Sub miFileClearRecentOpenedMovies_Click(sender As Object, e As EventArgs) Handles miFileClearRecentOpenedMovies.Click
        Try
            ClearRecentOpenedMovieSubtitleEditEntries()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while clearing recent opened movie items.", "{D53B2DC9-96EE-4e0e-8B3D-BD972265C7F1}")
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the open commands, the prompt here does not check that a video path is loaded. After
    ''' confirming, the subtitle data in ctrlFile and the editor are cleared, Add mode is set, and
    ''' the current edit entry and details are refreshed.
    ''' </summary>
    Private Sub miFileNewSubtitleFile_Click(sender As Object, e As EventArgs) Handles miFileNewSubtitleFile.Click
        Dim blCancel As Boolean = False
        Dim dlgResult As DialogResult = DialogResult.None
        Dim dlgSave As SaveFileDialog = Nothing
        Try
            If ctrlFile.SubtitleDataChanged() Then
                dlgResult = MessageBox.Show("The subtitles for this video have been changed. Do you want to save these changes?", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
                If dlgResult = DialogResult.Yes Then
                    SaveCurrentSubtitleData(blCancel)
                ElseIf dlgResult <> DialogResult.No Then
                    blCancel = True
                End If
            End If
            If blCancel Then
                Exit Sub
            End If
            ctrlFile.ClearSubtitleData()
            ClearEditorContent()
            CurrentEditMode = EditMode.Add
            UpdateCurrentMovieSubtitleEditEntry()
            UpdateVideoDetails()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling menu New File event.", "{25792925-A807-421d-A238-189F7B68A7CF}")
        Finally
            If dlgSave IsNot Nothing Then
                dlgSave.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' The subtitle file replaces the current data only when the dialog returns OK. The video and
    ''' player are left as they are.
    ''' </summary>
    Private Sub miFileOpenSubtitleFile_Click(sender As Object, e As EventArgs) Handles miFileOpenSubtitleFile.Click
        Dim blCancel As Boolean = False
        Dim dlgResult As DialogResult
        Dim intItemCount As Integer = 0
        dlgResult = DialogResult.None
        Dim dlgOpen As OpenFileDialog = Nothing
        Try
            If ctrlFile.SubtitleDataChanged() Then
                dlgResult = MessageBox.Show("Current subtitle data is changed. Do you want to save the changes?", My.Application.Info.Title, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question, MessageBoxDefaultButton.Button3)
                If dlgResult = DialogResult.Yes Then
                    SaveCurrentSubtitleData(blCancel)
                ElseIf dlgResult <> DialogResult.No Then
                    blCancel = True
                End If
            End If
            If blCancel Then
                Exit Sub
            End If
            dlgOpen = New OpenFileDialog()
            dlgOpen.Filter = FILE_DIALOG_FILTER_SUBTITLE_FILE
            dlgOpen.Title = "Open subtitle data file"
            dlgResult = dlgOpen.ShowDialog(Me)
            If dlgResult = DialogResult.OK Then
                intItemCount = dsSubtitle.CvSubtitleItem.Rows.Count
                ctrlFile.SourceSubtitleFilePath = dlgOpen.FileName
                ' blSuspendDataGridUpdate stays raised while the file loads, conflicts are
                ' recomputed and the mode switches to Add. It is lowered before the current edit
                ' entry and video details are refreshed.
                blSuspendDataGridUpdate = True
                ctrlFile.LoadCurrentSubtitleData()
                UpdateConflictStatus()
                CurrentEditMode = EditMode.Add
                blSuspendDataGridUpdate = False
                UpdateCurrentMovieSubtitleEditEntry()
                UpdateVideoDetails()
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while openning a subtitle file.", "{7E770251-0CD4-4468-B1FA-85C95687288A}")
        Finally
            If dlgOpen IsNot Nothing Then
                dlgOpen.Dispose()
            End If
        End Try
    End Sub
End Class
