' Partial form code that handles the step 2 and step 3 list views, DVD ripping, checks on the
' system and the OS, logging, and moving finished transcodes into the shared library. Ripping runs
' in three stages. A hidden "Rip DVD" menu fills itself with drives when it opens. A click starts
' RipDVD on a low-priority thread. That thread always marshals EndRipDVD back to the UI thread,
' which queues the ripped file only if _dvdRipper survived and its target file exists. The step 3
' mouse handlers read the TunerOptimiseItem that AddStep3Item stores in each row's Tag.
#Region "Imports"

Imports System.ComponentModel
Imports System.ComponentModel.Design
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Xml
Imports ElvaRia.Components.DVRUtility
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.CommonFolder
Imports CaptureAndConvert.Utilities
Imports CalbeVex
Imports ElvaRia.DVDRIP.BLL
Imports ElvaRia.DVDRIP.Data
Imports CaptureAndConvert
Imports ElvaRia.Upload.Components
Imports System.Xml.Serialization
Imports ElvaRia.Utils
Imports FenviNor
Imports ElvaRia.IO
Imports ElvaRia.Components.Configuration
Imports ElvaRia.ErrorDialogs

#End Region

Partial Public Class CDVRMultipleCaptureDevices

    Inherits Form

#Region "Compoenents"


#End Region

#Region "Drag & Drop Step3 Listview Support"

    ''' <summary>
    ''' Shows a hand cursor only over the error column of a row whose item has a transcode error, to
    ''' signal that step3ListView_Click opens a dialog there.
    ''' </summary>
    Private Sub step3ListView_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles step3ListView.MouseMove
        Dim info As ListViewHitTestInfo = step3ListView.HitTest(e.Location)

        If Not IsNothing(info.Item) Then
            Dim subItemIndex As Integer

            Dim optimiseItem As TunerOptimiseItem = CType(info.Item.Tag, TunerOptimiseItem)

            ' The error column is the second column, so it spans from the first column's width to
            ' the sum of both widths. With widths of 200 and 40, x values 201 through 239 map to
            ' sub-item 1.
            If e.X > optimiseQueueColumnHeader.Width AndAlso e.X < optimiseQueueColumnHeader.Width + errorColumnHeader.Width Then
                subItemIndex = 1
            Else
                subItemIndex = 0
            End If


            ' Both the missing-Tag case and the first-column case fall through to the default
            ' cursor below.
            If Not IsNothing(optimiseItem) AndAlso subItemIndex = 1 Then
                If optimiseItem.Item.IsTranscodeError() Then
                    step3ListView.Cursor = Cursors.Hand
                    Exit Sub
                End If
            End If
        End If

        step3ListView.Cursor = Cursors.Default

    End Sub

    ''' <summary>
    ''' Repeats MouseMove's column test, using the current mouse position converted to list
    ''' coordinates, because Click carries no location.
    ''' </summary>
    Private Sub step3ListView_Click(sender As Object, e As System.EventArgs) Handles step3ListView.Click
        Me.UpdateListViewBackColor(Me.step3ListView, 0)
        Dim info As ListViewHitTestInfo
        Dim p As System.Drawing.Point = step3ListView.PointToClient(Control.MousePosition)

        info = step3ListView.HitTest(p)
        If Not IsNothing(info.Item) Then
            Dim subItemIndex As Integer

            Dim optimiseItem As TunerOptimiseItem = CType(info.Item.Tag, TunerOptimiseItem)

            If p.X > optimiseQueueColumnHeader.Width AndAlso p.X < optimiseQueueColumnHeader.Width + errorColumnHeader.Width Then
                subItemIndex = 1
            Else
                subItemIndex = 0
            End If


            If Not IsNothing(optimiseItem) AndAlso subItemIndex = 1 Then
                If optimiseItem.Item.IsTranscodeError() Then
                    ' The dialog gets the item's own TranscodeError text and is disposed as soon
                    ' as it closes.
                    Dim errorDialog As New ErrorDialogForm(ErrorConfigs.DVRPublisherTranscodingErrorConfig.Code, ErrorConfigs.DVRPublisherTranscodingErrorConfig.Title, optimiseItem.Item.TranscodeError, ErrorDialogFormTypes.Ok, ErrorConfigs.DVRPublisherTranscodingErrorConfig.KnowledgeBaseURL, "ElvaRia Digital Video Recorder")
                    errorDialog.ShowDialog()
                    errorDialog.Dispose()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Double-clicking is ignored while a transcode is running. Otherwise TranscodingList is
    ''' replaced with just the selected item, and optimisation starts on it.
    ''' </summary>
    Private Sub step3ListView_DoubleClick(sender As Object, e As System.EventArgs) Handles step3ListView.DoubleClick
        Try
            If IsTranscoding() Then
                Exit Sub
            End If

            If step3ListView.SelectedItems.Count < 1 Then
                Exit Sub
            End If


            Me.TranscodingList = New List(Of TunerOptimiseItem) From {step3ListView.GetStep3VideoID_Selected()}

            beginOptimisationProcess(TranscodingList)

        Catch ex As Exception
            LogException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Delete asks to confirm each selected video on its own. Only the confirmed rows are then
    ''' removed.
    ''' </summary>
    Private Sub step3ListView_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles step3ListView.KeyDown
        Try
            If e.KeyCode = Keys.Delete Then
                e.Handled = True

                If step3ListView.SelectedItems.Count > 0 Then
                    Dim selected As New List(Of ListViewItem)
                    For Each video As ListViewItem In step3ListView.SelectedItems
                        If (MsgBox("Are you sure that you want to remove this video?" & vbCrLf & vbCrLf & video.Text, CType(MsgBoxStyle.YesNo + MsgBoxStyle.Question, MsgBoxStyle), "ElvaRia Digital Video Recorder") = MsgBoxResult.Yes) Then
                            selected.Add(video)
                        End If
                    Next

                    Me.Cursor = Cursors.WaitCursor
                    For Each selectedItem As ListViewItem In selected
                        ' Passes True only for the last confirmed row. With three confirmed rows
                        ' at indices 0, 1 and 2, only the third call gets True.
                        RemoveStep3Item(selectedItem, selected.IndexOf(selectedItem) = selected.Count - 1)
                    Next
                    Me.Cursor = Cursors.Default
                End If
            End If
        Catch ex As Exception
            LogException(ex)
            ' Restores the cursor here too, since an exception can skip the reset after the
            ' removal loop.
            Me.Cursor = Cursors.Default
        End Try
    End Sub


