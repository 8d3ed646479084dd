' Runs the recorder form's startup. It resets a capture-path registry value, then checks the
' operating system, sound card, wmvcore.dll and DirectX, and closes the form on the fatal
' failures. It moves channel XML files into the capture folder. If the recording service starts,
' it loads tuner action files through GetEnabledTuners, warns about one tuner model and about
' unreadable DVB-T tuning files, and builds one record control per valid enabled tuner. It then
' blocks in WaitAll, up to ten seconds, on one reset event per tuner before laying out icons, the
' settings menu and the low disk space state. Helper routines delete capture-folder files that
' lack their companion files.
#Region "Imports"

Imports System.IO
Imports System.Threading
Imports OBLETRA
Imports CalbeVex
Imports System.Collections.Generic
Imports OBLETRA.DAL

Imports ElvaRia.Components.Configuration
Imports ElvaRia.Components.CommonFolder.CCommonFolder
Imports OBLETRA.Whiteboards.Service

Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities
Imports CaptureAndConvert.Task
Imports CaptureAndConvert.Graphs

#End Region

Partial Public Class CDVRMultipleCaptureDevices
    Inherits System.Windows.Forms.Form

#Region "Members for display low HD space message"

    ''' <summary>
    ''' Fixed threshold of 1610612736 bytes (1.5 GiB). Here it is only logged, next to
    ''' LowHDSpaceLowBound, before DisplayLowSpaceWarningMessage runs.
    ''' </summary>
    Private Const LowHDSpaceUpperBound As ULong = 1610612736
    ''' <summary>
    ''' Scales with the number of enabled tuners: CDVR_Load sets it to 209715200 bytes (200 MiB) per
    ''' tuner. It keeps its default of 0 when the recording service does not start.
    ''' </summary>
    Private Property LowHDSpaceLowBound As ULong

