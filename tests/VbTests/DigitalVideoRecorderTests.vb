Imports System.IO
Imports System.Reflection
Imports CalbeVex
Imports CaptureAndConvert
Imports DigitalVideoRecorder
Imports OBLETRA
Imports OBLETRA.TunerConfig
Imports Xunit

' The DVR (DigitalVideoRecorder.dll): the tuner action queue, the chapter-split subtitle cut, the scanned channel list.
Public Class DigitalVideoRecorderTests

    ''' <summary>
    ''' A tuner's action queue receiving items as the schedule dialog and tuner control hand them on.
    ''' </summary>
    Private Class TunerQueue
        Inherits ActionQueue
        Public Sub New(ByVal tunerFriendlyID As Byte)
            MyBase.New(tunerFriendlyID)
        End Sub
        Public Sub Schedule(ByVal item As Tuner)
            OnAddTunerAction(New TunerScheduleItem With {.m_tuner = item, .tunerFriendlyID = TunerFriendlyID}, EventArgs.Empty)
        End Sub
    End Class

    Private Shared Function Recording(ByVal channel As String, ByVal startsIn As TimeSpan) As Tuner
        Dim cv = CalbeVex.CalbeVex.Instance()
        Return New Tuner With {.Action = TunerActions.ScheduleCapture, .VideoSource = TunerInput.SubChannelID, .SubChannel = channel,
                               .Frequency = 177500, .ONID = 4115, .TSID = 1, .SID = 7,
                               .StartTime = cv.ToDateTimeString_ISO8601(Now.Add(startsIn)), .StopTime = cv.ToDateTimeString_ISO8601(Now.Add(startsIn).AddMinutes(30))}
    End Function

    Private Shared Function QueueFile(ByVal tunerFriendlyID As Byte) As FileInfo
        Dim cv = CalbeVex.CalbeVex.Instance()
        Return cv.GetWatchXMLQueueDVRAction(cv.GetALROTIAFileWatchDirectory().FullName, tunerFriendlyID)
    End Function

    <Fact>
    Public Sub ScheduledRecordingIsSavedToTheTunerActionFileAndReadBack()
        Dim file As FileInfo = QueueFile(6)
        Try
            Dim queue As New TunerQueue(6)
            queue.Schedule(Recording("ABC1", TimeSpan.FromHours(2)))

            Dim saved As XmlDVRTunerAction = CalbeVex.CalbeVex.Instance().ReadXmlDVRTunerAction(QueueFile(6))
            Assert.Equal(1, saved.ItemQueue.Count)
            Dim item As Tuner = saved(0)
            Assert.True(item.IsTunerAction_START_CAPTURE_SCHEDULE())
            Assert.Equal("ABC1", item.SubChannel)
            Assert.Equal(7, item.SID)
            Assert.Equal(Now.AddHours(2).ToString("yyyy-MM-dd HH:mm"), item.StartTimeValue().ToString("yyyy-MM-dd HH:mm"))
        Finally
            file.Refresh()
            If file.Exists Then file.Delete()
        End Try
    End Sub

    <Fact>
    Public Sub QueuePicksTheEarliestComingRecordingAndDropsExpiredOnes()
        Dim file As FileInfo = QueueFile(5)
        Try
            Dim queue As New TunerQueue(5)
            queue.Schedule(Recording("Late", TimeSpan.FromHours(3)))
            queue.Schedule(Recording("Soon", TimeSpan.FromHours(1)))
            queue.Schedule(Recording("Gone", TimeSpan.FromHours(-1)))

            Assert.Equal("Soon", queue.GetNextScheduleItem().SubChannel)
            Assert.Equal(2, queue.GetScheduledItems().Count)
            Assert.Null(queue.GetScheduleItems_ComingSoon())
        Finally
            file.Refresh()
            If file.Exists Then file.Delete()
        End Try
    End Sub

    <Fact>
    Public Sub LivePreviewGraphIsBuiltForTheRecorder()
        ' As the tuner control renders its preview (CDVRRecordControl), on the DirectShow stand-in.
        Dim preview As Graphs.CaptureGraph = GraphCreator.CreateSBESourceGraph(ApplicationSource.DVR, IntPtr.Zero, 1, TunerInput.SubChannelID)
        preview.CaptureFilename = Path.Combine(Path.GetTempPath(), "T1_preview.sbe")
        preview.Build()
        preview.Start()
        Assert.Equal(Graphs.GraphState.Running, preview.State)
        preview.Stop()
    End Sub

    <Fact>
    Public Sub ChapterSplitPointsGiveOneSubtitleFilePerKeptChapter()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "dvr_split_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim srt As String = Path.Combine(folder, "show.srt")
        File.WriteAllText(srt, "1" & vbCrLf & "00:00:10,000 --> 00:00:12,000" & vbCrLf & "first" & vbCrLf & vbCrLf &
                               "2" & vbCrLf & "00:02:00,000 --> 00:02:02,000" & vbCrLf & "cut" & vbCrLf & vbCrLf &
                               "3" & vbCrLf & "00:05:00,000 --> 00:05:03,000" & vbCrLf & "third" & vbCrLf & vbCrLf)
        Dim outputs As String() = Nothing
        Try
            ' Chapters 0-100 s, 100-250 s and from 250 s; the middle one is cut.
            Dim transcoder As New DVRVideoTranscoder(Nothing, folder, Path.Combine(folder, "show.ts"), srt)
            Dim splice As MethodInfo = GetType(DVRVideoTranscoder).GetMethod("SpliceSubtitle", BindingFlags.Instance Or BindingFlags.NonPublic)
            outputs = DirectCast(splice.Invoke(transcoder, New Object() {srt, New Long() {TimeSpan.FromSeconds(100).Ticks, TimeSpan.FromSeconds(250).Ticks},
                                                                         New Boolean() {True, False, True}}), String())

            Assert.Equal(2, outputs.Length)
            Assert.Contains("00:00:10,000 --> 00:00:12,000", File.ReadAllText(outputs(0)))
            Assert.DoesNotContain("cut", File.ReadAllText(outputs(0)))
            ' 300 s into the recording is 50 s into the third chapter.
            Assert.Contains("00:00:50,000 --> 00:00:53,000", File.ReadAllText(outputs(1)))
        Finally
            If outputs IsNot Nothing Then
                For Each output As String In outputs
                    If File.Exists(output) Then File.Delete(output)
                Next
            End If
            Directory.Delete(folder, True)
        End Try
    End Sub

    ''' <summary>
    ''' A tuner control showing the channels a DVB-T scan saved for its tuner.
    ''' </summary>
    Private Class ScanResultControl
        Inherits CDVRRecordControl
        Public Sub New(ByVal tunerFriendlyID As Byte)
            MyBase.New(tunerFriendlyID)
        End Sub
        Public Function Channels() As List(Of ChannelToVideoInputMap)
            Assert.True(GetDigitalTvChannelInfoList())
            Return GetCaptureInputItemList()
        End Function
    End Class

    ''' <summary>
    ''' Saves what the capture program's DVB-T scan leaves for a tuner: its tuning file with one multiplex of the given
    ''' services, its action file and the scanned mark in its registry key; then starts its queue.
    ''' </summary>
    Private Shared Sub SaveScan(ByVal tuner As Byte, ByVal tuningFile As FileInfo, ByVal ParamArray services() As CaptureAndConvert.Graphs.DvbService)
        Dim cv = CalbeVex.CalbeVex.Instance()
        Dim network As New CaptureAndConvert.Graphs.DvbNetwork With {.Frequency = 177500, .OriginalNetworkID = 4115, .TransportStreamID = 1, .IsValid = True}
        network.DvbServices.AddRange(services)
        Dim channel As New CaptureAndConvert.Graphs.DvbChannel()
        channel.AddADVBNetwork(network)
        tuningFile.Directory.Create()
        Using stream As New FileStream(tuningFile.FullName, FileMode.Create)
            Call New Xml.Serialization.XmlSerializer(GetType(CaptureAndConvert.Graphs.DvbChannel)).Serialize(stream, channel)
        End Using
        cv.GetALROTIAFileWatchDirectory().Create()
        cv.WriteXmlDVRTunerAction(New XmlDVRTunerAction With {.TunerDisplayName = CV_TUNER.WINTV_HVR_2200.ToString(), .TunerFriendlyID = tuner}, DVR_STAKEHOLDER.NONE, tuner)
        Dim registry = CaptureAndConvert.Utilities.RegistryEditor.Instance()
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey(registry.GetCVRegistryForTuner(tuner)).Close()
        registry.Write(tuner, "DTTScanned", "1")
        ActionQueue.Instance(tuner).OnStart()
    End Sub

    <Fact>
    Public Sub ChannelScanResultBecomesTheTunerChannelList()
        Const tuner As Byte = 4
        ' As the DVR window's Load does.
        CaptureAndConvert.Utilities.DirectShowUtils.Instance().Init(ApplicationSource.DVR)
        Dim tuningFile As FileInfo = CaptureAndConvert.Utilities.DirectShowUtils.Instance().GetFreeViewXMLFileInfo(ApplicationSource.DVR, tuner)
        Try
            ' What the capture program's scan (DirectShow stand-in) saves: one multiplex, two services.
            SaveScan(tuner, tuningFile, New CaptureAndConvert.Graphs.DvbService With {.ServiceName = "ABC1", .LCN = 2, .IsVisible = True, .Video = New CaptureAndConvert.Graphs.DvbVideo()},
                New CaptureAndConvert.Graphs.DvbService With {.ServiceName = "Hidden", .LCN = 99, .IsVisible = False, .Video = New CaptureAndConvert.Graphs.DvbVideo()})

            Dim channels As List(Of ChannelToVideoInputMap) = New ScanResultControl(tuner).Channels()
            ' The tuner's composite input first, then the visible scanned services.
            Assert.Equal(2, channels.Count)
            Assert.True(channels(0).VideoInputObj.IsExternalInput)
            Assert.Contains("ABC1", channels(1).VideoInputNameDisplay)
            Assert.Equal("ABC1", channels(1).VideoInputObj.Text)
        Finally
            If tuningFile.Exists Then tuningFile.Delete()
            QueueFile(tuner).Refresh()
            If QueueFile(tuner).Exists Then QueueFile(tuner).Delete()
        End Try
    End Sub

    <Fact>
    Public Sub ManualRecordingStillStopsAfterALowDiskSpaceWarning()
        Dim control As New ScanResultControl(3)
        ' The DVR window's disk monitor reports low space to every tuner control.
        GetType(CDVRRecordControl).GetMethod("OnLowHDSpaceEvent", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(control, New Object() {CULng(1024)})
        Dim shortMsg As String = Nothing
        Dim longMsg As String = Nothing
        ' What StopManualCapture asks before it stops the recording.
        Assert.True(control.ContinueToTune(False, True, False, shortMsg, longMsg))
        ' Tuning that asks for the disk check is still refused.
        Assert.False(control.ContinueToTune(False, False, True, shortMsg, longMsg))
        Assert.StartsWith("Hard drive space is less than", shortMsg)
    End Sub

    <Fact>
    Public Sub NextChapterQueueFileNumberIsReadUnderABracketedCaptureFolder()
        ' As autoChapterEdit picks the highest numbered .add file before adding one to it.
        Dim folder As String = "C:\Program Files (x86)\ElvaRia\DVR\"
        Dim files As String() = {folder & "show(1).add", folder & "show(10).add", folder & "show(2).add"}
        Array.Sort(files, New SimpleIntComparer())
        Assert.Equal(folder & "show(10).add", files(files.Length - 1))
    End Sub

    <Fact>
    Public Sub EditedRecordingIsQueuedForImport()
        Dim captureFolder As String = CaptureAndConvert.Utilities.DirectShowUtils.Instance().GetFullPathToDefaultCaptureFolder(ApplicationSource.DigitalVideoRecorder)
        Dim name As String = "lecture_" & Guid.NewGuid().ToString("N")
        Dim video As String = Path.Combine(Path.GetTempPath(), name & ".wmv")
        File.WriteAllBytes(video, New Byte(1023) {})
        ' The recording was edited once before, and so was another recording named after it with "(Part 2)".
        File.WriteAllText(Path.Combine(captureFolder, name & ".add"), String.Empty)
        File.WriteAllText(Path.Combine(captureFolder, name & "(Part 2).add"), String.Empty)
        Try
            ' As the DVR's Edit opens the editor for a recording, and the user saves its chapters.
            Using editor As New VideoEditFormForDirectShow(Path.GetTempPath(), 1, 1, True) With {.VideoTitle = "Lecture"}
                Assert.True(editor.LoadMovie(video, 1, Nothing))
                editor.Show()
                DirectCast(editor.Controls.Find("ButtonSaveChapters", True)(0), System.Windows.Forms.Button).PerformClick()
                Assert.Equal(video, editor.CVOptimiseQueue.Filename)
                Assert.Equal("1", editor.CVOptimiseQueue.RequiredChapters)
                Assert.Equal(name & "(1)", editor.CVOptimiseQueue.ID)
            End Using
        Finally
            For Each queueFile As String In Directory.GetFiles(captureFolder, name & "*")
                File.Delete(queueFile)
            Next
            File.Delete(video)
        End Try
    End Sub

    <Fact>
    Public Sub ImportingAnMpegThatIsToBeKeptKeepsItsSubtitleFile()
        Dim folder As String = Path.Combine(Path.GetTempPath(), "dvr_keep_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Dim video As String = Path.Combine(folder, "lecture_" & Guid.NewGuid().ToString("N") & ".mpg")
        Dim srt As String = Path.ChangeExtension(video, ".srt")
        File.WriteAllBytes(video, New Byte(1023) {})
        File.WriteAllText(srt, "1" & vbCrLf & "00:00:10,000 --> 00:00:12,000" & vbCrLf & "first" & vbCrLf & vbCrLf)
        Try
            ' As the library's folder import hands a file on that needs no transcoding, keeping the source files.
            Dim transcoder As New DVRVideoTranscoder(New FenviNor.ClkPackage With {.Package_Type = FenviNor.ClkPackage.ObjectType.Video}, folder, video, srt)
            GetType(DVRVideoTranscoder).GetField("_skipTranscoding", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(transcoder, True)
            Dim imported As New Threading.ManualResetEvent(False)
            Dim worker As Threading.Thread = Nothing
            AddHandler transcoder.TranscodingCompleted, Sub(source, transcoded, form)
                                                            worker = Threading.Thread.CurrentThread
                                                            imported.Set()
                                                        End Sub
            transcoder.BeginOptimizeVideo(False)
            Assert.True(imported.WaitOne(30000))
            Assert.True(worker.Join(30000))

            Assert.True(File.Exists(video))
            Assert.True(File.Exists(srt))
            ' The temp copy the import read from is gone.
            Assert.False(File.Exists(Path.Combine(Path.GetTempPath(), Path.GetFileName(video))))
        Finally
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub TunerSettingsKeepADisconnectedTunerDisabled()
        ' Tuner 2 was turned off in Tuner Settings and is not connected now, so only tuner 1 is listed.
        Dim dvr = ElvaRia.Components.Configuration.CConfig.DVR
        Dim stored As String = dvr.DisabledTuners
        dvr.DisabledTuners = "WINTV_HVR_2200_2"
        Try
            Dim tuner1 As New XmlDVRTunerAction With {.TunerDisplayName = CV_TUNER.WINTV_HVR_2200.ToString(), .TunerFriendlyID = 1}
            Using settings As New DevicesSettingsForm(New List(Of XmlDVRTunerAction) From {tuner1})
                settings.Show()
                Dim tuner1Box = DirectCast(settings.Controls.Find("CheckBox1", True)(0), System.Windows.Forms.CheckBox)
                Dim okButton = DirectCast(settings.Controls.Find("OKBtn", True)(0), System.Windows.Forms.Button)
                Dim saved As MethodInfo = GetType(DevicesSettingsForm).GetMethod("GetDisabledString", BindingFlags.Instance Or BindingFlags.NonPublic)

                tuner1Box.Checked = False
                Assert.Equal("WINTV_HVR_2200_2;WINTV_HVR_2200_1", saved.Invoke(settings, Nothing))
                tuner1Box.Checked = True
                Assert.False(okButton.Enabled)
            End Using
        Finally
            dvr.DisabledTuners = stored
        End Try
    End Sub

    <Fact>
    Public Sub ScheduleDialogTakesFreeviewWhenTheScanFoundNoVisibleChannel()
        Const tuner As Byte = 3
        CaptureAndConvert.Utilities.DirectShowUtils.Instance().Init(ApplicationSource.DVR)
        Dim tuningFile As FileInfo = CaptureAndConvert.Utilities.DirectShowUtils.Instance().GetFreeViewXMLFileInfo(ApplicationSource.ScheduleAdd, tuner)
        Try
            ' The scan found one multiplex whose only service is hidden.
            SaveScan(tuner, tuningFile, New CaptureAndConvert.Graphs.DvbService With {.ServiceName = "Hidden", .LCN = 99, .IsVisible = False, .Video = New CaptureAndConvert.Graphs.DvbVideo()})

            ' As the tuner control's "New schedule item" button opens it; the user then picks Freeview.
            Using dialog As addScheduleItemForManagedCPP = addScheduleItemForManagedCPP.Instance(tuner)
                dialog.base = CDVRRecordControl.Instance(tuner)
                dialog.previewPanelMode = TunerInput.Composite
                dialog.channelName = String.Empty
                dialog.Show()
                Dim mode = DirectCast(dialog.Controls.Find("recordModeComboBox", True)(0), System.Windows.Forms.ComboBox)
                mode.SelectedItem = "Freeview (DVBT)"
                Assert.Equal("Freeview (DVBT)", mode.SelectedItem)
                Assert.Empty(DirectCast(dialog.Controls.Find("channelComboBox", True)(0), System.Windows.Forms.ComboBox).Items)
            End Using
        Finally
            If tuningFile.Exists Then tuningFile.Delete()
            QueueFile(tuner).Refresh()
            If QueueFile(tuner).Exists Then QueueFile(tuner).Delete()
        End Try
    End Sub

    <Fact>
    Public Sub ClearingTheOldRecordingFolderKeepsWhatRelocationDidNotCopy()
        Dim root As String = Path.Combine(Path.GetTempPath(), "dvr_move_" & Guid.NewGuid().ToString("N"))
        Dim oldFolder As String = Path.Combine(root, "old")
        Dim newFolder As String = Path.Combine(root, "new")
        Directory.CreateDirectory(Path.Combine(oldFolder, "T1", "Chapters"))
        Directory.CreateDirectory(newFolder)
        File.WriteAllText(Path.Combine(oldFolder, "show.ts"), "show")
        File.WriteAllText(Path.Combine(oldFolder, "T1", "show.srt"), "subtitles")
        File.WriteAllText(Path.Combine(oldFolder, "T1", "Chapters", "show(1).add"), "chapter")
        Try
            ' As Apply does when the user agrees to clear the previous recording folder.
            Using form As New CDVRWorkingDirectoryForm()
                form.relocateData(New DirectoryInfo(oldFolder), New DirectoryInfo(newFolder))
                form.clearDirectory(New DirectoryInfo(oldFolder))
            End Using
            Assert.True(File.Exists(Path.Combine(newFolder, "T1", "show.srt")))
            Assert.False(File.Exists(Path.Combine(oldFolder, "T1", "show.srt")))
            Assert.True(File.Exists(Path.Combine(oldFolder, "T1", "Chapters", "show(1).add")) OrElse
                        File.Exists(Path.Combine(newFolder, "T1", "Chapters", "show(1).add")))
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub ApplyMovesTheRecordingsToTheAcceptedFolderNotToALaterRejectedOne()
        Dim root As String = Path.Combine(Path.GetTempPath(), "dvr_move_" & Guid.NewGuid().ToString("N"))
        Dim oldFolder As String = Path.Combine(root, "old")
        Dim chosen As String = Path.Combine(root, "chosen")
        Dim rejected As String = Path.Combine(root, "rejected")
        Directory.CreateDirectory(oldFolder)
        Directory.CreateDirectory(chosen)
        Directory.CreateDirectory(rejected)
        File.WriteAllText(Path.Combine(oldFolder, "show.ts"), "show")
        File.WriteAllText(Path.Combine(rejected, "notes.txt"), "not empty")
        Microsoft.Win32.Registry.LocalMachine.CreateSubKey(CaptureAndConvert.Constants.REG_SUBKEY_CV_Library).Close()
        ' The user picks an empty folder, then browses again and picks a non-empty one, which is refused; then
        ' confirms Apply and keeps the old folder.
        Dim picks As New Queue(Of String)({chosen, rejected})
        Dim answers As New Queue(Of System.Windows.Forms.DialogResult)({System.Windows.Forms.DialogResult.OK, System.Windows.Forms.DialogResult.OK, System.Windows.Forms.DialogResult.Cancel})
        Try
            Using form As New CDVRWorkingDirectoryForm(), user As New System.Windows.Forms.Timer With {.Interval = 100}
                Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic
                ' As Load sets it from the configured capture folder.
                GetType(CDVRWorkingDirectoryForm).GetField("capturePath", flags).SetValue(form, oldFolder)
                Dim browser = DirectCast(GetType(CDVRWorkingDirectoryForm).GetProperty("FolderBrowserDialog1", flags).GetValue(form), System.Windows.Forms.FolderBrowserDialog)
                ' Answers the folder browser and each message box as it opens, in the order above.
                AddHandler user.Tick, Sub()
                                          For Each shown As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form)().ToList()
                                              If shown.GetType().Name = "DialogForm" AndAlso picks.Count > 0 Then
                                                  browser.SelectedPath = picks.Dequeue()
                                                  shown.DialogResult = System.Windows.Forms.DialogResult.OK
                                              ElseIf shown.GetType().Name = "MessageBoxForm" AndAlso answers.Count > 0 Then
                                                  shown.DialogResult = answers.Dequeue()
                                              End If
                                          Next
                                      End Sub
                user.Start()
                For Each handler As String In {"browseButton_Click", "browseButton_Click", "applyBtn_Click"}
                    GetType(CDVRWorkingDirectoryForm).GetMethod(handler, flags).Invoke(form, New Object() {form, EventArgs.Empty})
                Next
            End Using
            Assert.Empty(answers)
            Assert.False(File.Exists(Path.Combine(rejected, "show.ts")))
            Assert.True(File.Exists(Path.Combine(chosen, "show.ts")))
        Finally
            Directory.Delete(root, True)
        End Try
    End Sub

    <Fact>
    Public Sub DvdRipThatFailsPartWayPutsNoRecordingInTheEditQueue()
        ' A disc whose second part of the main title cannot be read (a read error, as /proc/self/mem gives at its start).
        Dim disc As String = Path.Combine(Path.GetTempPath(), "dvr_disc_" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(disc, "VIDEO_TS"))
        File.WriteAllBytes(Path.Combine(disc, "VIDEO_TS", "VTS_01_1.VOB"), New Byte(4095) {})
        Process.Start("ln", "-s /proc/self/mem " & Path.Combine(disc, "VIDEO_TS", "VTS_01_2.VOB")).WaitForExit()
        Dim volume As String = "DISC_" & Guid.NewGuid().ToString("N")
        Dim captureFolder As String = CaptureAndConvert.Utilities.DirectShowUtils.Instance().GetFullPathToDefaultCaptureFolder(ApplicationSource.DvrCaptureAndEdit)
        Try
            ' As the Rip DVD menu item starts it for a drive with a disc in.
            Using dvr As New CDVRMultipleCaptureDevices(Nothing, 0, disc, disc, False, "127.0.0.1")
                ' The window the rip's end is handed to; Show would also run the start-up checks.
                Assert.NotEqual(IntPtr.Zero, dvr.Handle)
                Dim device As New ElvaRia.DVDRIP.Data.CDRomDevice With {.Drive = disc, .VolumeName = volume, .MediaLoaded = True}
                GetType(CDVRMultipleCaptureDevices).GetMethod("RipDVD", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(dvr, New Object() {device})
            End Using
            Assert.False(File.Exists(Path.Combine(captureFolder, volume & ".edit")))
        Finally
            For Each leftover As String In Directory.GetFiles(captureFolder, volume & ".*")
                File.Delete(leftover)
            Next
            Directory.Delete(disc, True)
        End Try
    End Sub

End Class
