' Runs the show-editing form's startup and shutdown, and turns mouse, focus and keyboard input on
' three bar buttons into player moves and edit-point changes. The left and right orange-bar
' buttons adjust a start and end point. The green show-bar button moves through the show and
' places splice points. The shared field editButton records which of the three buttons was last
' focused, and each GotFocus handler reads its old value to decide how to hand the player over
' before overwriting it. Mouse-down and mouse-up on the orange buttons work as a pair: cntAction,
' ButtonClicked and the last X position are set on down and read or cleared on up. Every input
' handler exits early while IsFootPedalPressed returns True.
Option Explicit On
Option Strict On
Imports ElvaRia.CFPlayer.WPFPlayer
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.FootpedalLibrary
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Components
Imports System
Imports System.Runtime.InteropServices
Imports ElvaRia.Components.ProfileManager
Imports ElvaRia.VideoStitcher
Imports OBLETRA.Manager.Shared

Partial Public Class ShowFinder
    Inherits System.Windows.Forms.Form

#Region "Event Handlers"

    Private Sub ShowFinder_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Exceptions anywhere in startup are only logged, so a failure partway leaves the form
        ' open with whatever had been set up by then.
        Try
            ' The form is shown before the foot pedal and movie are initialised, so the window
            ' appears while the rest of the setup still runs.
            Show()

            ' The playback-rate combo and the go-to-time controls become visible only when
            ' InitFootPedal returns True; otherwise they keep their designer visibility.
            Dim bCheck As Boolean = InitFootPedal()

            'button playback rate is displayed in the following condition.
            If bCheck = True Then
                cmbAudoPlaybackRate.Visible = True
                lblAudioPlaybackRate.Visible = True

                pbGoToTime.Visible = True
                txtBoxTimePoint.Visible = True
            End If

            Me.BringToFront()
            Me.Select()

            ' If the movie cannot be loaded, the form closes at once, and none of the labels,
            ' chapters, bitmaps or EPG data below are set up.
            If (LoadMovie(mEqTag.FileName, 0, Nothing) = False) Then
                Me.Close()
                Return
            End If

            lblOrangeBarStartTime.Text = ToDaylightTime(orgStartTime).ToString("hh:mm:ss tt")
            showBarStartTimeLabel.Text = lblOrangeBarStartTime.Text

            showBarCurrentTimeLabel.Text = ""

            ' The end time is the start time plus the video length, where VideoDuration is counted
            ' in 100-nanosecond ticks as AddTicks expects. For example, a start of 10:00:00 and a
            ' duration of 18,000,000,000 ticks (30 minutes) gives an end label of 10:30:00 before
            ' the daylight conversion.
            Dim tempEndTime As DateTime = orgStartTime.ToUniversalTime
            tempEndTime = tempEndTime.AddTicks(VideoDuration)
            Dim endTime As DateTime = tempEndTime.ToLocalTime
            lblOrangeBarEndTimeLabel.Text = ToDaylightTime(endTime).ToString("hh:mm:ss tt")
            showBarEndTimeLabel.Text = lblOrangeBarEndTimeLabel.Text

            txtProductionYear.Text = DateTime.Today.Year.ToString

            ' A Nothing orgTcqTag marks a new show rather than a saved one, so it gets the EPG
            ' default rating here, a first chapter below and focus on the left orange button.
            If (orgTcqTag Is Nothing) Then
                cmbRating.SelectedIndex = GetEPGDefaultRatingIndex()
            End If

            Me.txtSource.Text = strSubChannel

            ' channelName and groupName are passed to ExtractSource. An empty groupName gives a
            ' caption of the sub-channel plus the start date, for example "X - 05/03/2021" in
            ' dd/MM/yyyy form. Otherwise the caption keeps the full sub-channel string and
            ' strSubChannel is narrowed to channelName.
            Dim channelName As String = ""
            Dim groupName As String = ""
            ExtractSource(strSubChannel, channelName, groupName)
            'update source,date caption
            If groupName = String.Empty Then
                txtSource.Text = strSubChannel & " - " & orgStartTime.ToString("dd/MM/yyyy")
            Else
                txtSource.Text = strSubChannel
                strSubChannel = channelName
            End If

            ' A saved show is restored through LoadASavedShow, and ShowFinder_Shown later moves
            ' focus to the show-bar button for this case.
            If (orgTcqTag IsNot Nothing) Then
                LoadASavedShow(orgTcqTag, False)
            Else
                btnLeftPosition.Focus()
            End If

            clrBreakPoint = Color.FromArgb(255, 255, 255, 255)
            ziPen = New Pen(Color.FromArgb(215, 215, 215))

            If (orgTcqTag Is Nothing) Then
                InsertSelectedChapter(0)
            End If

            ' load the arrow navigate bitmap frames into the navigateFrameList.
            Dim navigateIconBitmap As Bitmap

            navigateIconBitmap = CType(navigateIconImageList.Images(0), Bitmap)
            Dim frames0() As Bitmap = CType(Array.CreateInstance(GetType(Bitmap), 15), Bitmap())
            LoadBitmapFrames(navigateIconBitmap, frames0)
            navigateFrameList.Add(frames0)

            navigateIconBitmap = CType(navigateIconImageList.Images(1), Bitmap)
            Dim frames1() As Bitmap = CType(Array.CreateInstance(GetType(Bitmap), 15), Bitmap())
            LoadBitmapFrames(navigateIconBitmap, frames1)
            navigateFrameList.Add(frames1)

            navigateIconBitmap = CType(navigateIconImageList.Images(2), Bitmap)
            Dim frames2() As Bitmap = CType(Array.CreateInstance(GetType(Bitmap), 15), Bitmap())
            LoadBitmapFrames(navigateIconBitmap, frames2)
            navigateFrameList.Add(frames2)

            navigateIconBitmap = CType(navigateIconImageList.Images(3), Bitmap)
            Dim frames3() As Bitmap = CType(Array.CreateInstance(GetType(Bitmap), 15), Bitmap())
            LoadBitmapFrames(navigateIconBitmap, frames3)
            navigateFrameList.Add(frames3)

            navigateIconBitmap = CType(navigateIconImageList.Images(4), Bitmap)
            Dim frames4() As Bitmap = CType(Array.CreateInstance(GetType(Bitmap), 15), Bitmap())
            LoadBitmapFrames(navigateIconBitmap, frames4)
            navigateFrameList.Add(frames4)

            navigateIconBitmap = CType(navigateIconImageList.Images(5), Bitmap)
            Dim frames5() As Bitmap = CType(Array.CreateInstance(GetType(Bitmap), 15), Bitmap())
            LoadBitmapFrames(navigateIconBitmap, frames5)
            navigateFrameList.Add(frames5)

            navigateIconBitmap = CType(navigateIconImageList.Images(6), Bitmap)
            Dim frames6() As Bitmap = CType(Array.CreateInstance(GetType(Bitmap), 15), Bitmap())
            LoadBitmapFrames(navigateIconBitmap, frames6)
            navigateFrameList.Add(frames6)

            navigateIconBitmap = CType(navigateIconImageList.Images(7), Bitmap)
            Dim frames7() As Bitmap = CType(Array.CreateInstance(GetType(Bitmap), 15), Bitmap())
            LoadBitmapFrames(navigateIconBitmap, frames7)
            navigateFrameList.Add(frames7)

            navigateIconBitmap = CType(navigateIconImageList.Images(8), Bitmap)
            Dim frames8() As Bitmap = CType(Array.CreateInstance(GetType(Bitmap), 15), Bitmap())
            LoadBitmapFrames(navigateIconBitmap, frames8)
            navigateFrameList.Add(frames8)

            navigateIconBitmap = CType(navigateIconImageList.Images(9), Bitmap)
            Dim frames9() As Bitmap = CType(Array.CreateInstance(GetType(Bitmap), 15), Bitmap())
            LoadBitmapFrames(navigateIconBitmap, frames9)
            navigateFrameList.Add(frames9)


            ' A failure to load EPG info is logged with the show's file name but does not stop the
            ' form from opening.
            If Not LoadEpgInfo() Then
                ManagerLog.RecordMessage(Nothing, "Cannot load show's EPG info." & _
                                         vbCrLf & "Show: " & mEqTag.FileName, _
                                         "{164C12E4-F75A-4724-B110-44412B68820F}")
            End If

            ' Startup treats the left orange button as the active one before chapterization and
            ' auto-segment setup run.
            ButtonClicked = ButtonClickStatus.LeftButtonClicked
            If _loadChapters Then
                LoadChapterization()
            End If
            EnableAutoSegment(showAutoSegmentOption)
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    Private Sub ShowFinder_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' The wait cursor covers the wait for navigation to finish, and Finally restores the
            ' default cursor even if that wait throws.
            Cursor.Current = Cursors.WaitCursor

            LnLog("ShowFinder_FormClosing...")
            WaitForPlayWhileNavigateToComplete(True)
            LogLn("ShowFinder_FormClosing done.")

        Catch ex As Exception
            LogException(ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub

    Private Sub ShowFinder_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Foot-pedal handlers are removed and every timer is stopped before any timer is disposed,
        ' and the player is disposed last. This keeps timer or pedal callbacks from reaching a
        ' disposed player during teardown.
        Try
            RemoveFootpedalHandlers()
            StopShortStrokeCountingTimer()
            StopOrangebarTimer()
            StopGreenbarTimer()
            StopFadeinTimer()

            DisposeOrangebarTimer()
            DisposeGreenbarTimer()
            DisposeFadeinTimer()

            cntAction = CurrentAction.None

            DisposeCVPlayer()

            ' ShowFinderClosed is raised only after cleanup, and it is skipped if any step above
            ' throws, because the exception is logged instead.
            RaiseEvent ShowFinderClosed(Me, EventArgs.Empty)
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    Private Sub ShowFinder_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        ' Only saved shows, with a non-Nothing orgTcqTag, start with focus on the green show-bar
        ' button; new shows keep the focus given during Load.
        If Not IsNothing(orgTcqTag) Then
            showBarBtn.Focus()
        End If
    End Sub

    Private Sub ShowFinder_PreviewKeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.PreviewKeyDownEventArgs) Handles Me.PreviewKeyDown
        ' Any key preview on the form detaches the foot-pedal handlers.
        RemoveFootpedalHandlers()
    End Sub

    Private Sub ShowFinder_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Move
        Try
            ' The preview panel is repainted on every form move. Failures here are logged by
            ' message only.
            RepaintPreviewPanel()
        Catch ex As Exception
            Log(ex.Message)
        End Try
    End Sub

    Private Sub ShowFinder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Click
        ' Clicking the form's background gives focus back to whichever bar button editButton
        ' names. If editButton holds any other value, focus is left unchanged.
        Try
            If (editButton = VideoEditButtons.OrangeBarLeftButton) Then
                Me.btnLeftPosition.Focus()

            ElseIf (editButton = VideoEditButtons.OrangeBarRightButton) Then
                Me.btnRightPosition.Focus()

            ElseIf (editButton = VideoEditButtons.GreenBarButton) Then
                Me.showBarBtn.Focus()

            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

