' Maintains the recorder form's step 2 list (recordings and imported videos waiting to be edited)
' and step 3 list (items queued for optimisation), keeping each list consistent with the per-tuner
' action queues and the .edit and .add XML files in the capture folder. populateStep2ListView
' rebuilds step 2 from those queues and files, deleting entries whose videos are gone.
' addVideoFileToEditQueue adds one imported video and can start an MPEG index build on a worker
' thread. RemoveStep2Item first stops any running conversion of the file and removes its step 3
' rows, and only then deletes files. Step 3 status icons are updated on the UI thread.
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices
Imports System.Timers
Imports System.Threading
Imports System.IO
Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities
Imports CaptureAndConvert.Constants
Imports CaptureAndConvert.FileSystemEntityType
Imports OBLETRA
Imports CalbeVex
Imports System.Text.RegularExpressions
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.MediaEditor.VideoConversion
Imports ElvaRia.Components.MediaEditor.Compression

Imports ElvaRia.Upload.Components
Imports ElvaRia.Components.DVRUtility.UploadUtility
Imports ElvaRia.Components.Configuration

Partial Public Class CDVRMultipleCaptureDevices
    Inherits Form

#Region "Fields"

#End Region

#Region "Step2and3ListView"

#Region "step 2"

    ''' <summary>
    ''' Removes one step 2 entry and, when deleteRecordedFile is true, its video. The steps run in a
    ''' fixed order: stop any conversion reading the file, drop the matching step 3 rows (which
    ''' deletes their .add files), delete files on disk, then update the action queue and the list
    ''' view. When refresh is true, the entry must be in step2ListView under the key OutputFile,
    ''' because its index is read with Find(...)(0).
    ''' </summary>
    Private Sub RemoveStep2Item(ByVal itemID As TunerScheduleItem _
                                , ByVal refresh As Boolean, Optional ByVal deleteRecordedFile As Boolean = True)

        ' Scans the transcoding list for this file so an active converter can be stopped before
        ' its input file is deleted below.
        If Not IsNothing(Me.TranscodingList) Then
            For Each tuner As TunerOptimiseItem In Me.TranscodingList
                If tuner.Item.Filename.Equals(itemID.m_tuner.OutputFile) Then
                    Dim targetFile As String
                    If tuner.Item.IsExternalFile Then
                        targetFile = tuner.Item.Filename
                    Else
                        ' For recordings the converter reads a copy prefixed with "DVR_" in the
                        ' tuner's capture directory, so that path is built to compare with
                        ' converter.InputFile. External files are compared by their stored full
                        ' path.
                        targetFile = Path.Combine(DirectShowUtils.Instance.GetTunerCaptureDiretory(tuner.TunerFriendlyID).FullName, "DVR_" & tuner.Item.Filename)
                    End If
                    If Not IsNothing(converter) AndAlso targetFile.Equals(converter.InputFile) Then
                        converter.Stop()
                        ' Gives the stopped converter two seconds to release the input file before
                        ' the deletes further down.
                        Threading.Thread.Sleep(2000)
                    End If
                End If
            Next
        End If

        ' Matching rows are collected first and removed in a second loop, so step3ListView.Items
        ' is not changed while it is being enumerated.
        Dim entryToRemove As New List(Of ListViewItem)
        For Each lvItem As ListViewItem In Me.step3ListView.Items
            If CType(lvItem.Tag, TunerOptimiseItem).Item.Filename.Equals(itemID.m_tuner.OutputFile) Then
                entryToRemove.Add(lvItem)
            End If
        Next

        For Each lvItem As ListViewItem In entryToRemove
            RemoveStep3Item(lvItem, True)
        Next

        step2ListView.SuspendLayout()

        Dim title As String = Path.GetFileNameWithoutExtension(itemID.m_tuner.OutputFile)

        Dim files As New List(Of FileInfo)
        ' When deleteRecordedFile is false, the video is kept but the metadata files added below
        ' are still deleted.
        If deleteRecordedFile Then
            If Not itemID.m_tuner.IsExternalItem Then
                files.Add(New FileInfo(Path.Combine(DirectShowUtils.Instance.GetTunerCaptureDiretory(itemID.tunerFriendlyID).FullName, itemID.m_tuner.OutputFile)))
            Else
                ' An external video is deleted only if it sits in the "Legacy" folder, where
                ' populateStep2ListView moves stray recordings. Imported files elsewhere are never
                ' deleted. Its .srt subtitle file goes with it.
                If Path.GetFileName(Path.GetDirectoryName(itemID.m_tuner.OutputFile)).Equals("Legacy") Then
                    files.Add(New FileInfo(itemID.m_tuner.OutputFile))
                    files.Add(New FileInfo(Path.ChangeExtension(itemID.m_tuner.OutputFile, FILE_EXTENSION_SRT)))
                End If
            End If
        End If
        files.AddRange(GetDVRMetadataFileList(itemID.m_tuner.OutputFile, itemID.m_tuner.IsExternalItem))

        For Each file As FileInfo In files
            If file.Exists Then
                file.Delete()
            End If
        Next

        ' Removes the Legacy folder once its last file has been deleted, so it only exists while
        ' it holds moved recordings.
        Dim legacyFolder As New DirectoryInfo(Path.Combine(GetDVRCaptureFolder, "Legacy"))
        If legacyFolder.Exists AndAlso legacyFolder.GetFiles.Length = 0 Then
            legacyFolder.Delete()
        End If

        Dim idx As Integer = 0
        If refresh Then
            ' The index is taken before the row is removed so the back colours can be recomputed
            ' from that position onward.
            idx = Me.step2ListView.Items.Find(itemID.m_tuner.OutputFile, False)(0).Index
        End If

        'remove from queue
        Dim success As Boolean = False
        ' External items are not in any action queue, so they count as removed. Recordings are
        ' either removed from their tuner's queue or set back to the TunerEdit state when the file
        ' is kept.
        If itemID.m_tuner.IsExternalItem Then
            success = True
        Else
            If deleteRecordedFile Then
                success = ActionQueue.Instance(itemID.tunerFriendlyID).RemoveActionItem(itemID.m_tuner)
            Else
                success = ActionQueue.Instance(itemID.tunerFriendlyID).UpdateActionItem(itemID.m_tuner, TunerWorkStates.TunerEdit)
            End If
        End If

        'remove from step2 listview
        Dim foundlvi As ListViewItem() = Me.step2ListView.Items.Find(itemID.m_tuner.OutputFile, False)

        ' The list row is removed only when the queue update succeeded and the row was found. A
        ' failed queue update leaves the row visible.
        success = success And Not IsNothing(foundlvi) AndAlso foundlvi.Count > 0
        If success Then
            For Each lvi As ListViewItem In foundlvi
                Me.step2ListView.Items.Remove(lvi)
            Next
        End If

        ' With no items left, the plain empty-state menu replaces the edit menu strip. One menu is
        ' always cleared so only one menu is active.
        If step2ListView.Items.Count = 0 Then
            step2ListView.ContextMenuStrip = Nothing
            step2ListView.ContextMenu = emptyEditContextMenu
        Else
            step2ListView.ContextMenu = Nothing
            step2ListView.ContextMenuStrip = editContextMenu
        End If

        If refresh Then
            UpdateListViewBackColor(Me.step2ListView, idx)
        End If

        ' Clearing and then reapplying the highlight moves it onto whichever row remains selected
        ' after the removal.
        UnHighlightStep2LVI()
        HighlightStep2LVI()

        step2ListView.ResumeLayout()
        Me.step2ListView.Refresh()

    End Sub

    ''' <summary>
    ''' search the local capture folder and determine whether or not a video file has been locally referenced
    ''' </summary>
    ''' <param name="filename">queried video file</param>
    ''' <param name="refExtension">reference file extension, e.g. ".add" implies queried file is referenced in optimisation; ".edit" implies queried file is referenced in step 2 imports or as an external file</param>
    ''' <returns>true if local referenced; false, otherwise</returns>
    Private Function IsLocallyReferenced(ByVal filename As String, ByVal refExtension As String) As Boolean
        ' Only files whose path ends with refExtension are parsed. The match is case-sensitive on
        ' the extension but case-insensitive on the stored file name.
        Dim arr As New ArrayList
        Dim afiles As String() = Directory.GetFiles(GetDVRCaptureFolder)
        Dim diskFiles As New ArrayList
        For Each i As String In afiles
            If i.EndsWith(refExtension) Then
                diskFiles.Add(i)
            End If
        Next
        For Each j As String In diskFiles
            Dim ex As XmlDVROptimise
            Try

                Dim fi As New FileInfo(j)

                If fi.Extension = refExtension Then
                    ex = CalbeVex.Instance.ReadXmlDVROptimise(fi)
                    If Not IsNothing(ex) Then
                        If ex.QueueItem.Filename.ToLower.Equals(filename.ToLower) Then
                            Return True
                        End If
                    End If
                End If

            Catch x As Exception
                ' A file that cannot be read or parsed is logged and skipped, so one bad file does
                ' not stop the search.
                LogException(x)
            End Try
        Next

        Return False
    End Function

    ''' <summary>
    ''' Removes one step 3 row and deletes that item's .add file named by its ID. The call is
    ''' marshalled onto the list view's UI thread when needed, so worker threads can call it
    ''' directly.
    ''' </summary>
    Sub RemoveStep3Item(ByVal lvi As ListViewItem, ByVal updateBackColor As Boolean)

        If step3ListView.InvokeRequired Then
            step3ListView.Invoke(New Action(Of ListViewItem, Boolean)(AddressOf RemoveStep3Item), New Object() {lvi, updateBackColor})
            Exit Sub
        End If

        Try

            ' A Nothing row is ignored without touching the list or the disk.
            If IsNothing(lvi) Then Exit Sub

            step3ListView.SuspendLayout()

            lvi.Remove()

            'eg. remove item 3 and item 6, then this will assert that item 4, 5 all change their backgroud color
            If updateBackColor Then
                UpdateListViewBackColor(step3ListView, step3ListView.Items.IndexOf(lvi))
            End If

            ' Resets the step 3 context menu now that the row count has changed.
            SetListViewContextMenu(step3ListView, optimiseContextMenu, False)

            step3ListView.ResumeLayout()

            Dim o As TunerOptimiseItem = CType(lvi.Tag, TunerOptimiseItem)
            'touch a DVROptimise file
            Dim f As New FileInfo(Path.Combine(GetDVRCaptureFolder, o.Item.ID & ".add"))

            If Not f.Exists Then
                ' A missing .add file is logged, not treated as an error. The row has already been
                ' removed at this point.
                Log("Could not find " & f.FullName)
                Exit Sub
            End If

            ' Adds the Normal attribute before deleting the file.
            f.Attributes = f.Attributes Or FileAttributes.Normal

            f.Delete()
        Catch x As Exception
            LogException(x)
        End Try
    End Sub

    ''' <summary>
    ''' Sorts the array in place by the "StartTime" column and returns the same array, using a
    ''' bubble sort. Each pass moves the latest time to the end, and n shrinks so later passes skip
    ''' the sorted tail. For example, 10:00, 08:00, 09:00 becomes 08:00, 09:00, 10:00 after the
    ''' first pass. Times are parsed with DateTime.Parse under the current culture.
    ''' </summary>
    Private Function returnSortedByStartTime(ByVal inputDataRows As DataRow()) As DataRow()
        Dim n As Integer
        n = inputDataRows.Length

        For i As Integer = 0 To n - 1
            For j As Integer = 0 To n - 2

                ' The inner bound n - 2 is evaluated again each time the inner loop starts, so the
                ' decrement of n on the outer loop shortens every following pass.
                Dim time1 As DateTime = DateTime.Parse(CType(inputDataRows(j).Item("StartTime"), String))
                Dim time2 As DateTime = DateTime.Parse(CType(inputDataRows(j + 1).Item("StartTime"), String))

                If (DateTime.Compare(time1, time2) > 0) Then
                    Dim temporaryDataRow As DataRow = inputDataRows(j)
                    inputDataRows(j) = inputDataRows(j + 1)
                    inputDataRows(j + 1) = temporaryDataRow
                End If
            Next
            n = n - 1
        Next

        Return inputDataRows
    End Function

    ''' <summary>
    ''' Imports a video into step 2 by writing an .edit file, named after the video's base name, and
    ''' adding a list entry under tuner 1. Returns False after a duplicate warning or after a logged
    ''' exception. When showError is false, an existing .edit file is silently overwritten.
    ''' </summary>
    Public Function addVideoFileToEditQueue(ByVal source As String _
                                            , ByVal filename As String _
                                            , ByVal title As String _
                                            , ByVal isLocal As Boolean _
                                            , ByVal showError As Boolean _
                                            , ByVal broadcastDate As Date _
                                            , Optional ByVal buildIndex As Boolean = True) As Boolean
        Try

            ' The ID is the file name without extension. For example, "C:\v\show.mpg" gives ID
            ' "show" and the .edit file "show.edit" in the capture folder.
            Dim id As String = Path.GetFileNameWithoutExtension(filename)
            Dim editFile As String = Path.Combine(GetDVRCaptureFolder, id.ToString & ".edit")
            If File.Exists(editFile) And showError Then
                Dim msg As String = "ElvaRia Digital Video Recorder detected the same video file has existed already."
                If Not Me.Visible Then
                    ' When the form is hidden, the message adds a hint to open the recorder.
                    msg = String.Format("{0}{1}{1}You can open the recorder to review this file.", msg, vbNewLine)
                End If
                MessageBox.Show(Me, msg, "ElvaRia Digital Video Recorder", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If

            Dim videoFile As New FileInfo(filename)

            'write out the .edit file here, otherwise it will get deleted
            Dim ex As New XmlDVRExternal With _
             {.QueueItem = New XmlDVRExternal.QItem With {.Filename = If(isLocal, videoFile.Name, videoFile.FullName), _
                                                            .ID = id, _
                                                            .SourceName = source, _
                                                            .SourceType = If(isLocal, "0", "1"), _
                                                            .Title = title & " - " & source _
                                                            }}
            CalbeVex.Instance.WriteXmlDVRExternal(New FileInfo(editFile), ex)

            'add the item to the list and write out the tuner file 
            Dim ts As New TunerScheduleItem With _
                    {.m_tuner = New TunerConfig.Tuner With {.Action = TunerActions.IGNORE_ACTION, _
                                                            .OutputFile = filename _
                                                            }, _
                    .tunerFriendlyID = 1 _
                    }

            AddStep2Item(Me.step2ListView, ts)

            ' Only MPEG files get an index, and the build runs in the background so this method
            ' returns at once.
            If buildIndex AndAlso MpegHelper.IsMpegFile(filename) Then
                BeginBuildIndex(filename)
            End If

            Return True

        Catch x As Exception
            Log("Encountered an exception in addVideoFileToEditQueue." & vbNewLine & x.ToString)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Disables the build controls and then runs BuildIndexCore on a lowest-priority thread,
    ''' passing the file name as the thread's parameter. EndBuildIndex enables the controls again.
    ''' </summary>
    Private Sub BeginBuildIndex(ByVal filename As String)
        Me.SetBuildControlEnable(False)
        Dim indexBuilderThread As New Thread(AddressOf BuildIndexCore)
        indexBuilderThread.Priority = ThreadPriority.Lowest
        indexBuilderThread.Start(filename)
    End Sub

    Private Sub BuildIndexCore(ByVal filename As Object)
        Try
            ' _indexBuildStatus is shared with EndBuildIndex on the UI thread. It is cleared here
            ' so an earlier failure is not reported again.
            _indexBuildStatus = Nothing
            Dim indexBuilder As New MpegIndexBuilder(CStr(filename), GetDVRCaptureFolder())
            ' The builder receives its status-bar and progress-bar reporting as services in a
            ' ServiceContainer, bound to the optimisation label and progress bar.
            Dim services As New System.ComponentModel.Design.ServiceContainer
            Dim statusService As New LabelStatusBarService(Me.optimisationStatusLabel)
            services.AddService(GetType(IStatusBarService), statusService)
            Dim monitor As New ProgressBarMonitor(Me.optimiseProgressBar)
            services.AddService(GetType(IProgressMonitor), monitor)
            indexBuilder.Run(services)
        Catch ex As Exception
            ' Only the exception message is kept, and EndBuildIndex shows it.
            _indexBuildStatus = ex.Message
        Finally
            ' The Finally block always marshals EndBuildIndex to the UI thread, so the controls
            ' are enabled again whether the build succeeded or failed.
            CalbeVex.Instance.UIThreadInvoke(Me, New Action(AddressOf Me.EndBuildIndex))
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after every index build. It resets the progress bar to 0 and the label
    ''' to "Ready...", then shows any stored error.
    ''' </summary>
    Private Sub EndBuildIndex()
        Me.SetBuildControlEnable(True)
        CalbeVex.Instance.UpdateFormProgressBarValue(Me.optimiseProgressBar, 0)
        UpdateComponentText(Me.optimisationStatusLabel, "Ready...")
        If _indexBuildStatus IsNot Nothing Then
            MessageBox.Show("An error occurs whilst building index for mpeg file: " + _indexBuildStatus, "ElvaRia Digital Video Recorder", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If
    End Sub

    ''' <summary>
    ''' Synchronized locks the form instance for the whole call, so overlapping refreshes run one
    ''' after another. The method runs maintenance, then lists each enabled tuner's captured
    ''' recordings, then lists the imported .edit entries.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)> _
    Private Sub populateStep2ListView()
        Try
            ' Maintenance failures are logged by this inner Try, and the list is still rebuilt
            ' after it.
            Try

                'call out to static maintanence methods
                'prior to dvr startup reconcile all orphan video files in the local capture directory(no edit file exists)
                CheckOrphanVideoFiles(FILE_EXTENSION_DVRMS)
                CheckOrphanVideoFiles(FILE_EXTENSION_WTV)
                CheckOrphanVideoFiles(FILE_EXTENSION_WMV)
                CheckOrphanVideoFiles(FILE_EXTENSION_AVI)
                CheckOrphanVideoFiles(FILE_EXTENSION_MPG)
                'also check to remove any orphan srt files
                CheckOrphanSRTFiles()
                'check to remove any orphan chapterization file
                CheckOrphanChapterizationFiles()

                'touch and update any .edit files pointing to files in the (recording directory eg if the machine has crashed during recording and now they are in the base local capture directory) 
                'this will update the .edit index files so we can point them to the correct location
                Dim editFiles As String() = Directory.GetFiles(GetDVRCaptureFolder, "*.edit")

                ' A non-external .edit entry whose video lies directly in the capture folder is
                ' moved to the Legacy subfolder along with its .srt. Its .edit file is then
                ' rewritten as an external item with the full path, and so is any matching .add
                ' file. RemoveStep2Item relies on this folder name when it decides to delete
                ' external videos.
                For Each editfile In editFiles
                    Dim ex As XmlDVRExternal = CalbeVex.Instance.ReadXmlDVRExternal(New FileInfo(editfile))
                    If Not IsNothing(ex) AndAlso Not ex.QueueItem.IsExternalFile() Then
                        Dim tunerFriendlyID As Byte = ex.QueueItem.GetTunerFriendlyID()

                        Dim orfile As New FileInfo(Path.Combine(GetDVRCaptureFolder, ex.QueueItem.Filename))
                        If orfile.Exists Then
                            'move any .srt files as well
                            Dim legacyFolder As New DirectoryInfo(Path.Combine(GetDVRCaptureFolder, "Legacy"))
                            Dim subFile As New FileInfo(Path.ChangeExtension(orfile.FullName, FILE_EXTENSION_SRT))
                            If Not legacyFolder.Exists Then
                                legacyFolder.Create()
                            End If
                            orfile.MoveTo(Path.Combine(legacyFolder.FullName, orfile.Name))
                            If subFile.Exists Then
                                subFile.MoveTo(Path.Combine(legacyFolder.FullName, subFile.Name))
                            End If

                            ' A new XmlDVRExternal is built around the same QueueItem, with
                            ' SourceType "1" and the new full path, before it is written back.
                            Dim x As New XmlDVRExternal With {.QueueItem = ex.QueueItem}
                            ex = x
                            ex.QueueItem.SourceType = "1"
                            ex.QueueItem.Filename = orfile.FullName
                            CalbeVex.Instance.WriteXmlDVRExternal(New FileInfo(editfile), ex)

                            'after touching this dvrexternal file also touch the associated .add file (if one exists)
                            Dim addfiles As String() = Directory.GetFiles(GetDVRCaptureFolder, Path.GetFileNameWithoutExtension(orfile.FullName) & ".add")
                            ' The pattern is the exact base name plus ".add", so at most the one
                            ' matching optimisation file is rewritten to the moved path.
                            For Each addfile In addfiles
                                Dim dvrOptimiseEx As XmlDVROptimise = CalbeVex.Instance.ReadXmlDVROptimise(New FileInfo(addfile))
                                dvrOptimiseEx.QueueItem.Filename = orfile.FullName
                                dvrOptimiseEx.QueueItem.SourceType = "1"
                                CalbeVex.Instance.WriteXmlDVROptimise(New FileInfo(addfile), dvrOptimiseEx)
                            Next

                        End If
                    End If
                Next

            Catch x As Exception
                LogException(x)
            End Try

            step2ListView.SuspendLayout()

            step2ListView.Items.Clear()
            ' The last-clicked row is cleared because every row it could point to has just been
            ' removed.
            Me.lastClickedStep2LVI = Nothing

            If Not IsNothing(allDevices) Then
                For Each x As KeyValuePair(Of XmlDVRTunerAction, Boolean) In allDevices

                    ' Devices whose dictionary value is False are skipped.
                    If Not x.Value Then Continue For

                    Dim tunerFriendlyID As Byte = x.Key.TunerFriendlyID

                    Dim actionList As IList(Of TunerConfig.Tuner) = ActionQueue.Instance(tunerFriendlyID).GetCapturedItems

                    Dim filesToBeDeleted As New List(Of FileInfo)
                    Dim tunersToBeDeleted As New List(Of TunerConfig.Tuner)
                    Dim availableList As New List(Of String)

                    For Each tuner As TunerConfig.Tuner In actionList
                        ' A recording counts as present when its OutputFile exists in the tuner's
                        ' capture directory. Missing recordings have their metadata files and
                        ' queue entries removed below.
                        Dim outputFile As New FileInfo(Path.Combine(DirectShowUtils.Instance.GetTunerCaptureDiretory(tunerFriendlyID).FullName, tuner.OutputFile))

                        'determine if the output file exists (for situations where it's been deleted prior to antcipated end of recording)
                        If outputFile.Exists Then
                            'file exists

                            'add to the available list
                            If Not tuner.IsTunerRecordingDeleted Then
                                ' Existing recordings that are flagged as deleted are kept in the
                                ' queue but are neither listed nor protected from the cleanup of
                                ' old .wtv files below.
                                availableList.Add(tuner.OutputFile)

                                AddStep2Item(Me.step2ListView, New TunerScheduleItem With {.m_tuner = tuner, .tunerFriendlyID = tunerFriendlyID})
                            End If
                        Else
                            'file does not exist, delete associated dvr metadata files
                            filesToBeDeleted.AddRange(GetDVRMetadataFileList(tuner.OutputFile, False))

                            'add tunerItem to tunersToBeDeleted list
                            tunersToBeDeleted.Add(tuner)
                        End If
                    Next

                    'remove old entries that are no longer connected
                    If tunersToBeDeleted.Count > 0 Then
                        ' Queue entries are removed in one batch after the enumeration of
                        ' actionList has finished.
                        ActionQueue.Instance(tunerFriendlyID).RemoveActionItems(tunersToBeDeleted)
                    End If

                    'delete all dvr metadata files in filesToBeDeleted list
                    For Each delFile As FileInfo In filesToBeDeleted
                        If delFile.Exists Then delFile.Delete()
                    Next

                    'check for files created by the taskscheduler/tv service if a user hasn't conducted a recording manually for a long period of time
                    'delete files if they are older than 6 hours
                    Dim fileList As FileInfo() = DirectShowUtils.Instance.GetTunerCaptureDiretory(tunerFriendlyID).GetFiles("*.wtv", SearchOption.TopDirectoryOnly)
                    ' A .wtv file not named by any listed recording is deleted, with its .srt,
                    ' once it is older than 21600 seconds (6 hours). For example, a file created 7
                    ' hours ago is 25200 seconds old and is deleted.
                    For Each fileitem As FileInfo In fileList
                        If Not availableList.Contains(fileitem.Name) Then
                            Dim span As TimeSpan = New TimeSpan(Now.Ticks - fileitem.CreationTime.Ticks)
                            If span.TotalSeconds > 21600 Then
                                Dim srtFile As New FileInfo(Path.ChangeExtension(fileitem.FullName, ".srt"))
                                'delete the associated file and srt
                                Log("Deleted .wtv file: " & fileitem.FullName)
                                fileitem.Delete()
                                If srtFile.Exists Then
                                    Log("Deleted .srt file: " & srtFile.FullName)
                                    srtFile.Delete()
                                End If
                            End If
                        End If
                    Next

                Next
            End If

            'add any files in .edit where a file(s) does not appear in, nor in the process of begin recorded

            Dim externalEditFiles As String() = Directory.GetFiles(GetDVRCaptureFolder, "*.edit")

            ' Each readable .edit file whose stored Filename exists becomes a step 2 entry under
            ' tuner 1. The entry's title is the caption from the ID's chapterization.xml, or empty
            ' when there is none. Otherwise the metadata files listed for that entry are deleted.
            For Each editFile In externalEditFiles
                Dim exter As XmlDVRExternal = CalbeVex.Instance.ReadXmlDVRExternal(New FileInfo(editFile))
                If Not IsNothing(exter) Then
                    If (File.Exists(exter.QueueItem.Filename)) Then
                        Dim minfo As ElvaRia.Components.MediaEditor.MediaInfo = VideoEditFormForDirectShow.GetMediaInfo(Path.Combine(GetDVRCaptureFolder, exter.QueueItem.ID & ".chapterization.xml"))
                        Dim ts As New TunerScheduleItem With {.m_tuner = New TunerConfig.Tuner With {.Action = TunerActions.IGNORE_ACTION _
                                                                                                     , .Title = If(IsNothing(minfo), String.Empty, minfo.Caption) _
                                                                                                     , .OutputFile = exter.QueueItem.Filename _
                                                                                                     }, _
                        .tunerFriendlyID = 1}

                        AddStep2Item(Me.step2ListView, ts)
                    Else
                        Dim pFiles As IList(Of FileInfo) = GetDVRMetadataFileList(exter.QueueItem.Filename, True)
                        For Each pFile As FileInfo In pFiles
                            If pFile.Exists Then
                                pFile.Delete()
                            End If
                        Next
                    End If
                End If
            Next

            ' Same menu swap as in RemoveStep2Item: the empty-state menu with no rows, the edit
            ' menu strip otherwise.
            If step2ListView.Items.Count = 0 Then
                step2ListView.ContextMenuStrip = Nothing
                step2ListView.ContextMenu = emptyEditContextMenu
            Else
                step2ListView.ContextMenu = Nothing
                step2ListView.ContextMenuStrip = editContextMenu
            End If

            step2ListView.ResumeLayout()

        Catch x As Exception
            LogException(x)
        End Try

    End Sub

    ''' <summary>
    ''' Appends " (Subtitles available)" only when a non-empty .srt file with the same base name
    ''' exists. For example, "a.wtv" is checked against "a.srt". ChangeExtension adds the dot
    ''' itself.
    ''' </summary>
    Private Function AttachSubtitlesNotice(caption As String, videoFileName As String) As String
        Dim subFileName = System.IO.Path.ChangeExtension(videoFileName, "srt")
        Dim subtitleFile As New System.IO.FileInfo(subFileName)
        If (subtitleFile.Exists AndAlso subtitleFile.Length > 0) Then
            Return caption & " (Subtitles available)"
        Else
            Return caption
        End If
    End Function

