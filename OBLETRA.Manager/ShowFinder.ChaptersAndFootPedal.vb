' Drives the show editing features of the ShowFinder form: it builds MediaInfo and chapters from
' capture tags, merges and auto-segments chapters through splice point labels, and saves and
' reloads chapter settings as XML. It also starts an external subtitle editor and reads a new end
' position back from its output, and it moves the player in response to foot pedal events.
' BeginUpdate and EndUpdate share a nesting counter, so layout and subtitle evaluation are
' suspended once across nested edits. The pedal handlers keep a bit flag state in
' mFootPedalStatus: a press sets a bit with Or, a release flips it with Xor, and the combined bits
' choose between play, fast forward and rewind. OnPlayWhileNavigate loops while onPlayAndSeek is
' set and uses an Interlocked flag so that only one iteration runs at a time.
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Threading
Imports OBLETRA.Manager.PopupForms
Imports ElvaRia.Components.DVRUtility.player
Imports System.Math
Imports System.Runtime.CompilerServices
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.FootpedalLibrary
Imports System.Threading.Thread
Imports ElvaRia.Components.MediaEditor.Controls
Imports CaptureAndConvert
Imports OBLETRA.Managers
Imports OBLETRA.Model.MasterService
Imports ElvaRia.Shared
Imports System.Collections.Generic
Imports ZalroNex
Partial Public Class ShowFinder
    Inherits Form

