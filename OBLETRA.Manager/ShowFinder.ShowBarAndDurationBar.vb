' Handles the mouse, focus, keyboard and paint events of the green show bar button, the duration
' strip with its splice point labels, the preview panel and the orange bar. It also fills the
' show's times and metadata when a title is picked, and validates and submits the edit. editButton
' records which of the three edit buttons is active, and several click handlers send focus back to
' it. A rubber-band selection runs through shared fields: MouseDown records ziX1/ziY1, MouseMove
' updates ziX2/ziY2 and repaints, Paint draws the rectangle, and MouseUp selects the splice labels
' lying fully inside it. A splice label's index maps to arrSplicePointRefTimes, shifted by one
' when the orange start is past zero, and that array goes to frmParent.CopySplicePoints on OK.
Imports System.Data.OleDb
Imports System.IO.File
Imports System.Drawing.Imaging
Imports ElvaRia.DialogTheme
Imports ElvaRia.Components.MediaEditor
Imports CaptureAndConvert.VelreZa
Imports CaptureAndConvert.NorreFenEditControls
Imports ElvaRia.EPG
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.DAL.Factory

Partial Public Class ShowFinder
    Inherits Form

#Region "Left and Right Button Click Sub and functions"
    '##

#End Region

#Region "Text Box Handling"

#Region "Next Variables"

    ' Hold the ID of the show

