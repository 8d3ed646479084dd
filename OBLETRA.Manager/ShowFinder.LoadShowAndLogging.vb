' Opens a recording in the edit player, restores a saved edit onto the orange trim bar, the splice
' points and the chapter selection, loads programme guide data from an XML file beside the
' recording, and writes to the form's log writer. LoadMovie sets VideoDuration, the orange bar
' range and the Controller's media; LoadASavedShow then turns saved positions into pixel offsets
' by dividing by VideoDuration, so it depends on LoadMovie having succeeded first. LoadEpgInfo
' merges the XML into lpEpgInfo and then runs UpdateEpgTimeStamp, VerifyEpgInfo and
' LoadProgramTitles in that order. Every logging helper does nothing while LogWriter is Nothing.
Imports System.IO
Imports System.Threading

Imports System.Globalization

Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions

Imports ElvaRia.TUConverter.CLCV11
Imports ElvaRia.PlayerComponent.PlayerComponents
Imports MpegDecoder
Imports CaptureAndConvert
Imports CaptureAndConvert.Graphs
Imports CaptureAndConvert.CCProcessor
Imports CaptureAndConvert.VelreZa
Imports CaptureAndConvert.Utilities
Imports OBLETRA.MediaFormat
Imports OBLETRA.Shared
Imports OBLETRA.Controls
Imports CalbeVex
Imports CV28
Imports System.Data.SqlClient
Imports System.Text

Imports ElvaRia.Components.MediaEditor
Imports System.Windows.Threading

