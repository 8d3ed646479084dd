' Drives the trimming controls of the ShowFinder form. An orange bar has a left button and a right
' button that mark where the show starts and ends in the recording, and a green show bar has one
' button for the playhead between those two marks. Each navigation method clamps a requested
' position, seeks the player through UpdateCVPlayerCurrentPosition and places its button in
' proportion to VideoDuration. It then refreshes the time labels and writes the start or end into
' Controller.Media and its first chapter. The shared editButton decides which bar play/pause, end
' of movie and the timers act on, and orangeBarStartPos and orangeBarEndPos bound the green bar.
' The title combo box is filled either with hourly slots or with guide rows clipped to the
' recording, and positions are 100-ns ticks offset from orgStartTime.
Imports System
Imports System.Threading
Imports System.Drawing.Drawing2D
Imports ElvaRia.Components.FFMPEG
Imports CaptureAndConvert.VelreZa
Imports CaptureAndConvert.Sys
Imports ElvaRia.Components.Upload
Imports ElvaRia.Components.ProfileManager
Imports ElvaRia.Components.CommonFolder
Imports CaptureAndConvert.Upload
Imports ElvaRia.Components.DVRUtility
Imports System.Collections.Generic
Imports CaptureAndConvert
Imports OBLETRA.VideoEditHelper
Imports Lucene.Net.Documents
Imports ElvaRia.Base.UI
Imports ElvaRia.Base.UI.Controls
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.MediaEditor.Current
Imports ElvaRia.Components.MediaEditor.UI.Events
Imports ZalroNex
Imports ElvaRia.Base.UI.Forms

Partial Public Class ShowFinder
    Inherits System.Windows.Forms.Form

#Region "Window Position"

#End Region
#Region "Members"

    'Use the following 3 arraylists for chapter creation from ShowFinder

#Region "Navigation Icon Rotation paras"

#End Region

#End Region
#Region "Controls"

