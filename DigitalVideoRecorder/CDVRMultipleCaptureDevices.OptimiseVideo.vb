' Runs queued transcoding jobs for the recorder form and hands the results to the library.
' OptimiseVideo works through a list of TunerOptimiseItem entries one at a time. For each one it
' finds the source file and renames it for the duration of the job, turns the item's
' pipe-separated split points and chapter flags into arrays, and runs a converter from
' VideoConverterFactory through a service container. It then post-processes subtitle files and
' imports or moves the outputs. Progress and status go to step3ListView, optimisationStatusLabel,
' optimiseProgressBar and, for external videos, a VideoSplitProgressForm. The converter field,
' AbortAllConversion and convertMessage are form state shared with the rest of the class, and
' CloseDVR runs last so a pending exit request closes the form after the batch.
Imports System.Data.OleDb
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.ServiceProcess
Imports System.Diagnostics
Imports System.Management

Imports Microsoft.Win32

Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities
Imports CalbeVex

Imports ElvaRia.Components.MediaEditor

Imports ElvaRia.Components.MediaEditor.VideoConversion

Partial Public Class CDVRMultipleCaptureDevices
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Expects an IList(Of TunerOptimiseItem) passed as Object and empties that list when done, so
    ''' the caller's list is consumed. Each item runs in its own Try, so a failure marks that item
    ''' and moves on. The outer Finally restores the context menu, resets AbortAllConversion and
    ''' raises CompressionComplete whatever happened, including an empty list or an early Exit Sub.
    ''' </summary>
    Private Sub OptimiseVideo(ByVal optiomiseItem As Object)
        Dim importStatus As Integer
        Dim optimiseTask As IList(Of TunerOptimiseItem) = optiomiseItem
        ' Holds the converter's output files for the current item only; it is cleared per item so
        ' the failure cleanup in the Finally deletes just this item's files.
        Dim avoidDeleteList As New List(Of String)
        Dim splitProgressForm As VideoSplitProgressForm = Nothing
        Try
            ' Exit Sub here still runs the outer Finally, so CompressionComplete is raised and
            ' CloseDVR runs even for an empty batch.
            If IsNothing(optimiseTask) OrElse optimiseTask.Count = 0 Then
                Exit Sub
            End If
            ' External imports show a separate top-most progress window, which is added as a
            ' progress monitor for each conversion and closed after the loop.
            If IsExternalVideo = True Then
                splitProgressForm = New VideoSplitProgressForm("Compressing Video")
                splitProgressForm.TopMost = True
                splitProgressForm.Show()
            End If

            For Each optimiseItem As TunerOptimiseItem In optimiseTask
                Dim optoutFilename As String = Nothing
                Dim encodingFilename As String = Nothing
                Dim success As Boolean = False
                avoidDeleteList.Clear()
                Try
                    LnLog(String.Format("Transcode {0}...", optimiseItem.Item.Filename))
                    ' Checked before each item: once AbortAllConversion is set, no further item
                    ' starts and control goes to the cleanup after the loop.
                    If Me.AbortAllConversion Then
                        Log("Conversion is aborted by user.")
                        Exit For
                    End If
                    convertMessage = ""
                    ' An item cancelled while still queued is marked aborted and skipped without
                    ' touching its files.
                    If optimiseItem.Aborted = True Then
                        Log("Aborted transcoding: " & optimiseItem.Item.Filename)
                        Me.UpdateOptimiseItemStatus(optimiseItem, "", True)
                        Continue For
                    End If
                    CalbeVex.Instance.UpdateListViewUnselectAll(step3ListView)
                    Dim optiomiseLVI As ListViewItem = GetStep3LVI(optimiseItem)
                    ' Without its row in step3ListView the item cannot show progress, so it is
                    ' skipped; its Finally still runs.
                    If IsNothing(optiomiseLVI) Then
                        Log("Cannot find listviewitem! abort conversion: " & optimiseItem.ToString)
                        Continue For
                    End If
                    CalbeVex.Instance.UpdateListViewItemBackgroundColor(step3ListView, optiomiseLVI, CalbeVex.Instance.GetDVRBackColorListViewHighlight(), True)

                    UpdateOptimiseItemStatus(optimiseItem, "", False)
                    UpdateComponentText_OptimiseButton()
                    ' The abort context menu stays in place for the whole batch; the outer Finally
                    ' puts optimiseContextMenu back.
                    SetListViewContextMenu(step3ListView, optimiseContextMenuAbortConversion, False)
                    Dim VideoTitle As String = ""
                    Dim filename As String = ""
                    Dim filenameForEncoding As String = ""
                    Dim splitPoint As String = ""
                    Dim outSplitTimePoint As String = ""
                    Dim requiredChapters As String = ""
                    Dim chapterNames As String() = Nothing
                    Dim outFilenames As String() = Nothing

                    VideoTitle = optimiseItem.Item.Title
                    filename = optimiseItem.Item.Filename
                    splitPoint = optimiseItem.Item.SplitPoints

                    Try
                        ' An exception from reading SplitRefTimePoints is treated as having no
                        ' time references, which leaves frame-based splitting in use.
                        outSplitTimePoint = optimiseItem.Item.SplitRefTimePoints
                    Catch ex As Exception
                        outSplitTimePoint = ""
                    End Try
                    ' One extra enabled flag is appended so the flag array reaches the last index
                    ' the split loop reads; for example RequiredChapters "1|0|1" becomes
                    ' "1|0|1|1".
                    requiredChapters = optimiseItem.Item.RequiredChapters & "|1"

                    If optimiseItem.Item.ChapterNames IsNot Nothing Then
                        chapterNames = optimiseItem.Item.ChapterNames.Split("|")
                    End If
                    filenameForEncoding = filename
                    If optimiseItem.Item.IsExternalFile = False Then
                        ' The tuner number comes from the second character of the recorded file
                        ' name, so a name whose second character is 3 resolves under tuner 3's
                        ' capture directory. A non-digit there throws, and the item fails through
                        ' the Catch below.
                        Dim tunerNumber As Byte = filename.Substring(1, 1)
                        filenameForEncoding = Path.Combine(DirectShowUtils.Instance().GetTunerCaptureDiretory(tunerNumber).FullName, filename)
                    End If

                    ' optoutFilename keeps the path before any rename so the Finally can move the
                    ' source back to it; encodingFilename is updated below to the name actually
                    ' encoded.
                    optoutFilename = filenameForEncoding.Clone
                    encodingFilename = filenameForEncoding.Clone

                    ' Recorded files are moved to a DVR_ prefixed name in the same capture
                    ' directory while they are converted. If the DVR_ file already exists, it is
                    ' used as is and the original is not moved. The Finally moves the file back to
                    ' its original name whenever the two paths differ.
                    If optimiseItem.Item.IsExternalFile = False Then
                        Dim originalFileInfo As FileInfo = New FileInfo(filenameForEncoding)
                        Dim tunerNumber As Byte = filename.Substring(1, 1)
                        Dim strCaptureDir As String = DirectShowUtils.Instance().GetTunerCaptureDiretory(tunerNumber).FullName
                        Dim renamedFileInfo As FileInfo = New FileInfo(Path.Combine(strCaptureDir, "DVR_" & originalFileInfo.Name))
                        If renamedFileInfo.Exists = False AndAlso originalFileInfo.Exists Then
                            originalFileInfo.MoveTo(renamedFileInfo.FullName)
                        End If
                        filenameForEncoding = renamedFileInfo.FullName
                        encodingFilename = renamedFileInfo.FullName
                    End If

                    ' A missing source is reported on the item and skipped; success stays False,
                    ' so the Finally resets the row colour.
                    If Not File.Exists(filenameForEncoding) Then
                        convertMessage = "ElvaRia Digital Video Recorder could not import video file into the ElvaRia Publisher." & _
                                            vbCrLf & vbCrLf & _
                                            "Unable to locate the following video file: " & filenameForEncoding & vbCrLf & vbCrLf & _
                                            "If this file has been deleted, please remove this recording from the ElvaRia Digital Video Recorder."

                        Log("Could not find: " & filenameForEncoding)
                        UpdateComponentText(optimisationStatusLabel, "An error has occurred during the compression process. Click for more info")
                        UpdateOptimiseItemStatus(optimiseItem, convertMessage, False)

                        Continue For
                    End If

                    Dim splitPointArray() As String = splitPoint.Split("|")
                    Dim splitTimeRefPointArray() As String = outSplitTimePoint.Split("|")
                    Dim requiredChaptersArray() As String = requiredChapters.Split("|")

                    Dim useFrame As Boolean = True
                    ' Any non-empty time reference string switches the conversion from frame
                    ' positions to time positions.
                    If outSplitTimePoint.Length > 0 Then useFrame = False
                    Dim splitList As New List(Of Long)
                    Dim splitTimeRefList As New List(Of Long)
                    Dim requiredChaptersBooleanList As New List(Of Boolean)

                    'Build Required Chapters List
                    For i As Integer = 0 To splitPointArray.Length - 2
                        ' The loop stops one short of the last entry, and index 0 is not added as
                        ' a split. For SplitPoints "0|500|1200|1800", splitList becomes 500 and
                        ' 1200, while flags are read from indices 0 to 2. A flag array shorter
                        ' than that, or a non-numeric entry, throws and fails the item through its
                        ' Catch.
                        If i > 0 Then
                            splitList.Add(CType(splitPointArray(i), Long))
                        End If

                        If CType(requiredChaptersArray(i), Integer) = 1 Then
                            requiredChaptersBooleanList.Add(True)
                        Else
                            requiredChaptersBooleanList.Add(False)
                        End If
                    Next


                    'Local BasedConversion
                    If useFrame = False Then
                        ' Time references are trimmed the same way as the frame split points: the
                        ' first and last entries are dropped.
                        For i As Integer = 0 To splitTimeRefPointArray.Length - 2
                            If i > 0 Then
                                splitTimeRefList.Add(CType(splitTimeRefPointArray(i), Long))
                            End If
                        Next
                    End If

                    CalbeVex.Instance.UpdateFormProgressBarValue(Me.optimiseProgressBar, 0)
                    UpdateComponentText(Me.optimisationStatusLabel, "Transcoding '" + VideoTitle + "' ...")

                    Dim splitInput As Long() = splitList.ToArray()
                    Dim splitTimeRefInput As Long() = splitTimeRefList.ToArray()
                    Dim splitTimeRefInput2 As Long() = CType(splitTimeRefInput.Clone, Long())

                    Dim requiredChapterBooleanInput As Boolean() = requiredChaptersBooleanList.ToArray()

                    ' The strategy value is 8 unless the item targets TranscodeVideoLocal, in
                    ' which case it is 16.
                    Dim strategy As ElvaRia.Components.MediaEditor.VideoConversion.ConversionStrategy = 8

                    If optimiseItem.TargetObjectType = TunerOptimiseItem.TranscodeMode.TranscodeVideoLocal Then
                        strategy = 16
                    End If

                    ' SplitPoints receives either the frame or the time positions depending on
                    ' useFrame; outputs and the index both go to the DVR capture folder.
                    Dim context As New ConversionContext() With _
                    {
                        .Strategy = strategy,
                        .ApplicationSource = CaptureAndConvert.ApplicationSource.ElvaRiaDigitalVideoRecorder,
                        .SourceFileNames = New String() {filenameForEncoding},
                        .UseFrame = useFrame,
                        .SplitPoints = If(useFrame, splitInput, splitTimeRefInput),
                        .EnabledSegments = requiredChapterBooleanInput,
                        .TargetDirectory = GetDVRCaptureFolder(),
                        .IndexPath = GetDVRCaptureFolder()
                    }

                    ' The converter gets everything through this container: the context, a message
                    ' service bound to this form, the status label, and the combined progress
                    ' monitor, which is added after the monitors are set up.
                    Dim serviceContaner As New System.ComponentModel.Design.ServiceContainer

                    serviceContaner.AddService(GetType(ElvaRia.Components.MediaEditor.VideoConversion.ConversionContext), context)
                    serviceContaner.AddService(GetType(ElvaRia.Components.MediaEditor.IMessageService), New MessageService(Me))
                    serviceContaner.AddService(GetType(IStatusBarService), New LabelStatusBarService(optimisationStatusLabel) With {.MessageFormat = "{0}..."})

                    Dim progressBarMonitor As New ElvaRia.Components.MediaEditor.ProgressBarMonitor(optimiseProgressBar)
                    Dim progressEvaluator As New ElvaRia.Components.MediaEditor.ProgressTimeEvaluator()
                    ' The container forwards progress to the progress bar, to the time evaluator
                    ' that drives ConversionTimeChanged and, for external videos, to the split
                    ' progress window.
                    Dim progressContainer As New ProgressMonitorContainer

                    progressContainer.AddMonitor(progressBarMonitor)
                    progressContainer.AddMonitor(progressEvaluator)
                    AddHandler progressEvaluator.Changed, AddressOf ConversionTimeChanged

                    ' Stored in the form-level converter field, whose aborted state the Finally
                    ' reads before DisposeConverter is called.
                    converter = VideoConverterFactory.CreateConverter(context)

                    Try
                        CalbeVex.Instance.UIThreadInvoke(Me, New Action(AddressOf ShowTimeLabel))
                        If Not IsNothing(splitProgressForm) Then
                            splitProgressForm.UpdateMessage($"Transcoding {VideoTitle}...")
                            progressContainer.AddMonitor(splitProgressForm)
                        End If
                        progressEvaluator.Start()
                    Catch ex As Exception
                        serviceContaner.RemoveService(GetType(ElvaRia.Components.MediaEditor.IProgressMonitor))
                    End Try

                    serviceContaner.AddService(GetType(ElvaRia.Components.MediaEditor.IProgressMonitor), progressContainer)

                    ' run ...
                    converter.Run(serviceContaner)

                    ' Output names are recorded right after Run so they can be imported on success
                    ' or deleted by the Finally on failure.
                    avoidDeleteList.AddRange(converter.OutputFileNames)

                    ' An aborted conversion marks the item aborted. If the whole batch was
                    ' cancelled, the method leaves at once, and both Finally blocks still run.
                    ' Otherwise it reports an unexpected abort and continues with the next item.
                    ' success stays False either way, so this item's outputs are deleted.
                    If converter.Aborted = True Then
                        UpdateOptimiseItemStatus(optimiseItem, "", True)
                        Log("conversion aborted on " & optimiseItem.Item.ToString)

                        optimiseItem.Aborted = True
                        If Me.AbortAllConversion Then
                            UpdateOptimiseItemStatus(optimiseItem, "Transcoding '" + VideoTitle + "' was cancelled by the user.", optimiseItem.Aborted)
                            UpdateComponentText(Me.optimisationStatusLabel, "Transcoding '" + VideoTitle + "' has been cancelled")
                            Exit Sub
                        Else
                            UpdateOptimiseItemStatus(optimiseItem, "Transcoding '" + VideoTitle + "' aborted unexpectedly.Please make sure that the media file is not corrupted or missing.", optimiseItem.Aborted)
                            UpdateComponentText(Me.optimisationStatusLabel, "Transcoding '" + VideoTitle + "' has been aborted")
                        End If
                        Continue For 'Proceed with next optimised item
                    End If

                    CalbeVex.Instance.UpdateFormProgressBarValue(Me.optimiseProgressBar, 100)
                    UpdateComponentText(optimisationStatusLabel, "Adding '" + VideoTitle + "' to Publisher")

                    Dim newChapterNamesList As New List(Of String)
                    For Each outPutFileName As String In avoidDeleteList
                        ' OK, encoding finished. Start the uploading process.
                        Try
                            ' Each output may have a .srt file beside it. A non-empty one is
                            ' synced and compressed into a temporary __1.srt file, which then
                            ' replaces the original under the original name; an empty one is
                            ' deleted. Errors are logged per file and do not fail the item.
                            Dim subtitleFile As FileInfo = New FileInfo(Path.ChangeExtension(Path.GetFullPath(outPutFileName), "srt"))
                            If subtitleFile.Exists Then
                                If subtitleFile.Length > 0 Then
                                    Dim compressedSubtitleFile As FileInfo = New FileInfo(Path.Combine(subtitleFile.DirectoryName, Path.GetFileNameWithoutExtension(subtitleFile.FullName) & "__1.srt"))
                                    Dim theSubtitles As ElvaRia.LiveCaptionSync.Subtitles = ElvaRia.LiveCaptionSync.LiveCaptionService.SyncAndCompress(subtitleFile.FullName)
                                    theSubtitles.Write(compressedSubtitleFile.FullName, True)

                                    ' Remove the original subtitle.
                                    subtitleFile.Delete()

                                    ' Change the name of the compressed subtitle file
                                    compressedSubtitleFile.CopyTo(subtitleFile.FullName, True)
                                    compressedSubtitleFile.Delete()
                                    ' Despite the list's name, it collects the paths of the
                                    ' rewritten subtitle files, which are passed on to
                                    ' MoveToSharedFolder as outFilenames.
                                    newChapterNamesList.Add(subtitleFile.FullName)
                                Else
                                    subtitleFile.Delete()
                                End If
                            End If
                        Catch ex As Exception
                            LogException(ex)
                        End Try
                    Next

                    outFilenames = newChapterNamesList.ToArray()

                    Dim errMsg As String = ""
                    ' Pumps pending window messages and pauses one second before the outputs are
                    ' imported or moved.
                    Application.DoEvents()
                    Threading.Thread.Sleep(1000)
                    ' External videos are imported into the category with their chapter names. The
                    ' tree view is refreshed only when the import succeeds, refresh errors are
                    ' ignored, and the step 2 row is removed either way. Recorded videos are moved
                    ' to the shared folder with their subtitle paths, and their step 3 row is
                    ' removed.
                    If IsExternalVideo = True Then
                        Dim splitter As New SplitObjectForMultipleCaptureDevices(VideoTitle, categoryID, DataPath, DatabasePath, filename, avoidDeleteList.ToArray(), chapterNames, errMsg)
                        If splitter.ImportVideo(importStatus) Then
                            Try
                                base.DVRRefreshTreeViewAt(categoryID)
                            Catch ex As Exception

                            End Try
                        End If

                        Dim lvi As ListViewItem = GetStep2LVI(optimiseItem)
                        RemoveStep2Item(lvi.Tag, True, True)
                    Else

                        MoveToSharedFolder(avoidDeleteList.ToArray(), chapterNames, outFilenames, optimiseItem.TargetObjectType, optimiseItem.Item)
                        Me.RemoveStep3Item(GetStep3LVI(optimiseItem), True)
                    End If
                    ' Set only after the hand-off, so an exception during the import or move still
                    ' deletes the outputs in the Finally.
                    success = True
                    UpdateServerSpace()
                    UpdateLocalSpace()
                    UpdateComponentText(optimisationStatusLabel, "'" + VideoTitle + "' has been added to the Library. Ready ...")

                    If splitProgressForm IsNot Nothing Then
                        splitProgressForm.UpdateProgress(100, "ElvaRia", "Uploading Video to Server")
                    End If
                Catch de As Threading.ThreadAbortException
                    LogException(de)
                Catch ex As Exception
                    ' Three beeps signal the failure before the error is recorded on the item and
                    ' raised through OnTranscodeVideoError.
                    Beep()
                    Threading.Thread.Sleep(200)
                    Beep()
                    Threading.Thread.Sleep(200)
                    Beep()
                    convertMessage = "ElvaRia Digital Video Recorder could not import video file into the ElvaRia Library." & _
                                        vbCrLf & vbCrLf & _
                                        ex.Message
                    Log("Encountered an exception to transcode " & optimiseItem.Item.ID & vbCrLf & ex.ToString)

                    UpdateComponentText(optimisationStatusLabel, "An error has occurred during the compression process. Click for more info")
                    UpdateOptimiseItemStatus(optimiseItem, convertMessage, False)
                    RaiseEvent OnTranscodeVideoError(ex.Message)
                Finally
                    Try
                        ' Read before DisposeConverter so that a missing or aborted converter
                        ' skips the pause at the end.
                        Dim isExceptionOccurred As Boolean = If(IsNothing(converter), True, converter.Aborted)
                        DisposeConverter()
                        ' Restores the original name of a recording renamed to DVR_ before
                        ' conversion; a failed move is logged and the rest of the cleanup
                        ' continues.
                        If Not IsNothing(optoutFilename) AndAlso Not IsNothing(encodingFilename) Then
                            If Not optoutFilename.Equals(encodingFilename) Then
                                Try
                                    File.Move(encodingFilename, optoutFilename)
                                Catch ex As Exception
                                    LogException(ex)
                                End Try
                            End If
                        End If

                        ' The time labels are hidden after each item only when no split progress
                        ' window is in use and the form is not closing.
                        If Not _isClosingDVR AndAlso IsNothing(splitProgressForm) Then
                            Try
                                CalbeVex.Instance.UIThreadInvoke(Me, New Action(AddressOf HideTimeLabel))
                            Catch ex As Exception
                                LogException(ex)
                            End Try
                        End If
                        ' On failure, the row's highlight is replaced with its normal alternating
                        ' colour. Every output of this item is deleted, along with any .srt, .sub
                        ' and .idx file of the same base name.
                        If Not success Then
                            Dim optiomiseLVI As ListViewItem = GetStep3LVI(optimiseItem)
                            If Not IsNothing(optiomiseLVI) Then
                                Dim dvrColor As Color = GetDVRListAlternativeBackColor(step3ListView, optiomiseLVI)
                                CalbeVex.Instance.UpdateListViewItemBackgroundColor(step3ListView, optiomiseLVI, dvrColor, False)
                            End If
                            For Each ToBeDeleted As String In avoidDeleteList
                                'delete video
                                Dim VideoFile As FileInfo = New FileInfo(ToBeDeleted)
                                If VideoFile.Exists Then
                                    VideoFile.Delete()
                                End If
                                'delete srt
                                VideoFile = New FileInfo(Path.ChangeExtension(ToBeDeleted, ".srt"))
                                If VideoFile.Exists Then
                                    VideoFile.Delete()
                                End If
                                'delete sub
                                VideoFile = New FileInfo(Path.ChangeExtension(ToBeDeleted, ".sub"))
                                If VideoFile.Exists Then
                                    VideoFile.Delete()
                                End If

                                'delete idx
                                VideoFile = New FileInfo(Path.ChangeExtension(ToBeDeleted, ".idx"))
                                If VideoFile.Exists Then
                                    VideoFile.Delete()
                                End If

                            Next
                        End If
                        ' A two-second pause follows each item whose converter was created and not
                        ' aborted.
                        If Not isExceptionOccurred Then
                            Threading.Thread.Sleep(2000)
                        End If
                    Catch ex As Exception
                        LogException(ex)
                    End Try
                End Try
            Next

            If Not IsNothing(splitProgressForm) Then
                splitProgressForm.Close()
                splitProgressForm = Nothing
            End If
        Catch de As Threading.ThreadAbortException
        Catch ex As Exception
            ' Errors outside the per-item handling reset the progress bar and are reported through
            ' the status label and OnTranscodeVideoError.
            Log("Encountered an exception in OptimiseVideo." & vbCrLf & ex.ToString)
            convertMessage = "ElvaRia Digital Video Recorder could not import video file into the ElvaRia Library." &
                               vbCrLf & vbCrLf & ex.Message

            CalbeVex.Instance.UpdateFormProgressBarValue(Me.optimiseProgressBar, 0)
            UpdateComponentText(optimisationStatusLabel, "An error has occurred during the compression process. Click for more info")
            RaiseEvent OnTranscodeVideoError(ex.Message)
        Finally
            ' Runs on success, error, abort or early exit. It closes the progress window, empties
            ' the caller's list and restores the normal context menu. It also resets
            ' AbortAllConversion so the next batch starts fresh, raises CompressionComplete and
            ' lets CloseDVR act on a pending exit.
            If Not IsNothing(splitProgressForm) Then
                splitProgressForm.Close()
                splitProgressForm = Nothing
            End If
            If Not IsNothing(optimiseTask) Then
                optimiseTask.Clear()
            End If
            SetListViewContextMenu(step3ListView, optimiseContextMenu, False)
            Me.th = Nothing
            UpdateComponentText_OptimiseButton()
            AbortAllConversion = False
            RaiseEvent CompressionComplete()
            LogLn("OptimiseVideo DONE.")
            CloseDVR()
        End Try

    End Sub

    ''' <summary>
    ''' Can be called from any thread. Off the UI thread it queues itself with BeginInvoke and
    ''' returns; on the UI thread it closes the form only when ExitDVR is set.
    ''' </summary>
    Private Sub CloseDVR()
        If InvokeRequired = True Then
            BeginInvoke(New Action(AddressOf CloseDVR))
            Exit Sub
        End If
        If Me.ExitDVR Then
            Me.Close()
        End If
    End Sub
    ''' <summary>
    ''' Resets the remaining-time display to zero and shows it; it is invoked on the UI thread
    ''' before each conversion starts.
    ''' </summary>
    Private Sub ShowTimeLabel()
        encodingTimeRemainingValueLabel.Text = "00:00:00"
        encodingTimeRemainingValueLabel.Visible = True
        encodingTimeRemainingLabel.Visible = True
    End Sub

    ''' <summary>
    ''' Counterpart of ShowTimeLabel, invoked from the per-item Finally.
    ''' </summary>
    Private Sub HideTimeLabel()
        encodingTimeRemainingValueLabel.Visible = False
        encodingTimeRemainingLabel.Visible = False
    End Sub

    ''' <summary>
    ''' Strips one trailing hyphen-and-digits suffix and the extension from the file name, keeping
    ''' the directory. For example, C:\cap\show-12.mpg gives C:\cap\show, while C:\cap\show-a.mpg
    ''' gives C:\cap\show-a. The parts are joined with a literal backslash.
    ''' </summary>
    Private Function ExactFilePrefix(filename As String) As String
        Dim directoryName As String = Path.GetDirectoryName(filename)
        Dim vFilenamePrefix = Path.GetFileNameWithoutExtension(filename)
        Dim regex As New Regex("\-\d+$")
        Dim ret As Match
        ret = regex.Match(vFilenamePrefix)
        If ret.Success() Then
            vFilenamePrefix = vFilenamePrefix.Remove(ret.Index(), ret.Length())
        End If
        Return directoryName + "\" + vFilenamePrefix
    End Function


    ''' <summary>
    ''' The hand cursor is set on the form itself while the pointer is over the link label, and
    ''' reset on leave.
    ''' </summary>
    Private Sub VideoSettingsLinkLabel_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VideoSettingsLinkLabel.MouseEnter
        Cursor = Cursors.Hand
    End Sub

    Private Sub VideoSettingsLinkLabel_MouseLeave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles VideoSettingsLinkLabel.MouseLeave
        Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Returns free bytes for DataPath. The local drive is measured when this machine is the local
    ''' manager; otherwise the server is asked over SyncSocket and its reply string is parsed as an
    ''' unsigned number. An empty reply and any exception, including a reply that does not parse,
    ''' give 0, so callers see 0 in both cases.
    ''' </summary>
    Public Function GetDiskSpaceOnServer() As ULong
        Dim spaceOnServerDisk As ULong = 0
        Try
            If isLocalManager Then
                Return CalbeVex.Instance.GetHardDriveFreeSpace(DataPath)
            Else
                Dim syncSocket As New SyncSocket(serverIP, DataPath)
                Dim result As String = syncSocket.StartConnection20()
                If Not String.IsNullOrEmpty(result) Then spaceOnServerDisk = Convert.ToUInt64(result)
                Return spaceOnServerDisk
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Opens the capture folder in Explorer. If finding or opening it throws, the message box shows
    ''' the path, which is empty when GetDVRCaptureFolder itself failed.
    ''' </summary>
    Private Sub localDiskSpaceLabel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles localDiskSpaceLabel.Click
        Dim strDirectory As String = String.Empty
        Try
            strDirectory = GetDVRCaptureFolder()
            Process.Start("explorer.exe", strDirectory)
        Catch ex As Exception
            MsgBox("The following directory could not be located:" & vbCrLf & vbCrLf & _
                   strDirectory, MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
        End Try
    End Sub
End Class
