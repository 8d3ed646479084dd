' Keeps the show bar's splice points, trim bounds and selected chapters in step with each other
' and with the controller's chapter list. Several parallel structures share this state.
' arrSplicePointRefTimes holds sorted cut times in 100-nanosecond units, including
' orangeBarStartPos when it is nonzero and orangeBarEndPos when it differs from VideoDuration.
' arrDesiredChapters holds one selected flag per segment, splicePointLabels holds the 1-pixel
' markers drawn on the bar, and selectedChapters holds the blue PictureBox sections. Inserting a
' point sorts it into the times, draws a marker and asks the controller to slice a chapter;
' removing one reverses this and merges chapters. ResetArrays rebuilds everything from the orange
' bar bounds, and AutoCorrectSplitPoints rebuilds the times and flags when their count disagrees
' with the markers.
Imports ElvaRia.Base.Configuration
Imports ElvaRia.WebService
Imports ElvaRia.Enumarators
Imports OBLETRA.Res
Imports CalbeVex

Imports CaptureAndConvert.VelreZa
Imports ElvaRia.Components.MediaEditor

Partial Public Class ShowFinder
    Inherits System.Windows.Forms.Form

#Region "Constants and Variables"

#End Region


#Region "Methods for User Interface"

    ''' <summary>
    ''' Moves the trim end (orangeBarEndPos) to the player position, or back to the full duration
    ''' when the player sits at the end. It returns without change when the player is closed, or
    ''' when checkSplicePoints is True and any splice marker exists, so callers pass False to move
    ''' the end even with splices present.
    ''' </summary>
    Private Sub SetEndPoint(Optional checkSplicePoints As Boolean = True)
        Try
            If selectedChapters.Count > 0 Then
            End If
            If player.State = PlayerState.Closed OrElse (checkSplicePoints AndAlso splicePointLabels.Count > 0) Then
                Return
            End If

            ' diff is in seconds. The second test also accepts a position short of the duration by
            ' MINOR_DIFFERENCE, so a player parked just before the end still counts as at the end
            ' after rounding to 4 decimals.
            Dim diff As Double = player.CurrentPosition - GetVideoDurationInSeconds()
            If Math.Round(diff, 4) = 0 OrElse Math.Round(diff + MINOR_DIFFERENCE, 4) = 0 Then
                ' The end trim entry is kept as the last element of both lists, so dropping the
                ' tails removes it and restores the untrimmed end.
                If Me.orangeBarEndPos <> Me.VideoDuration Then
                    Me.arrSplicePointRefTimes.RemoveAt(arrSplicePointRefTimes.Count - 1)
                    Me.arrDesiredChapters.RemoveAt(arrDesiredChapters.Count - 1)
                    Me.orangeBarEndPos = Me.VideoDuration
                End If
            Else
                ' When the end was untrimmed, a new end entry is appended together with an
                ' unselected flag, so both lists grow by one.
                If Me.orangeBarEndPos = Me.VideoDuration Then
                    Me.arrSplicePointRefTimes.Add(Convert.ToInt64(player.CurrentPositionIn100NanoSec))
                    Me.arrDesiredChapters.Add(False)
                    Me.orangeBarEndPos = player.CurrentPositionIn100NanoSec
                Else
                    If arrSplicePointRefTimes.Count > 0 Then
                        arrSplicePointRefTimes(arrSplicePointRefTimes.Count - 1) = player.CurrentPositionIn100NanoSec
                    End If
                    ' orangeBarEndPos must be updated before ResetArrays, which clears all splice
                    ' points and rebuilds the trim entries from the orange bar bounds.
                    Me.orangeBarEndPos = player.CurrentPositionIn100NanoSec
                    ResetArrays()
                End If
            End If
        Catch e As Exception
            LogException(e)
        End Try
    End Sub

    ''' <summary>
    ''' Applies SetEndPoint and shows the new end as local wall-clock time. orangeBarEndPos is a
    ''' tick offset added to orgStartTime in UTC before conversion, so an end of 36,000,000,000
    ''' ticks shows one hour after orgStartTime. It then passes location 268 to
    ''' InsertSelectedChapter.
    ''' </summary>
    Private Sub SetEndPointByCurrentPosition(Optional ByVal checkSplicePoints As Boolean = True)
        Try
            SetEndPoint(checkSplicePoints)
            Dim lb As DateTime = orgStartTime.ToUniversalTime().AddTicks(orangeBarEndPos).ToLocalTime
            ' "hh:mm:ss tt" formats a 12-hour clock with an AM/PM designator, applied after the
            ' ToDaylightTime adjustment.
            showBarEndTimeLabel.Text = ToDaylightTime(lb).ToString("hh:mm:ss tt")

            InsertSelectedChapter(268)
        Catch ex As Exception
            ManagerLog.RecordMessage(ex, _
                            "Error occurs while setting end point by the current position.", _
                            "{B5692EBE-F13D-441d-A329-3DE10D7D9EE5}")
        End Try
    End Sub

    ''' <summary>
    ''' Splits the segment under the show bar button at the current player position. It runs under
    ''' greenBarNavigateLock so it cannot interleave with other holders of that lock, and it refuses
    ''' when the controller has noncontinuous chapters locked for merging.
    ''' </summary>
    Private Sub InsertASplicePoint()
        SyncLock ShowFinder.greenBarNavigateLock
            ' Check for noncontinuous chapters, if they exist, do not allow manipulation
            If (Me.Controller.IsNoncontinuousChaptersLockedDownToMerge()) Then
                Return
            End If

            Try
                Dim prvDSRIndex As Integer = -1

                Dim showBarBtnMiddlePosition As Integer = GetShowBarBtnMiddlePosition()

                ' A marker within one pixel of the button already marks this spot, so no second
                ' point is added there.
                For Each spliceLabel As Label In splicePointLabels
                    If showBarBtnMiddlePosition = spliceLabel.Left _
                        Or showBarBtnMiddlePosition = spliceLabel.Left - 1 _
                        Or showBarBtnMiddlePosition = spliceLabel.Left + 1 Then
                        Return
                    End If
                Next

                ' Points are only accepted strictly inside the trimmed range, both by pixel
                ' (chapter_selection_LEFT to 532) and by time, so a cut never coincides with
                ' orangeBarStartPos or orangeBarEndPos.
                If showBarBtnMiddlePosition < chapter_selection_LEFT OrElse Math.Round(player.CurrentPosition, 4) <= Math.Round(ToDbl(orangeBarStartPos), 4) Then
                    Return
                ElseIf showBarBtnMiddlePosition > 532 OrElse Math.Round(player.CurrentPosition, 4) >= Math.Round(ToDbl(orangeBarEndPos), 4) Then
                    Return
                End If

                ' An exact duplicate time is rejected, so each time appears once in the list and
                ' the IndexOf lookups below find a single entry.
                If arrSplicePointRefTimes.Contains(player.CurrentPositionIn100NanoSec) Then Return

                ' prvDSRIndex becomes the position the new time would take in the sorted list, but
                ' only when the button lies in a selected chapter. For example, times {100, 300}
                ' and a position of 200 sort to {100, 200, 300}, giving 1. At either pixel edge,
                ' the first or last selected chapter must touch that edge to count.
                If showBarBtnMiddlePosition = chapter_selection_LEFT Then
                    If Me.selectedChapters(0).Left = chapter_selection_LEFT Then
                        Dim checkList As New ArrayList(Me.arrSplicePointRefTimes)
                        checkList.Add(player.CurrentPositionIn100NanoSec)
                        checkList.Sort()
                        prvDSRIndex = checkList.IndexOf(player.CurrentPositionIn100NanoSec)
                    End If
                ElseIf showBarBtnMiddlePosition = 532 Then
                    Dim lastSelectedChapter As PictureBox = Me.selectedChapters(Me.selectedChapters.Count - 1)
                    If lastSelectedChapter.Left + lastSelectedChapter.Width = chapter_selection_RIGHT Then
                        Dim checkList As New ArrayList(Me.arrSplicePointRefTimes)
                        checkList.Add(player.CurrentPositionIn100NanoSec)
                        checkList.Sort()
                        prvDSRIndex = checkList.IndexOf(player.CurrentPositionIn100NanoSec)
                    End If
                Else
                    For Each pbSection As PictureBox In Me.selectedChapters
                        If Not IsNothing(pbSection) AndAlso showBarBtnMiddlePosition > pbSection.Left AndAlso showBarBtnMiddlePosition < pbSection.Left + pbSection.Width Then
                            Dim checkList As New ArrayList(Me.arrSplicePointRefTimes)
                            checkList.Add(player.CurrentPositionIn100NanoSec)
                            checkList.Sort()
                            prvDSRIndex = checkList.IndexOf(player.CurrentPositionIn100NanoSec)
                            Exit For
                        End If
                    Next
                End If


                ' The player is paused while lists and controls change, and it is resumed
                ' afterwards only if it was playing on entry.
                StopOrangebarTimer()
                Dim hasPlayerBeenPausedPreviously As Boolean = False
                If player.State = PlayerState.Playing Then
                    player.Pause()
                Else
                    hasPlayerBeenPausedPreviously = True
                End If

                ' -1 means the button is not inside a selected chapter, so only the point is
                ' added; otherwise the selected section is split into two selected halves.
                If prvDSRIndex = -1 Then
                    InsertSplicePointByCurrentPositionInRefTime(player.CurrentPositionIn100NanoSec)
                Else
                    InsertSplicePointWithinSelectedSection(player.CurrentPositionIn100NanoSec, prvDSRIndex)
                End If

                ShowToolTipGreenbar(showBarBtn, showBar_TOP)


                If Not hasPlayerBeenPausedPreviously Then
                    player.Play()
                End If

            Catch ex As Exception
                LogException(ex)
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Inserts refTime into the sorted time list with a matching unselected flag at the same index,
    ''' draws its marker and asks the controller to slice the chapter containing that time. For
    ''' example, with times {100, 300}, 200 goes in at index 1, and 400 is appended once the last
    ''' index is reached without finding a larger value.
    ''' </summary>
    Private Sub InsertSplicePointByCurrentPositionInRefTime(ByVal refTime As Long)
        Try
            If Me.arrSplicePointRefTimes.Count = 0 Then
                Me.arrSplicePointRefTimes.Add(refTime)
                Me.arrDesiredChapters.Add(False)
            Else
                For i As Integer = 0 To Me.arrSplicePointRefTimes.Count - 1
                    If Me.arrSplicePointRefTimes(i) > refTime Then
                        Me.arrSplicePointRefTimes.Insert(i, refTime)
                        Me.arrDesiredChapters.Insert(i, False)
                        Exit For
                    ElseIf i = Me.arrSplicePointRefTimes.Count - 1 Then
                        Me.arrSplicePointRefTimes.Add(refTime)
                        Me.arrDesiredChapters.Add(False)
                    End If
                Next
            End If

            'Display a sprite on the timebar
            Dim labelLeft As Integer = 20 + 516.0 * (refTime - Me.orangeBarStartPos) / (Me.orangeBarEndPos - Me.orangeBarStartPos)

            ' labelLeft maps refTime linearly onto 516 pixels, starting at x 20, across the
            ' trimmed range. Start 0, end 1000 and refTime 250 give 20 + 129 = 149; the Double
            ' result is rounded when stored in the Integer.
            AddAndDrawSplicePointLabel(labelLeft)


            'To tell the ShowFinder that there is a new chapter
            Dim time As TimeSpan = TimeSpan.FromTicks(refTime)
            ' GetChapterAtTime returns a late-bound value, and only a non-negative result is used
            ' as the chapter index to slice.
            Dim info As Object = Me.Controller.GetChapterAtTime(time)
            If info >= 0 Then
                Me.Controller.SliceChapter(CInt(info), time)
            End If

        Catch ex As Exception
            Log(ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the first marker whose X equals newSpliceLabelXPos, or Nothing when none matches.
    ''' </summary>
    Private Function FoundSplicePointLabel(newSpliceLabelXPos) As Label
        For Each item As Label In splicePointLabels
            If item.Location.X = newSpliceLabelXPos Then
                Return item
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates a 1-pixel-wide marker at x newSplicePointLabelLeft on the show bar row and keeps
    ''' splicePointLabels in SplicePointLabelCompareClass order. It wires the marker's click, hover
    ''' and key handlers and makes it the selected marker.
    ''' </summary>
    Private Sub AddAndDrawSplicePointLabel(ByVal newSplicePointLabelLeft As Integer)
        Try
            If IsNothing(splicePointLabels) Then splicePointLabels = New List(Of Label)()
            Dim lb As Label = New Label

            lb.Size = New Size(1, BAR_HEIGHT)
            lb.BackColor = clrBreakPoint
            lb.FlatStyle = Windows.Forms.FlatStyle.System
            ' AutoCorrectSplitPoints counts only labels at this Top.
            lb.Location = New Point(newSplicePointLabelLeft, showBar_TOP)
            pnlBackground.Controls.Add(lb)
            lb.Show()
            lb.BringToFront()

            ' DVR Compressor splicing.  user can merge splices
            If Not splicePointLabels.Contains(lb) Then
                splicePointLabels.Add(lb)
            End If


            Dim comparer As SplicePointLabelCompareClass = New SplicePointLabelCompareClass()

            ' Other methods index splicePointLabels against arrSplicePointRefTimes, offset by one
            ' when the start is trimmed, so the list must stay in the comparer's order after each
            ' addition.
            splicePointLabels.Sort(comparer)

            AddHandler lb.Click, AddressOf lblSplitLine_Click
            AddHandler lb.MouseHover, AddressOf lblSplitLine_MouseHover
            AddHandler lb.KeyDown, AddressOf lblSplitLine_KeyDown

            ' select the splice label which user clicks. this will let  user to merge the splice points
            ResetSelectedSplicePointLabels()
            ' The new marker is drawn black, focused and recorded in selectedSplicePointLabels,
            ' and selectedSplicePointAutoAdded is set.
            lb.BackColor = Color.Black
            lb.Select()
            selectedSplicePointLabels.Add(lb)

            selectedSplicePointAutoAdded = True
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Splits the selected section holding the new point: the section is removed, the point is
    ''' inserted, and a selected chapter is re-added on each side of the new marker. dsrIndex is the
    ''' new point's index in the sorted times, as computed by InsertASplicePoint.
    ''' </summary>
    Private Sub InsertSplicePointWithinSelectedSection(ByVal playerCurrentRefPosition As Long, ByVal dsrIndex As Integer)
        Try
            Dim pbSection As PictureBox = Nothing
            ' At index 0, only a first selected section that starts at the left edge can contain
            ' the point.
            If dsrIndex = 0 Then
                If Me.selectedChapters.Count < 0 Then Exit Sub
                pbSection = Me.selectedChapters(0)
                If pbSection.Left = chapter_selection_LEFT Then
                    RemoveSelectedChapter(pbSection, -1)
                End If
            ElseIf dsrIndex > 0 Then
                ' Counting set flags from 0 through dsrIndex, starting at -1, gives the section's
                ' index in selectedChapters. For example, flags {False, True, False, True} with
                ' dsrIndex 3 count two, giving index 1. The matching section is then found by its
                ' Left.
                Dim indexWithinSelections As Integer = -1
                Dim pbLeft As Integer
                For j As Integer = 0 To dsrIndex
                    If Me.arrDesiredChapters(j) Then
                        indexWithinSelections += 1
                    End If
                Next
                pbLeft = Me.selectedChapters(indexWithinSelections).Left
                For Each pbSection In Me.selectedChapters
                    If pbSection.Left = pbLeft Then
                        RemoveSelectedChapter(pbSection, -1)
                        Exit For
                    End If
                Next
            End If
            InsertSplicePointByCurrentPositionInRefTime(playerCurrentRefPosition)
            ' The marker index equals the time index when the start is untrimmed. Otherwise the
            ' first time is orangeBarStartPos, which has no marker, so one is subtracted.
            Dim index As Integer = Me.arrSplicePointRefTimes.IndexOf(playerCurrentRefPosition)
            Dim labelLeft As Integer = -1
            If orangeBarStartPos = 0 Then
                labelLeft = Me.splicePointLabels(index).Left
            Else
                labelLeft = Me.splicePointLabels(index - 1).Left
            End If
            ' Locations one pixel left and right of the marker fall in the segments on either
            ' side, so InsertSelectedChapter recreates a section in each.
            If labelLeft >= chapter_selection_LEFT Then
                InsertSelectedChapter(labelLeft - 1)
            End If

            If labelLeft <= chapter_selection_RIGHT Then
                InsertSelectedChapter(labelLeft + 1)
            End If

        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Removes a splice marker and merges the two chapters it separated. Selected sections touching
    ''' it (ending at its x or starting one pixel after it) are removed first, and i is stepped back
    ''' after each removal because the list shrinks. i2 starts at -1, so it reaches 1 only when both
    ''' neighbours were selected; in that case one selected chapter is recreated over the merged
    ''' segment.
    ''' </summary>
    Private Sub RemoveASplicePointLabel(ByVal lb As Label)
        Try
            Dim i As Integer = 0
            Dim i2 As Integer = -1
            While i < Me.selectedChapters.Count
                Dim pbSection As PictureBox = Me.selectedChapters(i)
                If pbSection.Left = lb.Left - pbSection.Width Or pbSection.Left - 1 = lb.Left Then
                    RemoveSelectedChapter(pbSection, -1)
                    i -= 1
                    i2 += 1
                End If
                i += 1
            End While
            RemoveHandler lb.Click, AddressOf lblSplitLine_Click
            RemoveHandler lb.MouseHover, AddressOf lblSplitLine_MouseHover
            RemoveHandler lb.KeyDown, AddressOf lblSplitLine_KeyDown

            ' pos is taken before the marker leaves the list. The time index is pos, or pos + 1
            ' when the first time is orangeBarStartPos.
            Dim pos As Integer = Me.splicePointLabels.IndexOf(lb)
            If orangeBarStartPos = 0 Then
                Me.arrSplicePointRefTimes.RemoveAt(pos)
                Me.arrDesiredChapters.RemoveAt(pos)
            Else
                Me.arrSplicePointRefTimes.RemoveAt(pos + 1)
                Me.arrDesiredChapters.RemoveAt(pos + 1)
            End If

            ' Chapter pos is the segment left of the marker and chapter pos + 1 the segment right
            ' of it, matching the chapter indexing used in RemoveSelectedChapter.
            Me.Controller.MergeChapters(pos, pos + 1)

            Me.Controls.Remove(lb)

            ' reomoving from the list variable
            Me.splicePointLabels.Remove(lb)

            pnlBackground.Controls.Remove(lb)
            ' lb.Left still holds the removed marker's x, which now lies inside the merged
            ' segment; otherwise only the button tooltip is refreshed.
            If i2 = 1 Then
                InsertSelectedChapter(lb.Left)
            Else
                ShowToolTipGreenbar(showBarBtn, showBar_TOP)
            End If
        Catch ex As Exception
            Me.Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds arrSplicePointRefTimes and arrDesiredChapters when the time count no longer equals
    ''' one per marker plus one per trimmed bound. For example, with both ends trimmed and two
    ''' markers, 4 times are expected.
    ''' </summary>
    Private Sub AutoCorrectSplitPoints()
        If IsNothing(player) Then Exit Sub

        Dim res As Integer = 0

        If orangeBarStartPos <> 0 Then
            res += 1
        End If
        If orangeBarEndPos <> Me.VideoDuration Then
            res += 1
        End If
        res += Me.splicePointLabels.Count

        If Me.arrSplicePointRefTimes.Count <> res Then
            Dim splicePointRefTimes As New List(Of Long)
            If Me.orangeBarStartPos <> 0 Then
                splicePointRefTimes.Add(Me.orangeBarStartPos)
            End If
            ' Each marker's time is interpolated from its pixel offset. With start 0, end 1000, a
            ' marker 129 pixels right of showBar_LEFT and a SHOW_BAR_WIDTH of 516, it maps to 250.
            ' Only markers at showBar_TOP are used, matching the Top set in
            ' AddAndDrawSplicePointLabel.
            For Each item As Label In Me.splicePointLabels
                If item.Top = showBar_TOP Then
                    splicePointRefTimes.Add(Me.orangeBarStartPos + CLng(((Me.orangeBarEndPos - Me.orangeBarStartPos) * (item.Left - showBar_LEFT)) / SHOW_BAR_WIDTH))
                End If
            Next
            If Me.orangeBarEndPos <> Me.VideoDuration Then
                splicePointRefTimes.Add(Me.orangeBarEndPos)
            End If
            Me.arrSplicePointRefTimes = New List(Of Long)(splicePointRefTimes)

            Dim desiredChapterFlags As New List(Of Boolean)
            ' The loop runs to Count inclusive, giving one flag per segment, which is one more
            ' than the number of times. All segments start selected, and those outside a trimmed
            ' start or end are cleared; for example, three times with both ends trimmed give
            ' {False, True, True, False}.
            For i As Integer = 0 To Me.arrSplicePointRefTimes.Count
                desiredChapterFlags.Add(True)
            Next
            If Me.orangeBarStartPos <> 0 Then
                desiredChapterFlags(0) = False
            End If
            If Me.orangeBarEndPos <> Me.VideoDuration Then
                desiredChapterFlags(desiredChapterFlags.Count - 1) = False
            End If

            Me.arrDesiredChapters = New List(Of Boolean)(desiredChapterFlags)
        End If
    End Sub

    ''' <summary>
    ''' Marshals to the control's UI thread with BeginInvoke when needed. The queued call returns at
    ''' once, so the z-order change happens after this method has returned.
    ''' </summary>
    Public Sub UpdateComponentSendToBack(ByVal cmp As Control)
        If cmp.InvokeRequired Then
            cmp.BeginInvoke(New Action(Of Control)(AddressOf UpdateComponentSendToBack), New Object() {cmp})
            Exit Sub
        End If
        cmp.SendToBack()
    End Sub

    Public Sub UpdateComponentBringToFront(ByVal cmp As Control)
        If cmp.InvokeRequired Then
            cmp.BeginInvoke(New Action(Of Control)(AddressOf UpdateComponentBringToFront), New Object() {cmp})
            Exit Sub
        End If
        cmp.BringToFront()
    End Sub

    ''' <summary>
    ''' Uses the same marshalling, passing both the control and the value through BeginInvoke.
    ''' </summary>
    Public Sub UpdateComponentVisible(ByVal cmp As Control, ByVal value As Boolean)
        If cmp.InvokeRequired Then
            cmp.BeginInvoke(New Action(Of Control, Boolean)(AddressOf UpdateComponentVisible), New Object() {cmp, value})
            Exit Sub
        End If
        cmp.Visible = value
    End Sub

    ''' <summary>
    ''' Deselects a section by clearing its flag, disabling its controller chapter, detaching its
    ''' handlers and removing its PictureBox. A section at the left edge maps to chapter 0, and one
    ''' starting one pixel right of marker i maps to chapter i + 1; its flag sits one place further
    ''' along when the start is trimmed.
    ''' </summary>
    Private Sub RemoveSelectedChapter(ByVal pbSection As PictureBox, index As Integer)
        Try

            ' An edge cap is sent behind when the section touching that edge goes away.
            If pbSection.Left = chapter_selection_LEFT Then
                UpdateComponentSendToBack(showBarLeftPictureBox)
            End If

            If pbSection.Left + pbSection.Width = chapter_selection_RIGHT Then
                UpdateComponentSendToBack(showBarRightPictureBox)
            End If

            Dim offset As Integer = 0
            If Me.orangeBarStartPos = 0 Then
                offset = 0
            Else
                offset = 1
            End If

            For i As Integer = 0 To Me.splicePointLabels.Count - 1
                If pbSection.Left = chapter_selection_LEFT Then
                    Me.arrDesiredChapters(offset + i) = False
                    Me.Controller.Media.Chapters(i).Enabled = False
                    Exit For
                ElseIf pbSection.Left = Me.splicePointLabels.Item(i).Left + 1 Then
                    Me.arrDesiredChapters(offset + 1 + i) = False
                    Me.Controller.Media.Chapters(i + 1).Enabled = False
                    Exit For
                End If
            Next
            ' With no markers there is a single segment. When the flag list has only one entry and
            ' the start is trimmed, index 0 is used so that offset 1 does not run past the list.
            If Me.splicePointLabels.Count = 0 Then
                If Me.arrDesiredChapters.Count = 1 And offset = 1 Then
                    Me.arrDesiredChapters(0) = False
                Else
                    Me.arrDesiredChapters(offset) = False
                End If

                Me.Controller.Media.Chapters(0).Enabled = False
            End If


            RemoveHandler pbSection.DoubleClick, AddressOf SelectedSection_DoubleClick
            RemoveHandler pbSection.MouseHover, AddressOf SelectedSection_MouseHover
            RemoveHandler pbSection.MouseLeave, AddressOf SelectedSection_MouseLeave
            Me.selectedChapters.Remove(pbSection)

            CalbeVex.Instance().RemoveControl(pnlBackground, pbSection)
        Catch ex As Exception
            Me.Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Adds a selected section covering the segment that contains location, an x on the show bar,
    ''' then sets that segment's flag and enables its controller chapter. It returns without change
    ''' when location already lies in a selected section.
    ''' </summary>
    Private Sub InsertSelectedChapter(ByVal location As Integer)
        Try
            Dim i As Integer = 0
            Dim posOffset As Integer
            Dim arrSpLength As Integer = Me.splicePointLabels.Count
            ' With the start untrimmed, an empty flag list gets one entry so that index posOffset
            ' is valid below.
            If Me.orangeBarStartPos = 0 Then
                posOffset = 0
                If arrDesiredChapters.Count = 0 Then
                    arrDesiredChapters.Add(False)
                End If
            Else
                posOffset = 1
            End If

            For Each item As PictureBox In Me.selectedChapters
                If location >= item.Left And location < item.Left + item.Width Then
                    Return
                End If
            Next

            ' With no markers, the whole selectable range is one segment, SPLICE_POINTS_RANGE wide
            ' from chapter_selection_LEFT, and both end caps are shown.
            If Me.splicePointLabels.Count = 0 Then
                Dim pbSection As PictureBox = New PictureBox()
                pbSection.Size = New Size(SPLICE_POINTS_RANGE, BAR_HEIGHT)
                pbSection.Location = New Point(chapter_selection_LEFT, showBar_TOP)
                pbSection.BackgroundImage = My.Resources.bluebar_centre
                CalbeVex.Instance().AddControl(pnlBackground, pbSection)
                Me.selectedChapters.Add(pbSection)
                UpdateComponentVisible(showBarLeftPictureBox, True)
                UpdateComponentBringToFront(showBarLeftPictureBox)

                UpdateComponentVisible(showBarRightPictureBox, True)
                UpdateComponentBringToFront(showBarRightPictureBox)
                UpdateComponentBringToFront(showBarBtn)

                AddHandler pbSection.DoubleClick, AddressOf SelectedSection_DoubleClick
                AddHandler pbSection.MouseHover, AddressOf SelectedSection_MouseHover
                AddHandler pbSection.MouseLeave, AddressOf SelectedSection_MouseLeave

                Me.arrDesiredChapters(posOffset) = True
                Me.Controller.Media.Chapters(0).Enabled = True
                Return
            Else
                For Each item As Label In Me.splicePointLabels
                    ' Left of the first marker, the section spans from the left edge to that
                    ' marker and goes to the front of selectedChapters.
                    If i = 0 Then
                        If item.Location.X > location Then
                            Dim pbSection As PictureBox = New PictureBox()
                            pbSection.Size = New Size(item.Left - chapter_selection_LEFT, BAR_HEIGHT)
                            pbSection.Location = New Point(chapter_selection_LEFT, showBar_TOP)
                            pbSection.BackgroundImage = My.Resources.bluebar_centre
                            CalbeVex.Instance().AddControl(pnlBackground, pbSection)
                            Me.selectedChapters.Insert(0, pbSection)
                            Me.showBarLeftPictureBox.Visible = True
                            Me.showBarLeftPictureBox.BringToFront()
                            Me.showBarBtn.BringToFront()

                            AddHandler pbSection.DoubleClick, AddressOf SelectedSection_DoubleClick
                            AddHandler pbSection.MouseHover, AddressOf SelectedSection_MouseHover
                            AddHandler pbSection.MouseLeave, AddressOf SelectedSection_MouseLeave

                            Me.arrDesiredChapters(posOffset + i) = True
                            Me.Controller.Media.Chapters(0).Enabled = True
                            Exit For
                        End If
                    End If

                    ' Between markers i and i + 1, the section starts one pixel after marker i so
                    ' the marker stays visible. It is inserted before the first section further
                    ' right, keeping selectedChapters ordered by Left; the inner loop does not run
                    ' on an empty list, hence the fallback Add.
                    If i < arrSpLength - 1 Then
                        If item.Location.X <= location _
                            AndAlso Not IsNothing(splicePointLabels(i + 1)) _
                                AndAlso location < splicePointLabels(i + 1).Location.X Then
                            'Place selectedChapter on the timebar

                            Dim pbSection As PictureBox = New PictureBox()
                            pbSection.Size = New Size(splicePointLabels(i + 1).Left - (item.Left + 1), BAR_HEIGHT)
                            pbSection.Location = New Point(item.Left + 1, showBar_TOP)
                            pbSection.BackgroundImage = My.Resources.bluebar_centre
                            CalbeVex.Instance().AddControl(pnlBackground, pbSection)

                            For j As Integer = 0 To Me.selectedChapters.Count - 1
                                If Me.selectedChapters(j).Left > pbSection.Left Then
                                    Me.selectedChapters.Insert(j, pbSection)
                                    Exit For
                                ElseIf j = Me.selectedChapters.Count - 1 Then
                                    Me.selectedChapters.Add(pbSection)
                                End If
                            Next
                            If Me.selectedChapters.Count = 0 Then
                                Me.selectedChapters.Add(pbSection)
                            End If

                            Me.showBarBtn.BringToFront()
                            Me.splicePointLabels(i + 1).BringToFront()

                            AddHandler pbSection.DoubleClick, AddressOf SelectedSection_DoubleClick
                            AddHandler pbSection.MouseHover, AddressOf SelectedSection_MouseHover
                            AddHandler pbSection.MouseLeave, AddressOf SelectedSection_MouseLeave

                            Me.arrDesiredChapters(posOffset + 1 + i) = True
                            Me.Controller.Media.Chapters(i + 1).Enabled = True
                            Exit For
                        End If
                    End If

                    ' Right of the last marker, the section runs to chapter_selection_RIGHT and is
                    ' appended, since no section can lie further right.
                    If i = arrSpLength - 1 Then
                        If item.Left <= location Then
                            Dim pbSection As PictureBox = New PictureBox()
                            pbSection.Location = New Point(item.Left + 1, showBar_TOP)
                            pbSection.Size = New Size(chapter_selection_RIGHT - pbSection.Left, BAR_HEIGHT)
                            pbSection.BackgroundImage = My.Resources.bluebar_centre
                            Me.selectedChapters.Add(pbSection)
                            CalbeVex.Instance().AddControl(pnlBackground, pbSection)
                            Me.showBarRightPictureBox.Visible = True
                            Me.showBarRightPictureBox.BringToFront()
                            Me.showBarBtn.BringToFront()

                            AddHandler pbSection.DoubleClick, AddressOf SelectedSection_DoubleClick
                            AddHandler pbSection.MouseHover, AddressOf SelectedSection_MouseHover
                            AddHandler pbSection.MouseLeave, AddressOf SelectedSection_MouseLeave

                            Me.arrDesiredChapters(posOffset + 1 + i) = True
                            Me.Controller.Media.Chapters(i + 1).Enabled = True
                            Exit For
                        End If
                    End If

                    i += 1
                Next

            End If

            ' Markers are raised above the new sections so they stay visible.
            For Each item As Label In Me.splicePointLabels
                UpdateComponentBringToFront(item)
            Next

            CalbeVex.Instance().UpdateComponentRefresh(Me)
        Catch ex As Exception
            Me.Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Walks back from index to 0 and returns the first non-Nothing marker, or Nothing if none is
    ''' found. index must be below splicePointLabels.Count.
    ''' </summary>
    Private Function GetLeftNearestSplicePoint(ByVal index As Integer) As Label
        For i As Integer = index To 0 Step -1
            If Not IsNothing(Me.splicePointLabels(i)) Then Return Me.splicePointLabels(i)
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Clears all selections and splice points, rebuilds the trim entries from the orange bar
    ''' bounds, and selects a section again. Each RemoveSelectedChapter and RemoveASplicePointLabel
    ''' call takes its item out of the list, which is what ends the While loops. Removing markers
    ''' also merges the controller's chapters back together.
    ''' </summary>
    Private Sub ResetArrays()
        Try
            While Me.selectedChapters.Count > 0
                RemoveSelectedChapter(Me.selectedChapters(0), -1)
            End While
            Me.selectedChapters.Clear()

            While Me.splicePointLabels.Count > 0
                RemoveASplicePointLabel(Me.splicePointLabels(0))
            End While
            Me.splicePointLabels.Clear()

            Me.selectedSplicePointLabels.Clear()
            Me.arrSplicePointRefTimes.Clear()
            Me.arrDesiredChapters.Clear()
            ' The flag list restarts with one entry and gains one per trim time, so it stays one
            ' longer than the time list. For example, with both ends trimmed, times {start, end}
            ' pair with flags {False, False, False}.
            Me.arrDesiredChapters.Add(False)

            If Me.orangeBarStartPos <> 0 Then
                Me.arrSplicePointRefTimes.Add(Me.orangeBarStartPos)
                Me.arrDesiredChapters.Add(False)
            End If
            If Me.orangeBarEndPos <> Me.VideoDuration Then
                Me.arrSplicePointRefTimes.Add(Me.orangeBarEndPos)
                Me.arrDesiredChapters.Add(False)
            End If


            ' Location 268 is passed to InsertSelectedChapter to restore a selected section, and
            ' then the button position is reset.
            InsertSelectedChapter(268)
            ResetShowBarButtonLeftPosition()
        Catch ex As Exception
            Me.Log(ex.ToString)
        End Try
    End Sub

#End Region

End Class
