''' <summary>
''' Lets a user load an AVI video into a DirectX player, mark chapter boundaries by hand or at even
''' intervals, and split the file into those chapters through AVISplitter. Boundaries are kept in
''' chapterRefTimes as sorted 100-ns tick values that begin at 0 and end at the video duration. Each
''' change to that list is followed by DisplayChapterSplits, which rebuilds the list view and the
''' orange markers over the timeline. Two timers poll the player: one highlights the chapter under
''' the playback position and refreshes the time labels, and the other places the whole-video and
''' per-chapter slider buttons, or seeks while one is being dragged. Advanced mode allows manual
''' editing, while basic mode leaves only saving enabled and splits every 300 seconds. LoadMovie has
''' to succeed before the editing, navigation and split members run, since they use player.
''' </summary>
Public Class VideoEditFormForDrDivX
    Inherits System.Windows.Forms.Form

    Private wmpVersion As String = "6"
    Private advancedMode As Boolean = True 'determines whether video segment times can be entered in advanced mode
    Private VideoArray As Array
    ''' <summary>
    ''' Boundary times as UInt64 ticks of 100 ns (seconds times 10,000,000), kept sorted ascending;
    ''' N entries describe N-1 chapters, so the two entries 0 and duration mean one chapter and no
    ''' split.
    ''' </summary>
    Private chapterRefTimes As New ArrayList 'timestamp for the key frames of the drdivx file, used for inserting accurate
    ''' <summary>
    ''' Marker labels currently placed on GroupBox2, so that RemoveSplitLabels can take them off and
    ''' dispose them before the markers are redrawn.
    ''' </summary>
    Private splitMarkers As New ArrayList
    Private avisplit As AVISplitter
    Private pf As VideoSplitProgressForm 'progress form displayed in basic mode when inserting cuts
    ''' <summary>
    ''' 50 * 1048576 gives 52,428,800 bytes.
    ''' </summary>
    Private Const DesiredChapterSize As Integer = 50 * 1048576 'currently 50 mb per chapter
    ''' <summary>
    ''' Filled with the result of the wizard SplitVideo and exposed through SplitFileList.
    ''' </summary>
    Private fileList() As String 'list of the file that are split, with location returned while splitting the file.
    Private outputLocation As String
    Private leftKeyPressed As Boolean = False 'determines whether left key is pressed in current time
    Private rightKeyPressed As Boolean = False 'determineds whether right key is pressed in current time
    Private frameRate As Double = 25 'frame playback rate of drdivx
    Private totalFrames As Double
    Private findFileAttempt As Integer = 1

    Private player As Microsoft.DirectX.AudioVideoPlayback.Video
    Private videofilename As String = ""

    ''' <summary>
    ''' True while the whole-video slider button is held down; the slider timer then seeks from the
    ''' cursor instead of following the player.
    ''' </summary>
    Private sliderDragState As Boolean = False
    ''' <summary>
    ''' Same as sliderDragState, but for the per-chapter slider button.
    ''' </summary>
    Private chapterSliderDragState As Boolean = False

    ''' <summary>
    ''' Start and end in seconds of the chapter under the playback position, set by
    ''' HighlightSelectedChapter, used to scale the chapter slider.
    ''' </summary>
    Private currentChapterStart As Double = 0
    Private currentChapterEnd As Double

    ''' <summary>
    ''' Resets the chapter list to one chapter covering the whole loaded video. Any exception makes
    ''' it try again until findFileAttempt reaches 20000. That counter is reset on each call, so
    ''' every load gets the full number of attempts.
    ''' </summary>
    Private Function OpenInputFile() As Boolean
        findFileAttempt = 1