#End Region


    ''' <summary>
    ''' Each fatal prerequisite failure shows a message, resets the cursor, closes the form and
    ''' exits the handler. Exceptions that no inner block catches reach the outer catch, which also
    ''' logs them and closes the form.
    ''' </summary>
    Private Sub CDVR_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            ' After Win7 clean reinstall, a registry key pointing to the appdata appears to be causing DVR issues.
            If CalbeVex.Instance.IsDVRCapturePathRegistryInWindowsTemp() Then
                ' The reset happens before DirectShowUtils is initialised and before the capture
                ' folder is first resolved a few lines below.
                RegistryEditor.Instance.WriteCVLibraryRegistryValue(Constants.REG_CaptureFolder, "")
            End If

            DirectShowUtils.Instance.Init(ApplicationSource.DVR)

            ' The folder must exist because channel XML files are moved into it further down, and
            ' File.Move needs the target directory.
            Dim di As New DirectoryInfo(GetDVRCaptureFolder())
            If Not di.Exists Then
                di.Create()
            End If

            'Load settings to screen
            Try
                CConfig.DVR.CountryCode = CInt(ElvaRia.Resources.CountryCode)
                ' The loading screen is closed near the end of this handler. Any failure here,
                ' including the country code conversion, is ignored, so cvbls may stay Nothing,
                ' which the closing step checks for.
                cvbls = New CVBasicLoadScreen("ElvaRia Digital Video Recorder is loading." & vbCrLf & vbCrLf & "Please wait...", 300, 65)
                cvbls.ShowInTaskbar = False
                cvbls.Show()
                Application.DoEvents()
            Catch ex As Exception
            End Try

            ' check operating system requirements
            Try
                CheckDVROperatingSystemRequirements()
            Catch ex As Exception
                Log("Encountered an exception in CheckDVROperatingSystemRequirements" & vbCrLf & ex.ToString)
                MsgBox("The ElvaRia Digital Video Recorder detected that your operating system does not meet the system requirements to run the ElvaRia Digital Video Recorder." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")

                Me.Cursor = Cursors.Default
                Me.Close()
                Exit Sub
            End Try

            Try
                ' A RecorderException and any other exception are handled the same way: logged,
                ' reported as a missing sound card, and the form is closed.
                CaptureDeviceFinder.CheckSoundCardInstall()
            Catch ex As RecorderException
                Log("Encountered an exception in CheckSoundCardInstall" & vbCrLf & ex.ToString)
                MsgBox("The ElvaRia Digital Video Recorder could not detect a sound card." & vbCrLf & vbCrLf & "Please ensure that the sound card drivers are correctly installed.", MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                Me.Cursor = Cursors.Default
                Me.Close()
                Exit Sub
            Catch ex As Exception
                Log("Encountered an exception in CheckSoundCardInstall" & vbCrLf & ex.ToString)
                MsgBox("The ElvaRia Digital Video Recorder could not detect a sound card." & vbCrLf & vbCrLf & "Please ensure that the sound card drivers are correctly installed.", MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                Me.Cursor = Cursors.Default
                Me.Close()
                Exit Sub
            End Try

            ' Unlike the checks above, a failure here is only logged and loading continues.
            Try
                ' check video card information including OpenGL
                CheckDVRSystemRequirements()
            Catch ex As Exception
                Log("Encountered an exception in CheckDVRSystemRequirements" & vbCrLf & ex.ToString)
            End Try

            Me.Cursor = Cursors.AppStarting

            Try
                Dim DVRAppPath As String = AppDomain.CurrentDomain.BaseDirectory
                ' The single channels file is moved from the installation folder to the capture
                ' folder, replacing any copy already there. The *_DTTChannels.xml files are moved
                ' without deleting a target first, so an existing target makes File.Move throw;
                ' the remaining files then stay put and the error is only logged.
                Dim pathSource As String = Path.Combine(GetDVRCaptureFolder(), Constants.XML_FREEVIEW_CHANNELS)
                Dim pathOld As String = DVRAppPath & Constants.XML_FREEVIEW_CHANNELS
                If File.Exists(pathOld) Then
                    Me.LnLog(pathOld & " is located in DVR installation folder. Move it...")
                    If File.Exists(pathSource) Then
                        File.Delete(pathSource)
                    End If
                    File.Move(pathOld, pathSource)
                    Me.LogLn("File is moved.")
                End If

                Dim filesOld() As String = Directory.GetFiles(DVRAppPath, "*_DTTChannels.xml")
                For Each fileOld As String In filesOld
                    Me.LnLog(fileOld & " is located in DVR installation folder. Move it...")
                    pathSource = Path.Combine(GetDVRCaptureFolder(), Path.GetFileName(fileOld))
                    File.Move(fileOld, pathSource)
                    Me.LogLn("File is moved.")
                Next
            Catch ex As Exception
                Log("Encountered an exception in check and moving DVR xml files." & vbCrLf & ex.ToString)
            End Try

            Try
                ' check wmvcore.dll existance
                If Not File.Exists(Environment.GetFolderPath(Environment.SpecialFolder.System) & "\wmvcore.dll") Then
                    MsgBox("The ElvaRia Digital Video Recorder requires Windows Media Player 9 or above." & vbCrLf & vbCrLf & "Please upgrade the application and then try again.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
                    Me.Cursor = Cursors.Default
                    Me.Close()
                    Exit Sub
                End If
            Catch
            End Try

            Dim strArgumentDirectX As String = "na"
            Dim DirectXKey As Microsoft.Win32.RegistryKey

            Try
                ' If the key or the value is missing, the exception is swallowed and
                ' strArgumentDirectX stays "na". The next block then cannot index a second field,
                ' so it only logs and loading continues.
                DirectXKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\Microsoft\\DirectX")
                strArgumentDirectX = CStr(DirectXKey.GetValue("Version", ""))

                If strArgumentDirectX = "" Or strArgumentDirectX = "na" Then
                    MsgBox("The ElvaRia Digital Video Recorder requires DirectX 9.0 or above." & vbCrLf & vbCrLf & "Please download the latest release of DirectX from http://www.microsoft.com/directx.", MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                    Me.Cursor = Cursors.Default
                    Me.Close()
                    Exit Sub
                End If
            Catch
            End Try

            Try
                Dim variables As String
                variables = strArgumentDirectX
                Dim parts() As String = variables.Split(New Char() {"."c})
                ' Only the second dot-separated field is compared. "4.08.00" gives parts(1) = 8
                ' and closes the form, while "4.09.00" gives 9 and passes.
                If CInt(parts(1)) < 9 Then
                    MsgBox("The ElvaRia Digital Video Recorder requires DirectX 9.0 or above." & vbCrLf & vbCrLf & "Please download the latest release of DirectX from http://www.microsoft.com/directx", MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                    Me.Cursor = Cursors.Default
                    Me.Close()
                    Exit Sub
                End If
            Catch ex As Exception
                LogException(ex)
            End Try

            ' Update Local Space
            UpdateLocalSpace()
            ' Update Server Space
            UpdateServerSpace()

            LnLog("Check corruption of digital TV tuning files...")
            Dim alroTiaServiceController As New CDVRServiceController(cvbls)
            ' This flag gates all tuner setup. When it is False, allDevices is not loaded here,
            ' count stays 0 and only the settings link is hidden.
            Dim alroTiaServiceControllerStart As Boolean = alroTiaServiceController.CheckAndStartDVRRecordingService

            Dim count As Integer = 0
            If alroTiaServiceControllerStart Then

                ' GetEnabledTuners reads the tuner action files from this watch directory, so the
                ' directory is created first when it is missing.
                Dim pathWath = CalbeVex.Instance.GetALROTIAFileWatchDirectory
                Log("WatchPath: " & pathWath.FullName)
                ' Check the command path
                If Not pathWath.Exists Then
                    CalbeVex.Instance.CreateDirectory(pathWath)
                End If

                ' Get tuners
                GetEnabledTuners()
                count = GetNumberOfEnabledTuners()

                ' allDevices is still Nothing when GetEnabledTuners exits early because DVR is
                ' disabled. The form then closes without further setup.
                If Me.allDevices Is Nothing Then
                    Me.Close()
                    Exit Sub
                End If

                ' Add code to triger Colossus 2 warning message
                Try
                    Dim bExistC2Tuner As Boolean = False

                    For Each device In Me.allDevices
                        ' The stored display name is compared with the enum member's name string.
                        ' The loop stops at the first match.
                        If device.Key.TunerDisplayName.Equals([Enum].GetName(GetType(CaptureAndConvert.CV_TUNER), CaptureAndConvert.CV_TUNER.WINTV_Colossus2)) Then
                            bExistC2Tuner = True
                            Exit For
                        End If
                    Next
                    If bExistC2Tuner Then
                        Dim Colossus2Check As String = RegistryEditor.Instance.Read("Colossus2Check")
                        ' The warning shows at most once, because Colossus2Check is written as "1"
                        ' before the message box appears.
                        If String.IsNullOrEmpty(Colossus2Check) OrElse Not Colossus2Check.Equals("1") Then
                            RegistryEditor.Instance().Write("Colossus2Check", "1")

                            Dim sWarningMessage As String = "HDMI connections support High Definition Copy Protection (HDCP), as such devices connected to the Colossus 2 cards via HDMI, and that support HDCP, will be not display copy protected content." & vbCrLf & vbCrLf

                            MsgBox(sWarningMessage, MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")

                        End If
                    End If

                Catch ex As Exception
                    Log("Encountered an exception to display Colossus 2 tuner warning message.")
                End Try

                If count = 0 Then
                    ' The label only signals that no tuner is enabled; setup continues so the rest
                    ' of the form still initialises.
                    noCaptureDevicesLabel.Visible = True
                End If

                ' The multiplication widens the Integer count to ULong. For example, 4 tuners give
                ' 838860800 bytes and 0 tuners give 0.
                LowHDSpaceLowBound = CULng(count * 209715200UL)

                Log("Detected " & count & " enabled tuner cards.")
                Log("LowHDSpaceUpperBound: " & CalbeVex.Instance().GetFormattedHDSpace(LowHDSpaceUpperBound))
                Log("LowHDSpaceLowBound: " & CalbeVex.Instance().GetFormattedHDSpace(LowHDSpaceLowBound))

                ' This is called only after both bounds are set and logged.
                DisplayLowSpaceWarningMessage()

                ' One line is collected per tuner whose scanned DVB-T channel file exists but
                ' yields no network list, so a single message box can name them all.
                Dim invalidDvbXml As String = String.Empty
                For Each pair As KeyValuePair(Of XmlDVRTunerAction, Boolean) In allDevices
                    If pair.Value Then
                        ' Valid setting file
                        If pair.Key.IsValidFile Then
                            ' Only tuners with a valid setting file get their action queue wired
                            ' to OnAddStep2Item.
                            AddHandler ActionQueue.Instance(pair.Key.TunerFriendlyID).AddedCaptureItem, AddressOf Me.OnAddStep2Item
                        End If

                        If CDVRRecordControl.Instance(pair.Key.TunerFriendlyID).IsDTTChannleScanned(pair.Key.TunerFriendlyID) Then
                            ' The stored display name must parse to a CV_TUNER member. This parse
                            ' sits outside the inner Try, so a failure reaches the outer catch and
                            ' closes the form.
                            Dim tunerDisplayName As String = DirectShowUtils.Instance().GetTunerDisplayName(CType(System.Enum.Parse(GetType(CaptureAndConvert.CV_TUNER), pair.Key.TunerDisplayName), CaptureAndConvert.CV_TUNER))
                            ' Check if the channel file is corrupted
                            Try

                                Dim dvbChannelFile As FileInfo = DirectShowUtils.Instance().GetFreeViewXmlFileInfo(ApplicationSource.DVR, pair.Key.TunerFriendlyID)
                                If dvbChannelFile.Exists Then
                                    LnLog("[T" & pair.Key.TunerFriendlyID.ToString() & "] found " & dvbChannelFile.FullName & ". Checking if it is corrupted...")
                                    Dim DvbNetworkList As List(Of CaptureAndConvert.Graphs.DvbNetwork) = DirectShowUtils.Instance().GetDvbtNetworkList(dvbChannelFile.FullName)
                                    ' A Nothing list counts as corruption. A missing channel file
                                    ' is not reported.
                                    If IsNothing(DvbNetworkList) Then
                                        invalidDvbXml &= String.Format("- {0} (tuner {1})." & vbCrLf, tunerDisplayName, pair.Key.TunerFriendlyID.ToString())
                                    End If
                                End If


                            Catch ex As Exception
                                LogException(ex)
                            End Try
                        End If
                    End If
                Next

                If Not invalidDvbXml.Equals(String.Empty) Then
                    MsgBox(String.Format("The ElvaRia Digital Video Recorder detected invalid {0} tuning XML files on following TV tuners:", "Freeview (DVBT)") & vbCrLf & vbCrLf & invalidDvbXml & vbCrLf & String.Format("Please rescan to enable access to {0} channels.", "Freeview (DVBT)"), MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                End If

                ' This second pass over the same list builds a record control for each enabled
                ' tuner with a valid setting file. It also registers an unset event keyed by
                ' TunerFriendlyID, which the wait below blocks on.
                For Each pair As KeyValuePair(Of XmlDVRTunerAction, Boolean) In Me.allDevices
                    If pair.Value Then
                        ' check prefix
                        CheckAndRemoveDVR_Prefix(pair.Key.TunerFriendlyID)

                        If pair.Key.IsValidFile Then
                            ' It has a setting file

                            Me.cvEventListWaitForTunerQueueStart.Add(pair.Key.TunerFriendlyID, New ManualResetEvent(False))

                            Dim deviceControl As CDVRRecordControl = CDVRRecordControl.Instance(pair.Key.TunerFriendlyID)
                            ' Every record control gets the same location, (0, 32), so they sit on
                            ' top of one another.
                            deviceControl.Location = New Point(0, 32)

                            AddHandler deviceControl.OnTooltipContentUpdate, AddressOf Me.UpdateTooltipContent
                            AddHandler deviceControl.EventUpdateLocalSpace, AddressOf Me.OnUpdateLocalSpace
                            AddHandler deviceControl.DVBTChannelScanRequest, AddressOf Me.OnEventDVBTChannelScanRequest
                            AddHandler deviceControl.OnTunerActionQueueStarted, AddressOf Me.OnTunerActionQueueStarted

                            Me.deviceControls.Add(deviceControl)
                        End If
                    End If
                Next
                ' Controls are added to the form only after every tuner has been wired up.
                For Each devControl As CDVRRecordControl In Me.deviceControls
                    Me.Controls.Add(devControl)
                    Me.Log("deviceControl " & devControl.TunerFriendlyID.ToString() & " is initialized.")
                Next
            Else
                VideoSettingsLinkLabel.Hide()
            End If
            Me.Log("cvEventListWaitForTunerQueueStart size: " & Me.cvEventListWaitForTunerQueueStart.Count.ToString)

            ' Wait for all job DVRRecordControl Done
            Try
                Me.LogLn("Blocked. Wait for tuners to complete tuner initialization...")
                ' The events were created unset. WaitAll returns after at most 10000 ms whether or
                ' not they were set, and retValue is only logged, so loading continues either way.
                Dim arrayEvents As ManualResetEvent() = Me.cvEventListWaitForTunerQueueStart.Values.ToArray()
                Dim retValue = WaitAll(arrayEvents, 10000, True)
                Me.LnLog("UnBlocked. Tuner initialization done, retValue: " & retValue.ToString)

                ' Each event is closed and the collection dropped once the wait returns, whatever
                ' retValue was.
                For Each mreItem As KeyValuePair(Of Integer, ManualResetEvent) In Me.cvEventListWaitForTunerQueueStart
                    If Not IsNothing(mreItem) Then
                        mreItem.Value.Close()
                    End If
                Next
                Me.cvEventListWaitForTunerQueueStart.Clear()

                Me.cvEventListWaitForTunerQueueStart = Nothing

                Try
                    ' A failure while filling the step 2 list is ignored. A failure in
                    ' populateOptimiseListView reaches the catch below and is logged.
                    Me.populateStep2ListView()
                Catch ex As Exception

                End Try

                Me.populateOptimiseListView()
            Catch ex As Exception
                LogException(ex)
            End Try

            ' With no device list, every icon slot from 1 to 6 is disabled.
            If IsNothing(Me.allDevices) Then
                For i As Byte = 1 To 6
                    Me.DisableTunerIcon(i)
                Next
            Else
                ' Icon positions follow list order, not tuner ID. If tuners 2 and 5 are the
                ' enabled ones, they take positions 1 and 2, and each tuner's index icon and
                ' number icon share one position.
                Dim TunerIconIndex As Byte = 1
                For Each pair As KeyValuePair(Of XmlDVRTunerAction, Boolean) In Me.allDevices
                    If pair.Value Then
                        ' Enable IconIndex
                        Me.GetTunerIconControl(pair.Key.TunerFriendlyID, True).Location = Me.GetTunerIconPosition(TunerIconIndex)

                        ' Enable IconNumber
                        Me.GetTunerIconControl(pair.Key.TunerFriendlyID, False).Location = Me.GetTunerIconPosition(TunerIconIndex)

                        ' Increase tunerIconIndex
                        TunerIconIndex = CByte(TunerIconIndex + 1)
                    Else
                        ' Disable Both Iconindex and IconNumber
                        Me.DisableTunerIcon(pair.Key.TunerFriendlyID)
                    End If
                Next
                ' Disable un-used tuner icons
                If Me.allDevices.Count < 6 Then
                    ' IDs above the list length are disabled; with 2 devices listed, icons 3 to 6
                    ' are disabled.
                    For i As Byte = CByte(Me.allDevices.Count + 1) To 6
                        Me.DisableTunerIcon(i)
                    Next
                End If
            End If

            Me.VideoSettingsContextMenu = New ContextMenu()
            ' Tuner Settings is added only when DVR is enabled. VideoSettingsContextMenu_Popup
            ' refreshes its enabled state each time the menu opens.
            Me.VideoSettingsContextMenu.MenuItems.Add("Recording Folder", AddressOf showRecordingFolderSettings)

            If Me.IsDVREnabled Then
                Me.VideoSettingsContextMenu.MenuItems.Add("Tuner Settings", AddressOf ShowDevicesSettings)
            End If

            Me.VideoSettingsLinkLabel.ContextMenu = Me.VideoSettingsContextMenu
            AddHandler Me.VideoSettingsContextMenu.Popup, AddressOf VideoSettingsContextMenu_Popup

            If Not IsNothing(Me.cvbls) Then
                Me.cvbls.Close()
                Me.cvbls = Nothing
            End If

            Me.BringToFront()

            If count > 0 Then
                ' Activates the first enabled tuner in list order. This is reached only when count
                ' is above zero.
                Me.ActiveDeviceControl(Me.allDevices.Find(Function(pair) pair.Value).Key.TunerFriendlyID)
            End If

            ' Function that should be disabled when the Low HD Space
            SetFunctionWhenLowHDSpace()

            ' Enable the low hd space detect timer unless the space is already low
            If Me.GetHDSpaceStatus <> HDSpaceStatus.LOW_HD Then
                ' When disk space is already low, the timer stays off, and
                ' SetFunctionWhenLowHDSpace has already hidden the editing functions.
                Me.lowHDSpaceDetectTimer.Enabled = True
            End If

            ' Remove the transcoding files which don't have a target file in MediaSink
            Me.RemoveAbortedTranscodingFiles()

            Me.Cursor = Cursors.Default

        Catch ex As Exception

            ' Any unhandled startup failure is logged, reported with its message, and the form is
            ' closed.
            LogException(ex)
            MsgBox(String.Format("The ElvaRia Digital Video Recorder encountered a fatal error whilst inilization.{0}Please try to restart the ElvaRia Digital Video Recorder.", vbCrLf & vbCrLf & ex.Message), MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")

            Me.Cursor = Cursors.Default
            Me.Close()

        End Try

    End Sub

    ''' <summary>
    ''' Waits on every handle by queuing one ThreadFactory work item per handle. Each item blocks on
    ''' its handle, marks its slot in waitResults and sets allFinished only if it then finds every
    ''' slot True, so the last handle to finish releases the caller. A negative timeout waits
    ''' without limit. The result is True only if every slot is True after the wait. With an empty
    ''' array no item runs, the full timeout elapses and True is returned.
    ''' </summary>
    Private Function WaitAll(ByVal waitHandles As WaitHandle(), ByVal millisecondsTimeout As Integer, ByVal exitContext As Boolean) As Boolean
        LnLog("WaitAll...")
        Me.Log("waitHandles size: " & waitHandles.Length.ToString)

        Dim allFinished As ManualResetEvent = New ManualResetEvent(False)
        Dim retValue As Boolean = True
        Dim waitResults As List(Of Boolean) = New List(Of Boolean)(waitHandles.Length)

        For i As Integer = 0 To waitHandles.Length - 1
            waitResults.Add(False)

            ' Per-iteration copies give each lambda its own slot index and handle.
            Dim callBackValue As Integer = i
            Dim waitItem As WaitHandle = waitHandles(i)
            ThreadFactory.QueueUserWorkItem(Function()
                                                Try
                                                    waitItem.WaitOne()
                                                Catch ex As Exception
                                                    ' An exception while waiting is logged, and the slot
                                                    ' is still marked True below.
                                                    Me.LogException(ex)
                                                End Try

                                                ' The lock makes marking a slot and scanning all
                                                ' slots one step, so only the item that completes
                                                ' the set calls allFinished.Set.
                                                SyncLock waitResults
                                                    waitResults(callBackValue) = True

                                                    For Each mresultValue As Boolean In waitResults
                                                        If Not mresultValue Then
                                                            Return False
                                                        End If
                                                    Next

                                                    allFinished.Set()
                                                End SyncLock
                                                Return True
                                            End Function)
        Next

        If millisecondsTimeout < 0 Then
            allFinished.WaitOne()
        Else
            Me.Log("Blocked. AllFinished.WaitOne(millisecondsTimeout, exitContext)...")
            allFinished.WaitOne(millisecondsTimeout, exitContext)
            Me.Log("Unblocked. AllFinished.WaitOne(millisecondsTimeout, exitContext).")
        End If

        ' The results are read under the same lock because work items may still be writing after a
        ' timeout.
        SyncLock waitResults
            For Each re In waitResults
                Me.Log(String.Format("waitResults({0}):{1}", waitResults.IndexOf(re).ToString, re.ToString))
                If Not re Then
                    retValue = False
                    Exit For
                End If
            Next
        End SyncLock

        Return retValue
    End Function

    Private Sub VideoSettingsContextMenu_Popup(sender As System.Object, e As System.EventArgs)
        Dim mi As MenuItem
        For Each mi In Me.VideoSettingsContextMenu.MenuItems
            If mi.Text = "Tuner Settings" Then
                ' Tuner Settings is enabled only while at least one device is listed.
                mi.Enabled = Me.allDevices.Count > 0
                Exit For
            End If
        Next
    End Sub

    Private Sub SetFunctionWhenLowHDSpace()
        ' While the status is LOW_HD, the edit menu item is hidden and the edit button is
        ' disabled.
        Dim IsLowHDSpace As Boolean = (Me.GetHDSpaceStatus = HDSpaceStatus.LOW_HD)
        Me.EditRecordingToolStripMenuItem.Visible = Not IsLowHDSpace
        Me.startEditButton.Enabled = Not IsLowHDSpace
    End Sub

    Private Sub CheckOrphanChapterizationFiles()

        Dim di As New DirectoryInfo(GetDVRCaptureFolder())
        ' Remove the .chapterization.xml file which doesnt have a associated .add file
        For Each chapterizationFile As FileInfo In di.GetFiles("*.chapterization.xml")
            ' Strips the ".chapterization.xml" suffix, appends ".edit" and then swaps that for
            ' ".add". For example, rec1.chapterization.xml is kept only if rec1.add exists.
            Dim associatedEditFile As New FileInfo(chapterizationFile.FullName.Remove(chapterizationFile.FullName.Length - ".chapterization.xml".Length) & ".edit")
            Dim associatedAddFile As New FileInfo(Path.ChangeExtension(associatedEditFile.FullName, ".add"))
            If Not associatedAddFile.Exists Then
                chapterizationFile.Delete()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Deletes each capture-folder file with the given extension that has no .edit file of the same
    ''' base name; rec1 with that extension is removed when rec1.edit is absent.
    ''' </summary>
    Private Sub CheckOrphanVideoFiles(ByVal fileExtension As String)
        For Each f As String In Directory.GetFiles(GetDVRCaptureFolder(), "*" & fileExtension)
            Dim fi As New FileInfo(f)
            Dim associatedEditFile As New FileInfo(Path.ChangeExtension(f, ".edit"))
            If Not associatedEditFile.Exists Then
                fi.Delete()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Files with the FILE_EXTENSION_SRT extension are kept only when a file with the same base
    ''' name and the FILE_EXTENSION_DVRMS extension exists.
    ''' </summary>
    Private Sub CheckOrphanSRTFiles()
        For Each f As String In Directory.GetFiles(GetDVRCaptureFolder(), "*" & Constants.FILE_EXTENSION_SRT)
            Dim fi As New FileInfo(f)
            Dim associatedEditFile As New FileInfo(Path.ChangeExtension(f, Constants.FILE_EXTENSION_DVRMS))
            If Not associatedEditFile.Exists Then
                fi.Delete()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds allDevices from the watch directory's T*_action.xml files, but only when allDevices
    ''' is still Nothing, adding each valid action as enabled; GetEnabledDevices then processes the
    ''' list. If the enabled count exceeds CConfig.DVR.MaxTunersCount, DevicesSettingsForm is shown
    ''' modally with every listed action. The list is processed again only if that dialog returns
    ''' OK.
    ''' </summary>
    Private Sub GetEnabledTuners()
        If Not IsDVREnabled() Then Exit Sub

        ' Get DVR tuning file from queueXML
        Dim queueFilesArray() As FileInfo = CalbeVex.Instance.GetALROTIAFileWatchDirectory.GetFiles("T*_action.xml")
        ' GetFiles returns an empty array rather than Nothing, so with DVR enabled and no action
        ' files, allDevices becomes an empty list.
        If Not IsNothing(queueFilesArray) AndAlso IsNothing(Me.allDevices) Then
            Me.allDevices = New List(Of KeyValuePair(Of XmlDVRTunerAction, Boolean))((queueFilesArray.Count))
            For Each actionFile As FileInfo In queueFilesArray
                ' The tuner number is the single character after the leading T, so T3_action.xml
                ' gives 3. A non-digit there makes the Byte conversion throw.
                Dim savedAction As XmlDVRTunerAction = CalbeVex.Instance.ReadXmlDVRTunerAction(CalbeVex.Instance.GetWatchXMLQueueDVRAction(CalbeVex.Instance.GetALROTIAFileWatchDirectory.FullName, CType(actionFile.Name.Substring(1, 1), Byte)))
                If savedAction.IsValidFile Then
                    Me.allDevices.Add(New KeyValuePair(Of XmlDVRTunerAction, Boolean)(savedAction, True))
                End If
            Next
        End If

        If Not IsNothing(Me.allDevices) Then
            ' Check all xml files,remove duplicate files and set enabled tuners
            Me.GetEnabledDevices(Me.allDevices)
            Dim EnabledTunerCount As Integer = Me.GetNumberOfEnabledTuners
            If EnabledTunerCount > ElvaRia.Components.Configuration.CConfig.DVR.MaxTunersCount Then
                Dim savedActionList As List(Of XmlDVRTunerAction) = New List(Of XmlDVRTunerAction)()
                For Each pair As KeyValuePair(Of XmlDVRTunerAction, Boolean) In Me.allDevices
                    savedActionList.Add(pair.Key)
                Next

                Dim deviceSettingsForm As DevicesSettingsForm = New DevicesSettingsForm(savedActionList)
                deviceSettingsForm.TopMost = True
                If deviceSettingsForm.ShowDialog() = Windows.Forms.DialogResult.OK Then
                    Me.GetEnabledDevices(Me.allDevices)
                End If
                ' Lets pending window messages run after the dialog closes, before loading
                ' continues.
                Application.DoEvents()
            End If
        End If
    End Sub

End Class
