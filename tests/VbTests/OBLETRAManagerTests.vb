Imports System.IO
Imports System.Reflection
Imports System.Xml.Linq
Imports OBLETRA.Manager
Imports XPTable.Models
Imports Xunit

' The 24-7 Manager against a folder standing for a recorder's shares (two recordings, one with
' subtitles): the start-up chain's listing, a show cut by splice points, the subtitle search,
' the conversion queue, a show's export to MP4, Remove Show and the channel pick.
Public Class OBLETRAManagerTests
    Implements IDisposable

    Private Const Flags As BindingFlags = BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic
    Private ReadOnly folder As String = Path.Combine(Path.GetTempPath(), "obletra_manager_" & Guid.NewGuid().ToString("N"))
    Private ReadOnly localCopies As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "247", "127.0.0.1")
    Private ReadOnly previousFolder As String = Environment.CurrentDirectory
    Private ReadOnly form As MainForm
    Private ReadOnly host As New CV247Host With {.HostIP = "127.0.0.1"}

    Public Sub New()
        Directory.CreateDirectory(folder)
        If Directory.Exists(localCopies) Then Directory.Delete(localCopies, True)
        ' With MONO_IOMAP the share's \\host paths are one folder at the file system's root: start it afresh.
        If Directory.Exists("\\" & host.HostIP) Then Directory.Delete("\\" & host.HostIP, True)
        Dim news = Path.Combine(folder, "News.ts"), garden = Path.Combine(folder, "Gardening.ts")
        File.WriteAllBytes(news, New Byte(4095) {})
        File.WriteAllBytes(garden, New Byte(4095) {})
        File.WriteAllText(Path.ChangeExtension(news, "srt"), "1" & vbLf & "00:01:10,000 --> 00:01:14,000" & vbLf & "The bushfire season starts early this year." & vbLf)
        RecorderShare.Share.Create(Path.Combine(folder, "share"), host.HostIP, "ABC TV", {news, garden}, New DateTime(2026, 12, 14, 19, 0, 0))
        Environment.CurrentDirectory = Path.Combine(folder, "share")

        ' What the Load handler does for a connected device, then a click on its channel.
        form = New MainForm()
        Field("_CV247HostList").SetValue(form, New List(Of CV247Host) From {host})
        Run("SetPathParams", host)
        host.LoadConfigFile()
        host.CVCulture = New _247Culture(host.LastConfigObj.CountryCode)
        host.CVCulture.SetCulture()
        Field("_culture").SetValue(form, host.CVCulture)
        host.CheckSharedFoldersAccessible(Nothing)
        host.SyncCaptureXmlFilesWith247()
        Run("GetRecordedVideoFiles", host)
        Run("AddChannelLabels", host)
        Run("lblChannel_MouseClick", host.SubChannelList(0).ChannelLabel, Nothing)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        form.Dispose()
        Environment.CurrentDirectory = previousFolder
        Directory.Delete(folder, True)
        If Directory.Exists(localCopies) Then Directory.Delete(localCopies, True)
    End Sub

    Private Shared Function Field(ByVal name As String) As FieldInfo
        Return GetType(MainForm).GetField(name, Flags)
    End Function

    Private Function Run(ByVal name As String, ByVal ParamArray args As Object()) As Object
        Dim method = GetType(MainForm).GetMethods(Flags).First(Function(m) m.Name = name AndAlso m.GetParameters().Length = args.Length AndAlso
                                                            (args.Length = 0 OrElse args(0) Is Nothing OrElse m.GetParameters()(0).ParameterType.GetElementType() Is args(0).GetType() OrElse m.GetParameters()(0).ParameterType.IsInstanceOfType(args(0))))
        Return method.Invoke(form, args)
    End Function

    ''' <summary>A control of the form (WithEvents members are properties).</summary>
    Private Function Member(ByVal name As String) As Object
        Return GetType(MainForm).GetProperty(name, Flags).GetValue(form)
    End Function

    Private Function Table(ByVal name As String) As Table
        Return CType(Member(name), Table)
    End Function

    ''' <summary>The Show Finder's OK: chapters between 1 and 2 minutes kept.</summary>
    Private Function CutShow(ByVal title As String) As Boolean
        Dim recording = host.SubChannelList(0).CapturedShowList(0)
        Using finder As New ShowFinder(form, recording, "ABC TV")
            Return CBool(Run("CopySplicePoints", finder, New List(Of Long) From {600000000L, 1200000000L}, New List(Of Boolean) From {False, True, False},
                             title, "2026", "PG", "Evening news", "ABC TV", 0L, "Local", {"", "News", ""}, {False, True, False}, {"", "", ""}))
        End Using
    End Function

    ''' <summary>FFmpeg's or FFprobe's standard output for the arguments.</summary>
    Private Shared Function Tool(ByVal name As String, ByVal arguments As String) As String
        Using p = Process.Start(New ProcessStartInfo(name, arguments) With {.UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
            p.StandardError.ReadToEndAsync()
            Dim output = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return output
        End Using
    End Function

    ''' <summary>
    ''' The show of a recording as the recorder writes it (an MPEG-2 transport stream of the size and
    ''' length) cut to its 60-120 s chapter, to be exported in the mode to the test's folder.
    ''' </summary>
    Private Function ShowToExport(ByVal size As String, ByVal seconds As Integer, ByVal mode As TCQTransCodeMode, ByVal extension As String) As Row
        Dim ts = Path.Combine(folder, "recording.ts")
        Tool("ffmpeg", "-v error -f lavfi -i testsrc=size=" & size & ":rate=25 -f lavfi -i sine -t " & seconds & " -c:v mpeg2video -c:a mp2 """ & ts & """")
        File.Copy(ts, host.SubChannelList(0).CapturedShowList(0).FileName, True)
        CutShow("Evening News")
        Dim row = Table("transcodeQueueForAShowTable").TableModel.Rows(0)
        Dim show = CType(row.Tag, TCQTag)
        show.TransCodeMode = mode Or TCQTransCodeMode.SaveFiles
        show.TargetDirectory = folder
        show.OutputFileNamePrefix = "Evening News"
        show.OutputFileExtension = extension
        Return row
    End Function

    ''' <summary>Whether an ffmpeg works on a file of the test's folder.</summary>
    Private Function FFmpegRuns() As Boolean
        For Each p In Process.GetProcessesByName("ffmpeg")
            Try
                If File.ReadAllText("/proc/" & p.Id & "/cmdline").Contains(folder) Then Return True
            Catch ex As IOException
            End Try
        Next
        Return False
    End Function

    <Fact>
    Public Sub RecordingsOfTheShareAreListed()
        Assert.Equal("ABC TV", host.SubChannelList(0).SubChannelName)
        Dim rows = Table("editingQueueTable").TableModel.Rows
        Assert.Equal(2, rows.Count)
        Assert.EndsWith("News.ts", CType(rows(0).Tag, EQTag).FileName)
        Assert.Equal("Monday", rows(0).Cells(0).Text)
    End Sub

    <Fact>
    Public Sub ShowIsCutByItsSplicePoints()
        Assert.True(CutShow("Evening News"))
        Dim row = Table("transcodeQueueForAShowTable").TableModel.Rows(0)
        Dim show = CType(row.Tag, TCQTag)
        Assert.Equal("Evening News", show.VideoTitle)
        Assert.Equal({600000000L, 1200000000L}, show.SplicePointList.ToArray())
        Assert.Equal({False, True, False}, show.DesiredChapterList.ToArray())
        Assert.Equal("Not Imported", row.Cells(3).Text)
        ' A new show takes the next local (negative) id in the recorder's list.
        Assert.Equal("-1", show.ID)
    End Sub

    <Fact>
    Public Sub SubtitleSearchFindsThePhrase()
        CType(Member("txtSearch2"), TextBox).Text = "bushfire"
        Dim results As New List(Of Control)
        Assert.True(CBool(Run("StartSearch", "", host, host.SubChannelList(0).CapturedShowList, results)))
        Dim hit = Assert.IsType(Of ctrSearchResult)(Assert.Single(results))
        Assert.Equal("News", hit.Title)
        Assert.Contains("bushfire season", hit.SearchContext)
    End Sub

    <Fact>
    Public Sub SubtitleSearchWithoutHitsLeavesNoIndexFileOpen()
        CType(Member("txtSearch2"), TextBox).Text = "volcano"
        Run("SearchSubtitle", "", Nothing)
        Dim pid = Process.GetCurrentProcess().Id
        Dim held = Tool("ls", "-l /proc/" & pid & "/fd") & File.ReadAllText("/proc/" & pid & "/maps")
        Assert.DoesNotContain(Path.Combine(folder, "share", host.HostIP, "TalmeNex", "IndexCache"), held)
    End Sub

    <Fact>
    Public Sub ConversionQueueKeepsOrderAndCancels()
        CutShow("First")
        CutShow("Second")
        Dim rows = Table("transcodeQueueForAShowTable").TableModel.Rows
        Dim first = rows.Cast(Of Row)().First(Function(r) CType(r.Tag, TCQTag).VideoTitle = "First")
        Dim second = rows.Cast(Of Row)().First(Function(r) CType(r.Tag, TCQTag).VideoTitle = "Second")
        Run("UpdateTranscodeRowStatusToQueued", second)
        Run("UpdateTranscodeRowStatusToQueued", first)
        Run("RebuildTranscodeQueueForShowsTable")
        Dim queued = Table("transcodeQueueForShowsTable").TableModel.Rows
        Assert.Equal({"Second", "First"}, queued.Cast(Of Row)().Select(Function(r) r.Cells(1).Text).ToArray())
        Assert.Equal("Cancel", queued(0).Cells(5).Text)

        Run("CancelQueuedVideoTranscodingForAShow", CType(second.Tag, TCQTag))
        Assert.Equal({"First"}, queued.Cast(Of Row)().Select(Function(r) r.Cells(1).Text).ToArray())
        Assert.Single(CType(Field("convertQueueList").GetValue(form), ArrayList))
        Assert.Equal("Not Imported", second.Cells(3).Text)
        Dim saved = XElement.Load(host.GetLocal247CaptureXmlFileName(1)).Descendants("Edit").First(Function(e) e.@Title = "Second")
        Assert.Equal("0", saved.<EditStatus>.Value)
    End Sub

    <Fact>
    Public Sub ShowOfATsRecordingIsExportedToMp4()
        Dim row = ShowToExport("160x120", 64, TCQTransCodeMode.MPEG4, ".mp4")
        Run("TranscodeVideo", row)
        Dim mp4 = Path.Combine(folder, "Evening News.mp4")
        Assert.True(File.Exists(mp4), CType(row.Tag, TCQTag).ErrorMsg)
        Assert.Equal("h264,aac", String.Join(",", Tool("ffprobe", "-v error -show_entries stream=codec_name -of csv=p=0 """ & mp4 & """").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries)))
        Assert.InRange(Double.Parse(Tool("ffprobe", "-v error -show_entries format=duration -of csv=p=0 """ & mp4 & """"), Globalization.CultureInfo.InvariantCulture), 3.5, 4.5)
    End Sub

    <Fact>
    Public Sub ShowIsExportedToMp3AtTheStoredBitrate()
        CaptureAndConvert.Utilities.RegistryEditor.Instance().WriteMP3OutputBitrate(CaptureAndConvert.AudioBitrates._32kbps)
        Dim row = ShowToExport("160x120", 64, TCQTransCodeMode.MP3, ".mp3")
        Run("TranscodeVideo", row)
        Dim mp3 = Path.Combine(folder, "Evening News.mp3")
        Assert.True(File.Exists(mp3), CType(row.Tag, TCQTag).ErrorMsg)
        Assert.Equal("mp3,32000", Tool("ffprobe", "-v error -show_entries stream=codec_name,bit_rate -of csv=p=0 """ & mp3 & """").Trim())
    End Sub

    <Fact>
    Public Sub CancelledExportLeavesNoFFmpegRunning()
        ' A minute of 720p to H.264: ffmpeg works for seconds.
        Dim row = ShowToExport("1280x720", 130, TCQTransCodeMode.MPEG4, ".mp4")
        Dim export As New Threading.Thread(Sub() Run("TranscodeVideo", row))
        Field("transcodeForAShowThread").SetValue(form, export)
        export.Start()
        Dim deadline = DateTime.Now.AddSeconds(30)
        While Not FFmpegRuns() AndAlso DateTime.Now < deadline
            Threading.Thread.Sleep(100)
        End While
        Assert.True(FFmpegRuns())
        Run("CancelVideoTranscodingForAShow", CType(row.Tag, TCQTag), True, True)
        Assert.True(export.Join(5000))
        Threading.Thread.Sleep(500)
        Assert.False(FFmpegRuns())
    End Sub

    <Fact>
    Public Sub RemovedShowStaysOutAfterRefresh()
        CutShow("Evening News")
        Dim shows = Table("transcodeQueueForAShowTable")
        shows.FocusedCell = New CellPos(0, 1)
        Run("RemoveShowToolStripMenuItem_Click", Nothing, EventArgs.Empty)
        Table("editingQueueTable").FocusedCell = New CellPos(0, 0)
        Run("tcqRefreshLabel_Click", Nothing, EventArgs.Empty)
        Assert.Equal(0, shows.TableModel.Rows.Count)
    End Sub

    <Fact>
    Public Sub ChannelClickAfterASearchShowsItsRecordings()
        CType(Member("txtSearch2"), TextBox).Text = "bushfire"
        Run("SearchSubtitle", "", Nothing)
        Dim results = CType(Member("pnlSearchResults"), Panel)
        Run("lblChannel_MouseClick", host.SubChannelList(0).ChannelLabel, Nothing)
        ' The results panel is hidden behind the recordings (the form is not shown, so its Visible reads False anyway).
        Assert.Equal(results.Parent.Controls.Count - 1, results.Parent.Controls.GetChildIndex(results))
        Assert.Equal("ABC TV", CType(Member("lblSelectedChannel"), Label).Text)
        Assert.Matches("^\([\d.,]+ GB Available\)$", CType(Member("lblDiskSpace"), Label).Text)
        Assert.Equal(2, Table("editingQueueTable").TableModel.Rows.Count)
    End Sub

    <Fact>
    Public Sub ShowOfARecordingNamedWithAnApostropheIsQueued()
        ' The recorder's first recording under a name with an apostrophe, then the channel picked again.
        Dim news = host.SubChannelList(0).CapturedShowList(0).FileName
        File.Copy(news, Path.Combine(Path.GetDirectoryName(news), "Gardener's World.ts"))
        Dim device = XElement.Load(host.Get247CaptureXmlFileName(1))
        device.Elements("Program").First().@FileName = "Gardener's World.ts"
        device.Save(host.Get247CaptureXmlFileName(1))
        host.SyncCaptureXmlFilesWith247()
        Run("lblChannel_MouseClick", host.SubChannelList(0).ChannelLabel, Nothing)
        Assert.EndsWith("Gardener's World.ts", host.SubChannelList(0).CapturedShowList(0).FileName)
        Assert.True(CutShow("Gardener's World"))
        Run("UpdateTranscodeRowStatusToQueued", Table("transcodeQueueForAShowTable").TableModel.Rows(0))
        Dim saved = XElement.Load(host.GetLocal247CaptureXmlFileName(1)).Descendants("Edit").Single()
        Assert.Equal("1", saved.<EditStatus>.Value)
    End Sub

    <Fact>
    Public Sub RecordingWithAQueuedShowIsLockedForEditing()
        Dim recordings = host.SubChannelList(0).CapturedShowList
        For Each recording In recordings.ToList()
            Using finder As New ShowFinder(form, recording, "ABC TV")
                Run("CopySplicePoints", finder, New List(Of Long) From {600000000L}, New List(Of Boolean) From {True, False},
                    "Show", "2026", "PG", "", "ABC TV", 0L, "Local", {"", ""}, {False, False}, {"", ""})
            End Using
            Run("UpdateTranscodeRowStatusToQueued", Table("transcodeQueueForAShowTable").TableModel.Rows(0))
        Next
        Assert.True(CBool(Run("IsVideoInTranscoding", recordings(1))))
    End Sub

    <Fact>
    Public Sub SecondDeviceIsSearchedOnTheFormsThread()
        ' A second recorder connected as the first, then the search button clicked on the form's window.
        Dim second As New CV247Host With {.HostIP = "127.0.0.2"}
        RecorderShare.Share.Create(Environment.CurrentDirectory, second.HostIP, "SBS", {Path.Combine(folder, "News.ts")}, New DateTime(2026, 12, 14, 19, 0, 0))
        CType(Field("_CV247HostList").GetValue(form), List(Of CV247Host)).Add(second)
        Run("SetPathParams", second)
        second.LoadConfigFile()
        second.CVCulture = host.CVCulture
        second.CheckSharedFoldersAccessible(Nothing)
        second.SyncCaptureXmlFilesWith247()
        Run("GetRecordedVideoFiles", second)
        Run("AddChannelLabels", second)
        Dim handle = form.Handle
        Dim threads As New List(Of Integer)
        AddHandler CType(Member("btnSearch2"), Button).EnabledChanged, Sub()
                                                                       SyncLock threads
                                                                           threads.Add(Threading.Thread.CurrentThread.ManagedThreadId)
                                                                       End SyncLock
                                                                   End Sub
        CType(Member("txtSearch2"), TextBox).Text = "bushfire"
        Run("btnSearch2_Click", Nothing, EventArgs.Empty)
        Dim deadline = DateTime.Now.AddSeconds(10)
        While threads.Count < 4 AndAlso DateTime.Now < deadline
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        Directory.Delete(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "247", second.HostIP), True)
        ' Each device's search disables the search button and enables it again.
        Assert.Equal(Enumerable.Repeat(Threading.Thread.CurrentThread.ManagedThreadId, 4), threads)
    End Sub

End Class
