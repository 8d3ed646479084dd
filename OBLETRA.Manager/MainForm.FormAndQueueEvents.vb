Imports System.ComponentModel.Design
Imports System.IO
Imports System.Threading
Imports System.Xml
Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities
Imports ElvaRia.Components.Configuration
Imports XPTable.Models

''' <summary>
''' Start-up and closing of the manager, the channel list, the rows of the three tables, saving an
''' edit from the Show Finder, cancelling queued and running conversions, and the table and button
''' handlers.
''' </summary>
Partial Public Class MainForm
    Inherits Form
    Implements IServiceProvider

    ''' <summary>Column of the "Find Show" button in the editing queue.</summary>
    Private Const EDIT_TBL_FIND_SHOW_INDEX As Integer = 3

    ''' <summary>Raised when the main window moves, so the splash window follows it.</summary>
    Public Shared Event EventMovePosition As EventHandler

#Region "Start-up and closing"

    ''' <summary>
    ''' Library paths from the configuration. Without a library database the manager runs
    ''' standalone (exports files only).
    ''' </summary>
    Private Sub InitializeOptions()
        Envt.DataPath = CConfig.Library.DataPath
        Envt.DatabasePath = CConfig.Library.DatabasePath
        Envt.Standalone = String.IsNullOrEmpty(Envt.DatabasePath)
        If Not String.IsNullOrEmpty(Envt.DataPath) Then
            Envt.VideoFilePath = Path.Combine(Envt.DataPath, "Files")
            Envt.SubtitlePath = Path.Combine(Envt.DataPath, "Subtitles")
        End If
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try
            DetectEssentialDll()
            Check247ManagerOperatingSystemRequirements()
        Catch ex As Exception
            LogException(ex)
            MsgBox(ex.Message, MsgBoxStyle.Critical, Me.Text)
            Close()
            Return
        End Try

        TryConnect247Devices()
        Dim connected = CV247HostList.Where(Function(h) h IsNot Nothing).ToList()
        If connected.Count = 0 Then
            Close()
            Return
        End If

        For Each host In connected
            Try
                SetPathParams(host)
                host.LoadConfigFile()
                host.CVCulture = New _247Culture(host.LastConfigObj.CountryCode)
                host.CVCulture.SetCulture()
                If _culture Is Nothing Then
                    _culture = host.CVCulture
                End If
                Dim errMsg As String = String.Empty
                host.CheckSharedFoldersAccessible(errMsg)
                If Not String.IsNullOrEmpty(errMsg) Then
                    Log(errMsg)
                End If
                host.SyncCaptureXmlFilesWith247()
                GetRecordedVideoFiles(host)
                AddChannelLabels(host)
            Catch ex As Exception
                LogException(ex)
                MsgBox(String.Format("ElvaRia 24-7 Manager could not load the recordings of 24-7 device {0}.", host.HostIP) & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            End Try
        Next

        Try
            DisplayVersion()
        Catch ex As Exception
            LogException(ex)
        End Try

        globalTCQueueWatchThread = New Thread(AddressOf MonitorGlobalTCQueueForShows)
        globalTCQueueWatchThread.IsBackground = True
        globalTCQueueWatchThread.Name = "Conversion queue watch"
        globalTCQueueWatchThread.Start()

        CV247SpashForm.Instance().HideSplash()

        ' The first channel is shown at once.
        Dim firstChannel = connected.SelectMany(Function(h) h.SubChannelList).FirstOrDefault(Function(sc) sc.ChannelLabel IsNot Nothing)
        If firstChannel IsNot Nothing Then
            lblChannel_MouseClick(firstChannel.ChannelLabel, Nothing)
        End If
    End Sub

    Private Sub MainForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        isExit = True
        Try
            StopConvertGraphAndAbortTranscodeThread(True)
        Catch ex As Exception
            LogException(ex)
        End Try
        DeRegisterFootPedal()
    End Sub

    Private Sub MainForm_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ReleaseResources()
        For Each host In CV247HostList.Where(Function(h) h IsNot Nothing)
            host.Dispose()
        Next
    End Sub

    Private Sub MainForm_LocationChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.LocationChanged
        RaiseEvent EventMovePosition(Me, e)
    End Sub

    ''' <summary>Removes what earlier conversions left in the conversion folder.</summary>
    Private Sub CleanUpTemporaryFiles()
        For Each file In Directory.GetFiles(sourceVideoFilePath)
            Try
                IO.File.SetAttributes(file, FileAttributes.Normal)
                IO.File.Delete(file)
            Catch ex As Exception
                Log("Could not delete temporary file " & file & ": " & ex.Message)
            End Try
        Next
    End Sub