#End Region

#Region "ShowBar Buttons"
    Private Sub btnLeftPosition_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLeftPosition.MouseHover
        ' The tooltip is anchored at the ORANGEBARPICTUREBOX_TOP offset, and the right button uses
        ' the same position.
        ShowToolTipOrangebar(CType(sender, Control), ORANGEBARPICTUREBOX_TOP)
    End Sub

    Private Sub btnLeftPosition_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLeftPosition.MouseLeave
        HideBalloonTooltip(CType(sender, Control))
    End Sub

    Private Sub btnLeftPosition_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnLeftPosition.MouseMove
        'Not Implemented
    End Sub

    Private Sub btnLeftPosition_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnLeftPosition.MouseDown
        ' Mouse-down is ignored while the pedal is pressed. Otherwise the splice-point check runs
        ' before the drag starts.
        If Not IsFootPedalPressed() Then
            OnMouseDownLeftOrangeButton(True)
        End If
    End Sub

    ''' <summary>
    ''' Hands the player over to the left edit point, depending on which button was active before.
    ''' </summary>
    Private Sub btnLeftPosition_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLeftPosition.GotFocus
        Try
            If IsFootPedalPressed() Then
                Exit Sub
            End If

            ' The player can be Nothing here, for example if focus arrives before or after the
            ' player exists, so the handler exits without touching editButton.
            If player Is Nothing Then
                Exit Sub
            End If

            ' Coming from the left button itself, the player is moved to the start position only
            ' when it is not in state 0.
            If (editButton = VideoEditButtons.OrangeBarLeftButton) Then
                If player.State <> 0 Then
                    UpdateCVPlayerCurrentPosition(orangeBarStartPos, VideoEditButtons.OrangeBarLeftButton, False)
                End If
            ElseIf (editButton = VideoEditButtons.OrangeBarRightButton) Then
                If player.State = 0 Then
                    player.Pause()
                    SetEndPoint(True)
                End If
                UpdateCVPlayerCurrentPosition(orangeBarStartPos, VideoEditButtons.OrangeBarLeftButton, False)
            ElseIf (editButton = VideoEditButtons.GreenBarButton) Then
                If player.State = 0 Then
                    player.Pause()
                End If
                greenbarLastPlayerPosition = player.CurrentPositionIn100NanoSec

                UpdateCVPlayerCurrentPosition(orangeBarStartPos, VideoEditButtons.OrangeBarLeftButton, False)
                StopGreenbarTimer()
            End If
            ' editButton is updated last because each branch above reads its previous value.
            editButton = VideoEditButtons.OrangeBarLeftButton
        Catch ex As Exception
            Log(ex.ToString)
        End Try

    End Sub


    Private Sub btnLeftPosition_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnLeftPosition.MouseUp

        Try
            If IsFootPedalPressed() Then
                Exit Sub
            End If

            ' Ends the drag begun in OnMouseDownLeftOrangeButton by clearing the action and button
            ' state.
            cntAction = CurrentAction.None
            ButtonClicked = ButtonClickStatus.NoneButtonClicked
            ' The start point is recomputed only if the button's Left differs from the value
            ' recorded on mouse-down. A click without a drag leaves the start point unchanged.
            If (_btnLeftPositionLastXPosition <> btnLeftPosition.Left) Then
                SetStartPointByCurrentPosition()
                ResetShowBarButtonLeftPosition()
            End If

        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    Private Sub btnLeftPosition_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnLeftPosition.KeyDown
        Try
            If IsFootPedalPressed() Then
                Exit Sub
            End If

            ' All nine navigation keys, A to L, first pass CheckSplicePointsBeforeLeftMoving. If
            ' it fails, the key is dropped before any move.
            If (e.KeyCode = Windows.Forms.Keys.A Or e.KeyCode = Windows.Forms.Keys.S Or _
                e.KeyCode = Windows.Forms.Keys.D Or e.KeyCode = Windows.Forms.Keys.F Or _
                e.KeyCode = Windows.Forms.Keys.G Or e.KeyCode = Windows.Forms.Keys.H Or _
                e.KeyCode = Windows.Forms.Keys.J Or e.KeyCode = Windows.Forms.Keys.K Or _
                e.KeyCode = Windows.Forms.Keys.L) Then
                If Not CheckSplicePointsBeforeLeftMoving() Then
                    Exit Sub
                End If
            End If

            ' Offsets are in 100-nanosecond units: 600,000,000 is 60 s, 100,000,000 is 10 s,
            ' 10,000,000 is 1 s and 5,000,000 is 0.5 s. A to F step backward and H to L step the
            ' same sizes forward. Each key also selects its matching animation strip.
            Select Case e.KeyCode
                Case Windows.Forms.Keys.A
                    currentFrames = CType(navigateFrameList(0), Bitmap())
                    NavigateOnOrangebarLeft(-600000000L, True)

                Case Windows.Forms.Keys.S
                    currentFrames = CType(navigateFrameList(1), Bitmap())
                    NavigateOnOrangebarLeft(-100000000L, True)

                Case Windows.Forms.Keys.D
                    currentFrames = CType(navigateFrameList(2), Bitmap())
                    NavigateOnOrangebarLeft(-10000000L, True)

                Case Windows.Forms.Keys.F
                    'Backward Frame By Frame
                    If player.State = 0 Then
                        player.Pause()
                        blNeedResume = True
                    End If
                    currentFrames = CType(navigateFrameList(3), Bitmap())
                    NavigateOnOrangebarLeft(-5000000L, True)

                ' G does nothing in state 1 or when the position equals VideoDuration. After the
                ' toggle, state 2 gets a forward-then-back half-second nudge with no net move. For
                ' example, 100.0 s goes to 100.5 s and back to 100.0 s. Near the end, the order is
                ' reversed so the first step moves away from the end.
                Case Windows.Forms.Keys.G
                    If player.State = 1 Then
                        Exit Select
                    End If
                    If player.CurrentPositionIn100NanoSec = Me.VideoDuration Then
                        Exit Select
                    End If
                    PlayerToggleStateChange(True)
                    If player.State = 2 Then
                        If Not IsPlayerCurrentPositionNearEnd() Then
                            NavigateOnOrangebarLeft(5000000L, True)
                            NavigateOnOrangebarLeft(-5000000L, True)
                        Else
                            NavigateOnOrangebarLeft(-5000000L, True)
                            NavigateOnOrangebarLeft(5000000L, True)
                        End If
                    End If

                Case Windows.Forms.Keys.H
                    'Forward Frame By Frame
                    currentFrames = CType(navigateFrameList(4), Bitmap())
                    NavigateOnOrangebarLeft(5000000L, True)

                Case Windows.Forms.Keys.J
                    currentFrames = CType(navigateFrameList(5), Bitmap())
                    NavigateOnOrangebarLeft(10000000L, True)
                Case Windows.Forms.Keys.K
                    currentFrames = CType(navigateFrameList(6), Bitmap())
                    NavigateOnOrangebarLeft(100000000L, True)

                Case Windows.Forms.Keys.L
                    currentFrames = CType(navigateFrameList(7), Bitmap())
                    NavigateOnOrangebarLeft(600000000L, True)

                Case Windows.Forms.Keys.B  'Reducing Volume
                Case Windows.Forms.Keys.C 'Increasing volume
                Case Windows.Forms.Keys.E 'Start Point

                Case Windows.Forms.Keys.I 'End Point

            End Select
        Catch ex As Exception
            ' After any failure during navigation, the error is logged and AutoCorrectSplitPoints
            ' is run on the split points.
            Log(ex.ToString)
            AutoCorrectSplitPoints()
        End Try
    End Sub

    Private Sub btnLeftPosition_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnLeftPosition.KeyUp

        ' Resumes play after an F step only if that step set blNeedResume and the player is in
        ' state 2. The flag is cleared so the next key-up does not resume again.
        If (IsFootPedalPressed() = False AndAlso blNeedResume = True And player.State = 2) Then
            player.Play()
            blNeedResume = False
        End If

    End Sub

    ''' <summary>
    ''' Starts an orange-bar drag for the left button. The checkSplicePoint argument lets a caller
    ''' skip the splice check.
    ''' </summary>
    Private Sub OnMouseDownLeftOrangeButton(ByVal checkSplicePoint As Boolean)
        Try
            If checkSplicePoint Then
                If Not CheckSplicePointsBeforeLeftMoving() Then
                    Exit Sub
                End If
            End If

            ' The current Left is recorded so that mouse-up can tell a drag from a plain click.
            _btnLeftPositionLastXPosition = btnLeftPosition.Left
            cntAction = CurrentAction.NavigateOrangeBar
            ' A player in state 0 is toggled when the drag begins.
            If (player.State = 0) Then
                PlayerToggleStateChange(True)
            End If

            ButtonClicked = ButtonClickStatus.LeftButtonClicked
            ' The orange-bar timer runs from here until FormClosed stops it.
            StartOrangebarTimer()
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub


    Private Sub btnRightPosition_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnRightPosition.KeyDown

        Try
            If IsFootPedalPressed() Then
                Exit Sub
            End If

            ' Same key handling as the left button, except each move goes through
            ' NavigateOnOrangebarRight and must first pass CheckSplicePointsBeforeRightMoving.
            If (e.KeyCode = Windows.Forms.Keys.A Or e.KeyCode = Windows.Forms.Keys.S Or _
                 e.KeyCode = Windows.Forms.Keys.D Or e.KeyCode = Windows.Forms.Keys.F Or _
                 e.KeyCode = Windows.Forms.Keys.G Or e.KeyCode = Windows.Forms.Keys.H Or _
                 e.KeyCode = Windows.Forms.Keys.J Or e.KeyCode = Windows.Forms.Keys.K Or _
                 e.KeyCode = Windows.Forms.Keys.L) Then
                If Not CheckSplicePointsBeforeRightMoving() Then
                    Exit Sub
                End If
            End If

            Select Case e.KeyCode
                Case Windows.Forms.Keys.A
                    currentFrames = CType(navigateFrameList(0), Bitmap())
                    NavigateOnOrangebarRight(-600000000L, True)

                Case Windows.Forms.Keys.S
                    currentFrames = CType(navigateFrameList(1), Bitmap())
                    NavigateOnOrangebarRight(-100000000L, True)

                Case Windows.Forms.Keys.D
                    currentFrames = CType(navigateFrameList(2), Bitmap())
                    NavigateOnOrangebarRight(-10000000L, True)

                Case Windows.Forms.Keys.F
                    'Backward Frame By Frame
                    currentFrames = CType(navigateFrameList(3), Bitmap())

                    ' In this handler the F animation strip is selected before the pause, which is
                    ' the reverse of the left button's order; the step itself is the same.
                    If player.State = 0 Then
                        player.Pause()
                        blNeedResume = True
                    End If

                    NavigateOnOrangebarRight(-5000000L, True)

                ' Identical G logic to the left button, with a zero-net half-second nudge whose
                ' direction depends on IsPlayerCurrentPositionNearEnd.
                Case Windows.Forms.Keys.G
                    If player.State = 1 Then
                        Exit Select
                    End If
                    If player.CurrentPositionIn100NanoSec = Me.VideoDuration Then
                        Exit Select
                    End If

                    PlayerToggleStateChange(True)
                    If player.State = 2 Then
                        If Not IsPlayerCurrentPositionNearEnd() Then
                            NavigateOnOrangebarRight(5000000L, True)
                            NavigateOnOrangebarRight(-5000000L, True)
                        Else
                            NavigateOnOrangebarRight(-5000000L, True)
                            NavigateOnOrangebarRight(5000000L, True)
                        End If

                    End If


                Case Windows.Forms.Keys.H
                    'Forward Frame By Frame
                    currentFrames = CType(navigateFrameList(4), Bitmap())
                    NavigateOnOrangebarRight(5000000L, True)

                Case Windows.Forms.Keys.J
                    currentFrames = CType(navigateFrameList(5), Bitmap())
                    NavigateOnOrangebarRight(10000000L, True)
                Case Windows.Forms.Keys.K
                    currentFrames = CType(navigateFrameList(6), Bitmap())
                    NavigateOnOrangebarRight(100000000L, True)

                Case Windows.Forms.Keys.L
                    currentFrames = CType(navigateFrameList(7), Bitmap())
                    NavigateOnOrangebarRight(600000000L, True)

                Case Windows.Forms.Keys.B  'Reducing Volume
                Case Windows.Forms.Keys.C 'Increasing volume
                Case Windows.Forms.Keys.E 'Start Point

                Case Windows.Forms.Keys.I 'End Point

            End Select

        Catch ex As Exception
            ' As on the left button, a failure is logged and the split points are auto-corrected.
            Log(ex.ToString)
            AutoCorrectSplitPoints()
        End Try
    End Sub

    Private Sub btnRightPosition_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles btnRightPosition.KeyUp

        ' Besides the pause flag and state 2, play resumes only while the position is still before
        ' VideoDuration. blNeedResume is cleared either way.
        If (IsFootPedalPressed() = False AndAlso blNeedResume = True And player.State = 2) Then
            If (player.CurrentPositionIn100NanoSec < VideoDuration) Then
                player.Play()
            End If
            blNeedResume = False
        End If

    End Sub
    Private Sub btnRightPosition_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnRightPosition.MouseMove
        Try
            If IsFootPedalPressed() Then
                Exit Sub
            End If

            ' The right-side display is refreshed on mouse move only while the right button is the
            ' active edit button.
            If (editButton = VideoEditButtons.OrangeBarRightButton) Then
                UpdateRightDisplayControl()
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    Private Sub btnRightPosition_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnRightPosition.MouseDown
        If Not IsFootPedalPressed() Then
            OnMouseDownRightOrangeButton(True)
        End If
    End Sub

    ''' <summary>
    ''' Mirror of the left button's focus handler, moving the player to orangeBarEndPos instead of
    ''' orangeBarStartPos.
    ''' </summary>
    Private Sub btnRightPosition_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRightPosition.GotFocus

        Try
            If IsFootPedalPressed() Then
                Exit Sub
            End If

            ' Coming from the left button, a player in state 0 is paused and its start point is
            ' saved before the jump.
            If (editButton = VideoEditButtons.OrangeBarLeftButton) Then
                If player.State = 0 Then
                    player.Pause()
                    SetStartPoint()
                End If

                UpdateCVPlayerCurrentPosition(orangeBarEndPos, VideoEditButtons.OrangeBarRightButton, False)

            ElseIf (editButton = VideoEditButtons.OrangeBarRightButton) Then

                ' Coming from the right button itself, the player is repositioned only when it is
                ' not in state 0.
                If player.State <> 0 Then
                    UpdateCVPlayerCurrentPosition(orangeBarEndPos, VideoEditButtons.OrangeBarRightButton, False)
                End If

            ElseIf (editButton = VideoEditButtons.GreenBarButton) Then
                ' Coming from the green bar, the position is stored for later use and the
                ' green-bar timer is stopped.
                If player.State = 0 Then
                    player.Pause()
                End If

                greenbarLastPlayerPosition = player.CurrentPositionIn100NanoSec

                UpdateCVPlayerCurrentPosition(orangeBarEndPos, VideoEditButtons.OrangeBarRightButton, False)
                StopGreenbarTimer()
            End If
            ' Set last, because the branches above depend on the previous value of editButton.
            editButton = VideoEditButtons.OrangeBarRightButton
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub


    Private Sub btnRightPosition_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles btnRightPosition.MouseUp
        Try

            If IsFootPedalPressed() Then
                Exit Sub
            End If

            cntAction = CurrentAction.None
            ButtonClicked = ButtonClickStatus.NoneButtonClicked
            ' The end point is set only if the button moved since mouse-down. Like the left
            ' button, this then resets the show-bar button position.
            If (_btnRightPositionLastXPosition <> btnRightPosition.Left) Then
                SetEndPointByCurrentPosition(True)
                ResetShowBarButtonLeftPosition()
            End If

        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    Private Sub btnRightPosition_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRightPosition.MouseHover
        ShowToolTipOrangebar(CType(sender, Control), ORANGEBARPICTUREBOX_TOP)
    End Sub

    Private Sub btnRightPosition_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRightPosition.MouseLeave
        HideBalloonTooltip(CType(sender, Control))
    End Sub

    ''' <summary>
    ''' Starts an orange-bar drag for the right button. Unlike the left version, the X position and
    ''' cntAction are recorded after the timer starts.
    ''' </summary>
    Private Sub OnMouseDownRightOrangeButton(ByVal checkSplicePoints As Boolean)
        Try
            If checkSplicePoints Then
                If Not CheckSplicePointsBeforeRightMoving() Then
                    Exit Sub
                End If
            End If

            If (player.State = 0) Then
                PlayerToggleStateChange(True)
            End If
            ButtonClicked = ButtonClickStatus.RightButtonClicked

            StartOrangebarTimer()

            _btnRightPositionLastXPosition = btnRightPosition.Left
            cntAction = CurrentAction.NavigateOrangeBar

        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Turns two clicks at the same screen point into a splice point. The cursor is compared with
    ''' the stored tmpMouseX1 and tmpMouseY1. A matching click while tmpClickCount is 0 raises it to
    ''' 1, and the next matching click calls InsertASplicePoint and resets the count to 0. A click
    ''' at any other point resets the count.
    ''' </summary>
    Private Sub showBarBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles showBarBtn.Click
        Try
            If IsFootPedalPressed() Then
                Exit Sub
            End If

            If tmpMouseX1 = Windows.Forms.Cursor.Position.X And tmpMouseY1 = Windows.Forms.Cursor.Position.Y Then
                If tmpClickCount = 1 Then
                    InsertASplicePoint()
                    tmpClickCount = 0
                Else
                    tmpClickCount += 1
                End If
            Else
                tmpClickCount = 0
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    Private Sub showBarBtn_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles showBarBtn.KeyDown
        Try
            If IsFootPedalPressed() Then
                Exit Sub
            End If

            ' Green-bar navigation uses the same key-to-offset table as the orange buttons but has
            ' no splice-point check and no pause-and-resume on F.
            Select Case e.KeyCode
                Case Windows.Forms.Keys.A
                    currentFrames = CType(navigateFrameList(0), Bitmap())
                    NavigateOnGreenbar(-600000000L, True)

                Case Windows.Forms.Keys.S
                    currentFrames = CType(navigateFrameList(1), Bitmap())
                    NavigateOnGreenbar(-100000000L, True)

                Case Windows.Forms.Keys.D
                    currentFrames = CType(navigateFrameList(2), Bitmap())
                    NavigateOnGreenbar(-10000000L, True)

                Case Windows.Forms.Keys.F
                    'Backward Frame By Frame
                    currentFrames = CType(navigateFrameList(3), Bitmap())
                    NavigateOnGreenbar(-5000000L, True)

                ' G toggles the player and, in state 2, performs a half-second nudge that returns
                ' to the same position. It is skipped in state 1 or at the end of the video.
                Case Windows.Forms.Keys.G
                    If player.State = 1 Then
                        Exit Select
                    End If
                    If player.CurrentPositionIn100NanoSec = Me.VideoDuration Then
                        Exit Select
                    End If
                    PlayerToggleStateChange(True)
                    If player.State = 2 Then
                        If Not IsPlayerCurrentPositionNearEnd() Then
                            NavigateOnGreenbar(5000000L, True)
                            NavigateOnGreenbar(-5000000L, True)
                        Else
                            NavigateOnGreenbar(-5000000L, True)
                            NavigateOnGreenbar(5000000L, True)
                        End If

                    End If

                Case Windows.Forms.Keys.H
                    'Forward Frame By Frame
                    currentFrames = CType(navigateFrameList(4), Bitmap())
                    NavigateOnGreenbar(5000000L, True)

                Case Windows.Forms.Keys.J
                    currentFrames = CType(navigateFrameList(5), Bitmap())
                    NavigateOnGreenbar(10000000L, True)

                Case Windows.Forms.Keys.K
                    currentFrames = CType(navigateFrameList(6), Bitmap())
                    NavigateOnGreenbar(100000000L, True)

                Case Windows.Forms.Keys.L
                    currentFrames = CType(navigateFrameList(7), Bitmap())
                    LnLog("before calling NavigateOnGreenbar...")

                    NavigateOnGreenbar(600000000L, True)

                    LogLn("after calling NavigateOnGreenbar...")
                ' Space inserts a splice point, and Delete is passed to the split-line key handler
                ' with the same sender and arguments.
                Case Windows.Forms.Keys.Space
                    InsertASplicePoint()
                Case Windows.Forms.Keys.Delete
                    lblSplitLine_KeyDown(sender, e)
                ' Both the keypad and main-keyboard minus keys call JumpToSplitPoint(False), and
                ' both plus keys call JumpToSplitPoint(True).
                Case Windows.Forms.Keys.Subtract, Windows.Forms.Keys.OemMinus
                    JumpToSplitPoint(False)
                Case Windows.Forms.Keys.Add, Windows.Forms.Keys.Oemplus
                    JumpToSplitPoint(True)
            End Select
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub showBarBtn_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles showBarBtn.MouseMove

        Try
            If IsFootPedalPressed() Then
                Exit Sub
            End If

            ' The show-bar time display follows the mouse only while the green button is the
            ' active edit button.
            If (editButton = VideoEditButtons.GreenBarButton) Then
                UpdateShowBarDisplayTime()
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try

    End Sub

#End Region
End Class