#Region " Show Editor Features "

    '<summary>Initialize the controller</summary>
    Private Sub InitializeController()
        ' Every listener below is registered on Controller, so the chapter list, merge button,
        ' duration display and subtitles label are attached right after the controller is created.
        _editorController = New MediaEditController()

        '
        ' Add listeners
        '
        Controller.AddListener(ChaptersListView1)

        Controller.AddListener(
            New MergeChaptersListener(btnMergeChapters))
        Controller.AddListener(New DurationListener(Me))
        ' The subtitles listener gets the label to update, the application source, and the 24-7
        ' capture XML file name for the current tuner.
        Controller.AddListener(New HasSubtitlesListener(subtitlesLabel, frmParent.GetApplicationSource, mEqTag.OBLETRA.Get247CaptureXmlFileName(mEqTag.TunerFriendlyID)))

        ' Double-clicking a chapter row plays from that chapter's start.
        AddHandler ChaptersListView1.ListView.DoubleClick, AddressOf PlayChapter
    End Sub

    ''' <summary>
    ''' Ignored while a foot pedal is held, so that a mouse action does not break pedal navigation,
    ''' and ignored unless exactly one chapter is selected. Playback is paused first, the green bar
    ''' is moved, and then playback is toggled back on.
    ''' </summary>
    Private Sub PlayChapter(sender As Object, e As EventArgs)
        If IsFootPedalPressed Then
            Return
        End If
        If Not Controller.Selection.SelectionCount = 1 Then
            Return
        End If
        Dim chapter As MediaChapter = CType(Controller.Selection.PrimarySelection, MediaChapter)
        If player.State = VelreZa.PlayerState.Playing Then
            PlayerToggleStateChange(True)
        End If
        Me.showBarBtn.Focus()
        ' NavigateOnGreenbar takes a relative offset, not an absolute time. For example, a chapter
        ' starting at 600,000,000 ticks with the player at 100,000,000 gives +500,000,000, which
        ' is a jump of 50 seconds forward.
        Dim ticks As Long = chapter.StartTime.Ticks - player.CurrentPositionIn100NanoSec
        NavigateOnGreenbar(ticks, True)
        PlayerToggleStateChange(True)
        ChaptersListView1.ListView.Focus()
    End Sub

    '<summary>Creates MediaInfo from EQTag.</summary>
    Private Function CreateMediaInfo(ByVal tag As EQTag) As MediaInfo
        ' The length comes from the tag's stop and start timestamps. A start of 100,000,000 and a
        ' stop of 700,000,000 ticks gives 60 seconds. The start timestamp itself becomes the
        ' offset for the times shown to the user.
        Dim fileLength As TimeSpan = TimeSpan.FromTicks(tag.StopTimeStamp - tag.StartTimeStamp)
        Dim info As New MediaInfo(tag.FileName, fileLength)

        info.UserFriendlyOffsetTime = TimeSpan.FromTicks(tag.StartTimeStamp)
        ' now check if .srt file exists
        Dim srtfile = Path.ChangeExtension(tag.FileName, "srt")
        ' A subtitle file is attached only when an .srt with the same base name sits beside the
        ' media file; otherwise SubtitleFileName is left unset.
        If File.Exists(srtfile) Then
            info.SubtitleFileName = srtfile
        End If
        Return info
    End Function

    '<summary>Creates MediaInfo a selected show.</summary>
    Private Function CreateMediaInfo2(ByVal fileName As String, ByVal startTimeTicks As Long) As MediaInfo
        ' Unlike CreateMediaInfo, the length here is the loaded video's duration in ticks, and the
        ' offset is supplied by the caller.
        Dim fileLength As TimeSpan = New TimeSpan(VideoDuration)
        Dim info As New MediaInfo(fileName, fileLength)

        info.UserFriendlyOffsetTime = TimeSpan.FromTicks(startTimeTicks)

        ' now check if .srt file exists
        Dim srtfile = Path.ChangeExtension(fileName, "srt")
        If File.Exists(srtfile) Then
            info.SubtitleFileName = srtfile
        End If

        Return info
    End Function

    '<summary>Initializes chapters using DVRTag instance.</summary>
    Private Sub InitializeChapters(ByVal info As MediaInfo, ByVal tag As TCQTag)
        ' Note: Why do we create the new chapter array?
        ' When the show editor is initialized can we just use the
        ' chapters which the user already saved in the xml file on disk?
        ' Doing it this way may be throwing away some of what the user has 
        ' already spent time to edit. I think we should use the
        ' xml file on disk instead of creating the chapters from scrat.

        '
        ' Create the new chapters array
        '
        Dim list As New ArrayList()
        ' The loop runs from 0 to Count inclusive, so n splice points produce n+1 chapters. With
        ' splice points at 30 s and 90 s in a 120 s file, the chapters are [0,30], [30,90] and
        ' [90,120]. DesiredChapterList, and ChapterNames with its companions when present, are
        ' indexed by i and need at least Count+1 entries.
        For i As Integer = 0 To tag.SplicePointList.Count
            Dim startTime As TimeSpan
            If i = 0 Then
                startTime = TimeSpan.Zero
            Else
                startTime = TimeSpan.FromTicks(tag.SplicePointList(i - 1))
            End If

            Dim endTime As TimeSpan
            If i = tag.SplicePointList.Count Then
                endTime = info.FileLength
            Else
                endTime = TimeSpan.FromTicks(tag.SplicePointList(i))
            End If

            Dim chapter As New MediaChapter()

            '
            ' Set the name and enabled field
            '
            If (tag.ChapterNames IsNot Nothing) Then
                ' CustomNames and VirtualChapters are read only when ChapterNames exists, and each
                ' of them only when it is present itself.
                chapter.Name = tag.ChapterNames(i)
                If Not IsNothing(tag.CustomNames) Then
                    chapter.CustomNamed = tag.CustomNames(i)
                End If
                If Not IsNothing(tag.VirtualChapters) Then
                    chapter.VirtualChapter = tag.VirtualChapters(i)
                End If
            End If
            ' DesiredChapterList is read for every chapter without a null check, so it must always
            ' be present.
            chapter.Enabled = tag.DesiredChapterList(i)

            chapter.StartTime = startTime
            chapter.EndTime = endTime
            chapter.IsAudioOnly = tag.EqTag.IsAudioOnly
            chapter.Index = 0

            list.Add(chapter)
        Next

        ' remove leading disabled chapters
        If Not CType(list(0), MediaChapter).Enabled Then
            ' Only the single first and single last chapter are checked, so at most one disabled
            ' chapter is dropped from each end. With desired flags [False, True, True] in the
            ' example above, StartTime becomes 30 s and EndTime stays 120 s.
            list.RemoveAt(0)
        End If
        info.StartTime = CType(list(0), MediaChapter).StartTime

        ' remove trailing disabled chapters
        If Not CType(list(list.Count - 1), MediaChapter).Enabled Then
            list.RemoveAt(list.Count - 1)
        End If

        info.EndTime = CType(list(list.Count - 1), MediaChapter).EndTime
    End Sub

    ' also update the preview image
    Private Sub RepaintPreviewPanel()
        ' Called from a worker thread, this queues itself on the UI thread with BeginInvoke and
        ' returns at once without waiting for the repaint.
        If InvokeRequired Then
            BeginInvoke(New MethodInvoker(AddressOf RepaintPreviewPanel))
            Return
        End If
        If Not IsNothing(player) Then
            player.RepaintRenderer()
        End If
    End Sub

    ''' <summary>
    ''' CanMergeSelectedChapters fills mergeIndices with the selected chapter indices and reports
    ''' whether they are disabled audio-only chapters. The first and last entries give the range to
    ''' merge.
    ''' </summary>
    Private Sub MergeChapters(ByVal sender As Object, ByVal e As EventArgs) Handles btnMergeChapters.Click, miMerge.Click
        Dim LeadingChapterIndex As Integer
        Dim LastChapterIndex As Integer

        Try
            Dim mergeIndices = New List(Of Integer)
            Dim IsAudioOnlyDisabledChapters As Boolean
            Controller.CanMergeSelectedChapters(mergeIndices, IsAudioOnlyDisabledChapters)
            LeadingChapterIndex = mergeIndices(0)
            LastChapterIndex = mergeIndices(mergeIndices.Count - 1)

            ' On an audio-only channel of a standalone manager, merging does not remove splice
            ' points. It names the selected chapters as one virtual chapter, and an empty name
            ' from the dialog changes nothing. The Return still runs the Finally, and EndUpdate
            ' ignores the call while its counter is zero.
            If (Not IsAudioOnlyDisabledChapters) AndAlso IsAudioOnlyChannelOnStandaloneManager() Then
                Dim dialog As New VirtualChapterName(Controller.Media.Chapters)
                dialog.ShowDialog(Me)

                Dim newName = dialog.NewChapterName
                If (Not String.IsNullOrEmpty(newName)) Then
                    For Each index In mergeIndices
                        Controller.Media.Chapters(index).VirtualChapter = newName
                        Controller.Media.Chapters(index).CustomNamed = True
                    Next
                End If
                Return
            End If

            BeginUpdate()
            ' Note: indexOffset mapping
            ' MediaEditController selectionRange(LeadingChapterIndex,LastChapterIndex)
            '      <=> uiController.splicePointLabels([(LeadingChapterIndex-1) : (LastChapterIndex-1)]
            '      <=> uiController.arrSplicePointRefTimes([(LeadingChapterIndex) : (LastChapterIndex)]
            For i As Integer = LastChapterIndex To LeadingChapterIndex + 1 Step -1
                Dim label As Label = Me.splicePointLabels(i - 1)
                RemoveASplicePointLabel(label)
                selectedSplicePointLabels.Remove(label)
            Next
            ' After the labels are removed, chapter 0 is reset to enabled with no custom or
            ' virtual name, whatever range was merged.
            Controller.Media.Chapters(0).Enabled = True
            Controller.Media.Chapters(0).CustomNamed = False
            Controller.Media.Chapters(0).VirtualChapter = ""
        Finally
            EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' The enabled flags of the segmented chapter and of the chapter before it are captured first,
    ''' because inserting splice points rebuilds the chapters and they are restored afterwards.
    ''' </summary>
    Private Sub AutoSegmentChapter(ByVal chapter As MediaChapter, ByVal range As TimeSpan)
        Dim chapterIndex As Integer = Controller.Media.Chapters.IndexOf(chapter)
        Dim endIndex As Integer = chapterIndex
        Dim enabled As Boolean = chapter.Enabled

        Dim enabledPreviousChap As Boolean
        If (chapterIndex > 0) Then
            enabledPreviousChap = Controller.Media.Chapters(chapterIndex - 1).Enabled
        End If

        Dim chapterDuration As TimeSpan = chapter.EndTime - chapter.StartTime
        ' This counts the splice points needed, Ceiling(duration / range) - 1, plus the chapters
        ' that already exist. A 10-minute chapter split every 3 minutes needs Ceiling(3.33) - 1 =
        ' 3 new points; with 2 existing chapters the total is 5, which is checked against the
        ' maximum.
        Dim chapterCount As Integer = CInt(Ceiling(chapterDuration.TotalSeconds / range.TotalSeconds) - 1 + Controller.Media.Chapters.Count) ' total chapters needed.

        If (chapterCount <= Constants.MAXIMUM_AUTO_CHAPTER_NUMBERS) Then
            Dim InsertIndex = 0
            ' When the media start time is not zero, the insert position is shifted by one entry,
            ' the same offset rule LoadChapterization uses.
            If Not Equals(Controller.Media.StartTime, TimeSpan.Zero) Then
                InsertIndex = 1
            End If
            InsertIndex = InsertIndex + Controller.Media.Chapters.IndexOf(chapter)
            Dim time = chapter.StartTime.Add(range)
            Dim chapterEnd = chapter.EndTime
            ' Points are placed at start+range, start+2·range and so on, while they stay strictly
            ' before the chapter end, so no point lands on the end. In the 10-minute example they
            ' fall at 3, 6 and 9 minutes, and endIndex grows by one for each.
            While (time.CompareTo(chapterEnd) < 0)
                InsertSplicePointWithinSelectedSection(time.Ticks, InsertIndex)
                endIndex = endIndex + 1
                InsertIndex = InsertIndex + 1
                time = time.Add(range)
            End While
            ResetSelectedSplicePointLabels()

            ' restore the enabled property of each chapter that used to be there.
            For i As Integer = chapterIndex To endIndex
                Controller.Media.Chapters(i).Enabled = enabled
            Next

            If chapterIndex > 0 Then
                Controller.Media.Chapters(chapterIndex - 1).Enabled = enabledPreviousChap
            End If
        Else
            MessageBox.Show(String.Format("{0} does not support auto segment more than {1} chapters.", "ElvaRia 24-7 Show Finder", Constants.MAXIMUM_AUTO_CHAPTER_NUMBERS.ToString()), Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' When splice points exist, the user must confirm. Answering Yes pauses playback, clears the
    ''' splice points and resets a lone remaining chapter; answering No leaves ApplyEnabled False,
    ''' so nothing is segmented.
    ''' </summary>
    Private Sub BtnAutoSegment_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAutoSegment.Click
        Try
            BeginUpdate()
            Dim ApplyEnabled As Boolean = False
            If Me.splicePointLabels.Count > 0 Then
                Dim result As MsgBoxResult = MsgBox("Changing the start time of the show will remove current splice points." + vbCrLf + vbCrLf + "Do you want to continue to change the start time?",
                                       MsgBoxStyle.YesNo Or MsgBoxStyle.Information,
                                       Me.Text)
                If result = MsgBoxResult.Yes Then
                    If Me.player.State = VelreZa.PlayerState.Playing Then
                        Me.player.Pause()
                    End If
                    Me.ResetArrays()
                    If Controller.Media.Chapters.Count = 1 Then
                        Controller.Media.Chapters(0).Enabled = True
                        Controller.Media.Chapters(0).CustomNamed = False
                        Controller.Media.Chapters(0).VirtualChapter = ""
                    End If
                    ApplyEnabled = True
                End If
            Else
                ApplyEnabled = True
            End If

            If ApplyEnabled Then
                ' Empty or non-numeric text segments nothing. The Finally still ends the update.
                Dim minutes As Integer
                Dim seconds As Integer
                If Not Integer.TryParse(autoInsertMinutesTextBox.Text, minutes) OrElse Not Integer.TryParse(autoInsertSecondsTextBox.Text, seconds) Then
                    Return
                End If
                ' The two boxes are added together; minutes 2 and seconds 30 give a range of 150
                ' seconds. The whole show, held in chapter 0 after the reset, is then segmented.
                Dim autoSegmentDuration = TimeSpan.FromMinutes(minutes)
                autoSegmentDuration = autoSegmentDuration.Add(TimeSpan.FromSeconds(seconds))
                AutoSegmentChapter(Controller.Media.Chapters(0), autoSegmentDuration)
            End If
        Finally
            EndUpdate()
        End Try
    End Sub

    Private Sub miRename_Click(sender As Object, e As EventArgs) Handles miRename.Click
        ' Starts in-place editing of the first selected row; the context menu enables this item
        ' only when exactly one row is selected.
        ChaptersListView1.ListView.SelectedItems(0).BeginEdit()
    End Sub

    ''' <summary>
    ''' The enabled state of each menu item is recomputed every time the menu opens, so it follows
    ''' the current selection.
    ''' </summary>
    Private Sub ListViewContextMenu_Popup(sender As Object, e As EventArgs) Handles ListViewContextMenu.Popup
        ' Update the rename menu item
        miRename.Enabled = ChaptersListView1.ListView.SelectedItems.Count = 1

        ' Update the merge menu item
        miMerge.Enabled = Controller.CanMergeSelectedChapters()

        ' Update the auto segment menu item
        miAutoSegment.Enabled = ChaptersListView1.ListView.SelectedItems.Count > 0
    End Sub

    ''' <summary>
    ''' All selected chapters are segmented with the dialog's value inside one update, and the
    ''' selection is cleared afterwards.
    ''' </summary>
    Private Sub miAutoSegment_Click(sender As Object, e As EventArgs) Handles miAutoSegment.Click
        If (_autoSegmentForm.ShowDialog() = DialogResult.OK) Then
            BeginUpdate()
            Try
                For Each chapter As MediaChapter In Controller.Selection.GetSelectedComponents()
                    AutoSegmentChapter(chapter, _autoSegmentForm.Value)
                Next

                ' Deselect all
                Controller.Selection.SetSelectedComponents({}, SelectionTypes.Replace)
            Finally
                EndUpdate()
            End Try
        End If
    End Sub

    ' Get the chapterization xml file name for current selected show.
    Public Function ChapterizationFileName() As String
        ' The path is <exe folder>\247\<host IP>\T<tuner id>_<media base name>.chapterization.xml.
        ' Tuner 3 with show.mpg gives T3_show.chapterization.xml. SaveChapterization writes this
        ' same path and LoadChapterization reads it.
        Return Path.GetDirectoryName(Application.ExecutablePath) + "\247\" + _cv247Host.HostIP + "\" + "T" & mEqTag.TunerFriendlyID.ToString & "_" & Path.GetFileNameWithoutExtension(Controller.Media.FileName) & ".chapterization.xml"
    End Function

    ' Check if there is a chapterization file for the current selected show.
    ' If so, apply the setting from that file. Otherwise don't do nothing here.
    Private Sub LoadChapterization()
        ' load the settings from <currentSelectedShowname>.chapterization.xml
        If Not File.Exists(ChapterizationFileName()) Then
            ' When no file exists, the method returns before BeginUpdate, so the UI is left
            ' unchanged.
            Exit Sub
        End If

        ' deserialize the file
        BeginUpdate()
        Try
            Dim xml As XmlSerializer = New XmlSerializer(GetType(MediaInfo))
            Dim data As MediaInfo = Nothing
            Dim fs As FileStream = New FileStream(ChapterizationFileName(), FileMode.Open, FileAccess.Read)
            Try
                ' A deserialization error is swallowed and leaves data as Nothing, so none of the
                ' settings below are applied.
                data = CType(xml.Deserialize(fs), MediaInfo)
            Catch
            Finally
                fs.Close()
            End Try

            If Not data Is Nothing Then
                cmbTitle.Text = data.Caption
                txtProductionYear.Text = data.Year
                txtDescription.Text = data.Description
                txtSource.Text = data.Source
                cmbRating.SelectedText = data.Rating

                ' The current splice points are cleared before the saved ones are replayed.
                ResetArrays()

                'Set ShowBar last position
                UpdateCVPlayerCurrentPosition(data.EndTime.Ticks, VideoEditButtons.OrangeBarRightButton)
                btnRightPosition.Left = RIGHT_BUTTON_LEFT + BAR_WIDTH2 * player.CurrentPositionIn100NanoSec / VideoDuration
                UpdateRightDisplayControl()
                SetEndPoint(True)

                UpdateCVPlayerCurrentPosition(data.StartTime.Ticks, VideoEditButtons.OrangeBarLeftButton)
                btnLeftPosition.Left = LEFT_BUTTON_LEFT + BAR_WIDTH2 * player.CurrentPositionIn100NanoSec / VideoDuration
                UpdateLeftDisplayControl()
                SetStartPoint()
                btnLeftPosition.Focus()

                Dim insertIndex = 0
                If Not Equals(Controller.Media.StartTime, TimeSpan.Zero) Then
                    insertIndex = 1
                End If

                For Each chapter As MediaChapter In data.Chapters
                    ' The chapter that begins at the saved start time is skipped, because the
                    ' start point already marks it. Every other chapter start becomes a splice
                    ' point, at increasing insert positions.
                    If Not Equals(chapter.StartTime, data.StartTime) Then
                        InsertSplicePointWithinSelectedSection(chapter.StartTime.Ticks, insertIndex)
                        insertIndex = insertIndex + 1
                    End If
                Next

                ' Names and flags are copied by index, so the rebuilt chapter list must have at
                ' least as many entries as the saved one.
                For index As Integer = 0 To data.Chapters.Count - 1
                    Dim ch = data.Chapters(index)
                    Dim ctrlch = Controller.Media.Chapters(index)

                    ctrlch.CustomNamed = ch.CustomNamed
                    ctrlch.Name = ch.Name
                    ctrlch.Enabled = ch.Enabled
                    ctrlch.VirtualChapter = ch.VirtualChapter
                Next

                ResetSelectedSplicePointLabels()
                Me.showBarBtn.Focus()
            End If
        Finally
            EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' The form fields are copied into Controller.Media, and then the whole MediaInfo is
    ''' serialized. FileMode.Create replaces any existing file, and serialization errors are
    ''' swallowed.
    ''' </summary>
    Private Sub SaveChapterization()
        Dim xml As XmlSerializer = New XmlSerializer(GetType(MediaInfo))
        Controller.Media.Caption = cmbTitle.Text
        Controller.Media.Year = txtProductionYear.Text
        Controller.Media.Description = txtDescription.Text
        Controller.Media.Source = txtSource.Text
        Controller.Media.Rating = cmbRating.SelectedText

        Dim fs As FileStream = New FileStream(ChapterizationFileName, FileMode.Create, FileAccess.ReadWrite)
        Try
            xml.Serialize(fs, Controller.Media)
        Catch
        Finally
            fs.Close()
        End Try
    End Sub

    ' Begins an update of UI (this method may be called before EndUpdate())
    Public Sub BeginUpdate()
        ' Only the outermost BeginUpdate suspends layout and subtitle evaluation, and only the
        ' matching final EndUpdate resumes them. For Begin, Begin, End, End, the resume happens at
        ' the second End.
        If _updateCount = 0 Then
            Cursor.Current = Cursors.WaitCursor
            Me.SuspendLayout()
            Controller.SuspendLayout()
            Controller.SuspendEvalSubtitles()
        End If
        _updateCount += 1
    End Sub

    ' End updating UI
    Public Sub EndUpdate()
        ' An EndUpdate made while the counter is zero does nothing, so an unmatched call cannot
        ' push the counter below zero.
        If _updateCount > 0 Then
            _updateCount -= 1
            If _updateCount = 0 Then
                Controller.ResumeEvalSubtitles()
                Controller.ResumeLayout()
                Me.ResumeLayout()
                Cursor.Current = Cursors.Default
            End If
        End If
    End Sub

    Protected Function GetVideoDurationInSeconds() As Double
        ' Ticks are 100 ns units, with 10,000,000 per second; 6,000,000,000 ticks gives 600
        ' seconds.
        Return VideoDuration / TimeSpan.TicksPerSecond
    End Function

    Private Function ToDbl(ByVal referenceTime As Long) As Double
        Return referenceTime / TimeSpan.TicksPerSecond
    End Function

    Private Sub InitializeSubtitleEditorComponents()
        Try
            ' Any failure in the constructor is logged, and ctrlSubtitleEditor is not assigned.
            ' ThreadAbortException is rethrown so that a thread abort is not swallowed here.
            ctrlSubtitleEditor = New SubtitleManagerController()
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

#End Region

    Private Sub pbEditCaption_Click(sender As Object, e As EventArgs) Handles pbEditCaption.Click

        ' The mouse down and up on the show bar are simulated before the subtitle editor starts.
        showBarBtn.Focus()
        showBarBtn_MouseDown(Me, Nothing)
        showBarBtn_MouseUp(Me, Nothing)
        Dim filteredSplicePointRefTimes As New List(Of Long)
        Dim arrDesiredChaptersArray As New List(Of Boolean)

        ' Splice times that coincide with the orange bar start or end are left out of the filtered
        ' list.
        For Each splicePointTime In arrSplicePointRefTimes
            If splicePointTime <> orangeBarStartPos AndAlso splicePointTime <> orangeBarEndPos Then
                filteredSplicePointRefTimes.Add(splicePointTime)
            End If
        Next

        Dim indexOrangeBarLeftBtn As Integer = arrSplicePointRefTimes.IndexOf(orangeBarStartPos)
        Log("indexOrangeBarLeftBtn: " + indexOrangeBarLeftBtn.ToString)
        Dim indexOrangeBarRightBtn As Integer = arrSplicePointRefTimes.IndexOf(orangeBarEndPos)
        Log("indexOrangeBarRightBtn: " + indexOrangeBarRightBtn.ToString)
        Dim startIndex As Integer = 0
        Dim endIndex As Integer = arrDesiredChapters.Count - 1
        ' The desired chapter list is trimmed by one entry at each end where an orange bar sits on
        ' a splice point. With 5 chapters and both bars on splice points, entries 1 to 3 are kept.
        If indexOrangeBarLeftBtn > -1 Then
            startIndex = 1
        End If
        If indexOrangeBarRightBtn > -1 Then
            endIndex = arrDesiredChapters.Count - 2
        End If
        Log("startIndex: " + startIndex.ToString)
        Log("endIndex: " + endIndex.ToString)
        For i As Integer = startIndex To endIndex
            arrDesiredChaptersArray.Add(arrDesiredChapters(i))
        Next

        ' The subtitle path is <local capture folder>\T<tuner id>\<media base name>.srt.
        Dim srtFile = Path.Combine(_cv247Host.GetLocal247CaptureFolder().FullName, String.Format("T{0}\{1}", mEqTag.TunerFriendlyID.ToString, Path.ChangeExtension(Path.GetFileName(mEqTag.FileName), ".srt")))

        ctrlSubtitleEditor.StartProcess(mEqTag.FileName, player.CurrentPositionIn100NanoSec, srtFile, Me.Handle.ToInt64)
        SubtitleEditorProcess = ctrlSubtitleEditor.SubtitleEditorProcess

        ' The editor's output is read to the end before WaitForExit, which avoids a deadlock when
        ' its output buffer fills. Both calls block the UI thread until the editor exits.
        Dim msg = SubtitleEditorProcess.StandardOutput.ReadToEnd()
        SubtitleEditorProcess.WaitForExit()
        ' The new end position is the text between the 7-character marker "##$$EP_" and "_EP##$$";
        ' for "##$$EP_12345_EP##$$" it is "12345". When either marker is missing, nothing changes.
        Dim stTagMark = msg.IndexOf("##$$EP_")

        Dim enTagMark = msg.IndexOf("_EP##$$")
        If stTagMark > -1 AndAlso enTagMark > -1 Then
            Dim newPositionString = msg.Substring(stTagMark + 7, enTagMark - stTagMark - 7)
            btnRightPosition.Focus()
            OnMouseDownRightOrangeButton(False)
            ' The position string is converted to Long implicitly when it is passed to this call.
            UpdateCVPlayerCurrentPosition(newPositionString, VideoEditButtons.OrangeBarRightButton)
            btnRightPosition.Left = RIGHT_BUTTON_LEFT + BAR_WIDTH2 * player.CurrentPositionIn100NanoSec / VideoDuration
            Try
                ' The action and button states are cleared before the end point is set from the
                ' current position. Failures there are logged, and the right display is still
                ' updated.
                cntAction = CurrentAction.None
                ButtonClicked = ButtonClickStatus.NoneButtonClicked
                SetEndPointByCurrentPosition(False)
                ResetShowBarButtonLeftPosition()
            Catch ex As Exception
                Log(ex.ToString)
            End Try
            UpdateRightDisplayControl()
        End If
    End Sub

    ''' <summary>
    ''' The player is paused and seeked only when forced or when the position differs. The position
    ''' is still recorded in the bar variable chosen by vbeb. When there is no player, nothing is
    ''' done at all.
    ''' </summary>
    Private Sub UpdateCVPlayerCurrentPosition(newPosition As Long, vbeb As VideoEditButtons, Optional forceToSeek As Boolean = False)
        If Not IsNothing(player) Then
            If forceToSeek OrElse player.CurrentPositionIn100NanoSec <> newPosition Then
                player.Pause()
                player.CurrentPositionIn100NanoSec = newPosition
                plPlayer.Refresh()
            End If

            Select Case vbeb
                Case VideoEditButtons.OrangeBarLeftButton
                    orangeBarStartPos = newPosition
                Case VideoEditButtons.OrangeBarRightButton
                    orangeBarEndPos = newPosition
                Case VideoEditButtons.GreenBarButton
                    greenbarLastPlayerPosition = newPosition
            End Select

        End If
    End Sub

    Private Sub UpdateCVPlayerCurrentPositionDbl(newPosition As Double, vbeb As VideoEditButtons)
        ' Converts seconds to ticks; 2.5 seconds gives 25,000,000.
        UpdateCVPlayerCurrentPosition(CType(1.0E7 * newPosition, Long), vbeb)
    End Sub

    Private Function IsPlayerCurrentPositionNearEnd() As Boolean
        ' True once the position is within MINIMAL_TIME_STEP of the video's end.
        Return player.CurrentPositionIn100NanoSec + MINIMAL_TIME_STEP >= VideoDuration
    End Function

    Private Property mFootPedalStatus As FootPedalStatus

    ''' <summary>
    ''' Each iteration claims syncPointPlayWhileNavigate by changing it from 0 to 1 and releases it
    ''' in the Finally. If another run already holds it, the loop exits without touching the flag.
    ''' Only the first pedal, Pedals(0), is read.
    ''' </summary>
    Private Sub OnPlayWhileNavigate()
        While onPlayAndSeek
            Try
                If Interlocked.CompareExchange(syncPointPlayWhileNavigate, 1, 0) <> 0 Then
                    Log("syncPointPlayWhileNavigate: reentrancy!!!")
                    Exit While
                End If
            Catch ex As Exception
                LogException(ex)
            End Try

            Try
                Dim pedal = Footpedals.Pedals(0)
                If pedal.FastForwardPressed Then
                    NavigateOn(editButton, ReadFootpedalQuickJumpPeriod)

                ElseIf pedal.RewindPressed Then
                    NavigateOn(editButton, -ReadFootpedalRewindAndPausePeriod)
                End If

                If pedal.StartStopPressed Then
                    currentFrames = CType(navigateFrameList.Item(9), Bitmap())
                    ' Playback stops the loop when the position is already past the limit for the
                    ' button being edited: the end point for the left bar, the video end for the
                    ' right bar, or outside the orange range for the green bar.
                    If editButton = VideoEditButtons.OrangeBarLeftButton AndAlso player.CurrentPositionIn100NanoSec >= orangeBarEndPos Then
                        Exit While
                    End If
                    If editButton = VideoEditButtons.OrangeBarRightButton AndAlso player.CurrentPositionIn100NanoSec >= VideoDuration Then
                        Exit While
                    End If
                    If editButton = VideoEditButtons.GreenBarButton Then
                        If player.CurrentPositionIn100NanoSec < orangeBarStartPos _
                            Or player.CurrentPositionIn100NanoSec >= orangeBarEndPos Then
                            Exit While
                        End If
                        StopOrangebarTimer()
                    End If

                    currentFrames = CType(navigateFrameList.Item(8), Bitmap())
                    ResetNavigationIconsPosition()
                    imageIndex = 0
                    fadedIn = False
                    StartFadeinTimer()
                    If Not onPlayAndSeek Then
                        Exit While
                    End If
                    ' Playback runs for the pedal's play period. The inner loop polls every 10 ms
                    ' and pauses as soon as onPlayAndSeek is cleared, so stopping takes effect
                    ' without waiting for the timed play to end.
                    Dim n = ReadFootpedalPlayPeriod()
                    If n > 0 Then
                        player.Pause()
                        If player.State = VelreZa.PlayerState.Playing Then
                            cntAction = CurrentAction.PlayVideo
                        End If
                        If editButton = VideoEditButtons.OrangeBarLeftButton OrElse editButton = VideoEditButtons.OrangeBarRightButton Then
                            ResetShowBarButtonLeftPosition()
                            StartOrangebarTimer()
                        Else
                            StopOrangebarTimer()
                            StartGreenbarTimer()
                        End If

                        player.PlayTimed(n)

                        While player.State = VelreZa.PlayerState.Playing
                            If Not onPlayAndSeek Then
                                player.Pause()
                                Exit While
                            End If
                            Thread.Sleep(10)
                        End While
                    End If
                Else
                    ' With start/stop not held, the loop idles for 100 ms between polls.
                    Thread.Sleep(100)
                End If
            Catch ex As System.Threading.ThreadAbortException
                ' thread was probably aborted, so don't
                ' log this situation as an error
            Catch ex As Exception
                LogException(ex)
            Finally
                syncPointPlayWhileNavigate = 0
            End Try
        End While
    End Sub

    ''' <summary>
    ''' Only the last running instance reacts to the pedal. An invalid pedal combination stops
    ''' play-while-navigate and pauses the player.
    ''' </summary>
    Private Sub OnFootPedalPressed(sender As Object, e As FootpedalEventArgs)
        Try
            If Not IsLastRunningInstance() Then
                Return
            End If
            Dim fPedal = Footpedals.Pedals(e.index)
            If IsFootPedalAtInvalidStatus(fPedal) Then
                WaitForPlayWhileNavigateToComplete(False)
                player.Pause()
                Return
            End If
            ' When start/stop is pressed while fast forward or rewind is held, play-while-navigate
            ' starts; pressed alone, it starts playback if the player is not already playing. Each
            ' branch then sets its button's bit in mFootPedalStatus.
            If e.button.IsStartStop Then
                'PAUSE
                If fPedal.FastForwardPressed Then
                    StartPlayWhileNavigate()
                ElseIf fPedal.RewindPressed Then
                    StartPlayWhileNavigate()
                ElseIf Not IsPlayerPlaying() Then
                    PlayerToggleStateChange(True)
                End If
                Me.mFootPedalStatus = Me.mFootPedalStatus Or FootPedalStatus.StartStopPressed
            ElseIf e.button.IsFastForward Then
                'FF
                If fPedal.StartStopPressed Then
                    player.Pause()
                    NavigateOn(editButton, ReadFootpedalQuickJumpPeriod)
                    StartShortStrokeCountingTimer(0)
                    StartPlayWhileNavigate()
                ElseIf fPedal.FastForwardPressed Then
                    NavigateOn(editButton, ReadFootpedalQuickJumpPeriod())
                    StartShortStrokeCountingTimer(0)
                End If
                Me.mFootPedalStatus = Me.mFootPedalStatus Or FootPedalStatus.FastForwardPressed
            ElseIf e.button.IsRewind Then
                'RW
                If fPedal.StartStopPressed Then
                    player.Pause()
                    NavigateOn(editButton, -ReadFootpedalQuickJumpPeriod())
                    StartShortStrokeCountingTimer(0)
                    StartPlayWhileNavigate()
                ElseIf fPedal.RewindPressed Then
                    NavigateOn(editButton, -ReadFootpedalQuickJumpPeriod())
                    StartShortStrokeCountingTimer(0)
                End If
                Me.mFootPedalStatus = Me.mFootPedalStatus Or FootPedalStatus.RewindPressed
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub OnFootPedalRelease(sender As Object, e As FootpedalEventArgs)
        Try
            If Not IsLastRunningInstance() Then
                Return
            End If
            ' The short-stroke timer is stopped before anything else. Any running navigation is
            ' waited for, and playback is paused if the player is playing.
            Me.StopShortStrokeCountingTimer()
            Dim fPedal = Footpedals.Pedals(e.index)

            Dim pedalButton As ElvaRia.Components.FootpedalLibrary.FootpedalButton = fPedal.GetActiveFootPedalButton()
            If IsFootPedalAtInvalidStatus(fPedal) Then
                WaitForPlayWhileNavigateToComplete(False)
                player.Pause()
                Return
            End If
            WaitForPlayWhileNavigateToComplete(False)
            If IsPlayerPlaying() Then
                PlayerToggleStateChange(True)
            End If

            ' Xor clears the bit that the matching press set with Or. A release with no matching
            ' press would set the bit instead.
            If e.button.IsRewind Then
                Me.mFootPedalStatus = Me.mFootPedalStatus Xor FootPedalStatus.RewindPressed
            ElseIf e.button.IsFastForward Then
                Me.mFootPedalStatus = Me.mFootPedalStatus Xor FootPedalStatus.FastForwardPressed
            ElseIf e.button.IsStartStop Then
                Me.mFootPedalStatus = Me.mFootPedalStatus Xor FootPedalStatus.StartStopPressed
                ' Releasing start/stop with nothing else held rewinds by the rewind-and-pause
                ' period.
                If fpc.IsFootPedalInitial(Me.mFootPedalStatus) Then
                    NavigateOn(editButton, -ReadFootpedalRewindAndPausePeriod)
                End If
            End If

            ' The buttons still held decide what follows: playback resumes from the current
            ' position, with the seek forced, or fast forward or rewind navigation continues. When
            ' no buttons remain, the status is reset.
            If fpc.IsFootPedalPlay(Me.mFootPedalStatus) Then
                UpdateCVPlayerCurrentPosition(player.CurrentPositionIn100NanoSec, editButton, True)
                PlayerToggleStateChange(True)
            ElseIf fpc.IsFootPedalFF(Me.mFootPedalStatus) Then
                NavigateOn(editButton, ReadFootpedalQuickJumpPeriod)
                StartPlayWhileNavigate()
            ElseIf fpc.IsFootPedalRW(Me.mFootPedalStatus) Then
                NavigateOn(editButton, -ReadFootpedalQuickJumpPeriod())
                StartPlayWhileNavigate()
            End If

            If fpc.IsFootPedalInitial(Me.mFootPedalStatus) Then
                ResetFootPedalStatus()
            End If

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

End Class
