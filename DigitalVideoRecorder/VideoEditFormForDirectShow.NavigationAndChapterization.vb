Option Strict On

Imports System.Linq
Imports System.Collections.Generic
Imports System.IO

Imports ElvaRia
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.Configuration
Imports CaptureAndConvert.VelreZa
Imports CaptureAndConvert.Utilities
Imports CaptureAndConvert.LogUtil
Imports System.ComponentModel
Imports System.Xml.Serialization

Partial Public Class VideoEditFormForDirectShow
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region


#Region "Variables Declaration"

#End Region


#Region "Controls"

#End Region


#Region "Methods"

    ''' <summary>
    ''' Moves the chapter slider's position in the player.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub MoveChapterSlider()

        ' Maps the mouse X inside grpVideoPreview onto the current chapter's range and seeks the
        ' player there. Errors are only logged, so the button may already have moved when the seek
        ' fails.
        Try
            Dim positionX, startPos, barEndPos As Integer
            Dim endPoint As Point

            ' get the current location of the mouse
            endPoint = grpVideoPreview.PointToClient(MousePosition)
            positionX = endPoint.X
            ' While a last X is recorded, a mouse still over the button's previous span is
            ' ignored; leaving that span clears it so the button follows again.
            If _chapterCurrentPosBtnLastXPosition > 0 Then
                If _chapterCurrentPosBtnLastXPosition <= positionX And positionX <= (_chapterCurrentPosBtnLastXPosition + chapterCurrentPosButton.Width) Then
                    ' if the button has already been positioned in the last mouse location then simply return
                    Exit Sub
                ElseIf positionX < _chapterCurrentPosBtnLastXPosition Then
                    _chapterCurrentPosBtnLastXPosition = 0
                ElseIf positionX > (_chapterCurrentPosBtnLastXPosition + chapterCurrentPosButton.Width) Then
                    _chapterCurrentPosBtnLastXPosition = 0
                End If
            End If

            ' set the start and end of how far the slider can go
            startPos = ChapterLabelCurrentFrameFill.Left
            barEndPos = ChapterLabelCurrentFrameFill.Left + ChapterLabelCurrentFrameFill.Width
            ' Clamped to the fill label so the seek fraction below stays between 0 and 1.
            If positionX > barEndPos Then
                positionX = barEndPos
            ElseIf positionX < startPos Then
                positionX = startPos
            End If
            ' Set the location of the button
            chapterCurrentPosButton.Location = New Point(Convert.ToInt32(positionX - chapterCurrentPosButton.Width / 2.0), chapterCurrentPosButton.Location.Y)

            ' Set the player position with respect to the location of the mouse
            Dim totalChapterDuration As Long = currentChapterEnd - currentChapterStart
            ' Fraction of the bar times the chapter length, in 100-ns units. Example: fill at Left
            ' 100, Width 200, mouse at 150, chapter 40,000,000 long (4 s) gives 0.25 and a seek to
            ' start + 10,000,000. A zero-width bar gives NaN, which Convert.ToInt64 rejects,
            ' ending in the log.
            player.CurrentPositionIn100NanoSec = currentChapterStart + Convert.ToInt64((positionX - ChapterLabelCurrentFrameFill.Left) / (ChapterLabelCurrentFrameFill.Width) * totalChapterDuration)

        Catch ex As Exception
            Log(String.Format("An error occurred while moving the chapter slider. Details: {0}", ex.ToString()))
        End Try

    End Sub

    ''' <summary>
    ''' Fills frames(0) to frames(14) with copies of original at rising opacity, so the caller must
    ''' pass an array of at least 15 elements. Alpha steps by 0.1 from 0 and is held at 1 once
    ''' reached, so roughly the last five frames are fully opaque.
    ''' </summary>
    Private Sub LoadBitmapFrames(ByVal original As Bitmap, ByRef frames As Bitmap())

        Dim alphaValue As Single = 0

        For i As Integer = 0 To 14
            Dim newImage As Bitmap = New Bitmap(original, original.Size)

            ' draw each frame onto an image, fading in as we go
            Dim frame As Graphics = Graphics.FromImage(newImage)
            ' The copy only supplies size and format; it is cleared so the faded draw below is not
            ' laid over an opaque copy of the same picture.
            frame.Clear(Color.Transparent)

            ' draw the frames with fading for each frame
            Dim cm As New System.Drawing.Imaging.ColorMatrix

            cm.Matrix00 = 1.0F
            cm.Matrix11 = 1.0F
            cm.Matrix22 = 1.0F
            cm.Matrix44 = 1.0F
            ' Matrix33 scales the alpha channel; the other diagonal entries leave colour and the
            ' homogeneous term unchanged.
            cm.Matrix33 = alphaValue

            Dim ia As New System.Drawing.Imaging.ImageAttributes

            ia.SetColorMatrix(cm)

            frame.DrawImage(original, _
            New Rectangle(0, 0, original.Width, original.Height), _
                    0, 0, original.Width, original.Height, _
                    GraphicsUnit.Pixel, ia)
            ia.Dispose()
            frame.Dispose()

            frames(i) = newImage

            ' increment the alpha level
            alphaValue += 0.1F

            ' check if the value is more than 1, if it is cap it off
            If alphaValue >= 1 Then
                alphaValue = 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rewinds the playback of the video based on user's given time
    ''' </summary>
    ''' <param name="fSpan"></param>
    ''' <remarks></remarks>
    Private Sub LeftFrameNavigate(ByVal fSpan As Long)

        Try
            ' Restarts the fade animation from its first image each time the position jumps.
            navigatePicLocationY = 296
            imageIndex = 0
            fadedIn = False
            fadeInTimer.Enabled = True

            ' calculate the new pos
            If (player.CurrentPositionIn100NanoSec + fSpan) < 0 Then
                player.CurrentPositionIn100NanoSec = 0
            ElseIf (player.CurrentPositionIn100NanoSec + fSpan) > player.DurationInRefTime Then
                player.CurrentPositionIn100NanoSec = player.DurationInRefTime
            Else
                player.CurrentPositionIn100NanoSec += fSpan
            End If

        Catch ex As Exception
            Log(String.Format("An error occurred while doing left frame navigation. Details: {0}", ex.ToString()))
        End Try

    End Sub

    ''' <summary>
    ''' Toggles the player state. 
    ''' >If the current state is playing, the player is stopped. The player is continued to play if it is in the Pause state.
    ''' </summary>
    Private Sub PlayerToggleStateChange()

        Try
            ' Item 9 of navigateFrameList is shown when pausing and item 8 when playing, so the
            ' list must hold at least ten entries.
            If player.State = PlayerState.Playing Then
                ' Causes the player to stop playing at the current position
                currentFrames = CType(navigateFrameList.Item(9), Bitmap())

                navigatePicLocationY = 296
                ' prepare the index to the beginning of bitmap range occurence
                imageIndex = 0

                fadedIn = False

                ' start fading in
                fadeInTimer.Enabled = True

                ' After the pause the position is nudged half a second (5,000,000 units) and back
                ' again. The nudge goes forward unless that would pass the end, then backward; the
                ' second call cancels the first unless the first was clamped at 0 or the end.
                player.Pause()
                stateToggleButton.Text = "Play"

                ' After pressing the Pause button, the player's state shows that it is Stopped but the video is still moving forward. 
                ' The hack/fix for this issue is to force the player to rewind one step backwards and then refresh. 
                ' This will force the video picture to show.

                Dim jumpFrame As Double = Convert.ToDouble(IIf(((player.CurrentPosition + 1.0 / 2) < player.Duration), 1.0 / 2, -1.0 / 2))

                ' Rewind video backward
                LeftFrameNavigate(Convert.ToInt64((jumpFrame * ONE_HUNDRED_NANO_SECS)))

                ' Rewind video forward
                LeftFrameNavigate(Convert.ToInt64(-jumpFrame * ONE_HUNDRED_NANO_SECS))

            Else
                ' Causes the player to start playing
                currentFrames = CType(navigateFrameList.Item(8), Bitmap())

                navigatePicLocationY = 296
                ' prepare the index to the beginning of bitmap range occurence
                imageIndex = 0

                fadedIn = False

                ' start fading in
                fadeInTimer.Enabled = True

                player.Play()
                stateToggleButton.Text = "Pause"

            End If

        Catch ex As Exception
            Log("Encountered an exception in PlayerToggleStateChange" & vbNewLine & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the help tooltip for the callout of the shortcut keys to navigate through the player.
    ''' </summary>
    ''' <param name="barLocY"></param>
    ''' <remarks></remarks>
    Private Sub ShowNavigationToolTip(ByVal barLocY As Integer)

        Try
            ' Instantiate the balloon tooltip
            _showNavigateTooltip.Style = CBalloonToolTip.ttStyleEnum.TTBalloon
            _showNavigateTooltip.Icon = CBalloonToolTip.ttIconType.TTIconInfo
            _showNavigateTooltip.Title = "Press the following shortcut keys to navigate through the show: "
            ' Left-column entries are padded to about 30 characters so the forward keys form a
            ' second column. Convert.ToString uses the current culture, so 0.5 takes the local
            ' decimal separator and the padding deducts that string's length.
            _showNavigateTooltip.TipText = "A: 60 seconds backward".PadRight(30, " "c) & _
                                "L: 60 seconds forward" & vbNewLine & _
                                "S: 10 seconds backward".PadRight(30, " "c) & _
                                "K: 10 seconds forward" & vbNewLine & _
                                "D: 1 second backward".PadRight(31, " "c) & _
                                "J: 1 second forward" & vbNewLine & _
                                "F: " & Convert.ToString(0.5) & " second backward".PadRight(27 - 0.5.ToString.Length, " "c) & _
                                "H: " & Convert.ToString(0.5) & " second forward" & vbNewLine & _
                                "G: Pause / Resume"

            _showNavigateTooltip.PopupOnDemand = True

            ' Associate the handle of the parent control
            _showNavigateTooltip.CreateToolTip(grpVideoPreview.Handle.ToInt32())

            ' Displayes the message with that is associated with the nearest chapter split time.
            _showNavigateTooltip.Show(ChapterLabelCurrentFrameFill.Location.X + grpVideoPreview.Location.X, barLocY + LabelCurrentFrameFill.Height, Me.Handle.ToInt32())

        Catch ex As Exception
            Log(String.Format("An error occurred while showing the navigation tooltip. Details: {0}", ex.ToString()))
        End Try

    End Sub

    Private Sub HideNavigationToolTip()

        Try
            _showNavigateTooltip.Destroy()

        Catch ex As Exception
            Log(String.Format("An error occurred while hiding the navigation tooltip. Details: {0}", ex.ToString()))
        End Try

    End Sub

    Private Sub Log(ByVal msg As String)
        DVRUtility.Log(msg)
    End Sub

    ''' <summary>
    ''' A handler to handle the Popup event of the contextmenu that contains options to 
    ''' perform an action over a chapter split time.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub SplitTimesContextMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles SplitTimesContextMenu.Popup

        ' get the number of split times selected in the list view.
        Dim selectedSplitTimesCount As Integer = ListViewChapterSplitTimes.SelectedIndices.Count

        ' rename menu item is visible only when one split time is selected on the list.
        RenameMenuItem.Enabled = selectedSplitTimesCount = 1

        ' auto seg menu item is visible only when one split time is selected on the list.
        AutoSegMenuItem.Enabled = selectedSplitTimesCount = 1

        ' merge menu item is visible only when 2 or more split times are selected on the list.
        MergeMenuItem.Enabled = selectedSplitTimesCount > 1

    End Sub

    ''' <summary>
    ''' Handles the Rename menuitem Click event of the contextmenu when the ListView is displaying the 
    ''' list of split times related to the chapters
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RenameMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RenameMenuItem.Click

        Dim item As ListViewItem
        ' Assumes exactly one selected item; the context menu enables Rename only then, so a call
        ' with nothing selected throws.
        item = ListViewChapterSplitTimes.SelectedItems(0)

        item.BeginEdit()

    End Sub

    ''' <summary>
    ''' Handles the event when editing of the ListView item is finished in the chapter split time list.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub ListViewChapterSplitTimes_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles ListViewChapterSplitTimes.AfterLabelEdit
        ' Label is Nothing when the edit is cancelled; blank names are cancelled too so the item
        ' keeps its previous text.
        If Not e.Label Is Nothing AndAlso e.Label.Trim() <> String.Empty Then
            ' Names are keyed by split time, not list position, so they stay with the boundary
            ' when chapters are merged or split. List index i must match chapterRefTimes(i).
            Dim splitTime As Long = chapterRefTimes(e.Item)
            ' Update the custom named list
            customNamedItems(splitTime) = e.Label
        Else
            e.CancelEdit = True
        End If
    End Sub

    ''' <summary>
    ''' Checks whether an item in the list is a custom named one
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function IsCustomNamed(ByVal index As Integer) As Boolean
        ' Keys are boxed Long values; a lookup must pass a Long, because an Integer of the same
        ' value is a different key.
        Return customNamedItems.Contains(chapterRefTimes(index))
    End Function

    ''' <summary>
    ''' Gets the custom name assigned to the list item
    ''' </summary>
    ''' <param name="index"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetCustomName(ByVal index As Integer) As String
        ' Returns an empty string when the time has no custom name, since the missing entry reads
        ' as Nothing.
        Return Convert.ToString(customNamedItems(chapterRefTimes(index)))
    End Function

    ''' <summary>
    ''' Gets the full path to the XML file that contains the layout about the chapter split times.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ChapterizationFileName() As String
        ' Creates the capture folder if needed. The file takes only the video's base name, so
        ' match.wmv maps to match.chapterization.xml, and videos sharing a base name share one
        ' file.
        Dim videoFolder As String = DirectShowUtils.Instance.GetFullPathToDefaultCaptureFolder(CaptureAndConvert.ApplicationSource.DVR)
        If Not Directory.Exists(videoFolder) Then
            Directory.CreateDirectory(videoFolder)
        End If
        Return Path.Combine(videoFolder, Path.GetFileNameWithoutExtension(videofilename) & ".chapterization.xml")
    End Function

    ''' <summary>
    ''' Gets the MediaInfo object from the serialized XML file 
    ''' </summary>
    ''' <param name="fullPathToChapterizationXmlFile"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function GetMediaInfo(ByVal fullPathToChapterizationXmlFile As String) As ElvaRia.Components.MediaEditor.MediaInfo
        Dim XMLSerializer As New XmlSerializer(GetType(ElvaRia.Components.MediaEditor.MediaInfo))
        Dim info As ElvaRia.Components.MediaEditor.MediaInfo = Nothing
        Dim stream As FileStream = Nothing

        Try

            ' A missing file or any read or parse error yields Nothing; callers must check for it.
            ' DTDs are prohibited and no resolver is set, so external references in the file are
            ' not fetched.
            If File.Exists(fullPathToChapterizationXmlFile) Then
                stream = New FileStream(fullPathToChapterizationXmlFile, FileMode.Open, FileAccess.Read)
                Dim settings As New System.Xml.XmlReaderSettings()
                settings.DtdProcessing = System.Xml.DtdProcessing.Prohibit
                settings.XmlResolver = Nothing
                info = CType(XMLSerializer.Deserialize(System.Xml.XmlReader.Create(stream, settings)), MediaInfo)
            End If

            Return info

        Catch ex As Exception
            Return info
        Finally
            ' Closed whether or not deserialization succeeded.
            If Not IsNothing(stream) Then
                stream.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Loads the chapterization information of the video. 
    ''' >Currently chapterization information is done through simple cutting of single split time.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LoadChapterization()

        ' Get the chapterization file name
        If File.Exists(ChapterizationFileName()) Then
            ' Get the information from the XML file
            Dim XMLSerializer As New XmlSerializer(GetType(ElvaRia.Components.MediaEditor.MediaInfo))
            Dim info As ElvaRia.Components.MediaEditor.MediaInfo = GetMediaInfo(ChapterizationFileName())

            ' If there is no info details, then bail out
            If info Is Nothing Then
                Exit Sub
            End If

            ' Load the existing chapterization information
            ListViewChapterSplitTimes.SuspendLayout()

            ResetChapterTimesArray()

            ' Remove the existing split labels
            RemoveSplitLabels()

            ' Names from a previously loaded video are dropped before the file's names are added.
            customNamedItems.Clear()

            ' Set the video title
            Me.txtTitle.Text = info.Caption

            ' Load the chapter information
            For Each chapter As MediaChapter In info.Chapters
                ' Do not add the first chapter to the split times as its always 0
                If Not chapter.StartTime = TimeSpan.Zero Then
                    chapterRefTimes.Add(chapter.StartTime.Ticks)
                End If

                If chapter.CustomNamed Then
                    ' Stored under the Long tick count, matching the keys written by
                    ' AfterLabelEdit.
                    customNamedItems(chapter.StartTime.Ticks) = chapter.Name
                End If
            Next

            ' Display the chapter splits
            DisplayChapterSplits()

            ' Set the selection
            Dim counter As Integer = 1
            ' List item i takes its checked state from saved chapter i, so DisplayChapterSplits
            ' must produce items in saved order and no more of them than saved chapters, or the
            ' index is out of range.
            For Each item As ListViewItem In ListViewChapterSplitTimes.Items
                Dim chapter As MediaChapter = info.Chapters(item.Index)
                item.Checked = chapter.Enabled
            Next

            ListViewChapterSplitTimes.ResumeLayout()
        End If

    End Sub

    ''' <summary>
    ''' Saves the chapterization information of the currently edited video.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SaveChapterization()

        ' Create the information that represents the new chapterization of the video
        Dim newInfo As New ElvaRia.Components.MediaEditor.MediaInfo
        newInfo.Caption = txtTitle.Text
        ' chapterRefTimes must not be empty; its last entry is the end of the final chapter.
        newInfo.EndTime = TimeSpan.FromTicks(chapterRefTimes.Item(chapterRefTimes.Count - 1))

        ' Create the chapters
        For Each item As ListViewItem In ListViewChapterSplitTimes.Items

            Dim newChapter As New MediaChapter
            newChapter.StartTime = TimeSpan.FromTicks(chapterRefTimes.Item(item.Index))
            ' Chapter i runs from boundary i to i + 1, so there must be one more boundary than
            ' list items. Example: three chapters need four entries, such as 0, A, B and the end
            ' time.
            newChapter.EndTime = TimeSpan.FromTicks(chapterRefTimes.Item(item.Index + 1))
            newChapter.CustomNamed = IsCustomNamed(item.Index)
            ' IIf evaluates both branches, so GetCustomName runs for every item; for a non-custom
            ' item it returns an empty string that is discarded.
            newChapter.Name = Convert.ToString(IIf(newChapter.CustomNamed, GetCustomName(item.Index), item.Text))
            newChapter.Enabled = item.Checked

            ' Add the new chapter to the chapter collection
            newInfo.Chapters.Add(newChapter)
        Next

        ' Serialize to XML
        Dim stream As FileStream = Nothing
        Try
            ' FileMode.Create replaces any existing file. Failures are only logged; the caller is
            ' not told the save failed.
            stream = New FileStream(ChapterizationFileName(), FileMode.Create, FileAccess.ReadWrite)
            Dim XMLSerializer As New XmlSerializer(GetType(ElvaRia.Components.MediaEditor.MediaInfo))
            XMLSerializer.Serialize(stream, newInfo)

        Catch ex As Exception
            Log("An error occurs while saving chapterization information" & vbNewLine & ex.ToString())
        Finally
            If Not stream Is Nothing Then
                stream.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Populates the ratings and adds to the corresponding control.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub PopulateRatings()
        Try
            Dim ratings As List(Of ElvaRia.Rating) = ElvaRia.Resources.GetRatingsInfo()
            cmbRating.DisplayMember = "Title"

            ' Add the Please Choose an Age Rating default value
            ' The placeholder with ID 0 is always at index 0 and selected by default, so index 0
            ' means no rating chosen.
            Dim rating As New ElvaRia.Rating(0, "Please choose a rating", String.Empty)
            cmbRating.Items.Add(rating)

            ' A Nothing list is logged and leaves only the placeholder.
            If Not ratings Is Nothing Then
                For Each aRating As ElvaRia.Rating In ratings
                    cmbRating.Items.Add(aRating)
                Next
            Else
                Log("No ratings are loaded.")
            End If

            cmbRating.SelectedIndex = 0

        Catch ex As Exception
            Log(String.Format("An error occurred while populating the video ratings. Details: {0}", ex.ToString()))
        End Try
    End Sub

    Private Sub txtBroadcastDate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroadcastDate.Click

        mncBroadcastDate.Visible = True
        ' The text box sits inside grpVideoSummary, so the group's location is added to place the
        ' calendar 2 pixels below the box; this holds while the calendar and the group share a
        ' parent.
        mncBroadcastDate.Location = New Point(txtBroadcastDate.Location.X + grpVideoSummary.Location.X, txtBroadcastDate.Location.Y + grpVideoSummary.Location.Y + txtBroadcastDate.Height + 2)

    End Sub

    Private Sub mncBroadcastDate_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles mncBroadcastDate.DateSelected

        ' Only the first day of the selection is used, in the current culture's short date
        ' pattern.
        txtBroadcastDate.Text = mncBroadcastDate.SelectionRange.Start.ToShortDateString()
        mncBroadcastDate.Visible = False

    End Sub

    Private Sub txtBroadcastDate_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBroadcastDate.LostFocus

        ' Clicking the calendar takes focus from the text box; it stays open then so the date can
        ' be picked.
        If Not mncBroadcastDate.Focused Then
            mncBroadcastDate.Visible = False
        End If

    End Sub

    Private Sub VideoEditForm_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _
        grpVideoPreview.MouseDown, grpChapterSummary.MouseDown, pnlListEdit.MouseDown, grpVideoSummary.MouseDown, Me.MouseDown

        ' A click on the form or any listed group or panel closes the calendar.
        mncBroadcastDate.Visible = False

    End Sub

    Private Sub DisableVideoMetadataFields()

        ' Labels are disabled with their fields so they grey out together. The calendar opens only
        ' from a click on txtBroadcastDate, which a disabled box no longer receives.
        lblSeries.Enabled = False
        txtSeries.Enabled = False
        lblDescription.Enabled = False
        txtDescription.Enabled = False
        lblRating.Enabled = False
        cmbRating.Enabled = False
        lblChannel.Enabled = False
        txtChannel.Enabled = False
        lblBroadcastDate.Enabled = False
        txtBroadcastDate.Enabled = False
        lblProductionYear.Enabled = False
        txtProductionYear.Enabled = False
        lblCreator.Enabled = False
        txtCreator.Enabled = False

    End Sub

#End Region

End Class
