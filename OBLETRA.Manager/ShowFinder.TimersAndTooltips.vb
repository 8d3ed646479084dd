' Moves the orange bar's two trim buttons and the green show-bar button on timer ticks, keeps them
' in step with the player position, and manages balloon tooltips and a go-to-time box. Each
' System.Timers handler guards itself with an integer flag through Interlocked.CompareExchange: 0
' means idle, 1 means a handler is running, and -1 means a Stop method has claimed it. The Start
' methods reset the flag to 0. Pixel positions and 100-ns tick positions are converted by linear
' scaling over BAR_WIDTH2 or SHOW_BAR_WIDTH. SetStartPoint edits the parallel splice-time and
' desired-chapter lists that the green bar tooltip reads back.
#Region "Imports"

Imports ElvaRia.Components.MediaEditor.MediaEditController
Imports ElvaRia.Components.MediaEditor


Imports CaptureAndConvert
Imports CaptureAndConvert.Util
Imports XPTable.Models
Imports System.ServiceProcess
Imports System.Threading
Imports System.Timers
Imports System.Text.UTF8Encoding

#End Region

Partial Public Class ShowFinder
    Inherits System.Windows.Forms.Form

#Region " Member Variables "


    'declare this member variable to set a adjustment value for LeftButton to move the left button correctly

    'declare this member variable to set a adjustment value for RightButton to move the right button correctly

    'declare this member variable to set a adjustment value for showBarBtn to move the showBarBtn correctly

#End Region

