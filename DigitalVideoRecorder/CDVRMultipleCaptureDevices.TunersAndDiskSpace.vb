' Helpers for the multi-tuner recorder form that add recordings to the step-2 list view, check
' capture-drive free space, locate capture and metadata files, control the video converter and
' switch the per-tuner status icons. Several members share form state: deviceControls is indexed
' by tuner ID minus one, cvEventListWaitForTunerQueueStart is indexed by the tuner ID itself, and
' th and converter hold the transcoding state. GetHDSpaceStatus has side effects. In the low band
' it stops the space-check timer and the converter, then raises LowHDSpaceEvent. Files made during
' transcoding carry a "DVR_" prefix, which RemoveAbortedTranscodingFiles relies on when it deletes
' leftovers.
Imports System.Threading
Imports connect = ElvaRia.DVDRIP
Imports ElvaRia.Components.DVRUtility
Imports System.IO
Imports CaptureAndConvert
Imports CaptureAndConvert.Model
Imports CaptureAndConvert.Modules
Imports CaptureAndConvert.Utilities
Imports ElvaRia.DVDRIP.Base
Imports OBLETRA.TunerConfig
Imports CalbeVex
Imports ElvaRia.Components.CommonFolder

Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.MediaEditor.VideoConversion
Imports ElvaRia.Components.MediaEditor.VideoConversion.Actions
Imports ElvaRia.Components.MediaEditor.VideoConversion.Actions.Metadata
Imports ElvaRia.Components.MediaEditor.VideoConversion.FtpUpload
Imports ElvaRia.DVDRIP.Base.Modules
Imports ElvaRia.Components.MediaEditor.Common
Imports System.Collections.Generic



Partial Public Class CDVRMultipleCaptureDevices
    Inherits System.Windows.Forms.Form


#Region "Video Conversion Fields"



