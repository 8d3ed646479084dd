Imports System.IO
Imports System.Reflection
Imports DorvoVel
Imports Xunit

Public Class DorvoVelTests

    Private Shared Function NewDir() As String
        Dim dirPath As String = Path.Combine(Path.GetTempPath(), "DorvoVelTests", Guid.NewGuid().ToString())
        Directory.CreateDirectory(dirPath)
        Return dirPath
    End Function

    Private Shared Function CallPrivate(target As Object, name As String, ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(target, args)
    End Function

    ''' A private field, or the property VB makes for a WithEvents field.
    Private Shared Function Field(target As Object, name As String) As Object
        Dim prop As PropertyInfo = target.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.NonPublic)
        If prop IsNot Nothing Then Return prop.GetValue(target)
        Return target.GetType().GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(target)
    End Function

    Private Shared Function AddItem(ds As CvSubtitleSet, startSec As Double, endSec As Double, text As String) As CvSubtitleSet.CvSubtitleItemRow
        Dim row As CvSubtitleSet.CvSubtitleItemRow = ds.CvSubtitleItem.NewCvSubtitleItemRow()
        row.StartTime = TimeSpan.FromSeconds(startSec).Ticks
        row.EndTime = TimeSpan.FromSeconds(endSec).Ticks
        row.Content = text
        ds.CvSubtitleItem.AddCvSubtitleItemRow(row)
        Return row
    End Function

    <Fact>
    Public Sub SrtIsLoadedEditedSavedAndReadBack()
        Dim dirPath As String = NewDir()
        Dim srcPath As String = Path.Combine(dirPath, "in.srt")
        File.WriteAllText(srcPath, "1" & vbCrLf & "00:00:01,000 --> 00:00:02,500" & vbCrLf & "Hello" & vbCrLf & vbCrLf &
                                   "2" & vbCrLf & "00:00:03,000 --> 00:00:04,000" & vbCrLf & "Two" & vbCrLf & "lines" & vbCrLf & vbCrLf)
        Using ctrl As New FileController()
            ctrl.SubtitleData = New CvSubtitleSet()
            ctrl.SourceSubtitleFilePath = srcPath
            ctrl.LoadCurrentSubtitleData()
            Dim rows = ctrl.SubtitleData.CvSubtitleItem
            Assert.Equal(2, rows.Count)
            Assert.Equal("Two" & vbCrLf & "lines", rows(1).Content)
            Assert.False(ctrl.SubtitleDataChanged())

            rows(0).Content = "Hi there"
            rows(0).EndTime = TimeSpan.FromMilliseconds(2750).Ticks
            Assert.True(ctrl.SubtitleDataChanged())

            Dim outPath As String = Path.Combine(dirPath, "out.srt")
            ctrl.SaveCurrentSubtitleData(outPath)
            Assert.False(ctrl.SubtitleDataChanged())
            Assert.Equal({"1", "00:00:01,000 --> 00:00:02,750", "Hi there", "",
                          "2", "00:00:03,000 --> 00:00:04,000", "Two", "lines", ""}, File.ReadAllLines(outPath))
        End Using
    End Sub

    <Fact>
    Public Sub LastCueWithoutABlankLineAfterItIsLoadedAndSavedBack()
        Dim srcPath As String = Path.Combine(NewDir(), "in.srt")
        File.WriteAllText(srcPath, "1" & vbCrLf & "00:00:01,000 --> 00:00:02,000" & vbCrLf & "One" & vbCrLf & vbCrLf &
                                   "2" & vbCrLf & "00:00:03,000 --> 00:00:04,000" & vbCrLf & "Two" & vbCrLf & vbCrLf &
                                   "3" & vbCrLf & "00:00:05,000 --> 00:00:06,000" & vbCrLf & "Three")
        Using ctrl As New FileController()
            ctrl.SubtitleData = New CvSubtitleSet()
            ctrl.SourceSubtitleFilePath = srcPath
            ctrl.LoadCurrentSubtitleData()
            Assert.Equal(3, ctrl.SubtitleData.CvSubtitleItem.Count)
            ctrl.SaveCurrentSubtitleData(srcPath)
        End Using
        Assert.Equal({"3", "00:00:05,000 --> 00:00:06,000", "Three", ""}, File.ReadAllLines(srcPath).Skip(8))
    End Sub

    <Fact>
    Public Sub FailedSaveLeavesTheEditsUnsaved()
        Dim srcPath As String = Path.Combine(NewDir(), "in.srt")
        File.WriteAllText(srcPath, "1" & vbCrLf & "00:00:01,000 --> 00:00:02,000" & vbCrLf & "One" & vbCrLf & vbCrLf)
        Using ctrl As New FileController()
            ctrl.SubtitleData = New CvSubtitleSet()
            ctrl.SourceSubtitleFilePath = srcPath
            ctrl.LoadCurrentSubtitleData()
            ctrl.SubtitleData.CvSubtitleItem(0).Content = "Edited"
            ' The temp folder the text is first written in cannot be made under a file.
            Dim tempFiles As FenviNor.CvTempFileController = CType(Field(ctrl, "ctrlTempFile"), FenviNor.CvTempFileController)
            tempFiles.RootTempDirPath = srcPath
            ctrl.SaveCurrentSubtitleData()
            tempFiles.RootTempDirPath = Nothing
            Assert.True(ctrl.SubtitleDataChanged())
            Assert.Equal({"1", "00:00:01,000 --> 00:00:02,000", "One", ""}, File.ReadAllLines(srcPath))
            ' Another program holds the file open, so the save cannot write it.
            Using lockStream As New FileStream(srcPath, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                ctrl.SaveCurrentSubtitleData()
            End Using
            Assert.True(ctrl.SubtitleDataChanged())
        End Using
    End Sub

    <Fact>
    Public Sub AutoSaveWritesTheAutoSaveFileAndDisposeRemovesIt()
        Dim dirPath As String = NewDir()
        Dim oldDir As String = Environment.CurrentDirectory
        Environment.CurrentDirectory = dirPath
        Try
            Dim ctrl As New FileController()
            ctrl.SubtitleData = New CvSubtitleSet()
            AddItem(ctrl.SubtitleData, 1, 2, "Kept")
            ' The 60 s timer's callback, as the thread pool calls it on a timeout.
            CallPrivate(ctrl, "WaitForAutoSaveSignalOrTimeout", Nothing, True)
            Assert.StartsWith(dirPath, ctrl.AutoSavedFilePath)
            Assert.Contains("Kept", File.ReadAllText(ctrl.AutoSavedFilePath))
            ctrl.Dispose()
            Assert.False(File.Exists(ctrl.AutoSavedFilePath))
        Finally
            Environment.CurrentDirectory = oldDir
        End Try
    End Sub

    <Fact>
    Public Sub ConflictsAreFlaggedAndNextConflictMovesToTheOverlappingItem()
        Using frm As New ElvaRiaSubtitleEditForm()
            Dim ds As CvSubtitleSet = CType(Field(frm, "dsSubtitle"), CvSubtitleSet)
            AddItem(ds, 0, 2, "a")
            AddItem(ds, 3, 6, "b")
            AddItem(ds, 5, 7, "c")
            AddItem(ds, 8, 9, "d")
            CallPrivate(frm, "UpdateConflictStatus")
            Assert.Equal({"", "Conflict", "Conflict", ""}, ds.CvSubtitleItem.Select(Function(r) r.ItemState).ToArray())
            Assert.Equal(2, CInt(CallPrivate(frm, "GetNumberOfConflicts")))

            Dim cm As CurrencyManager = CType(frm.BindingContext(ds, ds.CvSubtitleItem.TableName), CurrencyManager)
            cm.Position = 0
            CallPrivate(frm, "btnNxtConflict_Click", frm, EventArgs.Empty)
            Assert.Equal(1, cm.Position)
            cm.Position = 3
            CallPrivate(frm, "btnPreConflict_Click", frm, EventArgs.Empty)
            Assert.Equal(2, cm.Position)
        End Using
    End Sub

    <Fact>
    Public Sub RecentFilesKeepTheLatestLastWithoutDuplicates()
        Using frm As New ElvaRiaSubtitleEditForm()
            Dim ctrl As FileController = CType(Field(frm, "ctrlFile"), FileController)
            For Each video As String In {"/v/a.mp4", "/v/b.mp4", "/v/a.mp4"}
                ctrl.SourceVideoPath = video
                ctrl.SourceSubtitleFilePath = Path.ChangeExtension(video, ".srt")
                CallPrivate(frm, "AddCurrentEditEntryToRecentOpenedEditEntryList")
            Next
            CallPrivate(frm, "SaveRecentOpenedMovieSubtitleEditEntries")
            Assert.Equal({Path.GetFullPath("/v/b.mp4"), Path.GetFullPath("/v/a.mp4")}, DorvoVel.My.MySettings.Default.OpenedMovies.Cast(Of String)().ToArray())
            Assert.Equal(Path.GetFullPath("/v/a.srt"), DorvoVel.My.MySettings.Default.OpenedMovieSubtitleFiles(1))
        End Using
    End Sub

    <Fact>
    Public Sub SrtTimesAreReadAlikeUnderACultureWithCommaDecimals()
        Dim srcPath As String = Path.Combine(NewDir(), "in.srt")
        File.WriteAllText(srcPath, "1" & vbCrLf & "00:00:01,500 --> 00:00:02,250" & vbCrLf & "One" & vbCrLf & vbCrLf)
        Dim oldCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Using ctrl As New FileController()
                ctrl.SubtitleData = New CvSubtitleSet()
                ctrl.SourceSubtitleFilePath = srcPath
                ctrl.LoadCurrentSubtitleData()
                Assert.Equal(TimeSpan.FromMilliseconds(1500).Ticks, ctrl.SubtitleData.CvSubtitleItem(0).StartTime)
                Assert.Equal(TimeSpan.FromMilliseconds(2250).Ticks, ctrl.SubtitleData.CvSubtitleItem(0).EndTime)
            End Using
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = oldCulture
        End Try
    End Sub

    <Fact>
    Public Sub TimeBoxStopsAtZeroAndRaisesOneUpdatePerTypedValue()
        Using host As New Form()
            Dim box As New TimeSelectionBox()
            host.Controls.Add(box)
            host.Show()
            Application.DoEvents()
            ' Up in the hour field takes an hour off; at zero the time stays zero.
            CallPrivate(box, "txtHour_KeyDown", box, New KeyEventArgs(Keys.Up))
            Assert.Equal(TimeSpan.Zero, box.Time)

            Dim updates As Integer = 0
            AddHandler box.TimeUpdated, Sub(sender, e) updates += 1
            CallPrivate(box, "txtSecond_Enter", box, EventArgs.Empty)
            CType(Field(box, "txtSecond"), MaskedTextBox).Text = "07"
            CallPrivate(box, "txtSecond_KeyDown", box, New KeyEventArgs(Keys.Return))
            Assert.Equal(TimeSpan.FromSeconds(7), box.Time)
            Assert.Equal(1, updates)
        End Using
    End Sub

    <Fact>
    Public Sub PlayingRequestOfThePlaybackControllerStartsAPausedPlayer()
        Dim videoPath As String = Path.Combine(NewDir(), "v.mp4")
        File.WriteAllBytes(videoPath, New Byte(1023) {})
        Using frm As New ElvaRiaSubtitleEditForm()
            Using player As New PlayerControl.CvPlayer()
                player.SourceMovie = videoPath
                player.Open()
                player.Pause()
                Assert.Equal(PlayerControl.CvPlayer.PlayerState.Paused, player.State)
                frm.GetType().GetField("cntPlayer", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(frm, player)
                ' As PlaybackController raises RequestPlayerStateUpdate after a slow-rate pause.
                CallPrivate(frm, "OnRequestPlayerStateUpdate", frm, PlayerControl.CvPlayer.PlayerState.Playing)
                Assert.Equal(PlayerControl.CvPlayer.PlayerState.Playing, player.State)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub BadSpeedEntryOrScrollWithoutPlayerLeavesTheUiUpdating()
        Using frm As New ElvaRiaSubtitleEditForm()
            CType(Field(frm, "cmbPlaybackSpeed"), ComboBox).Text = "abc"
            CallPrivate(frm, "cmbPlaybackSpeed_KeyDown", frm, New KeyEventArgs(Keys.Enter))
            Assert.False(CBool(Field(frm, "blSuspendUiUpdate")))
            ' No video loaded: the scroll handler fails on the missing player.
            CallPrivate(frm, "trkProgress_Scroll", frm, EventArgs.Empty)
            Assert.False(CBool(Field(frm, "blSuspendUiUpdate")))
        End Using
    End Sub

End Class