#End Region

#Region "Channels and the editing queue"

    ''' <summary>One label per channel of the device, in the channel list; a click shows its recordings.</summary>
    Private Sub AddChannelLabels(ByVal host As CV247Host)
        Dim top As Integer = channelLabelsPanel.Controls.Count * 46 + 4
        For Each sc In host.SubChannelList
            Dim label As New ImageLabel() With {
                .Name = sc.SubChannelName,
                .Text = sc.SubChannelName,
                .Tag = sc,
                .TextAlign = ContentAlignment.MiddleRight,
                .BackgroundImageLayout = ImageLayout.None,
                .Cursor = Cursors.Hand,
                .Location = New Point(4, top),
                .Size = New Size(channelLabelsPanel.Width - 10, 42)}
            sc.ChannelLabel = label
            sc.SetChannelLabelBackgroundImage(True)
            AddHandler label.MouseClick, AddressOf lblChannel_MouseClick
            channelLabelsPanel.Controls.Add(label)
            top += 46
        Next
    End Sub

    Private Sub lblChannel_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim label = TryCast(sender, ImageLabel)
        If label Is Nothing Then Return
        Dim sc = TryCast(label.Tag, SubChannel)
        If sc Is Nothing Then Return
        For Each other As Control In channelLabelsPanel.Controls
            other.BackColor = Color.White
        Next
        label.BackColor = Color.FromArgb(255, 228, 196)
        lastSubChannel = If(selectedSubChannel Is Nothing, Nothing, selectedSubChannel.SubChannelName)
        selectedSubChannel = sc
        ' The channel's name, live preview icon and its recorder's free disk space head the recordings, which replace any search results.
        pbLiveStream.Visible = sc.IsLiveStreamingEnabled()
        lblSelectedChannel.Text = sc.SubChannelName
        lblDiskSpace.Text = sc.GetDiskSpaceOnChannel()
        channelLabel_Resize(lblSelectedChannel, EventArgs.Empty)
        pnlSearchResults.Hide()
        pnlSearchResults.SendToBack()
        transcodeQueueForAShowTable.TableModel.Rows.Clear()
        GetRecordedVideoFiles(sc)
    End Sub

    ''' <summary>Day, date, start-stop time, the Find Show button and the recording's state icon.</summary>
    Private Sub AddRowToEditQueueTable(ByVal eqt As EQTag)
        Dim culture = If(_culture Is Nothing, Globalization.CultureInfo.CurrentCulture, _culture._247CultureInfo)
        Dim start As New DateTime(eqt.StartTimeStamp)
        Dim row As New Row()
        row.Tag = eqt
        row.Cells.Add(New Cell(start.ToString("dddd", culture)))
        row.Cells.Add(New Cell(start.ToString("d", culture)))
        Dim timeText = start.ToString("t", culture) & " - " & If(eqt.StopTimeStamp = 0, "recording", New DateTime(eqt.StopTimeStamp).ToString("t", culture))
        row.Cells.Add(New Cell(timeText))
        row.Cells.Add(New Cell("Find Show"))
        Dim statusCell As New Cell("")
        If eqt.MissingVideoFile Then
            AddIconToXPTblCell(statusCell, missingRecordedFileIcon, New CellPadding(2, 0, 0, 0))
            statusCell.ToolTipText = "The recorded file is missing."
        ElseIf eqt.IsFakeVideoFile Then
            AddIconToXPTblCell(statusCell, fakeRecordedFileIcon, New CellPadding(2, 0, 0, 0))
            statusCell.ToolTipText = "The recording holds no video."
        ElseIf eqt.IsRecordingInterrupted Then
            AddIconToXPTblCell(statusCell, interruptedReordedFileIcon, New CellPadding(2, 0, 0, 0))
            statusCell.ToolTipText = "The recording was interrupted."
        Else
            AddIconToXPTblCell(statusCell, goodRecordedFileIcon, New CellPadding(2, 0, 0, 0))
        End If
        row.Cells.Add(statusCell)
        editingQueueTable.TableModel.Rows.Add(row)
    End Sub

    Private Sub editingQueueTable_MouseClick(ByVal sender As Object, ByVal e As MouseEventArgs) Handles editingQueueTable.MouseClick
        Dim focused = editingQueueTable.FocusedCell
        Dim row = editingQueueTable.TableModel.Rows(focused.Row)
        If row Is Nothing Then Return
        Dim eqTag = CType(row.Tag, EQTag)
        RebuildTranscodeQueueForAShowTable(eqTag)
        If focused.Column = EDIT_TBL_FIND_SHOW_INDEX Then
            If IsVideoInTranscoding(eqTag) Then
                MsgBox("This recording is being converted. Please wait until the conversion has finished.", MsgBoxStyle.Information, Me.Text)
                Return
            End If
            OpenShowFinder(False, Nothing, eqTag, selectedSubChannel.SubChannelName)
        End If
    End Sub

    Private Sub edqRefreshLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles edqRefreshLabel.Click
        If selectedSubChannel Is Nothing Then Return
        selectedSubChannel.Host.SyncCaptureXmlFilesWith247ByTunerInstance(selectedSubChannel.TunerFriendlyID)
        GetRecordedVideoFiles(selectedSubChannel)
    End Sub

    Private Sub tcqRefreshLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles tcqRefreshLabel.Click
        Dim row = editingQueueTable.TableModel.Rows(editingQueueTable.FocusedCell.Row)
        If row IsNot Nothing Then
            RebuildTranscodeQueueForAShowTable(CType(row.Tag, EQTag))
        End If
    End Sub