#End Region

#Region "step 3"

    ''' <summary>
    ''' Sets column 1 of every step 3 row back to the grey dot in the Complete state, switching to
    ''' the UI thread first if needed.
    ''' </summary>
    Private Sub ResetStep3Icons()
        Try

            If step3ListView.InvokeRequired Then
                step3ListView.Invoke(New Action(AddressOf ResetStep3Icons))
                Exit Sub
            End If

            For Each l As ListViewItem In step3ListView.Items
                'reset the tuner icon
                step3ListView.Add(step3ListView.Handle, step3ListView.Items.IndexOf(l), 1, "", ListViewItemImages.GreyDot, OptimiseState.Complete)
            Next

        Catch x As ThreadAbortException

        Catch x As Exception
            LogException(x)
        End Try

    End Sub

    ''' <summary>
    ''' Records a conversion result on the UI thread. An error is saved to the item's .add file so
    ''' it stays on disk, and the row's icon state is chosen as follows: aborted gives Pending,
    ''' otherwise an error gives Error, otherwise Complete.
    ''' </summary>
    Private Sub UpdateOptimiseItemStatus(item As TunerOptimiseItem, errMsg As String, isConversionAborted As Boolean)

        If step3ListView.InvokeRequired Then
            step3ListView.Invoke(New Action(Of TunerOptimiseItem, String, Boolean)(AddressOf UpdateOptimiseItemStatus), item, errMsg, isConversionAborted)
            Exit Sub
        End If

        item.Item.TranscodeError = errMsg
        If item.Item.IsTranscodeError Then
            CalbeVex.Instance.WriteXmlDVROptimise(New FileInfo(Path.Combine(GetDVRCaptureFolder, item.Item.ID & ".add")), New XmlDVROptimise With {.QueueItem = item.Item})
        End If

        Dim olvi As ListViewItem = GetStep3LVI(item)
        If Not IsNothing(olvi) Then
            ' The row's Tag may be a different object from item, so the error is copied onto it as
            ' well.
            CType(olvi.Tag, TunerOptimiseItem).Item.TranscodeError = errMsg

            step3ListView.Add(step3ListView.Handle _
                              , step3ListView.Items.IndexOf(olvi) _
                              , 1 _
                              , "" _
                              , ListViewItemImages.GreyDot _
                              , If(isConversionAborted, OptimiseState.Pending, If(item.Item.IsTranscodeError, OptimiseState.Error, OptimiseState.Complete)))
        End If
    End Sub

#End Region

#End Region

End Class