#End Region

    ''' <summary>
    ''' When the working file is missing, the method returns before the status label, the optimise
    ''' button and the context menu below are reset.
    ''' </summary>
    Private Sub RemoveDVRPrefix(workingFilepath As String, originalFilepath As String)
        If Not File.Exists(workingFilepath) Then
            Return
        End If

        If originalFilepath <> workingFilepath Then
            'We will now rename the file as it is broadcast date was set not by media file
            Try
                ' Setting only Archive clears any other attributes, such as read-only, before the
                ' move.
                File.SetAttributes(workingFilepath, FileAttributes.Archive)
                File.Move(workingFilepath, originalFilepath)
            Catch ex As Exception
                'Silently ignore it. We may fail just to rename the file but let user no be blocked.
            End Try
        End If


        optimisationStatusLabel.Text = ""
        CalbeVex.Instance().UpdateComponentEnable(startOptimiseButton, True)
        Me.SetListViewContextMenu(step3ListView, optimiseContextMenu, False)
    End Sub

    ''' <summary>
    ''' Right-clicking the link label opens its context menu at (1, 20) relative to the label, just
    ''' below its top-left corner.
    ''' </summary>
    Private Sub VideoSettingsLinkLabel_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles VideoSettingsLinkLabel.MouseDown
        If e.Button = Windows.Forms.MouseButtons.Right AndAlso Not IsNothing(VideoSettingsContextMenu) Then
            VideoSettingsContextMenu.Show(VideoSettingsLinkLabel, New Point(1, 20))
        End If
    End Sub