#End Region

    ''' <summary>
    ''' Re-enters itself through Invoke when called off the UI thread, so all list view changes
    ''' happen on the thread that owns the control.
    ''' </summary>
    Private Sub AddStep2Item(ByVal guiComponent As ListView, ByVal captureItem As TunerScheduleItem)
        If (guiComponent.InvokeRequired) Then
            guiComponent.Invoke(New System.Action(Of ListView, TunerScheduleItem)(AddressOf Me.AddStep2Item), guiComponent, captureItem)
        Else
            Dim title As TunerComboBoxItem = Nothing
            ' With no device controls, a placeholder item is used instead of a channel lookup.
            ' Otherwise tuner IDs are 1-based, so tunerFriendlyID 3 reads deviceControls(2).
            If (deviceControls Is Nothing OrElse deviceControls.Count = 0) Then
                title = New TunerComboBoxItem(1, Nothing)
            Else
                ' The lookup may return Nothing. The code below then falls back to the placeholder
                ' icon and resource key.
                title = deviceControls(captureItem.tunerFriendlyID - 1).GetDVBChannel(0, captureItem.m_tuner.Frequency, captureItem.m_tuner.ONID, captureItem.m_tuner.TSID, captureItem.m_tuner.SID, captureItem.m_tuner.Action)
            End If

            ' An existing image list is reused so earlier items keep their icons. A new 32-bit,
            ' 36x36 list is created only when none is attached yet.
            Dim imgListDVBT4 As ImageList = guiComponent.LargeImageList
            If (IsNothing(imgListDVBT4)) Then
                imgListDVBT4 = New ImageList()
                imgListDVBT4.ColorDepth = ColorDepth.Depth32Bit
                imgListDVBT4.ImageSize = New System.Drawing.Size(36, 36)
            End If
            Dim imgDVBT4 As System.Drawing.Image = If(IsNothing(title), TunerComboBoxItem.GetPlaceHolderIcon, title.GetIcon_ListView)
            ' External items get the external-file variant of the channel icon, but only when a
            ' channel was found.
            If (captureItem.m_tuner.IsExternalItem AndAlso Not IsNothing(title)) Then
                imgDVBT4 = title.GetIcon_ListView_ExternalFile
            End If
            Dim strDVBT4 As String = If(IsNothing(title), TunerComboBoxItem.GetPlaceHolderIconResource, title.ChannelIconResource)
            ' Images are keyed by the channel icon resource string. IndexOfKey returns the first
            ' image with that key, so items sharing a resource string get the same icon index.
            imgListDVBT4.Images.Add(strDVBT4, imgDVBT4)
            Dim index As Integer = imgListDVBT4.Images.IndexOfKey(strDVBT4)
            Me.Log("iconIndex: " & index.ToString())

            ' The same list is assigned as both large and small image list, so the icon shows in
            ' any view mode.
            guiComponent.LargeImageList = imgListDVBT4
            guiComponent.SmallImageList = imgListDVBT4
            Dim item As New ListViewItem(captureItem.m_tuner.GetDVRStep2VideoDescription, index)
            ' The output file name becomes the item key and the schedule item becomes the Tag.
            ' Other code can then find the row by file name or reach the underlying schedule item.
            item.Name = captureItem.m_tuner.OutputFile
            item.Tag = captureItem
            guiComponent.Items.Add(item)
            ' The alternating colour comes from the item's position right after it is appended.
            ' The sorter assigned next orders rows by scheduled start time.
            item.BackColor = GetDVRListAlternativeBackColor(guiComponent.Items.IndexOf(item))
            guiComponent.ListViewItemSorter = New DVRTunerScheduleStartTimeComparer
            guiComponent.ContextMenuStrip = Me.editContextMenu
            guiComponent.ContextMenu = Nothing
            ' Highlighting is cleared first and then applied again, so it reflects the list after
            ' the new item has been added.
            UnHighlightStep2LVI()
            HighlightStep2LVI()
            guiComponent.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' IsTranscoding is true while th is set, so the same button reads "Cancel" during an import
    ''' and offers to start one otherwise.
    ''' </summary>
    Private Sub UpdateComponentText_OptimiseButton()
        If (IsTranscoding()) Then
            UpdateComponentText(startOptimiseButton, "Cancel")
        Else
            UpdateComponentText(startOptimiseButton, "Add to the Library")
        End If


    End Sub
    Private Sub UpdateComponentText(ByVal cmp As Control, ByVal msg As String)
        CalbeVex.Instance().UpdateComponentText(cmp, msg)
    End Sub

    ''' <summary>
    ''' Sorts free bytes on the capture drive into three bands: above the upper bound is HIGH, above
    ''' the lower bound up to the upper bound is WARNING, and everything else is LOW. For example,
    ''' with bounds of 2 GB and 10 GB, 5 GB free gives WARNING and 1 GB free gives LOW.
    ''' </summary>
    Public Function GetHDSpaceStatus() As HDSpaceStatus
        Try
            Dim hdspace As HDSpaceStatus = HDSpaceStatus.HIGH_HD

            Dim freeSpace As ULong = CalbeVex.Instance().GetDVRHardDriveFreeSpaceInByte(ApplicationSource.DvrCaptureAndEdit)
            ' The local free-space record is refreshed before the check, whichever band results.
            UpdateLocalSpace(freeSpace)
            If (freeSpace > LowHDSpaceUpperBound) Then
                hdspace = HDSpaceStatus.HIGH_HD
                LnLog("High HD space.")
                ResetCVSystemTrayTooltip()
            ElseIf (LowHDSpaceLowBound < freeSpace AndAlso freeSpace <= LowHDSpaceUpperBound) Then
                hdspace = HDSpaceStatus.WARNING_HD
                LnLog("Middle HD space. Less than " & CalbeVex.Instance().GetFormattedHDSpace(LowHDSpaceUpperBound) & " MB left. (" & CalbeVex.Instance().GetFormattedHDSpace(freeSpace) & ").")
                base.CVTrayIcon.Text = String.Format("Hard drive space is less than {0}.", CalbeVex.Instance().GetFormattedHDSpace(LowHDSpaceUpperBound))
                base.CVTrayIcon.ShowBalloon(CVSystemTrayBallonTooltip.EBalloonIcon.Warning, base.CVTrayIcon.Text, "ElvaRia Digital Video Recorder")
            Else
                hdspace = HDSpaceStatus.LOW_HD
                LnLog("Low HD space!!  Less than " & CalbeVex.Instance().GetFormattedHDSpace(LowHDSpaceUpperBound) & " left. (" & CalbeVex.Instance().GetFormattedHDSpace(freeSpace) & ").")
                ' The low band stops the periodic space timer and does not restart it here. The
                ' converter is stopped and listeners receive the free byte count through
                ' LowHDSpaceEvent.
                lowHDSpaceDetectTimer.Stop()
                lowHDSpaceDetectTimer.Enabled = False
                Log("Low HD space timer is stopped.")
                StopConverter()

                base.CVTrayIcon.Text = "Hard drive space is less than " & CalbeVex.Instance().GetFormattedHDSpace(LowHDSpaceLowBound) & "."
                base.CVTrayIcon.ShowBalloon(CVSystemTrayBallonTooltip.EBalloonIcon.Warning, base.CVTrayIcon.Text, "ElvaRia Digital Video Recorder")
                Log("Raising OnLowHDSpaceEvent...")
                RaiseEvent LowHDSpaceEvent(freeSpace)
                Log("Raised OnLowHDSpaceEvent.")
            End If
            Return hdspace
        Catch ex As Exception
            LogException(ex)
            ' Any failure reading or reporting free space is reported as LOW_HD, so callers such
            ' as DisplayLowSpaceWarningMessage refuse to start work.
            Return HDSpaceStatus.LOW_HD
        End Try
    End Function

    ''' <summary>
    ''' This event handler is invoked when the Tuner Action Queue is started.
    ''' </summary>
    ''' <param name="sender">The friend name of the associated tuner.</param>
    ''' <param name="e"></param>
    ''' <remarks>This event handler checks different CV GUI events registered with "Start" event.</remarks>
    Public Sub OnTunerActionQueueStarted(ByVal sender As Object, ByVal e As EventArgs)
        Try
            LnLog("OnTunerActionQueueStarted...")
            ' The sender is expected to be the tuner ID as a Byte. The event list is indexed by
            ' that ID directly, not ID minus one. A bad cast or an out-of-range index is caught
            ' and logged.
            Dim tunerFriendlyID As Byte = CType(sender, Byte)
            Log("tunerFriendlyID: " & tunerFriendlyID.ToString)
            If (Not IsNothing(cvEventListWaitForTunerQueueStart) AndAlso Me.cvEventListWaitForTunerQueueStart.Count > 0 AndAlso Not IsNothing(Me.cvEventListWaitForTunerQueueStart.Item(tunerFriendlyID))) Then
                ' Signalling this entry releases whatever is waiting for that tuner's queue to
                ' start.
                cvEventListWaitForTunerQueueStart.Item(tunerFriendlyID).Set()
            End If
        Catch ex As System.Exception
            LogException(ex)
        End Try
    End Sub

    Protected Sub UpdateDVRLoadScreenMsg(ByVal msg As String, Optional ByVal onScreen As Integer = 2000, Optional ByVal showWait As Boolean = True)
        ' When showWait is True, two line breaks and "Please wait..." are appended. onScreen, 2000
        ' by default, is passed through unchanged.
        Me.cvbls.UpdateMessage(msg & If(showWait, vbNewLine & vbNewLine & "Please wait...", ""), onScreen)
    End Sub


    ''' <summary>
    ''' Finds every capture segment for a recording. For "show.sbe" the pattern is "show*" plus the
    ''' SBE extension in that tuner's capture directory. The result is an empty list when nothing
    ''' matches.
    ''' </summary>
    Private Function GetCapturedSBEFiles(ByVal tunerFriendlyID As Byte, ByVal sbeFileName As String) As IList(Of FileInfo)
        Dim sbeFileInfo As FileInfo = New FileInfo(Path.Combine(DirectShowUtils.Instance.GetTunerCaptureDiretory(tunerFriendlyID).FullName, sbeFileName))
        Dim targetFileName As String = Path.GetFileNameWithoutExtension(sbeFileInfo.FullName) & "*" & CaptureAndConvert.Constants.FILE_EXTENSION_SBE
        Dim files As String() = Directory.GetFiles(DirectShowUtils.Instance.GetTunerCaptureDiretory(tunerFriendlyID).FullName, targetFileName)
        Dim list As New List(Of FileInfo)
        For Each f As String In files
            list.Add(New FileInfo(f))
        Next
        Return list
    End Function

    ''' <summary>
    ''' Reports whether the tuner's current SBE profile mentions this item's capture file.
    ''' External-video items always give False, as does a queue with no item holding a valid
    ''' profile.
    ''' </summary>
    Private Function IsCapturedWTVFileReferredBySBEProfile(ByVal item As TunerScheduleItem) As Boolean
        Try

            Dim retVal As Boolean = False
            If (item.m_tuner.IsTunerAction_ADD_EXTERNAL_VIDEO() = False) Then

                Dim tuner As OBLETRA.TunerConfig.Tuner = ActionQueue.Instance(item.tunerFriendlyID).GetItemWithValidSBEProfile()
                If (Not IsNothing(tuner)) Then
                    Dim sbeFile As String = Path.Combine(DirectShowUtils.Instance.GetTunerCaptureDiretory(item.tunerFriendlyID).FullName, tuner.SBEProfile)
                    ' The profile is read through a "__tmp_" copy in the same folder. The Finally
                    ' block deletes that copy whether or not reading succeeds.
                    Dim sbeFileTmp As New FileInfo(Path.Combine(Path.GetDirectoryName(sbeFile), "__tmp_" & Path.GetFileNameWithoutExtension(sbeFile) & CaptureAndConvert.Constants.FILE_EXTENSION_SBE))

                    ' Overwrite is True so a copy left over from an earlier call does not make
                    ' File.Copy throw.
                    File.Copy(sbeFile, sbeFileTmp.FullName, True)
                    Dim content As String = Nothing
                    Try
                        content = System.Text.Encoding.UTF8.GetString(File.ReadAllBytes(sbeFileTmp.FullName))
                    Catch ex As Exception
                        LogException(ex)
                    Finally
                        sbeFileTmp.Delete()
                    End Try

                    Dim videoCaptureFile As String = Path.Combine(DirectShowUtils.Instance.GetTunerCaptureDiretory(item.tunerFriendlyID).FullName, item.m_tuner.OutputFile)
                    ' The capture path is converted with Utf8ToUtf16 before searching, because the
                    ' match is a plain substring test on the decoded profile text.
                    Dim utf16OutputFile As String = CalbeVex.Instance.Utf8ToUtf16(videoCaptureFile)

                    ' If reading failed, content is still Nothing, so Contains throws. The outer
                    ' Catch logs it and returns False.
                    retVal = content.Contains(utf16OutputFile)
                End If
            End If
            Return retVal
        Catch ex As Exception
            LogException(ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the root of the capture folder, such as "D:\", or "C:\" when the folder does not
    ''' exist. Callers use only its first character.
    ''' </summary>
    Private Function GetCaptureDriveLetter() As String
        Dim ret As String = "C:\"
        If (Directory.Exists(GetDVRCaptureFolder())) Then
            ret = Directory.GetDirectoryRoot(GetDVRCaptureFolder)
        End If

        Return ret

    End Function

    ''' <summary>
    ''' Keeps the folder and prefixes the name: "C:\cap\show.wtv" becomes "C:\cap\DVR_show.wtv".
    ''' RemoveAbortedTranscodingFiles matches on this prefix.
    ''' </summary>
    Private Function GetTempDVRTranscodingVideoName(ByVal fullPathToCapturedVideoFile As String) As String
        Return Path.Combine(Path.GetDirectoryName(fullPathToCapturedVideoFile), "DVR_" & Path.GetFileName(fullPathToCapturedVideoFile))
    End Function

    Private Function IsDVREnabled() As Boolean
        Return ElvaRia.Settings.Default.EnableRecorder
    End Function

    Private Function IsTranscoding() As Boolean
        Return Not IsNothing(th)
    End Function

    ''' <summary>
    ''' AbortAllConversion is set even when no converter exists. The return value only tells whether
    ''' Stop was actually called.
    ''' </summary>
    Private Function StopConverter() As Boolean
        Me.AbortAllConversion = True
        If Not IsNothing(converter) Then
            converter.Stop()
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The field is cleared after disposal, so a second call does nothing and IsNothing checks
    ''' elsewhere see no converter.
    ''' </summary>
    Private Sub DisposeConverter()
        If (Not IsNothing(converter)) Then
            DirectCast(converter, IDisposable).Dispose()
            converter = Nothing
        End If
    End Sub

    Private Function GetDVRCaptureFolder() As String
        Return DirectShowUtils.Instance.GetFullPathToDefaultCaptureFolder(ApplicationSource.DvrCaptureAndEdit)
    End Function

    ''' <summary>
    ''' Returns True after showing the warning when space is LOW, meaning the caller should not
    ''' start. Calling it also runs every side effect of GetHDSpaceStatus.
    ''' </summary>
    Private Function DisplayLowSpaceWarningMessage() As Boolean

        If (GetHDSpaceStatus() = HDSpaceStatus.LOW_HD) Then
            Log("Low hard drive space is detected. Video transcoding will not be started.")
            MsgBox("The ElvaRia Digital Video Recorder detected that there is less than " & CalbeVex.Instance().GetFormattedHDSpace(LowHDSpaceLowBound) & " available for recordings on " & GetCaptureDriveLetter().Substring(0, 1).ToUpper() & " drive." & vbNewLine & vbNewLine & "Please free up more space to record or edit videos.", MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Lists the sidecar files of a recording, whether or not they exist. For "show.wtv" these are
    ''' show.edit, show.add and show.chapterization.xml, plus show.wtv.inx for external files.
    ''' Numbered variants such as show(1).add are added only if found on disk.
    ''' </summary>
    Private Function GetDVRMetadataFileList(ByVal outputFileNameWithExtension As String, ByVal isExternalFile As Boolean) As IList(Of FileInfo)
        Dim outputFileNameNoExt As String = Path.GetFileNameWithoutExtension(outputFileNameWithExtension)
        Dim fileList As New List(Of FileInfo)

        fileList.Add(New FileInfo(Path.Combine(Me.GetDVRCaptureFolder, outputFileNameNoExt & ".edit")))

        fileList.Add(New FileInfo(Path.Combine(Me.GetDVRCaptureFolder, outputFileNameNoExt & ".add")))
        fileList.Add(New FileInfo(Path.Combine(Me.GetDVRCaptureFolder, outputFileNameNoExt & ".chapterization.xml")))

        If (isExternalFile) Then
            fileList.Add(New FileInfo(Path.Combine(Me.GetDVRCaptureFolder, Path.GetFileName(outputFileNameWithExtension) & ".inx")))
        End If

        Dim files() As String = Directory.GetFiles(Me.GetDVRCaptureFolder, outputFileNameNoExt & "(*).add")
        For Each f As String In files
            fileList.Add(New FileInfo(f))
        Next
        Return fileList

    End Function

    ''' <summary>
    ''' Marshals to the UI thread when needed, then hands the menu and error flag to the list view.
    ''' </summary>
    Private Sub SetListViewContextMenu(ByVal lv As DVRListView, ByVal m_contextMenu As System.Windows.Forms.ContextMenu, Optional ByVal transcodingError As Boolean = False)
        If (lv.InvokeRequired) Then
            lv.Invoke(New Action(Of DVRListView, System.Windows.Forms.ContextMenu, Boolean)(AddressOf SetListViewContextMenu), New Object() {lv, m_contextMenu, transcodingError})
        Else
            lv.SetContextMenu(m_contextMenu, transcodingError)
        End If
    End Sub

    ''' <summary>
    ''' Even positions get the alternate list colour and odd positions get white, so rows 0, 2, 4
    ''' are tinted.
    ''' </summary>
    Private Function GetDVRListAlternativeBackColor(ByVal lviIndex As Integer) As Drawing.Color
        If lviIndex Mod 2 = 0 Then
            Return CalbeVex.Instance().GetDVRBackColorListViewAlter()
        Else
            Return Drawing.Color.White
        End If
    End Function
    ''' <summary>
    ''' The same rule, read from the item's current Index, evaluated on the UI thread. A Nothing
    ''' result from Invoke becomes the default Color.
    ''' </summary>
    Private Function GetDVRListAlternativeBackColor(ByVal lv As ListView, ByVal lvi As ListViewItem) As Drawing.Color
        If (lv.InvokeRequired) Then
            Dim res As Object = lv.Invoke(New Func(Of ListView, ListViewItem, Drawing.Color)(AddressOf GetDVRListAlternativeBackColor), New Object() {lv, lvi})
            If (IsNothing(res)) Then
                Return Nothing
            Else
                Return res
            End If
        Else
            If lvi.Index Mod 2 = 0 Then
                Return CalbeVex.Instance().GetDVRBackColorListViewAlter()
            Else
                Return Drawing.Color.White
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds one warning line per blocking condition into warningMsg, which is reset first, and
    ''' returns True if any were found.
    ''' </summary>
    Private Function AreTunersBusy(ByVal checkTranscoding As Boolean, ByRef warningMsg As String) As Boolean
        Dim isCapturingDevice As Boolean = False
        Dim transcodingInProgress As Boolean = False
        Dim isScanningDVBT As Boolean = False
        Dim hasScheduledLVI As Boolean = False

        warningMsg = String.Empty

        Try
            For Each control As CDVRRecordControl In deviceControls
                ' Capturing tuners add a line each. Scanning DVBT ends the loop, so tuners after
                ' the scanning one are not checked for capture. A failure in this loop is logged
                ' and the remaining checks still run.
                If (control.IsTunerScheduleCapturing() OrElse control.IsTunerManualCapturing()) Then
                    isCapturingDevice = True
                    Dim csrName As String = ActionQueue.Instance(control.TunerFriendlyID).GetTunerDisplayName
                    warningMsg = warningMsg & String.Format("- Stop recording on {0} (tuner {1}).", csrName, CByte(control.TunerFriendlyID).ToString) & vbNewLine & vbNewLine
                ElseIf (control.IsTunerScanningDVBTChannel) Then
                    isScanningDVBT = True
                    warningMsg = warningMsg & String.Format("- Wait for {0} channel scanning to complete.", "Freeview (DVBT)") & vbNewLine & vbNewLine
                    Exit For
                End If
            Next
        Catch ex As Exception
            LogException(ex)
        End Try

        ' Transcoding counts as busy only when the caller asks for it.
        If checkTranscoding Then
            If Me.IsTranscoding Then
                transcodingInProgress = True
                warningMsg = warningMsg & "- Cancel importing videos into the ElvaRia Library." & vbNewLine & vbNewLine
            End If
        End If
        ' Any tuner with scheduled items in its list view also counts as busy.
        For Each control As CDVRRecordControl In Me.deviceControls
            If (control.scheduledItemListView.Items.Count > 0) Then
                hasScheduledLVI = True
                Dim csrName As String = ActionQueue.Instance(control.TunerFriendlyID).GetTunerDisplayName
                warningMsg = warningMsg & String.Format("- Remove scheduled items on {0} (tuner {1}).", csrName, CByte(control.TunerFriendlyID).ToString) & vbNewLine & vbNewLine
            End If
        Next

        If (isCapturingDevice OrElse isScanningDVBT OrElse transcodingInProgress OrElse hasScheduledLVI) Then
            Return True
        Else
            Return False
        End If

    End Function


    ''' <summary>
    ''' Tuner IDs 1 to 6 map to their own picture boxes. Any other ID falls back to tuner 1's boxes.
    ''' </summary>
    Private Function GetTunerIconControl(ByVal tunerFriendlyID As Byte, ByVal isActiveIcon As Boolean) As Control
        Select Case tunerFriendlyID
            Case 1
                Return If(isActiveIcon, Me.device1ActivePictureBox, Me.device1InActivePictureBox)

            Case 2
                Return If(isActiveIcon, Me.device2ActivePictureBox, Me.device2InActivePictureBox)

            Case 3
                Return If(isActiveIcon, Me.device3ActivePictureBox, Me.device3InActivePictureBox)

            Case 4
                Return If(isActiveIcon, Me.device4ActivePictureBox, Me.device4InActivePictureBox)

            Case 5
                Return If(isActiveIcon, Me.device5ActivePictureBox, Me.device5InActivePictureBox)

            Case 6
                Return If(isActiveIcon, Me.device6ActivePictureBox, Me.device6InActivePictureBox)
            Case Else
                Return If(isActiveIcon, Me.device1ActivePictureBox, Me.device1InActivePictureBox)
        End Select
    End Function

    ''' <summary>
    ''' IDs outside 1 to 6 change nothing.
    ''' </summary>
    Private Sub SetActiveTunerIconVisible(ByVal tunerFriendlyID As Byte, ByVal isActiveIcon As Boolean, ByVal visible As Boolean)
        Select Case tunerFriendlyID
            Case 1
                If isActiveIcon Then
                    Me.device1ActivePictureBox.Visible = visible
                Else
                    Me.device1InActivePictureBox.Visible = visible
                End If
            Case 2
                If isActiveIcon Then
                    Me.device2ActivePictureBox.Visible = visible
                Else
                    Me.device2InActivePictureBox.Visible = visible
                End If
            Case 3
                If isActiveIcon Then
                    Me.device3ActivePictureBox.Visible = visible
                Else
                    Me.device3InActivePictureBox.Visible = visible
                End If
            Case 4
                If isActiveIcon Then
                    Me.device4ActivePictureBox.Visible = visible
                Else
                    Me.device4InActivePictureBox.Visible = visible
                End If
            Case 5
                If isActiveIcon Then
                    Me.device5ActivePictureBox.Visible = visible
                Else
                    Me.device5InActivePictureBox.Visible = visible
                End If
            Case 6
                If isActiveIcon Then
                    Me.device6ActivePictureBox.Visible = visible
                Else
                    Me.device6InActivePictureBox.Visible = visible
                End If
        End Select
    End Sub
    Private Sub DisableTunerIcon(ByVal tunerFriendlyID As Byte)
        ' Both boxes are hidden, leaving no status icon for the tuner.
        Me.SetActiveTunerIconVisible(tunerFriendlyID, True, False)
        Me.SetActiveTunerIconVisible(tunerFriendlyID, False, False)
    End Sub
    Private Sub EnableActiveTunerIcon(ByVal tunerFriendlyID As Byte)
        ' The inactive box is hidden before the active one is shown, so the two are never visible
        ' together.
        Me.SetActiveTunerIconVisible(tunerFriendlyID, False, False)
        Me.SetActiveTunerIconVisible(tunerFriendlyID, True, True)
        Me.GetTunerIconControl(tunerFriendlyID, True).BringToFront()
    End Sub

    Private Sub EnableInActiveTunerIcon(ByVal tunerFriendlyID As Byte)
        ' The active box is hidden before the inactive one is shown.
        Me.SetActiveTunerIconVisible(tunerFriendlyID, True, False)
        Me.SetActiveTunerIconVisible(tunerFriendlyID, False, True)
        Me.GetTunerIconControl(tunerFriendlyID, True).BringToFront()
    End Sub
    ''' <summary>
    ''' Icons sit 40 pixels apart along the top, from x=240 for tuner 1 to x=440 for tuner 6. Other
    ''' IDs match no case and return the default Point (0, 0).
    ''' </summary>
    Private Function GetTunerIconPosition(ByVal tunerFriendlyID As Byte) As Point
        Select Case tunerFriendlyID
            Case 1
                Return New Point(240, 1)
            Case 2
                Return New Point(280, 1)
            Case 3
                Return New Point(320, 1)
            Case 4
                Return New Point(360, 1)
            Case 5
                Return New Point(400, 1)
            Case 6
                Return New Point(440, 1)
        End Select
    End Function

    ''' <summary>
    ''' Deletes leftovers whose names start with the "DVR_" prefix from
    ''' GetTempDVRTranscodingVideoName: .wmv files with any matching .srt, and .avi files. The first
    ''' exception stops the remaining deletions and is logged.
    ''' </summary>
    Private Sub RemoveAbortedTranscodingFiles()
        Try

            Dim dvrTranscodedFiles As String() = Directory.GetFiles(GetDVRCaptureFolder, "DVR_*.wmv")
            For Each f As String In dvrTranscodedFiles
                Dim targetW3VFile As New FileInfo(f)
                If (targetW3VFile.Exists) Then
                    targetW3VFile.Delete()
                End If

                ' Each subtitle is found by swapping the extension, so "DVR_show.wmv" pairs with
                ' "DVR_show.srt".
                Dim targetSRTFIle As New FileInfo(Path.ChangeExtension(targetW3VFile.FullName, ".srt"))
                If (targetSRTFIle.Exists) Then
                    targetSRTFIle.Delete()
                End If

            Next

            Dim dvrTranscodedAvi As String() = Directory.GetFiles(GetDVRCaptureFolder, "DVR_*.avi")
            For Each f As String In dvrTranscodedAvi
                Dim targetAVIFile As New FileInfo(f)
                If (targetAVIFile.Exists) Then
                    targetAVIFile.Delete()
                End If
            Next

        Catch ex As Exception
            LogException(ex)

        End Try

    End Sub
End Class
