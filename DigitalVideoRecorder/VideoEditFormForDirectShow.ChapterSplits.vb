' Manages the chapter split points of the loaded video and keeps three views of them in step: the
' sorted chapterRefTimes list of boundary times, the rows of ListViewChapterSplitTimes, and the
' orange marker labels over the position bar. ResetChapterTimesArray seeds the list with 0 and the
' duration, so N entries describe N - 1 chapters and row i spans entries i and i + 1. Split points
' come from fixed-interval auto segmenting of the whole video or of one chapter, or from other
' handlers. Each change updates chapterRefTimes first and then calls a Display or Rename method,
' which rebuilds or renumbers rows, refreshes the subtitle column and redraws markers. The
' remaining members format times, drive the whole-video and current-chapter sliders, and expose
' the split mode and output folder.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.IO
Imports ElvaRia.Components.DVRUtility
Imports DirectX.Capture
Imports CaptureAndConvert
Imports System.Drawing
Imports ElvaRia.Upload.Components
Imports System.Collections.Generic
Imports ElvaRia.LiveCaptionSync
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Res.SharedStrings
Imports ElvaRia.Components.CommonFolder

Partial Public Class VideoEditFormForDirectShow
	Inherits System.Windows.Forms.Form



	''' <summary>
	''' Returns the index of the chapter row whose half-open span [start, next) holds refTime,
	''' scanning consecutive pairs of chapterRefTimes. A time outside every span, or a list with
	''' fewer than two entries, yields 0.
	''' </summary>
	Private Function GetCurrentChapterAt(ByVal refTime As Long) As Integer
		' This method asumes the Chapters collection is kept
		' sorted by the Start and Stop ref times

		If chapterRefTimes.Count <= 1 Then
			Return 0
		End If

		Dim element As Integer
		For element = 0 To chapterRefTimes.Count - 3
			Dim startTime As Long = chapterRefTimes.Item(element)
			Dim endTime As Long = chapterRefTimes.Item(element + 1)

			If startTime <= refTime And refTime < endTime Then
				Return element
			End If
		Next

		' When the loop finishes, VB leaves element one past its end value, which is Count - 2,
		' the last chapter's index. With only two entries the loop never runs and element stays 0,
		' which is also Count - 2. So this checks the last span and returns its index.
		If chapterRefTimes.Item(chapterRefTimes.Count - 2) <= refTime And refTime < chapterRefTimes.Item(chapterRefTimes.Count - 1) Then
			Return element
		End If

		Return 0
	End Function

	''' <summary>
	''' Formats a reference time as hh:mm:ss after dividing it by ONE_HUNDRED_NANO_SECS to get
	''' seconds. Despite its name, currentMinute holds the seconds part. Example: a time of 3725
	''' seconds gives secs 5, mins (3720 / 60) Mod 60 = 2 and hr (62 - 2) / 60 = 1, so "01:02:05".
	''' </summary>
	Private Function TimeNotation(ByVal seconds As Long) As String
		Dim totalSecondsAsDouble As Double = CDbl(seconds / ONE_HUNDRED_NANO_SECS)
		Dim hr, mins, secs As Integer
		Dim currentMinute As Integer
		' If the rounded value cannot be converted to Integer, the exception is swallowed and the
		' seconds part stays 0.
		Try
			currentMinute = CInt(Math.Round(totalSecondsAsDouble) Mod 60)
		Catch ex As Exception

		End Try

		' Only the seconds part was rounded; CInt here rounds the fractional minutes. So 59.6 s
		' gives seconds 0, minutes CInt(0.993) = 1 and hours 0, i.e. "00:01:00".
		mins = CInt(((totalSecondsAsDouble - currentMinute) / 60) Mod 60)
		hr = CInt((((totalSecondsAsDouble - currentMinute) / 60) - mins) / 60)

		secs = currentMinute
		Dim secondsAsString As String = secs.ToString
		Dim minutesAsString As String = mins.ToString
		Dim hoursAsString As String = hr.ToString

		' This method contatinate the times entries to look like hr:mn:sc
		Return hoursAsString.PadLeft(2, "0"c) & ":" & minutesAsString.PadLeft(2, "0"c) & ":" & secondsAsString.PadLeft(2, "0"c)
	End Function

	''' <summary>
	''' Splits a position in seconds into zero-padded hour, minute and second strings at indexes 0,
	''' 1 and 2. Convert.ToInt64 first rounds to the nearest whole second. Hours are not wrapped, so
	''' they can exceed two digits. Example: 3725.4 gives {"01", "02", "05"}.
	''' </summary>
	Private Function TimeNotationInArray(ByVal seconds As Double) As String()
		Dim secondsAsLong As Long = Convert.ToInt64(seconds)
		Dim mn As Double = secondsAsLong / 60
		mn = Math.Floor(mn)
		Dim hr As Double = mn / 60
		hr = Math.Floor(hr)

		secondsAsLong = secondsAsLong Mod 60
		mn = mn Mod 60

		' New [String](2) declares upper bound 2, so the array has three elements.
		Dim returnArray As String() = New [String](2) {}
		returnArray(2) = secondsAsLong.ToString().PadLeft(2, "0"c)
		returnArray(1) = mn.ToString().PadLeft(2, "0"c)
		returnArray(0) = hr.ToString().PadLeft(2, "0"c)

		Return returnArray

	End Function


	''' <summary>
	''' Compares each selected index with the next one and fails on the first gap, so {2, 3, 4}
	''' passes and {2, 4} fails; this relies on SelectedIndices coming in ascending order. With zero
	''' or one selected row the loop does not run and the result is True.
	''' </summary>
	Private Function CheckSelectedChapters() As Boolean
		' This function will check if the selected chapters are in contiguous block
		' or not and this is to allow for only contiguous chapters to be unticked
		' hence renamed
		For i As Integer = 0 To ListViewChapterSplitTimes.SelectedIndices.Count - 2
			If Not ListViewChapterSplitTimes.SelectedIndices.Item(i) = ListViewChapterSplitTimes.SelectedIndices.Item(i + 1) - 1 Then
				Return False
			End If
		Next

		Return True

	End Function

	''' <summary>
	''' Rebuilds all rows and markers from chapterRefTimes and ticks every chapter. Sorting first is
	''' needed because new split points may have been appended after the duration entry.
	''' </summary>
	Private Sub DisplayChapterSplits()
		Dim counter As Integer = 0

		' Sort the array
		chapterRefTimes.Sort()

		ListViewChapterSplitTimes.SuspendLayout()

		ListViewChapterSplitTimes.Items.Clear()

		RemoveSplitLabels()

		While counter < chapterRefTimes.Count - 1
			' Setting the flag to false so the movie resumes from a pause state at 
			' save and close
			userClickedChapterSplitBox = False

			Dim chapterName As String
			If Me.IsCustomNamed(counter) Then
				chapterName = GetCustomName(counter)
			Else
				chapterName = "Chapter " & (counter + 1)
			End If

			ListViewChapterSplitTimes.Items.Add(chapterName)
			' Subitems 1 and 2 hold the raw start and end ref times, which AutoSegmentAChapter
			' parses back. Subitems 3 and 4 show the same values as hh:mm:ss.
			ListViewChapterSplitTimes.Items(counter).SubItems.Add(chapterRefTimes.Item(counter).ToString())
			ListViewChapterSplitTimes.Items(counter).SubItems.Add(chapterRefTimes.Item(counter + 1).ToString())
			ListViewChapterSplitTimes.Items(counter).SubItems.Add(Me.TimeNotation(chapterRefTimes.Item(counter)))
			ListViewChapterSplitTimes.Items(counter).SubItems.Add(Me.TimeNotation(chapterRefTimes.Item(counter + 1)))
			ListViewChapterSplitTimes.Items(counter).Checked = True
			ListViewChapterSplitTimes.Items(counter).Tag = counter + 1

			' Row 0 starts at 0, which is not a split, so markers go only on the starts of later
			' rows.
			If counter > 0 Then
				' Add split position label
				AddSplitLabel(chapterRefTimes.Item(counter))
			End If
			counter += 1
		End While

		' The subtitle column is filled only once all rows exist, since ProcessSubtitlesInfo
		' indexes rows by position.
		ProcessSubtitlesInfo(chapterRefTimes)

		ListViewChapterSplitTimes.ResumeLayout()
	End Sub

	''' <summary>
	''' Copies only the interior split points into an array, dropping the first entry (0) and the
	''' last (the duration). It then asks Srt.SrtUtilities.HasSubtitles about the .srt file next to
	''' the video, which has the same name with an srt extension. Flag i fills row i's Yes/No
	''' subtitle column, so the result needs at least one flag per row.
	''' </summary>
	Private Sub ProcessSubtitlesInfo(ByVal reftimes As List(Of Long))
		Dim subtitleInfo As Boolean()

		' New Long(n) gives upper bound n, so this array holds Count - 2 elements; with only the
		' two bounds it is empty.
		Dim segmentPosition As Long() = New Long((reftimes.Count) - 3) {}
		reftimes.CopyTo(1, segmentPosition, 0, reftimes.Count - 2)
		subtitleInfo = Srt.SrtUtilities.HasSubtitles(IO.Path.ChangeExtension(videofilename, "srt"), segmentPosition)

		For counter As Integer = 0 To ListViewChapterSplitTimes.Items.Count - 1
			Dim hasSubtitle As String
			If subtitleInfo(counter) Then
				hasSubtitle = "Yes"
			Else
				hasSubtitle = "No"
			End If

			Dim item As ListViewItem = ListViewChapterSplitTimes.Items(counter)
			' The column is added the first time and overwritten on later calls, so repeated calls
			' do not append duplicate subitems.
			If item.SubItems.Count <= subtitlesColumnHeader.Index Then
				item.SubItems.Add(hasSubtitle)
			Else
				item.SubItems(subtitlesColumnHeader.Index).Text = hasSubtitle
			End If
		Next
	End Sub

	''' <summary>
	''' Inserts one row for a split point that is already in chapterRefTimes and sorts to position
	''' index, instead of rebuilding the list. Row index - 1 is cut back to end at the new split,
	''' and the new row spans index to index + 1. Only the new marker is added; existing markers
	''' stay. Example: boundaries 0, 600, 900 plus a split at 300 become 0, 300, 600, 900. Row 0 now
	''' ends at 300, and the new row 1 covers 300 to 600.
	''' </summary>
	Private Sub DisplayChapterSplits2(ByVal index As Integer)
		' Sort the array
		chapterRefTimes.Sort()
		ListViewChapterSplitTimes.SuspendLayout()

		' Setting the flag to false so the movie resumes from a pause state at 
		' save and close
		userClickedChapterSplitBox = False

		Dim existingLVI = ListViewChapterSplitTimes.Items(index - 1)
		existingLVI.SubItems(2).Text = chapterRefTimes.Item(index).ToString()
		existingLVI.SubItems(4).Text = Me.TimeNotation(chapterRefTimes.Item(index))

		ListViewChapterSplitTimes.Items.Insert(index, "Chapter " + (index + 1).ToString)
		ListViewChapterSplitTimes.Items(index).SubItems.Add(chapterRefTimes.Item(index).ToString())
		ListViewChapterSplitTimes.Items(index).SubItems.Add(chapterRefTimes.Item(index + 1).ToString())
		ListViewChapterSplitTimes.Items(index).SubItems.Add(Me.TimeNotation(chapterRefTimes.Item(index)))
		ListViewChapterSplitTimes.Items(index).SubItems.Add(Me.TimeNotation(chapterRefTimes.Item(index + 1)))
		ListViewChapterSplitTimes.Items(index).Checked = True
		ListViewChapterSplitTimes.Items(index).Tag = index + 1

		' Renumbers every row: custom names are kept, ticked rows are numbered 1, 2, ... in order,
		' and unticked rows go blank. Unticked rows use up no number, so ticked, unticked, ticked
		' reads Chapter 1, blank, Chapter 2.
		Dim chapterNumber As Integer = 1
		For Each lvitem As ListViewItem In ListViewChapterSplitTimes.Items
			If IsCustomNamed(lvitem.Index) Then
				lvitem.SubItems(0).Text = GetCustomName(lvitem.Index)
			ElseIf lvitem.Checked Then
				lvitem.SubItems(0).Text = "Chapter " + chapterNumber.ToString
			Else
				lvitem.SubItems(0).Text = ""
			End If
			If lvitem.Checked Then
				chapterNumber += 1
			End If
		Next

		ProcessSubtitlesInfo(chapterRefTimes)

		ListViewChapterSplitTimes.ResumeLayout()
		If index > 0 Then
			' Add split position label
			AddSplitLabel(chapterRefTimes.Item(index))
		End If
	End Sub

	''' <summary>
	''' Rebuilds rows after row lviIndex has been divided into numOfChapters new chapters, carrying
	''' over each old row's tick state. The states are saved before the list is cleared. Rows before
	''' lviIndex keep their own state, and the new rows lviIndex to lviIndex + numOfChapters - 1 are
	''' always ticked. Later rows take the state of old row counter - (numOfChapters - 1).
	''' </summary>
	Private Sub DisplayChapterSplitsAfterAutoSegment(ByVal lviIndex As Integer, ByVal numOfChapters As Integer)
		Dim counter As Integer = 0

		Dim checkedIndexArray As List(Of Integer) = New List(Of Integer)(ListViewChapterSplitTimes.Items.Count)
		For Each lviBox As ListViewItem In ListViewChapterSplitTimes.Items
			If lviBox.Checked = False Then
				checkedIndexArray.Add(0)
			Else
				checkedIndexArray.Add(1)
			End If
		Next
		' Below 3 lines of code is consolidated from DisplayChapterSplits()
		ListViewChapterSplitTimes.SuspendLayout()

		ListViewChapterSplitTimes.Items.Clear()
		RemoveSplitLabels()

		While counter < chapterRefTimes.Count - 1
			Dim chapterName As String
			If Me.IsCustomNamed(counter) Then
				' Custom names are looked up in customNamedItems by the chapter's start ref time.
				chapterName = Convert.ToString(customNamedItems(chapterRefTimes.Item(counter)))
			Else
				chapterName = "Chapter " & (counter + 1)
			End If
			ListViewChapterSplitTimes.Items.Add(chapterName)
			ListViewChapterSplitTimes.Items(counter).SubItems.Add(chapterRefTimes.Item(counter).ToString())
			ListViewChapterSplitTimes.Items(counter).SubItems.Add(chapterRefTimes.Item(counter + 1).ToString())
			ListViewChapterSplitTimes.Items(counter).SubItems.Add(Me.TimeNotation(chapterRefTimes.Item(counter)))
			ListViewChapterSplitTimes.Items(counter).SubItems.Add(Me.TimeNotation(chapterRefTimes.Item(counter + 1)))
			ListViewChapterSplitTimes.Items(counter).Tag = counter + 1
			' This is a must do field to prevent a Refresh() fault in RenameAndHideChapterSplits()
			userClickedChapterSplitBox = False

			' Example: with old rows 0 to 3 and row 1 split into 3 chapters, new rows 1 to 3 are
			' ticked. New row 4 takes old row 2's state and new row 5 takes old row 3's.
			If counter >= lviIndex + numOfChapters Then
				If checkedIndexArray.Item(counter - (numOfChapters - 1)) = 0 Then
					ListViewChapterSplitTimes.Items(counter).Checked = False
				Else
					ListViewChapterSplitTimes.Items(counter).Checked = True
				End If
			Else
				If isNewChapterFromOldChapterByIndex(lviIndex, numOfChapters, CShort(counter)) = True Then
					ListViewChapterSplitTimes.Items(counter).Checked = True
				Else
					If checkedIndexArray.Item(counter) = 0 Then
						ListViewChapterSplitTimes.Items(counter).Checked = False
					Else
						ListViewChapterSplitTimes.Items(counter).Checked = True
					End If
				End If
			End If
			If counter > 0 Then
				' Add split position label
				AddSplitLabel(chapterRefTimes.Item(counter))
			End If
			counter += 1
		End While

		ProcessSubtitlesInfo(chapterRefTimes)

		ListViewChapterSplitTimes.ResumeLayout()

		' Renumbers from the first row starting at Chapter 1, so the names follow the restored
		' tick states.
		RenameAndHideChapterSplits(-1, 1)
		' The below refresh is important to reset the correct Check state of
		' the very first listviewitem
		ListViewChapterSplitTimes.Refresh()
	End Sub

	''' <summary>
	''' Rebuilds rows after numOfChapters old rows starting at lviIndex have been merged into one
	''' chapter at lviIndex, which is always ticked. Rows before it keep their saved tick state, and
	''' later rows take the state of old row counter + numOfChapters - 1.
	''' </summary>
	Private Sub DisplayChapterSplitsAfterMerge(ByVal lviIndex As Integer, ByVal numOfChapters As Integer)
		Dim counter As Integer = 0

		Dim checkedIndexArray As List(Of Integer) = New List(Of Integer)(ListViewChapterSplitTimes.Items.Count)
		For Each lviBox As ListViewItem In ListViewChapterSplitTimes.Items
			If lviBox.Checked = False Then
				checkedIndexArray.Add(0)
			Else
				checkedIndexArray.Add(1)
			End If
		Next
		' Below 3 lines of code is consolidated from DisplayChapterSplits()
		ListViewChapterSplitTimes.SuspendLayout()

		ListViewChapterSplitTimes.Items.Clear()
		RemoveSplitLabels()

		While counter < chapterRefTimes.Count - 1
			Dim chapterName As String
			If Me.IsCustomNamed(counter) Then
				chapterName = Convert.ToString(customNamedItems(chapterRefTimes.Item(counter)))
			Else
				chapterName = "Chapter " & (counter + 1)
			End If
			ListViewChapterSplitTimes.Items.Add(chapterName)
			ListViewChapterSplitTimes.Items(counter).SubItems.Add(chapterRefTimes.Item(counter).ToString())
			ListViewChapterSplitTimes.Items(counter).SubItems.Add(chapterRefTimes.Item(counter + 1).ToString())
			ListViewChapterSplitTimes.Items(counter).SubItems.Add(Me.TimeNotation(chapterRefTimes.Item(counter)))
			ListViewChapterSplitTimes.Items(counter).SubItems.Add(Me.TimeNotation(chapterRefTimes.Item(counter + 1)))
			ListViewChapterSplitTimes.Items(counter).Tag = counter + 1
			' This is a must do field to prevent a Refresh() fault in RenameAndHideChapterSplits()
			userClickedChapterSplitBox = False

			' Example: old rows 0 to 5 with rows 2 to 4 merged (numOfChapters 3) give new rows 0
			' to 3, and new row 3 takes the state of old row 5.
			If counter = lviIndex Then
				ListViewChapterSplitTimes.Items(counter).Checked = True
			ElseIf counter < lviIndex Then
				If checkedIndexArray.Item(counter) = 0 Then
					ListViewChapterSplitTimes.Items(counter).Checked = False
				Else
					ListViewChapterSplitTimes.Items(counter).Checked = True
				End If
			Else
				If checkedIndexArray.Item(counter + numOfChapters - 1) = 0 Then
					ListViewChapterSplitTimes.Items(counter).Checked = False
				Else
					ListViewChapterSplitTimes.Items(counter).Checked = True
				End If
			End If

			If counter > 0 Then
				' Add split position label
				AddSplitLabel(chapterRefTimes.Item(counter))
			End If
			counter += 1
		End While

		ProcessSubtitlesInfo(chapterRefTimes)

		ListViewChapterSplitTimes.ResumeLayout()

		RenameAndHideChapterSplits(-1, 1)
		' The below refresh is important to reset the correct Check state of
		' the very first listviewitem
		ListViewChapterSplitTimes.Refresh()
	End Sub

	''' <summary>
	''' Renames rows after lviIndex according to their ticks. A ticked row gets its custom name or
	''' "Chapter n", its Tag is set to n, and n counts up from startChapterNumber. An unticked row
	''' keeps a custom name or goes blank, and keeps its Tag. Passing -1 and 1 renumbers the whole
	''' list. The loop bound assumes exactly one row per pair of ref times.
	''' </summary>
	Private Sub RenameAndHideChapterSplits(ByVal lviIndex As Integer, ByVal startChapterNumber As Integer)
		' Sort the array
		chapterRefTimes.Sort()

		Dim counter As Integer = lviIndex + 1
		ListViewChapterSplitTimes.SuspendLayout()
		While counter < chapterRefTimes.Count - 1
			If ListViewChapterSplitTimes.Items(counter).Checked Then
				If IsCustomNamed(counter) = False Then
					ListViewChapterSplitTimes.Items(counter).SubItems(0).Text = "Chapter " & startChapterNumber
				Else
					ListViewChapterSplitTimes.Items(counter).SubItems(0).Text = GetCustomName(counter)
				End If
				ListViewChapterSplitTimes.Items(counter).Tag = startChapterNumber
				startChapterNumber += 1
			Else
				' For the first row, Checked is set true and then back to false so its unchecked
				' state is applied again, which the callers' Refresh() then shows.
				' userClickedChapterSplitBox is cleared first, as elsewhere before Checked is
				' changed in code.
				If counter = 0 Then
					userClickedChapterSplitBox = False
					ListViewChapterSplitTimes.Items(counter).Checked = True
					ListViewChapterSplitTimes.Items(counter).Checked = False
				End If
				If IsCustomNamed(counter) = False Then
					ListViewChapterSplitTimes.Items(counter).SubItems(0).Text = ""
				Else
					ListViewChapterSplitTimes.Items(counter).SubItems(0).Text = GetCustomName(counter)
				End If
			End If
			counter += 1
		End While

		ListViewChapterSplitTimes.ResumeLayout()

	End Sub

	''' <summary>
	''' Renames rows the same way as RenameAndHideChapterSplits, except that row tickedLVIIndex is
	''' numbered as ticked whatever its current Checked value. Unlike that method, it never toggles
	''' the first row.
	''' </summary>
	Private Sub RenameAndDisplayChapterSplits(ByVal lviIndex As Integer, ByVal startChapterNumber As Integer, ByVal tickedLVIIndex As Integer)
		' Sort the array
		chapterRefTimes.Sort()

		Dim counter As Integer = lviIndex + 1
		ListViewChapterSplitTimes.SuspendLayout()
		While counter < chapterRefTimes.Count - 1
			If counter = tickedLVIIndex Then
				If IsCustomNamed(counter) = False Then
					ListViewChapterSplitTimes.Items(counter).SubItems(0).Text = "Chapter " & startChapterNumber
				Else
					ListViewChapterSplitTimes.Items(counter).SubItems(0).Text = GetCustomName(counter)
				End If
				ListViewChapterSplitTimes.Items(counter).Tag = startChapterNumber
				startChapterNumber += 1
			ElseIf ListViewChapterSplitTimes.Items(counter).Checked Then
				If IsCustomNamed(counter) = False Then
					ListViewChapterSplitTimes.Items(counter).SubItems(0).Text = "Chapter " & startChapterNumber
				Else
					ListViewChapterSplitTimes.Items(counter).SubItems(0).Text = GetCustomName(counter)
				End If
				ListViewChapterSplitTimes.Items(counter).Tag = startChapterNumber
				startChapterNumber += 1
			Else
				If IsCustomNamed(counter) = False Then
					ListViewChapterSplitTimes.Items(counter).SubItems(0).Text = ""
				Else
					ListViewChapterSplitTimes.Items(counter).SubItems(0).Text = GetCustomName(counter)
				End If
			End If
			counter += 1
		End While

		ListViewChapterSplitTimes.ResumeLayout()

	End Sub

	''' <summary>
	''' The Merge menu item reuses the delete-split button's Click handler through PerformClick.
	''' </summary>
	Private Sub MergeChapters(sender As Object, e As EventArgs) Handles MergeMenuItem.Click
		Me.ButtonDeleteSplit.PerformClick()
	End Sub

	''' <summary>
	''' True when newChapterIndex is one of the numOfChapters rows that replaced oldChapterIndex,
	''' i.e. oldChapterIndex &lt;= newChapterIndex &lt; oldChapterIndex + numOfChapters. With old
	''' index 2 and count 3, rows 2, 3 and 4 match.
	''' </summary>
	Private Function isNewChapterFromOldChapterByIndex(ByVal oldChapterIndex As Integer, ByVal numOfChapters As Integer, ByVal newChapterIndex As Integer) As Boolean
		' Each chapter can be divided into many new chapters, so we need to figure the list of new chapter index carefully
		If (newChapterIndex >= oldChapterIndex And newChapterIndex < oldChapterIndex + numOfChapters) Then
			Return True
		End If
		Return False
	End Function

	''' <summary>
	''' Divides the one selected chapter at a fixed interval chosen in AutoSegmentForm, which opens
	''' with the current minutes and seconds text. With no rows or no selection nothing happens, and
	''' a selection of more than one row is refused with a message.
	''' </summary>
	Private Sub AutoSegmentAChapter(sender As Object, e As EventArgs) Handles AutoSegMenuItem.Click
		Try
			If ListViewChapterSplitTimes.Items.Count < 1 Then
				Return
			End If

			If ListViewChapterSplitTimes.SelectedItems.Count < 1 Then
				Return
			End If
			If ListViewChapterSplitTimes.SelectedItems.Count > 1 Then
				MsgBox("Please select one chapter only.", MsgBoxStyle.Exclamation, "ElvaRia Video Editor")
				Return
			End If

			Dim item = ListViewChapterSplitTimes.SelectedItems(0)
			If IsNothing(item) Then
				Return
			End If
			' The chosen chapter is ticked before it is divided.
			If Not item.Checked Then
				item.Checked = True
			End If

			' CShort throws on empty or non-numeric text. That, like any other failure here, lands
			' in the empty Catch and ends the operation without a message.
			Dim autoSegmentForm As AutoSegmentForm = New AutoSegmentForm(CShort(autoInsertMinutesTextBox.Text.Trim()), CShort(autoInsertSecondsTextBox.Text.Trim()))

			autoSegmentForm.ShowDialog()
			autoSegmentForm.Dispose()
			Dim secondsInterval As Integer = autoSegmentForm.SplitEverySeconds

			Dim startTime = Convert.ToInt64(item.SubItems(1).Text.Trim())
			Dim endTime = Convert.ToInt64(item.SubItems(2).Text.Trim())
			AutoInsertSplitsIntoAChapter(secondsInterval, startTime, endTime, item.Index)

		Catch ex As Exception
		End Try
	End Sub

	''' <summary>
	''' Reads the interval from the minutes and seconds boxes and segments the whole video. Text
	''' that is not a whole number is replaced in its box by the default, 00 seconds or 5 minutes,
	''' so the box shows the value actually used.
	''' </summary>
	Private Sub AutoInsertSplits()
		Dim minutes As Integer = 5

		Dim seconds As Integer = 0
		Try
			seconds = CType(autoInsertSecondsTextBox.Text, Integer)
		Catch ex As Exception
			autoInsertSecondsTextBox.Text = "00"
			seconds = 0
		End Try

		Try
			minutes = CType(autoInsertMinutesTextBox.Text, Integer)
		Catch ex As Exception
			autoInsertMinutesTextBox.Text = "5"
			minutes = 5
		End Try

		Try
			' A total of 0:00 or less would give no usable interval, so it falls back to 5 minutes.
			' Example: 2 min 30 s gives 150 s.
			If seconds + (minutes * 60) <= 0 Then
				autoInsertMinutesTextBox.Text = "5"
				minutes = 5
				autoInsertSecondsTextBox.Text = "00"
				seconds = 0
			End If
		Catch ex As Exception
			autoInsertMinutesTextBox.Text = "5"
			minutes = 5
		End Try
		Dim splitEverySeconds As Long = seconds + (60 * minutes)

		AutoInsertSplits(TextBoxInput.Text, splitEverySeconds)

	End Sub

	''' <summary>
	''' Replaces all split points with evenly spaced ones. The chapter count is the duration in
	''' minutes divided by the interval in minutes, plus 0.499, then rounded. Any remainder above
	''' about a thousandth of an interval therefore adds a shorter last chapter. Example: 1000 s at
	''' 300 s gives 16.667 / 5 = 3.333, and 3.832 rounds to 4 chapters split at 300, 600 and 900 s;
	''' 900 s gives 3.499, so 3 chapters.
	''' </summary>
	Private Sub AutoInsertSplits(ByVal filename As String, ByVal splitEverySeconds As Long)
		' Confirmation is asked only in advanced mode, and only when there is more than one
		' chapter to lose.
		If ListViewChapterSplitTimes.Items.Count > 1 And advancedMode Then
			If MsgBox("Auto segmenting the video will remove any existing chapter segmentations which you have already created. Do you wish to continue?", MsgBoxStyle.YesNo Or MsgBoxStyle.Information, "ElvaRia Video Editor") = MsgBoxResult.No Then
				Return
			End If
		End If

		Me.ResetChapterTimesArray()

		Me.RemoveSplitLabels()

		Dim countOfChaptersNewStartTime As Double = splitEverySeconds / 60

		Dim NumOfChapters As Integer = Convert.ToInt32(Math.Round(0.499 + (CInt(player.Duration) / 60 / countOfChaptersNewStartTime), 0))

		For chapterSplitNumber As Integer = 1 To NumOfChapters - 1
			' Split k lies at k intervals in seconds, scaled by ONE_HUNDRED_NANO_SECS into ref
			' time units. These land after the duration entry until DisplayChapterSplits sorts the
			' list.
			Me.chapterRefTimes.Add(splitEverySeconds * chapterSplitNumber * ONE_HUNDRED_NANO_SECS)
		Next

		DisplayChapterSplits()
	End Sub


	''' <summary>
	''' Adds evenly spaced split points inside the chapter from startRefTime to stopRefTime, using
	''' the same rounding as the whole-video version. A zero interval or a result of fewer than two
	''' chapters changes nothing.
	''' </summary>
	Private Sub AutoInsertSplitsIntoAChapter(ByVal splitEverySeconds As Integer, ByVal startRefTime As Long, ByVal stopRefTime As Long, ByVal lviIndex As Integer)
		' Here we assume that the non-existing chapter splits are from the middle/old chapter and divide it either equally or nearly equally

		If (splitEverySeconds = 0) Then
			Return
		End If

		Dim countOfChaptersNewStartTime As Double = splitEverySeconds / 60

		' Dividing by ONE_HUNDRED_NANO_SECS gives the length in seconds, and the /60 steps that
		' follow put it and the interval in minutes. Example: 700 s at 300 s gives 11.667 / 5 =
		' 2.333, which rounds with 0.499 to 3 chapters, so the splits fall at start + 300 s and
		' start + 600 s.
		Dim totalTimeInMinutes As Double = (stopRefTime - startRefTime) / ONE_HUNDRED_NANO_SECS

		Dim NumOfChapters As Integer = Convert.ToInt32(Math.Round(0.499 + (CInt(totalTimeInMinutes) / 60 / countOfChaptersNewStartTime), 0))

		If (NumOfChapters < 2) Then
			Return
		End If

		Dim reftimes As New List(Of Long)
		Dim chapterSplitNumber As Integer = 1
		While (chapterSplitNumber < NumOfChapters)
			reftimes.Add(((splitEverySeconds * CLng(chapterSplitNumber) * ONE_HUNDRED_NANO_SECS) + startRefTime))

			chapterSplitNumber += 1
		End While

		' The new points are inserted as one range right after the entry equal to the chapter's
		' start, so they sit between that start and the following entries. The inner loop body
		' runs once because reftimes is never empty here, and both loops then end. If no entry
		' equals startRefTime, nothing is inserted.
		Dim found As Boolean = False
		For Each refTime As Long In chapterRefTimes
			If (refTime.CompareTo(startRefTime) = 0) Then
				For Each refTimeObj As Object In reftimes
					chapterRefTimes.InsertRange(chapterRefTimes.IndexOf(refTime) + 1, reftimes)
					found = True
					Exit For
				Next

				If (found = True) Then
					Exit For
				End If
			End If
		Next

		' Any new chapter created in between existing chapters will be checked.
		DisplayChapterSplitsAfterAutoSegment(lviIndex, NumOfChapters)

	End Sub

	''' <summary>
	''' Draws a 1-pixel-wide orange marker above the position bar at the split time's fraction of
	''' the duration, clamped to the bar's ends. It is recorded in splitMarkers so RemoveSplitLabels
	''' can delete it. Example: a bar at X 10 with width 400 and a split at a quarter of the
	''' duration give X 110. Any exception, for example from a zero duration, skips the marker
	''' silently.
	''' </summary>
	Private Sub AddSplitLabel(ByVal splitPointRerTime As Long)
		Try
			Dim lblVert As New Label
			lblVert.Size = New Size(1, 22)
			lblVert.BackColor = Color.FromArgb(255, 255, 93, 0)
			lblVert.Enabled = False

			Dim newX As Integer = LabelCurrentFrameFill.Location.X + Convert.ToInt32((splitPointRerTime / player.DurationInRefTime) * LabelCurrentFrameFill.Width)
			Dim maxXPos As Integer = LabelCurrentFrameFill.Location.X + LabelCurrentFrameFill.Width
			If newX > maxXPos Then
				newX = maxXPos
			End If
			If newX < LabelCurrentFrameFill.Location.X Then
				newX = LabelCurrentFrameFill.Location.X
			End If
			lblVert.Location = New Point(newX, LabelCurrentFrameFill.Location.Y - 8)
			splitMarkers.Add(lblVert)
			Me.grpVideoPreview.Controls.Add(lblVert)
			lblVert.Show()
			lblVert.Refresh()
			' BringToFront keeps the marker above the bar controls in the same group box.
			lblVert.BringToFront()
		Catch ex As Exception
			Exit Sub
		End Try
	End Sub

	''' <summary>
	''' Walks splitMarkers from the end, so removing an entry does not shift the ones not yet
	''' visited. Each marker is taken off the group box, dropped from the list and disposed.
	''' </summary>
	Private Sub RemoveSplitLabels()
		Dim index As Integer = splitMarkers.Count - 1
		While index >= 0
			Dim marker As Label = CType(splitMarkers(index), Label)
			Me.grpVideoPreview.Controls.Remove(marker)
			splitMarkers.Remove(splitMarkers(index))
			marker.Dispose()
			index -= 1
		End While
	End Sub

	''' <summary>
	''' Makes the whole video one chapter. The other methods treat the first and last entries as the
	''' only non-split boundaries.
	''' </summary>
	Private Sub ResetChapterTimesArray()
		chapterRefTimes.Clear()

		' Add the entire period as our initial segment
		chapterRefTimes.Add(0)
		chapterRefTimes.Add(player.DurationInRefTime)
	End Sub

	''' <summary>
	''' Shows the player position, passed as seconds, in the hour, minute and second labels. Refresh
	''' repaints them at once instead of waiting for the next paint.
	''' </summary>
	Private Sub UpdateMovieInfo()
		Dim timeArray() As String = Me.TimeNotationInArray(player.CurrentPosition)

		currentHourLabel.Text = timeArray(0)
		currentMinuteLabel.Text = timeArray(1)
		currentSecondLabel.Text = timeArray(2)

		currentHourLabel.Refresh()
		currentMinuteLabel.Refresh()
		currentSecondLabel.Refresh()
	End Sub

	Private Sub ClearMovieInfo()
		LabelVideoCurTimeValue.Text = ""
		LabelVideoCurFrameValue.Text = ""

		LabelTotalTimeValue.Text = ""
	End Sub

	''' <summary>
	''' Asks for an output folder and prepares the form for splitting. Cancelling the dialog changes
	''' nothing and still returns True. False is returned only in advanced mode when there is no
	''' split point beyond the two bounds.
	''' </summary>
	Public Function SplitVideo() As Boolean
		Dim fbdlg As FolderBrowserDialog = New FolderBrowserDialog()
		fbdlg.Description = "Please select the folder to save the split video files to."
		If fbdlg.ShowDialog() = DialogResult.OK Then
			' In simple mode the splits come from the auto split button. PerformClick does nothing
			' on a disabled button, so the button is enabled just for the click.
			If Not advancedMode Then
				ButtonAutoSplit.Enabled = True
				ButtonAutoSplit.PerformClick()
				ButtonAutoSplit.Enabled = False
			End If

			If advancedMode And chapterRefTimes.Count <= 2 Then
				MsgBox("Please insert at least one split point in the video.", MsgBoxStyle.Information, "ElvaRia Video Editor")
				Return False
			End If

			outputLocation = fbdlg.SelectedPath
			Cursor = Cursors.WaitCursor
			Me.Refresh()

			' The player is given an empty path and stopped, and the form is disabled under a wait
			' cursor; none of this is undone in this method.
			player.Open("")
			player.Stop()
			Me.Enabled = False
		End If
		Return True
	End Function

	''' <summary>
	''' Clears the input name, rows and chapter times and disables the edit buttons. The ref-time
	''' list is left empty, not reset to the two bounds, until ResetChapterTimesArray runs.
	''' </summary>
	Private Sub UnloadVideo()
		TextBoxInput.Text = ""
		player.Stop()
		ListViewChapterSplitTimes.Items.Clear()
		chapterRefTimes.Clear()
		DisableVideoEditButtons()
		UpdateMovieInfo()
		Cursor = Cursors.Default
	End Sub


	''' <summary>
	''' Setting the property, even to its current value, stores it and then clicks ButtonSwitch.
	''' </summary>
	Public Property IsAdvancedMode As Boolean
		Get
			Return advancedMode
		End Get
		Set(ByVal Value As Boolean)
			advancedMode = Value

			' switch to the newly selected mode
			ButtonSwitch.PerformClick()
		End Set
	End Property

	Public ReadOnly Property SplitFileList As String()
		Get
			Return fileList
		End Get
	End Property

	Public Property SplitFilesLocation As String
		Get
			Return outputLocation
		End Get
		Set(ByVal Value As String)
			outputLocation = Value
		End Set
	End Property

	''' <summary>
	''' Moves the whole-video button, the current-chapter button, or both to match the position.
	''' Errors are logged and not raised.
	''' </summary>
	Private Sub UpdateSlider(ByVal curPos As Long, ByVal updateBlueBar As Boolean, ByVal updateYellowBar As Boolean)
		Try
			If updateBlueBar Then
				Dim blueProgress As Double = CDbl(player.CurrentPositionIn100NanoSec) / CDbl(player.DurationInRefTime)
				If blueProgress > 1.0 Then
					blueProgress = 1.0
				End If
				If blueProgress < 0 Then
					blueProgress = 0
				End If

				' POS_BUTTON_LEFT is the fixed left offset of the bar. The fraction is clamped to 0..1 so the
				' button stays on the bar.
				currentPosButton.Location = New Point(POS_BUTTON_LEFT + Convert.ToInt32(blueProgress * LabelCurrentFrameFill.Width), currentPosButton.Location.Y)
			End If

			If updateYellowBar Then
				' The chapter holding curPos supplies the bounds stored in currentChapterStart and
				' currentChapterEnd. Example: for a chapter from 100 to 300 and curPos 150, the
				' fraction is 0.25, so the button sits a quarter of ChapterLabelCurrentFrameFill's
				' width past POS_BUTTON_LEFT.
				Dim currentIndex As Integer = GetCurrentChapterAt(curPos)

				currentChapterStart = GetChapterStart(currentIndex)
				currentChapterEnd = GetChapterEnd(currentIndex)

				Dim yellowProgress As Double = (CDbl(curPos - currentChapterStart)) / (CDbl(currentChapterEnd - currentChapterStart))
				If yellowProgress > 1.0 Then
					yellowProgress = 1.0
				End If
				If yellowProgress < 0 Then
					yellowProgress = 0
				End If

				chapterCurrentPosButton.Location = New Point(POS_BUTTON_LEFT + CInt(yellowProgress * ChapterLabelCurrentFrameFill.Width), chapterCurrentPosButton.Location.Y)
			End If
		Catch ex As Exception
			Log(String.Format("An error occurred while updating the slider. Details: {0}", ex.ToString()))
		End Try
	End Sub

	''' <summary>
	''' Drags the position button to the mouse and seeks the player to match.
	''' </summary>
	Private Sub MoveSlider()
		Try
			Dim mouseLoc As Point = grpVideoPreview.PointToClient(Control.MousePosition)
			Dim newLocation As Integer = mouseLoc.X

			' While _currentPosBtnLastXPosition is positive, mouse positions inside the button's
			' span from that X are ignored. Leaving the span on either side sets it to 0, so later
			' moves are tracked again.
			If _currentPosBtnLastXPosition > 0 Then
				If _currentPosBtnLastXPosition <= newLocation And newLocation <= _currentPosBtnLastXPosition + currentPosButton.Width Then
					Return
				End If
				If newLocation < _currentPosBtnLastXPosition Then
					_currentPosBtnLastXPosition = 0
				ElseIf newLocation > _currentPosBtnLastXPosition + currentPosButton.Width Then
					_currentPosBtnLastXPosition = 0
				End If
			End If

			Dim minimumXPos As Integer = LabelCurrentFrameFill.Left
			Dim maximumXPos As Integer = LabelCurrentFrameFill.Left + LabelCurrentFrameFill.Width

			If newLocation > maximumXPos Then
				newLocation = maximumXPos
			ElseIf newLocation < minimumXPos Then
				newLocation = minimumXPos
			End If
			' The button is centred on the clamped mouse X. The seek position is the fraction
			' along the bar times the duration, and VB's / is floating point, so nothing is
			' truncated. Example: bar left 20, width 400 and mouse X 120 give a quarter of the
			' duration.
			currentPosButton.Location = New Point(newLocation - Convert.ToInt32(currentPosButton.Width / 2), currentPosButton.Location.Y)
			player.CurrentPositionIn100NanoSec = Convert.ToInt64(((newLocation - LabelCurrentFrameFill.Left) / LabelCurrentFrameFill.Width) * player.DurationInRefTime)
		Catch ex As Exception
			Log(String.Format("An error occurred while moving the slider. Details: {0}", ex.ToString()))
		End Try
	End Sub
End Class
