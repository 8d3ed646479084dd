' Runs a video-editing dialog. It loads a file into an edit player drawn inside PlayerPanel, and
' two timers keep the time labels, chapter highlight and sliders in step with playback. The user
' can split the video into chapters and merge them again; chapterRefTimes holds the boundary
' reftimes and ListViewChapterSplitTimes shows them as rows. On save, the metadata fields are
' checked and the chapters are packed into pipe-joined strings on a queue item. LoadMovie must
' create the player before the timers are enabled or the player handlers can do anything useful.
' Save stops the timers before it stops and disposes the player, then closes the form.
Imports System.IO
Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities
Imports System.ComponentModel
Imports ElvaRia.Base
Imports ElvaRia.IO
Imports CaptureAndConvert.VelreZa
Imports CaptureAndConvert.ElvaRiaBroadcastControl
Imports ElvaRia.Components.DVRUtility
Imports CalbeVex
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.Configuration

Partial Public Class VideoEditFormForDirectShow
    Inherits System.Windows.Forms.Form


#Region "Form Control"

    ''' <summary>
    ''' Focus goes to chapterCurrentPosButton first, so the label click acts like pressing that
    ''' button before MoveChapterSlider repositions the chapter slider.
    ''' </summary>
    Private Sub ChapterLabelCurrentFrameFill_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ChapterLabelCurrentFrameFill.Click
        chapterCurrentPosButton.Focus()
        MoveChapterSlider()
    End Sub

#End Region