#Region " Event handlers "

    ''' <summary>
    ''' Moves the active bar button to a typed time of day. The text is parsed, placed on the
    ''' recording's start date, and clamped between the recording start and one minute before now.
    ''' It is then turned into a tick offset from the recording start, passed to the navigation
    ''' method for whichever button editButton names, and written back to the box. Blank or
    ''' unparseable text leaves everything unchanged.
    ''' </summary>
    Private Sub pbGoToTime_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pbGoToTime.Click


        Dim timeText As String = txtBoxTimePoint.Text.Trim()

        Dim theTime As DateTime

        If String.IsNullOrEmpty(timeText) = False AndAlso DateTime.TryParse(timeText, theTime) Then

            Dim startTime As DateTime = GetRecordingStartTime()
            ' A time-only entry such as "8:00 AM" parses onto today's date. If the recording began
            ' on another day, the date part is replaced with the recording's start date, keeping
            ' the hour, minute and second.
            If Not theTime.Date = startTime.Date Then
                theTime = New DateTime(startTime.Year, startTime.Month, startTime.Day, theTime.Hour, theTime.Minute, theTime.Second)

            End If

            If theTime < GetRecordingStartTime() Then
                theTime = GetRecordingStartTime()
            ElseIf theTime > Now Then
                ' 600,000,000 ticks of 100 ns are 60 seconds, so a time in the future snaps to one
                ' minute before the current moment.
                theTime = New DateTime(Now.Ticks - 600000000L)
            End If


            ' The offset is in ticks from the recording start. For example, a start of 09:00:00
            ' and a target of 09:05:00 give 3,000,000,000 ticks. If editButton matches none of the
            ' cases, nothing moves, but the text is still rewritten.
            Select Case Me.editButton
                Case VideoEditButtons.OrangeBarLeftButton
                    NavigateOnOrangebarLeft(theTime.Ticks - GetRecordingStartTime().Ticks, False)
                Case VideoEditButtons.OrangeBarRightButton
                    NavigateOnOrangebarRight(theTime.Ticks - GetRecordingStartTime().Ticks, False)
                Case VideoEditButtons.GreenBarButton
                    NavigateOnGreenbar(theTime.Ticks - GetRecordingStartTime().Ticks, False)
            End Select

            ' Shows the clamped value rather than the typed one, so the box reflects where
            ' navigation actually went.
            txtBoxTimePoint.Text = (theTime.ToLongTimeString & ", " & theTime.ToShortDateString)
        End If


    End Sub

    Private Sub txtBoxTimePoint_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtBoxTimePoint.KeyPress


        ' Character code 13 is the Enter key. The tooltip is closed first, then the same path as
        ' clicking the Go to button runs, with a Nothing EventArgs that the click handler never
        ' reads.
        If Asc(e.KeyChar) = 13 Then
            HideBalloonTooltip(CType(sender, Control))
            pbGoToTime_Click(pbGoToTime, Nothing)
        End If


    End Sub

    Private Sub txtBoxTimePoint_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles txtBoxTimePoint.MouseHover
        ShowTooltipGoToTimePoint(sender)
    End Sub


    ''' <summary>
    ''' Destroys the help balloon that the hover handler stored in the box's Tag.
    ''' </summary>
    Private Sub txtBoxTimePoint_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles txtBoxTimePoint.MouseLeave
        HideBalloonTooltip(CType(sender, Control))
    End Sub

    ''' <summary>
    ''' Runs in one of two modes chosen by cntAction. While a trim button is dragged, it follows the
    ''' mouse and seeks the player; while the video plays, it moves the active button along with the
    ''' player. The flag is taken before any work and cleared in the Finally block, so an
    ''' overlapping tick, or one after a Stop method set -1, returns at once.
    ''' </summary>
    Private Sub orangebarTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles orangebarTimer.Elapsed

        Try

            ' Returning from this first Try skips the Finally below, so a rejected tick leaves the
            ' owner's flag value untouched.
            If Interlocked.CompareExchange(Me.syncPointOrangebarTimer, 1, 0) <> 0 Then
                Log("orangebarTimer: reentrancy!!!")
                Return
            End If
        Catch ex As Exception
            LogException(ex)
        End Try

        Dim newBarLeftPosition As Integer
        Dim newBarRightPosition As Integer

        Try
            If cntAction = CurrentAction.NavigateOrangeBar Then

                If ButtonClicked = ButtonClickStatus.LeftButtonClicked Then

                    ' Pointer X in pnlBackground coordinates, the same space as the button Left
                    ' values and the bar constants.
                    newBarLeftPosition = Me.pnlBackground.PointToClient(MousePosition).X


                    ' Dead zone: while the last X is set and the pointer stays within that X plus
                    ' the button width, the tick does nothing, though the Finally still releases
                    ' the flag. Leaving the span on either side clears the value, and from then on
                    ' the button tracks the pointer.
                    If _btnLeftPositionLastXPosition > 0 Then
                        If (_btnLeftPositionLastXPosition <= newBarLeftPosition) And (newBarLeftPosition <= _btnLeftPositionLastXPosition + btnLeftPosition.Width) Then Return
                        If newBarLeftPosition < _btnLeftPositionLastXPosition Then
                            _btnLeftPositionLastXPosition = 0
                        ElseIf newBarLeftPosition > _btnLeftPositionLastXPosition + btnLeftPosition.Width Then
                            _btnLeftPositionLastXPosition = 0
                        End If
                    End If

                    ' Order of clamping: left of the bar pins to LEFT_BUTTON_LEFT, and past the
                    ' right button's edge minus half a width stops flush against the right button.
                    ' Beyond LEFT_BUTTON_RIGHT plus half a width pins there. Otherwise the button
                    ' is centered on the pointer.
                    If newBarLeftPosition < ORANGEBARPICTUREBOX_LEFT Then
                        btnLeftPosition.Left = LEFT_BUTTON_LEFT
                    ElseIf newBarLeftPosition > btnRightPosition.Left - (btnLeftPosition.Width / 2) Then

                        btnLeftPosition.Left = btnRightPosition.Left - btnLeftPosition.Width

                    ElseIf newBarLeftPosition > LEFT_BUTTON_RIGHT + (btnLeftPosition.Width / 2) Then

                        btnLeftPosition.Left = LEFT_BUTTON_RIGHT

                    Else
                        btnLeftPosition.Left = CInt(newBarLeftPosition - btnLeftPosition.Width / 2)
                    End If

                    ' At its left stop the player seeks to 0, and touching the right button it
                    ' seeks to orangeBarEndPos. Otherwise the pointer's offset into the bar is
                    ' scaled over BAR_WIDTH2; for example, half of BAR_WIDTH2 seeks to half of
                    ' VideoDuration.
                    If btnLeftPosition.Left = LEFT_BUTTON_LEFT Then
                        UpdateCVPlayerCurrentPosition(0, VideoEditButtons.OrangeBarLeftButton, False)
                    ElseIf btnLeftPosition.Left + btnLeftPosition.Width >= btnRightPosition.Left Then
                        UpdateCVPlayerCurrentPosition(Me.orangeBarEndPos, VideoEditButtons.OrangeBarLeftButton, False)
                    Else
                        Dim barPos As Integer = newBarLeftPosition - ORANGEBARPICTUREBOX_LEFT
                        If barPos < 0 Then barPos = 0

                        UpdateCVPlayerCurrentPosition(Me.VideoDuration * barPos / BAR_WIDTH2, VideoEditButtons.OrangeBarLeftButton, False)

                    End If
                    UpdateLeftDisplayControl()

                ElseIf ButtonClicked = ButtonClickStatus.RightButtonClicked Then

                    newBarRightPosition = Me.pnlBackground.PointToClient(MousePosition).X


                    ' Caps the pointer at the bar's right end, so dragging past the bar behaves
                    ' like dragging to its end.
                    If newBarRightPosition > ORANGEBARPICTUREBOX_RIGHT Then
                        newBarRightPosition = ORANGEBARPICTUREBOX_RIGHT
                    End If

                    ' Same dead-zone rule as for the left button, using the right button's last X.
                    If Me._btnRightPositionLastXPosition > 0 Then
                        If (Me._btnRightPositionLastXPosition <= newBarRightPosition) And (newBarRightPosition <= Me._btnRightPositionLastXPosition + Me.btnRightPosition.Width) Then Return
                        If newBarRightPosition < Me._btnRightPositionLastXPosition Then
                            Me._btnRightPositionLastXPosition = 0
                        ElseIf newBarRightPosition > Me._btnRightPositionLastXPosition + Me.btnRightPosition.Width Then
                            Me._btnRightPositionLastXPosition = 0
                        End If
                    End If

                    If newBarRightPosition > ORANGEBARPICTUREBOX_RIGHT Then
                        btnRightPosition.Left = RIGHT_BUTTON_RIGHT
                    ElseIf newBarRightPosition < GetOrangeBarLeftBtnMiddlePosition() + MINIMUM_BTN_DISTANCE Then
                        btnRightPosition.Left = btnLeftPosition.Left + MINIMUM_BTN_DISTANCE
                    ElseIf newBarRightPosition < (RIGHT_BUTTON_LEFT + btnRightPosition.Width / 2) Then
                        btnRightPosition.Left = RIGHT_BUTTON_LEFT
                    Else
                        btnRightPosition.Left = CInt(newBarRightPosition - btnRightPosition.Width / 2)
                    End If


                    ' When the buttons touch, the player seeks to orangeBarStartPos. Otherwise the
                    ' pointer is measured from RIGHT_BUTTON_LEFT plus half a width, which maps to
                    ' 0, and scaled so that one BAR_WIDTH2 further maps to VideoDuration.
                    If btnRightPosition.Left <= btnLeftPosition.Left + btnLeftPosition.Width Then
                        UpdateCVPlayerCurrentPosition(orangeBarStartPos, VideoEditButtons.OrangeBarRightButton, False)
                    Else
                        UpdateCVPlayerCurrentPosition( _
                            VideoDuration * (newBarRightPosition - (RIGHT_BUTTON_LEFT + (btnRightPosition.Width / 2))) / BAR_WIDTH2, _
                            VideoEditButtons.OrangeBarRightButton, _
                            False _
                        )
                    End If

                    UpdateRightDisplayControl()
                End If

            ElseIf cntAction = CurrentAction.PlayVideo Then

                If editButton = VideoEditButtons.OrangeBarLeftButton Then

                    ' Playback reached the end of the orange selection. If the selection ends
                    ' before the video's end, the player pauses exactly at orangeBarEndPos. If it
                    ' ends at the video's end while recording, MovieEnd runs through Invoke on the
                    ' form's thread. Either way navigation mode is cleared and the start point is
                    ' updated.
                    If player.CurrentPositionIn100NanoSec >= orangeBarEndPos Then

                        If orangeBarEndPos < VideoDuration Then   'if the media is under recording and currently reaches the end of the Orangebar
                            player.Pause()
                            UpdateCVPlayerCurrentPosition(Me.orangeBarEndPos, VideoEditButtons.OrangeBarLeftButton, False)
                        Else
                            If IsRecording Then
                                Me.Invoke(New MethodInvoker(AddressOf MovieEnd), Me)

                            End If

                        End If

                        cntAction = CurrentAction.None
                        ' This handler still holds the flag here, so StopOrangebarTimer cannot
                        ' claim it and leaves its wait loop through the Enabled check.
                        StopOrangebarTimer()
                        SetStartPoint()

                    End If

                    ' Button Left follows playback linearly: a position of a quarter of
                    ' VideoDuration puts it a quarter of BAR_WIDTH2 right of LEFT_BUTTON_LEFT.
                    ' With VideoDuration at zero, the division gives a non-finite Double and CInt
                    ' throws, which the Catch logs.
                    btnLeftPosition.Left = CInt(LEFT_BUTTON_LEFT + BAR_WIDTH2 * player.CurrentPositionIn100NanoSec / VideoDuration)
                    UpdateLeftDisplayControl()

                ElseIf editButton = VideoEditButtons.OrangeBarRightButton Then
                    ' During recording, playback that catches up with VideoDuration triggers
                    ' MovieEnd on the form's thread.
                    If IsRecording AndAlso player.CurrentPositionIn100NanoSec >= VideoDuration Then
                        Me.Invoke(New MethodInvoker(AddressOf MovieEnd), Me)
                    End If

                    ' The right button moves only once playback is past 0 and at or after
                    ' orangeBarStartPos. It stops updating at VideoDuration, and its scaling
                    ' starts from RIGHT_BUTTON_LEFT.
                    If player.CurrentPositionIn100NanoSec > 0 AndAlso player.CurrentPositionIn100NanoSec >= orangeBarStartPos Then
                        If player.CurrentPositionIn100NanoSec < VideoDuration Then
                            btnRightPosition.Left = CInt(RIGHT_BUTTON_LEFT + BAR_WIDTH2 * player.CurrentPositionIn100NanoSec / VideoDuration)
                        End If
                    End If


                    UpdateRightDisplayControl()
                End If
            End If

        Catch ex As Exception
            LogException(ex)

        Finally
            Me.syncPointOrangebarTimer = 0
        End Try

    End Sub

    ''' <summary>
    ''' Drives the green show-bar button. While playing, the button tracks the position inside the
    ''' orange selection; at the selection end playback pauses, rewinds to orangeBarStartPos, and
    ''' the timer stops. While the left button is held instead, the show-bar button follows the
    ''' pointer and the player seeks to match. Uses the same 0/1/-1 flag scheme as the orangebar
    ''' handler.
    ''' </summary>
    Private Sub greenbarTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles greenbarTimer.Elapsed

        Try
            If Interlocked.CompareExchange(Me.syncPointGreenbarTimer, 1, 0) <> 0 Then

                Log("greenbarTimer: reentrancy!!!")
                Return
            End If
        Catch ex As Exception
            LogException(ex)
        End Try

        Dim newShowbarBtnLeftPosition As Integer
        Try

            If player.State = CaptureAndConvert.VelreZa.PlayerState.Playing Then
                If player.CurrentPositionIn100NanoSec < orangeBarEndPos Then

                    ' Scales the position within the selection onto SHOW_BAR_WIDTH and subtracts
                    ' half the button width to center it. For example, a position halfway between
                    ' start and end centers the button at showBar_LEFT plus half of
                    ' SHOW_BAR_WIDTH.
                    UpdateShowBarButtonLeftPosition(CInt(showBar_LEFT + SHOW_BAR_WIDTH * (player.CurrentPositionIn100NanoSec - orangeBarStartPos) / (orangeBarEndPos - orangeBarStartPos) - showBarBtn.Width / 2))

                    UpdateShowBarDisplayTime()

                Else
                    player.Pause()
                    Me.UpdateCVPlayerCurrentPosition(orangeBarStartPos, VideoEditButtons.GreenBarButton, False)
                    Me.ResetShowBarButtonLeftPosition()
                    StopGreenbarTimer()

                End If

            ElseIf ButtonClicked = ButtonClickStatus.LeftButtonClicked Then
                newShowbarBtnLeftPosition = pnlBackground.PointToClient(MousePosition).X

                ' Same dead-zone rule as the orange bar buttons, using _showBarBtnLastXPosition.
                If _showBarBtnLastXPosition > 0 Then
                    If (_showBarBtnLastXPosition <= newShowbarBtnLeftPosition) And (newShowbarBtnLeftPosition <= _showBarBtnLastXPosition + showBarBtn.Width) Then Return
                    If newShowbarBtnLeftPosition < _showBarBtnLastXPosition Then
                        _showBarBtnLastXPosition = 0
                    ElseIf newShowbarBtnLeftPosition > _showBarBtnLastXPosition + showBarBtn.Width Then
                        _showBarBtnLastXPosition = 0
                    End If
                End If

                UpdateShowBarButtonLeftPosition(CInt(newShowbarBtnLeftPosition - showBarBtn.Width / 2))

                ' Inverse mapping from the button's middle: showBar_LEFT seeks to
                ' orangeBarStartPos, and one SHOW_BAR_WIDTH further seeks to orangeBarEndPos. The
                ' middle is read after the update call, so the seek uses the button's resulting
                ' position rather than the raw pointer.
                UpdateCVPlayerCurrentPosition(CLng(Me.orangeBarStartPos + (Me.orangeBarEndPos - Me.orangeBarStartPos) * (Me.GetShowBarBtnMiddlePosition() - showBar_LEFT) / SHOW_BAR_WIDTH), VideoEditButtons.GreenBarButton, False)

            End If
        Catch ex As Exception
            LogException(ex)

        Finally
            Me.syncPointGreenbarTimer = 0
        End Try


    End Sub

    Private Sub fadeInTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles fadeInTimer.Elapsed

        ' Repaints only this fixed rectangle of plPlayer on each tick, leaving the rest of the
        ' panel untouched.
        plPlayer.Invalidate(New Rectangle(244, 264, 47, 32))

    End Sub

    ''' <summary>
    ''' Counts ticks, and the eighth tick stops the timer and starts playback while navigating. Here
    ''' the flag is taken outside the Try, and the Enabled check drops ticks that were already
    ''' queued when the timer was stopped.
    ''' </summary>
    Private Sub shortStrokeTimer_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles shortStrokeTimer.Elapsed
        If Interlocked.CompareExchange(Me.syncPointShortStrokeCounting, 1, 0) <> 0 Then
            Log("shortstroke timer: reentrancy!!!")
            Return

        End If

        Try
            If shortStrokeTimer.Enabled = False Then Return

            shortStrokeCounter += 1

            If shortStrokeCounter >= 8 Then
                shortStrokeTimer.Stop()
                StartPlayWhileNavigate()

            End If

        Catch ex As Exception
            LogException(ex)
            Return

        Finally
            Me.syncPointShortStrokeCounting = 0
        End Try

    End Sub

