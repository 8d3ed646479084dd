' Rebuilds the step 3 list from recording metadata on disk, runs the edit dialog for a step 2
' recording, and starts background optimisation of step 3 items. A recording goes from step 2
' through beginEditItemProcess, which shows the DirectShow editor, writes the returned queue item
' as metadata and adds it to step3ListView. populateOptimiseListView rebuilds the same list later
' from those ".ADD" files, and any orphaned metadata is deleted along the way.
' startOptimiseButton_Click either stops a running conversion or passes every step 3 item to
' beginOptimisationProcess, which stores the worker thread in th.
Imports System.IO
Imports System.Threading
Imports System.Data.SqlClient
Imports CaptureAndConvert.Utilities
Imports ElvaRia.CvControls
Imports CalbeVex
Imports System.Collections.Generic
Imports ElvaRia.Components.MediaEditor
Imports System.Windows.Forms
Imports ElvaRia.Components.DVRUtility
Imports CvLiveCaptionSync
Imports CaptureAndConvert
Imports ElvaRia.Base
Imports ElvaRia.Components.CommonFolder
Imports ElvaRia.Res
Imports System.Drawing
Imports OBLETRA

Partial Public Class CDVRMultipleCaptureDevices
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Clears and refills step3ListView, one item per ".ADD" metadata file in the DVR capture
    ''' folder, oldest first; the extension test ignores case.
    ''' </summary>
    Public Overloads Sub populateOptimiseListView()
        Try
            Me.step3ListView.Items.Clear()
            Me.step3ListView.SuspendLayout()
            Dim MetadataFiles() As String = Directory.GetFiles(GetDVRCaptureFolder())
            For Each MetadataFile As String In SortByCreationTime(Array.FindAll(MetadataFiles, Function(t) t.ToUpper.EndsWith(".ADD")))
                Try
                    If File.Exists(MetadataFile) Then
                        Dim pr As XmlDVROptimise = CalbeVex.CalbeVex.Instance().ReadXmlDVROptimise(New FileInfo(MetadataFile))
                        ' For tuner recordings the tuner ID comes from the second character of the
                        ' stored file name, so a name whose second character is "3" gives tuner 3;
                        ' a non-digit makes CByte throw, and the inner Catch skips that file.
                        ' External files always use 0.
                        Dim FriendlyID As Byte = If((pr.QueueItem.IsExternalFile), CByte(0), CByte(pr.QueueItem.Filename.Substring(1, 1)))
                        Dim fInfo As New FileInfo(pr.QueueItem.Filename)
                        If Not pr.QueueItem.IsExternalFile Then
                            ' Only the file name is kept from the stored path, and it is re-rooted
                            ' in that tuner's current capture directory.
                            fInfo = New FileInfo(Path.Combine(CaptureAndConvert.Utilities.DirectShowUtils.Instance.GetTunerCaptureDiretory(FriendlyID).FullName, fInfo.Name))
                        End If
                        Dim bDeleteMetadataFiles As Boolean = False
                        ' A missing video may be in the middle of transcoding under its temporary
                        ' name; only when neither file exists is the metadata treated as orphaned.
                        If Not fInfo.Exists Then
                            fInfo = New FileInfo(GetTempDVRTranscodingVideoName(fInfo.FullName))
                            If Not fInfo.Exists Then
                                bDeleteMetadataFiles = True
                            End If
                        End If

                        If bDeleteMetadataFiles Then
                            'Delete all XML files.
                            Try
                                ' Removes every metadata file tied to the recording, not just the
                                ' one being read, and then moves on to the next file without
                                ' adding an item.
                                Dim filelist As IList(Of FileInfo) = GetDVRMetadataFileList(pr.QueueItem.Filename, pr.QueueItem.IsExternalFile)
                                For Each meta As FileInfo In filelist

                                    If meta.Exists() Then
                                        meta.Delete()
                                    End If
                                Next
                            Catch ex As Exception
                                LogException(ex)
                            End Try
                            Continue For
                        End If
                        ' fInfo may point at the temporary transcoding file here, so the target
                        ' type is derived from whichever file was found.
                        Me.AddStep3Item(Me.step3ListView, New TunerOptimiseItem With {.Item = pr.QueueItem,
                                                                                    .TargetObjectType = GetTranscodedObjectType(fInfo.FullName),
                                                                                    .TunerFriendlyID = FriendlyID})
                    End If

                Catch ex As Exception
                    ' Logging per file keeps one unreadable metadata file from stopping the rest
                    ' of the list.
                    LogException(ex)
                End Try
            Next
            Me.step3ListView.ResumeLayout()

            SetListViewContextMenu(Me.step3ListView, Me.optimiseContextMenu, False)

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sorts the list in place in ascending creation time by exchange sort, then returns the same
    ''' list object, which here is the array from FindAll. Times 3,1,2 become 1,3,2 after the first
    ''' pass and 1,2,3 after the second. Any error is swallowed and the list comes back partly
    ''' sorted.
    ''' </summary>
    Private Function SortByCreationTime(ByVal files As IList(Of String)) As IList(Of String)
        Try
            Dim i As Integer = 0
            ' Without this guard an empty list would make the loop test i <> -1 and index past the
            ' end; one file skips the loop.
            If files.Count > 0 Then
                While i <> files.Count - 1
                    Dim j As Integer = i + 1
                    While j <> files.Count
                        Dim finfoi As New FileInfo(files(i))
                        Dim finfoj As New FileInfo(files(j))
                        If finfoi.CreationTime > finfoj.CreationTime Then
                            Dim temp As String = files(j)
                            files(j) = files(i)
                            files(i) = temp
                        End If
                        j += 1
                    End While
                    i += 1
                End While
            End If
        Catch ex As Exception

        End Try

        Return files
    End Function

    Private Sub startEditButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles startEditButton.Click
        ' An edit needs a step 2 recording to have been clicked first; the wait cursor covers the
        ' whole edit, dialog included.
        If IsNothing(lastClickedStep2LVI) Then
            MsgBox("Please select a recording from the left to edit", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
            Return
        End If
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
        beginEditItemProcess(lastClickedStep2LVI)
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub

    Private Function isSingleQuote(ByVal ch As Char) As Boolean
        If ch.Equals("'"c) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns 0 when the editor closes with OK and a step 3 item is added, and 1 when no OK result
    ''' comes back. That includes a missing file, a movie that fails to load, or the DirectShow
    ''' editor being switched off. It returns -1 after any exception, which is reported in a message
    ''' box. Every tuner is muted while the editor is open, and its earlier mute state is restored
    ''' afterwards.
    ''' </summary>
    Public Overloads Function beginEditItemProcess(ByVal selectedLVI As ListViewItem) As Integer

        Dim tunerMuteStatusList As List(Of Boolean) = Nothing
        Try
            'mute all tuner first, to avoid the audio pops
            tunerMuteStatusList = New List(Of Boolean)(deviceControls.Count)
            For Each recordControl As CDVRRecordControl In deviceControls
                tunerMuteStatusList.Add(recordControl.IsTunerMute)
                recordControl.SetTunerMute(True)
            Next

            Dim CVTVD As TunerScheduleItem = DirectCast(selectedLVI.Tag, TunerScheduleItem)
            Dim FileName As String = Path.Combine(CaptureAndConvert.Utilities.DirectShowUtils.Instance.GetTunerCaptureDiretory(CVTVD.tunerFriendlyID).FullName, CVTVD.m_tuner.OutputFile)
            Dim externalItem As Integer = If(CVTVD.m_tuner.IsExternalItem, 1, 0)

            Dim NewVideoTitle As String = String.Empty
            Dim MetadataFileIO As FileInfo = Nothing
            Dim cvProcCmd As XmlDVROptimise.QItem = Nothing
            Dim dvresult As DialogResult = Windows.Forms.DialogResult.None

            If File.Exists(FileName) Then
                Dim dsVideoEditform As VideoEditFormForDirectShow = Nothing
                If useDirectShowEditor Then
                    dsVideoEditform = New VideoEditFormForDirectShow(Me.LibraryDataPath, CVTVD.tunerFriendlyID, externalItem, False)

                    Try
                        Dim videoTitle As String = Path.GetFileNameWithoutExtension(FileName)
                        ' Titles are cut to their first 60 characters before being handed to the
                        ' editor.
                        If Not String.IsNullOrEmpty(videoTitle) AndAlso videoTitle.Length > 60 Then
                            dsVideoEditform.VideoTitle = videoTitle.Substring(0, 60)
                        Else
                            dsVideoEditform.VideoTitle = videoTitle
                        End If

                    Catch ex As Exception
                    End Try

                    Me.Cursor = System.Windows.Forms.Cursors.AppStarting
                    ' If LoadMovie fails the dialog is never shown, dvresult stays None, and the
                    ' method returns 1.
                    If dsVideoEditform.LoadMovie(FileName, externalItem, Nothing) Then
                        Me.Cursor = System.Windows.Forms.Cursors.Default
                        Try
                            dvresult = dsVideoEditform.ShowDialog
                        Catch ex As Exception
                        End Try

                        ' The title, metadata file and queue item are read before Dispose, because
                        ' they come from the form's properties.
                        NewVideoTitle = dsVideoEditform.VideoTitle
                        MetadataFileIO = dsVideoEditform.OutputAddXMLFileIO
                        cvProcCmd = dsVideoEditform.CVOptimiseQueue
                        dsVideoEditform.Dispose()
                        dsVideoEditform = Nothing
                    Else
                        Me.Cursor = System.Windows.Forms.Cursors.Default
                        dsVideoEditform.Dispose()
                        dsVideoEditform = Nothing
                    End If
                End If
                Me.BringToFront()

            Else
                Dim errMsg As String = String.Empty
                ' A temporary transcoding copy means the video is being converted, so the user
                ' gets a retry message instead of a not-found message.
                If File.Exists(GetTempDVRTranscodingVideoName(FileName)) Then
                    errMsg = "The ElvaRia Digital Video Recorder detected that the selected video is used by a video transcoding." & vbCrLf & vbCrLf & "Please edit the video in a few moments."
                Else
                    errMsg = "The ElvaRia Digital Video Recorder could not find selected video file:" & vbCrLf & vbCrLf & FileName
                End If

                MsgBox(errMsg, MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
            End If


            'restore the original volume of all tuners
            For Each recordControl As CDVRRecordControl In deviceControls
                ' Mute states are restored before the result is handled, so they are back whether
                ' or not the edit was accepted.
                recordControl.SetTunerMute(tunerMuteStatusList(deviceControls.IndexOf(recordControl)))
            Next

            If dvresult = DialogResult.OK Then
                ' External items take the title typed in the editor; tuner recordings get their
                ' text from the action queue entry for the output file.
                If CVTVD.m_tuner.IsExternalItem Then
                    CVTVD.m_tuner.Title = NewVideoTitle
                    selectedLVI.Text = CVTVD.m_tuner.GetDVRStep2VideoDescription
                Else
                    selectedLVI.Text = ActionQueue.Instance(CVTVD.tunerFriendlyID).GetActionItem(CVTVD.m_tuner.OutputFile).GetDVRStep2VideoDescription
                End If


                Me.step2ListView.Refresh()

                Dim cboitem As TunerComboBoxItem = Nothing
                ' With no device controls there is no channel lookup, so a placeholder combo item
                ' is used instead.
                If deviceControls Is Nothing OrElse deviceControls.Count = 0 Then
                    cboitem = New TunerComboBoxItem(1, Nothing)
                Else
                    ' The channel is found through the first device control from the recording's
                    ' frequency, ONID, TSID, SID and action, and it may come back as Nothing.
                    cboitem = deviceControls(0).GetDVBChannel(0, CVTVD.m_tuner.Frequency, CVTVD.m_tuner.ONID, CVTVD.m_tuner.TSID, CVTVD.m_tuner.SID, CVTVD.m_tuner.Action)
                End If

                Dim CIL_image As Image = If(IsNothing(cboitem), TunerComboBoxItem.GetPlaceHolderIcon, cboitem.GetIcon_ListView)
                ' External files with a channel item use the external-file icon, whatever the
                ' channel icon was.
                If CVTVD.m_tuner.IsExternalItem AndAlso Not IsNothing(cboitem) Then
                    CIL_image = cboitem.GetIcon_ListView_ExternalFile
                End If

                Dim cil_imageresource As String = If(IsNothing(cboitem), TunerComboBoxItem.GetPlaceHolderIconResource, cboitem.ChannelIconResource)
                ' Keeps the resource name before the first "__", so "abc__large" gives "abc". A
                ' name without "__" makes Substring throw, which the Catch below reports, and the
                ' method returns -1.
                cvProcCmd.IconResource = cil_imageresource.Substring(0, cil_imageresource.IndexOf("__"))



                ' The metadata is written before the list item is added, so a later
                ' populateOptimiseListView finds the same item on disk.
                CalbeVex.Instance.WriteXmlDVROptimise(MetadataFileIO, New XmlDVROptimise With {.QueueItem = cvProcCmd})
                Me.AddStep3Item(Me.step3ListView, New TunerOptimiseItem With {.Item = cvProcCmd,
                                                                               .TargetObjectType = GetTranscodedObjectType(FileName),
                                                                               .TunerFriendlyID = CVTVD.tunerFriendlyID})
                Return 0
            Else
                ' A cancelled edit of an external video also removes that video from step 2.
                If Me.IsExternalVideo Then
                    Me.RemoveStep2Item(DirectCast(selectedLVI.Tag, TunerScheduleItem), False, True)
                End If
                Return 1
            End If
        Catch ex As Exception
            'restore the original volume of all tuners muted so far
            If tunerMuteStatusList IsNot Nothing Then
                ' Only the tuners muted before the exception are in the list, so the loop runs to
                ' its count and not to the size of deviceControls.
                For i As Integer = 0 To tunerMuteStatusList.Count - 1
                    deviceControls(i).SetTunerMute(tunerMuteStatusList(i))
                Next
            End If
            MsgBox("The ElvaRia Digital Video Recorder could not start to edit current video file." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
        End Try
        Return -1
    End Function

    Private Sub startOptimiseButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles startOptimiseButton.Click
        ' The same button starts optimisation when idle and stops the converter while transcoding.
        If Not IsTranscoding() Then
            ' Warns only when step 3 has no items at all; otherwise every item is queued, whatever
            ' is selected.
            If step3ListView.SelectedItems.Count < 1 AndAlso step3ListView.Items.Count = 0 Then
                MsgBox("There are currently no edited recordings to be added to ElvaRia Publisher.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
                Return
            End If
            ' The list of items is kept in TranscodingList before being passed on.
            TranscodingList = New List(Of TunerOptimiseItem)(step3ListView.GetStep3VideoIDList_All)
            beginOptimisationProcess(TranscodingList)
        Else
            StopConverter()
        End If
    End Sub

    Public Overloads Sub beginOptimisationProcess(ByVal lvi As DVRListView)
        ' Queues only the last item in the given list view, such as one just added, and throws
        ' when the list is empty.
        Dim toi As TunerOptimiseItem = CType(lvi.Items(lvi.Items.Count - 1).Tag, TunerOptimiseItem)
        beginOptimisationProcess(New List(Of TunerOptimiseItem)() From {toi})
    End Sub

    ''' <summary>
    ''' Real optimisation process
    ''' </summary>
    ''' <param name="videoToImportList"></param>
    Public Overloads Sub beginOptimisationProcess(ByVal videoToImportList As IList(Of TunerOptimiseItem))
        'new method of checking free space
        If DisplayLowSpaceWarningMessage() Then
            Return
        End If
        ' Icon reset and optimisation run on separate lowest-priority threads, so their order is
        ' not fixed.
        Dim resetThread As Thread = CaptureAndConvert.Utilities.ThreadFactory.CreateThread(New ThreadStart(AddressOf ResetStep3Icons))
        resetThread.Priority = ThreadPriority.Lowest
        resetThread.Start()
        ' The optimisation thread is kept in th so it can be reached later, and the list object is
        ' passed to it as given.
        th = CaptureAndConvert.Utilities.ThreadFactory.CreateThread(New ParameterizedThreadStart(AddressOf OptimiseVideo))
        th.Priority = ThreadPriority.Lowest
        th.Name = "OptimiseVideo Thread"
        th.Start(videoToImportList)
    End Sub

#Region "Converstion Ended Notification"
    Private Sub ConversionTimeChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim cte As ElvaRia.Components.MediaEditor.ProgressTimeEvaluator = DirectCast(sender, ElvaRia.Components.MediaEditor.ProgressTimeEvaluator)
        ' Shows the remaining time as hh:mm:ss from its Hours, Minutes and Seconds parts, so 1 h 2
        ' min 3 s reads 01:02:03 and whole days are dropped.
        CalbeVex.Instance.UpdateComponentText(encodingTimeRemainingValueLabel, String.Format("{0:00}:{1:00}:{2:00}", cte.TimeRemain.Hours, cte.TimeRemain.Minutes, cte.TimeRemain.Seconds))
    End Sub
#End Region

    ''' <summary>
    ''' Get listview item by given TunerOptimiseItem. Variant with Invoke()
    ''' </summary>
    ''' <param name="step3Item"></param>
    Private Overloads Function GetStep3LVI(ByVal step3Item As TunerOptimiseItem) As ListViewItem
        ' When called from a worker thread the call is sent back to the UI thread through Invoke,
        ' which runs this same method there.
        If step3ListView.InvokeRequired() Then
            Return DirectCast(step3ListView.Invoke(New Func(Of TunerOptimiseItem, ListViewItem)(AddressOf GetStep3LVI), New Object() {step3Item}), ListViewItem)
        End If
        For Each lvi As ListViewItem In step3ListView.Items
            ' Items are matched by the Equals of TunerOptimiseItem on each item's Tag, and the
            ' first match wins.
            If DirectCast(lvi.Tag, TunerOptimiseItem).Equals(step3Item) Then
                Return lvi
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Get listview item by given TunerOptimiseItem
    ''' </summary>
    ''' <param name="step3Item"></param>
    Private Overloads Function GetStep2LVI(ByVal step3Item As TunerOptimiseItem) As ListViewItem
        ' Unlike GetStep3LVI this does not marshal to the UI thread, so callers must already be on
        ' it. A step 2 item matches when its tuner output file equals the step 3 item's Filename
        ' exactly.
        For Each lvi As ListViewItem In step2ListView.Items
            If DirectCast(lvi.Tag, TunerScheduleItem).m_tuner.OutputFile.Equals(step3Item.Item.Filename) Then
                Return lvi
            End If
        Next
        Return Nothing
    End Function


End Class