#End Region
#Region "Player Events"
    '******************************************************** 
    'Purpose:   Play/Pause button click  
    '********************************************************
    Private Sub PlayerToggleStateChange(Optional ByVal showIcon As Boolean = True)
        ' Toggles between play and pause for whichever bar editButton names. Frame set 9 is the
        ' pause icon and 8 is the play icon. In the pause branch the icon fade always runs,
        ' whatever showIcon is.
        Try
            If player.State = PlayerState.Playing Then  'current state - play
                currentFrames = CType(navigateFrameList.Item(9), Bitmap())
                ResetNavigationIconsPosition()
                imageIndex = 0
                fadedIn = False
                StartFadeinTimer()

                player.Pause()
                If editButton = VideoEditButtons.OrangeBarLeftButton Then
                    StopOrangebarTimer()
                    ' Pausing while the left button is active commits the current position as the
                    ' start, and pausing on the right button commits it as the end.
                    SetStartPoint()

                    'The Timer should be disabled when PlayerState is paused
                ElseIf editButton = VideoEditButtons.OrangeBarRightButton Then
                    StopOrangebarTimer()
                    SetEndPoint(True)
                ElseIf editButton = VideoEditButtons.GreenBarButton Then
                    StopGreenbarTimer()
                End If
            Else
                If showIcon Then
                    currentFrames = CType(navigateFrameList.Item(9), Bitmap())
                End If

                ' Play is refused once the playhead is at or past its limit. For the left button
                ' the limit is the end mark, for the right button it is VideoDuration, and for the
                ' green button the playhead must lie in [orangeBarStartPos, orangeBarEndPos). In
                ' each refused case the method returns before Play, so no timer starts.
                If editButton = VideoEditButtons.OrangeBarLeftButton Then
                    If player.CurrentPositionIn100NanoSec >= orangeBarEndPos Then
                        Return
                    End If
                ElseIf editButton = VideoEditButtons.OrangeBarRightButton Then
                    If player.CurrentPositionIn100NanoSec >= VideoDuration Then
                        Return
                    End If
                ElseIf editButton = VideoEditButtons.GreenBarButton Then
                    If player.CurrentPositionIn100NanoSec < orangeBarStartPos Or player.CurrentPositionIn100NanoSec >= orangeBarEndPos Then
                        Return
                    End If
                    StopOrangebarTimer()
                End If

                If showIcon Then
                    currentFrames = CType(navigateFrameList.Item(8), Bitmap())
                    ResetNavigationIconsPosition()
                    imageIndex = 0
                    fadedIn = False
                    StartFadeinTimer()
                End If

                player.Play()
                ' cntAction is recorded only if the player really reports Playing after Play is
                ' called.
                If player.State = PlayerState.Playing Then
                    cntAction = CurrentAction.PlayVideo
                End If

                ' Both orange buttons drive the orange timer. Every other editButton value, not
                ' only the green button, stops the orange timer and starts the green one.
                If editButton = VideoEditButtons.OrangeBarLeftButton OrElse editButton = VideoEditButtons.OrangeBarRightButton Then
                    ResetShowBarButtonLeftPosition()
                    StartOrangebarTimer()
                Else
                    StopOrangebarTimer()
                    StartGreenbarTimer()
                End If
            End If
        Catch ex As Exception
            Log(ex.Message)
        End Try
    End Sub
    '******************************************************** 
    'Purpose:   Player Movie End.  
    '********************************************************
    Private Sub MovieEnd()
        ' Runs once playback reaches the end. It stops both bar timers and then pins the active
        ' button to the matching boundary, so the playhead and the marks agree.
        Log("MovieEnd...")

        StopOrangebarTimer()
        StopGreenbarTimer()

        cntAction = CurrentAction.None
        If editButton = VideoEditButtons.OrangeBarRightButton Then
            player.Pause() 'pause to get the exact current position

            ' Seeks to VideoDuration itself, so the right button lands at RIGHT_BUTTON_LEFT +
            ' BAR_WIDTH2, the far end of the bar.
            UpdateCVPlayerCurrentPosition(VideoDuration, VideoEditButtons.OrangeBarRightButton, False)

            Log("Movie End: " & player.State.ToString & " - " & player.CurrentPosition & ", duration: " & GetVideoDurationInSeconds() & ", durationInRef: " & VideoDuration)
            btnRightPosition.Left = CInt(RIGHT_BUTTON_LEFT + (BAR_WIDTH2 * player.CurrentPositionIn100NanoSec) / VideoDuration)

            UpdateRightDisplayControl()
            SetEndPoint(True)

        ElseIf editButton = VideoEditButtons.OrangeBarLeftButton Then
            player.Pause() 'pause to get the exact current position

            UpdateCVPlayerCurrentPosition(0, VideoEditButtons.OrangeBarLeftButton, False)

            ' For the left button, playback has reached the start of the recording. The start mark
            ' is reset to 0, and the splice and chapter lists are rebuilt with a single flag that
            ' is True when any chapters are selected.
            btnLeftPosition.Left = 14
            UpdateLeftDisplayControl()


            arrSplicePointRefTimes.Clear()
            arrDesiredChapters.Clear()
            arrDesiredChapters.Add(selectedChapters.Count <> 0)
            orangeBarStartPos = 0
            SetStartPoint()
        ElseIf editButton = VideoEditButtons.GreenBarButton Then
            player.Pause() 'pause to get the exact current position
            ' On the green bar, playback is sent back to the start mark instead of being left at
            ' the end.
            UpdateCVPlayerCurrentPosition(orangeBarStartPos, VideoEditButtons.GreenBarButton, False)

            ResetShowBarButtonLeftPosition()
        End If

        ' This final Pause also covers the case where editButton matches none of the three
        ' buttons.
        player.Pause()
    End Sub
    '******************************************************** 
    'Purpose:   Event handler for the EventNotify in player  
    '********************************************************
    Private Sub EventHandler(ByVal evCode As Integer, ByVal param1 As Integer, ByVal param2 As Integer)
        Try
            ' Only EC_COMPLETE is handled, and every other event code is ignored.
            If evCode = Constants.EC_COMPLETE Then
                ' MovieEnd touches controls, so it runs on the UI
                ' thread through BeginInvoke. It runs only when the position reads 0. Otherwise
                ' pausing is enough to hold the position at the end.
                If player.CurrentPositionIn100NanoSec = 0 Then 'EC_COMPLETE is returned from player while it's running
                    Me.BeginInvoke(DirectCast(AddressOf Me.MovieEnd, MethodInvoker), New Object() {Me})
                Else
                    player.Pause()
                End If
            End If
        Catch ex As ThreadAbortException
            'do nothing on abort
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
#End Region
#Region "Bar button Navigation"
    ''' <summary>
    ''' Moves the start mark. newValue is a tick offset from the current position, or an absolute
    ''' tick position when isRelativeToCurrentPos is False. Only relative steps start the icon fade.
    ''' </summary>
    Private Sub NavigateOnOrangebarLeft(ByVal newValue As Long, Optional ByVal isRelativeToCurrentPos As Boolean = True)
        Try
            Dim CurrentPlayerState As PlayerState = player.State

            ResetNavigationIconsPosition()
            imageIndex = 0
            fadedIn = False
            If isRelativeToCurrentPos Then
                StartFadeinTimer()
            End If
            ' ButtonClicked shows which button is moving only while this method runs, because the
            ' Finally block always resets it.
            ButtonClicked = ButtonClickStatus.LeftButtonClicked

            Dim posLeft As Long = player.CurrentPositionIn100NanoSec + newValue
            If Not isRelativeToCurrentPos Then
                posLeft = newValue
            End If

            ' The start is clamped to [0, orangeBarEndPos]. For example, a relative step of -10 s
            ' taken at 5 s gives -5 s, which becomes 0.
            If posLeft < 0 Then
                posLeft = 0
            ElseIf posLeft > orangeBarEndPos Then
                posLeft = orangeBarEndPos
            End If

            UpdateCVPlayerCurrentPosition(posLeft, VideoEditButtons.OrangeBarLeftButton, False)
            ' Pixel position = LEFT_BUTTON_LEFT + BAR_WIDTH2 × position / VideoDuration. If
            ' BAR_WIDTH2 were 500 and the position a quarter of the duration, the button would sit
            ' 125 px right of LEFT_BUTTON_LEFT. The position used is read back from the player
            ' after the seek.
            btnLeftPosition.Left = CInt(LEFT_BUTTON_LEFT + (BAR_WIDTH2 * player.CurrentPositionIn100NanoSec) / VideoDuration)
            UpdateLeftDisplayControl()

            ' The start point and chapter are committed only when the player is not playing after
            ' the seek.
            If player.State <> PlayerState.Playing Then
                SetStartPoint()
                InsertSelectedChapter(268)
            End If
            ' This uses the state captured before the seek, so playback that was running is handed
            ' back to PlayerToggleStateChange.
            If CurrentPlayerState = PlayerState.Playing Then
                PlayerToggleStateChange(False)
            End If
            Me.Update()
        Catch ex As Exception
            LogException(ex)
        Finally
            ButtonClicked = ButtonClickStatus.NoneButtonClicked
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of NavigateOnOrangebarLeft for the end mark. It uses the same relative or absolute
    ''' newValue and the same ButtonClicked handling.
    ''' </summary>
    Private Sub NavigateOnOrangebarRight(ByVal newValue As Long, Optional ByVal isRelativeToCurrentPos As Boolean = True)
        Try
            Dim CurrentPlayerState As PlayerState = player.State

            ResetNavigationIconsPosition()
            imageIndex = 0
            fadedIn = False
            If isRelativeToCurrentPos Then
                StartFadeinTimer()
            End If
            ButtonClicked = ButtonClickStatus.RightButtonClicked

            Dim posRight As Long = player.CurrentPositionIn100NanoSec + newValue
            If Not isRelativeToCurrentPos Then
                posRight = newValue
            End If

            ' The end is clamped to [orangeBarStartPos, VideoDuration], so it can never move
            ' before the current start mark.
            If posRight < orangeBarStartPos Then
                posRight = orangeBarStartPos
            ElseIf posRight > VideoDuration Then
                posRight = VideoDuration
            End If

            UpdateCVPlayerCurrentPosition(posRight, VideoEditButtons.OrangeBarRightButton, False)
            btnRightPosition.Left = CInt(RIGHT_BUTTON_LEFT + (BAR_WIDTH2 * player.CurrentPositionIn100NanoSec) / VideoDuration)
            UpdateRightDisplayControl()

            ' The end point is committed with SetEndPoint(True) and the chapter is inserted only
            ' when the player is not playing after the seek.
            If player.State <> PlayerState.Playing Then
                SetEndPoint(True)
                InsertSelectedChapter(268)
            End If
            If CurrentPlayerState = PlayerState.Playing Then
                PlayerToggleStateChange(False)
            End If
            Me.Update()
        Catch ex As Exception
            LogException(ex)
        Finally
            ButtonClicked = ButtonClickStatus.NoneButtonClicked
        End Try
    End Sub

    ''' <summary>
    ''' Moves the green playhead inside the orange selection. The SyncLock on greenBarNavigateLock
    ''' keeps concurrent calls from interleaving their seek and button placement. Unlike the orange
    ''' methods, it neither sets ButtonClicked nor calls Me.Update.
    ''' </summary>
    Private Sub NavigateOnGreenbar(ByVal newValue As Long, Optional ByVal isRelativeToCurrentPos As Boolean = True)
        SyncLock greenBarNavigateLock
            Try
                Dim CurrentPlayerState As PlayerState = player.State

                ResetNavigationIconsPosition()
                imageIndex = 0
                fadedIn = False
                If isRelativeToCurrentPos Then
                    StartFadeinTimer()
                End If

                Dim posCur As Long = player.CurrentPositionIn100NanoSec + newValue
                If Not isRelativeToCurrentPos Then
                    posCur = newValue
                End If

                ' The playhead is clamped to [orangeBarStartPos, orangeBarEndPos].
                If posCur < orangeBarStartPos Then
                    posCur = orangeBarStartPos
                ElseIf posCur > orangeBarEndPos Then
                    posCur = orangeBarEndPos
                End If

                UpdateCVPlayerCurrentPosition(posCur, VideoEditButtons.GreenBarButton, False)

                Dim leftPos As Integer
                ' Maps the position within the selection onto SHOW_BAR_WIDTH, then subtracts half
                ' the button width so the button is centred on that point. A playhead halfway
                ' between the marks puts the button centre at showBar_LEFT + SHOW_BAR_WIDTH / 2.
                ' When both marks are equal, the branch avoids dividing by zero and parks the
                ' button at the bar's left edge.
                If orangeBarStartPos <> orangeBarEndPos Then
                    leftPos = CInt(showBar_LEFT + (SHOW_BAR_WIDTH * (player.CurrentPositionIn100NanoSec - orangeBarStartPos)) / (orangeBarEndPos - orangeBarStartPos) - showBarBtn.Width / 2)
                Else
                    leftPos = CInt(showBar_LEFT - showBarBtn.Width / 2)
                End If

                UpdateShowBarButtonLeftPosition(leftPos)
                UpdateShowBarDisplayTime()
                If CurrentPlayerState = PlayerState.Playing Then
                    PlayerToggleStateChange(False)
                End If
            Catch ex As Exception
                LogException(ex)
            End Try
        End SyncLock
    End Sub

    ''' <summary>
    ''' Returns True when there are no splice points, so the caller may move the start. When splice
    ''' points exist it asks the user first. It returns False for both answers, so the move that
    ''' raised the prompt is not carried out in this call.
    ''' </summary>
    Private Function CheckSplicePointsBeforeLeftMoving() As Boolean
        Try
            If splicePointLabels.Count > 0 Then
                If MsgBox("Changing the start time of the show will remove current splice points." & vbCrLf & vbCrLf _
               & "Do you want to continue to change the start time?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, Text) = MsgBoxResult.Yes Then
                    If player.State = PlayerState.Playing Then
                        player.Pause()
                    End If
                    ' On Yes, the player is paused and seeked back to the current start mark, so
                    ' the left button stays put while the splice data, the green button and the
                    ' green timer are reset.
                    UpdateCVPlayerCurrentPosition(orangeBarStartPos, VideoEditButtons.OrangeBarLeftButton, False)
                    ResetShowBarButtonLeftPosition()
                    StopGreenbarTimer()
                    ResetArrays()
                    ' When only one chapter remains, it goes back to its default state: enabled,
                    ' not custom-named, and with an empty VirtualChapter.
                    If Controller.Media.Chapters.Count = 1 Then
                        Controller.Media.Chapters(0).Enabled = True
                        Controller.Media.Chapters(0).CustomNamed = False
                        Controller.Media.Chapters(0).VirtualChapter = ""
                    End If
                End If
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Log(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same check as CheckSplicePointsBeforeLeftMoving, but for the end mark. On Yes it seeks back
    ''' to orangeBarEndPos.
    ''' </summary>
    Private Function CheckSplicePointsBeforeRightMoving() As Boolean
        Try
            If splicePointLabels.Count > 0 Then
                If MsgBox("Changing the end time of the show will remove current splice points." & vbCrLf & vbCrLf _
               & "Do you want to continue to change the end time?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, Text) = MsgBoxResult.Yes Then
                    If player.State = PlayerState.Playing Then
                        player.Pause()
                    End If
                    UpdateCVPlayerCurrentPosition(orangeBarEndPos, VideoEditButtons.OrangeBarRightButton, False)
                    ResetShowBarButtonLeftPosition()
                    StopGreenbarTimer()
                    ResetArrays()
                    If Controller.Media.Chapters.Count = 1 Then
                        Controller.Media.Chapters(0).Enabled = True
                        Controller.Media.Chapters(0).CustomNamed = False
                        Controller.Media.Chapters(0).VirtualChapter = ""
                    End If
                End If
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Log(ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Single entry point for the step buttons. It picks the icon frames for the step size and then
    ''' sends fSpan, as a relative offset, to the bar that veb names.
    ''' </summary>
    Private Sub NavigateOn(ByVal veb As VideoEditButtons, ByVal fSpan As Long)
        currentFrames = GetNavigationIconsList(fSpan)
        Select Case veb
            Case VideoEditButtons.OrangeBarLeftButton
                NavigateOnOrangebarLeft(fSpan, True)
            Case VideoEditButtons.OrangeBarRightButton
                NavigateOnOrangebarRight(fSpan, True)
            Case VideoEditButtons.GreenBarButton
                NavigateOnGreenbar(fSpan, True)
            ' Any other veb does nothing, although currentFrames has already been replaced above.
            Case Else

        End Select
    End Sub
    '******************************************************** 
    'Purpose:   Get Navigation Icons List based on the frameSpan   
    '********************************************************
    Private Function GetNavigationIconsList(ByVal fSpan As Long) As Bitmap()
        Dim ret As Bitmap()
        ' The tick span is divided by Constants.ONE_HUNDRED_NANO_SECS, and the quotient is
        ' compared exactly with ±0.5, ±1, ±10 and ±60. Index 0 is -60, counting up through the
        ' negative spans, then the positive spans, to index 7, which is +60. A span equal to 10
        ' times the constant therefore picks index 6. Indices 8 and 9 are reserved for the play
        ' and pause icons. Any other span leaves ret as Nothing.
        Dim spanSeconds As Double = fSpan / Constants.ONE_HUNDRED_NANO_SECS
        If spanSeconds = -60 Then
            ret = CType(navigateFrameList.Item(0), Bitmap())
        ElseIf spanSeconds = -10 Then
            ret = CType(navigateFrameList.Item(1), Bitmap())
        ElseIf spanSeconds = -1 Then
            ret = CType(navigateFrameList.Item(2), Bitmap())
        ElseIf spanSeconds = -0.5 Then
            ret = CType(navigateFrameList.Item(3), Bitmap())
        ElseIf spanSeconds = 0.5 Then
            ret = CType(navigateFrameList.Item(4), Bitmap())
        ElseIf spanSeconds = 1 Then
            ret = CType(navigateFrameList.Item(5), Bitmap())
        ElseIf spanSeconds = 10 Then
            ret = CType(navigateFrameList.Item(6), Bitmap())
        ElseIf spanSeconds = 60 Then
            ret = CType(navigateFrameList.Item(7), Bitmap())
        End If
        Return ret
    End Function
#End Region
#Region "Update Player Position"

    ''' <summary>
    ''' Applies the hourly slot selected in cmbTitle to both marks. The slot's start and stop become
    ''' tick offsets from orgStartTime, taken in UTC. The code expects the selected item to be a
    ''' DABEPGMap.
    ''' </summary>
    Private Sub UpdateDABEPGSelection()
        Dim startTime As DateTime = Nothing
        Dim endTime As DateTime = Nothing
        Dim selectedProgramme As DABEPGMap = CType(Me.cmbTitle.SelectedItem, DABEPGMap)
        startTime = selectedProgramme.EPGObj.EPGStartTime
        endTime = selectedProgramme.EPGObj.EPGStopTime

        ' The end mark is seeked, placed and committed first, and the start mark second. Each
        ' button's pixel position is computed from the player position right after its own seek.
        UpdateCVPlayerCurrentPosition((endTime.ToUniversalTime.Ticks - orgStartTime.ToUniversalTime.Ticks), VideoEditButtons.OrangeBarRightButton, False)

        btnRightPosition.Left = CInt(RIGHT_BUTTON_LEFT + (BAR_WIDTH2 * player.CurrentPositionIn100NanoSec) / VideoDuration)

        UpdateRightDisplayControl()
        SetEndPoint(True)

        UpdateCVPlayerCurrentPosition((startTime.ToUniversalTime.Ticks - orgStartTime.ToUniversalTime.Ticks), VideoEditButtons.OrangeBarLeftButton, False)
        btnLeftPosition.Left = CInt(LEFT_BUTTON_LEFT + (BAR_WIDTH2 * player.CurrentPositionIn100NanoSec) / VideoDuration)
        UpdateLeftDisplayControl()
        SetStartPoint()
        btnLeftPosition.Focus()
        ' Choosing a slot resets the first chapter to the default name "Chapter 1" and clears its
        ' custom-named flag.
        Controller.Media.Chapters(0).Name = "Chapter 1"
        Controller.Media.Chapters(0).CustomNamed = False
    End Sub

    ''' <summary>
    ''' Fills cmbTitle with hourly slots that cover the recording, up to 24 of them. The first slot
    ''' ends at the next full hour, and the last is cut off at the end of the video. For example, a
    ''' start of 14:20:15 gives the slot 14:20:15–15:00:00, followed by 15:00–16:00 and so on.
    ''' </summary>
    Private Sub LoadDABEPG()
        Dim lstEpgInfo As New List(Of DABEPGMap)
        Dim vidEndTime As DateTime = orgStartTime.AddTicks(VideoDuration)
        Dim currentStartTime As DateTime = orgStartTime
        Dim selectedDABEPG As DABEPGMap = Nothing
        Dim orgStartTimeStamp As Long
        Dim orgStopTimeStamp As Long
        For hourIndex As Integer = 1 To 24
            Dim epgInfo As New DABEPG()
            epgInfo.EPGStartTime = currentStartTime
            Dim addHours As DateTime = epgInfo.EPGStartTime.AddHours(1)
            ' AddHours keeps the minutes and seconds, so for an off-the-hour start they are
            ' truncated to snap the stop to the top of the hour. A start exactly on the hour keeps
            ' the full one-hour step.
            If currentStartTime.Minute <> 0 Or currentStartTime.Second <> 0 Then
                addHours = New DateTime(addHours.Year, addHours.Month, addHours.Day, addHours.Hour, 0, 0)
            End If
            ' Each stop is capped at vidEndTime, and the loop exits once a slot reaches it. A zero
            ' VideoDuration therefore yields one empty slot.
            epgInfo.EPGStopTime = If(DateTime.Compare(addHours, vidEndTime) > 0, vidEndTime, addHours)
            Dim epgMap As DABEPGMap = New DABEPGMap(String.Format("{0} - {1}", epgInfo.EPGStartTime.ToShortTimeString(), epgInfo.EPGStopTime.ToShortTimeString()), epgInfo)

            ' Looks for the slot that exactly matches the saved tag, and stops looking once one is
            ' found. When DesiredChapterList(0) is True the tagged range starts at StartTimeStamp
            ' itself. Otherwise it starts at the first splice point. In both cases it ends at the
            ' last splice point.
            If Not IsNothing(orgTcqTag) AndAlso IsNothing(selectedDABEPG) Then
                If orgTcqTag.SplicePointList.Count() = 0 Then
                    Log("No splice points were defined!")
                Else
                    If orgTcqTag.DesiredChapterList(0) Then
                        orgStartTimeStamp = orgTcqTag.StartTimeStamp
                        orgStopTimeStamp = orgTcqTag.StartTimeStamp + orgTcqTag.SplicePointList(orgTcqTag.SplicePointList.Count() - 1)
                    Else
                        orgStartTimeStamp = orgTcqTag.StartTimeStamp + orgTcqTag.SplicePointList(0)
                        orgStopTimeStamp = orgTcqTag.StartTimeStamp + orgTcqTag.SplicePointList(orgTcqTag.SplicePointList.Count() - 1)
                    End If
                End If

                ' A match needs both the start and stop ticks to be equal. These are compared with
                ' the slot's own Ticks, not UTC ticks. The matching slot then shows the tag's
                ' VideoTitle instead of its time range.
                If orgStartTimeStamp = epgInfo.EPGStartTime.Ticks() Then
                    If orgStopTimeStamp = epgInfo.EPGStopTime.Ticks() Then
                        selectedDABEPG = epgMap
                        epgMap.EPGDisplay = orgTcqTag.VideoTitle
                    End If
                End If
            End If

            lstEpgInfo.Add(epgMap)
            currentStartTime = epgInfo.EPGStopTime
            If currentStartTime >= vidEndTime Then
                Exit For
            End If
        Next

        ' The items are cleared and then replaced by binding the list. Each slot shows EPGDisplay
        ' and carries its DABEPG as the value.
        Me.cmbTitle.Items.Clear()
        cmbTitle.SuspendLayout()
        cmbTitle.DataSource = lstEpgInfo
        cmbTitle.DisplayMember = "EPGDisplay"
        cmbTitle.ValueMember = "EPGObj"

        If Not IsNothing(orgTcqTag) Then
            ' With a tag but no matching slot, no slot is selected, and the box text shows the
            ' saved title.
            If IsNothing(selectedDABEPG) Then
                cmbTitle.SelectedIndex = -1
            End If
            cmbTitle.Text = orgTcqTag.VideoTitle
        End If
        cmbTitle.ResumeLayout()

    End Sub
    '******************************************************** 
    'Purpose:   Populate the Combo Box title datasource  
    '********************************************************
    Private Sub LoadProgramTitles()
        ' Lists the guide programmes that overlap the recording window [orgStartTime, orgStartTime
        ' + VideoDuration]. The window is inclusive at both ends, so a programme that starts
        ' exactly at the video's end is still added.
        Dim startTime As Long = 0
        Dim endTime As Long = 0
        Try
            startTime = orgStartTime.Ticks
            endTime = orgStartTime.Ticks + VideoDuration

            Me.cmbTitle.Items.Clear()
            cmbTitle.DisplayMember = DEFAULT_TITLE_DISPLAY_MEMBER
            For Each pRow As EPG.ProgramRow In lpEpgInfo.Program
                Dim programStartTime As Long = 0
                Dim programEndTime As Long = 0
                Dim displayText As DateTime = DateTime.MinValue

                programStartTime = Convert.ToInt64(pRow.StartTimeStamp)
                programEndTime = Convert.ToInt64(pRow.StopTimeStamp)
                displayText = New DateTime(programStartTime)
                ' The display text is built from the programme's original start time, before any
                ' clipping.
                pRow.DisplayText = ToTitleCase(pRow.Title) & " - " & displayText.ToShortTimeString
                ' An overlapping programme has its timestamps clipped to the window, and these
                ' changes are written back into the row in lpEpgInfo. For a 20:00–21:00 recording,
                ' a 19:30–20:30 programme is stored as 20:00–20:30.
                If startTime <= programEndTime AndAlso endTime >= programStartTime Then
                    If startTime > programStartTime Then
                        pRow.StartTimeStamp = startTime.ToString
                    End If
                    If endTime < programEndTime Then
                        pRow.StopTimeStamp = endTime.ToString
                    End If

                    cmbTitle.Items.Add(pRow)
                End If
            Next
        Catch ex As Exception
            Log("Method: LoadProgramTitles" & vbCrLf & ex.ToString)
        End Try
    End Sub
    '******************************************************** 
    'Purpose:   Update the Title Combo Box when the seekbar got moved  
    '******************************************************** 
    Private Sub UpdateShowTitle()
        ' Selects the first title row whose [start, stop) range contains the playhead's absolute
        ' time, which is the position plus orgStartTime.Ticks.
        Dim curTime As Long = 0
        Try
            curTime = player.CurrentPositionIn100NanoSec + orgStartTime.Ticks
            For Each pRow As EPG.ProgramRow In cmbTitle.Items
                Dim programEndTime As Long = 0
                Try
                    Dim programStartTime As Long = Convert.ToInt64(pRow.StartTimeStamp)
                    programEndTime = Convert.ToInt64(pRow.StopTimeStamp)
                    If programStartTime <= curTime And programEndTime > curTime Then
                        ' blNeedSelectShow is cleared before SelectedItem is assigned, so it is
                        ' already False in any handler that the assignment raises.
                        blNeedSelectShow = False
                        cmbTitle.SelectedItem = pRow
                        Exit For
                    End If
                Catch ex As Exception
                    Log("Method: UpdateShowTitle" & vbCrLf & ex.ToString)
                End Try
            Next
        Catch ex As Exception
            Log("Method: UpdateShowTitle" & vbCrLf & ex.ToString)
        End Try
    End Sub
    '******************************************************** 
    'Purpose:   Update Confiner between the two arrow buttons  
    '******************************************************** 
    Private Sub UpdateLeftDisplayControl()
        Try
            ' The position is added in UTC and then converted back to local time. This keeps the
            ' shown clock time right even if a daylight-saving change falls inside the recording.
            Dim lpCurrentTime As DateTime = orgStartTime.ToUniversalTime.AddTicks(player.CurrentPositionIn100NanoSec).ToLocalTime
            lblOrangeBarStartTime.Text = ToDaylightTime(lpCurrentTime).ToString("hh:mm:ss tt")
            showBarStartTimeLabel.Text = lblOrangeBarStartTime.Text
            showBarCurrentTimeLabel.Text = ""

            ' The time label follows the button, but it is held between orangeBarTimeLabel_LEFT
            ' and orangeBarTimeLabel_RIGHT so it stays fully visible.
            Dim positionMiddle As Integer = Me.GetOrangeBarLeftBtnMiddlePosition
            If positionMiddle > orangeBarTimeLabel_RIGHT Then
                lblOrangeBarStartTime.Left = orangeBarTimeLabel_RIGHT
            ElseIf positionMiddle < orangeBarTimeLabel_LEFT Then
                lblOrangeBarStartTime.Left = orangeBarTimeLabel_LEFT
            Else
                lblOrangeBarStartTime.Left = btnLeftPosition.Left
            End If

            ' The start label is drawn in the lighter grey, 151, when the mark sits at either end
            ' of the recording. Otherwise it uses the darker grey, 72.
            lblOrangeBarStartTime.ForeColor = If(player.CurrentPositionIn100NanoSec = 0 OrElse player.CurrentPositionIn100NanoSec >= VideoDuration, Color.FromArgb(151, 151, 151), Color.FromArgb(72, 72, 72))
            If lblLeftCon3.Left < ORANGEBARPICTUREBOX_LEFT Then
                lblLeftCon3.Left = ORANGEBARPICTUREBOX_LEFT
            ElseIf lblLeftCon3.Left > ORANGEBARPICTUREBOX_RIGHT Then
                lblLeftCon3.Left = ORANGEBARPICTUREBOX_RIGHT
            Else
                lblLeftCon3.Left = Me.GetOrangeBarLeftBtnMiddlePosition
            End If
            ' lblLeftCon1 is stretched to span from lblLeftCon2 to lblLeftCon3, which connects the
            ' fixed connector to the one that follows the button.
            lblLeftCon1.Width = lblLeftCon3.Left - lblLeftCon2.Left

            ' Before positionMiddle becomes the orange bar's left edge, it is clamped between
            ' ORANGEBARPICTUREBOX_LEFT and half a button width past LEFT_BUTTON_RIGHT.
            If positionMiddle < ORANGEBARPICTUREBOX_LEFT Then
                positionMiddle = ORANGEBARPICTUREBOX_LEFT
            ElseIf positionMiddle > LEFT_BUTTON_RIGHT + btnLeftPosition.Width / 2 Then
                positionMiddle = CInt(LEFT_BUTTON_RIGHT + btnLeftPosition.Width / 2)
            End If

            ' The bar width is the pixel distance between the left edges of the two buttons.
            Dim orangeBarWidth As Integer = btnRightPosition.Left - btnLeftPosition.Left

            ' The orange bar is kept between MINIMUM_BTN_DISTANCE (12) and MAXIMUM_BTN_DISTANCE (516) pixels wide.
            If orangeBarWidth > MAXIMUM_BTN_DISTANCE Then
                orangeBarWidth = MAXIMUM_BTN_DISTANCE
            ElseIf orangeBarWidth < MINIMUM_BTN_DISTANCE Then
                orangeBarWidth = MINIMUM_BTN_DISTANCE
            End If

            orangebarPictureBox.Width = orangeBarWidth
            orangebarPictureBox.Left = positionMiddle

            ' The playhead, now sitting on the start mark, is written into the media model as its
            ' start time and as the first chapter's start.
            Controller.Media.StartTime = TimeSpan.FromTicks(player.CurrentPositionIn100NanoSec)
            Controller.Media.Chapters(0).StartTime = Controller.Media.StartTime
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of UpdateLeftDisplayControl for the end mark. It updates the end labels and
    ''' connectors, resizes the orange bar, and stores the end in Controller.Media and its first
    ''' chapter.
    ''' </summary>
    Private Sub UpdateRightDisplayControl()
        Try
            Dim lpCurrentTime As DateTime = orgStartTime.ToUniversalTime.AddTicks(player.CurrentPositionIn100NanoSec).ToLocalTime
            lblOrangeBarEndTimeLabel.Text = ToDaylightTime(lpCurrentTime).ToString("hh:mm:ss tt")

            showBarEndTimeLabel.Text = lblOrangeBarEndTimeLabel.Text
            showBarCurrentTimeLabel.Text = ""

            Dim positionMiddle As Integer = Me.GetOrangeBarRightBtnMiddlePosition
            If positionMiddle > orangeBarTimeLabel_RIGHT Then
                lblOrangeBarEndTimeLabel.Left = orangeBarTimeLabel_RIGHT
            ElseIf positionMiddle < orangeBarTimeLabel_LEFT Then
                lblOrangeBarEndTimeLabel.Left = orangeBarTimeLabel_LEFT
            Else
                lblOrangeBarEndTimeLabel.Left = btnRightPosition.Left
            End If

            ' The end label is greyed when the mark is at 0 or below, or at VideoDuration or
            ' beyond.
            lblOrangeBarEndTimeLabel.ForeColor = If(player.CurrentPositionIn100NanoSec >= VideoDuration OrElse player.CurrentPositionIn100NanoSec <= 0, Color.FromArgb(151, 151, 151), Color.FromArgb(72, 72, 72))

            If lblRightCon3.Left > ORANGEBARPICTUREBOX_RIGHT Then
                lblRightCon3.Left = ORANGEBARPICTUREBOX_RIGHT
            ElseIf lblRightCon3.Left < ORANGEBARPICTUREBOX_LEFT Then
                lblRightCon3.Left = ORANGEBARPICTUREBOX_LEFT
            Else
                lblRightCon3.Left = Me.GetOrangeBarRightBtnMiddlePosition
            End If
            ' lblRightCon1 spans from lblRightCon3, at the button, to lblRightCon2, so both its
            ' left edge and its width follow the button.
            lblRightCon1.Width = lblRightCon2.Left - lblRightCon3.Left
            lblRightCon1.Left = lblRightCon3.Left

            Dim orangeBarWidth As Integer = btnRightPosition.Left - btnLeftPosition.Left

            If orangeBarWidth > MAXIMUM_BTN_DISTANCE Then
                orangeBarWidth = MAXIMUM_BTN_DISTANCE
            ElseIf orangeBarWidth < MINIMUM_BTN_DISTANCE Then
                orangeBarWidth = MINIMUM_BTN_DISTANCE
            End If

            orangebarPictureBox.Width = orangeBarWidth
            ' Here the bar's left edge is taken directly from the left button's middle position,
            ' with no clamping.
            orangebarPictureBox.Left = Me.GetOrangeBarLeftBtnMiddlePosition
            Controller.Media.EndTime = TimeSpan.FromTicks(player.CurrentPositionIn100NanoSec)
            Controller.Media.Chapters(0).EndTime = Controller.Media.EndTime
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the time unchanged, so every label shows the local time computed by its caller.
    ''' </summary>
    Private Function ToDaylightTime(ByVal time As DateTime) As DateTime
        Return time
    End Function

    ''' <summary>
    ''' Shows the playhead's clock time above the green button. Like the orange labels, it is held
    ''' between showBarCurrentTimeLabel_LEFT and showBarCurrentTimeLabel_RIGHT.
    ''' </summary>
    Private Sub UpdateShowBarDisplayTime()
        Try
            Dim lpCurrentTime As DateTime = orgStartTime.ToUniversalTime.AddTicks(player.CurrentPositionIn100NanoSec).ToLocalTime
            showBarCurrentTimeLabel.Text = ToDaylightTime(lpCurrentTime).ToString("hh:mm:ss tt")

            If GetShowBarBtnMiddlePosition() > showBarCurrentTimeLabel_RIGHT Then
                showBarCurrentTimeLabel.Left = showBarCurrentTimeLabel_RIGHT
            ElseIf GetShowBarBtnMiddlePosition() < showBarCurrentTimeLabel_LEFT Then
                showBarCurrentTimeLabel.Left = showBarCurrentTimeLabel_LEFT
            Else
                showBarCurrentTimeLabel.Left = showBarBtn.Left
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub
#End Region
End Class