#End Region

#Region "Properties of the class"

    ''' <summary>
    ''' Resetting the flag to 0 undoes the -1 left by StopGreenbarTimer; without it, every tick
    ''' would be rejected as reentrant. The caller then blocks for one interval plus 5 ms, so the
    ''' first tick can come due before it continues.
    ''' </summary>
    Private Sub StartGreenbarTimer()

        If IsNothing(greenbarTimer) = False Then
            Me.syncPointGreenbarTimer = 0
            greenbarTimer.Start()
            Thread.Sleep(CInt(greenbarTimer.Interval + 5))

        End If
    End Sub

    ''' <summary>
    ''' Stops the timer, then tries to claim the flag with -1 so later ticks bail out. The loop ends
    ''' when the claim succeeds or once the timer reports disabled. cnt only records whether any
    ''' wait happened, so the logged count is 0 or 1.
    ''' </summary>
    Private Sub StopGreenbarTimer()

        If IsNothing(greenbarTimer) = False Then
            If greenbarTimer.Enabled Then
                greenbarTimer.Stop()

                Dim waited As Boolean = False
                Dim cnt As Integer = 0

                While Interlocked.CompareExchange(Me.syncPointGreenbarTimer, -1, 0) <> 0

                    Thread.Sleep(1)

                    If waited = False Then
                        cnt += 1
                        waited = True

                    End If

                    If Me.greenbarTimer.Enabled = False Then Exit While
                End While

                Log(String.Format("Control thread waited {0} times for an greenbar event to complete.", cnt))

            End If
        End If
    End Sub

    ''' <summary>
    ''' Clearing the field makes later Start and Stop calls see Nothing and do nothing.
    ''' </summary>
    Private Sub DisposeGreenbarTimer()

        If IsNothing(greenbarTimer) = False Then
            greenbarTimer.Dispose()
            greenbarTimer = Nothing

        End If
    End Sub

    ''' <summary>
    ''' Same reset, start and blocking wait as StartGreenbarTimer, applied to the orangebar flag and
    ''' timer.
    ''' </summary>
    Private Sub StartOrangebarTimer()

        If IsNothing(orangebarTimer) = False Then
            Me.syncPointOrangebarTimer = 0
            orangebarTimer.Start()
            Thread.Sleep(CInt(orangebarTimer.Interval + 5))
        End If
    End Sub

    ''' <summary>
    ''' Same claim-with-minus-one scheme as StopGreenbarTimer, applied to the orangebar flag.
    ''' </summary>
    Private Sub StopOrangebarTimer()
        If IsNothing(Me.orangebarTimer) = False Then
            If Me.orangebarTimer.Enabled Then
                Me.orangebarTimer.Stop()

                Dim waited As Boolean = False
                Dim cnt As Integer = 0

                While Interlocked.CompareExchange(Me.syncPointOrangebarTimer, -1, 0) <> 0
                    Thread.Sleep(1)

                    If waited = False Then
                        cnt += 1
                        waited = True

                    End If

                    If Me.orangebarTimer.Enabled = False Then Exit While
                End While

                Log(String.Format("Control thread waited {0} times for an orangebar event to complete.", cnt))
            End If
        End If
    End Sub

    Private Sub DisposeOrangebarTimer()

        If IsNothing(orangebarTimer) = False Then
            orangebarTimer.Dispose()
            orangebarTimer = Nothing

        End If
    End Sub

    Private Sub StartFadeinTimer()
    End Sub

    ''' <summary>
    ''' Stops without waiting on a flag, since fadeInTimer_Elapsed takes none.
    ''' </summary>
    Private Sub StopFadeinTimer()

        If IsNothing(Me.fadeInTimer) = False Then
            Me.fadeInTimer.Stop()

        End If
    End Sub

    Private Sub DisposeFadeinTimer()

        If IsNothing(Me.fadeInTimer) = False Then
            Me.fadeInTimer.Dispose()
            Me.fadeInTimer = Nothing

        End If
    End Sub

    ''' <summary>
    ''' A positive dueTime first blocks the calling thread for that many milliseconds, and the start
    ''' is skipped if pedal 0 is then in an invalid state. A ThreadAbortException during that wait
    ''' ends the method without logging.
    ''' </summary>
    Private Sub StartShortStrokeCountingTimer(Optional ByVal dueTime As Long = 0)

        Try
            If IsNothing(shortStrokeTimer) = False Then
                If dueTime > 0 Then
                    Thread.Sleep(CInt(dueTime))

                    If IsFootPedalAtInvalidStatus(ElvaRia.Components.FootpedalLibrary.Footpedals.Pedals(0)) Then
                        Return

                    End If
                End If

                ' Nothing assigned to the Integer flag gives 0, releasing any -1 left by a
                ' previous Stop so ticks are accepted again.
                syncPointShortStrokeCounting = Nothing


                shortStrokeCounter = 0
                shortStrokeTimer.Start()

            End If
        Catch ex As ThreadAbortException

        Catch ex As Exception
            LogException(ex)

        End Try

    End Sub
    ''' <summary>
    ''' Stops the timer and claims the flag with -1, sleeping 1 ms per try. After 2000 tries the
    ''' flag is forced to 0 so the next try succeeds, which bounds the wait. The flag is then set
    ''' back to 0, so later ticks are filtered only by the handler's Enabled check. The counter is
    ''' cleared whether or not the timer ran.
    ''' </summary>
    Private Sub StopShortStrokeCountingTimer()
        LnLog("StopShortStrokeCountingTimer...")

        If IsNothing(shortStrokeTimer) = False AndAlso shortStrokeTimer.Enabled Then
            Log("shortStrokeTimer is started.")

            shortStrokeTimer.Stop()
            Dim cnt As Integer = 0

            While Interlocked.CompareExchange(Me.syncPointShortStrokeCounting, -1, 0) <> 0
                Thread.Sleep(1)

                cnt += 1
                If cnt = 2000 Then
                    Me.syncPointShortStrokeCounting = 0

                End If
            End While

            Log(String.Format("waited {0} times for short stroke timer to exit.", cnt))
            syncPointShortStrokeCounting = 0
        Else
            Log("shortstrok timer is not started.")

        End If

        shortStrokeCounter = 0

        LogLn("StopShortStrokeCountingTimer done.")

    End Sub

    Private Sub HideBalloonTooltip(ByVal tt As CBalloonToolTip)

        Try
            If IsNothing(tt) = False Then
                tt.Destroy()
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub HideBalloonTooltip(ByVal ctrl As Control)

        Try
            ' Tag is the slot where ShowTooltipGoToTimePoint and ShowToolTipOrangebar keep their
            ' balloon. A Tag of another type makes CType throw, which is logged. The Tag keeps its
            ' reference after Destroy.
            Dim tt As CBalloonToolTip = CType(ctrl.Tag, CBalloonToolTip)
            If IsNothing(tt) = False Then
                tt.Destroy()

            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Skipped while a foot pedal is pressed. Title and text are filled only when barLocY equals
    ''' ORANGEBARPICTUREBOX_TOP; for any other value, the balloon is created with neither. The
    ''' balloon in sender's Tag is destroyed before the new one replaces it.
    ''' </summary>
    Private Sub ShowToolTipOrangebar(ByRef sender As Control, ByVal barLocY As Integer)

        Try

            If IsFootPedalPressed() Then

                Return

            End If

            Dim BarHeight As Integer = Me.orangebarPictureBox.Height

            Dim tt As New CBalloonToolTip
            tt.Style = CBalloonToolTip.ttStyleEnum.TTBalloon
            tt.PopupOnDemand = True
            tt.Icon = CBalloonToolTip.ttIconType.TTIconInfo

            If barLocY = ORANGEBARPICTUREBOX_TOP Then

                tt.Title = "Press the following shortcut keys to navigate through the show: "
                ' The fractional step is formatted with the current culture, and its line
                ' subtracts that length from the padding so the second column lines up. For
                ' example, "0.5" has length 3, so " second backward" pads to 24 characters. The
                ' other lines use different widths for the same alignment.
                Dim fMove As String = CDbl(0.5).ToString


                tt.TipText = ("A: 60 seconds backward".PadRight(30, " "c)) & "L: 60 seconds forward" & vbCrLf & _
                                ("S: 10 seconds backward".PadRight(30, " "c)) & "K: 10 seconds forward" & vbCrLf & _
                                ("D: 1 second backward".PadRight(31, " "c)) & "J: 1 second forward" & vbCrLf & _
                                "F: " & fMove & " second backward".PadRight(27 - fMove.Length, " "c) & "H: " & fMove & " second forward" & vbCrLf & _
                                ("-: Last splice point".PadRight(37, " "c)) & "+: Next splice point" & vbCrLf & vbCrLf & _
                                ("G: Pause / Resume")

            End If

            tt.CreateToolTip(Me.pbDuration.Handle.ToInt32)
            ' Placed at a fixed horizontal offset from the panel, directly below the bar: the
            ' panel's Y plus barLocY plus the bar height.
            tt.Show(Me.pnlBackground.Location.X + 536, Me.pnlBackground.Location.Y + barLocY + BarHeight, Me.Handle.ToInt32)

            RemoveTooltip(sender)

            sender.Tag = tt

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Skipped while a pedal is pressed. Unlike the other balloons, this one reuses the
    ''' GreenbarTooltip field instead of a control's Tag, and its text is rebuilt from scratch on
    ''' each call.
    ''' </summary>
    Private Sub ShowToolTipGreenbar(ByRef ctrl As Control, ByVal barLocY As Integer)

        Try
            'If the pedals are pressed (Playing video or Reset video or Place show), the tooltip of show bar
            'will not be displayed.
            If IsFootPedalPressed() Then
                Return
            End If


            Dim barHeight As Integer = Me.orangebarPictureBox.Height

            With GreenbarTooltip
                .Style = CBalloonToolTip.ttStyleEnum.TTBalloon
                .PopupOnDemand = True

            End With
            If barLocY = showBar_TOP Then
                ' The show bar uses BAR_HEIGHT for the vertical offset instead of the orange bar's
                ' height.
                barHeight = Me.BAR_HEIGHT
                GreenbarTooltip.Title = "Chapter Information:                             "
                GreenbarTooltip.TipText = ""

                Dim startIndex As Integer
                Dim endIndex As Integer

                ' Entry 0 is skipped when the selection starts after 0, and the last entry when it
                ' ends before VideoDuration. For example, with 5 entries, a nonzero start and an
                ' early end, entries 1 to 3 are listed.
                If Me.orangeBarStartPos = 0 Then
                    startIndex = 0
                Else
                    startIndex = 1
                End If

                If Me.orangeBarEndPos = Me.VideoDuration Then
                    endIndex = Me.arrDesiredChapters.Count - 1
                Else
                    endIndex = Me.arrDesiredChapters.Count - 2
                End If

                For entryIndex As Integer = startIndex To endIndex

                    Dim ticksStart As Long = 0
                    Dim ticksEnd As Long = 0
                    Dim startOffset As DateTime = Nothing
                    Dim endOffset As DateTime = Nothing

                    ' Entry i runs from splice time i-1 to splice time i, with 0 and VideoDuration
                    ' as the outer bounds. Each is an offset added to orgStartTime; for example,
                    ' splice times a and b give spans 0..a, a..b and b..end.
                    If entryIndex = 0 Then
                        ticksStart = Me.orgStartTime.Ticks

                    Else
                        ticksStart = Me.orgStartTime.Ticks + Me.arrSplicePointRefTimes(entryIndex - 1)

                    End If
                    startOffset = New DateTime(ticksStart)

                    If entryIndex = Me.arrSplicePointRefTimes.Count Then
                        ticksEnd = Me.orgStartTime.Ticks + Me.VideoDuration

                    Else
                        ticksEnd = Me.orgStartTime.Ticks + Me.arrSplicePointRefTimes(entryIndex)

                    End If
                    endOffset = New DateTime(ticksEnd)

                    ' Chapters are indexed from the first listed entry, so chapter 0 pairs with
                    ' entry 1 when entry 0 is skipped.
                    Dim chapter As MediaChapter = Me.Controller.Media.Chapters(entryIndex - startIndex)

                    ' Only selected chapters show their clock range; the others list the name
                    ' alone.
                    If Me.arrDesiredChapters(entryIndex) Then
                        GreenbarTooltip.TipText &= chapter.Name & "  Selected  [" & startOffset.ToLongTimeString & " - " & endOffset.ToLongTimeString & "] " & vbCrLf

                    Else

                        GreenbarTooltip.TipText &= chapter.Name & vbCrLf

                    End If
                Next

            End If

            GreenbarTooltip.Icon = CBalloonToolTip.ttIconType.TTIconInfo
            GreenbarTooltip.CreateToolTip(Me.pbDuration.Handle.ToInt32)
            GreenbarTooltip.Show(Me.pnlBackground.Location.X + 536, Me.pnlBackground.Location.Y + barLocY + barHeight, Me.Handle.ToInt32)

        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the time box's help at the control's own Left and Top. The new balloon is shown before
    ''' the old one in Tag is destroyed and replaced. Any exception is ignored without logging.
    ''' </summary>
    Private Sub ShowTooltipGoToTimePoint(ByRef ctrl As Control)
        Try

            Dim tt As New CBalloonToolTip
            tt.Style = CBalloonToolTip.ttStyleEnum.TTStandard
            tt.Icon = CBalloonToolTip.ttIconType.TTIconInfo
            tt.Title = "Time Box"
            tt.TipText = "This value specifies a time point in the Show Finder to navigate to." & vbCrLf & _
                "A valid time value could be 8:00 AM, 12:20 PM, 2:30:30 PM." & vbCrLf & _
                "After entering a valid time, press the 'Enter' key or click the" & vbCrLf & _
                "'Go to' button."

            tt.CreateToolTip(ctrl.Handle.ToInt32)

            tt.Show(ctrl.Left, ctrl.Top, Me.Handle.ToInt32)

            If IsNothing(ctrl.Tag) = False Then
                CType(ctrl.Tag, CBalloonToolTip).Destroy()

            End If

            ctrl.Tag = tt
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Tolerates a null control or an empty Tag and logs failures from Destroy. The Tag keeps its
    ''' reference afterwards.
    ''' </summary>
    Private Sub RemoveTooltip(ByVal ctrl As Control)

        If IsNothing(ctrl) = False Then
            If IsNothing(ctrl.Tag) = False Then
                Try
                    CType(ctrl.Tag, CBalloonToolTip).Destroy()
                Catch ex As Exception
                    LogException(ex)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Updates the leading entry of the parallel lists arrSplicePointRefTimes and
    ''' arrDesiredChapters from the player position, then calls ResetArrays. Nothing changes while
    ''' playing or when splice point labels exist.
    ''' </summary>
    Private Sub SetStartPoint()
        Dim selectChapterNo As Integer
        Try
            selectChapterNo = Me.selectedChapters.Count
            If Me.player.State = VelreZa.PlayerState.Playing Or Me.splicePointLabels.Count > 0 Then
                'When playing, user could press C or click orangebar
                Return
            End If

            ' At position 0 only the start matters. A start of 0 returns without calling
            ' ResetArrays, and any nonzero start removes the first entry of both lists when both
            ' have one. The end comparison only separates branches with the same outcome; values
            ' are rounded to 4 places first.
            If Me.player.CurrentPositionIn100NanoSec = 0L Then
                'If user triggered the begining point of video
                If Math.Round(ToDbl(Me.orangeBarStartPos), 4) = 0 And Math.Round(ToDbl(Me.orangeBarEndPos), 4) = Math.Round(Me.GetVideoDurationInSeconds(), 4) Then
                    Return
                ElseIf Not (Math.Round(ToDbl(Me.orangeBarStartPos), 4) = 0) And Math.Round(ToDbl(Me.orangeBarEndPos), 4) = Math.Round(Me.GetVideoDurationInSeconds(), 4) Then
                    If Me.arrSplicePointRefTimes.Count > 0 And Me.arrDesiredChapters.Count > 0 Then
                        Me.arrSplicePointRefTimes.RemoveAt(0)
                        Me.arrDesiredChapters.RemoveAt(0)
                    End If
                ElseIf Not (Math.Round(ToDbl(Me.orangeBarStartPos), 4) = 0) And Not (Math.Round(ToDbl(Me.orangeBarEndPos), 4) = Math.Round(Me.GetVideoDurationInSeconds(), 4)) Then
                    If Me.arrSplicePointRefTimes.Count > 0 And Me.arrDesiredChapters.Count > 0 Then
                        Me.arrSplicePointRefTimes.RemoveAt(0)
                        Me.arrDesiredChapters.RemoveAt(0)
                    End If
                ElseIf Math.Round(ToDbl(Me.orangeBarStartPos), 4) = 0 And Not (Math.Round(ToDbl(Me.orangeBarEndPos), 4) = Math.Round(Me.GetVideoDurationInSeconds(), 4)) Then
                    Return
                End If
            Else

                ' With a selection starting at 0, the current position becomes a new first splice
                ' time with an unselected flag, keeping both lists the same length. With a nonzero
                ' start, the existing first splice time is overwritten instead.
                If Me.orangeBarStartPos = 0 Then
                    Me.arrSplicePointRefTimes.Insert(0, Me.player.CurrentPositionIn100NanoSec)
                    Me.arrDesiredChapters.Insert(0, False)
                Else
                    If Me.arrSplicePointRefTimes.Count > 0 Then
                        Me.arrSplicePointRefTimes(0) = Me.player.CurrentPositionIn100NanoSec

                    End If
                End If
            End If

            ResetArrays()

        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Applies SetStartPoint, then shows the selection start as a 12-hour clock time. The
    ''' orangeBarStartPos ticks are added to orgStartTime in UTC and converted back to local before
    ''' ToDaylightTime. Errors go to ManagerLog with a message and a fixed identifier.
    ''' </summary>
    Private Sub SetStartPointByCurrentPosition()
        Try
            SetStartPoint()
            Dim tempTime As DateTime
            tempTime = Me.orgStartTime.ToUniversalTime.AddTicks(Me.orangeBarStartPos).ToLocalTime
            Me.showBarStartTimeLabel.Text = ToDaylightTime(tempTime).ToString("hh:mm:ss tt")

            Me.InsertSelectedChapter(268)

        Catch ex As Exception
            ManagerLog.RecordMessage(ex, "Error occurs while setting start point to the current position.", "{0737F10A-A9EC-4c60-A8F3-9A9A1B775CDA}")
        End Try
    End Sub

#End Region

End Class