#Region "Log"
    ''' <summary>
    ''' Deletes the log file in the capture folder if it exists. Any I/O failure is ignored.
    ''' </summary>
    Public Sub RemoveLogFile()
        Try
            Dim logFilePath As String = System.IO.Path.Combine(GetDVRCaptureFolder(), "ElvaRiaDVRLog.txt")
            Dim logFileInfo As New System.IO.FileInfo(logFilePath)

            If logFileInfo.Exists Then logFileInfo.Delete()
        Catch ex As Exception
            'Silently ignore it
        End Try
    End Sub

    ''' <summary>
    ''' Throws on the first unsupported OS it finds. The unknown-version and Server 2008 checks
    ''' always run; after them, only one branch of the ElseIf chain applies. For example, XP with
    ''' ServicePackMajorNumber 1 fails the "&lt; 2" test and throws.
    ''' </summary>
    Private Sub CheckDVROperatingSystemRequirements()
        _osd.QueryForProperties()
        If _osd.IsUnknownWindowsVersion Then
            Throw New Exception("ElvaRia Digital Video Recorder does not support current Windows version.")
        End If
        If _osd.IsWindowsServer2008 Then
            Throw New Exception("ElvaRia Digital Video Recorder does not support Windows Server 2008.")
        End If
        If _osd.IsWindowsVista Then
            If _osd.ServicePackMajorNumber < 1 Then
                Throw New Exception("ElvaRia Digital Video Recorder does not support Windows Vista without Service Pack 1 being installed.")
            End If
        ElseIf _osd.IsWindowsXP Then
            If _osd.ServicePackMajorNumber < 2 Then
                Throw New Exception("ElvaRia Digital Video Recorder does not support Windows XP without Service Pack 2 being installed.")
            End If
        ElseIf _osd.IsWindowsServer2003 Then
            If _osd.ServicePackMajorNumber < 2 Then
                Throw New Exception("ElvaRia Digital Video Recorder does not support Windows Server without Service Pack 2 being installed.")
            End If
        ElseIf _osd.IsWindows2000 Then
            Throw New Exception("ElvaRia Digital Video Recorder does not support Windows 2000.")
        End If
    End Sub

    ''' <summary>
    ''' Gathers the unmet-requirement strings from three sources, in order: the processor detector,
    ''' _osd and the video adapter detector. If any are found, it shows one system-modal warning and
    ''' returns False. Returns True when none are found.
    ''' </summary>
    Private Function CheckDVRSystemRequirements() As Boolean
        Dim specificationMet As New ArrayList
        Dim prozer As ProcessorDetectorFactory = New CaptureAndConvert.Utilities.ProcessorDetectorFactory
        Dim giggi As VideoAdapterDetectorFactory = New CaptureAndConvert.Utilities.VideoAdapterDetectorFactory

        Dim systemDetector As DVRSystemDetector = prozer.CreateDVRSystemDetector()
        Dim prozDetector As ProcessorDetector = CType(systemDetector, ProcessorDetector)
        systemDetector.QueryForProperties()
        ' The processor detector is queried just before it is checked.
        Dim specifications As IList = systemDetector.CheckDVRSystemRequirements()

        If Not IsNothing(specifications) AndAlso specifications.Count > 0 Then
            specificationMet.AddRange(specifications)
        End If

        ' AddRange has already copied the entries into specificationMet, so clearing the returned
        ' list does not remove them from the message.
        If Not IsNothing(specifications) Then specifications.Clear()
        ' _osd gets no QueryForProperties call here, unlike the two detectors.
        ' CheckDVROperatingSystemRequirements is the method in this file that queries it.
        specifications = _osd.CheckDVRSystemRequirements()
        If Not IsNothing(specifications) AndAlso specifications.Count > 0 Then
            specificationMet.AddRange(specifications)
        End If

        systemDetector = giggi.CreateDVRSystemDetector()

        If Not IsNothing(specifications) Then specifications.Clear()
        systemDetector.QueryForProperties()
        specifications = systemDetector.CheckDVRSystemRequirements()
        If Not IsNothing(specifications) AndAlso specifications.Count > 0 Then
            specificationMet.AddRange(specifications)
        End If


        If specificationMet.Count > 0 Then
            Dim message As String = "The ElvaRia Digital Video Recorder detected that your PC configuration does not comply with hardware specification recommended by ElvaRia." & vbCrLf & vbCrLf _
                & "ElvaRia Digital Video Recorder will continue to run but the video capturing and importing procedures are not guaranteed." & vbCrLf & vbCrLf

            ' Each unmet requirement becomes its own "- " line followed by a blank line.
            For Each spec As String In specificationMet
                message += "- " & spec & vbCrLf & vbCrLf
            Next

            MsgBox(message, CType(MsgBoxStyle.SystemModal + MsgBoxStyle.Critical, MsgBoxStyle), "ElvaRia Digital Video Recorder")
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Log, LnLog and LogLn forward straight to the DVRUtility methods of the same name.
    ''' </summary>
    Public Sub Log(ByVal msg As String)
        DVRUtility.Log(msg)
    End Sub

    Public Sub LnLog(ByVal msg As String)
        DVRUtility.LnLog(msg)
    End Sub

    Public Sub LogLn(ByVal msg As String)
        DVRUtility.LogLn(msg)
    End Sub

    ''' <summary>
    ''' Skips null exceptions and swallows any failure while logging, so a handler that calls this
    ''' cannot throw a second time.
    ''' </summary>
    Private Sub LogException(ByVal ex As Exception)
        Try
            If Not IsNothing(ex) Then
                DVRUtility.Log(ex.ToString)
            End If
        Catch

        End Try
    End Sub