Retry:
        Try
            Dim Totaltime As Integer = CInt(player.Duration)
            ' Until a chapter is highlighted, the chapter slider spans the whole video.
            currentChapterEnd = player.Duration
            Application.DoEvents()
            ' Replaces any earlier boundaries with just 0 and the duration, so a newly loaded file
            ' starts as a single chapter.
            ResetChapterTimesArray()

            RemoveSplitLabels()
            ListViewChapterSplitTimes.Items.Clear()
            EnableVideoEditButtons()
            DisplayChapterSplits()

        Catch ex As Exception
            If findFileAttempt < 20000 Then
                findFileAttempt += 1
                GoTo Retry
            End If

            DisableVideoEditButtons()
            Return False
        End Try

        Return True
    End Function

    Private Sub EnableVideoEditButtons()
        ButtonPreviousFrame.Enabled = True
        ButtonNextFrame.Enabled = True
        ButtonInsertSplit.Enabled = True
        ButtonAutoSplit.Enabled = True
        ButtonSaveChapters.Enabled = True
        ButtonDeleteSplit.Enabled = True

    End Sub

    Private Sub DisableVideoEditButtons()
        ButtonPreviousFrame.Enabled = False
        ButtonNextFrame.Enabled = False
        ButtonInsertSplit.Enabled = False
        ButtonAutoSplit.Enabled = False
        ButtonSaveChapters.Enabled = False
        ButtonDeleteSplit.Enabled = False
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles MyBase.Load

        ButtonInput.Focus()
        ButtonInput.Select()

        ' SplitFileList returns Nothing until a split has run.
        fileList = Nothing
        focusButton.PerformClick()
        Me.BringToFront()
        Me.Select()
    End Sub

    Private Sub ButtonInput_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles ButtonInput.Click

        LoadMovie()
        fileList = Nothing
        If advancedMode Then
            ButtonAutoSplit.Focus()
        Else
            ButtonSaveChapters.Focus()
        End If
    End Sub

    Public Function LoadMovie() As Boolean
        Return LoadMovie(Nothing)
    End Function

    ''' <summary>
    ''' A Nothing filename asks the user to pick an .avi file; cancelling returns False without
    ''' touching the current player.
    ''' </summary>
    Public Function LoadMovie(ByVal filename As String) As Boolean
        Dim dlg As OpenFileDialog = New OpenFileDialog
        If filename Is Nothing Then
            dlg.Filter = "AVI Video Files" + _
            "|*.avi;"
            If (dlg.ShowDialog <> Windows.Forms.DialogResult.OK) Then
                Me.Cursor = Cursors.Default
                Return False
            End If
            filename = dlg.FileName
        End If

        TextBoxInput.Text = filename

        Try
            ' The new player is built before the old one is disposed, so a file that fails to open
            ' leaves the previous video loaded.
            Dim newPlayer As New Microsoft.DirectX.AudioVideoPlayback.Video(filename, False)
            If Not player Is Nothing Then
                player.Dispose()
            End If
            player = newPlayer
            ' Owner makes the video render inside PlayerPanel rather than in its own window.
            player.Owner = PlayerPanel
            PlayerPanel.Size = New Size(424, 296)
            player.Play()
            videofilename = filename
        Catch ex As Exception
            MsgBox("The specified file is not of a video format supported by Window Media Player." + ControlChars.NewLine + ControlChars.NewLine + "Please ensure that this video can be displayed using Windows Media Player and try again.", MsgBoxStyle.Information, "ElvaRia Video Editor")
            Return False
        End Try

        ' Only after the chapter list is reset do the total-time labels get filled and the polling
        ' timers start.
        If OpenInputFile() Then

            Dim totalTimeText() As String = TimeNotationInArray(player.Duration)
            totalHourLabel.Text = totalTimeText(0)
            totalMinuteLabel.Text = totalTimeText(1)
            totalSecondLabel.Text = totalTimeText(2)
            UpdateMovieInfo()
            updatePlayerPositionTimer.Enabled = True
            updateSliderPositionTimer.Enabled = True
        Else
            MsgBox("The specified file is not a video file or the format is not supported", MsgBoxStyle.Information, "ElvaRia Video Editor")
            Return False
        End If

        ' Basic mode leaves only saving enabled; the chapters are then made automatically at save
        ' time.
        If Not advancedMode Then
            DisableVideoEditButtons()
            ButtonSaveChapters.Enabled = True
            ListViewChapterSplitTimes.Enabled = False
        End If

        Me.BringToFront()
        Return True
    End Function

    ''' <summary>
    ''' TopMost is set and then cleared so the progress form comes to the front once without staying
    ''' above other windows afterwards.
    ''' </summary>
    Private Sub ShowProgressForm()
        pf = New VideoSplitProgressForm
        pf.TopMost = True
        pf.Visible = True
        pf.Show()
        pf.Refresh()
        pf.TopMost = False
    End Sub

    ''' <summary>
    ''' Forwards to the progress form, so it is only valid between ShowProgressForm and the pf.Close
    ''' in SplitVideo.
    ''' </summary>
    Public Sub UpdateProgress(ByVal val As Double)
        pf.UpdateProgress(val)
    End Sub

    'take a refTime value and add it to the chapter tab
    Private Sub HighlightSelectedChapter(ByVal frame As Double)
        If ListViewChapterSplitTimes.Items.Count > 0 Then
            ' The chapter index gives the start and end used by the chapter slider.
            Dim currentChapterIndex As Integer = GetCurrentChapterAt(frame)


            'Record the current chapter start/end times
            currentChapterStart = GetChapterStart(currentChapterIndex)
            currentChapterEnd = GetChapterEnd(currentChapterIndex)

            Dim itemBackColor As System.Drawing.Color
            ' If the chapter is already highlighted, nothing is repainted; this keeps the timer
            ' from redrawing the list on every tick.
            If ListViewChapterSplitTimes.Items(currentChapterIndex).BackColor.Equals(System.Drawing.Color.Lavender) Then Exit Sub

            For Each chapterItem As ListViewItem In ListViewChapterSplitTimes.Items
                ' itemBackColor is never assigned, so every item goes back to the default (empty)
                ' color before the current one is set to Lavender.
                chapterItem.BackColor = itemBackColor
            Next

            LabelCurrentChapNameValue.Text = ListViewChapterSplitTimes.Items(currentChapterIndex).SubItems(0).Text
            ListViewChapterSplitTimes.Items(currentChapterIndex).BackColor = System.Drawing.Color.Lavender
            ListViewChapterSplitTimes.Items(currentChapterIndex).EnsureVisible()

            ' Passing -1 skips the form refresh.
            If Not frame = -1 Then
                Me.Refresh()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts the boundary at index from ticks to seconds, e.g. 3,000,000,000 becomes 300 s.
    ''' </summary>
    Private Function GetChapterStart(ByVal index As Integer) As Double
        Return CDbl(chapterRefTimes.Item(index).ToString) / 10000000
    End Function

    ''' <summary>
    ''' Reads the entry after index, so index must be at most Count - 2; the indices from
    ''' GetCurrentChapterAt meet this while the list has at least two entries.
    ''' </summary>
    Private Function GetChapterEnd(ByVal index As Integer) As Double
        Return CDbl(chapterRefTimes.Item(index + 1).ToString) / 10000000
    End Function

    'Add 1 frame to the movie when this button is clicked
    Private Sub ButtonNextFrame_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles ButtonNextFrame.Click

        ' AverageTimePerFrame is in seconds, e.g. 0.04 at 25 frames per second, so this steps one
        ' frame forward.
        player.CurrentPosition = player.CurrentPosition + player.AverageTimePerFrame
        UpdateMovieInfo()
    End Sub

    'Minus 1 frame from the movie when this button is clicked
    Private Sub ButtonPreviousFrame_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles ButtonPreviousFrame.Click

        player.CurrentPosition = player.CurrentPosition - player.AverageTimePerFrame
        UpdateMovieInfo()
    End Sub

    'Sets an end 'break' for the current chapters and places it in the listview control
    Private Sub ButtonInsertSplit_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles ButtonInsertSplit.Click

        InsertSplit()
    End Sub

    Private Sub InsertSplit()
        ' Timers are stopped so the tick handlers do not highlight or seek while the list is being
        ' changed.
        updatePlayerPositionTimer.Stop()
        updateSliderPositionTimer.Stop()

        ' The current position is converted to ticks as CULng, so the Contains test compares
        ' UInt64 against UInt64 values in the list.
        If Not chapterRefTimes.Contains(CULng(player.CurrentPosition * 10000000)) Then

            Dim wasPlaying As Boolean = False

            ' The flag ends up True only when the player was not playing, so Play is called
            ' afterwards only if playback was paused here.
            If player.Playing Then
                player.Pause()
            Else
                wasPlaying = True
            End If

            chapterRefTimes.Add(CULng(player.CurrentPosition * 10000000))
            ' Sorting keeps the ascending order that GetCurrentChapterAt and DisplayChapterSplits
            ' rely on.
            chapterRefTimes.Sort()

            DisplayChapterSplits()

            If Not wasPlaying Then
                player.Play()
            End If
        Else
            MsgBox("The video already has a break in this location. Please select another location.", MsgBoxStyle.Information, "ElvaRia Video Editor")
        End If
        updatePlayerPositionTimer.Start()
        updateSliderPositionTimer.Start()
    End Sub

    'Checks current chapters if a chapter is less than 2 frames apart
    Private Function CheckAdjacentSplits() As Boolean
        ' Any exception, such as an index outside the list, results in False.
        Try


            'Exception:  one chapter at f:0 and duration        
            If player.CurrentPosition = 0 Or player.CurrentPosition = player.Duration Then
                Return False
            End If

            Dim nextSplit As Double = CDbl(chapterRefTimes.Item(chapterRefTimes.IndexOf(player.CurrentPosition) + 1).ToString)
            Dim prevSplit As Double = CDbl(chapterRefTimes.Item(chapterRefTimes.IndexOf(player.CurrentPosition) - 1).ToString)
            Dim currentSplit As Double = CDbl(chapterRefTimes.Item(chapterRefTimes.IndexOf(player.CurrentPosition)).ToString)

            'Check if there is less than 0.5 of a second between the inserted break and another video break
            If currentSplit + 0.5 > nextSplit Or currentSplit - 0.5 < prevSplit Then
                Return False
            End If

            If currentSplit = nextSplit Or nextSplit = prevSplit Then
                Return False
            End If
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the index i where boundary i is at or before the given seconds and boundary i+1 is
    ''' after them. For example, with boundaries at 0, 300 and 600 s, a time of 450 fails the loop
    ''' test for i = 0 and matches the final pair, giving 1. Times at or beyond the last boundary,
    ''' and lists with fewer than two entries, give 0.
    ''' </summary>
    Private Function GetCurrentChapterAt(ByVal frame As Double) As Integer
        If chapterRefTimes.Count <= 1 Then
            Return 0
        End If

        Dim prevRefTimeToFrame As Double

        ' The loop stops at Count - 3 because the last pair is tested separately below.
        For index As Integer = 0 To chapterRefTimes.Count - 3
            prevRefTimeToFrame = CDbl(chapterRefTimes.Item(index).ToString) / 10000000
            Dim nextChapterRefTime As Double = CDbl(chapterRefTimes.Item(index + 1).ToString) / 10000000
            If prevRefTimeToFrame <= frame And nextChapterRefTime > frame Then
                Return index
            End If
        Next

        If (CDbl(chapterRefTimes.Item(chapterRefTimes.Count - 2).ToString) / 10000000 <= frame) And (CDbl(chapterRefTimes.Item(chapterRefTimes.Count - 1).ToString) / 10000000 > frame) Then
            Return chapterRefTimes.Count - 2
        End If

        Return 0
    End Function

    'Return a formatted time notation for the given time in seconds
    Private Function TimeNotation(ByVal seconds As String) As String
        seconds = CDbl(seconds) / 10000000
        Dim hour As Integer
        Dim minute As Integer
        Dim second As Integer

        second = Fix(CDbl(seconds)) Mod 60
        minute = ((CDbl(seconds) - second) / 60) Mod 60
        hour = CInt((((CDbl(seconds) - second) / 60) - minute) / 60)

        Dim sec As String = second.ToString
        Dim min As String = minute.ToString
        Dim hr As String = hour.ToString

        Return hr.PadLeft(2, "0") + ":" + min.PadLeft(2, "0") + ":" + sec.PadLeft(2, "0")
    End Function

    ''' <summary>
    ''' Same split as TimeNotation, but the input is already in seconds and each part is returned
    ''' separately; for example, 3723 gives {"01", "02", "03"}.
    ''' </summary>
    Private Function TimeNotationInArray(ByVal seconds As String) As String()
        Dim hour As Integer
        Dim minute As Integer
        Dim second As Integer

        second = Fix(CDbl(seconds)) Mod 60
        minute = ((CDbl(seconds) - second) / 60) Mod 60
        hour = CInt((((CDbl(seconds) - second) / 60) - minute) / 60)

        Dim sec As String = second.ToString
        Dim min As String = minute.ToString
        Dim hr As String = hour.ToString

        Dim formattedTime(2) As String
        formattedTime(0) = hr.PadLeft(2, "0")
        formattedTime(1) = min.PadLeft(2, "0")
        formattedTime(2) = sec.PadLeft(2, "0")

        Return formattedTime
    End Function

    'Merges adjacent chapters
    Private Sub ButtonDeleteSplit_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles ButtonDeleteSplit.Click
        ' Merging needs at least two selected chapters that follow each other with no gap.
        If ListViewChapterSplitTimes.SelectedItems.Count <= 1 Then
            MsgBox("Select 2 or more adjacent chapters to merge", MsgBoxStyle.Information, "ElvaRia Video Editor")
            Exit Sub
        End If

        If Not CheckSelectedChapters() Then
            MsgBox("Select 2 or more adjacent chapters to merge", MsgBoxStyle.Information, "ElvaRia Video Editor")
            Exit Sub
        End If

        ' Merging chapters i to j removes the inner boundaries i+1 to j. The loop runs from high
        ' to low so the indices still to be removed do not shift. For example, selecting chapters
        ' 2 to 4 (indices 1 to 3) removes entries 3 and then 2, and DisplayChapterSplits renumbers
        ' the rest.
        For i As Integer = ListViewChapterSplitTimes.SelectedIndices(ListViewChapterSplitTimes.SelectedIndices.Count - 1) To ListViewChapterSplitTimes.SelectedIndices(0) + 1 Step -1
            chapterRefTimes.RemoveAt(ListViewChapterSplitTimes.Items(i).Index)
        Next
        DisplayChapterSplits()

    End Sub

    ''' <summary>
    ''' True when each selected index is one more than the one before, which assumes SelectedIndices
    ''' lists them in ascending order.
    ''' </summary>
    Private Function CheckSelectedChapters() As Boolean
        For i As Integer = 0 To ListViewChapterSplitTimes.SelectedIndices.Count - 2
            If ListViewChapterSplitTimes.SelectedIndices.Item(i) <> ListViewChapterSplitTimes.SelectedIndices.Item(i + 1) - 1 Then
                Return False
            End If
        Next
        Return True
    End Function

    'Displays chapter splits in the list view
    Private Sub DisplayChapterSplits()


        chapterRefTimes.Sort()
        Dim chapterIndex As Integer = 0

        ListViewChapterSplitTimes.Items.Clear()
        RemoveSplitLabels()

        ' Each chapter uses a consecutive pair of boundaries: sub-items 1 and 2 hold the raw tick
        ' values that the selection handler reads back, and sub-items 3 and 4 hold the same values
        ' as hh:mm:ss.
        Do While chapterIndex < (chapterRefTimes.Count - 1)
            ListViewChapterSplitTimes.Items.Add("Chapter " + (chapterIndex + 1).ToString)
            ListViewChapterSplitTimes.Items(chapterIndex).SubItems.Add(chapterRefTimes.Item(chapterIndex).ToString)

            ListViewChapterSplitTimes.Items(chapterIndex).SubItems.Add(chapterRefTimes.Item((chapterIndex + 1)).ToString)

            ListViewChapterSplitTimes.Items(chapterIndex).SubItems.Add(TimeNotation(chapterRefTimes.Item(chapterIndex).ToString))

            ListViewChapterSplitTimes.Items(chapterIndex).SubItems.Add(TimeNotation(chapterRefTimes.Item(chapterIndex + 1).ToString))
            ListViewChapterSplitTimes.Items(chapterIndex).Checked = True
            ' A marker is drawn at the start of each chapter, so the first one sits at time 0.
            AddSplitLabel(CDbl(chapterRefTimes.Item(chapterIndex).ToString) / 10000000)
            chapterIndex = chapterIndex + 1
        Loop
    End Sub


    Private Sub ButtonAutoSplit_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles ButtonAutoSplit.Click

        AutoInsertSplits()
        ButtonSaveChapters.Select()

    End Sub

    ''' <summary>
    ''' Reads the interval from the text boxes. Unreadable seconds become 0, unreadable minutes
    ''' become 5, and 0:00 becomes 5 minutes; for example, 2 and 30 give 150 seconds.
    ''' </summary>
    Private Sub AutoInsertSplits()
        Dim minutes As Integer = 0
        Dim seconds As Integer = 5
        Dim totalSeconds As Integer

        Try
            seconds = autoInsertSecondsTextBox.Text
        Catch ex As Exception
            autoInsertSecondsTextBox.Text = "00"
            seconds = 0
        End Try

        Try
            minutes = autoInsertMinutesTextBox.Text
        Catch ex As Exception
            autoInsertMinutesTextBox.Text = "5"
            minutes = 5
        End Try

        Try
            If minutes = 0 And seconds = 0 Then
                autoInsertMinutesTextBox.Text = "5"
                minutes = 5
            End If
        Catch ex As Exception
            autoInsertMinutesTextBox.Text = "5"
            minutes = 5
        End Try

        totalSeconds = seconds + 60 * minutes

        AutoInsertSplits(TextBoxInput.Text, totalSeconds)
    End Sub

    Private Sub AutoInsertSplits(ByVal filename As String, ByVal splitEverySeconds As Integer)
        ' A warning is shown only when manual splits exist in advanced mode, because the list is
        ' rebuilt from scratch.
        If ListViewChapterSplitTimes.Items.Count > 1 And advancedMode Then
            If MsgBox("Auto segmenting the video will delete any current chapter splits which you have already entered. Do you wish to continue?", MsgBoxStyle.Information + MsgBoxStyle.YesNo, "ElvaRia Video Editor") = MsgBoxResult.No Then Exit Sub
        End If

        ' Gives the number of chapters as round(duration / interval + 0.499), which rounds up any
        ' fraction above about 0.001. For example, 1000 s with 300 gives 3.33 + 0.499, which
        ' becomes 4 chapters of 250 s, while exactly 900 s gives 3.
        Dim division As Double = splitEverySeconds / 60

        'the total number of chapters to be created
        Dim totalSplitNum As Integer = CInt(Math.Round((0.499 + CInt(player.Duration) / 60 / division), 0))
        Dim chapterClipNum As Integer = 1

        ResetChapterTimesArray()

        RemoveSplitLabels()

        ' Adds totalSplitNum - 1 inner boundaries at equal fractions of the duration; the start
        ' and end come from ResetChapterTimesArray.
        Do While chapterClipNum < totalSplitNum
            chapterRefTimes.Add(CULng((player.Duration * 10000000) * (chapterClipNum / totalSplitNum)))
            chapterClipNum += 1
        Loop

        DisplayChapterSplits()
    End Sub

    ''' <summary>
    ''' The marker x position is 24 plus the split's fraction of the duration times 408. For
    ''' example, 150 s in a 600 s video gives 24 + 102 = 126. Any exception is swallowed, so no
    ''' marker is drawn.
    ''' </summary>
    Private Sub AddSplitLabel(ByVal splitTime As Double)
        Try
            Dim cutMarker As New Label
            cutMarker.Size = New Size(1, 22)
            cutMarker.BackColor = Drawing.Color.FromArgb(255, 255, 93, 0)
            splitMarkers.Add(cutMarker)
            GroupBox2.Controls.Add(cutMarker)
            cutMarker.Show()
            cutMarker.Refresh()
            cutMarker.BringToFront()
            'Should be 408
            cutMarker.Location = New Point(CInt((24 + ((splitTime / player.Duration) * 408))), LabelCurrentFrameFill.Location.Y - 8)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub RemoveSplitLabels()
        ' Iterates backwards so that removing an entry does not shift the ones not yet visited.
        For i As Integer = splitMarkers.Count - 1 To 0 Step -1
            GroupBox2.Controls.Remove(CType(splitMarkers(i), Label))
            CType(splitMarkers(i), Label).Dispose()
            splitMarkers.Remove(splitMarkers(i))
        Next
    End Sub

    ''' <summary>
    ''' Leaves exactly two boundaries, 0 and the duration in ticks, which is a single chapter
    ''' covering the whole video.
    ''' </summary>
    Private Sub ResetChapterTimesArray()
        chapterRefTimes.Clear()

        chapterRefTimes.Add(CULng(CStr(0)))
        chapterRefTimes.Add(Convert.ToUInt64(CStr(player.Duration * 10000000)))
    End Sub

    Private Sub UpdateMovieInfo()
        Dim currentTimeText() As String = TimeNotationInArray(player.CurrentPosition)
        currentHourLabel.Text = currentTimeText(0)
        currentMinuteLabel.Text = currentTimeText(1)
        currentSecondLabel.Text = currentTimeText(2)

        currentHourLabel.Refresh()
        currentMinuteLabel.Refresh()
        currentSecondLabel.Refresh()
    End Sub

    Private Sub ClearMovieInfo()
        LabelVideoCurTimeValue.Text = ""
        LabelVideoCurFrameValue.Text = ""
        LabelTotalTimeValue.Text = ""
    End Sub

    Private Sub ButtonSaveChapters_Click(ByVal sender As System.Object, _
    ByVal e As System.EventArgs) Handles ButtonSaveChapters.Click

        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()
        ' Timers are turned off so the tick handlers do not touch the player during splitting or
        ' after it is disposed.
        updatePlayerPositionTimer.Enabled = False
        updateSliderPositionTimer.Enabled = False

        ' Uses the chapter list as it stands in advanced mode, an automatic split in basic mode,
        ' and the folder from SplitFilesLocation. A non-Nothing result hides the form before it
        ' is closed.
        If Not SplitVideo(TextBoxInput.Text, outputLocation, Not advancedMode) Is Nothing Then
            ButtonClose.PerformClick()
        End If

        Me.Cursor = Cursors.Default
        Application.DoEvents()

        Try
            player.Stop()

        Catch ex As Exception

        End Try

        Try
            If Not player Is Nothing Then
                ' It is set to Nothing so the Closed handler does not dispose it a second time.
                player.Dispose()
                player = Nothing
            End If
        Catch ex As Exception

        End Try

        Me.Close()
        Me.Dispose()
    End Sub

    'Launches the split video dialog to split the current loaded video into separate files
    '(This is not called from Satellite)
    Public Function SplitVideo() As Boolean
        ' In basic mode the auto-split button is enabled just long enough for PerformClick to
        ' raise its click, since PerformClick does nothing on a disabled button.
        Dim dlg As FolderBrowserDialog = New FolderBrowserDialog
        dlg.Description = "Please select the folder to save the split video files to."

        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            If Not advancedMode Then
                ButtonAutoSplit.Enabled = True
                ButtonAutoSplit.PerformClick()
                ButtonAutoSplit.Enabled = False
            End If

            ' Two entries are only the start and end, so no split point has been set.
            If advancedMode And chapterRefTimes.Count <= 2 Then
                MsgBox("Please insert at least one split point in the video.", MsgBoxStyle.Information, "ElvaRia Video Editor")
                Return False
            End If

            Me.Cursor = Cursors.WaitCursor
            Me.Refresh()


            Dim startTime As Double = player.CurrentPosition


            player.Open("")
            player.Stop()
            Me.Enabled = False

        End If
        Return True
    End Function

    ''' <summary>
    ''' With chapterRefTimes empty and the list cleared, HighlightSelectedChapter does nothing until
    ''' a new file is loaded.
    ''' </summary>
    Private Sub UnloadVideo()
        TextBoxInput.Text = ""
        player.Stop()
        ListViewChapterSplitTimes.Items.Clear()
        chapterRefTimes.Clear()
        DisableVideoEditButtons()
        UpdateMovieInfo()
        Me.Cursor = Cursors.Default
    End Sub

    'Called from wizard to split video given the output location and the source filename
    Public Function SplitVideo(ByVal filename As String, ByVal location As String, ByVal autoSplit As Boolean) As String()
        ' Check to see if we need to auto insert chapter splits
        Dim startTime As Double = player.CurrentPosition

        ' Basic mode replaces the chapter list with 300-second chapters, without asking, because
        ' the overwrite prompt appears only in advanced mode.
        If autoSplit Then AutoInsertSplits(filename, 300) 'create clips with 5 min intervals

        ' The splitter gets its own copy, so chapterRefTimes is not affected by anything done to
        ' the list passed in.
        Dim arrayRefTimes As ArrayList = New ArrayList(chapterRefTimes)
        arrayRefTimes.Sort()        'Not needed, but is also checked within the sub

        ShowProgressForm()
        player.Stop()

        avisplit = New AVISplitter(location, Me)
        Dim result As String() = avisplit.SplitMovie(arrayRefTimes, filename, 25)
        ' Stored so the caller can read the produced file names through SplitFileList.
        fileList = result

        pf.Close()

        Return result
    End Function

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonClose.Click
        ' Hiding instead of closing keeps the form and its SplitFileList available to the caller.
        Me.Hide()
    End Sub

    'Sets the video time/frame position so the video player displays the current frame selected on the 
    'chapters listview
    Private Sub ListViewChapterSplitTimes_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ListViewChapterSplitTimes.SelectedIndexChanged
        Try
            If ListViewChapterSplitTimes.SelectedItems Is Nothing Then Exit Sub

            If ListViewChapterSplitTimes.SelectedItems.Count <> 1 Then Exit Sub

            ' SubItems(1) holds the chapter start in 100-ns units, converted here to
            ' seconds; e.g. 1234567890 becomes 123.456789 s.
            Dim curframe As Double = CDbl(ListViewChapterSplitTimes.SelectedItems.Item(0).SubItems(1).Text) / 10000000

            ' A start value of exactly 1 second is treated as the start of the video.
            If (curframe = 1) Then
                player.CurrentPosition = 0
            Else
                player.CurrentPosition = curframe
            End If

            ' The chapter start in seconds is passed, so the clicked chapter becomes the current
            ' one and the chapter slider is rescaled to it.
            HighlightSelectedChapter(curframe)

        Catch ex As Exception

        End Try
    End Sub

    Private Sub VideoSplitterForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
    End Sub

    ''' <summary>
    ''' Sets whether the form should be displaying in its advance or basic mode
    ''' </summary>
    ''' <value>True for advanced mode. False for basic mode</value>
    Public Property IsAdvancedMode() As Boolean

        Get
            Return advancedMode
        End Get

        Set(ByVal Value As Boolean)
            ' The flag is stored before ButtonSwitch's click is raised, so that handler sees the
            ' new value.
            advancedMode = Value
            ButtonSwitch.PerformClick()
        End Set

    End Property

    ''' <summary>
    ''' The list of files that were created from the split process
    ''' </summary>
    Public ReadOnly Property SplitFileList() As String()
        Get
            Return fileList
        End Get
    End Property

    ''' <summary>
    ''' This is the output location for the split files
    ''' </summary>
    Public Property SplitFilesLocation() As String
        Get
            Return outputLocation
        End Get

        Set(ByVal value As String)
            outputLocation = value
        End Set
    End Property

    'Testing
    Private Sub player_KeyUpEvent(ByVal sender As System.Object, ByVal e As AxMediaPlayer._MediaPlayerEvents_KeyUpEvent)
        ' Down inserts a split at the current position, the same as the form and GroupBox2 key
        ' handlers do.
        If e.keyCode = Keys.Down Then
            InsertSplit()
        End If
    End Sub

    'Testing
    Private Sub player_PositionChange(ByVal sender As System.Object, ByVal e As AxMediaPlayer._MediaPlayerEvents_PositionChangeEvent)
        ' Performs the same highlight and time-label update as the player position timer.
        HighlightSelectedChapter(player.CurrentPosition)
        Dim currentTimeText() As String = TimeNotationInArray(player.CurrentPosition)
        currentHourLabel.Text = currentTimeText(0)
        currentMinuteLabel.Text = currentTimeText(1)
        currentSecondLabel.Text = currentTimeText(2)
        currentHourLabel.Refresh()
        currentMinuteLabel.Refresh()
        currentSecondLabel.Refresh()
    End Sub

    Private Sub VideoSplitterForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Left Then
            ' Left and Right move 1% of the duration, e.g. 6 s in a 600-second video.
            player.CurrentPosition -= (player.Duration / 100)
        End If

        If e.KeyCode = Keys.Right Then
            player.CurrentPosition += (player.Duration / 100)
        End If

    End Sub

    Private Sub VideoSplitterForm_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        ' Handled on key up so that holding Down inserts only one split.
        If e.KeyCode = Keys.Down Then
            InsertSplit()
        End If
    End Sub

    Private Sub GroupBox2_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GroupBox2.KeyDown
        If e.KeyCode = Keys.Left Then
            player.CurrentPosition -= (player.Duration / 100)
        End If

        If e.KeyCode = Keys.Right Then
            player.CurrentPosition += (player.Duration / 100)
        End If
    End Sub

    Private Sub GroupBox2_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles GroupBox2.KeyUp
        If e.KeyCode = Keys.Down Then
            InsertSplit()
        End If
    End Sub

    Private Sub skipToButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles skipToButton.Click
        Try
            ' Hours, minutes and seconds are combined into seconds, e.g. 1, 2 and 3 give 3723.
            ' Non-numeric text throws and is swallowed, so the position stays where it was.
            Dim time As Double = Convert.ToDouble(skipToHourTextBox.Text) * 3600 + Convert.ToDouble(skipToMinuteTextBox.Text) * 60 + Convert.ToDouble(skipToSecondTextBox.Text)
            player.CurrentPosition = time

            Dim currentTimeText() As String = TimeNotationInArray(time)
            currentHourLabel.Text = currentTimeText(0)
            currentMinuteLabel.Text = currentTimeText(1)
            currentSecondLabel.Text = currentTimeText(2)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub updatePlayerPositionTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updatePlayerPositionTimer.Tick
        Try
            HighlightSelectedChapter(player.CurrentPosition)

            Dim currentTimeText() As String = TimeNotationInArray(player.CurrentPosition)
            currentHourLabel.Text = currentTimeText(0)
            currentMinuteLabel.Text = currentTimeText(1)
            currentSecondLabel.Text = currentTimeText(2)
        Catch ex As Exception

        End Try

        ' The repaint runs outside the Try so the labels are redrawn even when the update failed.
        currentHourLabel.Refresh()
        currentMinuteLabel.Refresh()
        currentSecondLabel.Refresh()
    End Sub

    Private Sub UpdateSlider(ByVal curPos As Double, ByVal updateEntire As Boolean, ByVal updateChapter As Boolean)

        Try
            If updateEntire Then
                ' Maps the position onto the 408-pixel track that starts at x = 20.
                Dim percentageFinished As Double = (player.CurrentPosition / player.Duration)

                If percentageFinished > 100 Then percentageFinished = 100
                If percentageFinished < 0 Then percentageFinished = 0
                '408 is the width of the dynamic progress bar, 428 is the location of the end of the progress bar
                currentPosButton.Location = New System.Drawing.Point(20 + CInt(percentageFinished * 408), currentPosButton.Location.Y)
            End If

            If updateChapter Then
                ' The position's fraction within the current chapter is clamped to 0 to 1. For
                ' example, a chapter from 300 to 600 s at 450 s gives 0.5, which becomes x = 20 +
                ' 204 = 224.
                Dim percentageFinished As Double = (curPos - currentChapterStart) / (currentChapterEnd - currentChapterStart)
                If percentageFinished > 1 Then percentageFinished = 1
                If percentageFinished < 0 Then percentageFinished = 0
                '408 is the width of the dynamic progress bar, 428 is the location of the end of the progress bar
                chapterCurrentPosButton.Location = New System.Drawing.Point(20 + CInt(percentageFinished * 408), chapterCurrentPosButton.Location.Y)
            End If


        Catch ex As Exception
        End Try
    End Sub

    'Exit from the video editor
    Private Sub cancelButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cancelButton.Click
        Me.Close()
    End Sub

    'Allow the filename textbox to be 'pressed' as enter
    Private Sub videoTitleTextBox_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            ' Enter is marked handled so the key is not processed further, then saving is
            ' triggered.
            If e.KeyChar = Chr(Keys.Enter) Then
                e.Handled = True
                ButtonSaveChapters.PerformClick()
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub skipForward5Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles skipForward5Button.Click
        Try
            ' Forward steps stop at the end, and any exception also seeks to the end.
            If player.Duration < player.CurrentPosition + CDbl(moveNumericUpDown.Value) Then
                player.CurrentPosition = player.Duration
            Else
                player.CurrentPosition = player.CurrentPosition + CDbl(moveNumericUpDown.Value)
            End If
        Catch ex As Exception
            player.CurrentPosition = player.Duration
        End Try
    End Sub

    Private Sub skipBack5Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles skipBack5Button.Click
        Try
            ' Backward steps stop at 0, and any exception also seeks to the start.
            If player.CurrentPosition - CDbl(moveNumericUpDown.Value) < 0 Then
                player.CurrentPosition = 0
            Else
                player.CurrentPosition = player.CurrentPosition - CDbl(moveNumericUpDown.Value)
            End If
        Catch ex As Exception
            player.CurrentPosition = 0
        End Try
    End Sub

    Private Sub updateSliderPositionTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updateSliderPositionTimer.Tick

        Try
            ' While one slider is dragged, it sets the player position itself and the timer
            ' updates only the other slider from that position.
            If sliderDragState Then
                MoveSlider()
                UpdateSlider(player.CurrentPosition, False, True)
            ElseIf chapterSliderDragState Then
                MoveChapterSlider()
                UpdateSlider(player.CurrentPosition, True, False)
            Else
                UpdateSlider(player.CurrentPosition, True, True)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub MoveSlider()
        'get location
        Dim x As Integer = System.Windows.Forms.Cursor.Position.X
        Dim screenx As Integer = Me.Location.X
        ' Turns the cursor's screen x into an x within GroupBox2, which is then clamped to the
        ' track from 20 to 428.
        Dim tempPos As Integer = x - screenx - GroupBox2.Location.X - 4

        If tempPos > 428 Then
            tempPos = 428
        ElseIf tempPos < 20 Then
            tempPos = 20
        End If

        currentPosButton.Location = New System.Drawing.Point(tempPos, currentPosButton.Location.Y)

        ' The track position becomes a time; for example, x = 224 is (224 - 20)/408 = 0.5 of the
        ' duration.
        player.CurrentPosition = ((tempPos - 20) / 408) * player.Duration
    End Sub

    Public Sub MoveChapterSlider()
        'get location
        Dim x As Integer = System.Windows.Forms.Cursor.Position.X
        Dim screenx As Integer = Me.Location.X
        Dim tempPos As Integer = x - screenx - GroupBox2.Location.X - 4

        If tempPos > 428 Then
            tempPos = 428
        ElseIf tempPos < 20 Then
            tempPos = 20
        End If

        chapterCurrentPosButton.Location = New System.Drawing.Point(tempPos, chapterCurrentPosButton.Location.Y)
        Dim tempDuration As Double = currentChapterEnd - currentChapterStart
        ' Same mapping as MoveSlider, but scaled to the current chapter. For example, x = 224 in a
        ' chapter from 300 to 600 s seeks to 450 s.
        player.CurrentPosition = currentChapterStart + (((tempPos - 20) / 408) * tempDuration)
    End Sub

    Private Sub currentPosButton_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles currentPosButton.MouseDown
        ' Playback pauses while dragging so the timer does not fight the drag.
        player.Pause()
        sliderDragState = True
        Console.WriteLine("MOUSE DOWN")

    End Sub

    Private Sub currentPosButton_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles currentPosButton.MouseUp
        ' The toggle shows "Pause" while playing, so playback resumes only if it was running
        ' before the drag.
        If stateToggleButton.Text = "Pause" Then
            player.Play()
        End If
        sliderDragState = False
        Console.WriteLine("MOUSE UP")
    End Sub

    Private Sub chapterCurrentPosButton_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chapterCurrentPosButton.MouseDown
        player.Pause()
        chapterSliderDragState = True
    End Sub

    Private Sub chapterCurrentPosButton_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles chapterCurrentPosButton.MouseUp
        If stateToggleButton.Text = "Pause" Then
            player.Play()
        End If
        chapterSliderDragState = False
    End Sub

    Private Sub LabelCurrentFrameFill_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LabelCurrentFrameFill.Click
        MoveSlider()
    End Sub

    Private Sub ChapterLabelCurrentFrameFill_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChapterLabelCurrentFrameFill.Click
        MoveChapterSlider()
    End Sub

    Private Sub stateToggleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles stateToggleButton.Click
        ' The button text always names the action the next click will take.
        If player.State = Microsoft.DirectX.AudioVideoPlayback.StateFlags.Running Then
            player.Pause()
            stateToggleButton.Text = "Play"
        Else
            player.Play()
            stateToggleButton.Text = "Pause"
        End If
    End Sub

    Private Sub VideoEditFormForDirectX_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Closed
        Try
            ' Disposes the player only if the save handler has not already done so.
            If Not player Is Nothing Then
                player.Dispose()
                player = Nothing
            End If
        Catch ex As Exception

        End Try
    End Sub
End Class