Partial Public Class ShowFinder
    Inherits System.Windows.Forms.Form

    'XML file


    Public Function LoadMovie(ByVal filename As String, ByVal sourceType As Integer, ByVal datafilePath As String) As Boolean
        ' The outer Try catches anything that escapes the inner handler, such as a failure in
        ' BringToFront, logs it and returns False.
        Try
            LnLog("LoadMovie...")
            Try

                ' A missing file is reported before any player is created, so the existing player
                ' and bar state are left as they were.
                If System.IO.File.Exists(filename) = False Then
                    MsgBox("ElvaRia 24-7 Show Finder could not find the selected TV Recording." & vbNewLine & vbNewLine & "This error may be caused by the following reasons:" & vbNewLine & vbNewLine & "- temporary network failure." & vbNewLine & vbNewLine & "- the selected video is deleted." & vbNewLine & vbNewLine & "- the hard drive may have stopped working.", MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, Me.Text)
                    Return False
                End If

                ' Only this audio encoding makes the container get probed for audio-only content;
                ' for any other encoding IsAudioOnly keeps the value mEqTag already holds.
                If mEqTag.AudioEncodeType = AudioEncodingType.AAC_LDDuration Then
                    mEqTag.IsAudioOnly = (DirectShowUtils.Instance.ContainerHasAudioDataOnly(frmParent.GetApplicationSource(), filename, mEqTag.AudioEncodeType))
                End If
                Controller.MergingNonContinuousChapters = IsAudioOnlyChannelOnStandaloneManager()

                ' The player is replaced and fully configured (index folder, owner window, event
                ' callback) before Open is called on the file.
                player = New CVEditPlayer(filename, False, Me.frmParent.GetApplicationSource())
                player.UsePitchShift = selectedSubChannel.IsLiveStreamingDevice()
                ' The index folder is the recording's own folder with a trailing separator, e.g.
                ' D:\Rec\show.ts gives D:\Rec\.
                player.IndexPath = Path.GetDirectoryName(filename) & Path.DirectorySeparatorChar
                player.Owner = Me.plPlayer.Handle.ToInt32
                player.CVEditPlayerEventCallback = AddressOf EventHandler
                player.Open(filename)

                ' Durations here are 100 ns ticks; zero or Long.MaxValue is taken to mean the file
                ' could not be read as media.
                VideoDuration = player.DurationInRefTime

                Log("Video duration:    " & VideoDuration.ToString)
                If VideoDuration = 0 OrElse VideoDuration = Long.MaxValue Then
                    MsgBox("ElvaRia 24-7 Show Finder detected that the selected video file is not of a video format supported by ElvaRia 24-7 Manager." & vbCrLf & vbCrLf & "The recorded video [" & filename & "] may have become corrupted during recording. ", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, Me.Text)
                    Return False
                End If

                ' New DateTime(VideoDuration) formats the duration as a clock time, e.g.
                ' 36,000,000,000 ticks prints 01:00:00; adding StartTimeStamp gives the absolute
                ' end time logged next.
                Log("Video duration:    " & VideoDuration.ToString & ", " & New DateTime(VideoDuration).ToString("HH:mm:ss"))
                Log("Abs stop position: " & (mEqTag.StartTimeStamp + VideoDuration).ToString & ", " & CalbeVex.Instance.ToDateTimeString_ISO8601(New DateTime(mEqTag.StartTimeStamp + VideoDuration)))

                orangeBarEndPos = VideoDuration

                ' DoEvents lets pending window messages run before the renderer is repainted.
                Application.DoEvents()

                player.RepaintRenderer()
                ' The media info spans the whole file, from zero to its full length, and is handed
                ' to the Controller last, after the player is open.
                Dim info As ElvaRia.Components.MediaEditor.MediaInfo = CreateMediaInfo2(mEqTag.FileName, orgStartTime.Ticks)
                info.StartTime = System.TimeSpan.Zero
                info.EndTime = info.FileLength
                info.IsAudioOly = mEqTag.IsAudioOnly

                Controller.Load(info)

            Catch ex As Exception
                LogException(ex)
                MsgBox("ElvaRia 24-7 Show Finder detected that the selected video file is not of a video format supported by ElvaRia 24-7 Manager." & vbCrLf & vbCrLf & "The recorded video [" & filename & "] may have become corrupted during recording. ", MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, Me.Text)
                Return False
            End Try

            BringToFront()
            ' On success the form switches to playback and the orange bar covers the whole
            ' recording, from 0 to VideoDuration.
            cntAction = CurrentAction.PlayVideo

            orangeBarStartPos = 0
            orangeBarEndPos = VideoDuration

            Return True
        Catch ex As System.Exception
            Log(ex.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Rebuilds a saved edit. n splice points split the recording into n+1 chapters, and
    ''' DesiredChapterList flags the wanted ones. The right and left orange buttons are placed
    ''' first, then the other splice points, names and chapter selections. leftSplicePointIndex and
    ''' rightSplicePointIndex hold the splice points used as button positions, and the MinValue and
    ''' MaxValue sentinels mean that none was used.
    ''' </summary>
    Private Sub LoadASavedShow(ByRef m_TCQTag As TCQTag, Optional forceToUpdateOrangebarRightBtnPosition As Boolean = False)
        Dim rightSplicePointIndex As Integer = Int32.MaxValue
        Dim leftSplicePointIndex As Integer = Int32.MinValue
        Try
            If m_TCQTag Is Nothing Then Return
            If m_TCQTag.DesiredChapterList Is Nothing Then Return
            If m_TCQTag.SplicePointList Is Nothing Then Return

            ' A list whose only entry is an empty string counts as no splice points, so
            ' DesiredChapterList must then hold exactly one entry.
            If m_TCQTag.SplicePointList.Count = 1 AndAlso CStr(m_TCQTag.SplicePointList(0)).Length = 0 Then
                m_TCQTag.SplicePointList.RemoveAt(0)
            End If
            ' If the counts break the n+1 rule, nothing is restored.
            If m_TCQTag.DesiredChapterList.Count <> m_TCQTag.SplicePointList.Count + 1 Then Return
            ' Scans backwards for the end of the trimmed range. Example: splices [a,b] and desired
            ' [T,T,F]: i=2 is unwanted and has no splice point 2, so the scan goes on; i=1 is
            ' wanted and not last, so the right button moves to b and leftSplicePointIndex becomes
            ' 1. If the last chapter is wanted, the loop exits and the button stays where it is.
            For i As Int32 = m_TCQTag.DesiredChapterList.Count - 1 To 0 Step -1
                Try
                    ' With the force flag, the first iteration pins the right button to the end of
                    ' the video and stops, so no splice point is recorded as used.
                    If forceToUpdateOrangebarRightBtnPosition Then
                        UpdateCVPlayerCurrentPosition(VideoDuration, VideoEditButtons.OrangeBarRightButton, False)
                        ' Pixel offset is the position's fraction of the duration times
                        ' BAR_WIDTH2, added to RIGHT_BUTTON_LEFT; halfway through the video puts
                        ' the button BAR_WIDTH2/2 pixels past that origin.
                        btnRightPosition.Left = (CDbl(player.CurrentPositionIn100NanoSec) / CDbl(VideoDuration)) * BAR_WIDTH2 + RIGHT_BUTTON_LEFT

                        UpdateRightDisplayControl()
                        SetEndPointByCurrentPosition(True)

                        leftSplicePointIndex = Int32.MinValue
                        Exit For
                    Else
                        If m_TCQTag.DesiredChapterList.Item(i) = True Then
                            If i <> m_TCQTag.DesiredChapterList.Count - 1 Then
                                If m_TCQTag.SplicePointList.Count > i Then
                                    UpdateCVPlayerCurrentPosition(m_TCQTag.SplicePointList(i), VideoEditButtons.OrangeBarRightButton, False)
                                    btnRightPosition.Left = (CDbl(player.CurrentPositionIn100NanoSec) / CDbl(VideoDuration)) * BAR_WIDTH2 + RIGHT_BUTTON_LEFT

                                    UpdateRightDisplayControl()
                                    SetEndPointByCurrentPosition(True)

                                    leftSplicePointIndex = i
                                Else
                                    ManagerLog.RecordMessage(Nothing, "The number of splice points are not valid." & vbNewLine & "Searching Index: " & i, "{D3DE0D1C-D770-4448-A2EC-ABB0B076021B}")
                                End If
                            End If

                            Exit For
                        ElseIf m_TCQTag.SplicePointList.Count > i And m_TCQTag.SplicePointList.Count <> 1 Then
                            UpdateCVPlayerCurrentPosition(m_TCQTag.SplicePointList(i), VideoEditButtons.OrangeBarRightButton, False)
                            btnRightPosition.Left = (CDbl(player.CurrentPositionIn100NanoSec) / CDbl(VideoDuration)) * BAR_WIDTH2 + RIGHT_BUTTON_LEFT

                            UpdateRightDisplayControl()
                            SetEndPointByCurrentPosition(True)

                            leftSplicePointIndex = i
                            Exit For
                        End If
                    End If
                Catch ex As System.Exception
                    ManagerLog.RecordMessage(ex, "Error occurs while getting the desired chapter info." & vbNewLine & "Chapter Index: " & i, "{56D2035A-B702-4d82-96BC-970E0FC77172}")
                End Try
            Next

            ' Forward scan for the start of the trimmed range: chapter 0 starts at 0 and chapter j
            ' starts at splice point j-1. Example: desired [F,T,T] with splices [a,b]: j=0 is
            ' skipped, j=1 is wanted, so the left button goes to a and rightSplicePointIndex
            ' becomes 0.
            For j As Int32 = 0 To m_TCQTag.DesiredChapterList.Count - 1
                Try
                    If m_TCQTag.DesiredChapterList.Item(j) = True Then
                        If j = 0 Then
                            editButton = VideoEditButtons.OrangeBarLeftButton
                            UpdateCVPlayerCurrentPosition(0, VideoEditButtons.OrangeBarLeftButton, False)
                            orangeBarStartPos = player.CurrentPositionIn100NanoSec
                            btnLeftPosition.Left = LEFT_BUTTON_LEFT

                            SetStartPointByCurrentPosition()
                            UpdateLeftDisplayControl()
                        Else
                            If m_TCQTag.SplicePointList.Count >= j Then
                                UpdateCVPlayerCurrentPosition(m_TCQTag.SplicePointList(j - 1), VideoEditButtons.OrangeBarLeftButton, False)
                                ' Same scaling as the right button: LEFT_BUTTON_LEFT plus
                                ' BAR_WIDTH2 times position divided by VideoDuration.
                                btnLeftPosition.Left = LEFT_BUTTON_LEFT + (BAR_WIDTH2 * player.CurrentPositionIn100NanoSec) / VideoDuration
                                orangeBarStartPos = player.CurrentPositionIn100NanoSec

                                SetStartPointByCurrentPosition()
                                UpdateLeftDisplayControl()

                                rightSplicePointIndex = j - 1
                            Else
                                ManagerLog.RecordMessage(Nothing, "The number of splice points are not valid." & vbNewLine & "Searching Index: " & j, "{25F498BA-A005-4176-893D-E7309DF28BEC}")
                            End If
                        End If

                        Exit For
                    ElseIf j <> 0 And m_TCQTag.SplicePointList.Count <> 1 Then
                        UpdateCVPlayerCurrentPosition(m_TCQTag.SplicePointList(j - 1), VideoEditButtons.OrangeBarLeftButton, False)
                        orangeBarStartPos = player.CurrentPositionIn100NanoSec
                        btnLeftPosition.Left = LEFT_BUTTON_LEFT + (BAR_WIDTH2 * player.CurrentPositionIn100NanoSec) / VideoDuration

                        SetStartPointByCurrentPosition()
                        UpdateLeftDisplayControl()

                        rightSplicePointIndex = j - 1
                        Exit For
                    End If
                Catch ex As System.Exception
                    ManagerLog.RecordMessage(ex, "Error occurs while getting the desired chapter info." & vbNewLine & "Chapter Index: " & j, "{AA84232B-1543-4dc4-B4E6-4E1B8721BB75}")
                End Try
            Next

            ' A pending seek time switches to green-bar navigation; the timer handler is run once
            ' directly with no sender or arguments.
            If lngSeekTime > 0 Then
                Me.orangebarTimer_Elapsed(Nothing, Nothing)

                editButton = VideoEditButtons.GreenBarButton
                cntAction = CurrentAction.NavigateGreenBar

                Me.showBarBtn.Focus()
                Me.showBarBtn.Select()

                If lngSeekTime - orangeBarStartPos <= orangeBarEndPos Then
                    ' Centres the show bar button on the seek point within the trimmed range:
                    ' start 0, end 1000 and seek 250 give 20 + 516*250/1000 = 149, minus half the
                    ' button width.
                    UpdateShowBarButtonLeftPosition((20 + ((516L * (lngSeekTime - orangeBarStartPos)) / (orangeBarEndPos - orangeBarStartPos)) - (showBarBtn.Width / 2)))
                    UpdateCVPlayerCurrentPosition(lngSeekTime, VideoEditButtons.GreenBarButton, False)
                End If
                UpdateShowBarDisplayTime()
            End If

            ' Each current selection is passed to RemoveSelectedChapter before saved selections
            ' are applied; a failure is logged and the loop continues.
            For j As Int32 = 0 To selectedChapters.Count - 1
                Try
                    RemoveSelectedChapter(selectedChapters(j), -1)
                Catch ex As System.Exception
                    ManagerLog.RecordMessage(ex, "Error occurs while removing selected section." & vbNewLine & "Section ID: " & j, "{A6F3472D-F7F0-4315-9FD0-2A145FC71919}")
                End Try
            Next

            ' Every splice point not already used for a button position is inserted; the Int64
            ' counter is compared against the Int32 sentinels.
            For j As Int64 = 0 To m_TCQTag.SplicePointList.Count - 1
                Try
                    If j <> rightSplicePointIndex AndAlso j <> leftSplicePointIndex Then
                        InsertSplicePointByCurrentPositionInRefTime(m_TCQTag.SplicePointList(j))
                    End If
                Catch ex As System.Exception
                    ManagerLog.RecordMessage(ex, "Error occurs while inserting the remaining splice points." & vbNewLine & "Split Point Index: " & j, "{65C576F1-B6A2-4bd7-B28C-59D7D7E05B06}")
                End Try
            Next

            If m_TCQTag.ChapterNames IsNot Nothing Then
                For index As Integer = 0 To Controller.Media.Chapters.Count - 1
                    Dim ordinal As Integer
                    Dim chapter As MediaChapter = Controller.Media.Chapters(index)
                    ' When the media does not start at zero, chapter index k reads saved entry
                    ' k+1, so saved entry 0 is skipped; custom flags, names and virtual chapters
                    ' all use the same ordinal.
                    If Equals(Controller.Media.StartTime, TimeSpan.Zero) Then
                        ordinal = index
                    Else
                        ordinal = index + 1
                    End If
                    chapter.CustomNamed = m_TCQTag.CustomNames(ordinal)
                    chapter.Name = m_TCQTag.ChapterNames(ordinal)
                    chapter.Index = index
                    ' A virtual chapter is copied only when the list is non-empty and its entry at
                    ' that ordinal is set.
                    If Not IsNothing(m_TCQTag.VirtualChapters) AndAlso m_TCQTag.VirtualChapters.Count > 0 AndAlso Not IsNothing(m_TCQTag.VirtualChapters(ordinal)) Then
                        chapter.VirtualChapter = m_TCQTag.VirtualChapters(ordinal)
                    End If
                Next
            End If

            ' The offset maps a chapter index to a splicePointLabels index. Example: with offset
            ' 2, wanted chapter 3 uses label 1 and is inserted one pixel right of that label;
            ' chapters below the offset are inserted at pixel 20, the bar's left edge.
            Dim splicePointCountOffset As Integer = 0
            If rightSplicePointIndex = Int32.MaxValue Then
                splicePointCountOffset = 1
            Else
                splicePointCountOffset = 2
            End If
            For j As Int32 = 0 To m_TCQTag.DesiredChapterList.Count - 1
                Try
                    If m_TCQTag.DesiredChapterList.Item(j) = True Then
                        If j - splicePointCountOffset < 0 Then
                            InsertSelectedChapter(20)
                        Else
                            If splicePointLabels.Count > j - splicePointCountOffset Then
                                InsertSelectedChapter(splicePointLabels.Item(j - splicePointCountOffset).Left + 1)
                            End If
                        End If
                    End If
                Catch ex As System.Exception
                    ManagerLog.RecordMessage(ex, "Error occurs while selecting chapters." & vbNewLine & "Chapter Index: " & j, "{694C5230-4506-477c-B39E-4DF8419C1165}")
                End Try
            Next
        Catch ex As System.Exception
            ' Any failure outside the per-item handlers ends the restore at that point and is
            ' logged under the show's file name.
            ManagerLog.RecordMessage(ex, "Error occurs while loading show editing info." & vbNewLine & "Show: " & m_TCQTag.EqTag.FileName, "{27145612-9D0D-4bb2-9B25-A8F2DC9E9448}")
        End Try
    End Sub
    ''' <summary>
    ''' Fills frames(0) to frames(14) with copies of the image whose alpha is scaled by about 0.1
    ''' per frame from 0, so frames fade in and are capped at full opacity; the array must have at
    ''' least 15 slots.
    ''' </summary>
    Private Sub LoadBitmapFrames(ByVal original As Bitmap, ByRef frames() As Bitmap)
        Dim alpha As Double = 0.0
        Dim n As Int16 = 0

        Do While n < 15
            ' Each frame starts as a copy of the image, cleared to transparent, so only the
            ' alpha-scaled drawing below remains on it.
            Dim i As New Bitmap(original, original.Size)
            Dim g As Graphics = Graphics.FromImage(i)
            g.Clear(Color.Transparent)

            ' The diagonal keeps red, green and blue unchanged, and Matrix33 multiplies each
            ' source pixel's alpha.
            Dim matrix As New ColorMatrix
            matrix.Matrix00 = 1
            matrix.Matrix11 = 1
            matrix.Matrix22 = 1
            matrix.Matrix44 = 1 '// don't change alpha
            matrix.Matrix33 = alpha '// alpha value
            Dim attributes As New ImageAttributes
            attributes.SetColorMatrix(matrix)

            g.DrawImage(original, New Rectangle(0, 0, original.Width, original.Height), 0, 0, original.Width, original.Height, GraphicsUnit.Pixel, attributes)

            frames(n) = i
            n += 1
            alpha += 0.1
            If alpha >= 1.0 Then alpha = 1.0
            ' Only the Graphics is disposed here; the frame bitmaps stay in the caller's array.
            g.Dispose()
        Loop
    End Sub
    ''' <summary>
    ''' DAB devices use their own loader and always report success. Otherwise, True means the XML
    ''' file existed and was merged, and False means it was missing.
    ''' </summary>
    Private Function LoadEpgInfo() As Boolean
        Dim result As Boolean = True

        Dim ds As System.Data.DataSet = Nothing

        Dim subChannelID As String = 0

        Dim xmlFileName As String = ""
        Try
            If mEqTag.OBLETRA.IsDABTDevice Then
                LoadDABEPG()
                Return True
            End If

            ds = New System.Data.DataSet

            ' The guide file sits beside the recording with the same base name, e.g.
            ' D:\Rec\show.ts gives D:\Rec\show plus XML_FILE_EXTENSION.
            xmlFileName = IO.Path.GetDirectoryName(mEqTag.FileName) + "\" + IO.Path.GetFileNameWithoutExtension(mEqTag.FileName) + XML_FILE_EXTENSION

            If IO.File.Exists(xmlFileName) Then
                ds.ReadXml(xmlFileName)
                lpEpgInfo.Merge(ds)

                ' Timestamps are converted before duplicates are removed, because VerifyEpgInfo
                ' compares the converted tick strings.
                UpdateEpgTimeStamp()
                VerifyEpgInfo()
                LoadProgramTitles()
                result = True
            Else
                result = False
            End If

            Return result
        Catch ex As Exception
            Log("Method: LoadEpgInfo" & vbNewLine & ex.ToString)
            result = False
        End Try
    End Function

    ''' <summary>
    ''' Converts every Program row in lpEpgInfo, not only the rows just merged: the stored value
    ''' times ONE_HUNDRED_NANO_SECS is added to cntEpgBaseTime, converted to local time and written
    ''' back as a tick string.
    ''' </summary>
    Private Sub UpdateEpgTimeStamp()
        Try
            For Each row As EPG.ProgramRow In lpEpgInfo.Program.Rows
                Dim tmpStartTime As DateTime = DateTime.MinValue
                Dim tmpStopTime As DateTime = DateTime.MinValue

                Dim secondStart As Int64 = 0
                Dim secondEnd As Int64 = 0
                ' A row whose values cannot be converted is left as it was, and the loop moves on
                ' without logging.
                Try
                    secondStart = Convert.ToInt64(row.StartTimeStamp) * Constants.ONE_HUNDRED_NANO_SECS
                    secondEnd = Convert.ToInt64(row.StopTimeStamp) * Constants.ONE_HUNDRED_NANO_SECS
                    tmpStartTime = New DateTime(secondStart)
                    tmpStopTime = New DateTime(secondEnd)

                    tmpStartTime = New DateTime(cntEpgBaseTime.Ticks + secondStart)
                    tmpStartTime = tmpStartTime.ToLocalTime
                    tmpStopTime = New DateTime(cntEpgBaseTime.Ticks + secondEnd)
                    tmpStopTime = tmpStopTime.ToLocalTime

                    row.StartTimeStamp = tmpStartTime.Ticks.ToString
                    row.StopTimeStamp = tmpStopTime.Ticks.ToString
                Catch ex As System.Exception
                End Try
            Next
            ' AcceptChanges returns edited rows to Unchanged; VerifyEpgInfo only compares
            ' Unchanged rows, so without this none would be checked.
            lpEpgInfo.AcceptChanges()
        Catch ex As System.Exception
            Log(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Deletes every later row whose start and stop strings match an earlier row. Example: three
    ''' rows with equal times keep the first and delete the other two. Delete only marks a row, so
    ''' indexes stay valid until AcceptChanges removes the marked rows.
    ''' </summary>
    Private Sub VerifyEpgInfo()
        Try
            Dim row1 As EPG.ProgramRow = Nothing
            Dim row2 As EPG.ProgramRow = Nothing
            For i As Integer = 0 To lpEpgInfo.Program.Rows.Count - 1
                row1 = Nothing
                Try
                    row1 = DirectCast(lpEpgInfo.Program.Rows(i), EPG.ProgramRow)
                    If row1.RowState = DataRowState.Unchanged Then
                        For j As Integer = 0 To lpEpgInfo.Program.Rows.Count - 1
                            row2 = Nothing
                            Try
                                ' The inner loop runs over all rows, but only rows after i are
                                ' compared, so each pair is tested once.
                                If i < j Then
                                    row2 = DirectCast(lpEpgInfo.Program.Rows(j), EPG.ProgramRow)
                                    If row2.RowState = DataRowState.Unchanged Then
                                        If String.Compare(row2.StartTimeStamp, row1.StartTimeStamp, True) = 0 AndAlso String.Compare(row2.StopTimeStamp, row1.StopTimeStamp, True) = 0 Then
                                            row2.Delete()
                                        End If
                                    End If
                                End If
                            Catch ex3 As System.Exception
                            End Try
                        Next
                    End If
                Catch ex2 As System.Exception
                End Try
            Next
            lpEpgInfo.AcceptChanges()
        Catch ex1 As System.Exception
        End Try
    End Sub
    ''' <summary>
    ''' Trims the text, strips a leading control character from both ends, then lowercases before
    ''' title-casing, because TextInfo.ToTitleCase leaves all-capital words unchanged: "THE NEWS"
    ''' becomes "The News" under the current thread's culture.
    ''' </summary>
    Private Function ToTitleCase(ByVal lpText As String) As String
        Dim tmpResult As String = lpText.Trim

        'delete control chars
        Dim firstChar As Char = If(tmpResult.Length > 0, tmpResult(0), " "c)
        If Char.IsControl(firstChar) Then
            tmpResult = tmpResult.Trim(firstChar)
        End If

        Dim lpResult As String = ""
        Try
            Dim myTI As TextInfo = Thread.CurrentThread.CurrentCulture.TextInfo

            lpResult = tmpResult.ToLower

            lpResult = myTI.ToTitleCase(lpResult)

            Return lpResult
        Catch ex As Exception
            lpResult = lpText
        End Try
    End Function

    Public Sub LogException(ByVal ex As Exception)
        ' Writes the full exception text with no timestamp, and flushes so it reaches the file at
        ' once.
        If IsNothing(ex) OrElse IsNothing(LogWriter) Then Return

        LogWriter.WriteLine(ex.ToString())
        LogWriter.Flush()
    End Sub

    ''' <summary>
    ''' Synchronized locks on the form instance, so log lines written from different threads don't
    ''' interleave; this variant puts a blank line before the entry.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Sub LnLog(ByVal msg As String)
        If IsNothing(msg) OrElse IsNothing(LogWriter) Then Return

        LogWriter.WriteLine(vbNewLine & CalbeVex.Instance.NowTimeString & msg)
        LogWriter.Flush()
    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Sub Log(ByVal msg As String)
        If IsNothing(msg) OrElse IsNothing(LogWriter) Then Return

        ' Timestamp prefix followed by the message, one line per call.
        LogWriter.WriteLine(CalbeVex.Instance.NowTimeString & msg)
        LogWriter.Flush()
    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Sub LogLn(ByVal msg As String)
        If IsNothing(msg) OrElse IsNothing(LogWriter) Then Return

        ' Same as Log, but with a blank line after the entry.
        LogWriter.WriteLine(CalbeVex.Instance.NowTimeString & msg & vbNewLine)
        LogWriter.Flush()
    End Sub

    Private Sub LogPlayerNano(ByVal value As Long)
    End Sub

    ''' <summary>
    ''' Gives ticks, clock time and absolute ISO time: 9,000,000,000 ticks prints "9000000000,
    ''' 00:15:00, " followed by the time that far after StartTimeStamp. Any failure returns
    ''' "00:00:00".
    ''' </summary>
    Private Function FormattedTime(ByVal value As Long) As String
        Try
            Return value.ToString & ", " & New DateTime(value).ToString("HH:mm:ss") & ", " & CalbeVex.Instance.ToDateTimeString_ISO8601(New DateTime(mEqTag.StartTimeStamp + value))
        Catch ex As Exception
            LogException(ex)
            Return "00:00:00"
        End Try
    End Function

    ''' <summary>
    ''' Expects space-separated fields: a field 1 starting with a three-letter English month name,
    ''' day, hh:mm:ss, year; field 0 is ignored. An unknown month gives 0, which makes the DateTime
    ''' constructor throw. Any failure, including extra spaces that shift the fields, returns
    ''' DateTime.MinValue.
    ''' </summary>
    Private Function ConvertTimeStringToDateTime(ByVal strTime As String) As DateTime
        Dim tmpResult As DateTime = DateTime.MinValue

        Dim arrTimes() As String = Nothing
        Dim tmpMonth As Integer = 0
        Dim tmpDay As Integer = 0
        Dim tmpHour As Integer = 0
        Dim tmpMinute As Integer = 0
        Dim tmpSecond As Integer = 0
        Dim tmpYear As Integer = 0

        Try
            arrTimes = strTime.Split(" "c)

            If arrTimes(1).StartsWith("Jan") Then
                tmpMonth = 1
            ElseIf arrTimes(1).StartsWith("Feb") Then
                tmpMonth = 2
            ElseIf arrTimes(1).StartsWith("Mar") Then
                tmpMonth = 3
            ElseIf arrTimes(1).StartsWith("Apr") Then
                tmpMonth = 4
            ElseIf arrTimes(1).StartsWith("May") Then
                tmpMonth = 5
            ElseIf arrTimes(1).StartsWith("Jun") Then
                tmpMonth = 6
            ElseIf arrTimes(1).StartsWith("Jul") Then
                tmpMonth = 7
            ElseIf arrTimes(1).StartsWith("Aug") Then
                tmpMonth = 8
            ElseIf arrTimes(1).StartsWith("Sep") Then
                tmpMonth = 9
            ElseIf arrTimes(1).StartsWith("Oct") Then
                tmpMonth = 10
            ElseIf arrTimes(1).StartsWith("Nov") Then
                tmpMonth = 11
            ElseIf arrTimes(1).StartsWith("Dec") Then
                tmpMonth = 12
            Else
                tmpMonth = 0
            End If

            tmpDay = Integer.Parse(arrTimes(2))

            tmpYear = Integer.Parse(arrTimes(4))

            Dim strHHMMSS As String() = arrTimes(3).Split(":"c)
            tmpHour = Integer.Parse(strHHMMSS(0))
            tmpMinute = Integer.Parse(strHHMMSS(1))
            tmpSecond = Integer.Parse(strHHMMSS(2))

            tmpResult = New DateTime(tmpYear, tmpMonth, tmpDay, tmpHour, tmpMinute, tmpSecond)

        Catch ex As Exception
            tmpResult = DateTime.MinValue
        End Try

        Return tmpResult
    End Function

    Private Sub SetEpgTimeStamp()
    End Sub

    Private Function GetShowBarBtnMiddlePosition() As Integer
        ' Width/2 is a Double, and the sum is rounded to even when returned: Left 100 and Width 15
        ' give 107.5, which returns 108.
        Return showBarBtn.Left + (showBarBtn.Width / 2)
    End Function

    Private Function GetOrangeBarLeftBtnMiddlePosition() As Integer
        Return btnLeftPosition.Left + (btnLeftPosition.Width / 2)
    End Function

    Private Function GetOrangeBarRightBtnMiddlePosition() As Integer
        Return btnRightPosition.Left + (btnRightPosition.Width / 2)
    End Function

    Private Function IsPlayerPlaying() As Boolean
        ' With no player the answer is False.
        Return If(IsNothing(player), False, player.State = PlayerState.Running)
    End Function

    ''' <summary>
    ''' Only the first selection is removed, and only when it starts exactly at
    ''' chapter_selection_LEFT; that also clears the auto-added flag.
    ''' </summary>
    Private Sub showBarLeftPictureBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles showBarLeftPictureBox.DoubleClick
        If IsNothing(selectedChapters) OrElse selectedChapters.Count = 0 Then Return

        Dim selectedSection As PictureBox = selectedChapters.Item(0)

        If selectedSection.Left = chapter_selection_LEFT Then
            RemoveSelectedChapter(selectedSection, -1)
            selectedSplicePointAutoAdded = False
        End If
    End Sub

    ''' <summary>
    ''' Only the last selection is removed, and only when its right edge is exactly
    ''' chapter_selection_RIGHT; the auto-added flag is not touched here.
    ''' </summary>
    Private Sub showBarRightPictureBox_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles showBarRightPictureBox.DoubleClick
        If IsNothing(selectedChapters) OrElse selectedChapters.Count = 0 Then Return

        Dim selectedSection As PictureBox = selectedChapters.Item(selectedChapters.Count - 1)

        If selectedSection.Left + selectedSection.Width = chapter_selection_RIGHT Then RemoveSelectedChapter(selectedSection, -1)
    End Sub

    ''' <summary>
    ''' Restores each highlighted label to white before emptying the list; the auto-added flag is
    ''' cleared even when the list is Nothing.
    ''' </summary>
    Private Sub ResetSelectedSplicePointLabels()
        If Not IsNothing(selectedSplicePointLabels) Then
            For Each label As Label In selectedSplicePointLabels
                label.BackColor = Color.White
            Next
            selectedSplicePointLabels.Clear()
        End If
        selectedSplicePointAutoAdded = False
    End Sub

    ''' <summary>
    ''' Inclusive range check; text that is not a number or overflows Int32 gives False, e.g. "75"
    ''' with range 0..59 gives False.
    ''' </summary>
    Private Function TextBetween(ByVal [text] As String, ByVal min As Integer, ByVal max As Integer)
        Try
            Dim number As Integer = Integer.Parse([text])
            Return min <= number AndAlso number <= max
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The regex matches digits anywhere in the text, so the Integer.Parse inside TextBetween is
    ''' what rejects input like "a1". The button is enabled for minutes above 0 with 0 seconds, or
    ''' for 1 to 59 seconds with any minutes: 0/0 disables it, 0/30 and 5/0 enable it, and 2/75
    ''' disables it.
    ''' </summary>
    Private Sub AutoInsertTextBoxTextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles autoInsertMinutesTextBox.TextChanged, autoInsertSecondsTextBox.TextChanged
        Dim rx As New Text.RegularExpressions.Regex("\d+")
        If rx.IsMatch(autoInsertMinutesTextBox.Text) AndAlso rx.IsMatch(autoInsertSecondsTextBox.Text) AndAlso TextBetween(autoInsertMinutesTextBox.Text, 0, Integer.MaxValue) AndAlso TextBetween(autoInsertSecondsTextBox.Text, 0, Integer.MaxValue) Then
            Dim minutes As Integer = Integer.Parse(autoInsertMinutesTextBox.Text)
            Dim seconds As Integer = Integer.Parse(autoInsertSecondsTextBox.Text)

            If seconds = 0 Then
                btnAutoSegment.Enabled = minutes > 0
            Else
                btnAutoSegment.Enabled = seconds < 60
            End If
        Else
            btnAutoSegment.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Read-only access to _editorController, which LoadMovie loads with the media and
    ''' LoadASavedShow reads chapters from.
    ''' </summary>
    Protected ReadOnly Property Controller() As MediaEditController
        Get
            Return _editorController
        End Get
    End Property

End Class