#Region "Player Panel"
    ''' <summary>
    ''' Advances a two-phase picture animation by one step on each paint while fadeInTimer is
    ''' enabled. Phase one draws currentFrames(imageIndex) and moves it up 5 px per step. Phase two
    ''' steps back through the frames and moves down again. Any repaint of the panel during the
    ''' animation also advances it, not only timer ticks.
    ''' </summary>
    Private Sub PlayerPanel_Paint(ByVal sender As System.Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles PlayerPanel.Paint
        Try
            If Not player Is Nothing Then
                player.RepaintRenderer()
                If fadeInTimer.Enabled Then
                    Dim g = e.Graphics
                    If Not fadedIn Then
                        ' Once index 14 is reached, frame 14 is redrawn at the top instead of
                        ' advancing. For example, index 15 is clamped to 14 and the hold count
                        ' goes 1, 2 and so on. On the paint where the count reaches 15, phase two
                        ' starts and nothing is drawn. currentFrames therefore needs at least 15
                        ' entries.
                        If imageIndex >= 14 Then
                            imageIndex = 14
                            fadedInPictyStayCount += 1
                            If fadedInPictyStayCount = 15 Then
                                fadedIn = True
                                imageIndex = 14
                                fadedInPictyStayCount = 0
                                navigatePicLocationY = NAVIGATE_PIC_TOP_POS_Y
                                Exit Sub
                            End If
                        End If

                        ' Clamps the picture so it never rises above NAVIGATE_PIC_TOP_POS_Y,
                        ' however many upward steps were taken.
                        If navigatePicLocationY <= NAVIGATE_PIC_TOP_POS_Y Then
                            navigatePicLocationY = NAVIGATE_PIC_TOP_POS_Y
                        End If

                        Dim curBitmap = currentFrames(imageIndex)
                        g.DrawImage(curBitmap, New System.Drawing.Rectangle(NAVIGATE_PIC_LEFT_POS_X, navigatePicLocationY, curBitmap.Width, curBitmap.Height), 0, 0, curBitmap.Width, curBitmap.Height, GraphicsUnit.Pixel)
                        imageIndex += 1
                        navigatePicLocationY -= 5
                    Else
                        ' When the reverse pass reaches frame 0, the animation is reset for next
                        ' time. fadedIn goes back to False and the picture starts from the panel's
                        ' bottom edge. The timer is switched off so no further steps run.
                        If imageIndex <= 0 Then
                            imageIndex = 0
                            fadedIn = False
                            ' Starting at the panel height makes the next run of phase one slide
                            ' the picture up from below the visible area.
                            navigatePicLocationY = PlayerPanel.Height
                            fadeInTimer.Enabled = False
                        End If
                        ' In the reverse pass each paint draws one frame lower. For example,
                        ' frames 14, 13, 12 are drawn while the picture moves down 5 px per step.
                        Dim curBitmap = currentFrames(imageIndex)
                        g.DrawImage(curBitmap, New System.Drawing.Rectangle(NAVIGATE_PIC_LEFT_POS_X, navigatePicLocationY, curBitmap.Width, curBitmap.Height), 0, 0, curBitmap.Width, curBitmap.Height, GraphicsUnit.Pixel)
                        imageIndex -= 1
                        navigatePicLocationY += 5
                    End If
                End If
            End If
        Catch ex As Exception
            Log(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Invalidates only the picture's rectangle, so each tick costs one small repaint and one
    ''' animation step; the timer interval sets the animation speed.
    ''' </summary>
    Private Sub fadeInTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles fadeInTimer.Tick
        PlayerPanel.Invalidate(New System.Drawing.Rectangle(NAVIGATE_PIC_LEFT_POS_X, NAVIGATE_PIC_TOP_POS_Y, NAVIGATE_PIC_WIDTH, NAVIGATE_PIC_HEIGHT))
    End Sub
#End Region

#Region "Player Control"
    ''' <summary>
    ''' Updates the hh/mm/ss labels from the player position. While the chapter slider is being
    ''' dragged, the chapter highlight is skipped so it does not fight the drag. Errors are
    ''' swallowed, for example when no player is loaded yet.
    ''' </summary>
    Private Sub updatePlayerPositionTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updatePlayerPositionTimer.Tick
        Try
            If Not chapterSliderDragState Then
                HighlightSelectedChapter(player.CurrentPositionIn100NanoSec)
            End If
            Dim timeNotation = TimeNotationInArray(player.CurrentPosition)
            currentHourLabel.Text = timeNotation(0)
            currentMinuteLabel.Text = timeNotation(1)
            currentSecondLabel.Text = timeNotation(2)
        Catch ex As Exception

        End Try
        ' Refresh paints the labels immediately rather than waiting for the message loop, and it
        ' runs even after a swallowed error.
        Me.currentHourLabel.Refresh()
        Me.currentMinuteLabel.Refresh()
        Me.currentSecondLabel.Refresh()
    End Sub

    ''' <summary>
    ''' Moves whichever slider is being dragged, then calls UpdateSlider with the current reftime.
    ''' The first flag is False only while the main slider is dragged, and the second is False only
    ''' while the chapter slider is dragged. Both are True during normal playback.
    ''' </summary>
    Private Sub updateSliderPositionTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles updateSliderPositionTimer.Tick
        Try
            If sliderDragState Then
                MoveSlider()
                UpdateSlider(player.CurrentPositionIn100NanoSec, False, True)
            ElseIf chapterSliderDragState Then
                MoveChapterSlider()
                UpdateSlider(player.CurrentPositionIn100NanoSec, True, False)
            Else
                UpdateSlider(player.CurrentPositionIn100NanoSec, True, True)
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Chapters"
#Region "Insert Split Buttons"
    Private Sub ButtonInsertSplit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonInsertSplit.Click
        InsertSplit()
    End Sub

    ''' <summary>
    ''' Merges a run of selected chapters by deleting the boundaries between them. Rows 2 to 4
    ''' selected removes chapterRefTimes(4) and then (3), so row 2 keeps its start and now ends
    ''' where row 4 ended. DisplayChapterSplitsAfterMerge receives first = 2 and count = 3.
    ''' </summary>
    Private Sub ButtonDeleteSplit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonDeleteSplit.Click
        If Me.ListViewChapterSplitTimes.SelectedItems.Count <= 1 Then
            MsgBox("Select 2 or more adjacent chapters to merge." & vbCrLf & vbCrLf & _
                   "HINT:  Click on the first chapter you want to merge," & vbCrLf & _
                   "            then hold SHIFT and click on the last chapter" & vbCrLf & _
                   "            you want to merge.", _
                   MsgBoxStyle.Information, "ElvaRia Video Editor")
        ElseIf CheckSelectedChapters() = False Then
            MsgBox("Select 2 or more adjacent chapters to merge." & vbCrLf & vbCrLf & _
                   "HINT:  Click on the first chapter you want to merge," & vbCrLf & _
                   "            then hold SHIFT and click on the last chapter" & vbCrLf & _
                   "            you want to merge.", _
                   MsgBoxStyle.Information, "ElvaRia Video Editor")
        Else
            ' Takes the outer ends of the selection. CheckSelectedChapters has already been asked
            ' whether the selected rows are adjacent before these indices are used.
            Dim last As Integer = Me.ListViewChapterSplitTimes.SelectedIndices(Me.ListViewChapterSplitTimes.SelectedIndices.Count - 1) 'the last selected row index
            Dim first As Integer = Me.ListViewChapterSplitTimes.SelectedIndices(0) 'the first selected row index
            Dim count As Integer = last - first + 1
            ' Removing from the highest index downward keeps the lower indices valid while the
            ' list shrinks. ListViewItem.Index here is just last.
            While last > first
                Dim index = ListViewChapterSplitTimes.Items(last).Index
                ' Custom chapter names are tracked by reftime, so a removed boundary's entry is
                ' dropped too and cannot attach to a later split.
                If customNamedItems.Contains(chapterRefTimes(index)) Then customNamedItems.Remove(chapterRefTimes(index))
                chapterRefTimes.RemoveAt(index)
                last -= 1
            End While
            DisplayChapterSplitsAfterMerge(first, count)
        End If
    End Sub

    ''' <summary>
    ''' After auto-splitting, focus moves to the save button as the next step.
    ''' </summary>
    Private Sub ButtonAutoSplit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonAutoSplit.Click
        AutoInsertSplits()
        Me.ButtonSaveChapters.Select()
    End Sub
#End Region
#End Region

#Region "Form Submission"

    ''' <summary>
    ''' Checks run in order, and the first failure shows a message and stops the save: title,
    ''' rating, broadcast date, production year, path length, and at least one checked chapter. The
    ''' chapter data is then packed and a free .add name is chosen. The queue item is built and the
    ''' player is released before the form closes.
    ''' </summary>
    Private Sub ButtonSaveChapters_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSaveChapters.Click
        Dim dataFile As String = String.Empty
        If Me.txtTitle.Text.Trim() = "" Then MsgBox("Please enter a title for this video.", MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder") : Return
        ' A rating is required only when the combo is enabled; index 0 counts as no choice.
        If Me.cmbRating.Enabled AndAlso Me.cmbRating.SelectedIndex = 0 Then MsgBox("Please choose a rating.", MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder") : Return

        ' The date is skipped when it is empty or matches DEFAULT_BROADCAST_DATE_MESSAGE, ignoring
        ' case. In that case BroadcastDate stays String.Empty.
        If Not String.IsNullOrEmpty(txtBroadcastDate.Text) AndAlso _
    String.Compare(txtBroadcastDate.Text, DEFAULT_BROADCAST_DATE_MESSAGE, True) <> 0 Then
            ' Date.MaxValue is the starting value, and a successful TryParse replaces it with the
            ' parsed date.
            Dim parsedBroadcastDate As DateTime = Date.MaxValue
            If Not Date.TryParse(txtBroadcastDate.Text, parsedBroadcastDate) Then
                MsgBox(String.Format("The broadcast date is not in a correct date format.{0}{0}Please specify a correct date from the dropdown calendar.", Environment.NewLine), MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                Return
            ElseIf Not Date.Compare(parsedBroadcastDate, Date.MaxValue) = 0 AndAlso Date.Compare(parsedBroadcastDate, Date.Now) > 0 Then
                MsgBox(String.Format("The broadcast date cannot be a future date.{0}{0}Please specify a correct date from the dropdown calendar.", Environment.NewLine), MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                Return
            ElseIf Not Date.Compare(parsedBroadcastDate, Date.MaxValue) = 0 Then
                ' The trimmed text is stored, not the parsed DateTime, so the queue item keeps the
                ' date as the user typed it.
                dataFile = txtBroadcastDate.Text.Trim()
            End If
        End If

        ' The year is optional, but if given, its trimmed text must be four characters and parse
        ' as an Integer. " 1999 " passes, while "199" and "19x9" are rejected.
        If Not String.IsNullOrEmpty(txtProductionYear.Text) Then
            If txtProductionYear.Text.Trim().Length <> 4 Then
                MsgBox(String.Format("The production year has to be four digits long.{0}{0}Please specify a correct number for the year.", Environment.NewLine), MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                Return
            Else
                Dim parsedProductionYear As Integer = 0
                If Not Integer.TryParse(txtProductionYear.Text.Trim(), parsedProductionYear) Then
                    MsgBox(String.Format("The production year is not in a correct numerical format.{0}{0}Please specify a correct number for the year.", Environment.NewLine), MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                    Return
                End If
            End If
        End If
        VideoTitle = txtTitle.Text.Trim()

        ' The final library location is built only to measure its length here.
        Dim finalDirectory = LongPath.Combine( _
            _libraryDataPath, _
            "Shared", _
            CType(DVRFolder.Instance, IFolder).Path, _
            txtTitle.Text.Trim() _
        )

        ' Estimates the final path as directory + source file name + 40 characters of margin and
        ' rejects anything over 260, the classic Windows path limit. For example, a 200-character
        ' directory and a 25-character name give 265, so the save is refused.
        Dim lenMk2 As Integer = finalDirectory.Length + Path.GetFileName(videofilename).Length + 40
        If lenMk2 > 260 Then
            Dim errorMessage As String = "The directory path for saving the converted video is too long." & vbNewLine & vbNewLine & _
                                         "The target path: " & finalDirectory & vbNewLine & vbNewLine & _
                                         "Please specify a shorter video title and try again."

            MsgBox(errorMessage, MsgBoxStyle.Critical, "ElvaRia")
            Return
        End If

        ' Scans rows until the first checked one is found. If any exception occurs during the
        ' scan, it is only logged and the save continues.
        Dim count As Integer
        Dim included As Boolean
        Try
            count = 0
            included = False
            While count < ListViewChapterSplitTimes.Items.Count
                Dim index = 0
                If ListViewChapterSplitTimes.Items(count).Checked Then
                    included = True
                    Exit While
                End If
                count += 1
            End While
            If included = False Then
                MsgBox("No video chapters are currently selected for importing into the ElvaRia Library.", MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                Return
            End If
        Catch ex As Exception
            DVRUtility.Log(ex.ToString())
        End Try

        ' DoEvents lets the wait cursor appear before the work below runs on the UI thread.
        Me.Cursor = Cursors.WaitCursor
        Application.DoEvents()

        ' Stops both timers so their ticks no longer query the player, which is stopped and
        ' disposed further down.
        updatePlayerPositionTimer.Enabled = False
        updateSliderPositionTimer.Enabled = False

        Dim splitPoints As String = ""
        Dim splitRefTimePoints As String = ""
        Dim requiredChapters As String = ""
        Dim i As Integer = 0
        ' Builds one 1-based chapter number per stored reftime. Three reftimes give "1|2|3" once
        ' the trailing pipe is removed.
        For i = 0 To chapterRefTimes.Count - 1
            splitPoints += (i + 1).ToString() + "|"
        Next
        splitPoints = splitPoints.Remove(splitPoints.Length - 1, 1)
        ' Joins the reftimes in list order, which is sorted because InsertSplit sorts after each
        ' add.
        For Each rfTime In chapterRefTimes
            splitRefTimePoints += rfTime.ToString() + "|"
        Next
        splitRefTimePoints = splitRefTimePoints.Remove(splitRefTimePoints.Length - 1, 1)

        i = 0
        ' Records each row's checkbox as 1 or 0 in row order. Rows checked, unchecked, checked
        ' give "1|0|1".
        While (i < ListViewChapterSplitTimes.Items.Count)
            Dim checkValue As Integer = 0
            If (ListViewChapterSplitTimes.Items(i).Checked) Then
                checkValue = 1
            End If
            requiredChapters = String.Concat(requiredChapters, checkValue, "|")
            i += 1
        End While
        requiredChapters = requiredChapters.Remove(requiredChapters.Length - 1, 1)

        Dim addFileExtension As String = ".add"

        ' SimpleIntComparer orders the numbered copies found below so that the last element after
        ' Array.Sort is taken as the highest counter.
        Dim comparer = New SimpleIntComparer
        Dim videoDestDirectory As String

        videoDestDirectory = DirectShowUtils.Instance.GetFullPathToDefaultCaptureFolder(ApplicationSource.DigitalVideoRecorder) & Path.DirectorySeparatorChar
        Dim fileName As String = Path.GetFileNameWithoutExtension(videofilename)

        ' videoDestDirectory is concatenated without a separator, so it ends with one.
        If Not File.Exists(String.Concat(videoDestDirectory, fileName, addFileExtension)) Then
            fileName = String.Concat(videoDestDirectory, fileName, addFileExtension)
        Else
            ' Lists files whose names start with the base name followed by "(" and end in .add.
            ' These are the existing numbered .add files for this recording.
            Dim destFiles() As String = Directory.GetFiles(videoDestDirectory, fileName + "(*" + addFileExtension)
            ' Only numbered copies count: "movie(Part 2).add" belongs to another recording.
            destFiles = Array.FindAll(destFiles, Function(f) Integer.TryParse(Path.GetFileNameWithoutExtension(f).Substring(fileName.Length + 1).TrimEnd(")"c), Nothing))
            ' The base .add file exists but has no numbered copies, so numbering starts at (1).
            If destFiles.Length = 0 Then
                fileName = String.Concat(videoDestDirectory, fileName, "(", 1.ToString(), ")", addFileExtension)
            Else
                ' With movie.add, movie(1).add and movie(2).add present, the last sorted entry is
                ' movie(2).add. The counter 2 between the last "(" and ")" is read and
                ' incremented, giving movie(3).add.
                Array.Sort(destFiles, comparer)
                Dim lastCreatedFile As String = destFiles(destFiles.Length - 1)
                ' Get the counter index from the file name
                Dim start As Integer = lastCreatedFile.LastIndexOf("(")
                Dim last As Integer = lastCreatedFile.LastIndexOf(")")
                lastCreatedFile = lastCreatedFile.Substring(start + 1, last - start - 1)
                lastCreatedFile = String.Concat(videoDestDirectory, fileName, "(", (CInt(lastCreatedFile) + 1).ToString(), ")", addFileExtension)
                fileName = lastCreatedFile

            End If
        End If

        ' Only the bare name is kept. It becomes the queue item ID and the stem of the .add file
        ' below.
        fileName = Path.GetFileNameWithoutExtension(fileName)
        Dim videoFileInfo As New FileInfo(videofilename)

        ' Collect ChapterNames here, and store it into VDR DB(Add file)
        Dim chapterNames As String = String.Empty
        ' Collects the text of each checked row, joined by pipes with no leading pipe. Unchecked
        ' rows contribute nothing, unlike RequiredChapters, which has an entry for every row.
        For Each item As ListViewItem In ListViewChapterSplitTimes.Items
            If item.Checked Then
                If Not chapterNames = String.Empty Then
                    chapterNames += "|"
                End If
                chapterNames += item.SubItems(0).Text
            End If
        Next
        ' For sourceType 0 only the file name is stored; any other source type stores
        ' videofilename as given. Rating uses the ID of the selected Rating object.
        Me.CVOptimiseQueue = New XmlDVROptimise.QItem With {.ID = fileName, _
                                         .Filename = If(Me.sourceType = 0, videoFileInfo.Name, Me.videofilename), _
                             .Title = txtTitle.Text.Trim(), _
                             .SplitPoints = splitPoints, _
                             .SplitRefTimePoints = splitRefTimePoints, _
                             .RequiredChapters = requiredChapters, _
                             .SourceType = Me.sourceType.ToString(), _
                             .ChapterNames = chapterNames, _
                             .Description = txtDescription.Text.Trim(), _
                             .Series = txtSeries.Text.Trim(), _
                             .Rating = DirectCast(Me.cmbRating.SelectedItem, ElvaRia.Rating).ID.ToString(), _
                             .Channel = txtChannel.Text.Trim(), _
                             .BroadcastDate = dataFile, _
                             .Year = txtProductionYear.Text.Trim(), _
                             .Creator = txtCreator.Text.Trim()}

        ' Points at the .add file in the default capture folder, using the unique name chosen
        ' above.
        OutputAddXMLFileIO = New FileInfo(Path.Combine( _
            DirectShowUtils.Instance.GetFullPathToDefaultCaptureFolder(ApplicationSource.DigitalVideoRecorder), _
            fileName + ".add"))

        ' Applies the new title to the queue entry for this tuner, matched by the source file name
        ' without its directory.
        ActionQueue.Instance(TunerFriendlyID).UpdateVideoTitle(Path.GetFileName(videofilename), txtTitle.Text.Trim())

        Me.Cursor = Cursors.Default
        Application.DoEvents()
        ' Stop is allowed to fail and is only logged. Finally still disposes the player and clears
        ' the reference, so nothing later reaches a stopped player.
        Try
            If (Not player Is Nothing) Then
                player.Stop()
            End If
        Catch ex As Exception
            DVRUtility.Log(ex.ToString())
        Finally
            If (Not player Is Nothing) Then
                player.Dispose()
                player = Nothing
            End If
        End Try
        Me.Close()
        Me.DialogResult = System.Windows.Forms.DialogResult.OK


    End Sub
#End Region

#Region "Play/Pause media"
    ''' <summary>
    ''' Toggles between play and pause, and the button text always names the action the next click
    ''' performs. Errors are ignored, for example when no player is loaded yet.
    ''' </summary>
    Private Sub stateToggleButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles stateToggleButton.Click
        Try
            If player.State = PlayerState.PLAYER_STATE_PLAYING Then
                player.Pause()
                stateToggleButton.Text = "Play"
            Else
                player.Play()
                stateToggleButton.Text = "Pause"
            End If

        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "TextValidation"
    ''' <summary>
    ''' An empty box becomes 5, and a number is normalised through Int32, so "007" becomes "7". Text
    ''' that is not a number shows a message and resets to 5. A value too large for Int32 resets to
    ''' 5 without a message.
    ''' </summary>
    Private Sub autoInsertMinutesTextBox_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles autoInsertMinutesTextBox.Validating
        Dim editBox As TextBox = DirectCast(sender, TextBox)

        If editBox.Text.Equals(String.Empty) Then
            editBox.Text = "5"
        End If

        Try
            editBox.Text = Convert.ToInt32(editBox.Text).ToString().PadLeft(1, "0"c)
        Catch ex As FormatException
            MsgBox("Invalid numerical value detected.", MsgBoxStyle.Exclamation, "ElvaRia Video Editor")
            editBox.Text = "5"
        Catch ex2 As Exception
            editBox.Text = "5"
        End Try

    End Sub

    ''' <summary>
    ''' An empty box, "0" or "00" ends as "00". Other numbers lose leading zeros, so "05" becomes
    ''' "5", and no range is enforced here, so "75" is kept. Invalid text resets to "00".
    ''' </summary>
    Private Sub autoInsertSecondsTextBox_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles autoInsertSecondsTextBox.Validating
        Dim editBox As TextBox = DirectCast(sender, TextBox)

        If editBox.Text.Equals(String.Empty) Then
            editBox.Text = 0.ToString().PadLeft(2, "0"c)
            Return
        End If
        Try
            If editBox.Text.Equals("00") Or editBox.Text.Equals("0") Then
                editBox.Text = Convert.ToInt32(editBox.Text).ToString().PadLeft(2, "0"c)
                Return
            End If

            editBox.Text = Convert.ToInt32(editBox.Text).ToString().PadLeft(1, "0"c)
        Catch ex As FormatException
            MsgBox("Invalid numerical value detected.", MsgBoxStyle.Exclamation, "ElvaRia Video Editor")
            editBox.Text = 0.ToString().PadLeft(2, "0"c)
        Catch ex2 As Exception
            editBox.Text = 0.ToString().PadLeft(2, "0"c)
        End Try

    End Sub

    ''' <summary>
    ''' Converts the three boxes to seconds and seeks there. Hours 1, minutes 2 and seconds 3 give
    ''' 3723 seconds, which ONE_HUNDRED_NANO_SECS scales to player units. The labels are set from
    ''' the typed value without reading the position back. Bad input is logged and the position is
    ''' left unchanged.
    ''' </summary>
    Private Sub skipToButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles skipToButton.Click
        Try
            Dim totalSeconds As Long = CInt(skipToHourTextBox.Text) * 3600 + CInt(skipToMinuteTextBox.Text) * 60 + CInt(skipToSecondTextBox.Text)

            player.CurrentPositionIn100NanoSec = totalSeconds * ONE_HUNDRED_NANO_SECS

            Dim timeNotation = TimeNotationInArray(totalSeconds)
            currentHourLabel.Text = timeNotation(0)
            currentMinuteLabel.Text = timeNotation(1)
            currentSecondLabel.Text = timeNotation(2)

        Catch ex As Exception
            Log(String.Format("An error occurred while attempting to seek video to the specified point. Details: {0}", ex.ToString()))
        End Try


    End Sub
#End Region

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

#Region "Skip Forward/Back Buttons"
    ''' <summary>
    ''' Clamps the forward jump at the end. With a 100 s duration, a position of 95 s and a step of
    ''' 10, the seek lands on the duration instead of 105 s. If any exception occurs, playback jumps
    ''' straight to the end.
    ''' </summary>
    Private Sub skipForward5Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles skipForward5Button.Click
        Try
            If player.DurationInRefTime < player.CurrentPositionIn100NanoSec + Convert.ToInt64(moveNumericUpDown.Value * ONE_HUNDRED_NANO_SECS) Then
                player.CurrentPositionIn100NanoSec = player.DurationInRefTime
            Else
                player.CurrentPositionIn100NanoSec += Convert.ToInt64(moveNumericUpDown.Value * ONE_HUNDRED_NANO_SECS)
            End If
        Catch ex As Exception
            player.CurrentPositionIn100NanoSec = player.DurationInRefTime
        End Try

    End Sub

    ''' <summary>
    ''' Clamps the backward jump at zero, so a 3 s position with a 5 s step seeks to 0. If any
    ''' exception occurs, playback returns to the start.
    ''' </summary>
    Private Sub skipBack5Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles skipBack5Button.Click
        Try
            If player.CurrentPositionIn100NanoSec - Convert.ToInt64(moveNumericUpDown.Value * ONE_HUNDRED_NANO_SECS) < 0 Then
                player.CurrentPositionIn100NanoSec = 0
            Else
                player.CurrentPositionIn100NanoSec -= Convert.ToInt64(moveNumericUpDown.Value * ONE_HUNDRED_NANO_SECS)
            End If
        Catch ex As Exception
            player.CurrentPositionIn100NanoSec = 0
        End Try
    End Sub

#End Region

#Region "Video Input"

    ''' <summary>
    ''' Loads through the file dialog, then clears fileList and focuses the next useful button for
    ''' the current mode.
    ''' </summary>
    Private Sub ButtonInput_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonInput.Click
        LoadMovie()
        fileList = Nothing
        If advancedMode Then
            Me.ButtonAutoSplit.Focus()
        Else
            ButtonSaveChapters.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds all chapter state for the newly opened file. If any step throws, the whole block is
    ''' retried up to 20000 more times. Past that limit the edit buttons are disabled and the call
    ''' reports False.
    ''' </summary>
    Private Function OpenInputFile() As Boolean
        findFileAttempt = 0
        Do
            Try
                ' A fresh file starts as one chapter ending at the full duration.
                currentChapterEnd = player.DurationInRefTime
                Application.DoEvents()

                ' Order matters: the reftime list is reset before the old split labels and rows
                ' are removed. Only then are the buttons enabled and the splits drawn from the new
                ' list.
                ResetChapterTimesArray()
                RemoveSplitLabels()
                ListViewChapterSplitTimes.Items.Clear()
                EnableVideoEditButtons()
                DisplayChapterSplits()
                Exit Do
            Catch ex As Exception
                ' findFileAttempt is reset on each call, so every call gets its own 20000
                ' retries. Each retry loops.
                If findFileAttempt < 20000 Then
                    findFileAttempt += 1
                Else
                    DisableVideoEditButtons()
                    Return False
                End If
            End Try
        Loop

        ' video file can be retrieved
        Return True
    End Function

    Private Sub EnableVideoEditButtons()
        Me.ButtonInsertSplit.Enabled = True
        Me.ButtonAutoSplit.Enabled = True
        Me.ButtonSaveChapters.Enabled = True
        Me.ButtonDeleteSplit.Enabled = True
    End Sub

    Private Sub DisableVideoEditButtons()
        Me.ButtonInsertSplit.Enabled = False
        Me.ButtonAutoSplit.Enabled = False
        Me.ButtonSaveChapters.Enabled = False
        Me.ButtonDeleteSplit.Enabled = False
    End Sub

    ''' <summary>
    ''' Passing Nothing as the file name makes the overload below ask the user for a file, with
    ''' source type 0.
    ''' </summary>
    Public Function LoadMovie() As Boolean
        Return LoadMovie(Nothing, 0, Nothing)
    End Function

    ''' <summary>
    ''' When filename is Nothing, the user picks an .avi file, and cancelling returns False with the
    ''' cursor restored. Any existing player is then replaced, the new one is opened into
    ''' PlayerPanel, and OpenInputFile rebuilds the chapters. Only after that do the timers start.
    ''' </summary>
    Public Function LoadMovie(filename As String, sourceType As Integer, datafilePath As String) As Boolean
        Dim loadFromFile As New OpenFileDialog()

        If filename Is Nothing Then
            loadFromFile.Filter = "AVI Video Files|*.avi;"

            If loadFromFile.ShowDialog() <> DialogResult.OK Then
                loadFromFile.Dispose()
                Me.Cursor = Cursors.Default
                Return False
            End If

            filename = loadFromFile.FileName
        End If
        loadFromFile.Dispose()

        Me.TextBoxInput.Text = filename
        Me.sourceType = sourceType
        Me.datafilePath = datafilePath

        ' Check if the video file can be played by GraphBuilder
        Dim playerName As String = "Windows Media Player"

        Try
            Dim fileExt As String = System.IO.Path.GetExtension(filename)

            Utilities.Logger.AddLogFile(DVRUtility.DVRLogger)

            ' Finally makes sure the old player is disposed and cleared even if Stop throws.
            If Not player Is Nothing Then
                Try
                    player.Stop()
                Finally
                    player.Dispose()
                    player = Nothing
                End Try
            End If
            player = New CVEditPlayer(filename, False, ApplicationSource.DigitalVideoRecorder)
            ' MPEG files get the default capture folder as their index location.
            If MpegHelper.IsMpegFile(filename) Then
                player.IndexPath = DirectShowUtils.Instance.GetFullPathToDefaultCaptureFolder(ApplicationSource.DigitalVideoRecorder)
            End If
            ' Rendering goes to PlayerPanel through its window handle, which must exist before
            ' Open is called.
            player.Owner = PlayerPanel.Handle.ToInt32()

            Me.PlayerPanel.Size = New Size(424, 296)

            player.Open(filename)
            player.Play()
            ' videofilename is set only after Open and Play succeed, so a failed load leaves it
            ' naming the previous file.
            videofilename = filename

        Catch ex As Exception
            Dim mediaType As String = "video"
            Dim audioType As AudioEncodingType = AudioEncodingType.PCM_uncompressed

            ' Asks whether the container holds only audio, so the message can say "audio" instead
            ' of "video".
            If DirectShowUtils.Instance.ContainerHasAudioDataOnly(ApplicationSource.DigitalVideoRecorder, filename, audioType) Then
                mediaType = "audio"
            End If

            MsgBox(String.Format("The specified file is not of a {0} format supported by {1}.{2}Please ensure that this {3} can be displayed using {4} and try again.", _
                                 mediaType, playerName, vbNewLine & vbNewLine, _
                                 mediaType, playerName), _
                                 MsgBoxStyle.Information, "ElvaRia Video Editor")

            Return False
        End Try


        ' Timers are enabled only after the chapter state has been built, so their ticks never see
        ' a half-loaded file.
        If Not OpenInputFile() Then
            MsgBox("The specified file is not a video file or the format is not supported", MsgBoxStyle.Information, "ElvaRia Video Editor")
            Return False
        Else
            Dim timerNotation = TimeNotationInArray(player.Duration)
            Me.totalHourLabel.Text = timerNotation(0)
            totalMinuteLabel.Text = timerNotation(1)
            totalSecondLabel.Text = timerNotation(2)
            UpdateMovieInfo()
            Me.updatePlayerPositionTimer.Enabled = True
            Me.updateSliderPositionTimer.Enabled = True
        End If

        ' Outside advanced mode, the only editing action left is saving, and the chapter list
        ' cannot be changed.
        If Not advancedMode Then
            DisableVideoEditButtons()
            Me.ButtonSaveChapters.Enabled = True
            Me.ListViewChapterSplitTimes.Enabled = False
        End If

        Return True
    End Function
#End Region

#Region "Highlight - Chapter - Current - Click [10/25/2007]"
    Private Sub HighlightSelectedChapter(ByVal reftime As Long)
        Dim rowIndex As Integer = GetCurrentChapterAt(reftime)
        HighlightSelectedChapterByRowIndex(rowIndex)
    End Sub
    ''' <summary>
    ''' Reads the chapter's start from chapterRefTimes(rowIndex) and its end from the next entry. If
    ''' the row is already Lavender, it returns before repainting, which keeps the per-tick call
    ''' cheap. Otherwise every row is reset to Color.Empty, the default Color value, and the chosen
    ''' row is marked and scrolled into view.
    ''' </summary>
    Private Sub HighlightSelectedChapterByRowIndex(ByVal rowIndex As Integer)
        If ListViewChapterSplitTimes.Items.Count > 0 Then
            'set the current chapter start and end reftimes
            currentChapterStart = GetChapterStart(rowIndex)
            currentChapterEnd = GetChapterEnd(rowIndex)
            Dim rowColor As Color = ListViewChapterSplitTimes.Items(rowIndex).BackColor
            If rowColor.Equals(System.Drawing.Color.Lavender) Then Exit Sub
            Dim item As ListViewItem
            Dim defaultColor As Color
            For Each item In ListViewChapterSplitTimes.Items
                item.BackColor = defaultColor
            Next
            Me.LabelCurrentChapNameValue.Text = ListViewChapterSplitTimes.Items(rowIndex).SubItems(0).Text
            ListViewChapterSplitTimes.Items(rowIndex).BackColor = System.Drawing.Color.Lavender
            ListViewChapterSplitTimes.Items(rowIndex).EnsureVisible()
            Me.Refresh()
        End If

    End Sub
    Private Function GetChapterStart(ByVal index As Integer) As Long
        Return chapterRefTimes(index)
    End Function
    ''' <summary>
    ''' Reads the boundary after the row, so rowIndex + 1 must be a valid position in
    ''' chapterRefTimes.
    ''' </summary>
    Private Function GetChapterEnd(ByVal index As Integer) As Long
        Return chapterRefTimes(index + 1)
    End Function
#End Region

#Region "Insert Split"
    ''' <summary>
    ''' Adds a boundary at the current position, and an exact duplicate reftime is refused with a
    ''' message. The timers are stopped for the duration so they do not move sliders or highlights
    ''' mid-update. Playback is paused first so the position does not change between the add and the
    ''' IndexOf lookup. It resumes only if it was playing before.
    ''' </summary>
    Private Sub InsertSplit()
        updatePlayerPositionTimer.Stop()
        updateSliderPositionTimer.Stop()

        If Not chapterRefTimes.Contains(player.CurrentPositionIn100NanoSec) Then
            Dim wasAlreadyPaused = False
            Dim rowIndex As Integer
            If player.State = PlayerState.PLAYER_STATE_PLAYING Then
                player.Pause()
            Else
                wasAlreadyPaused = True
            End If

            chapterRefTimes.Add(player.CurrentPositionIn100NanoSec)
            chapterRefTimes.Sort()
            ' After sorting, IndexOf gives the new split's row. Adding 300 s to {0, 600 s} gives
            ' {0, 300 s, 600 s} and row 1.
            rowIndex = chapterRefTimes.IndexOf(player.CurrentPositionIn100NanoSec)
            DisplayChapterSplits2(rowIndex)
            If wasAlreadyPaused = False Then
                player.Play()
            End If
        Else
            MsgBox("The video already has a break in this location. Please select another location.", MsgBoxStyle.Information, "ElvaRia Video Editor")
        End If

        updatePlayerPositionTimer.Start()
        updateSliderPositionTimer.Start()
    End Sub
#End Region

End Class
