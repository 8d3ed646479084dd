' Handles this form's capture-device tabs, settings menus, tooltips, channel-scan requests and
' Step 2 list, and builds auto-chapter queue files. Clicking an inactive device picture box first
' resets the icons of the enabled devices, then shows only the record control whose
' TunerFriendlyID matches. The device and recording-folder settings first check AreTunersBusy.
' When the user confirms a change, this form is closed and disposed and the recorder is reopened
' through base.OpenDVRDelegate. In the Step 2 list, Ctrl plus a digit passes each selected
' TunerScheduleItem to autoChapterEdit, which reads the video duration, cuts it into fixed-length
' chapters, writes a uniquely named .add file to the capture folder, and then the list is
' repopulated.
#Region "Imports"

Imports System.Threading
Imports DigitalVideoRecorder.BitmapButton
Imports CalbeVex
Imports System.IO
Imports DigitalVideoRecorder.FileDeletion
Imports OBLETRA
Imports System.ServiceProcess
Imports CaptureAndConvert

#End Region

Partial Public Class CDVRMultipleCaptureDevices
    Inherits System.Windows.Forms.Form

#Region "Events"

#End Region

#Region "Controls"
    'active device image boxes

    'inactive device image boxes

#End Region

#Region "Private Types"

#End Region

#Region "Overidden Functions"
    ''' <summary>
    ''' Splits one recording into chapters of chapterDurationMinutes each and saves the split as an
    ''' XmlDVROptimise queue item. Failures are logged and never thrown, so callers can run it once
    ''' per selected item.
    ''' </summary>
    Private Sub autoChapterEdit(ByVal item As TunerScheduleItem, ByVal chapterDurationMinutes As Integer)


        Dim chapterDurationSeconds As Integer = 60 * chapterDurationMinutes

        Dim duration As Double = 0

        Dim videoPath As String = String.Empty

        Try

            ' External items already carry a full path in OutputFile. Recorded items live in the
            ' tuner's capture directory with a "DVR_" prefix added to the file name.
            videoPath = If(item.m_tuner.IsExternalItem, item.m_tuner.OutputFile, System.IO.Path.Combine(Utilities.DirectShowUtils.Instance.GetTunerCaptureDiretory(item.tunerFriendlyID).FullName, "DVR_" & item.m_tuner.OutputFile))

            Utilities.Logger.AddLogFile(_logWriter)

            ' A temporary edit player is opened on an off-screen panel only to read Duration. If
            ' anything here fails, duration stays 0 and the loop below still produces two
            ' boundaries, both 0.
            Dim tempEditPlayer As New VelreZa.CVEditPlayer(videoPath, False, ApplicationSource.DVR)
            Dim tempPanel As New Panel

            Try
                tempEditPlayer.Owner = tempPanel.Handle.ToInt32
                tempPanel.Size = New Size(424, 296)
                tempEditPlayer.Open(videoPath)

                tempEditPlayer.Play()

                duration = tempEditPlayer.Duration
            Finally
                tempEditPlayer.Dispose()
                tempEditPlayer = Nothing
                tempPanel.Dispose()
            End Try
        Catch ex As Exception
            LogException(ex)
        End Try

        ' seek_dur counts in seconds. Each boundary is stored after multiplying by
        ' CaptureAndConvert.Constants.ONE_HUNDRED_NANO_SECONDS. The list always starts at 0 and
        ' always ends with the full duration.
        Dim seek_dur As Double = 0

        Dim chapterList As ArrayList = New ArrayList

        chapterList.Add(0)

        While 1 = 1

            seek_dur = seek_dur + chapterDurationSeconds

            ' Example: duration 720 s with 5-minute chapters gives boundaries 0, 300, 600 and then
            ' 720, because 900 >= 720 clamps the last boundary to the duration and ends the loop.
            If seek_dur >= duration Then

                Dim temp As Long = duration * CaptureAndConvert.Constants.ONE_HUNDRED_NANO_SECONDS

                chapterList.Add(temp)

                Exit While

            Else

                Dim temp As Long = seek_dur * CaptureAndConvert.Constants.ONE_HUNDRED_NANO_SECONDS

                chapterList.Add(temp)

            End If

        End While


        Dim strSplitPoint_IsReferenceTime As String = ""
        Dim strSplitPoint_IsReferenceTime2 As String = ""
        Dim strSplitPoint_IsNotRefereceTime As String = ""

        Try

            ' With N boundaries this builds "1|2|...|N", the boundary values joined by "|", and N
            ' copies of "1|".
            For i As Integer = 0 To chapterList.Count - 1

                strSplitPoint_IsReferenceTime = strSplitPoint_IsReferenceTime & (i + 1).ToString & "|"
                strSplitPoint_IsReferenceTime2 = strSplitPoint_IsReferenceTime2 & chapterList(i).ToString & "|"
                strSplitPoint_IsNotRefereceTime = strSplitPoint_IsNotRefereceTime & "1|"

            Next

            strSplitPoint_IsReferenceTime = strSplitPoint_IsReferenceTime.Remove(strSplitPoint_IsReferenceTime.Length - 1, 1)
            strSplitPoint_IsReferenceTime2 = strSplitPoint_IsReferenceTime2.Remove(strSplitPoint_IsReferenceTime2.Length - 1, 1)
            ' Cutting three characters removes the trailing "|" and one whole "1|" entry, so
            ' RequiredChapters holds N-1 ones, one per chapter. For the four boundaries above this
            ' gives "1|1|1".
            strSplitPoint_IsNotRefereceTime = strSplitPoint_IsNotRefereceTime.Remove(strSplitPoint_IsNotRefereceTime.Length - 3, 3)


            'Chapter names:


            Dim chapterNames As String = String.Empty

            ' chapterCount is the last index rather than a count. With "1|1|1" it is 2, so the
            ' loop writes "Chapter 1|Chapter 2|Chapter 3", with "|" only between names.
            Dim chapterCount As Integer = strSplitPoint_IsNotRefereceTime.Split("|"c).Count - 1

            For i As Integer = 0 To chapterCount

                chapterNames += "Chapter " & (i + 1).ToString

                If i < strSplitPoint_IsNotRefereceTime.Split("|"c).Count - 1 Then

                    chapterNames += "|"

                End If
            Next

            'Update queue and add...


            Dim extension As String = ".add"
            ' SimpleIntComparer orders the numbered copies below. The highest number is expected
            ' to sort last.
            Dim cComparer As New SimpleIntComparer

            Dim title As String = Path.GetFileNameWithoutExtension(videoPath)

            Dim capDir As String = GetDVRCaptureFolder()

            ' Picks a queue file name that does not yet exist. If "title.add" is taken, the next
            ' free "title(n).add" is used. Example: with title(1).add and title(2).add present,
            ' this yields title(3).add.
            If File.Exists(System.IO.Path.Combine(capDir, title & extension)) = False Then

                title = System.IO.Path.Combine(capDir, title & extension)

            Else

                'Check for multiple file formats

                Dim files As String() = Directory.GetFiles(capDir, title & "(*" & extension)
                ' Only numbered copies count: "title(Part 2).add" belongs to another recording.
                files = Array.FindAll(files, Function(f) Integer.TryParse(System.IO.Path.GetFileNameWithoutExtension(f).Substring(title.Length + 1).TrimEnd(")"c), Nothing))

                ' Only the plain "title.add" exists, so numbering starts at 1.
                If files.Length = 0 Then

                    'Set the default first format

                    title = System.IO.Path.Combine(capDir, title & "(" & 1.ToString & ")" & extension)

                Else

                    'multiple files found, sort them out

                    Array.Sort(files, cComparer)

                    'now find the latest added file by searching off the last file in the sorted list

                    Dim latestFilePath As String = files(files.Length - 1)
                    Dim startBracket As Integer = latestFilePath.LastIndexOf("(")
                    Dim endBracket As Integer = latestFilePath.LastIndexOf(")")
                    ' Reads the number between the last "(" and the last ")" of the full path.
                    latestFilePath = latestFilePath.Substring(startBracket + 1, endBracket - startBracket - 1)

                    'now create the new filepath...

                    title = System.IO.Path.Combine(capDir, title & "(" & (Convert.ToInt32(latestFilePath) + 1).ToString & ")" & extension)

                End If

            End If

            ' The name without extension becomes the queue item ID. The same name is used for the
            ' .add file written below.
            title = System.IO.Path.GetFileNameWithoutExtension(title)

            Dim fileInfo As New System.IO.FileInfo(videoPath)
            Dim xmlQueueItem As New XmlDVROptimise
            ' Filename is the full path for external items and only the file name for recorded
            ' ones. SourceType "1" or "0" records which of the two it is.
            xmlQueueItem.QueueItem = New XmlDVROptimise.QItem() With {.ID = title, .Filename = CStr(IIf(item.m_tuner.IsExternalItem, videoPath, fileInfo.Name)), .Title = fileInfo.Name, .SplitPoints = strSplitPoint_IsReferenceTime, .SplitRefTimePoints = strSplitPoint_IsReferenceTime2, .RequiredChapters = strSplitPoint_IsNotRefereceTime, .SourceType = CStr(IIf(item.m_tuner.IsExternalItem, "1", "0")), .ChapterNames = chapterNames}
            CalbeVex.Instance.WriteXmlDVROptimise(New System.IO.FileInfo(System.IO.Path.Combine(GetDVRCaptureFolder(), title & ".add")), xmlQueueItem)

        Catch ex As Exception
            LogException(ex)
        End Try

        ' Runs after the temporary player has been disposed, once per processed item.
        GC.Collect()

    End Sub

    ''' <summary>
    ''' Shows the stored conversion message in an error dialog. Clicks do nothing while
    ''' convertMessage is empty.
    ''' </summary>
    Private Sub optimisationStatusLabel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles optimisationStatusLabel.Click
        If convertMessage <> "" Then
            Dim msg As New ElvaRia.ErrorDialogs.ErrorDialogForm(ElvaRia.ErrorDialogs.ErrorConfigs.DVRPublisherTranscodingErrorConfig.Code, ElvaRia.ErrorDialogs.ErrorConfigs.DVRPublisherTranscodingErrorConfig.Title, convertMessage, Nothing, ElvaRia.ErrorDialogs.ErrorConfigs.DVRPublisherTranscodingErrorConfig.KnowledgeBaseURL, "ElvaRia Digital Video Recorder")
            msg.ShowDialog()
        End If
    End Sub

#End Region

#Region "Device tabs handlers"

    ''' <summary>
    ''' Resets the tab icon of every enabled device (pairs whose Value is True) to its inactive
    ''' image. DoEvents lets the icons repaint before the caller activates one device.
    ''' </summary>
    Private Sub inactivecapturedevicetabs()
        If Not IsNothing(allDevices) Then
            For Each item As KeyValuePair(Of XmlDVRTunerAction, Boolean) In allDevices.FindAll(Function(device) device.Value)
                Me.EnableInActiveTunerIcon(item.Key.TunerFriendlyID)
            Next
        End If
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' Each inactive tab handler resets all icons first and only then activates its own device
    ''' number. Reversing the order would leave the chosen tab inactive.
    ''' </summary>
    Private Sub device1InActivePictureBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles device1InActivePictureBox.Click
        inactivecapturedevicetabs()
        Me.ActiveDeviceControl(1)
    End Sub
    Private Sub device2InActivePictureBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles device2InActivePictureBox.Click
        inactivecapturedevicetabs()
        Me.ActiveDeviceControl(2)
    End Sub
    Private Sub device3InActivePictureBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles device3InActivePictureBox.Click
        inactivecapturedevicetabs()
        Me.ActiveDeviceControl(3)
    End Sub
    Private Sub device4InActivePictureBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles device4InActivePictureBox.Click
        inactivecapturedevicetabs()
        Me.ActiveDeviceControl(4)
    End Sub
    Private Sub device5InActivePictureBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles device5InActivePictureBox.Click
        inactivecapturedevicetabs()
        Me.ActiveDeviceControl(5)
    End Sub
    Private Sub device6InActivePictureBox_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles device6InActivePictureBox.Click
        inactivecapturedevicetabs()
        Me.ActiveDeviceControl(6)
    End Sub

    'override active control...
    Private Overloads Sub ActiveDeviceControl(ByVal tunerFriendlyID As Byte)
        ' Shows only the record control whose TunerFriendlyID equals the argument and hides all
        ' others. If no control matches, all controls end up hidden, yet the icon is still marked
        ' active.
        Dim control As CDVRRecordControl

        For Each control In deviceControls
            control.Visible = control.TunerFriendlyID = tunerFriendlyID
        Next
        Call Me.EnableActiveTunerIcon(tunerFriendlyID)
    End Sub

#End Region

#Region "Video Settings Contextmenu"
    ''' <summary>
    ''' Opens the video settings menu just below the link label, offset by (1, 20) from the label's
    ''' top-left corner.
    ''' </summary>
    Private Sub VideoSettingsLinkLabel_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles VideoSettingsLinkLabel.LinkClicked
        If IsNothing(VideoSettingsContextMenu) = False Then
            VideoSettingsContextMenu.Show(VideoSettingsLinkLabel, New System.Drawing.Point(1, 20))
        End If
    End Sub
    ''' <summary>
    ''' Refuses to open device settings while tuners are busy and lists the blocking tasks that
    ''' AreTunersBusy returns in errorString.
    ''' </summary>
    Private Sub ShowDevicesSettings(ByVal sender As Object, ByVal e As EventArgs)
        Dim errorString As String = Nothing
        If Me.AreTunersBusy(True, errorString) = True Then
            Call MsgBox("The ElvaRia Digital Video Recorder has detected that tuners are busy. Please complete following tasks before continuing to make changes in Tuner Settings:" & vbNewLine & vbNewLine & errorString.TrimEnd, MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
            Exit Sub
        End If

        ' The settings form receives only the tuner actions, not their enabled flags.
        Dim newDevices As New List(Of XmlDVRTunerAction)

        For Each dev As KeyValuePair(Of XmlDVRTunerAction, Boolean) In Me.allDevices
            newDevices.Add(dev.Key)
        Next

        Dim Settings As New DevicesSettingsForm(newDevices)

        If Settings.ShowDialog() = Windows.Forms.DialogResult.OK Then
            ' Snapshot taken before GetEnabledDevices rewrites allDevices, so old and new
            ' pairs can be compared.
            Dim previousDevices As New List(Of KeyValuePair(Of XmlDVRTunerAction, Boolean))(Me.allDevices.ToList())

            'copy over to devices
            Me.GetEnabledDevices(Me.allDevices)

            For Each dev As KeyValuePair(Of XmlDVRTunerAction, Boolean) In Me.allDevices
                ' Logs each refreshed pair's position in the snapshot. A value of -1 means the
                ' pair did not exist before the refresh.
                Me.Log(previousDevices.IndexOf(dev).ToString)
            Next

            Dim unchangedDevicesIndexes As New List(Of Integer)

            ' Collects the TunerFriendlyID of every device that is enabled after the refresh.
            ' Previewing is stopped on the matching controls before the form is torn down.
            For Each dev As KeyValuePair(Of XmlDVRTunerAction, Boolean) In Me.allDevices.FindAll(Function(device) device.Value = True)
                unchangedDevicesIndexes.Add(dev.Key.TunerFriendlyID)
            Next

            For Each dev As CDVRRecordControl In Me.deviceControls
                If unchangedDevicesIndexes.Contains(dev.TunerFriendlyID) Then
                    dev.StopTunerPreviewing()
                End If
            Next

            Settings.Close()
            Settings.Dispose()

            ' After the previews stop, this form is closed and disposed and the recorder is
            ' reopened, so it rebuilds with the new device set.
            Me.Close()
            Me.Dispose()

            base.OpenDVRDelegate()
        Else
            Settings.Dispose()
        End If
    End Sub
#End Region

#Region "Settings buttons"

    ''' <summary>
    ''' Changing the recording folder requires idle tuners and a stopped recording service. Each
    ''' unmet condition appends a " - " task line to errorString for the warning shown at the end.
    ''' </summary>
    Private Sub showRecordingFolderSettings(ByVal sender As Object, ByVal e As EventArgs)
        Dim canProceed As Boolean = True

        Dim errorString As String = ""

        Dim isDVREncoding As Boolean = Me.AreTunersBusy(True, errorString)

        'Check if the service is running, if yes, shutdown
        If isDVREncoding = False Then
            ' The service check runs only when no tuner is busy. Otherwise isDVREncoding alone
            ' blocks the change.
            Dim scController As CDVRServiceController = Nothing
            Try
                scController = New CDVRServiceController("")

                For Each crc As CDVRRecordControl In deviceControls
                    ' Every record control is subscribed to the controller's service-stop event
                    ' for the duration of the stop attempt.
                    AddHandler scController.EventDVRServiceStop, AddressOf crc.OnEventDVRServiceStop
                Next

                If scController.CheckAndStopDVRRecordingService = False Then
                    canProceed = False
                    errorString = String.Concat(errorString, String.Format(" - Stop the {0}.", "ElvaRia DVR Recording Service"), ControlChars.NewLine, ControlChars.NewLine)
                End If
                scController.CloseLoadScreen()
            Catch ex As Exception
                LogException(ex)
                ' Any exception while stopping the service counts as a failed stop. The load
                ' screen is still closed, and a failure there is only logged.
                canProceed = False
                errorString = String.Concat(errorString, String.Format(" - Stop the {0}.", "ElvaRia DVR Recording Service"), ControlChars.NewLine, ControlChars.NewLine)
                Try
                    If Not IsNothing(scController) Then scController.CloseLoadScreen()
                Catch closeEx As Exception
                    LogException(closeEx)
                End Try
            Finally
                ' The handlers are always detached in Finally, so the controller keeps no
                ' references to the record controls after this method ends.
                If Not IsNothing(scController) Then
                    For Each crc As CDVRRecordControl In deviceControls
                        RemoveHandler scController.EventDVRServiceStop, AddressOf crc.OnEventDVRServiceStop
                    Next
                End If

            End Try
        End If

        ' Both conditions must hold. A busy tuner or a service that could not be stopped both lead
        ' to the warning branch.
        If (canProceed And isDVREncoding = False) Then
            Dim workDir2 As New CDVRWorkingDirectoryForm
            Dim myDialogResult As DialogResult = workDir2.ShowDialog
            If myDialogResult = Windows.Forms.DialogResult.OK Then
                MsgBox("The ElvaRia Digital Video Recorder will now restart.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
                workDir2.Close()
                workDir2.Dispose()
                ' The order matters: close this form, remove its log file, dispose it, and only
                ' then reopen the recorder with the new folder.
                Me.Close()
                RemoveLogFile()
                Me.Dispose()
                base.OpenDVRDelegate()
            Else
                workDir2.Dispose()
            End If
        Else
            Call MsgBox("The ElvaRia Digital Video Recorder has detected that tuners are busy. Please complete following tasks before continuing to change recording folder of the ElvaRia Digital Video Recorder:" & ControlChars.NewLine & ControlChars.NewLine & errorString.TrimEnd, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Digital Video Recorder")
        End If
    End Sub

    'device 1
    Private Sub device1InActivePictureBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles device1InActivePictureBox.MouseEnter
        ' Shows a hand cursor while the pointer is over an inactive tab, to signal that it can be
        ' clicked. The matching MouseLeave handler restores the default cursor.
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub device1InActivePictureBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles device1InActivePictureBox.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    'device 2
    Private Sub device2InActivePictureBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles device2InActivePictureBox.MouseEnter
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub device2InActivePictureBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles device2InActivePictureBox.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    'device 3
    Private Sub device3InActivePictureBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles device3InActivePictureBox.MouseEnter
        Me.Cursor = Cursors.Hand

    End Sub

    Private Sub device3InActivePictureBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles device3InActivePictureBox.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    'device 4
    Private Sub device4InActivePictureBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles device4InActivePictureBox.MouseEnter
        Me.Cursor = Cursors.Hand

    End Sub

    Private Sub device4InActivePictureBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles device4InActivePictureBox.MouseLeave
        Me.Cursor = Cursors.Default

    End Sub

    'device 5
    Private Sub device5InActivePictureBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles device5InActivePictureBox.MouseEnter
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub device5InActivePictureBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles device5InActivePictureBox.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

    'device 6
    Private Sub device6InActivePictureBox_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles device6InActivePictureBox.MouseEnter
        Me.Cursor = Cursors.Hand
    End Sub

    Private Sub device6InActivePictureBox_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles device6InActivePictureBox.MouseLeave
        Me.Cursor = Cursors.Default
    End Sub

#End Region

#Region "Other handlers"

    ''' <summary>
    ''' Alt+D toggles useDirectShowEditor and reports in a message box which editor mode is now
    ''' active.
    ''' </summary>
    Private Sub CDVRMultipleCaptureDevices_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.Alt = True And e.KeyCode = Keys.D Then
            If Me.useDirectShowEditor = False Then
                Me.useDirectShowEditor = True

                MsgBox("ElvaRia Video Editor 1.5 Mode Enabled", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, Text)
            Else
                Me.useDirectShowEditor = False

                MsgBox("ElvaRia Video Editor 1.4 Mode Enabled", MsgBoxStyle.Information + MsgBoxStyle.OkOnly, Text)
            End If
        End If
    End Sub
#End Region
#Region "Tooltip Handling"

    ''' <summary>
    ''' When the form moves, only the preview of the control at currentTabpageIndex is repainted.
    ''' Nothing happens while deviceControls is empty or missing.
    ''' </summary>
    Private Sub CDVRMultipleCaptureDevices_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        If Not Me.deviceControls Is Nothing Then
            If Me.deviceControls.Count = 0 Then Exit Sub
            Me.deviceControls(Me.currentTabpageIndex).RepaintPreviewWindow()
        End If
    End Sub
    ''' <summary>
    ''' captureDeviceInstance is 1-based (1 to 6) and maps to tooltips index 0 to 5. A ToolTip is
    ''' created on first use and cleared on later calls. The same text is then bound to both the
    ''' active and the inactive picture box of that device.
    ''' </summary>
    Private Sub UpdateTooltipContent(ByVal captureDeviceInstance As Integer, ByVal content As String)
        Try

            Dim index As Integer = captureDeviceInstance - 1

            If Me.tooltips(index) Is Nothing Then
                Me.tooltips(index) = New ToolTip
            Else
                Me.tooltips(index).RemoveAll()
            End If

            Select Case captureDeviceInstance
                Case 1
                    Me.tooltips(index).SetToolTip(Me.device1ActivePictureBox, content)
                    Me.tooltips(index).SetToolTip(Me.device1InActivePictureBox, content)
                    Me.tooltips(index).InitialDelay = 100
                Case 2
                    Me.tooltips(index).SetToolTip(Me.device2ActivePictureBox, content)
                    Me.tooltips(index).SetToolTip(Me.device2InActivePictureBox, content)
                    Me.tooltips(index).InitialDelay = 100
                Case 3
                    Me.tooltips(index).SetToolTip(Me.device3ActivePictureBox, content)
                    Me.tooltips(index).SetToolTip(Me.device3InActivePictureBox, content)
                    Me.tooltips(index).InitialDelay = 100
                Case 4
                    Me.tooltips(index).SetToolTip(Me.device4ActivePictureBox, content)
                    Me.tooltips(index).SetToolTip(Me.device4InActivePictureBox, content)
                    Me.tooltips(index).InitialDelay = 100
                Case 5
                    Me.tooltips(index).SetToolTip(Me.device5ActivePictureBox, content)
                    Me.tooltips(index).SetToolTip(Me.device5InActivePictureBox, content)
                    Me.tooltips(index).InitialDelay = 100
                Case 6
                    Me.tooltips(index).SetToolTip(Me.device6ActivePictureBox, content)
                    Me.tooltips(index).SetToolTip(Me.device6InActivePictureBox, content)
                    Me.tooltips(index).InitialDelay = 100
                ' Numbers outside 1 to 6 set no text. An index outside the tooltips array throws
                ' inside the Try and is silently ignored.
                Case Else
            End Select
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "Channel scan handler"

    ''' <summary>
    ''' Scan requests raised by this form itself are ignored. A request from a record control is
    ''' allowed only when every control's ContinueToScanChannel succeeds.
    ''' </summary>
    Private Sub OnEventDVBTChannelScanRequest(ByVal sender As Object, ByVal e As EventArgs)
        If sender IsNot Me Then
            'if the sender is not  Me, send this event to the current 
            'control and let it read the channel file...
            Dim requestedControl As CDVRRecordControl = CType(sender, CDVRRecordControl)

            Dim cdvrError As String = String.Empty

            ' Every control is checked, not just the requester, so the message lists all the
            ' blocking tasks at once.
            For Each dvr As CDVRRecordControl In deviceControls
                Dim temp As String = String.Empty
                If Not dvr.ContinueToScanChannel(temp) Then
                    cdvrError += temp
                End If
            Next

            If Not cdvrError.Equals(String.Empty) Then
                MsgBox(String.Format("The ElvaRia Digital Video Recorder has detected that tuners are busy. Please complete following tasks before continuing to scan {0} channels.", "Freeview (DVBT)") & ControlChars.NewLine & ControlChars.NewLine & cdvrError, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Digital Video Recorder")
            Else
                'inform other controls to save channel file
                RaiseEvent DVBTChannelScanInit(Me, EventArgs.Empty)
            End If
        End If
    End Sub

#End Region

#Region "Step 2 Listview handlers"

    ''' <summary>
    ''' When the list loses focus, the first selected item gets the highlight colours and is stored
    ''' in lastClickedStep2LVI, so the selection stays visible. UnHighlightStep2LVI on the next
    ''' click undoes this.
    ''' </summary>
    Private Sub step2ListView_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles step2ListView.LostFocus

        Try

            If Me.step2ListView.SelectedItems.Count < 1 Then Exit Sub

            Me.lastClickedStep2LVI = CType(sender, ListView).SelectedItems(0)
            Me.lastClickedStep2LVI.BackColor = CalbeVex.Instance.GetDVRBackColorListViewHighlight
            Me.lastClickedStep2LVI.ForeColor = System.Drawing.SystemColors.Window
            Me.step2ListView.Invalidate(Me.lastClickedStep2LVI.Bounds)
            Me.lastClickedStep2LVI.EnsureVisible()
        Catch ex As Exception
            Log("Encountered an exception in step2ListView_LostFocus" & vbNewLine & ex.ToString)
        End Try


    End Sub

#Region "Drag/Drop Handler"
    Private Sub step2ListView_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles step2ListView.Click
        Try
            UnHighlightStep2LVI()
        Catch ex As Exception
            LogException(ex)
        End Try

    End Sub
    ''' <summary>
    ''' Opens the editor for the first selected item and shows a wait cursor while
    ''' beginEditItemProcess runs.
    ''' </summary>
    Private Sub step2ListView_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles step2ListView.DoubleClick

        Try

            If Me.step2ListView.SelectedItems.Count < 1 Then Exit Sub

            Me.Cursor = Windows.Forms.Cursors.WaitCursor
            beginEditItemProcess(CType(sender, ListView).SelectedItems(0))
            Me.Cursor = Windows.Forms.Cursors.Default
        Catch ex As Exception
            Log("Encountered an exception in step2ListView_DoubleClick")
        End Try

    End Sub

    Private Sub step2ListView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles step2ListView.DragOver

        ' Always allows a move, whatever is dragged. DragDrop filters the data afterwards.
        e.Effect = DragDropEffects.Move

    End Sub

    ''' <summary>
    ''' Queues each dropped file that exists as an external edit item. Only extensions accepted by
    ''' PlaybackInfo.IsValidCVVideo are queued.
    ''' </summary>
    Private Sub step2ListView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles step2ListView.DragDrop

        Try

            If e.Data.GetDataPresent(DataFormats.FileDrop) Then

                Dim files As Array = CType(e.Data.GetData(DataFormats.FileDrop), Array)

                For Each item As String In files

                    If File.Exists(item) Then
                        If CalbeVex.Instance.IsExternalVideoFileInDVRCaptureFolder(item) Then
                            Log("Detected draging a file from capture folder: [" & item & "]")
                            MsgBox("The ElvaRia Digital Video Recorder does not allow to drag files from the capturing folder.", MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                            ' A file from the capture folder aborts the rest of the drop. Files
                            ' queued earlier in the loop stay queued, and UpdateLocalSpace is
                            ' skipped.
                            Exit Sub
                        End If
                        Dim info As New FileInfo(item)
                        If PlaybackInfo.IsValidCVVideo(info.Extension) Then
                            addVideoFileToEditQueue("External", item, info.Name, False, True, DateTime.MinValue, True)
                        Else
                            MsgBox("This file is not of a video format accepted by the ElvaRia Digital Video Recorder.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
                        End If
                    End If

                Next

                UpdateLocalSpace()

            End If


        Catch ex As Exception
            Log("Encountered an exception in step2ListView_DragDrop" & vbNewLine & ex.ToString)
        End Try

    End Sub

#End Region
    ''' <summary>
    ''' Although named KeyDown, this handler runs on KeyUp.
    ''' </summary>
    Private Sub step2ListView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles step2ListView.KeyUp


        Try

            'first of all, nuke the Delete key...
            If e.KeyCode = Keys.Delete Then
                e.Handled = True
                removeEditItem(sender, Nothing)
            End If

            If e.KeyCode = Keys.Enter Then
                e.Handled = True
                If Me.step2ListView.SelectedItems.Count > 0 Then
                    Me.Cursor = Windows.Forms.Cursors.WaitCursor
                    beginEditItemProcess(Me.step2ListView.SelectedItems(0))
                    Me.Cursor = Windows.Forms.Cursors.Default
                End If
            End If

            ' Any key released with Ctrl runs auto-chaptering. Ctrl+1 to Ctrl+9 set the chapter
            ' length in minutes. Any other key, or Ctrl combined with other modifiers, keeps the
            ' 5-minute default.
            If e.Control = True Then
                'process the keys for Autochapter

                Dim chapterDurationMinutes As Integer = 5

                Select Case e.Modifiers
                    Case Keys.Control
                        If e.KeyCode = Keys.D1 Then
                            chapterDurationMinutes = 1
                        ElseIf e.KeyCode = Keys.D2 Then
                            chapterDurationMinutes = 2
                        ElseIf e.KeyCode = Keys.D3 Then
                            chapterDurationMinutes = 3
                        ElseIf e.KeyCode = Keys.D4 Then
                            chapterDurationMinutes = 4
                        ElseIf e.KeyCode = Keys.D5 Then
                            chapterDurationMinutes = 5
                        ElseIf e.KeyCode = Keys.D6 Then
                            chapterDurationMinutes = 6
                        ElseIf e.KeyCode = Keys.D7 Then
                            chapterDurationMinutes = 7
                        ElseIf e.KeyCode = Keys.D8 Then
                            chapterDurationMinutes = 8
                        ElseIf e.KeyCode = Keys.D9 Then
                            chapterDurationMinutes = 9
                        End If
                End Select

                e.Handled = True

                Dim index As Integer = 0

                Me.Cursor = Windows.Forms.Cursors.WaitCursor

                ' Walks the selected items by index. A failure on one item is swallowed so the
                ' remaining items are still processed. DoEvents keeps the window responsive
                ' between items.
                While Me.step2ListView.SelectedItems.Count > index
                    Try
                        Dim item As TunerScheduleItem = CType(Me.step2ListView.SelectedItems(index).Tag, TunerScheduleItem)
                        autoChapterEdit(item, chapterDurationMinutes)
                    Catch ex As Exception

                    End Try
                    index = index + 1

                    Me.Cursor = Windows.Forms.Cursors.WaitCursor
                    Cursor.Show()
                    Application.DoEvents()
                End While
                ' Refreshes the optimise list once after all items, so the new queue entries
                ' appear.
                populateOptimiseListView()
                Me.Cursor = Windows.Forms.Cursors.Default
            End If

        Catch ex As Exception
            Log("Encountered an exception in step2ListView_KeyDown" & vbNewLine & ex.ToString)
        End Try


    End Sub


#End Region


End Class