#End Region 'Log

#Region "Timeline"

    ''' <summary>
    ''' Marshals itself onto the UI thread. It then highlights the last row by hand with custom
    ''' colors and keeps that row in lastClickedStep2LVI, so UnHighlightStep2LVI can undo it.
    ''' </summary>
    Private Sub HighlightStep2LVI()
        If step2ListView.InvokeRequired Then
            step2ListView.Invoke(New System.Action(AddressOf HighlightStep2LVI))
            Return
        End If


        If step2ListView.Items.Count > 0 Then
            step2ListView.SelectedItems.Clear()

            lastClickedStep2LVI = step2ListView.Items(step2ListView.Items.Count - 1)

            lastClickedStep2LVI.Focused = True

            lastClickedStep2LVI.BackColor = CalbeVex.Instance().GetDVRBackColorListViewHighlight()
            lastClickedStep2LVI.ForeColor = SystemColors.Window
            ' Only the row's bounds are invalidated, so just that row repaints in its new colors.
            step2ListView.Invalidate(lastClickedStep2LVI.Bounds)
            lastClickedStep2LVI.EnsureVisible()

        End If
    End Sub

    ''' <summary>
    ''' Restores the remembered row's alternating background based on its index, then clears the
    ''' field. Does nothing if no row is highlighted.
    ''' </summary>
    Private Sub UnHighlightStep2LVI()
        If step2ListView.InvokeRequired Then
            step2ListView.Invoke(New System.Action(AddressOf UnHighlightStep2LVI))
            Return
        End If

        If IsNothing(lastClickedStep2LVI) Then
            Return
        End If

        lastClickedStep2LVI.ForeColor = step2ListView.ForeColor
        lastClickedStep2LVI.BackColor = GetDVRListAlternativeBackColor(lastClickedStep2LVI.Index)
        step2ListView.Invalidate(lastClickedStep2LVI.Bounds)
        lastClickedStep2LVI = Nothing
    End Sub
#End Region