#End Region


    ''' <summary>
    ''' Starts a green bar drag. It pauses playback through PlayerToggleStateChange, records the
    ''' cursor's screen position and the button's current Left, and starts the green bar timer. It
    ''' then sets cntAction and ButtonClicked so other code treats the press as green bar
    ''' navigation.
    ''' </summary>
    Private Sub showBarBtn_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles showBarBtn.MouseDown
        Try
            ' Input is ignored while IsFootPedalPressed returns True; most handlers here open with
            ' the same guard.
            If IsFootPedalPressed() Then
                Return
            End If
            If player.State = PlayerState.Playing Then
                PlayerToggleStateChange(True)
            End If
            ' Cursor.Position gives screen coordinates, not coordinates relative to the button
            ' that received the event.
            tmpMouseX1 = Cursor.Position.X
            tmpMouseY1 = Cursor.Position.Y
            _showBarBtnLastXPosition = showBarBtn.Left
            StartGreenbarTimer()
            cntAction = CurrentAction.NavigateGreenBar
            ButtonClicked = ButtonClickStatus.LeftButtonClicked

        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Makes the green bar the active edit button. If an orange button was active and the player
    ''' was playing, it pauses and commits that point with SetStartPoint or SetEndPoint(True), then
    ''' calls ResetArrays. It then applies any pending green bar position and ends with PerformClick
    ''' on the button.
    ''' </summary>
    Private Sub showBarBtn_GotFocus(sender As Object, e As EventArgs) Handles showBarBtn.GotFocus
        Try
            If IsFootPedalPressed() Then
                Return
            End If
            ' Stopping the orange bar timer first keeps it from moving the position while focus
            ' changes edit mode.
            StopOrangebarTimer()
            If IsNothing(player) Then
                Return
            End If
            If editButton = VideoEditButtons.OrangeBarLeftButton Then
                If player.State = PlayerState.Playing Then
                    player.Pause()
                    SetStartPoint()
                    Me.ResetArrays()
                End If
            ElseIf editButton = VideoEditButtons.OrangeBarRightButton Then
                If player.State = PlayerState.Playing Then
                    player.Pause()
                    SetEndPoint(True)
                    Me.ResetArrays()
                End If
            End If

            ' A value of -1 means no pending green bar position; ResetShowBarButtonLeftPosition
            ' and the line below both restore that sentinel.
            If greenbarLastPlayerPosition >= 0 Then
                UpdateCVPlayerCurrentPosition(greenbarLastPlayerPosition, VideoEditButtons.GreenBarButton, False)
                LogPlayerNano(greenbarLastPlayerPosition)
                greenbarLastPlayerPosition = -1
            End If


            editButton = VideoEditButtons.GreenBarButton
            ' When the player position and orangeBarEndPos round to the same value at four
            ' decimals, the player sits at the end of the orange selection, so the green bar is
            ' moved back to orangeBarStartPos.
            If Math.Round(ToDbl(player.CurrentPositionIn100NanoSec - orangeBarEndPos), 4) = 0 Then
                UpdateCVPlayerCurrentPosition(orangeBarStartPos, VideoEditButtons.GreenBarButton, False)
            End If
            showBarBtn.PerformClick()
        Catch ex As Exception
            Log(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Ends the drag started in MouseDown by stopping the green bar timer and clearing
    ''' ButtonClicked.
    ''' </summary>
    Private Sub showBarBtn_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles showBarBtn.MouseUp
        Try
            If IsFootPedalPressed() Then
                Return
            End If
            StopGreenbarTimer()
            ButtonClicked = ButtonClickStatus.NoneButtonClicked
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub


    Private Sub showBarBtn_MouseLeave(sender As Object, e As EventArgs) Handles showBarBtn.MouseLeave
        HideBalloonTooltip(GreenbarTooltip)
    End Sub
    Private Sub showBarBtn_MouseHover(sender As Object, e As EventArgs) Handles showBarBtn.MouseHover
        ShowToolTipGreenbar(sender, showBar_TOP)
    End Sub
    ''' <summary>
    ''' Clears the current splice label selection and returns focus to whichever button editButton
    ''' names; focusing showBarBtn runs showBarBtn_GotFocus.
    ''' </summary>
    Private Sub pbDuration_Click(sender As Object, e As EventArgs) Handles pbDuration.Click
        Try
            If IsFootPedalPressed() Then
                Return
            End If
            Me.ResetSelectedSplicePointLabels()
            If editButton = VideoEditButtons.OrangeBarLeftButton Then
                btnLeftPosition.Focus()
            ElseIf editButton = VideoEditButtons.OrangeBarRightButton Then
                btnRightPosition.Focus()
            ElseIf editButton = VideoEditButtons.GreenBarButton Then
                showBarBtn.Focus()
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a chapter at the cursor's x position. The handler does nothing while noncontinuous
    ''' chapters are locked for merging.
    ''' </summary>
    Private Sub pbDuration_DoubleClick(sender As Object, e As EventArgs) Handles pbDuration.DoubleClick
        Try
            If IsFootPedalPressed() Then
                Return
            End If
            If (Controller.IsNoncontinuousChaptersLockedDownToMerge()) Then
                Return
            End If

            ' x is converted to pnlBackground client coordinates, while y is the screen Y minus
            ' the form's Top.
            Dim xPosInClientArea As Integer = pnlBackground.PointToClient(MousePosition).X
            Dim yPosInClientArea As Integer = Cursor.Position.Y - Top
            If (xPosInClientArea >= showBar_LEFT And xPosInClientArea <= showBar_RIGHT) And (yPosInClientArea >= showBar_TOP And yPosInClientArea >= showBar_BOTTOM) Then
                InsertSelectedChapter(xPosInClientArea)
            End If

        Catch ex As Exception
            Log(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Starts a rubber-band selection. Both corners are set to the press point, so the rectangle
    ''' begins with zero size.
    ''' </summary>
    Private Sub pbDuration_MouseDown(sender As Object, e As MouseEventArgs) Handles pbDuration.MouseDown
        Try
            If IsFootPedalPressed() Then
                Return
            End If
            If (Controller.IsNoncontinuousChaptersLockedDownToMerge()) Then
                Return
            End If
            ziMouseDown = True
            ziX1 = e.X
            ziY1 = e.Y
            ziX2 = e.X
            ziY2 = e.Y
        Catch ex As Exception
            Log(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Finishes the rubber-band selection. If both x corners fall on the same side outside the show
    ''' bar, or both y corners lie above or below it, the selection is dropped and only a repaint
    ''' happens.
    ''' </summary>
    Private Sub pbDuration_MouseUp(sender As Object, e As MouseEventArgs) Handles pbDuration.MouseUp
        Try
            If IsFootPedalPressed() Then
                Return
            End If
            If (Controller.IsNoncontinuousChaptersLockedDownToMerge()) Then
                Return
            End If
            ziMouseDown = False
            If ((ziX1 < showBar_LEFT AndAlso ziX2 < showBar_LEFT) Or (ziX1 > showBar_RIGHT AndAlso ziX2 > showBar_RIGHT)) Then
                Invalidate()
                Return
            ElseIf ((ziY1 < showBar_TOP - pbDuration.Top And ziY2 < showBar_TOP - pbDuration.Top) _
              Or (ziY1 > showBar_BOTTOM - pbDuration.Top And ziY2 > showBar_BOTTOM - pbDuration.Top)) Then
                Invalidate()
                Return
            End If
            ResetSelectedSplicePointLabels()

            ' A label is selected only when its whole width lies between the two x corners, in
            ' either drag direction. For example, dragging from 300 back to 100 selects a label
            ' with Left 150 and Width 4, because 150 >= 100 and 154 <= 300 meet the second clause.
            For Each lbl As Label In splicePointLabels
                If Not IsNothing(lbl) Then
                    If (lbl.Left >= ziX1 AndAlso (lbl.Left + lbl.Width) <= ziX2) OrElse (lbl.Left >= ziX2 AndAlso (lbl.Left + lbl.Width) <= ziX1) Then
                        lbl.BackColor = Drawing.Color.Black
                        selectedSplicePointLabels.Add(lbl)
                    End If
                End If
            Next
            ' The first selected label takes keyboard focus, so a Delete key press reaches
            ' lblSplitLine_KeyDown with the selection in place.
            If selectedSplicePointLabels.Count > 0 Then
                selectedSplicePointLabels.Item(0).Select()
            End If
            Invalidate()
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only the moving corner changes while the button is held, and pbDuration is invalidated so
    ''' Paint redraws the rectangle.
    ''' </summary>
    Private Sub pbDuration_MouseMove(sender As Object, e As MouseEventArgs) Handles pbDuration.MouseMove
        Try
            If IsFootPedalPressed() Then
                Return
            End If
            If (Controller.IsNoncontinuousChaptersLockedDownToMerge()) Then
                Return
            End If
            If ziMouseDown Then
                ziX2 = e.X
                ziY2 = e.Y
                pbDuration.Invalidate()
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the green bar tooltip only when the cursor, converted to pnlBackground client
    ''' coordinates, is inside the show bar rectangle.
    ''' </summary>
    Private Sub pbDuration_MouseHover(sender As Object, e As EventArgs) Handles pbDuration.MouseHover
        Try

            Dim xPosInClientArea As Integer = pnlBackground.PointToClient(MousePosition).X
            Dim yPosInClientArea As Integer = pnlBackground.PointToClient(MousePosition).Y
            If (xPosInClientArea >= showBar_LEFT And xPosInClientArea <= showBar_RIGHT) And (yPosInClientArea >= showBar_TOP And yPosInClientArea <= showBar_BOTTOM) Then
                ShowToolTipGreenbar(sender, showBar_TOP)
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    Private Sub pbDuration_MouseLeave(sender As Object, e As EventArgs) Handles pbDuration.MouseLeave
        HideBalloonTooltip(GreenbarTooltip)
    End Sub

    ''' <summary>
    ''' Normalizes the rectangle so that its top-left corner takes the smaller x and y of the two
    ''' corners and its size is the absolute difference. For example, ziX1=200, ziX2=120, ziY1=10,
    ''' ziY2=30 draws at (120,10) with size 80x20.
    ''' </summary>
    Private Sub pbDuration_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pbDuration.Paint
        Try
            If ziMouseDown Then
                If ziX2 > ziX1 Then
                    If ziY2 > ziY1 Then
                        e.Graphics.DrawRectangle(ziPen, ziX1, ziY1, Math.Abs(ziX2 - ziX1), Math.Abs(ziY2 - ziY1))
                    Else
                        e.Graphics.DrawRectangle(ziPen, ziX1, ziY2, Math.Abs(ziX2 - ziX1), Math.Abs(ziY2 - ziY1))
                    End If
                Else
                    If ziY2 > ziY1 Then
                        e.Graphics.DrawRectangle(ziPen, ziX2, ziY1, Math.Abs(ziX2 - ziX1), Math.Abs(ziY2 - ziY1))
                    Else
                        e.Graphics.DrawRectangle(ziPen, ziX2, ziY2, Math.Abs(ziX2 - ziX1), Math.Abs(ziY2 - ziY1))
                    End If
                End If
                pbDuration.Invalidate()
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Moves the green bar to the next (forward=True) or previous splice label and wraps around at
    ''' either end. It pauses the player and stops the green bar timer before it reads the current
    ''' position.
    ''' </summary>
    Private Sub JumpToSplitPoint(ByVal forward As Boolean)

        If splicePointLabels.Count > 0 Then
            player.Pause()
            StopGreenbarTimer()
            Dim position As Long = player.CurrentPositionIn100NanoSec
            ' Works on a copy, so removing entries and sorting never changes
            ' arrSplicePointRefTimes. The leading entry is dropped when the orange start is not
            ' zero and the trailing entry when the orange end is not VideoDuration, which leaves
            ' the times that line up with splicePointLabels.
            Dim arrSplicePointRefTimesCpy As New List(Of Long)(arrSplicePointRefTimes)
            If (orangeBarStartPos <> 0L) Then
                arrSplicePointRefTimesCpy.RemoveAt(0)
            End If
            If (orangeBarEndPos <> VideoDuration) Then
                arrSplicePointRefTimesCpy.RemoveAt(arrSplicePointRefTimesCpy.Count - 1)
            End If
            arrSplicePointRefTimesCpy.Sort()
            ' On a miss, BinarySearch returns the bitwise complement of the insertion point. Not
            ' index is then the first larger time, and one less is the last smaller time. For
            ' example, with times {100,200,300} and position 250, BinarySearch returns -3. Forward
            ' gives index 2 (time 300) and backward gives index 1 (time 200). On an exact hit, the
            ' index steps by one.
            Dim index As Integer = arrSplicePointRefTimesCpy.BinarySearch(position)
            If forward Then
                index = IIf(index >= 0, index + 1, Not index)
            Else
                index = IIf(index >= 0, index - 1, (Not index) - 1)
            End If

            ' Wraps around: stepping back before the first label selects the last one, and
            ' stepping past the last selects the first. For example, position 350 forward gives 3,
            ' which equals Count and becomes 0.
            If index = -1 Then
                index = splicePointLabels.Count - 1
            ElseIf index = splicePointLabels.Count Then
                index = 0
            End If
            Dim splitLabel = splicePointLabels(index)
            lblSplitLine_Click(splitLabel, EventArgs.Empty)
        End If
    End Sub

    Private Sub lblSplitLine_MouseHover(sender As Object, e As EventArgs)
        Try
            CType(sender, Label).Cursor = Cursors.Hand
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Makes the clicked label the only selection and seeks the player to its time. It centers the
    ''' green button on the label, focuses showBarBtn and refreshes the time display.
    ''' </summary>
    Private Sub lblSplitLine_Click(sender As Object, e As EventArgs)
        Dim lbsSplitPoint As Label = Nothing
        Try
            ResetSelectedSplicePointLabels()

            lbsSplitPoint = CType(sender, Label)
            lbsSplitPoint.BackColor = Drawing.Color.Black
            lbsSplitPoint.Select()
            selectedSplicePointLabels.Add(lbsSplitPoint)
            ' The label's Left minus half the button's width is a Double, converted to Integer
            ' with round-half-to-even. For example, Left 210 and Width 15 give 202.5, which
            ' becomes 202.
            UpdateShowBarButtonLeftPosition(lbsSplitPoint.Left - showBarBtn.Width / 2)
            Dim index As Integer = splicePointLabels.IndexOf(lbsSplitPoint)
            ' When the orange start is past zero, arrSplicePointRefTimes holds an extra leading
            ' entry, so label index 0 reads arrSplicePointRefTimes(1).
            If (orangeBarStartPos > 0) Then index += 1
            UpdateCVPlayerCurrentPosition(arrSplicePointRefTimes(index), VideoEditButtons.GreenBarButton, False)
            LogPlayerNano(arrSplicePointRefTimes(index))
            showBarBtn.Focus()
            UpdateShowBarDisplayTime()

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Delete removes every selected label. Other keys are forwarded to showBarBtn_KeyDown after
    ''' focus moves to the green button.
    ''' </summary>
    Private Sub lblSplitLine_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyCode = Keys.Delete Then

                showBarBtn.Focus()
                ' Always taking element 0 and then removing it drains the list, and the loop ends
                ' once it is empty.
                While (selectedSplicePointLabels.Count > 0)
                    Dim lbl As Label = selectedSplicePointLabels(0)
                    RemoveASplicePointLabel(lbl)
                    selectedSplicePointLabels.Remove(lbl)

                End While
            Else
                showBarBtn.Focus()
                showBarBtn_KeyDown(showBarBtn, e)
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Double-clicking a chapter section removes that chapter, passing -1 as the second argument.
    ''' Nothing happens while noncontinuous chapters are locked for merging.
    ''' </summary>
    Private Sub SelectedSection_DoubleClick(sender As Object, e As EventArgs)
        Try
            If (Controller.IsNoncontinuousChaptersLockedDownToMerge()) Then
                Return
            End If
            RemoveSelectedChapter(CType(sender, PictureBox), -1)
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    Private Sub SelectedSection_MouseHover(sender As Object, e As EventArgs)
        ShowToolTipGreenbar(sender, showBar_TOP)
    End Sub

    Private Sub SelectedSection_MouseLeave(sender As Object, e As EventArgs)
        HideBalloonTooltip(GreenbarTooltip)
    End Sub

#End Region

    Private Sub pbInsertBreakPoint_Click(sender As Object, e As EventArgs) Handles pbInsertBreakPoint.Click
        Try
            InsertASplicePoint()
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Repainting the preview is skipped until a player exists.
    ''' </summary>
    Private Sub plPlayer_Paint(sender As Object, e As PaintEventArgs) Handles plPlayer.Paint
        Try
            If player Is Nothing Then
                Return
            End If
            RepaintPreviewPanel()
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns focus to the active edit button. Unlike pbDuration_Click, it has no foot pedal check
    ''' and does not clear the splice label selection.
    ''' </summary>
    Private Sub plPlayer_Click(sender As Object, e As EventArgs) Handles plPlayer.Click
        Try
            If editButton = VideoEditButtons.OrangeBarLeftButton Then
                btnLeftPosition.Focus()
            ElseIf editButton = VideoEditButtons.OrangeBarRightButton Then
                btnRightPosition.Focus()
            ElseIf editButton = VideoEditButtons.GreenBarButton Then
                showBarBtn.Focus()
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Puts the green button back at the fixed Left of 14 pixels, clears its time text and drops
    ''' any pending position.
    ''' </summary>
    Private Sub ResetShowBarButtonLeftPosition()
        showBarBtn.Left = 14
        showBarCurrentTimeLabel.Text = ""
        Me.greenbarLastPlayerPosition = -1
    End Sub

    ''' <summary>
    ''' Clears an auto-added splice selection once, then clamps newPos to
    ''' showBarBtn_LEFT..showBarBtn_RIGHT. For example, a value below showBarBtn_LEFT becomes
    ''' showBarBtn_LEFT. Update repaints the invalidated area at once.
    ''' </summary>
    Private Sub UpdateShowBarButtonLeftPosition(ByVal newPos As Integer)
        If selectedSplicePointAutoAdded Then
            Me.ResetSelectedSplicePointLabels()
            selectedSplicePointAutoAdded = False
        End If
        If newPos < showBarBtn_LEFT Then
            newPos = showBarBtn_LEFT
        ElseIf newPos > showBarBtn_RIGHT Then
            newPos = showBarBtn_RIGHT
        End If
        showBarBtn.Left = newPos
        Update()
    End Sub

    Private Sub orangebarPictureBox_MouseHover(sender As Object, e As EventArgs) Handles orangebarPictureBox.MouseHover
        Try
            ShowToolTipOrangebar(sender, ORANGEBARPICTUREBOX_TOP)
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    Private Sub orangebarPictureBox_MouseLeave(sender As Object, e As EventArgs) Handles orangebarPictureBox.MouseLeave
        HideBalloonTooltip(CType(sender, Control))
    End Sub

    ''' <summary>
    ''' Clicking the orange bar acts only when a metadata field (title, year, rating, source or
    ''' description) has focus. It then moves focus back to the active edit button; otherwise it
    ''' does nothing.
    ''' </summary>
    Private Sub orangebarPictureBox_Click(sender As Object, e As EventArgs) Handles orangebarPictureBox.Click
        Try
            If IsFootPedalPressed() Then
                Return
            End If
            If cmbTitle.Focused Or txtProductionYear.Focused Or cmbRating.Focused Or txtSource.Focused Or txtDescription.Focused Then
                If editButton = VideoEditButtons.OrangeBarLeftButton Then
                    btnLeftPosition.Focus()
                ElseIf editButton = VideoEditButtons.OrangeBarRightButton Then
                    btnRightPosition.Focus()
                ElseIf editButton = VideoEditButtons.GreenBarButton Then
                    showBarBtn.Focus()
                End If
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    Private Sub ResetStartAndEndTime()

    End Sub

#Region "Title Selection EPG information updating"
    ''' <summary>
    ''' Fills the orange bar range and the metadata from the chosen program.
    ''' </summary>
    Private Sub cmbTitle_SelectionChangeCommitted(sender As Object, e As EventArgs) Handles cmbTitle.SelectionChangeCommitted
        Dim programRow As EPG.ProgramRow = Nothing
        Dim dateTimeStart As Date = Nothing
        Dim dateTimeEnd As Date = Nothing

        Try
            ' blNeedSelectShow works as a one-shot skip: while it is False, this event only sets
            ' it back to True and does nothing else.
            If Not blNeedSelectShow Then
                blNeedSelectShow = True
                Return
            End If

            If player.State = PlayerState.Playing Then
                player.Pause()
            End If

            If (cmbTitle.SelectedItem Is Nothing) Then
                Return
            End If

            ' Existing splice points are cleared with ResetArrays only after the user confirms;
            ' answering No leaves everything unchanged.
            If splicePointLabels.Count > 0 Then
                If MsgBox("Changing selected program will remove current splice points. " & System.Environment.NewLine & _
                          System.Environment.NewLine & "Do you want to continue to change selected show?", MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Me.Text) = MsgBoxResult.Yes Then
                    ResetArrays()
                Else
                    Return
                End If
            End If
            If mEqTag.OBLETRA.IsDABTDevice Then
                Me.UpdateDABEPGSelection()
            Else
                programRow = CType(cmbTitle.SelectedItem, EPG.ProgramRow)

                ' The program timestamps are taken as tick counts. Subtracting orgStartTime, with
                ' both in UTC, gives an offset in 100-nanosecond units, the same units as
                ' CurrentPositionIn100NanoSec. For example, a show starting 30 minutes after
                ' orgStartTime gives 18,000,000,000.
                dateTimeStart = New Date(Convert.ToInt64(programRow.StartTimeStamp))
                dateTimeEnd = New Date(Convert.ToInt64(programRow.StopTimeStamp))

                ' The end point is set and committed before the start point. Each button's Left is
                ' scaled by position / VideoDuration, so a point halfway through the video sits at
                ' the base position plus BAR_WIDTH2 / 2.
                Me.UpdateCVPlayerCurrentPosition((dateTimeEnd.ToUniversalTime.Ticks - orgStartTime.ToUniversalTime.Ticks), VideoEditButtons.OrangeBarRightButton, False)
                btnRightPosition.Left = CInt(RIGHT_BUTTON_LEFT + BAR_WIDTH2 * player.CurrentPositionIn100NanoSec / VideoDuration)
                Me.UpdateRightDisplayControl()
                SetEndPoint(True)

                Me.UpdateCVPlayerCurrentPosition((dateTimeStart.ToUniversalTime.Ticks - orgStartTime.ToUniversalTime.Ticks), VideoEditButtons.OrangeBarLeftButton, False)
                btnLeftPosition.Left = CInt(LEFT_BUTTON_LEFT + BAR_WIDTH2 * player.CurrentPositionIn100NanoSec / VideoDuration)
                Me.UpdateLeftDisplayControl()
                SetStartPoint()


                ' FindString returns -1 when no rating matches, and setting SelectedIndex to -1
                ' clears the rating selection.
                cmbRating.SelectedIndex = cmbRating.FindString(GetRatingFromEpg(programRow.ParentalRatingDisplay))
                Dim desc As String = programRow.Description.Trim()
                ' Trim removes only whitespace, so a leading control character that survives it is
                ' stripped from both ends with Trim(c).
                If desc.Length > 0 Then
                    Dim c As Char = desc.ToCharArray()(0)
                    If Char.IsControl(c) Then
                        desc = desc.Trim(c)
                    End If
                End If

                txtDescription.Text = desc
                programRow.DisplayText = ToTitleCase(programRow.Title)
                txtSource.Text = strSubChannel & " - " & dateTimeStart.ToShortDateString() & " - " & dateTimeStart.ToShortTimeString()

                btnLeftPosition.Focus()
                ' Resets the first chapter to its default name and clears its custom-named flag.
                Controller.Media.Chapters(0).Name = "Chapter 1"
                Controller.Media.Chapters(0).CustomNamed = False
            End If

        Catch ex As Exception
            LogException(ex)

        End Try
    End Sub
#End Region

#Region "Submission"
    ''' <summary>
    ''' Validates the edit and hands the splice times, chapter flags, metadata and chapter names to
    ''' frmParent.CopySplicePoints. It stops with a message at the first failed check: no chapters,
    ''' none selected, empty title, a reserved marker in the description, or zero length.
    ''' </summary>
    Private Sub pbOK_Click(sender As Object, e As EventArgs) Handles pbOK.Click
        Application.DoEvents()
        Try

            Cursor.Current = Cursors.WaitCursor
            AutoCorrectSplitPoints()

            If arrDesiredChapters.Count = 0 Then
                MsgBox("Show hasn't been edited yet. No chapter is saved", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                Return
            End If


            Dim chapterSel As Boolean = False
            For Each Item As Boolean In arrDesiredChapters
                If Item = True Then
                    chapterSel = True
                    Exit For
                End If
            Next

            If chapterSel = False Then
                MsgBox("Please select at least one chapter.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                Return
            End If


            ' Check for valid data
            ' Data that we need to check
            '   1) title
            '   2) description

            If cmbTitle.Text.Equals(String.Empty) Then
                MsgBox("Please enter a video title.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                Return
            End If

            ' The description may not contain the literal markers "@#cr#@" or "@#d#@".
            If txtDescription.Text.Trim().IndexOf("@#cr#@", 0) <> -1 Then
                MsgBox("ElvaRia 24-7 Show Finder detected invalid text: @#cr#@ in description field.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                Return
            End If
            If txtDescription.Text.Trim().IndexOf("@#d#@", 0) <> -1 Then
                MsgBox("ElvaRia 24-7 Show Finder detected invalid text: @#d#@ in description field.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                Return
            End If
            ' Both orange positions are rounded to four decimals before they are compared, so the
            ' two ends must differ after rounding.
            If Math.Round(ToDbl(orangeBarEndPos), 4) - Math.Round(ToDbl(orangeBarStartPos), 4) = 0 Then
                MsgBox("Length of a show cannot be 0.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, Me.Text)
                Return
            End If
            Dim strRating As String = Convert.ToString(cmbRating.SelectedItem)

            ' Outside standalone mode, an empty or "Unrated" rating prompts the user. Answering
            ' Yes opens the rating list and cancels the submit, while No continues with the
            ' current rating.
            If Not Envt.Standalone Then
                If String.IsNullOrEmpty(strRating) OrElse String.Compare(strRating, "Unrated", True) = 0 Then
                    Dim msg As String = String.Format("The video rating is not classified.{0}Would you like to rate the video?", Environment.NewLine)
                    Dim result As DialogResult = System.Windows.Forms.MessageBox.Show(Me, msg, Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1)
                    If result = System.Windows.Forms.DialogResult.Yes Then
                        cmbRating.Focus()
                        cmbRating.DroppedDown = True
                        Return
                    End If
                End If
            End If


            AutoCorrectSplitPoints()
            arrSplicePointRefTimes.Sort()

            ' The array is declared with upper bound Count-1, so it has one slot per desired
            ' chapter. Each slot starts as an empty string so slots not filled by the loop below
            ' are not Nothing.
            Dim chapters(arrDesiredChapters.Count - 1) As String
            For i As Integer = 0 To chapters.Count - 1
                chapters(i) = ""
            Next

            Dim renamedChapter(arrDesiredChapters.Count - 1) As Boolean
            Dim virtualChapters() As String = New [String](arrDesiredChapters.Count - 1) {}
            For i As Integer = 0 To virtualChapters.Count - 1
                virtualChapters(i) = ""
            Next

            '设置章节信息
            For i As Integer = 0 To Controller.Media.Chapters.Count - 1
                Dim index As Integer = i
                ' When the media start time is nonzero and there is more than one slot, each media
                ' chapter is shifted one slot to the right. For example, with 3 slots, Chapters(0)
                ' lands in slot 1.
                If Not Controller.Media.StartTime.Equals(TimeSpan.Zero) AndAlso chapters.Count() <> 1 Then
                    index = i + 1
                End If
                chapters(index) = Controller.Media.Chapters(i).Name
                renamedChapter(index) = Controller.Media.Chapters(i).CustomNamed
                virtualChapters(index) = Controller.Media.Chapters(i).VirtualChapter

            Next

            If btnRightPosition.Left = RIGHT_BUTTON_RIGHT Then
                ' if the position of the last splicer is at the end, then it will NOT plus 2 seconds when the video is processed
                arrSplicePointRefTimes.Add(VideoDuration)
                ' The added closing entry carries a False chapter flag.
                arrDesiredChapters.Add(False)
            End If

            ' On success the form records that OK was used and closes; on failure it stays open.
            If (frmParent.CopySplicePoints(Me, arrSplicePointRefTimes, arrDesiredChapters, cmbTitle.Text.Trim(), txtProductionYear.Text, strRating, txtDescription.Text.Trim(), txtSource.Text.Trim(), showID, _customerName, chapters, renamedChapter, virtualChapters)) Then
                _okBtnClicked = True
                Me.Close()
            Else
                If arrSplicePointRefTimes.Count = 1 Then
                    Dim x As String = ""
                    x = arrSplicePointRefTimes(0)

                    If (x.Length = 0) Then
                        arrSplicePointRefTimes.Remove(x)
                    End If
                End If
            End If

        Catch ex As Exception
            LogException(ex)

        Finally
            ' Restores the default cursor on every exit, including each early Return.
            Cursor.Current = Cursors.Default
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Closes the form only when the user confirms with Yes; any other answer leaves it open.
    ''' </summary>
    Private Sub pbCancel_Click(sender As Object, e As EventArgs) Handles pbCancel.Click
        Try
            If (MsgBox("Closing the ElvaRia 24-7 Show Finder will clear all data which has been entered into this window." & System.Environment.NewLine & _
                       System.Environment.NewLine & "Do you want to close the Show Finder window?", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo Or MsgBoxStyle.Question, Me.Text) = MsgBoxResult.Yes) Then
                Me.Close()
                Return
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub


End Class