#End Region

#Region "Shows of a recording and the conversion queue"

    ''' <summary>Cells: submit icon, title, customer, status, progress, action, and an error icon for a failed show. A removed show gets no row.</summary>
    Private Sub AddRowToTranscodeQueueForAShowTable(ByVal tag As TCQTag)
        If tag.VideoEditStatus = VideoEditingStatus.Removed Then Return
        Dim row As New Row()
        row.Tag = tag
        row.Cells.Add(New Cell(""))
        row.Cells.Add(New Cell(tag.VideoTitle))
        row.Cells.Add(New Cell(tag.Customer))
        row.Cells.Add(New Cell(GetVideoStatusStr(tag.VideoEditStatus)))
        row.Cells.Add(New Cell(If(IsCompletedStatus(tag.VideoEditStatus), 100, 0)))
        row.Cells.Add(New Cell(GetActionStr(GetActionOf(tag.VideoEditStatus))))
        If IsErrorStatus(tag.VideoEditStatus) Then
            Dim errCell As New Cell("")
            AddIconToXPTblCell(errCell, transcodeErrorIcon, New CellPadding(2, 0, 0, 0))
            errCell.ToolTipText = tag.ErrorMsg
            row.Cells.Add(errCell)
        End If
        transcodeQueueForAShowTable.TableModel.Rows.Add(row)
        ' A show still queued from an earlier run goes back into the conversion queue.
        If tag.VideoEditStatus = VideoEditingStatus.Queued Then
            SyncLock convertQueueList.SyncRoot
                If Not convertQueueList.Cast(Of Row)().Any(Function(r) CType(r.Tag, TCQTag).ID = tag.ID) Then
                    convertQueueList.Add(row)
                End If
            End SyncLock
        End If
    End Sub

    ''' <summary>The conversion queue's own row of a queued show: submit icon, title, location, status, progress, action.</summary>
    Private Sub AddRowToTranscodeQueueForShowsTable(ByVal queuedRow As Row)
        Dim tag = CType(queuedRow.Tag, TCQTag)
        Dim row As New Row()
        row.Tag = tag
        row.Cells.Add(New Cell(""))
        row.Cells.Add(New Cell(tag.VideoTitle))
        row.Cells.Add(New Cell(tag.Source & " (" & tag.EqTag.OBLETRA.HostIP & ")"))
        row.Cells.Add(New Cell(GetVideoStatusStr(tag.VideoEditStatus)))
        row.Cells.Add(New Cell(queuedRow.Cells(4).Data))
        Dim action As New Cell(GetActionStr(Actions.Cancel))
        action.Enabled = (CLng(tag.ID) <> disableActionRowID)
        row.Cells.Add(action)
        transcodeQueueForShowsTable.TableModel.Rows.Add(row)
    End Sub

    Private Function IsCompletedStatus(ByVal status As VideoEditingStatus) As Boolean
        Return status = VideoEditingStatus.Completed OrElse status = VideoEditingStatus.AudioImported _
            OrElse status = VideoEditingStatus.AudioExported OrElse status = VideoEditingStatus.RippingSubtitleCompleted
    End Function

    Private Function GetActionOf(ByVal status As VideoEditingStatus) As Actions
        If status = VideoEditingStatus.Queued OrElse IsRunningStatus(status) Then Return Actions.Cancel
        If IsCompletedStatus(status) Then Return Actions.Reimport
        Return Actions.AddToLibrary
    End Function

    ''' <summary>After a conversion ends: a converted show offers Re-Import, any other Import.</summary>
    Private Sub SetReImportStatus(ByVal tag As TCQTag, ByVal row As Row)
        If tag Is Nothing OrElse row Is Nothing OrElse row.Cells(TRANSCODE_TBL_ACTION_INDEX) Is Nothing Then Return
        row.Cells(TRANSCODE_TBL_ACTION_INDEX).Text = GetActionStr(If(IsCompletedStatus(tag.VideoEditStatus), Actions.Reimport, Actions.AddToLibrary))
        row.Cells(TRANSCODE_TBL_ACTION_INDEX).Enabled = True
        transcodeQueueForAShowTable.InvalidateRow(row)
    End Sub

    ''' <summary>Takes a queued show out of the conversion queue; it returns to Not Imported.</summary>
    Private Sub CancelQueuedVideoTranscodingForAShow(ByVal tag As TCQTag)
        RemoveRowFromTranscodeQueueForShowsList(tag.ID)
        ResetShowRows(tag, True)
    End Sub

    ''' <summary>
    ''' Cancels the show being converted: stops the conversion (unless called from the conversion
    ''' thread itself, which ends on its own) and takes it out of the queue. With resetStatus the
    ''' show returns to Not Imported; otherwise the caller sets its error status.
    ''' </summary>
    Private Sub CancelVideoTranscodingForAShow(ByVal tag As TCQTag, ByVal stopConversion As Boolean, ByVal resetStatus As Boolean)
        If stopConversion AndAlso transcodeForAShowThread IsNot Nothing AndAlso transcodeForAShowThread IsNot Thread.CurrentThread Then
            StopConvertGraphAndAbortTranscodeThread(True)
        End If
        RemoveRowFromTranscodeQueueForShowsList(tag.ID)
        If resetStatus Then
            ResetShowRows(tag, stopConversion)
        Else
            RemoveShowsTableRow(tag)
        End If
    End Sub

    Private Sub ResetShowRows(ByVal tag As TCQTag, ByVal writeStatus As Boolean)
        If writeStatus Then
            WriteTranscodeStatus(tag, VideoEditingStatus.NotImported)
        End If
        tag.VideoEditStatus = VideoEditingStatus.NotImported
        Dim row = GetRowFromTranscodeQueueForAShowTable(tag.ID)
        If row IsNot Nothing Then
            row.Cells(3).Text = GetVideoStatusStr(VideoEditingStatus.NotImported)
            row.Cells(4).Data = 0
            row.Cells(TRANSCODE_TBL_ACTION_INDEX).Text = GetActionStr(Actions.AddToLibrary)
            row.Cells(TRANSCODE_TBL_ACTION_INDEX).Enabled = True
            transcodeQueueForAShowTable.InvalidateRow(row)
        End If
        RemoveShowsTableRow(tag)
    End Sub

    Private Sub RemoveShowsTableRow(ByVal tag As TCQTag)
        Dim row = GetRowFromTranscodeQueueForShowsTable(tag.ID)
        If row IsNot Nothing Then
            transcodeQueueForShowsTable.TableModel.Rows.Remove(row)
        End If
    End Sub

    Private Sub transcodeQueueForAShowTable_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles transcodeQueueForAShowTable.MouseDown
        If e.Button <> MouseButtons.Left Then Return
        Dim focused = transcodeQueueForAShowTable.FocusedCell
        Dim row = transcodeQueueForAShowTable.TableModel.Rows(focused.Row)
        If row Is Nothing Then Return
        Dim cell = row.Cells(focused.Column)
        If cell Is Nothing OrElse Not cell.Enabled Then Return
        If focused.Column = TRANSCODE_TBL_ACTION_INDEX Then
            If cell.Text = GetActionStr(Actions.Cancel) Then
                CancelImport()
            Else
                convertDropDownMenu.Show(transcodeQueueForAShowTable, e.Location)
            End If
        ElseIf focused.Column = TRANSCODE_TBL_ERROR_INDEX Then
            Dim tag = CType(row.Tag, TCQTag)
            If Not String.IsNullOrEmpty(tag.ErrorMsg) Then
                MsgBox(tag.ErrorMsg, MsgBoxStyle.Exclamation, Me.Text)
            End If
        End If
    End Sub

    Private Sub transcodeQueueForShowsTable_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles transcodeQueueForShowsTable.MouseDown
        If e.Button <> MouseButtons.Left Then Return
        Dim focused = transcodeQueueForShowsTable.FocusedCell
        Dim row = transcodeQueueForShowsTable.TableModel.Rows(focused.Row)
        If row Is Nothing OrElse focused.Column <> TRANSCODE_TBL_ACTION_INDEX Then Return
        Dim tag = CType(row.Tag, TCQTag)
        If CLng(tag.ID) = disableActionRowID OrElse Not row.Cells(TRANSCODE_TBL_ACTION_INDEX).Enabled Then Return
        If tag.VideoEditStatus = VideoEditingStatus.Queued Then
            CancelQueuedVideoTranscodingForAShow(tag)
        Else
            CancelVideoTranscodingForAShow(tag, True, True)
        End If
    End Sub

    Private Sub EditShowToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles EditShowToolStripMenuItem.Click
        Dim row = GetTranscodeQueueForAShowTableFocusedRow()
        If row IsNot Nothing Then
            OpenShowFinder(True, CType(row.Tag, TCQTag), Nothing, Nothing)
        End If
    End Sub

    ''' <summary>Marks the show removed in the recorder's file and drops its row.</summary>
    Private Sub RemoveShowToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles RemoveShowToolStripMenuItem.Click
        Dim row = GetTranscodeQueueForAShowTableFocusedRow()
        If row Is Nothing Then Return
        Dim tag = CType(row.Tag, TCQTag)
        WriteTranscodeStatus(tag, VideoEditingStatus.Removed)
        tag.VideoEditStatus = VideoEditingStatus.Removed
        transcodeQueueForAShowTable.TableModel.Rows.Remove(row)
        RemoveRowFromTranscodeQueueForShowsList(tag.ID)
    End Sub

    Private Sub miExportWMV_Click(ByVal sender As Object, ByVal e As EventArgs) Handles miExportWMV.Click
        StartImport(TCQTransCodeMode.Default Or TCQTransCodeMode.SaveFiles)
    End Sub

    Private Sub transcodeQueueForShowsButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles transcodeQueueForShowsButton.Click
        If animatingConversionQueuePanel <> AnimatingConversionQueuePanelOpts.Stopped Then Return
        If transcodeQueueForShowsPanel.Visible Then
            animatingConversionQueuePanel = AnimatingConversionQueuePanelOpts.Closing
            ChangeButtonBackColorToOrangeLight(transcodeQueueForShowsButton)
        Else
            RebuildTranscodeQueueForShowsTable()
            transcodeQueueForShowsPanel.Left = transcodeQueueForShowsPanel.Parent.ClientSize.Width
            transcodeQueueForShowsPanel.Visible = True
            transcodeQueueForShowsPanel.BringToFront()
            animatingConversionQueuePanel = AnimatingConversionQueuePanelOpts.Opening
            ChangeButtonBackColorToOrangeDark(transcodeQueueForShowsButton)
        End If
        transcodeQueueForShowsPanelAnimationTimer.Start()
    End Sub

    ''' <summary>Slides the conversion queue panel in from the right (or out) in steps of 20 ms.</summary>
    Private Sub transcodeQueueForShowsPanelAnimationTimer_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles transcodeQueueForShowsPanelAnimationTimer.Tick
        Const OPEN_LEFT As Integer = 1
        Const STEP_SIZE As Integer = 70
        Dim closedLeft = transcodeQueueForShowsPanel.Parent.ClientSize.Width
        If animatingConversionQueuePanel = AnimatingConversionQueuePanelOpts.Opening Then
            transcodeQueueForShowsPanel.Left = Math.Max(OPEN_LEFT, transcodeQueueForShowsPanel.Left - STEP_SIZE)
            If transcodeQueueForShowsPanel.Left > OPEN_LEFT Then Return
        ElseIf animatingConversionQueuePanel = AnimatingConversionQueuePanelOpts.Closing Then
            transcodeQueueForShowsPanel.Left = Math.Min(closedLeft, transcodeQueueForShowsPanel.Left + STEP_SIZE)
            If transcodeQueueForShowsPanel.Left < closedLeft Then Return
            transcodeQueueForShowsPanel.Visible = False
            transcodeQueueForShowsPanel.Left = OPEN_LEFT
        End If
        transcodeQueueForShowsPanelAnimationTimer.Stop()
        animatingConversionQueuePanel = AnimatingConversionQueuePanelOpts.Stopped
    End Sub

#End Region

#Region "Saving an edit of the Show Finder"

    ''' <summary>
    ''' Saves the show cut in the Show Finder as an Edit of its recording in the tuner's capture
    ''' file: a new show gets the next local ID, an edited one keeps its own. The file's shows are
    ''' then listed again. False (and a message) when the edit can't be saved.
    ''' </summary>
    Friend Function CopySplicePoints(ByVal sf As ShowFinder, ByVal splicePoints As List(Of Long), ByVal desiredChapters As List(Of Boolean),
                                     ByVal title As String, ByVal productionYear As String, ByVal rating As String,
                                     ByVal description As String, ByVal source As String, ByVal showID As Long, ByVal customerName As String,
                                     ByVal chapters As String(), ByVal renamedChapters As Boolean(), ByVal virtualChapters As String()) As Boolean
        If String.IsNullOrEmpty(title) Then
            MsgBox("Please enter the title of the show.", MsgBoxStyle.Exclamation, Me.Text)
            Return False
        End If
        If Not desiredChapters.Any(Function(d) d) Then
            MsgBox("Please select at least one chapter of the show.", MsgBoxStyle.Exclamation, Me.Text)
            Return False
        End If

        Dim eqTag As EQTag = sf.RecordingTag
        Dim lock As Mutex = eqTag.OBLETRA.LocalCaptureFileMutexList(eqTag.TunerFriendlyID - 1)
        Dim lockTaken As Boolean = False
        Try
            lockTaken = lock.WaitOne(Constants.WAIT_FOR_LOCAL_CAPTURE_XML_TIME_OUT, False)
        Catch ex As AbandonedMutexException
            lockTaken = True
            LogException(ex)
        Catch ex As Exception
            LogException(ex)
        End Try
        Try
            If Not lockTaken Then
                Throw New ApplicationException("Could not obtain the capture file lock for tuner " & eqTag.TunerFriendlyID)
            End If
            Dim fileName = eqTag.OBLETRA.GetLocal247CaptureXmlFileName(eqTag.TunerFriendlyID)
            Dim xmlDoc As New XmlDocument()
            xmlDoc.Load(fileName)
            Dim program = CType(xmlDoc.DocumentElement.SelectSingleNode(String.Format("*[@FileName={0}]", XPathLiteral(Path.GetFileName(eqTag.FileName)))), XmlElement)
            If program Is Nothing Then
                MsgBox("ElvaRia 24-7 Manager could not find the recording in " & fileName & ".", MsgBoxStyle.Exclamation, Me.Text)
                Return False
            End If

            Dim edit As XmlElement = Nothing
            If showID <> 0 Then
                edit = CType(program.SelectSingleNode(String.Format("Edit[@ID='{0}']", showID)), XmlElement)
            Else
                GenerateNextLocalShowID()
                showID = largestLocalShowID
            End If
            If edit Is Nothing Then
                edit = xmlDoc.CreateElement("Edit")
                program.AppendChild(edit)
            Else
                edit.RemoveAll()
            End If
            ' The reader takes the attributes by position: ID, Title, start and stop ticks.
            edit.SetAttribute("ID", showID.ToString())
            edit.SetAttribute("Title", title)
            edit.SetAttribute("StartTimeStamp", eqTag.StartTimeStamp.ToString())
            edit.SetAttribute("StopTimeStamp", eqTag.StopTimeStamp.ToString())
            AppendText(xmlDoc, edit, "SplitPoints", String.Join("-", splicePoints))
            AppendText(xmlDoc, edit, "DesiredChapters", String.Join("-", desiredChapters))
            AppendText(xmlDoc, edit, "ProductYear", productionYear)
            AppendText(xmlDoc, edit, "Rating", rating)
            AppendText(xmlDoc, edit, "Description", description)
            AppendText(xmlDoc, edit, "Source", source)
            AppendText(xmlDoc, edit, "CustomerName", customerName)
            AppendText(xmlDoc, edit, "EditStatus", CInt(VideoEditingStatus.NotImported).ToString())
            AppendText(xmlDoc, edit, "Error", "")
            AppendText(xmlDoc, edit, "ShowSubmitIcon", "0")
            AddChaptersXmlElement(xmlDoc, edit, ConvertChapter.ConvertChaptersToString(chapters))
            Dim chapterNodes = edit.SelectNodes("chapters/chapter")
            For i As Integer = 0 To chapterNodes.Count - 1
                CType(chapterNodes(i), XmlElement).SetAttribute("customNamed", (renamedChapters IsNot Nothing AndAlso i < renamedChapters.Length AndAlso renamedChapters(i)).ToString())
                CType(chapterNodes(i), XmlElement).SetAttribute("virtualChapter", If(virtualChapters IsNot Nothing AndAlso i < virtualChapters.Length, virtualChapters(i), ""))
            Next
            xmlDoc.Save(fileName)
        Catch ex As Exception
            LogException(ex)
            MsgBox("ElvaRia 24-7 Manager could not save the show." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, Me.Text)
            Return False
        Finally
            If lockTaken Then
                lock.ReleaseMutex()
            End If
        End Try

        RebuildTranscodeQueueForAShowTable(eqTag)
        Return True
    End Function

    Private Shared Sub AppendText(ByVal doc As XmlDocument, ByVal parent As XmlElement, ByVal name As String, ByVal value As String)
        parent.AppendChild(doc.CreateElement(name)).InnerText = If(value, "")
    End Sub

#End Region

#Region "Live preview and settings"

    Private Sub pbLiveStream_Click(ByVal sender As Object, ByVal e As EventArgs) Handles pbLiveStream.Click
        If selectedSubChannel Is Nothing OrElse isLivePreviewOpened Then Return
        If IsTooManyShowFindersOpened() Then
            MsgBox(String.Format("Maximum number of Show Finders that the {0} can open is {1}. Please close one Live Preview or Show Finder and try again.", "ElvaRia 24-7 Manager", GetNumberOfShowFindersOpened.ToString), MsgBoxStyle.Information, Text)
            Return
        End If
        Dim host = selectedSubChannel.Host
        Dim player As New SmoothStreamingPlayer(selectedSubChannel.TunerFriendlyID, host.UNCIP4, host.HostIP, selectedSubChannel.CVLiveStreamingMode, selectedSubChannel.CVLiveStreamingQuality)
        player.SubChannelName = selectedSubChannel.SubChannelName
        player.LogWriter = host.LogWriter
        AddHandler player.SSPlayerClosed, AddressOf OnSSPlayerClosed
        isLivePreviewOpened = True
        player.Show(Me)
    End Sub

    ''' <summary>
    ''' After the live preview closes: where the viewer set an anchor, the Show Finder opens on the
    ''' channel's recording in progress.
    ''' </summary>
    Private Sub OpenShowFinderAfterClosingSSPlayer(ByVal sender As Object)
        isLivePreviewOpened = False
        Dim player = TryCast(sender, SmoothStreamingPlayer)
        If player Is Nothing OrElse player.IsFatalErrorOrAborted OrElse player.AnchorPoint = 0 Then Return
        Dim sc = CV247HostList.Where(Function(h) h IsNot Nothing AndAlso h.HostIP = player.CV247IPHost) _
            .SelectMany(Function(h) h.SubChannelList).FirstOrDefault(Function(s) s.TunerFriendlyID = player.TunerFriendlyID)
        If sc Is Nothing OrElse sc.CapturedShowList Is Nothing Then Return
        Dim recording = sc.CapturedShowList.LastOrDefault(Function(t) t IsNot Nothing AndAlso t.StopTimeStamp = 0)
        If recording Is Nothing Then Return
        Invoke(Sub() OpenShowFinder(False, Nothing, recording, sc.SubChannelName))
    End Sub

    Private Sub picBoxFootPedalSettings_Click(ByVal sender As Object, ByVal e As EventArgs) Handles picBoxFootPedalSettings.Click
        Using settings As New FootpedalSettings()
            settings.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>The MP4 export profile and MP3 bitrate the conversions use (registry).</summary>
    Private Sub videoSettingsButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles videoSettingsButton.Click
        Using dialog As New Form() With {.Text = "Video Settings", .FormBorderStyle = FormBorderStyle.FixedDialog, .StartPosition = FormStartPosition.CenterParent,
                                         .MinimizeBox = False, .MaximizeBox = False, .ClientSize = New Size(300, 120)}
            Dim profile As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(110, 12), .Width = 175}
            profile.Items.AddRange({MP4Profiles.CVLow_240p_BL, MP4Profiles.CVHigh_720p_MP}.Cast(Of Object).ToArray())
            profile.SelectedItem = RegistryEditor.Instance().ReadMP4ProfileExport()
            Dim bitrate As New ComboBox() With {.DropDownStyle = ComboBoxStyle.DropDownList, .Location = New Point(110, 44), .Width = 175}
            bitrate.Items.AddRange({AudioBitrates._32kbps, AudioBitrates._128kbps}.Cast(Of Object).ToArray())
            bitrate.SelectedItem = RegistryEditor.Instance().ReadAudioOutputBitrate()
            Dim ok As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(210, 82)}
            dialog.Controls.AddRange({New Label() With {.Text = "MP4 profile:", .Location = New Point(10, 15), .AutoSize = True}, profile,
                                      New Label() With {.Text = "MP3 bitrate:", .Location = New Point(10, 47), .AutoSize = True}, bitrate, ok})
            dialog.AcceptButton = ok
            If dialog.ShowDialog(Me) = DialogResult.OK Then
                If profile.SelectedItem IsNot Nothing Then RegistryEditor.Instance().WriteMP4ProfileExport(CType(profile.SelectedItem, MP4Profiles))
                If bitrate.SelectedItem IsNot Nothing Then RegistryEditor.Instance().WriteMP3OutputBitrate(CType(bitrate.SelectedItem, AudioBitrates))
            End If
        End Using
    End Sub

#End Region

End Class
