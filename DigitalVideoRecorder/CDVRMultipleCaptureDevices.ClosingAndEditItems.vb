' Handles shutdown of the multi-tuner DVR form and the commands on its recordings lists. The step
' 2 list holds recordings with TunerScheduleItem tags and the step 3 list holds items queued for
' import. Closing runs a fixed chain of checks: a re-entry guard, then live playback, manual
' capture and an import confirmation. Only after those does it stop the low-space timer and the
' converter and unhook each tuner control's events. The step 3 handlers share TranscodingList and
' converter with the transcoding code. Add and delete actions refresh the disk-space labels
' afterwards.
Imports CaptureAndConvert

Imports CaptureAndConvert.Utilities
Imports OBLETRA
Imports CalbeVex
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.IO
Imports ElvaRia.DVDRIP.Base
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.MediaEditor.MediaInfoUtils
Imports ElvaRia.Components.MediaEditor.VideoConversion
Imports ElvaRia.Components.Configuration
Imports FenviNor
Imports ElvaRia.Components.CommonFolder

Imports System.Management


Partial Public Class CDVRMultipleCaptureDevices
  Inherits System.Windows.Forms.Form

#Region "Variables"

#End Region


  ''' <summary>
  ''' Sets to False, in place, each entry whose device unique ID appears in the semicolon-separated
  ''' DisabledTuners setting. Indexes are gathered first and the list is changed in a second loop,
  ''' because assigning into a List during For Each would throw. For example, with DisabledTuners
  ''' "A;B" and a device whose ID is "B" at index 2, devices(2) becomes (same key, False).
  ''' </summary>
  Private Sub GetEnabledDevices(devices As List(Of KeyValuePair(Of XmlDVRTunerAction, Boolean)))
    Dim UIDList() As String = CConfig.DVR.DisabledTuners.Split(CChar(";"))
    Dim indexList As New List(Of Integer)()
    For Each dv As KeyValuePair(Of XmlDVRTunerAction, Boolean) In devices
      If Array.IndexOf(UIDList, DevicesSettingsForm.GetDeviceUniqueID(dv.Key)) >= 0 Then
        indexList.Add(devices.IndexOf(dv))
      End If
    Next
    For Each i As Integer In indexList
      devices(i) = New KeyValuePair(Of XmlDVRTunerAction, Boolean)(devices.Item(i).Key, False)
    Next
  End Sub


  ''' <summary>
  ''' Counts the allDevices entries whose Value is True. Returns 0 when allDevices is Nothing.
  ''' </summary>
  Private Function GetNumberOfEnabledTuners() As Integer
    GetNumberOfEnabledTuners = 0

    If Not IsNothing(allDevices) Then
      For Each device As KeyValuePair(Of XmlDVRTunerAction, Boolean) In allDevices
        GetNumberOfEnabledTuners += If(device.Value, 1, 0)
      Next
    End If
  End Function

  ''' <summary>
  ''' Any check that cancels the close also resets _isClosingDVR to False, so the user can try again
  ''' later.
  ''' </summary>
  Private Sub CDVRMultipleCaptureDevices_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    Dim recordingTuners As String
    LnLog("Closing DVR form...")

    ' A second FormClosing that arrives while one is already in progress is cancelled outright.
    If _isClosingDVR Then
      e.Cancel = True
      Exit Sub
    Else
      _isClosingDVR = True
    End If


    ' cvbls is closed and cleared before any check runs, so this happens even when a later check
    ' cancels the close.
    If Not IsNothing(cvbls) Then
      cvbls.Close()
      cvbls = Nothing
    End If


    ' The first tuner found rendering an SBE graph cancels the close with a message naming that
    ' tuner.
    For Each controlDevice As CDVRRecordControl In deviceControls
      If controlDevice.IsTunerRenderingSBEGraph Then
        MsgBox(String.Format("The ElvaRia Digital Video Recorder has detected that {0} (tuner {1}) is currently displaying a video.", ActionQueue.Instance(controlDevice.TunerFriendlyID).GetTunerDisplayName, controlDevice.TunerFriendlyID.ToString()) & vbNewLine & vbNewLine & _
            "Please try closing the ElvaRia Digital Video Recorder in a few moments.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")

        e.Cancel = True
        _isClosingDVR = False
        Exit Sub
      End If
    Next


    ' Unlike the playback check, every manually capturing tuner is collected into one message,
    ' each entry followed by a blank line.
    recordingTuners = String.Empty
    For Each controlDevice As CDVRRecordControl In deviceControls
      If controlDevice.IsTunerManualCapturing Then
        recordingTuners = recordingTuners & String.Format("- {0} (tuner {1})", ActionQueue.Instance(controlDevice.TunerFriendlyID).GetTunerDisplayName, controlDevice.TunerFriendlyID.ToString()) & vbNewLine & _
            vbNewLine
      End If
    Next


    If Not recordingTuners.Equals(String.Empty) Then
      MsgBox("The ElvaRia Digital Video Recorder has detected that following tuners are currently recording." & vbNewLine & vbNewLine & _
              "Please stop recording before closing the ElvaRia Digital Video Recorder." & vbNewLine & vbNewLine & _
              recordingTuners, MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")

      e.Cancel = True
      _isClosingDVR = False
      Exit Sub
    End If


    ' An exception raised while checking or asking about transcoding is swallowed, and closing
    ' then continues.
    Try
      If IsTranscoding() Then
        If MsgBox("Closing the ElvaRia Digital Video Recorder will cancel the current video importation process." & vbNewLine & vbNewLine & _
                    "Are you sure that you wish to close the ElvaRia Digital Video Recorder?", MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "ElvaRia Digital Video Recorder") = MsgBoxResult.No Then
          e.Cancel = True
          _isClosingDVR = False
          Exit Sub
        End If
      End If
    Catch ex As Exception
    End Try

    ' The timer is disposed before StopConverter is called, so it is gone even when the converter
    ' check below cancels this close.
    If Not IsNothing(Me.lowHDSpaceDetectTimer) Then
      Me.lowHDSpaceDetectTimer.Enabled = False
      Me.lowHDSpaceDetectTimer.Dispose()
      Me.lowHDSpaceDetectTimer = Nothing
      Log("lowHDSpaceDetectTimer is disposed.")
    End If

    ' When StopConverter returns True, this close is cancelled and ExitDVR is set to True instead
    ' of unhooking the devices.
    If Me.StopConverter() Then
      e.Cancel = True
      _isClosingDVR = False
      Me.ExitDVR = True
      Log("converter is not null, return..")
      Exit Sub
    End If

    ResetCVSystemTrayTooltip()
    'Check Devices and disconnect the running instances

    If Not IsNothing(deviceControls) AndAlso deviceControls.Count > 0 Then
      ' For every tuner control, its timers are disposed and the form's handlers are detached from
      ' both the control and that tuner's ActionQueue.
      For Each deviceControl As CDVRRecordControl In deviceControls

        deviceControl.DisposeTimers()

        RemoveHandler ActionQueue.Instance(deviceControl.TunerFriendlyID).AddedCaptureItem, AddressOf OnAddStep2Item

        RemoveHandler deviceControl.OnTooltipContentUpdate, AddressOf UpdateTooltipContent
        RemoveHandler deviceControl.EventUpdateLocalSpace, AddressOf OnUpdateLocalSpace
        RemoveHandler deviceControl.DVBTChannelScanRequest, AddressOf OnEventDVBTChannelScanRequest
        RemoveHandler deviceControl.OnTunerActionQueueStarted, AddressOf OnTunerActionQueueStarted

        RemoveHandler ActionQueue.Instance(deviceControl.TunerFriendlyID).AddedCaptureItem, AddressOf OnAddStep2Item
      Next
    End If

  End Sub

  ''' <summary>
  ''' Restores the saved tray tooltip only when one was saved, then clears it so repeated calls do
  ''' nothing. The icon is hidden and shown again so the restored text is applied.
  ''' </summary>
  Private Sub ResetCVSystemTrayTooltip()
    If Not IsNothing(lastCVStatusStr) Then
      base.CVTrayIcon.Text = lastCVStatusStr
      lastCVStatusStr = Nothing

      base.CVTrayIcon.Visible = False
      base.CVTrayIcon.Visible = True
    End If
  End Sub


  ''' <summary>
  ''' DisplayLowSpaceWarningMessage returning True triggers the low-space restrictions. Exceptions
  ''' are logged rather than thrown, so later ticks still run.
  ''' </summary>
  Private Sub lowHDSpaceDetectTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lowHDSpaceDetectTimer.Tick
    Try
      If Me.DisplayLowSpaceWarningMessage() Then
        Me.SetFunctionWhenLowHDSpace()
      End If

    Catch ex As Exception
      Log("Occured an exception in low HD space detection thread." & vbNewLine & ex.ToString)
    End Try
  End Sub

  ' Check if there is a file named 'DVR_AnyTitle.wtv' in the specified tuner directory, remove the 'DVR_' prefix if exists
  Private Sub CheckAndRemoveDVR_Prefix(tunerFriendlyID As Byte)
    ' Only .wtv files at the top level of the tuner's capture folder are examined. Each rename has
    ' its own Try, so one failure, such as an existing target name, is logged and the rest still
    ' proceed.
    Dim videoFileInfos() As FileInfo = DirectShowUtils.Instance().GetTunerCaptureDiretory(tunerFriendlyID).GetFiles("*.wtv", SearchOption.TopDirectoryOnly)

    For Each tunerVideoFile As FileInfo In videoFileInfos
      Try
        'Rename 'DVR_AnyTitle.EXT' to 'AnyTitle.EXT' 
        If tunerVideoFile.Name.StartsWith("DVR_") AndAlso PlaybackInfo.IsValidALROTIARecordingVideo(tunerVideoFile.Extension.ToLower) Then
          ' Cuts the prefix length from the name, so "DVR_News.wtv" becomes "News.wtv" in the same
          ' folder.
          tunerVideoFile.MoveTo(Path.Combine(tunerVideoFile.DirectoryName, tunerVideoFile.Name.Substring("DVR_".Length)))
        End If
      Catch ex As Exception
        LogException(ex)
      End Try
    Next

  End Sub


  'scans for media that may have been copied into the tuner folder from a networked location or other application
  Public Sub createEditFilesForExternalVideos()
    ' Only the top level of the capture folder is scanned. An error on one file is silently
    ' ignored and the loop moves on.
    For Each media As String In Directory.GetFiles(GetDVRCaptureFolder())
      Try

        Dim fi As New FileInfo(media)
        Dim ext As String = fi.Extension.ToLower

        ' A file is queued as "External" only if it has no DVR_ prefix, its extension is a valid
        ' recording type, and neither an .edit nor an .add reference exists for its name.
        If Not fi.Name.StartsWith("DVR_") AndAlso PlaybackInfo.IsValidALROTIARecordingVideo(ext) AndAlso Not IsLocallyReferenced(fi.Name, ".edit") AndAlso Not IsLocallyReferenced(fi.Name, ".add") Then
          addVideoFileToEditQueue("External", fi.FullName, fi.Name, True, True, DateTime.MinValue, True)
        End If

      Catch ex As Exception
      End Try
    Next
  End Sub

  Public Sub UpdateLocalSpace()
    ' Reads the current free space and passes it to the overload below.
    Me.UpdateLocalSpace(CalbeVex.Instance().GetDVRHardDriveFreeSpaceInByte(ApplicationSource.DVR))
  End Sub

  Public Sub UpdateLocalSpace(hdSpaceInBytes As ULong)
    Try
      ' If formatting or updating the label fails, the label shows the capture folder path instead
      ' of the free space.
      CalbeVex.Instance().UpdateComponentText(Me.localDiskSpaceLabel, CalbeVex.Instance().GetFormattedHDSpace(hdSpaceInBytes) & " Available Locally for Recording")
    Catch ex As Exception
      CalbeVex.Instance().UpdateComponentText(Me.localDiskSpaceLabel, "Source: " & GetDVRCaptureFolder())
    End Try
  End Sub

  Private Sub OnUpdateLocalSpace(ByVal sender As Object, ByVal e As EventArgs)
    UpdateLocalSpace()
  End Sub

  Private Sub UpdateServerSpace()
    Try
      ' On failure the label is blanked and the exception is logged.
      CalbeVex.Instance().UpdateComponentText(Me.serverDiskSpaceLabel, CalbeVex.Instance().GetFormattedHDSpace(GetDiskSpaceOnServer()) & " Available on ElvaRia Publisher")
    Catch ex As Exception
      CalbeVex.Instance().UpdateComponentText(Me.serverDiskSpaceLabel, "")
      LogException(ex)
    End Try
  End Sub

  Private Sub startEditItem(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles EditRecordingToolStripMenuItem.Click
    If Me.step2ListView.SelectedItems.Count > 0 Then
      Me.Cursor = Cursors.WaitCursor

      ' Only the first selected item is edited, even when several are selected.
      beginEditItemProcess(Me.step2ListView.SelectedItems.Item(0))

      Me.Cursor = Cursors.Default
    End If
  End Sub

  'adds an existing recording from the hard drive to the list
  Private Sub addExistingRecording(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddAnExistingDigitalRecordingToolStripMenuItem.Click
    Dim chooseMedia As New OpenFileDialog
    chooseMedia.Filter = GetOpenVideoFileDialogFilterTextInFixGroup()
    ' FilterIndex is 1-based, so this preselects the sixth entry of the filter list.
    chooseMedia.FilterIndex = 6
    chooseMedia.Title = "Please select the digital video files to be added"
    chooseMedia.Multiselect = True

    If chooseMedia.ShowDialog = DialogResult.OK Then
      Try
        ' Files whose extension fails IsValidCVVideo are skipped silently. One exception ends the
        ' whole loop, but the space label is still refreshed.
        For Each media As String In chooseMedia.FileNames
          Dim fi As New FileInfo(media)
          If PlaybackInfo.IsValidCVVideo(fi.Extension) Then
            addVideoFileToEditQueue("External", fi.FullName, fi.Name, False, False, DateTime.MinValue, True)
          End If
        Next
      Catch ex As Exception
        LogException(ex)
      End Try

      UpdateLocalSpace()
    End If
  End Sub

  Private Sub removeEditItem(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteToolStripMenuItem.Click
    If Me.step2ListView.SelectedItems.Count > 0 Then
      Dim confirmCount As Integer = 0
      Dim confirmList As New List(Of TunerScheduleItem)


      ' Each selected item gets its own confirmation. Only items answered Yes are deleted, after
      ' all the questions have been asked.
      For Each itm As ListViewItem In Me.step2ListView.SelectedItems
        If MsgBox("Are you sure that you want to delete this recording?" & vbNewLine & vbNewLine & itm.Text & vbNewLine & vbNewLine & "Warning: You will no longer be able to edit or export this recording.", MsgBoxStyle.Critical Or MsgBoxStyle.YesNo, "ElvaRia Digital Video Recorder") = MsgBoxResult.Yes Then
          confirmList.Add(CType(itm.Tag, TunerScheduleItem))
        End If
      Next


      If confirmList.Count > 0 Then
        Me.Cursor = Cursors.WaitCursor

        For Each item As TunerScheduleItem In confirmList
          Try
            ' The referenced SBE profile is deleted along with the item only when the captured WTV
            ' file is not referred to by an SBE profile.
            Dim deleteReferredSBEProfile As Boolean
            deleteReferredSBEProfile = True
            If IsCapturedWTVFileReferredBySBEProfile(item) Then
              deleteReferredSBEProfile = False
            End If

            RemoveStep2Item(item, True,
                                deleteReferredSBEProfile)

          Catch ex As Exception
            LogException(ex)
          End Try
        Next

        ' After deletions, free space is re-read and the low-space restrictions are re-evaluated.
        ' The detection timer restarts only if the status is no longer LOW_HD.
        UpdateLocalSpace()
        SetFunctionWhenLowHDSpace()
        If (Me.GetHDSpaceStatus <> HDSpaceStatus.LOW_HD) Then
          If Not IsNothing(Me.lowHDSpaceDetectTimer) Then
            Me.lowHDSpaceDetectTimer.Start()
          End If
        End If

        Me.Cursor = Cursors.Default
      End If
    End If
  End Sub

  ''' <summary>
  ''' Re-invokes itself on the UI thread when called from another thread. Alternating colours are
  ''' reapplied from startIndex to the end of the list.
  ''' </summary>
  Private Sub UpdateListViewBackColor(ByVal lv As ListView, ByVal startIndex As Integer)
    If lv.InvokeRequired Then
      lv.Invoke(New Action(Of ListView, Integer)(AddressOf UpdateListViewBackColor), lv, startIndex)
    Else
      ' An out-of-range start recolours the whole list. For example, with 5 items and startIndex
      ' 7, items 0 to 4 are recoloured. On an empty list the loop runs zero times.
      If startIndex < 0 OrElse startIndex >= lv.Items.Count Then
        startIndex = 0
      End If
      For i As Integer = startIndex To lv.Items.Count - 1
        lv.Items(i).BackColor = GetDVRListAlternativeBackColor(i)
      Next
    End If

  End Sub

  'launches the external media player to preview the specific recording
  Private Sub previewRecording(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles PreviewRecordingToolStripMenuItem.Click
    If Me.step2ListView.SelectedItems.Count > 0 Then
      Dim ti As TunerScheduleItem = CType(Me.step2ListView.SelectedItems.Item(0).Tag, TunerScheduleItem)
      If ti IsNot Nothing Then


        Try
          ' The full path of the item's output file in its tuner capture folder is wrapped in
          ' quotes and passed to mplayer2. Any launch failure is shown in a message box.
          Process.Start("mplayer2", Chr(34) & Path.Combine(DirectShowUtils.Instance().GetTunerCaptureDiretory(ti.tunerFriendlyID).FullName, ti.m_tuner.OutputFile) & Chr(34))
        Catch ex As Exception
          MsgBox(ex.Message, MsgBoxStyle.Exclamation, Me.Text)
        End Try
      End If
    End If
  End Sub

  ''' <summary>
  ''' Each step has its own Try, so a failure while scanning external files does not stop the
  ''' repopulation or the space refresh.
  ''' </summary>
  Private Sub refreshEditList(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RefreshToolStripMenuItem.Click
    Me.Cursor = Cursors.WaitCursor

    Try
      createEditFilesForExternalVideos()
    Catch ex As Exception

    End Try
    Try
      populateStep2ListView()
    Catch ex As Exception
    End Try

    Try
      UpdateLocalSpace()
    Catch ex As Exception

    End Try

    Me.Cursor = Cursors.Default
  End Sub

  Private Sub saveRecordingAs(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SaveVideoAsToolStripMenuItem.Click
    If Me.step2ListView.SelectedItems.Count > 0 Then
      Dim ti As TunerScheduleItem = CType(Me.step2ListView.SelectedItems.Item(0).Tag, TunerScheduleItem)
      If ti IsNot Nothing Then
        Try
          Dim fi As FileInfo = New FileInfo(Path.Combine(DirectShowUtils.Instance().GetTunerCaptureDiretory(ti.tunerFriendlyID).FullName, ti.m_tuner.OutputFile))
          ' The extension is taken without its dot, so ".wtv" gives the filter "WTV Files
          ' (*.wtv)|*.wtv". A file with no extension throws here and is logged by the outer Catch.
          Dim ext As String = fi.Extension.Substring(1)

          Dim sfd As SaveFileDialog = New SaveFileDialog
          sfd.Filter = ext.ToUpper & " Files (*." & ext.ToLower & ")|*." & ext.ToLower
          sfd.RestoreDirectory = True

          If sfd.ShowDialog() = DialogResult.OK Then
            Try
              ' An existing target's attributes are reset to Normal so a read-only file can be
              ' overwritten by CopyTo with overwrite True.
              If File.Exists(sfd.FileName) Then
                File.SetAttributes(sfd.FileName, FileAttributes.Normal)
              End If
              fi.CopyTo(sfd.FileName, True)
            Catch ex As Exception
              MsgBox("An error has occurred whilst trying to save this video file to the specified location." & vbNewLine & vbNewLine & "Please ensure that it is currently not in use.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
            End Try
          End If
        Catch ex As Exception
          LogException(ex)
        End Try
      End If
    End If
  End Sub


#Region "Step 3 ListView Event"

  ''' <summary>
  ''' Marks the selected step 3 items as aborted. The running converter is stopped only if its input
  ''' file is one of them.
  ''' </summary>
  Private Sub CancelVideoImportation(ByVal sender As System.Object, ByVal e As System.EventArgs)
    If Not IsTranscoding() Then
      MsgBox("The ElvaRia Digital Video Recorder could not detect videos that are currently being imported to ElvaRia", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
      Exit Sub
    End If


    If Me.step3ListView.SelectedItems.Count <= 0 Then
      MsgBox("Please select a recording from the left to cancel the video importation from ElvaRia.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
      Exit Sub
    End If


    Dim cancelList As New List(Of String)(Me.step3ListView.SelectedItems.Count)

    For Each itm As ListViewItem In Me.step3ListView.SelectedItems
      ' Selected rows are matched to TranscodingList entries by comparing the item's ToString with
      ' the row Tag's ToString, ignoring case.
      Dim matchItm As TunerOptimiseItem = TranscodingList.ToList.Find(Function(item) String.Equals(item.ToString(), itm.Tag.ToString(), System.StringComparison.OrdinalIgnoreCase))

      If Not IsNothing(matchItm) Then
        matchItm.Aborted = True
        Me.UpdateOptimiseItemStatus(matchItm, "", True)
        ' Builds the path the converter would use as input: external files use Filename as it
        ' stands, while others use the DVR_-prefixed name inside the tuner's capture folder.
        cancelList.Add(If(matchItm.Item.IsExternalFile, matchItm.Item.Filename, Path.Combine(DirectShowUtils.Instance().GetTunerCaptureDiretory(matchItm.TunerFriendlyID).FullName, "DVR_" & matchItm.Item.Filename)))
      End If
    Next

    CalbeVex.Instance().UpdateListViewUnselectAll(Me.step3ListView)




    ' Items that are not currently converting are only flagged as Aborted. Just the active
    ' conversion is stopped, and only when its InputFile is in cancelList.
    If Not IsNothing(converter) AndAlso cancelList.Contains(converter.InputFile) Then
      converter.Stop()
    End If

  End Sub


  Private Sub startOptimiseItem(ByVal sender As System.Object, ByVal e As System.EventArgs)
    If Me.IsTranscoding Then
      MsgBox("Please wait until the current video compression process is complete before attempting to add another video to ElvaRia Publisher.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
      Exit Sub
    End If


    If Me.step3ListView.IsEmpty Then
      MsgBox("There are currently no edited recordings to add to ElvaRia Publisher.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
      Exit Sub
    End If


    If Me.step3ListView.SelectedItems.Count = 0 Then
      MsgBox("Please select a recording from the left to add to ElvaRia Publisher.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
      Exit Sub
    End If

    ' TranscodingList is replaced by a new list holding only the selected items, and that list is
    ' handed to the optimisation process.
    Me.TranscodingList = New List(Of TunerOptimiseItem)(Me.step3ListView.GetStep3VideoIDList_Selected())
    beginOptimisationProcess(Me.TranscodingList)

  End Sub

  Private Sub removeOptimiseItem(ByVal sender As System.Object, ByVal e As System.EventArgs)
    If IsTranscoding() Then
      MsgBox("Please wait until the current video compression process is complete before attempting to remove a video", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
      Exit Sub
    End If

    If Me.step3ListView.IsEmpty Then
      MsgBox("There are currently no edited recordings to remove from the queue.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
      Exit Sub
    End If

    If Me.step3ListView.SelectedItems.Count > 0 Then
      Dim confirmList As New List(Of ListViewItem)
      For Each itm As ListViewItem In Me.step3ListView.SelectedItems
        If MsgBox("Are you sure that you want to remove this video?" & vbNewLine & vbNewLine & itm.Text, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, "ElvaRia Digital Video Recorder") = MsgBoxResult.Yes Then
          confirmList.Add(itm)
        End If
      Next
      Me.Cursor = Cursors.WaitCursor
      For Each itm As ListViewItem In confirmList
        Try
          ' The second argument is True only for the last confirmed item; with three confirmed
          ' items, only the third call gets True. If nothing was confirmed, the loop does nothing.
          Me.RemoveStep3Item(itm, confirmList.IndexOf(itm) = confirmList.Count - 1)
        Catch ex As Exception
          LogException(ex)
        End Try
      Next
      Me.Cursor = Cursors.Default
    Else
      MsgBox("Please select a recording from the left to remove from the queue.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
    End If
  End Sub
#End Region

End Class