#Region "Dvd Ripper"
    ''' <summary>
    ''' Click handler for the drive items built by GetDVDMenuItem. Only items for drives with media
    ''' carry a CDRomDevice in Tag, so the Nothing check covers the rest.
    ''' </summary>
    Private Sub RunDvdRipper(sender As Object, e As EventArgs)
        Dim clickedItem As MenuItem = CType(sender, MenuItem)
        Dim device As CDRomDevice = CType(clickedItem.Tag, CDRomDevice)
        If device Is Nothing Then
            Exit Sub
        End If
        'UI related.
        SetBuildControlEnable(False)
        ' The rip runs on its own lowest-priority thread so the form stays responsive. The build
        ' controls stay disabled until EndRipDVD.
        Dim ripThread As New Thread(AddressOf Me.RipDVD)
        ripThread.Priority = ThreadPriority.Lowest
        ripThread.Start(device)
    End Sub

    Private Sub RipDVD(device As Object)
        Try
            Dim cdDevice As CDRomDevice = CType(device, CDRomDevice)
            ' The ripper reports progress through these services, which wrap the form's status
            ' label and progress bar.
            Dim container As New ServiceContainer
            Dim statusBarService As New LabelStatusBarService(optimisationStatusLabel)
            container.AddService(GetType(IStatusBarService), statusBarService)
            Dim progressMonitor As New ProgressBarMonitor(Me.optimiseProgressBar)
            container.AddService(GetType(IProgressMonitor), progressMonitor)

            ' _dvdRipper is cleared first, so a constructor that throws leaves it Nothing and
            ' EndRipDVD queues nothing.
            _dvdRipper = Nothing
            _dvdRipper = New DVDRipper(cdDevice.Drive, GetDVRCaptureFolder, cdDevice.VolumeName, container)

            _dvdRipper.StartRun()
        Catch ex As Exception
            LogException(ex)
            ' A rip that fails part way leaves a partial target file, which must not be queued.
            _dvdRipper = Nothing
        Finally
            ' Runs on both success and failure. Invoke blocks this worker thread until EndRipDVD
            ' has finished on the UI thread.
            Me.Invoke(New MethodInvoker(AddressOf EndRipDVD))
        End Try
    End Sub

    ''' <summary>
    ''' The empty placeholder child makes the root item a submenu, so it raises Popup, and
    ''' GetDVDMenuItem replaces the children there. The root item starts hidden.
    ''' </summary>
    Private Sub InitDvdRipperMenu(ByVal contextMenu As ContextMenu)
        If contextMenu Is Nothing Then Exit Sub

        Dim rootMenuItem As MenuItem
        rootMenuItem = New MenuItem("Rip DVD")
        contextMenu.MenuItems.Add(rootMenuItem)
        rootMenuItem.MenuItems.Add(New MenuItem(""))
        rootMenuItem.Visible = False
        AddHandler rootMenuItem.Popup, AddressOf GetDVDMenuItem
    End Sub

    ''' <summary>
    ''' Rebuilds the drive list every time the submenu opens, so it reflects media inserted or
    ''' ejected since the last time.
    ''' </summary>
    Private Sub GetDVDMenuItem(ByVal sender As Object, ByVal e As EventArgs)
        Dim rootMenuItem As MenuItem = CType(sender, MenuItem)
        Dim deviceItem As MenuItem
        'Remove the existing menu items.
        rootMenuItem.MenuItems.Clear()
        ' DeviceOperation.GetCDRom is called before the loop reads DVDRipGlobalData.CDRomDevices.
        DeviceOperation.GetCDRom()
        For Each device As CDRomDevice In DVDRipGlobalData.CDRomDevices
            deviceItem = New MenuItem(device.Drive)
            ' Drives without media are still listed, but disabled, labelled with only the drive
            ' letter, and given no handler or Tag.
            deviceItem.Enabled = device.MediaLoaded
            If device.MediaLoaded Then
                AddHandler deviceItem.Click, AddressOf RunDvdRipper
                deviceItem.Text = device.Drive & " " & device.VolumeName
                deviceItem.Tag = device
            End If
            rootMenuItem.MenuItems.Add(deviceItem)
        Next

    End Sub

    ''' <summary>
    ''' Enables or disables both list views and the edit and optimise buttons together. Called with
    ''' False when a rip starts and with True in EndRipDVD.
    ''' </summary>
    Private Sub SetBuildControlEnable(enable As Boolean)
        CalbeVex.Instance().UpdateComponentEnable(step2ListView, enable)
        CalbeVex.Instance().UpdateComponentEnable(step3ListView, enable)
        CalbeVex.Instance().UpdateComponentEnable(Me.startEditButton, enable)
        CalbeVex.Instance().UpdateComponentEnable(Me.startOptimiseButton, enable)
    End Sub

    Private Sub EndRipDVD()
        SetBuildControlEnable(True)

        ' The progress bar goes back to 0 whether or not the rip succeeded.
        CalbeVex.Instance().UpdateFormProgressBarValue(Me.optimiseProgressBar, 0)
        ' Only a rip that finished and produced its target file goes into the edit queue.
        If _dvdRipper IsNot Nothing AndAlso File.Exists(_dvdRipper.TargetFile) Then
            Dim targetFileInfo As New FileInfo(_dvdRipper.TargetFile)
            ' The ripped file joins the edit queue with source "External", its file name as the
            ' title and Date.MinValue as the date.
            addVideoFileToEditQueue("External", _dvdRipper.TargetFile, targetFileInfo.Name, False, True, Date.MinValue, False)
        End If

    End Sub
#End Region

#Region "Edit Context Menu"

    ''' <summary>
    ''' Evaluated every time the menu opens. Rebuild Index is enabled only when the first selected
    ''' step 2 item's tuner output file is MPEG; with no selection it stays disabled.
    ''' </summary>
    Private Sub editContextMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles editContextMenu.Opening
        Dim isMpegFile As Boolean = False

        If step2ListView.SelectedItems.Count > 0 Then
            Dim selectedItem As TunerScheduleItem = CType(step2ListView.SelectedItems(0).Tag, TunerScheduleItem)
            Dim fullPath As String = selectedItem.m_tuner.OutputFile

            If MpegHelper.IsMpegFile(fullPath) Then
                isMpegFile = True
            End If

        End If

        Me.RebuildIndexToolStripMenuItem.Enabled = isMpegFile
    End Sub
#End Region

#Region "Editing Service"
    ''' <summary>
    ''' Builds a CLK from the queue item's metadata and the total media duration. It moves each
    ''' chapter file into a newly created folder under DataPath\Shared, then encrypts it. Subtitles
    ''' are moved next, and the CLK is written as an XML file beside that folder. Finally the CLK is
    ''' registered through [base].AddCLK.
    ''' </summary>
    Private Sub MoveToSharedFolder(ByVal outputFilenames() As String, ByVal chapterNames() As String, ByVal outputSrtNames() As String, targetObjectType As TunerOptimiseItem.TranscodeMode, ByVal item As XmlDVROptimise.QItem)
        If IsNothing(item) Then Return

        Dim duration As Double = 0.0

        For Each filePath As String In outputFilenames
            ' Each output file waits 200 ms and pumps pending window messages before its duration
            ' is read.
            Thread.Sleep(200)
            Application.DoEvents()

            If targetObjectType = TunerOptimiseItem.TranscodeMode.TranscodeVideo Then
                duration += VideoUtility.GetVideoDuration(filePath, True)
            Else
                duration += VideoUtility.GetAudioDuration(filePath, True)
            End If
        Next

        ' The object type is Video unless the transcode mode is TranscodeAudio.
        Dim moType As Integer = CLK.ObjectTypeID.Video

        If targetObjectType = TunerOptimiseItem.TranscodeMode.TranscodeAudio Then
            moType = CLK.ObjectTypeID.Audio
        End If

        ' An empty Rating becomes 0; otherwise the string is converted, so "5" gives 5. The total
        ' duration passes through CInt, which rounds, so 3599.6 seconds becomes 3600.
        Dim clkItem As New CLK With {.Title = item.Title,
                                 .Series = item.Series,
                                 .Description = item.Description,
                                 .Rating = Convert.ToInt32(IIf(String.IsNullOrEmpty(item.Rating), 0, item.Rating)),
                                 .Source = item.Channel,
                                 .BroadcastDate = ConvertBroadcastDate(item.BroadcastDate),
                                 .Year = item.Year,
                                 .Producer = item.Creator,
                                 .LocalRefFactor = 8379,
                                 .ObjectTypeValue = moType,
                                 .Duration = DurationUtils.ToReadableDuration(CInt(duration))
                                 }

        Dim rootDir = LongPath.Combine(Me.DataPath, "Shared", CType(DVRFolder.Instance, IFolder).Path)
        Dim folderName = GetUniqueFolderName(item.Title, rootDir)

        Dim targetDir = LongPath.Combine(rootDir, folderName)
        ' The metadata file sits beside the media folder with the same name, so "News" gives a
        ' "News" folder and "News.xml".
        Dim targetFile = targetDir & ".xml"

        Try
            LongPathDirectory.Create(targetDir)
        Catch ex As Exception
            Throw ex
        End Try

        Dim encr = New Encryption
        Dim md5Calc As New CvCalculator

        For i As Integer = 0 To chapterNames.Length - 1
            Dim sourceFilePath As String = outputFilenames(i)
            Dim fileName As String = LongPath.GetFileName(sourceFilePath)
            Dim targetFilePath As String = LongPath.Combine(targetDir, fileName)
            Dim duration_ As Integer = 0

            If targetObjectType = TunerOptimiseItem.TranscodeMode.TranscodeVideo Then
                duration_ = CInt(VideoUtility.GetVideoDuration(sourceFilePath, False))
            Else
                duration_ = CInt(VideoUtility.GetAudioDuration(sourceFilePath, False))
            End If

            ' The chapter path is relative, as folderName\fileName, so the entry stays valid
            ' wherever rootDir is.
            Dim chapter = New CLKChapter With {.Title = chapterNames(i), .Path = folderName & "\" & fileName, .Duration = duration_}

            ' The checksum is taken from the source file before it is moved and encrypted, so it
            ' matches the unencrypted media.
            chapter.Checksum = md5Calc.MD5CalcFile(sourceFilePath)

            clkItem.Chapters.Add(chapter)

            'Move the media file to sharedfolder
            LongPathFile.Move(sourceFilePath, targetFilePath, False, Nothing)

            encr.EncryptFile(targetFilePath)
        Next

        ' Subtitle files are moved as they are, with no checksum, chapter entry or encryption.
        If Not outputSrtNames Is Nothing Then
            For Each sourceSrtPath In outputSrtNames
                Dim targetSrtPath = LongPath.Combine(targetDir, LongPath.GetFileName(sourceSrtPath))

                ElvaRia.IO.LongPathFile.Move(sourceSrtPath, targetSrtPath, False, Nothing)
            Next
        End If

        Dim xDoc As XDocument = clkItem.Save()
        xDoc.Save(targetFile)
        ' BaseUrl is set after saving, so the written XML does not contain it.
        clkItem.BaseUrl = targetFile

        [base].AddCLK(DVRFolder.Instance, clkItem)
    End Sub

    ''' <summary>
    ''' Tries the escaped title first, then adds (1), (2) and so on to that same base. A name is
    ''' taken if either the folder or its sibling .xml already exists. If "News" and "News.xml"
    ''' exist, "News(1)" is returned.
    ''' </summary>
    Private Function GetUniqueFolderName(ByVal videoTitle As String, ByVal dir As String) As String
        Dim count As Integer = 0
        Dim folderName As String = LongPath.EscapeFileName(videoTitle, "", True)
        Dim tempName = folderName

        While (True)
            Dim candidateDir = LongPath.Combine(dir, tempName)
            Dim candidateFile = candidateDir & ".xml"

            If Not LongPathDirectory.Exists(candidateDir) AndAlso Not LongPathFile.Exists(candidateFile) Then
                Return tempName
            Else
                count += 1
                tempName = String.Format("{0}({1})", folderName, count)
            End If
        End While
    End Function

    ''' <summary>
    ''' Returns Nothing for empty input or text that Date.Parse rejects; a parse failure is also
    ''' logged. Parsing follows the current culture.
    ''' </summary>
    Private Function ConvertBroadcastDate(ByVal dateTimeValue As String) As DateTime?
        Try
            If String.IsNullOrEmpty(dateTimeValue) Then
                Return Nothing
            Else
                Return Date.Parse(dateTimeValue)
            End If
        Catch ex As Exception
            Log(String.Format("An error has occurred while converting the broadcast date. Details: {0}", ex.ToString()))

            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the broadcast date from the ".edit" sidecar file that has the media file's base name.
    ''' Returns Nothing, which for DateTime means DateTime.MinValue, when the file, the element or
    ''' its text is missing.
    ''' </summary>
    Private Function GetBroadcastDate(ByVal fileName As String) As DateTime
        Dim editFilePath As String = Path.ChangeExtension(fileName, ".edit")
        Dim editFileInfo As FileInfo = New FileInfo(editFilePath)

        ' A "DVR_" prefix is stripped from the sidecar name, so "DVR_show.ts" looks for
        ' "show.edit" in the same directory.
        If editFileInfo.Name.StartsWith("DVR_") Then
            editFilePath = editFileInfo.Directory.FullName + "/" + editFileInfo.Name.Substring(4)
            editFileInfo = New FileInfo(editFilePath)
        End If

        If editFileInfo.Exists Then
            Dim xmlDoc As XmlDocument = New XmlDocument()
            ' With no resolver, Load fetches no external DTDs or entities.
            xmlDoc.XmlResolver = Nothing
            xmlDoc.Load(editFilePath)

            Dim broadcastDateElement As XmlElement = CType(xmlDoc.SelectSingleNode("/VideoRecorderLog/EditQueue/BroadcastDate"), XmlElement)

            If Not broadcastDateElement Is Nothing AndAlso broadcastDateElement.InnerText <> String.Empty Then
                Return Date.Parse(broadcastDateElement.InnerText)
            End If
        End If

        Return Nothing
    End Function


#End Region

#Region "Step 2 ListView Support"
    ''' <summary>
    ''' The raising TunerScheduleItem arrives as sender and is added to the step 2 list.
    ''' </summary>
    Private Sub OnAddStep2Item(sender As Object, e As EventArgs)
        AddStep2Item(step2ListView, CType(sender, TunerScheduleItem))
    End Sub
#End Region

#Region "Step 3 ListView Support"
    ''' <summary>
    ''' Marshals itself onto the UI thread. It adds the status and queue icons to a shared image
    ''' list keyed by resource name, then adds a row tagged with the item, but only if its media
    ''' file or temporary transcoding file exists.
    ''' </summary>
    Private Sub AddStep3Item(ByVal guiComponent As DVRListView, ByVal m_item As TunerOptimiseItem)
        If guiComponent.InvokeRequired Then
            guiComponent.Invoke(New System.Action(Of DVRListView, TunerOptimiseItem)(AddressOf AddStep3Item), guiComponent, m_item)
            Exit Sub
        End If

        ' Reuses the list's existing image list, so icons from earlier calls keep their indices. A
        ' new one uses 32-bit color and 36x36 images.
        Dim images = guiComponent.SmallImageList
        If IsNothing(images) Then
            images = New ImageList
            images.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
            images.ImageSize = New Size(36, 36)
        End If

        '--------Add Error icon---------------
        images.Images.Add(TunerComboBoxItem.GetIconResourceError(), TunerComboBoxItem.GetIconInformation)
        ' Indices are looked up by key after each Add, so the code does not depend on the order in
        ' which images were added.
        Dim errorIconIndex As Integer = images.Images.IndexOfKey(TunerComboBoxItem.GetIconResourceError)
        Log("errorIconIndex: " & errorIconIndex.ToString)

        '------------Add Information icon------------
        images.Images.Add(TunerComboBoxItem.GetIconResourceInformation(), TunerComboBoxItem.GetIconInformation)
        Dim informationIconIndex As Integer = images.Images.IndexOfKey(TunerComboBoxItem.GetIconResourceInformation)
        Log("informationIconIndex: " & informationIconIndex.ToString)

        'Plain Icon
        images.Images.Add(TunerComboBoxItem.GetIconResourcePlain(), TunerComboBoxItem.GetIconPlain)
        Dim plainIconIndex As Integer = images.Images.IndexOfKey(TunerComboBoxItem.GetIconResourcePlain)
        Log("plainIconIndex: " & plainIconIndex.ToString)

        images.Images.Add(TunerComboBoxItem.GetOptimiseQueuIconResource(m_item.Item.IconResource), TunerComboBoxItem.GetOptimiseQueueIcon(m_item.Item.IconResource))
        Dim optimiseQueueIconIndex As Integer = images.Images.IndexOfKey(TunerComboBoxItem.GetOptimiseQueuIconResource(m_item.Item.IconResource))
        Log("optimiseQueueIconIndex: " & optimiseQueueIconIndex.ToString)

        guiComponent.LargeImageList = images
        guiComponent.SmallImageList = images

        Dim actualFilepath As String = String.Empty
        Dim tempTranscodingFilepath As String = String.Empty

        ' For SourceType "0", Filename is relative to the tuner's capture directory, and a
        ' temporary transcoding name is derived from it. Otherwise Filename is used as a full
        ' path, and the temporary path stays empty, so its File.Exists test is False.
        If m_item.Item.SourceType.Equals("0") Then
            Dim tunerFriendlyId As Byte = m_item.TunerFriendlyID
            actualFilepath = Path.Combine(DirectShowUtils.Instance().GetTunerCaptureDiretory(tunerFriendlyId).FullName, m_item.Item.Filename)
            tempTranscodingFilepath = GetTempDVRTranscodingVideoName(actualFilepath)
        Else
            actualFilepath = m_item.Item.Filename
        End If

        If IO.File.Exists(actualFilepath) OrElse IO.File.Exists(tempTranscodingFilepath) Then
            Dim listItem As New ListViewItem(m_item.Item.Title, optimiseQueueIconIndex)
            listItem.UseItemStyleForSubItems = False
            listItem.Name = m_item.Item.Title
            ' The Tag carries the TunerOptimiseItem that the click, mouse-move and double-click
            ' handlers read.
            listItem.Tag = m_item
            guiComponent.Items.Add(listItem)
            ' The background alternates by the row's position in the list.
            listItem.BackColor = GetDVRListAlternativeBackColor(guiComponent.Items.IndexOf(listItem))

            'Add error sub item if any
            Dim iconIndex As Integer = plainIconIndex

            If m_item.Item.IsTranscodeError() Then
                iconIndex = errorIconIndex
            End If

            ' Puts an icon in column 1, the error column, of the new row: the error icon if the
            ' item has a transcode error, the plain icon otherwise.
            guiComponent.Add(guiComponent.Handle, guiComponent.Items.IndexOf(listItem), 1, "", 2UI, iconIndex)

        End If

        ' The context menu is set and the list refreshed even when no row was added.
        SetListViewContextMenu(guiComponent, Me.optimiseContextMenu, False)
        guiComponent.Refresh()
    End Sub

#End Region

End Class
