' Hosts the per-tuner recording panel of a digital video recorder. It is a WinForms user control
' that previews, records and scans channels for one of six tuners, and callers reach it through
' the shared Instance factory. UI handlers and queue callbacks do not drive the capture hardware
' themselves. They store a TunerActions value through SetTunerAction, and the background control
' thread started on Load wakes on an AutoResetEvent, reads that value, and either submits a Tuner
' item through AddTunerAction or renders the SBE preview graph. The per-tuner ActionQueue reports
' back through events attached in SetActionQueueEvents, whose handlers update controls and often
' set the next action. The UI thread, the control thread, pool timers and WMI callbacks all share
' TunerAction (guarded by a reader/writer lock), the low-disk flag (guarded by a shared lock),
' DVBParam, SBEProfile and the scan flag.
Option Strict Off
Option Explicit On

Imports System.Management
Imports System.Net.Dns
Imports System.IO
Imports System.Threading
Imports System.Runtime.CompilerServices

Imports CaptureAndConvert
Imports CaptureAndConvert.Graphs
Imports CaptureAndConvert.Utilities
Imports CalbeVex
Imports OBLETRA.TunerConfig
Imports OBLETRA


Partial Public Class CDVRRecordControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised from the scan button. The scan itself starts in InitDVBTChannelScan, which is reached
    ''' from OnEventDVBTChannelScanInit or from OnFormLoad when a scan is already under way.
    ''' </summary>
    Public Event DVBTChannelScanRequest As EventHandler
    ''' <summary>
    ''' Raised after a manual or scheduled recording has been told to stop, so listeners can refresh
    ''' their free-space figures.
    ''' </summary>
    Public Event EventUpdateLocalSpace As EventHandler
    ''' <summary>
    ''' Raised by SubmitTunerAction. The new TunerScheduleItem travels as the sender, not in the
    ''' event args.
    ''' </summary>
    Public Event AddTunerAction As EventHandler
    ''' <summary>
    ''' Raised by SetTooltip with the tuner number and the new text whenever the preview tooltip
    ''' changes.
    ''' </summary>
    Public Event OnTooltipContentUpdate As TooltipContentUpdateHandler

    ''' <summary>
    ''' Raised from the Finally block in OnFormLoad, with the tuner number (a Byte) as sender and
    ''' Nothing as args. It fires even when channel loading returned early.
    ''' </summary>
    Public Event OnTunerActionQueueStarted As EventHandler

    Private Delegate Sub RenderSBESource(ByVal guiComponent As Panel)
    Public Delegate Sub TooltipContentUpdateHandler(ByVal deviceControlIndex As Integer, ByVal content As String)

    ''' <summary>
    ''' Pool timer that ticks every 1000 ms during a scheduled recording. OnRenderSBESource creates
    ''' it with the Tuner as its state, and DisposeRecordingProgressUpdateTimer releases it.
    ''' </summary>
    Private recordingProgressUpdateTimer As Threading.Timer

    ' Tune and preview DVB-T/DVB-S or other TV signals
    Private _dvbServiceList As List(Of ICVTunerInput) = Nothing

    ''' <summary>
    ''' Scan figures are held as strings because they are only drawn as text by
    ''' DrawDVBTTVChannelScanProgress. UpdateScanDVBTProgress writes them on the UI thread.
    ''' </summary>
    Private numScannedChannels As String = "0"
    Private scanDonePercentage As String = "0"

    ''' <summary>
    ''' True from InitDVBTChannelScan until FinalizeDVBTChannelScan. It switches the preview paint
    ''' to scan progress and keeps the polling loop in OnReadScanDVBTProgress running, so clearing
    ''' it is what ends that thread.
    ''' </summary>
    Private scanningDigitalTv As Boolean = False

    ''' <summary>
    ''' Manual-recording counter. It goes up by one per manualRecordingTimer tick and is displayed
    ''' as seconds. elapsedTimeTarget is the count at which the tick handler asks for a stop.
    ''' </summary>
    Private elapsedTimeCounter As Integer = 0
    Private elapsedTimeTarget As Integer = 0

    ''' <summary>
    ''' Menus swapped onto the schedule list: the full menu once an item is listed, the add-only
    ''' menu when the list is empty.
    ''' </summary>
    Public scheduleContextMenu As ContextMenu
    Public emptyScheduleContextMenu As ContextMenu

    Private nextScheduledRecordingStart As DateTime

    Private rwLock As Threading.ReaderWriterLock
    ''' <summary>
    ''' Sub-channel name of the stream last rendered. The schedule dialog receives it as its default
    ''' channel.
    ''' </summary>
    Private previewChannel As String
    Private _attemptedCaptureFileName As String

    ''' <summary>
    ''' Preview graph drawing into the preview panel, or Nothing when no preview runs.
    ''' OnRenderSBESource builds it and DisposeSBERenderGraph tears it down.
    ''' </summary>
    Private timeShiftSourceGraph As CaptureGraph = Nothing

    ''' <summary>
    ''' Tuner number from 1 to 6. It selects slot TunerFriendlyID - 1 in _instance and is the key
    ''' for ActionQueue, DVRActionFileWatcher, registry reads and log prefixes.
    ''' </summary>
    Public Property TunerFriendlyID As Byte

    ''' <summary>
    ''' Six slots, one per tuner number. Instance fills them lazily and CDVRRecordControl_Disposed
    ''' empties them.
    ''' </summary>
    Private Shared _instance As IList(Of CDVRRecordControl)

    ' Event objects for worker threads
    Protected _queueEvent As New System.Threading.AutoResetEvent(False)

    ' Main control thread for each DVR tuner
    Protected _controlThread As Threading.Thread

    ''' <summary>
    ''' Profile file name combined with the tuner's capture directory when the graph is built. An
    ''' empty value makes IsValidSBEProfile return False.
    ''' </summary>
    Private Property SBEProfile As String = String.Empty
    ''' <summary>
    ''' Pending command for the control thread. SetTunerAction writes it under TunerActionRWLock and
    ''' GetTunerAction reads it under the same lock, but the control thread's Select reads the
    ''' property directly.
    ''' </summary>
    Private Property TunerAction As TunerActions = TunerActions.None
    ''' <summary>
    ''' DVB service for the next tune. Nothing stands for the composite input (see IsExternalInput).
    ''' The ID getters dereference it, so it must be set before any DVB-T action that reads tuning
    ''' IDs.
    ''' </summary>
    Private Property DVBParam As ICVTunerInput = Nothing
    ''' <summary>
    ''' Entries built by GetCaptureInputItemList. GetDVBChannel searches this list to map tuning IDs
    ''' back to a combo entry.
    ''' </summary>
    Private Property DVBChannelList As List(Of ChannelToVideoInputMap)
    ''' <summary>
    ''' Turned False when the WMI watcher sees the logon screen process start or when a remote
    ''' session disconnects, and back to True when that process ends. OnRenderSBESource builds no
    ''' graph while it is False.
    ''' </summary>
    Private Property WindowsDesktopOn As Boolean = True

    ''' <summary>
    ''' WMI watchers for process creation and deletion. They are created in OnHandleCreated and
    ''' stopped and disposed in OnHandleDestroyed.
    ''' </summary>
    Private WMIStartWatcher As ManagementEventWatcher
    Private WMIStopWatcher As ManagementEventWatcher

    ''' <summary>
    ''' Set by OnFormLoad when no network in the tuning file has a first service with a channel
    ''' number above zero. It is drawn over the preview when the control becomes visible and cleared
    ''' when a new scan starts.
    ''' </summary>
    Dim legacyTuningXmlFileMsg As String = String.Empty

    ''' <summary>
    ''' Shared between the UI thread, the control thread and queue callbacks. Both acquire calls
    ''' wait up to 10 seconds.
    ''' </summary>
    Private TunerActionRWLock As New Threading.ReaderWriterLock
    ''' <summary>
    ''' Low-disk state copied from CDVRMultipleCaptureDevices.LowHDSpaceEvent. It is read through
    ''' EnoughHDSpace, and HDSpace supplies the figure in the refusal message.
    ''' </summary>
    Private Property IsLowHDSpace As Boolean = False
    Private Property HDSpace As ULong = 0

    Private Shared _syncLockObj As Object = New Object()
    Private Shared _subtitlesCanBeRecordNotified As Boolean = False
    ''' <summary>
    ''' Lock for IsLowHDSpace and HDSpace. It is Shared, so every tuner control contends for the
    ''' same lock even though the fields are per instance.
    ''' </summary>
    Private Shared LowHDSpaceSyncObj As Object = New Object()

    ''' <summary>
    ''' Returns the control for a tuner number, clamping it to the range 1 to 6 first: 0 becomes 1
    ''' and 9 becomes 6, so the slot index always stays within the six slots. The first request for
    ''' a number also builds the control, then initializes and starts that tuner's file watcher, and
    ''' then sets up and initializes its action queue, in that order.
    ''' </summary>
    Public Shared Function Instance(ByVal tunerFriendlyID As Byte) As CDVRRecordControl
        If tunerFriendlyID > 6 Then
            tunerFriendlyID = 6
        End If
        If tunerFriendlyID < 1 Then
            tunerFriendlyID = 1
        End If

        ' The list is filled with six Nothing entries so each tuner number has a fixed slot to
        ' test and assign.
        If IsNothing(_instance) Then
            _instance = New List(Of CDVRRecordControl)(6)
            For i As Integer = 0 To 5
                _instance.Add(Nothing)
            Next
        End If

        ' A slot is Nothing before first use and again after CDVRRecordControl_Disposed clears it.
        ' A disposed tuner therefore gets a new control and new watcher setup on its next request.
        If IsNothing(_instance(tunerFriendlyID - 1)) Then
            _instance(tunerFriendlyID - 1) = New CDVRRecordControl(tunerFriendlyID)
            DVRActionFileWatcher.Instance(tunerFriendlyID).Initialize()
            DVRActionFileWatcher.Instance(tunerFriendlyID).OnStart()
            ActionQueue.Instance(tunerFriendlyID).SetDVRControllerEvents(tunerFriendlyID, True)
            ActionQueue.Instance(tunerFriendlyID).Initialize()
        End If

        Return _instance(tunerFriendlyID - 1)
    End Function

    ''' <summary>
    ''' Wires up the UI and events but does not start the control thread; CDVRRecordControl_Load
    ''' starts it. The constructor is Protected, so outside code goes through Instance.
    ''' </summary>
    Protected Sub New(ByVal m_tunerFriendlyID As Byte)

        ' This call is required by the designer.
        InitializeComponent()

        ' On small screens the control sizes itself to its content, uses an 8.25-point font, and
        ' widens the single list column to the list width minus 10.
        If CalbeVex.Instance().IsSmallScreenDVR() Then
            AutoSize = True
            AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
            Me.Font = New System.Drawing.Font("Segoe UI", 8.25!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
            startDateTimeColumnHeader.Width = scheduledItemListView.Width - 10
        End If

        TunerFriendlyID = m_tunerFriendlyID
        tunerInputComboBoxUC.TunerFriendlyID = m_tunerFriendlyID

        AddHandler tunerInputComboBoxUC.TunerComboBoxAccessDenied, AddressOf OnTunerComboBoxAccessDenied
        ' These are Shared events, so every constructed control subscribes, and one raise reaches
        ' all tuner controls.
        AddHandler CDVRMultipleCaptureDevices.LowHDSpaceEvent, AddressOf OnLowHDSpaceEvent
        AddHandler CDVRMultipleCaptureDevices.DVBTChannelScanInit, AddressOf OnEventDVBTChannelScanInit

        muteSoundCheckBox.Visible = True
        muteLabel.Visible = True

        scheduleContextMenu = New ContextMenu
        scheduleContextMenu.MenuItems.Add("Add Schedule Item", AddressOf addScheduleItem)
        scheduleContextMenu.MenuItems.Add("Remove Schedule Item", AddressOf removeScheduleItem)

        emptyScheduleContextMenu = New ContextMenu
        emptyScheduleContextMenu.MenuItems.Add("Add Schedule Item", AddressOf addScheduleItem)

        previewChannel = String.Empty

        ' The thread is created here but started in Load, which relies on its state still being
        ' Unstarted. It runs as a background thread so it does not keep the process alive.
        _controlThread = ThreadFactory.CreateThread(New Threading.ThreadStart(AddressOf ControlThreadStart))
        _controlThread.Name = "TunerController main thread"
        _controlThread.IsBackground = True

        ' Owner-drawn buttons copy their designer text and get the same enabled and disabled
        ' images. The same four steps repeat for each button below.
        startManualRecordButton.TextToDraw = startManualRecordButton.Text
        startManualRecordButton.BackgroundImageEnabled = My.Resources.Resources.button_136x24
        startManualRecordButton.BackgroundImageDisabled = My.Resources.Resources.button_136x24disabled
        startManualRecordButton.SetButtonColors()

        stopManualRecordButton.TextToDraw = stopManualRecordButton.Text
        stopManualRecordButton.BackgroundImageEnabled = My.Resources.Resources.button_136x24
        stopManualRecordButton.BackgroundImageDisabled = My.Resources.Resources.button_136x24disabled
        stopManualRecordButton.SetButtonColors()

        stopScheduledRecordingButton.TextToDraw = stopScheduledRecordingButton.Text
        stopScheduledRecordingButton.BackgroundImageEnabled = My.Resources.Resources.button_136x24
        stopScheduledRecordingButton.BackgroundImageDisabled = My.Resources.Resources.button_136x24disabled
        stopScheduledRecordingButton.SetButtonColors()

        newScheduleItemButton.TextToDraw = newScheduleItemButton.Text
        newScheduleItemButton.BackgroundImageEnabled = My.Resources.Resources.button_136x24
        newScheduleItemButton.BackgroundImageDisabled = My.Resources.Resources.button_136x24disabled
        newScheduleItemButton.SetButtonColors()

        dvbtChannelScanButton.TextToDraw = dvbtChannelScanButton.Text
        dvbtChannelScanButton.BackgroundImageEnabled = My.Resources.Resources.button_136x24
        dvbtChannelScanButton.BackgroundImageDisabled = My.Resources.Resources.button_136x24disabled
        dvbtChannelScanButton.SetButtonColors()

        sbeRenderRefreshButton.TextToDraw = sbeRenderRefreshButton.Text
        sbeRenderRefreshButton.BackgroundImageEnabled = My.Resources.Resources.button_136x24
        sbeRenderRefreshButton.BackgroundImageDisabled = My.Resources.Resources.button_136x24disabled
        sbeRenderRefreshButton.SetButtonColors()
    End Sub

    Private Sub dvbtChannelScanButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles dvbtChannelScanButton.Click
        RaiseEvent DVBTChannelScanRequest(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' A user refresh passes displayWarningMsg True, so a blocked refresh shows a message box
    ''' instead of only a status line.
    ''' </summary>
    Private Sub sbeRenderRefreshButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles sbeRenderRefreshButton.Click
        RefreshSBE(True, False)
    End Sub

    ''' <summary>
    ''' Tears down this tuner's watcher and queue and empties its slot so Instance builds a new
    ''' control next time. The queue's controller events are switched off before the queue is
    ''' disposed.
    ''' </summary>
    Private Sub CDVRRecordControl_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ActionQueue.Instance(TunerFriendlyID).SetDVRControllerEvents(TunerFriendlyID, False)
        DVRActionFileWatcher.Instance(TunerFriendlyID).Dispose()
        ActionQueue.Instance(TunerFriendlyID).Dispose()


        If Not IsNothing(_instance) Then
            If Not IsNothing(_instance(TunerFriendlyID - 1)) Then
                _instance(TunerFriendlyID - 1) = Nothing
            End If
        End If

    End Sub

    ''' <summary>
    ''' Starts the control thread on the first load and moves the slower start-up work in OnFormLoad
    ''' onto a pool thread, so loading the control is not held up.
    ''' </summary>
    Private Sub CDVRRecordControl_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Try

            LnLog("Form_load")

            UpdateTunerStatusMsg("Ready ...")

            ' Get the main control thread going
            If (_controlThread.ThreadState And Threading.ThreadState.Unstarted) > 0 Then
                ' ThreadState is a flag set, and masking it with Unstarted makes a later Load skip
                ' Start on a thread that already runs; a second Start would throw.
                _controlThread.Start()
            End If

            ThreadFactory.QueueUserWorkItem(AddressOf OnFormLoad)

            LogLn("Form_load DONE.")
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Hiding the preview host and removing the schedule menu is one-way here. The menu returns
    ''' when populateScheduleListView or AddScheduleItemToListView runs.
    ''' </summary>
    Private Sub CDVRRecordControl_EnabledChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.EnabledChanged
        PreviewHost.Visible = Enabled
        If Not Me.Enabled Then
            scheduledItemListView.ContextMenu = Nothing
        End If
    End Sub

    Private Sub startManualRecordButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles startManualRecordButton.Click
        StartManualCapture(True)
    End Sub


    ''' <summary>
    ''' Synchronized locks on this instance, so this handler and the two Synchronized removal
    ''' methods never run at the same time.
    ''' </summary>
    <MethodImplAttribute(MethodImplOptions.Synchronized)> _
    Private Sub stopManualRecordButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles stopManualRecordButton.Click
        StopManualCapture(True)
    End Sub

    ''' <summary>
    ''' The session-switch hook and the WMI watchers are tied to the window handle. A failure while
    ''' registering them is swallowed, and the base call in Finally still completes the handle
    ''' setup.
    ''' </summary>
    Protected Overrides Sub OnHandleCreated(ByVal e As EventArgs)
        Try
            ' Catch when user disconnect from an existing RDP session
            ' in order to quit the fullscreen mode.
            ' This is needed since, WMI do not catch the event at a logon user state.
            AddHandler Microsoft.Win32.SystemEvents.SessionSwitch, AddressOf SystemEvents_SessionSwitch
            RegisterWindowsProcessInstanceEvent()


        Catch ex As Exception

        Finally
            MyBase.OnHandleCreated(e)
        End Try


    End Sub

    ''' <summary>
    ''' Undoes OnHandleCreated. Each watcher is stopped before its handler is removed and it is
    ''' disposed, and the field is set to Nothing so a later handle re-creation starts clean.
    ''' </summary>
    Protected Overrides Sub OnHandleDestroyed(ByVal e As EventArgs)
        RemoveHandler Microsoft.Win32.SystemEvents.SessionSwitch, AddressOf SystemEvents_SessionSwitch

        If Not IsNothing(WMIStartWatcher) Then
            WMIStartWatcher.Stop()
            RemoveHandler WMIStartWatcher.EventArrived, AddressOf OnStartEventArrived
            WMIStartWatcher.Dispose()
            WMIStartWatcher = Nothing
        End If

        If Not IsNothing(WMIStopWatcher) Then
            WMIStopWatcher.Stop()
            RemoveHandler WMIStopWatcher.EventArrived, AddressOf OnStopEventArrived
            WMIStopWatcher.Dispose()
            WMIStopWatcher = Nothing
        End If

        MyBase.OnHandleDestroyed(e)
    End Sub

    ''' <summary>
    ''' Text drawn with CreateGraphics is not retained by the panel, so the rescan warning is drawn
    ''' again each time the control becomes visible.
    ''' </summary>
    Private Sub CDVRRecordControl_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Visible Then
            If Not legacyTuningXmlFileMsg.Equals(String.Empty) Then
                DrawRescanWarningMsg()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on its own thread for the length of a scan. The Object argument is converted to Boolean
    ''' by late binding. With a reset, it first writes a zero progress file so earlier figures are
    ''' not shown, then reads the progress file every 2 seconds.
    ''' </summary>
    Private Sub OnReadScanDVBTProgress(ByVal resetScanProgress As Object)
        Try
            UpdateTunerStatusMsg(String.Format("Scan {0} ...", "Freeview (DVBT)"))

            If resetScanProgress Then
                Dim xmlProgress As New XmlDVRScanDVBTProgress
                xmlProgress.ScanProgress = 0
                xmlProgress.NumberOfChannelsFound = 0
                CalbeVex.Instance().WriteXmlDVRScanDVBTProgress(TunerFriendlyID, xmlProgress)
                previewPanel.Invalidate()
                ' wait for scan channel action token delete
                System.Threading.Thread.Sleep(6000)
            End If

            ' The loop ends when scanningDigitalTv turns False, at most one 2-second sleep after
            ' FinalizeDVBTChannelScan clears the flag.
            Do While scanningDigitalTv
                UpdateScanDVBTProgress()
                System.Threading.Thread.Sleep(2000)
            Loop

            LogLn("OnReadScanDVBTProgress done.")
        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            LogException(ex)

        End Try


    End Sub

    ''' <summary>
    ''' Start-up work on a pool thread, in this order: mute default, queue watcher, DVB-T channel
    ''' list, schedule list, then the last tuned channel or a scan already running, a check of the
    ''' tuning file, and a disk check. An unexpected exception shows a system-modal message,
    ''' disables the control and posts Dispose to the UI thread with BeginInvoke.
    ''' </summary>
    Private Sub OnFormLoad()
        Try

            Dim tunedTuner As Tuner
            Dim shortMsg As String
            Dim longMsg As String
            Dim xmlFile As FileInfo
            Dim networks As List(Of DvbNetwork)
            Dim targetNetwork As DvbNetwork

            LnLog("OnFormLoad...")

            ' Add delay to ensure this line does not go behind TunerFriendlyID assignment and settings are initialized
            ' after DirectShowLib-2.1 assembly update fix
            System.Threading.Thread.Sleep(200)

            ' When the saved default is on, the check box becomes checked.
            ' muteSoundCheckBox_CheckedChanged then skips its prompt because the default already
            ' reads "1".
            CalbeVex.Instance().UpdateComponentCheckBoxChecked(muteSoundCheckBox, IsDVRSoundMuteByDefault())

            'Start watchers
            ActionQueue.Instance(TunerFriendlyID).OnStart()

            ' The Finally builds the combo list and raises OnTunerActionQueueStarted even when the
            ' early Return fires. After that Return, the rest of start-up is skipped.
            Try
                ' Returns only when the tuner supports DVB-T but the channel list could not be
                ' loaded (no tuning file or no visible service). A tuner that was never scanned
                ' gets True and carries on.
                If IsTunerSupportDVBTTV() AndAlso Not GetDigitalTvChannelInfoList() Then
                    Return
                End If
            Finally
                DVBChannelList = GetCaptureInputItemList()
                ' Let CDVRController know tuner action queue has started
                RaiseEvent OnTunerActionQueueStarted(TunerFriendlyID, Nothing)
                If Not IsTunerSupportDVBTTV() Then
                    UpdateComponentEnabled(dvbtChannelScanButton, False)
                End If
            End Try

            populateScheduleListView()
            ' The queue item holding a usable profile is the channel last tuned. If one exists,
            ' the combo is set to it without user action, and a render is requested as if the
            ' queue had reported the profile.
            tunedTuner = ActionQueue.Instance(TunerFriendlyID).GetItemWithValidSBEProfile()
            If Not IsNothing(tunedTuner) Then
                Dim tunerPara As TunerComboBoxItem = GetDVBChannel(0, tunedTuner.Frequency, tunedTuner.ONID, tunedTuner.TSID, tunedTuner.SID)

                If Not IsNothing(tunerPara) Then
                    tunerInputComboBoxUC.SelectTunerInput(tunerPara, False)
                    ' First time load to load the PreviewHost, On valid SBE profile
                    OnValidSBEProfileUpdated(New TunerScheduleItem With {.m_tuner = tunedTuner, .tunerFriendlyID = TunerFriendlyID}, EventArgs.Empty)
                    UpdateComponentEnabled(dvbtChannelScanButton, True)
                End If
            Else
                ' With no tuned channel, the manual recording buttons stay disabled. A scan still
                ' in progress (queue item plus progress file) is resumed in the UI with reset
                ' False, so its figures are kept.
                UpdateManualRecordingGroupBox(False)

                If IsTunerScanningDVBTChannel() Then
                    InitDVBTChannelScan(False)
                End If

            End If

            ' Check if need to eanble HD channel tune
            If IsDTTChannleScanned(TunerFriendlyID) Then
                Try
                    xmlFile = DirectShowUtils.Instance().GetFreeViewXMLFileInfo(ApplicationSource.DVR, TunerFriendlyID)
                    If xmlFile.Exists Then
                        LnLog("Found " & xmlFile.FullName & ". Checking if it is corrupted...")
                        networks = DirectShowUtils.Instance().GetDVBTNetworkList(xmlFile.FullName)
                        If Not IsNothing(networks) Then
                            ' Only a network whose first service has a channel number above zero
                            ' counts as valid. If none qualifies, the rescan warning text is
                            ' stored and drawn.
                            targetNetwork = networks.Find(Function(p) Not IsNothing(p) AndAlso p.DvbServices.Count > 0 AndAlso p.DvbServices(0).LCN > 0)
                            If IsNothing(targetNetwork) Then
                                ' could not find any valid channels in the scanned list
                                legacyTuningXmlFileMsg = String.Format("Please rescan channels to enable access to new {0} channels.", "Freeview (DVBT)")
                                DrawRescanWarningMsg()
                            End If
                        End If
                    End If

                Catch ex As Exception
                    LogException(ex)
                End Try
            End If

            ' Only the disk gate is requested, so a low-disk event received before this point is
            ' reported in the status line.
            shortMsg = String.Empty
            longMsg = String.Empty
            Dim tuneResult As Boolean = ContinueToTune(False, False, True, shortMsg, longMsg)
            If Not tuneResult Then
                Log(shortMsg)
                UpdateTunerStatusMsg(shortMsg)
            End If

            LogLn("OnFormLoad DONE")

        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            MsgBox(String.Format("The ElvaRia Digital Video Recorder encountered a fatal error whilst starting running.{0}{0}" & _
                                 "Please restart ElvaRia Digital Video Recorder and try again.{0}{0}{1}", vbCrLf, ex.ToString), _
                                 MsgBoxStyle.Critical + MsgBoxStyle.Question + MsgBoxStyle.SystemModal, Me.Text)
            UpdateComponentEnabled(Me, False)
            Me.BeginInvoke(New MethodInvoker(AddressOf Me.Dispose))

        End Try

    End Sub

    ''' <summary>
    ''' Handler for the Shared scan-init event. It passes reset True so earlier progress figures are
    ''' zeroed before polling starts.
    ''' </summary>
    Public Sub OnEventDVBTChannelScanInit(ByVal sender As Object, ByVal e As EventArgs)
        InitDVBTChannelScan(True)
    End Sub

    Private Sub SetScheduledRecordignBtnVisible(ByVal value As Boolean)
        CalbeVex.Instance().UpdateComponentVisible(stopScheduledRecordingButton, value)
        CalbeVex.Instance().UpdateComponentRefresh(Me.scheduledRecordingGroupBox)
    End Sub

    ''' <summary>
    ''' Splits a second count into hours, minutes and seconds. VB's / is floating division, and
    ''' subtracting the remainders first makes each quotient whole. Example: 3725 gives secs 5, mins
    ''' (3720 / 60) Mod 60 = 2, and hours (62 - 2) / 60 = 1.
    ''' </summary>
    Private Sub SetProgressLimitLabel(ByVal seconds As Integer)
        Dim hours As Integer, mins As Integer, secs As Integer
        secs = seconds Mod 60
        mins = ((seconds - secs) / 60) Mod 60
        hours = ((seconds - secs) / 60 - mins) / 60
        SetProgressLimitLabel(hours, mins, secs)
    End Sub

    ''' <summary>
    ''' Shows the limit labels beside the progress counter and writes each part padded to two
    ''' digits, so an argument of 0 shows 00:00:00.
    ''' </summary>
    Private Sub SetProgressLimitLabel(ByVal hh As Integer, ByVal mm As Integer, ByVal ss As Integer)

        CalbeVex.Instance().UpdateComponentVisible(progressHourLimitLabel, True)
        CalbeVex.Instance().UpdateComponentVisible(progressMinuteLimitLabel, True)
        CalbeVex.Instance().UpdateComponentVisible(progressSecondLimitLabel, True)
        CalbeVex.Instance().UpdateComponentVisible(Label18, True)
        CalbeVex.Instance().UpdateComponentVisible(Label19, True)
        CalbeVex.Instance().UpdateComponentVisible(Label12, True)
        CalbeVex.Instance().UpdateComponentVisible(slashLabel, True)

        UpdateComponentText(progressSecondLimitLabel, ss.ToString.PadLeft(2, "0"c))
        UpdateComponentText(progressMinuteLimitLabel, mm.ToString.PadLeft(2, "0"c))
        UpdateComponentText(progressHourLimitLabel, hh.ToString.PadLeft(2, "0"c))

        CalbeVex.Instance().UpdateComponentRefresh(PreviewHost)
    End Sub

    Public Sub checkRecording()

    End Sub


    ''' <summary>
    ''' Bubble sort on the StartTime column, parsed with DateTime.Parse from its string form; the
    ''' same array is sorted in place and returned. Each outer pass moves the latest remaining time
    ''' to the end. Example: 10:00, 09:00, 11:00 becomes 09:00, 10:00, 11:00 after the first pass.
    ''' Only strictly later times swap, so rows with equal times keep their order. A value that will
    ''' not parse throws FormatException.
    ''' </summary>
    Private Function sortByStartTime(ByVal inputDataRows() As DataRow) As DataRow()
        Dim iteration As Integer = inputDataRows.Length
        Dim index As Integer = 0
        Dim d1 As DateTime
        Dim d2 As DateTime
        Dim temp As DataRow

        While iteration >= 1
            index = 0
            While index < iteration - 1
                d1 = DateTime.Parse(Convert.ToString(inputDataRows(index)("StartTime")))
                d2 = DateTime.Parse(Convert.ToString(inputDataRows(index + 1)("StartTime")))
                If DateTime.Compare(d1, d2) > 0 Then
                    temp = inputDataRows(index)
                    inputDataRows(index) = inputDataRows(index + 1)
                    inputDataRows(index + 1) = temp
                End If
                index = index + 1
            End While

            iteration = iteration - 1
        End While
        Return inputDataRows
    End Function


    ''' <summary>
    ''' The same bubble sort as sortByStartTime, keyed on the StopTime column.
    ''' </summary>
    Private Function sortByStopTime(ByVal inputDataRows() As DataRow) As DataRow()
        Dim iteration As Integer = inputDataRows.Length
        Dim index As Integer = 0
        Dim d1 As DateTime
        Dim d2 As DateTime
        Dim temp As DataRow

        While iteration >= 1
            index = 0
            While index < iteration - 1
                d1 = DateTime.Parse(Convert.ToString(inputDataRows(index)("StopTime")))
                d2 = DateTime.Parse(Convert.ToString(inputDataRows(index + 1)("StopTime")))
                If DateTime.Compare(d1, d2) > 0 Then
                    temp = inputDataRows(index)
                    inputDataRows(index) = inputDataRows(index + 1)
                    inputDataRows(index + 1) = temp
                End If
                index = index + 1
            End While

            iteration = iteration - 1
        End While
        Return inputDataRows
    End Function

    ''' <summary>
    ''' Uses the same split as SetProgressLimitLabel but writes to the running counter. Example: 59
    ''' shows 00:00:59 and 3600 shows 01:00:00. Padding sets only a minimum width, so 100 hours
    ''' reads 100.
    ''' </summary>
    Private Sub UpdateRecordingProgress(ByVal seconds As Integer)
        Dim hours As Integer, mins As Integer, secs As Integer

        secs = seconds Mod 60
        mins = ((seconds - secs) / 60) Mod 60
        hours = ((seconds - secs) / 60 - mins) / 60

        UpdateComponentText(progressSecondLabel, secs.ToString.PadLeft(2, "0"c))
        UpdateComponentText(progressMinuteLabel, mins.ToString.PadLeft(2, "0"c))
        UpdateComponentText(progressHourLabel, hours.ToString.PadLeft(2, "0"c))

    End Sub

    ''' <summary>
    ''' The context-menu item clicks the button, so both paths share the same disk check and dialog.
    ''' </summary>
    Private Sub addScheduleItem(ByVal sender As Object, ByVal e As System.EventArgs)
        newScheduleItemButton.PerformClick()
    End Sub

    ''' <summary>
    ''' The counter counts ticks. At the target, which StartManualCapture sets to 86400 and the log
    ''' reports as 24 hours, the handler asks StopManualCapture to stop without a dialog. The
    ''' counter keeps rising past the target while a stop is refused.
    ''' </summary>
    Private Sub manualRecordingTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles manualRecordingTimer.Tick
        elapsedTimeCounter = elapsedTimeCounter + 1
        UpdateRecordingProgress(elapsedTimeCounter)
        If elapsedTimeCounter >= elapsedTimeTarget Then
            LnLog("=================================================")
            Log(String.Format("A manual recording reaches maximum duration {0} hours. Stop it...", New TimeSpan(0, 0, elapsedTimeTarget).TotalHours.ToString))
            StopManualCapture(False)
        End If
    End Sub

    ''' <summary>
    ''' Disposes the timer with a wait handle and logs the Boolean that Timer.Dispose returns. The
    ''' handle is never waited on, so a callback already running can still finish after this method
    ''' returns.
    ''' </summary>
    Public Sub DisposeRecordingProgressUpdateTimer()
        Try
            If Not IsNothing(recordingProgressUpdateTimer) Then
                LnLog("Disposing recordingProgressUPdateTimer...")
                Dim waitHandle As New System.Threading.ManualResetEvent(False)
                Dim isDisposed As Boolean = recordingProgressUpdateTimer.Dispose(waitHandle)
                Log("recordingProgressUpdateTimer disposed: " & isDisposed.ToString)
                recordingProgressUpdateTimer = Nothing
            End If
        Catch ex As Exception
            LogException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on a pool thread every second, with the Tuner as timer state. The expected length is
    ''' stop minus (start + 1 second), so a 30-minute item expects 1799 seconds. While the time
    ''' since the actual start stays within that, the counter is updated, and the stop button is
    ''' hidden in the last 5 seconds before the stop time.
    ''' </summary>
    Private Sub recordingProgressUpdateTimer_Elapsed(ByVal item As Object)
        Dim tunerInfo As Tuner = DirectCast(item, Tuner)
        Dim recordDuration As TimeSpan = Now.Subtract(tunerInfo.StartTimeActualValue)
        Dim expectedRecordDuration As TimeSpan = tunerInfo.StopTimeValue.Subtract(tunerInfo.StartTimeValue.AddSeconds(1))
        If recordDuration.CompareTo(expectedRecordDuration) <= 0 Then
            UpdateRecordingProgress(recordDuration.TotalSeconds)
            If New TimeSpan(tunerInfo.StopTimeValue.Ticks - Now.Ticks).TotalSeconds < 5 Then
                SetScheduledRecordignBtnVisible(False)
            End If
        Else


            LnLog("schedule start: " & tunerInfo.StartTime)
            Log("schedule stop: " & tunerInfo.StopTime)

            Log("Expected record duration has elapsed. Recording should finish soon.")
            Log("Actual recording length: " & recordDuration.TotalSeconds & " sec, expect recording length:" & expectedRecordDuration.TotalSeconds & " sec")

            ' Example: expected 1799 seconds and elapsed 1810 seconds is 11 seconds over, so the
            ' item is failed. OnActionItemFailed disposes this timer, which ends the repeats.
            If recordDuration.Subtract(expectedRecordDuration).TotalSeconds > 10 Then
                Log("More than 10 seconds has elapsed since schedule stop time. Set failure!")
                OnActionItemFailed(New TunerScheduleItem With {.m_tuner = tunerInfo, .tunerFriendlyID = TunerFriendlyID}, EventArgs.Empty)
            End If

        End If
    End Sub


    ''' <summary>
    ''' While a scan runs, the panel shows text progress instead of video. Otherwise the renderer is
    ''' asked to repaint.
    ''' </summary>
    Private Sub previewPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles previewPanel.Paint
        If scanningDigitalTv Then
            DrawDVBTTVChannelScanProgress(e.Graphics)
        Else
            RepaintPreviewWindow()
        End If
    End Sub

    ''' <summary>
    ''' Handles Delete for the selected schedule rows. Each item is refreshed from the queue first,
    ''' because its capture state may have changed since the row was built. Items not yet recording
    ''' are removed in one call. An item already recording goes through CheckAndRemoveScheduleItem,
    ''' which asks before stopping it.
    ''' </summary>
    Private Sub CheckAndRemoveMultipleScheduleItems()
        If scheduledItemListView.SelectedItems.Count = 0 Then
            Return
        End If

        If scheduledItemListView.SelectedItems.Count > 1 Then
            Dim targetScheduleItems As New List(Of Tuner)
            Dim runningScheduleItem As Tuner = Nothing
            Dim targetScheduleItem As TunerScheduleItem
            For i As Integer = 0 To scheduledItemListView.SelectedItems.Count - 1
                targetScheduleItem = DirectCast(scheduledItemListView.SelectedItems(i).Tag, TunerScheduleItem)
                targetScheduleItem.m_tuner = ActionQueue.Instance(TunerFriendlyID).GetUpdatedTunerActionItem(targetScheduleItem.m_tuner)
                If targetScheduleItem.m_tuner.IsTunerScheduleCapturingStarted() Then
                    ' start recording
                    runningScheduleItem = targetScheduleItem.m_tuner
                Else
                    targetScheduleItems.Add(targetScheduleItem.m_tuner)
                End If
            Next

            ' A failed bulk removal is swallowed so the recording item is still handled.
            Try
                removeScheduleItems(targetScheduleItems)
            Catch ex As Exception

            End Try

            CheckAndRemoveScheduleItem(runningScheduleItem)
        Else
            Dim targetScheduleItem As TunerScheduleItem = DirectCast(scheduledItemListView.SelectedItems(0).Tag, TunerScheduleItem)
            targetScheduleItem.m_tuner = ActionQueue.Instance(TunerFriendlyID).GetUpdatedTunerActionItem(targetScheduleItem.m_tuner)
            CheckAndRemoveScheduleItem(targetScheduleItem.m_tuner)
        End If
    End Sub

    ''' <summary>
    ''' Returns at once for Nothing, so the multi-select path can pass an empty runningScheduleItem.
    ''' A recording item is not removed here. Confirming clicks the stop button, which stops
    ''' whichever scheduled recording the queue reports as capturing.
    ''' </summary>
    Private Sub CheckAndRemoveScheduleItem(ByVal scheduleItem As Tuner)
        If IsNothing(scheduleItem) Then
            Return
        End If

        If scheduleItem.IsTunerScheduleCapturingStarted() Then
            If MsgBox("The ElvaRia Digital Video Recorder detected that the selected schedule item has started recording." & vbCrLf & vbCrLf & _
                        "The schedule item will be stopped if you continue to delete the selected scheduled item." & vbCrLf & vbCrLf & _
                        "Do you want to continue the deletion?", MsgBoxStyle.Question + MsgBoxStyle.YesNo, "Digital Video Recorder") = MsgBoxResult.Yes Then

                stopScheduledRecordingButton.PerformClick()
            End If
        Else
            removeScheduleItem(scheduleItem)
        End If
    End Sub

    ''' <summary>
    ''' Synchronized locks on the instance. The list is rebuilt from the queue after the removal, so
    ''' it reflects the new queue contents.
    ''' </summary>
    <MethodImplAttribute(MethodImplOptions.Synchronized)> _
    Private Sub removeScheduleItem(ByVal scheduleItem As Tuner)
        ActionQueue.Instance(TunerFriendlyID).RemoveActionItem(scheduleItem)
        populateScheduleListView()
    End Sub

    <MethodImplAttribute(MethodImplOptions.Synchronized)> _
    Private Sub removeScheduleItems(ByVal scheduleItems As List(Of Tuner))
        ActionQueue.Instance(TunerFriendlyID).RemoveActionItems(scheduleItems)
        populateScheduleListView()
    End Sub

    ''' <summary>
    ''' Stops the running scheduled recording. It refuses with a message when nothing is capturing
    ''' or the item cannot be stopped yet (the message names 5 seconds). Otherwise it releases the
    ''' progress timer, resets the counter, hides the button, and sets CaptureStop with the control
    ''' thread woken.
    ''' </summary>
    Private Sub stopScheduledRecordingButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles stopScheduledRecordingButton.Click
        LnLog("=================================================")

        Dim scheduleCapturingItem As Tuner = ActionQueue.Instance(TunerFriendlyID).GetScheduleCapturingItem()
        If IsNothing(scheduleCapturingItem) Then
            MsgBox("The ElvaRia Digital Video Recorder cannot find any started scheduled recordings.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Digital Video Recorder")
            Return
        End If

        If Not scheduleCapturingItem.CanScheduledCapturingBeStopped() Then
            MsgBox("The ElvaRia Digital Video Recorder cannot stop recording." & vbCrLf & vbCrLf & _
                            String.Format("The minimum recording length is {0} seconds.", (5).ToString), MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Digital Video Recorder")
            Return
        End If

        DisposeRecordingProgressUpdateTimer()

        elapsedTimeCounter = 0

        SetScheduledRecordignBtnVisible(False)

        SetTunerAction(TunerActions.CaptureStop, True)

        ' for Vista and up
        Application.DoEvents()

        UpdateComponentEnabled(startManualRecordButton, True)

        RaiseEvent EventUpdateLocalSpace(Me, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' Delete is ignored while the control is disabled, and it is marked handled so the list does
    ''' not also process the key.
    ''' </summary>
    Private Sub scheduledItemListView_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles scheduledItemListView.KeyDown
        If Me.Enabled = False Then
            Return
        End If
        If (e.KeyCode = Keys.Delete) Then
            e.Handled = True
            CheckAndRemoveMultipleScheduleItems()
        End If
    End Sub

    Private Sub removeScheduleItem(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            CheckAndRemoveMultipleScheduleItems()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only the disk gate runs before the dialog opens, so a busy tuner can still receive new
    ''' schedule items. The per-tuner dialog is shown modally and disposed after it closes. Items it
    ''' adds arrive through OnAddScheduleItem.
    ''' </summary>
    Private Sub newScheduleItemButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles newScheduleItemButton.Click
        Dim shortMsg As String = String.Empty
        Dim longMsg As String = String.Empty
        Dim isPossible As Boolean = ContinueToTune(False, False, True, shortMsg, longMsg)
        If Not isPossible Then
            Log(shortMsg)
            MsgBox(longMsg & vbCrLf & vbCrLf & "Please free up more space to add new shedule items.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Digital Video Recorder")
            Return
        End If

        Dim hostname As String = ""
        Try
            hostname = GetHostName()
        Catch ex As Exception
        End Try


        Try
            With addScheduleItemForManagedCPP.Instance(TunerFriendlyID)
                .base = Me
                ' Composite mode when no DVB service is selected; otherwise sub-channel mode with
                ' the current preview channel.
                .previewPanelMode = If(IsExternalInput(), TunerInput.Composite, TunerInput.SubChannelID)
                .channelName = previewChannel
                .ShowDialog(Me)
                .Dispose()
            End With

        Catch ex As Exception
            MsgBox("Could not add schedule item to the ElvaRia Digital Video Recorder schedule." & vbCrLf & vbCrLf & ex.Message, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Digital Video Recorder")
        End Try

    End Sub

    ''' <summary>
    ''' Attaches (or detaches) this control's handlers to the events of its tuner's action queue.
    ''' </summary>
    Public Sub SetActionQueueEvents(ByVal tunerFriendlyID As Byte, ByVal attach As Boolean)
        ' Attach and detach calls must be paired, because attaching twice makes each handler run
        ' twice per event.
        Dim queue As ActionQueue = ActionQueue.Instance(tunerFriendlyID)
        If attach Then
            AddHandler queue.AddedCaptureItem, AddressOf OnAddStep2Item
            AddHandler queue.ScheduleItemInitialized, AddressOf OnScheduleItemInitialized
            AddHandler queue.ActionItemScanDVBTDone, AddressOf OnActionItemScanDVBTDone
            AddHandler queue.ActionItemFailed, AddressOf OnActionItemFailed
            AddHandler queue.UpdateValidSBEProfile, AddressOf OnValidSBEProfileUpdated
        Else
            RemoveHandler queue.AddedCaptureItem, AddressOf OnAddStep2Item
            RemoveHandler queue.ScheduleItemInitialized, AddressOf OnScheduleItemInitialized
            RemoveHandler queue.ActionItemScanDVBTDone, AddressOf OnActionItemScanDVBTDone
            RemoveHandler queue.ActionItemFailed, AddressOf OnActionItemFailed
            RemoveHandler queue.UpdateValidSBEProfile, AddressOf OnValidSBEProfileUpdated
        End If
    End Sub

    ''' <summary>
    ''' Attaches (or detaches) OnAddScheduleItem to the schedule dialog's AddTunerAction.
    ''' </summary>
    Public Sub SetScheduleItemManagerEvents(ByVal tunerFriendlyID As Byte, ByVal attach As Boolean)
        ' Must be paired the same way; a second attach would add each new item to the list twice.
        If attach Then
            AddHandler addScheduleItemForManagedCPP.Instance(tunerFriendlyID).AddTunerAction, AddressOf OnAddScheduleItem
        Else
            RemoveHandler addScheduleItemForManagedCPP.Instance(tunerFriendlyID).AddTunerAction, AddressOf OnAddScheduleItem
        End If
    End Sub

    ''' <summary>
    ''' The dialog passes the new item as the sender.
    ''' </summary>
    Private Sub OnAddScheduleItem(ByVal sender As Object, ByVal e As EventArgs)
        Dim scheduleItem As TunerScheduleItem = DirectCast(sender, TunerScheduleItem)
        AddScheduleItemToListView(scheduledItemListView, scheduleItem)
    End Sub

    ''' <summary>
    ''' Calls itself again on the UI thread when reached from another thread. The ImageList is
    ''' created on first use with 30- or 36-pixel icons, and each channel icon is keyed by its
    ''' resource name so IndexOfKey can find it. Without a matching channel the row gets index -1
    ''' and shows no icon.
    ''' </summary>
    Private Sub AddScheduleItemToListView(ByVal guiComponent As ListView, ByVal scheduleItem As TunerScheduleItem)
        If guiComponent.InvokeRequired Then
            guiComponent.Invoke(New Action(Of ListView, TunerScheduleItem)(AddressOf AddScheduleItemToListView), guiComponent, scheduleItem)
        Else
            Dim subChannel As String = String.Empty
            Select Case scheduleItem.m_tuner.VideoSource
                Case TunerInput.Composite : subChannel = "Composite"
                Case TunerInput.SubChannelID : subChannel = scheduleItem.m_tuner.SubChannel
            End Select

            Dim channelItem As TunerComboBoxItem = GetDVBChannel(0, scheduleItem.m_tuner.Frequency, scheduleItem.m_tuner.ONID, scheduleItem.m_tuner.TSID, scheduleItem.m_tuner.SID)

            Dim images As ImageList = guiComponent.LargeImageList
            If IsNothing(images) Then
                images = New ImageList
                images.ColorDepth = ColorDepth.Depth32Bit
                If CalbeVex.Instance().IsSmallScreenDVR() Then
                    images.ImageSize = New Drawing.Size(30, 30)
                Else
                    images.ImageSize = New Drawing.Size(36, 36)
                End If

            End If

            Dim iconIndex As Integer = -1
            If Not IsNothing(channelItem) Then
                Dim channelIcon As Image = channelItem.GetIcon_ListView()

                images.Images.Add(channelItem.ChannelIconResource, channelIcon)

                iconIndex = images.Images.IndexOfKey(channelItem.ChannelIconResource)
            End If
            Log("iconIndex: " & iconIndex.ToString)

            guiComponent.LargeImageList = images
            guiComponent.SmallImageList = images

            ' Row text is the start and stop times on a 12-hour clock with AM/PM, then the start
            ' date as day/month/year. The tooltip adds the sub-channel name or "Composite".
            Dim newItem As New ListViewItem(scheduleItem.m_tuner.StartTimeValue.ToString("hh:mm:ss tt") & " to " & scheduleItem.m_tuner.StopTimeValue.ToString("hh:mm:ss tt") & " - " & scheduleItem.m_tuner.StartTimeValue.ToString("dd/MM/yyyy"), iconIndex)
            newItem.Tag = scheduleItem
            newItem.ToolTipText = newItem.Text & ", " & subChannel

            guiComponent.Items.Add(newItem)
            guiComponent.ShowItemToolTips = True

            ' Assigning a comparer re-sorts the list, so the new row can land anywhere. The rows
            ' from its new position to the end have shifted by one, so they are recoloured, with
            ' even indexes getting the alternate colour.
            guiComponent.ListViewItemSorter = New DVRTunerScheduleStartTimeComparer

            'set the alternate background color
            For i As Integer = guiComponent.Items.IndexOf(newItem) To guiComponent.Items.Count - 1
                Dim tbackclr As Color
                tbackclr = SystemColors.Window
                If (i Mod 2 = 0) Then
                    tbackclr = CalbeVex.Instance().GetDVRBackColorListViewAlter()
                End If
                guiComponent.Items(i).BackColor = tbackclr
            Next
            guiComponent.Refresh()

            guiComponent.ContextMenu = scheduleContextMenu

        End If
    End Sub


    ''' <summary>
    ''' Rebuilds the list from the queue on the UI thread, with layout suspended so each add and
    ''' sort does not trigger its own layout pass. An empty queue resets the status (unless it ends
    ''' with "Initialising"), attaches the add-only menu and re-enables manual recording.
    ''' </summary>
    Private Sub populateScheduleListView()

        If scheduledItemListView.InvokeRequired Then
            scheduledItemListView.Invoke(New Action(AddressOf populateScheduleListView))
            Return
        End If

        scheduledItemListView.SuspendLayout()
        scheduledItemListView.Items.Clear()

        Dim scheduledList As IList(Of Tuner) = ActionQueue.Instance(TunerFriendlyID).GetScheduledItems

        If scheduledList.Count = 0 Then

            If Not statusLabel.Text.EndsWith("Initialising") Then
                UpdateTunerStatusMsg("Ready ...")
            End If
            scheduledItemListView.ContextMenu = emptyScheduleContextMenu
            UpdateComponentEnabled(manualRecordingGroupBox, True)
        Else
            For Each scheduledTuner As Tuner In scheduledList
                AddScheduleItemToListView(scheduledItemListView, New TunerScheduleItem With {.m_tuner = scheduledTuner, .tunerFriendlyID = TunerFriendlyID})
            Next
        End If

        scheduledItemListView.ResumeLayout()

    End Sub


    ''' <summary>
    ''' The first time mute is checked, the user is offered to save it as the default (registry
    ''' value "1"); unchecking never clears that default. Either way, the new state is applied at
    ''' once to the running preview graph.
    ''' </summary>
    Private Sub muteSoundCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles muteSoundCheckBox.CheckedChanged
        If IsTunerMute() Then
            Try
                If Not IsDVRSoundMuteByDefault() Then
                    If MsgBox("Would you like the preview sound to be automatically muted each time the ElvaRia Digital Video Recorder is opened?", _
                              MsgBoxStyle.Question + MsgBoxStyle.YesNo, "ElvaRia Digital Video Recorder") = MsgBoxResult.Yes Then
                        RegistryEditor.Instance().WriteCVLibraryRegistryValue("DVRMuteSound", "1")
                    End If
                End If
            Catch ex As Exception
                ' no operations
            End Try
        End If

        Try
            If Not IsNothing(timeShiftSourceGraph) Then
                timeShiftSourceGraph.SetPreviewMute(IsTunerMute())
            End If
        Catch ex As Exception
            LogException(ex)
        End Try

        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Clicking the label toggles the check box, as if it were part of the box.
    ''' </summary>
    Private Sub muteLabel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles muteLabel.Click
        muteSoundCheckBox.Checked = Not muteSoundCheckBox.Checked
    End Sub


    ' ----------------------------------------------------------------------------------------------------
    ' The class control functionality starts here
    ' ----------------------------------------------------------------------------------------------------

    Public Function IsTunerIdle() As Boolean
        ' Idle means no pending action, so Stop, Render and ScheduleCapture all count as busy.
        Return GetTunerAction() = TunerActions.None
    End Function

    ''' <summary>
    ''' Runs up to three gates in order. The first gate that fails sets shortMsg and the later gates
    ''' are skipped, so only one reason is reported. On failure, longMsg gets a fixed sentence
    ''' prefix and shortMsg gets a capital first letter; for example, "hard drive space is less than
    ''' ..." becomes "Hard drive space is less than ...".
    ''' </summary>
    Public Function ContinueToTune(ByVal checkTunerIdle As Boolean, ByVal checkScheduleItems As Boolean, ByVal checkHDSpace As Boolean, ByRef shortMsg As String, ByRef longMsg As String) As Boolean
        Dim result As Boolean = True
        shortMsg = String.Empty
        longMsg = String.Empty

        If checkTunerIdle Then
            ' A stopped service replaces the generic busy text with the stopped-service message.
            If Not IsTunerIdle() Then
                shortMsg = "the tuner is busy at work. Please wait..."
                If GetTunerAction() = TunerActions.Stop Then
                    shortMsg = String.Format("the {0} is stopped.", "ElvaRia DVR Recording Service")
                End If
                result = False
            End If
        End If

        If checkScheduleItems Then
            If result Then ' short circut if the result has already set to false
                ' Any item returned by GetScheduleItemsAlpha blocks tuning. The message states a
                ' 30-second window.
                Dim nextScheduleItem As Tuner = ActionQueue.Instance(TunerFriendlyID).GetScheduleItemsAlpha()
                If Not IsNothing(nextScheduleItem) Then
                    shortMsg = String.Format("a schedule recording will start in less than {0} seconds.", 30)
                    result = False
                End If
            End If
        End If

        ' The disk-space check runs when asked for and the earlier checks passed. IsLowHDSpace is
        ' only ever set True in this class, so after the first low-space event this check fails for
        ' every later call that asks for it. HDSpace is the figure from that event.
        If result AndAlso checkHDSpace AndAlso Not EnoughHDSpace() Then
            shortMsg = String.Format("hard drive space is less than {0}.", CalbeVex.Instance().GetFormattedHDSpace(HDSpace))
            result = False
        End If

        If Not result AndAlso Not shortMsg.Equals(String.Empty) Then
            longMsg = "The ElvaRia Digital Video Recorder detected that " & shortMsg
            shortMsg = CalbeVex.Instance().UppercaseFirstLetter(shortMsg)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Unlike ContinueToTune, both conditions are checked, and their lines are joined with a blank
    ''' line after each, so the caller gets a complete list of what to do. A busy tuner that is
    ''' recording is asked to stop; any other busy state asks the user to wait.
    ''' </summary>
    Public Function ContinueToScanChannel(ByRef warningMsg As String) As Boolean
        Dim result As Boolean = True
        warningMsg = String.Empty

        If Not IsTunerIdle() Then
            If IsTunerManualCapturing() OrElse IsTunerScheduleCapturing() Then
                warningMsg = String.Format("- Stop recording on {0} (tuner {1}).{2}{2}", ActionQueue.Instance(TunerFriendlyID).GetTunerDisplayName(), TunerFriendlyID.ToString(), vbCrLf)
            Else
                warningMsg = String.Format("- Wait for the tuner {0} (tuner {1}) to complete the task.{2}{2}", ActionQueue.Instance(TunerFriendlyID).GetTunerDisplayName(), TunerFriendlyID.ToString(), vbCrLf)
            End If
            result = False
        End If
        Dim nextSchedItem = ActionQueue.Instance(TunerFriendlyID).GetNextScheduleItem()
        If Not IsNothing(nextSchedItem) Then
            warningMsg = warningMsg & String.Format("- Remove all scheduled items on tuner {0} (tuner {1}).{2}{2}", ActionQueue.Instance(TunerFriendlyID).GetTunerDisplayName(), TunerFriendlyID.ToString(), vbCrLf)
            result = False
        End If

        Return result

    End Function

    ' Tune and preview DVB-T/DVB-S or other TV signals
    Public Sub SwitchTo(ByVal isUserAction As Boolean, ByVal m_tunerInput As ICVTunerInput)

        ' Checks the idle, schedule and disk gates, and reports a refusal by dialog for a user
        ' action or by status line otherwise. On success, the start and scan buttons are disabled
        ' and PreviewStart wakes the control thread.
        Try
            LnLog("SwitchTo...")

            previewPanel.Invalidate()

            Dim shortMsg As String = String.Empty
            Dim longMsg As String = String.Empty
            Dim isPossible As Boolean = ContinueToTune(True, True, True, shortMsg, longMsg)
            If Not isPossible Then
                If isUserAction Then
                    MsgBox(longMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Digital Video Recorder")
                Else
                    UpdateTunerStatusMsg(shortMsg)
                End If
                Log(shortMsg)
                Return
            End If

            UpdateComponentEnabled(startManualRecordButton, False)
            UpdateComponentEnabled(dvbtChannelScanButton, False)

            Dim dvbs As DvbService = Nothing
            ' GetType() Is compares exact types. Only a plain DvbService becomes DVBParam; any
            ' other input leaves Nothing, which later reads as composite.
            If m_tunerInput.GetType() Is GetType(DvbService) Then
                dvbs = DirectCast(m_tunerInput, DvbService)
            End If

            DVBParam = dvbs
            SetTunerAction(TunerActions.PreviewStart, True)
            UpdateTunerStatusMsg(String.Format("Switching to {0} ...", GetTunerInutDisplay()))

        Catch ex As Exception

            LogException(ex)
        Finally
            ' The Finally runs on every exit, including the refusal Return. Unless the preview
            ' request was recorded, the combo is released back to Previewing.
            If TunerAction <> TunerActions.PreviewStart Then
                tunerInputComboBoxUC.SetTunerActionDone(TunerInputStates.Previewing)
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Builds the tuner's input list: composite first when the hardware has it, then one entry per
    ''' loaded DVB service. Icon indexes skip the composite slot, so with composite and three
    ''' services the services get 1, 2 and 3. The list also fills the combo box and is returned for
    ''' DVBChannelList.
    ''' </summary>
    Protected Overridable Function GetCaptureInputItemList() As List(Of ChannelToVideoInputMap)
        LnLog("GetCaptureInputItemList...")
        Dim tunerInputList As New List(Of ChannelToVideoInputMap)
        Dim itemIndex As Integer = 0
        Dim dvbtItem As TunerComboBoxItem
        If Me.IsTunerSupportExternalInput Then ' LCN channelData(0) is 0 for composite video
            Dim tempInput As New TunerComboBoxItem(TunerFriendlyID, New CVVideoInputComposite)
            tempInput.LoadChannelIcon(0, Me)
            tunerInputList.Insert(0, New ChannelToVideoInputMap With {.VideoInputNameDisplay = DirectShowUtils.Instance.GetTunerInputNameComposite(), .VideoInputObj = tempInput})
            itemIndex = 1
        End If

        If Not IsNothing(_dvbServiceList) AndAlso _dvbServiceList.Count > 0 Then
            For Each dvbsItem As DvbService In _dvbServiceList

                Dim channelDisplayName As String = CalbeVex.Instance().GetDVBServiceNameDisplay(dvbsItem.ServiceName, dvbsItem.DvbNetwork.Frequency)
                dvbtItem = New TunerComboBoxItem(TunerFriendlyID, dvbsItem)

                ' image index in the LargeImageList
                itemIndex = If(IsTunerSupportExternalInput(), 1, 0) + _dvbServiceList.IndexOf(dvbsItem)
                dvbtItem.LoadChannelIcon(itemIndex, Me)
                tunerInputList.Add(New ChannelToVideoInputMap With {.VideoInputNameDisplay = channelDisplayName, .VideoInputObj = dvbtItem})

            Next

            itemIndex = itemIndex + 1
        End If

        Dim tunerInputDisplayProperty As String = "VideoInputNameDisplay"
        Dim tunerInputObjProperty As String = "VideoInputObj"
        tunerInputComboBoxUC.AddRange(tunerInputList, tunerInputDisplayProperty, tunerInputObjProperty)
        LogLn("GetCaptureInputItemList done.")
        Return tunerInputList
    End Function

    ''' <summary>
    ''' A missing or empty list is left alone. Otherwise the combo and the list are both cleared so
    ''' a new scan's results replace them.
    ''' </summary>
    Protected Sub RemoveCaptureInputItemList()
        If Not IsNothing(DVBChannelList) Then
            If DVBChannelList.Count = 0 Then
                Return
            End If
            tunerInputComboBoxUC.RemoveRange()
            DVBChannelList.Clear()
        End If

    End Sub

    ''' <summary>
    ''' Reloads DVB-T services from the tuner's tuning XML file. False means the tuner lacks DVB-T,
    ''' the file is missing, or no visible service remains. True is also returned for a tuner never
    ''' scanned, in which case the list is left unchanged.
    ''' </summary>
    Public Function GetDigitalTvChannelInfoList() As Boolean
        LnLog("GetDigitalTvChannelInfoList...")
        If Not IsTunerSupportDVBTTV() Then
            Log("Tuner doesn't support DVB-T. Return")
            Return False
        End If

        If Not IsDTTChannleScanned(TunerFriendlyID) Then
            Log("DTTScanned registry value is 0 Return.")
            Return True
        End If

        If Not IsNothing(_dvbServiceList) Then
            _dvbServiceList.Clear()
        Else
            _dvbServiceList = New List(Of ICVTunerInput)
        End If

        ' Get the channel list from the tuning XML file
        Dim tuningXmlFile As FileInfo
        tuningXmlFile = DirectShowUtils.Instance.GetFreeViewXMLFileInfo(ApplicationSource.DVR, TunerFriendlyID)
        If Not tuningXmlFile.Exists Then
            Log("Could not find valid tuning XML file!")
            Return False
        End If

        Dim networks As List(Of DvbNetwork) = DirectShowUtils.Instance.GetDVBTNetworkList(tuningXmlFile.FullName)

        If networks IsNot Nothing Then
            Log("EnabledHD reg value:" & ElvaRia.Components.Configuration.CConfig.DVR.EnableHD.ToString)
            For Each network As DvbNetwork In networks
                ' Network -> DvbService
                For Each dsItem As DvbService In network.DvbServices
                    ' Each service is linked back to its network before filtering. The HD skip
                    ' below uses non-short-circuit And, so IsHighDefVideo is read for every
                    ' service but only matters when EnableHD is False; hidden services are then
                    ' dropped.
                    dsItem.DvbNetwork = network

                    ' stop adding HD services to the videoInputList
                    If Not ElvaRia.Components.Configuration.CConfig.DVR.EnableHD And dsItem.Video.IsHighDefVideo Then Continue For
                    If dsItem.IsVisible Then
                        _dvbServiceList.Add(dsItem)
                    End If
                Next
            Next
        End If

        If IsNothing(_dvbServiceList) OrElse _dvbServiceList.Count = 0 Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Resolves a queue item's tuning parameters to a service, searching the tuner's tuning file
    ''' and the loaded service list.
    ''' </summary>
    Private Function GetDVBService(ByVal tunerItem As TunerScheduleItem) As ICVTunerInput
        Dim xmlFilePath As String = DirectShowUtils.Instance.GetFreeViewXMLFileInfo(ApplicationSource.DVR, tunerItem.tunerFriendlyID).FullName
        Dim dvbTDevice As ICVTunerInput = CalbeVex.Instance.GetDVBServiceByTuningParam(ApplicationSource.DVR, tunerItem.m_tuner.VideoSource, tunerItem.m_tuner.Frequency, _
                                                                                        tunerItem.m_tuner.ONID, tunerItem.m_tuner.TSID, tunerItem.m_tuner.SID, _
                                                                                        TunerFriendlyID, tunerItem.m_tuner.SubChannel, xmlFilePath, _dvbServiceList)
        Return dvbTDevice
    End Function

    Public Sub OnDShowFatalError(ByVal ex As Exception)
        Try
            MsgBox("The ElvaRia Digital Video Recorder encountered a fatal error! " & _
                   "Please restart the ElvaRia Digital Video Recorder and try again" & vbCrLf & vbCrLf & ex.ToString, _
                   MsgBoxStyle.OkOnly)
        Catch ex1 As Exception
            LogException(ex1)
        End Try
    End Sub

    ''' <summary>
    ''' Callback from the preview graph. Code 1 queues the graph teardown on a pool thread instead
    ''' of running it inside the graph's own callback, and code 806 is only logged.
    ''' </summary>
    Public Sub OnDShowEvent(ByVal evCode As Integer, ByVal param1 As Integer, ByVal param2 As Integer)

        Try

            Select Case evCode

                Case 1 ' complete
                    ' Do not need to handle this event.
                    ' The directshow graph will be stopped when receive EventCodes.ErrorAbort
                    ThreadFactory.QueueUserWorkItem(AddressOf DisposeSBERenderGraph)

                Case 806 ' stream buffer time hole
                    Log("SBE timehole event!")

            End Select

        Catch ex As Threading.ThreadAbortException

        Catch ex As Exception
            LogException(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Asks the renderer to redraw. It does nothing when no graph exists.
    ''' </summary>
    Public Sub RepaintPreviewWindow()
        If Not IsNothing(timeShiftSourceGraph) Then
            timeShiftSourceGraph.RepaintRenderer()
        End If
    End Sub

    ''' <summary>
    ''' Draws into a fixed 400 by 80 box at (11, 10), ending for example in "45 %  (12 channels
    ''' found)".
    ''' </summary>
    Private Sub DrawDVBTTVChannelScanProgress(ByVal g As Graphics)

        Dim textBoxRect As New RectangleF(New PointF(11, 10), New SizeF(400, 80))
        Me.DrawText(g, "Scanning Freeview (DVBT) ... " & _
                    scanDonePercentage & " %  (" & numScannedChannels & " channels found)", textBoxRect)

    End Sub

    ''' <summary>
    ''' Draws white text in 9.75-point Segoe UI inside recF, which wraps and clips it. The measured
    ''' size is not used for placement. The brush and font are created and disposed on each call.
    ''' </summary>
    Private Sub DrawText(ByVal g As Graphics, ByVal msg As String, ByVal recF As RectangleF)

        Dim textB As New SolidBrush(Color.FromArgb(255, 255, 255, 255))
        Dim tunerInputFont As New Drawing.Font("Segoe UI", 9.75!, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        Dim sizefRect As New SizeF(Me.previewPanel.Width, 5000)
        Dim measuredSize As SizeF = g.MeasureString(msg, tunerInputFont, sizefRect)
        g.DrawString(msg, tunerInputFont, textB, recF)
        textB.Dispose()
        tunerInputFont.Dispose()

    End Sub

    Private Sub previewPanel_MouseEnter(ByVal sender As Object, ByVal e As EventArgs) Handles previewPanel.MouseEnter
        SetTooltip(previewPanel, ToolTipHelper.GetToolTipText(previewPanel))
    End Sub

    Private Sub previewPanel_MouseLeave(ByVal sender As Object, ByVal e As EventArgs) Handles previewPanel.MouseLeave
        ToolTipHelper.HideToolTip(previewPanel)
    End Sub

    ' Logging functions

    Private Sub LogException(ByVal ex As Exception)
        ' Every log line gets the prefix "[T<tuner>] " so entries from the six tuners can be told
        ' apart. A Nothing input is dropped.
        If IsNothing(ex) Then
            Return
        End If

        Logger.LnLog("[T" & TunerFriendlyID.ToString & "] " & ex.ToString)
    End Sub

    ' Writes to log, with timestamp.
    Public Sub LnLog(ByVal msg As String)

        If IsNothing(msg) Then Return

        Logger.LnLog("[T" & TunerFriendlyID.ToString & "] " & msg)

    End Sub

    Public Sub Log(ByVal msg As String)
        If IsNothing(msg) Then Return
        Logger.Log("[T" & TunerFriendlyID.ToString & "] " & msg)
    End Sub

    Public Sub LogLn(ByVal msg As String)
        If IsNothing(msg) Then Return
        Logger.LogLn("[T" & TunerFriendlyID.ToString & "] " & msg)
    End Sub

    Private Function NowTime() As String
        Return "[" & Now.ToLongTimeString & ", " & Now.ToShortDateString & "] "

    End Function

    ''' <summary>
    ''' Writes the recording mode under the tuner's HKLM key. If that key cannot be opened, the
    ''' vendor and DVR parent keys are opened or created, and the value is written on the DVR key
    ''' instead of the per-tuner one. Nothing throws before any access, any failure is rethrown, and
    ''' the open key is closed in Finally.
    ''' </summary>
    Private Sub WriteDVRRecordingModeRegistryValue(ByVal value As String)

        If IsNothing(value) Then
            Throw New System.ApplicationException("Invalid key-value pair is detected when writing a value into" _
                                                  & " ElvaRia DVR registry.")
        End If

        Dim cvRegKey As Microsoft.Win32.RegistryKey = Nothing
        Try
            cvRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia\\ElvaRia DVR\Source" & TunerFriendlyID, True)
            If IsNothing(cvRegKey) Then
                cvRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\\ElvaRia", True)
                If IsNothing(cvRegKey) Then
                    cvRegKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE", True)
                    If IsNothing(cvRegKey) Then
                        Throw New System.ApplicationException("Could not open HKEY_LOCAL_MACHINE\SOFTWARE" _
                                                          & " sub key.")
                    Else
                        cvRegKey = cvRegKey.CreateSubKey("ElvaRia")
                    End If
                End If
                cvRegKey = cvRegKey.CreateSubKey("ElvaRia DVR")
            End If
            cvRegKey.SetValue(CaptureAndConvert.Constants.REG_RECORDINGMODE, value)

        Catch ex As Exception
            Throw ex
        Finally
            If Not IsNothing(cvRegKey) Then
                cvRegKey.Close()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Only the exact string "1" counts as scanned. A missing value or any other text means not
    ''' scanned.
    ''' </summary>
    Public Function IsDTTChannleScanned(ByVal tunerFriendlyID As Byte) As Boolean
        Dim result As String = RegistryEditor.Instance.Read(tunerFriendlyID, "DTTScanned")
        If Not IsNothing(result) AndAlso result.Equals("1") Then
            Return True
        Else
            Return False
        End If
    End Function

    ' All worker threads are started from here
    Protected Overridable Sub ControlThreadStart()

        ' The worker thread uses the application's culture, so the dates and numbers it formats
        ' match the UI.
        Thread.CurrentThread.CurrentCulture = CalbeVex.Instance.CVCultureInfo.DotNetCultureInfo

        LnLog("ControlThreadStart...")

        Try

            ' Each wake runs the handler for the current action and then blocks again. The first
            ' pass runs before any action is set and logs None as invalid. An AutoResetEvent keeps
            ' only one signal, so several SetTunerAction calls before a wake run only the latest
            ' action. The action is not reset here; handlers and callbacks set it back to None.
            Do ' Carry out actions when required

                ' None, ScheduleCapture and Stop have no handler and fall into Case Else.
                Select Case TunerAction
                    Case TunerActions.DVBTScan : OnSubmitDVBScanRequest()
                    Case TunerActions.PreviewStart : OnSubmitPreviewStartRequest()
                    Case TunerActions.PreviewStop : OnSubmitPreviewStopRequest()
                    Case TunerActions.Render : OnRenderSBESource(previewPanel) ' this SBE rendering is used for previewing only
                    Case TunerActions.CaptureStart : OnSubmitCaptureStartRequest()
                    Case TunerActions.CaptureStop : OnSubmitCaptureStopRequest()
                    Case Else : Log("Invalid command: " & TunerAction.ToString)
                End Select

                _queueEvent.WaitOne()

            Loop

        Catch ex As ThreadAbortException

        Catch ex As Exception
            LogException(ex)

        End Try

    End Sub

    Public Function IsTunerManualCapturing() As Boolean
        Return Not IsNothing(ActionQueue.Instance(TunerFriendlyID).GetManualCapturingItem())
    End Function

    Public Function IsTunerScheduleCapturing() As Boolean
        Return Not IsNothing(ActionQueue.Instance(TunerFriendlyID).GetScheduleCapturingItem())
    End Function

    ''' <summary>
    ''' True only when the queue holds a scan item and the progress file can also be read; either
    ''' one alone does not count as a scan in progress.
    ''' </summary>
    Public Function IsTunerScanningDVBTChannel() As Boolean
        Dim scanChannelItem As Tuner = ActionQueue.Instance(TunerFriendlyID).GetDVBTScanItem()
        Dim xmlCheck As XmlDVRScanDVBTProgress = CalbeVex.Instance().ReadXmlDVRScanDVBTProgress(TunerFriendlyID)

        If IsNothing(scanChannelItem) OrElse IsNothing(xmlCheck) Then
            Return False
        Else
            Return True
        End If

    End Function


    Public Function IsTunerRenderingSBEGraph() As Boolean
        LnLog("IsTunerRenderingSBEGraph...")
        Log(GetTunerAction.ToString)
        Return GetTunerAction() = TunerActions.Render
    End Function

    ''' <summary>
    ''' Queue callback for a capture item that has ended, branching on the item's original action. A
    ''' scheduled item resets the counters, shows its final length, re-enables controls and rebuilds
    ''' the schedule list. A manual item stops the counter. A re-render follows unless a gate blocks
    ''' it, in which case the action is set to None.
    ''' </summary>
    Private Sub OnAddStep2Item(ByVal sender As Object, ByVal e As EventArgs)

        LnLog("CDVRRecordControl.OnAddStep2Item...")

        Dim post As TunerScheduleItem = DirectCast(sender, TunerScheduleItem)

        Dim doTune As Boolean = False
        Select Case post.m_tuner.Action

            Case TunerActions.ScheduleCapture
                ' raise event when stop a schedule recording
                Log("Stopped a schedule recording.")
                SetScheduledRecordignBtnVisible(False)
                DisposeRecordingProgressUpdateTimer()
                elapsedTimeCounter = 0
                ' Example: actual start 20:00:03 and stop 20:30:00 shows 1797 seconds.
                Dim recorddur As TimeSpan = post.m_tuner.StopTimeValue.Subtract(post.m_tuner.StartTimeActualValue)
                UpdateRecordingProgress(recorddur.TotalSeconds)
                UpdateComponentEnabled(manualRecordingGroupBox, True)
                UpdateComponentEnabled(startManualRecordButton, True)
                UpdateComponentEnabled(scheduledRecordingGroupBox, True)
                UpdateComponentEnabled(dvbtChannelScanButton, True)
                populateScheduleListView()

                If scheduledItemListView.Items.Count = 0 Then
                    UpdateTunerStatusMsg("A schedule recording is complete.")
                End If

                doTune = True

            Case TunerActions.CaptureStart
                Log("Stopped a manual recording.")
                UpdateComponentEnabled(stopManualRecordButton, False)
                manualRecordingTimer.Enabled = False
                UpdateTunerStatusMsg("Stopped")

                Dim blockByFailureMsg As String = String.Empty
                Dim blockByScheduleItem As String = String.Empty
                ' Only the schedule and disk gates are requested here. longMsg lands in
                ' blockByScheduleItem.
                Dim checkTuneResult As Boolean = ContinueToTune(False, True, True, blockByFailureMsg, blockByScheduleItem)
                If Not checkTuneResult Then
                    Log(blockByFailureMsg & " Don't rebuilt SBE render graph!")
                Else
                    doTune = True
                End If
        End Select

        UpdateComponentEnabled(dvbtChannelScanButton, True)

        ' RefreshSBE(False, False) reports a block on the status line instead of a dialog.
        If doTune Then
            ' Tuning a new channel during a manual recording will interrupt the recording.
            RefreshSBE(False, False)
        Else
            SetTunerAction(TunerActions.None, False)
        End If

        LogLn("CDVRRecordControl.OnAddStep2Item DONE.")
    End Sub


    ''' <summary>
    ''' Queue callback when a scheduled item starts. It loads the item's DVB service as DVBParam,
    ''' shows the switch icon (which also disposes the preview), and records ScheduleCapture without
    ''' waking the control thread, which has no handler for it.
    ''' </summary>
    Private Sub OnScheduleItemInitialized(ByVal sender As Object, ByVal e As EventArgs)

        LnLog("OnScheduleItemInitialized...")

        Dim tunerItem As TunerScheduleItem = DirectCast(sender, TunerScheduleItem)

        If tunerItem.m_tuner.IsInputDVBT Then
            DVBParam = GetDVBService(tunerItem)

        End If


        ShowTunerInputSwitchIcon()

        SetTunerAction(TunerActions.ScheduleCapture, False)

        UpdateComponentEnabled(dvbtChannelScanButton, False)

    End Sub


    ''' <summary>
    ''' Queue callback at scan end. A successful scan replaces the combo list with the new services;
    ''' a failed one shows the no-channels dialog. The Finally restores the controls and clears
    ''' scanningDigitalTv, which ends the polling thread.
    ''' </summary>
    Private Sub OnActionItemScanDVBTDone(ByVal sender As Object, ByVal e As EventArgs)
        Try
            LnLog("OnActionItemScanDVBTDone...")

            UpdateScanDVBTProgress()

            Dim scanDVBTParam As TunerScheduleItem = DirectCast(sender, TunerScheduleItem)
            Dim isScanSucceeded As Boolean = False
            If scanDVBTParam.m_tuner.IsScanDVBTSucceeded() Then
                RemoveCaptureInputItemList()

                GetDigitalTvChannelInfoList()
                DVBChannelList = GetCaptureInputItemList()
                isScanSucceeded = True
            End If

            If Not isScanSucceeded Then
                MsgBox(String.Format("The ElvaRia Digital Video Recorder cannot detect any Freeview (DVBT) channels on {0} (tuner {1}).", ActionQueue.Instance(TunerFriendlyID).GetTunerDisplayName(), TunerFriendlyID.ToString()) & vbCrLf & vbCrLf & _
                       "Please ensure that a TV antenna is connected to this capture device.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Digital Video Recorder")
            End If

            System.Threading.Thread.Sleep(200)

        Catch ex As Exception
            LogException(ex)
        Finally
            FinalizeDVBTChannelScan()
            Log("Digital TV scan is complete")
            LogLn("OnActionItemScanDVBTDone done.")
        End Try
    End Sub

    ''' <summary>
    ''' Returns the UI to idle after a failed action. It sets a status chosen by the item's action,
    ''' removes the channel-switch icon, enables the groups, clears the timers and counters to zero,
    ''' frees the combo, and sets None without waking the thread. It is also called from the
    ''' progress timer, from render failures and from SubmitTunerAction.
    ''' </summary>
    Private Sub OnActionItemFailed(ByVal sender As Object, ByVal e As EventArgs)

        LnLog("OnActionItemFailed...")

        Dim post As TunerScheduleItem = DirectCast(sender, TunerScheduleItem)
        Dim originalTunerChannel As TunerComboBoxItem
        Dim shortMsg As String

        ' Default wording for actions not listed below; for an external input it reads
        ' "Encountered a fatal error on External Input!".
        shortMsg = String.Format("Encountered a fatal error on {0}!", If(post.m_tuner.IsInputExternal, "External Input", post.m_tuner.SubChannel))
        Select Case post.m_tuner.Action
            Case TunerActions.CaptureStart, TunerActions.ScheduleCapture
                shortMsg = String.Format("Encountered a fatal error to record {0}!", post.m_tuner.SubChannel)

            Case TunerActions.PreviewStart
                shortMsg = String.Format("Encountered a fatal error to preview {0}!", post.m_tuner.SubChannel)

            Case TunerActions.Render
                shortMsg = String.Format("Encountered a fatal error to render {0}!", post.m_tuner.SubChannel)

            Case TunerActions.DVBTScan
                shortMsg = "Encountered a fatal error to scan FreeView channels!"

        End Select
        UpdateTunerStatusMsg(shortMsg)

        ' restore the tuned tuner channel when there is a scan DVBT failure
        originalTunerChannel = GetDVBChannel(0, post.m_tuner.Frequency, post.m_tuner.ONID, post.m_tuner.TSID, post.m_tuner.SID)

        If Not IsNothing(originalTunerChannel) Then
            originalTunerChannel.RemoveChannelSwitchControl(Me.previewPanel)
        End If

        UpdateComponentEnabled(manualRecordingGroupBox, True)

        UpdateComponentEnabled(scheduledRecordingGroupBox, True)
        UpdateComponentEnabled(dvbtChannelScanButton, True)

        DisposeRecordingProgressUpdateTimer()

        Me.elapsedTimeCounter = 0
        SetScheduledRecordignBtnVisible(False)
        UpdateRecordingProgress(0)
        SetProgressLimitLabel(0)

        ' set it to false to allow sbe refresh
        tunerInputComboBoxUC.SetTunerActionDone(TunerInputStates.Previewing)
        SetTunerAction(TunerActions.None, False)

    End Sub

    ''' <summary>
    ''' Queue callback when a usable profile is known. The same profile as before is logged but
    ''' still re-rendered. For DVB-T items the service is reloaded first, and then Render is set
    ''' with the control thread woken.
    ''' </summary>
    Private Sub OnValidSBEProfileUpdated(ByVal sender As Object, ByVal e As EventArgs)

        LnLog("OnValidSBEProfileUpdated...")

        Log("TunerAction: " & TunerAction.ToString)
        Dim tunerItem As TunerScheduleItem = DirectCast(sender, TunerScheduleItem)

        If tunerItem.m_tuner.SBEProfile.Equals(SBEProfile) Then
            Log("same sbe profile: " & tunerItem.m_tuner.SBEProfile)
        End If

        If tunerItem.m_tuner.IsInputDVBT Then
            DVBParam = GetDVBService(tunerItem)
        End If


        SBEProfile = tunerItem.m_tuner.SBEProfile
        SetTunerAction(TunerActions.Render, True)

    End Sub

    ' Triggered by the UI
    Private Sub OnSubmitCaptureStartRequest()

        ' Runs on the control thread; SubmitTunerAction builds and raises the item.
        SubmitTunerAction(TunerActions.CaptureStart)

    End Sub

    ' Triggered by the UI
    Private Sub OnSubmitCaptureStopRequest()
        SubmitTunerAction(TunerActions.CaptureStop)
    End Sub

    ' Triggered by the UI
    Private Sub OnSubmitDVBScanRequest()
        ' The preview graph is disposed before the scan item is submitted.
        DisposeSBERenderGraph()
        ' Set SBE and graph after ActionWatcher raise step 2 event
        SubmitTunerAction(TunerActions.DVBTScan)
    End Sub

    ' Triggered by the UI
    Private Sub OnSubmitPreviewStartRequest()

        ' ShowTunerInputSwitchIcon also disposes the preview graph before placing the overlay.
        ShowTunerInputSwitchIcon()

        ' Set SBE and graph after ActionWatcher raise step 2 event
        SubmitTunerAction(TunerActions.PreviewStart)
    End Sub

    ' Triggered by the UI
    Private Sub OnSubmitPreviewStopRequest()
        SubmitTunerAction(TunerActions.PreviewStop)
    End Sub

    ''' <summary>
    ''' Service-stopped handler. Stop is recorded without waking the thread, so IsTunerIdle returns
    ''' False and ContinueToTune reports the stopped service. All action controls are disabled.
    ''' </summary>
    Public Sub OnEventDVRServiceStop(ByVal sender As Object, ByVal e As EventArgs)
        SetTunerAction(TunerActions.Stop, False)
        UpdateComponentEnabled(dvbtChannelScanButton, False)
        UpdateComponentEnabled(sbeRenderRefreshButton, False)
        UpdateComponentEnabled(manualRecordingGroupBox, False)
        UpdateComponentEnabled(scheduledRecordingGroupBox, False)
    End Sub

    ' Triggered by the UI
    Private Sub OnTunerComboBoxAccessDenied(ByVal sender As Object, ByVal e As MessageEventArgs)
        UpdateTunerStatusMsg(e.value)
    End Sub

    ''' <summary>
    ''' May be raised on any thread. Both fields are set inside the shared lock, so EnoughHDSpace
    ''' sees them updated together.
    ''' </summary>
    Private Sub OnLowHDSpaceEvent(ByVal lowHDSpace As ULong)
        SyncLock LowHDSpaceSyncObj
            LnLog("OnLowHDSpaceEvent...")
            IsLowHDSpace = True
            HDSpace = lowHDSpace
        End SyncLock
    End Sub

    Private Sub UpdateComponentText(ByVal cmp As Control, ByVal msg As String)
        CalbeVex.Instance.UpdateComponentText(cmp, msg)
    End Sub

    ''' <summary>
    ''' Enables or disables both manual buttons together, leaving their group box as it is.
    ''' </summary>
    Private Sub UpdateManualRecordingGroupBox(ByVal toEnable As Boolean)
        CalbeVex.Instance().UpdateComponentEnable(startManualRecordButton, toEnable)
        CalbeVex.Instance().UpdateComponentEnable(stopManualRecordButton, toEnable)
    End Sub

    Private Sub UpdateComponentEnabled(ByVal cmp As Control, ByVal toEnable As Boolean)
        CalbeVex.Instance().UpdateComponentEnable(cmp, toEnable)
    End Sub

    ''' <summary>
    ''' Render handler. It is reached on the control thread, blocks that thread on Invoke, and
    ''' continues on the UI thread. It checks the profile, removes the switch icon, rebuilds and
    ''' starts the graph, sets the tooltip, and restores the scheduled, manual or ready state from
    ''' the queue item. A build error disposes the graph and calls OnActionItemFailed, and the
    ''' refresh button is re-enabled on every exit.
    ''' </summary>
    Private Sub OnRenderSBESource(ByVal tunerPreviewPanel As Panel)
        Try
            ' This thread is called via a call from OnActionItemDoneStep2Event -> RefreshSBE -> By the user
            If tunerPreviewPanel.InvokeRequired Then
                tunerPreviewPanel.Invoke(New Action(Of Panel)(AddressOf OnRenderSBESource), New Object() {tunerPreviewPanel})
                Return
            End If

            LnLog("OnRenderSBESource...")
            Dim tunedTuner As Tuner = ActionQueue.Instance(TunerFriendlyID).GetItemWithValidSBEProfile()
            Log(If(IsNothing(tunedTuner), "tunedTuner is null.", "tunedTuner is not null"))

            ' Without a tuned item the action drops to None, and nothing is rebuilt until another
            ' request arrives.
            If IsNothing(tunedTuner) Then
                ' This should rarely occur and possible to occur with HD channel change failure
                ' Do not try to rebuild graph until user initiate a change again
                SetTunerAction(TunerActions.None, False)
                Return
            End If

            Log(tunedTuner.ToString)
            UpdateTunerStatusMsg(String.Format("Rendering {0}...", tunedTuner.SubChannel))
            IsExternalInput()

            Try
                ' Build graph
                If Not IsValidSBEProfile() Then
                    Log("detected an invalid SBE profile.")
                    MsgBox("The ElvaRia Digital Video Recorder encountered an fatal error to render video renderer.", MsgBoxStyle.Critical, Me.Name)
                    Return
                End If

                Dim previousTunerInput As TunerComboBoxItem = GetTunerInputWrapper()
                If Not IsNothing(previousTunerInput) Then
                    previousTunerInput.RemoveChannelSwitchControl(previewPanel)
                End If

                ' Destroy previous timeshift DirectShow filter graph
                DisposeSBERenderGraph()

                Log("WindowsDesktopOn: " & WindowsDesktopOn.ToString)
                ' While the desktop is off no graph is built, but the state restore below still
                ' runs.
                If WindowsDesktopOn Then
                    Dim inputSignal As TunerInput = TunerInput.SubChannelID
                    timeShiftSourceGraph = GraphCreator.CreateSBESourceGraph(ApplicationSource.DVR, tunerPreviewPanel.Handle, TunerFriendlyID, inputSignal)
                    ' The profile is a file name inside this tuner's capture directory.
                    timeShiftSourceGraph.CaptureFilename = Path.Combine(DirectShowUtils.Instance.GetTunerCaptureDiretory(TunerFriendlyID).FullName, SBEProfile)

                    timeShiftSourceGraph.Build()
                    ' Some tuner card support audio pin from composite input
                    timeShiftSourceGraph.SetPreviewMute(IsTunerMute())

                    ' Callbacks are attached after Build and before Start, so events from the
                    ' running graph reach OnDShowEvent and OnDShowFatalError.
                    timeShiftSourceGraph.EventCallback = AddressOf OnDShowEvent
                    timeShiftSourceGraph.FailureCallback = AddressOf OnDShowFatalError
                    timeShiftSourceGraph.Start()
                Else
                    ' Do not rebuild SBE graph
                End If

                previewChannel = If(Not IsNothing(tunedTuner), tunedTuner.SubChannel, String.Empty)
                Log("previewChannel: " & previewChannel)

                tunerInputComboBoxUC.SetTunerActionDone(TunerInputStates.Previewing)
                Dim tip As String = String.Format("{0} - {1}", previewChannel, "Freeview (DVBT)")
                If IsExternalInput() Then
                    tip = "Composite Input"
                End If

                SetTooltip(previewPanel, tip)

                Log(tunedTuner.ToString)
                ' A scheduled recording is in progress. The limit labels show its planned length,
                ' the controls lock, a new one-second progress timer starts with the Tuner as
                ' state, the combo follows the recorded channel, and the action becomes
                ' ScheduleCapture without waking the thread.
                If tunedTuner.IsTunerScheduleCapturingStarted Then
                    Dim schedulerRecordingDuration As TimeSpan = tunedTuner.StopTimeValue.Subtract(tunedTuner.StartTimeValue)
                    ' Example: a 19:00 to 20:30 item shows 01:30:00.
                    SetProgressLimitLabel(schedulerRecordingDuration.Hours, schedulerRecordingDuration.Minutes, schedulerRecordingDuration.Seconds)
                    UpdateTunerStatusMsg("Recording until " & tunedTuner.StopTimeValue.ToLongTimeString & ", " & tunedTuner.StopTimeValue.ToShortDateString)
                    UpdateComponentEnabled(manualRecordingGroupBox, False)
                    UpdateComponentEnabled(dvbtChannelScanButton, False)
                    DisposeRecordingProgressUpdateTimer()
                    recordingProgressUpdateTimer = New System.Threading.Timer(New Threading.TimerCallback(AddressOf recordingProgressUpdateTimer_Elapsed), tunedTuner, 0, 1000)
                    elapsedTimeCounter = 0
                    SetScheduledRecordignBtnVisible(True)

                    If Not IsNothing(tunedTuner) Then
                        Dim tuneParm As TunerComboBoxItem = GetDVBChannel(0, tunedTuner.Frequency, tunedTuner.ONID, tunedTuner.TSID, tunedTuner.SID)
                        If Not IsNothing(tuneParm) Then
                            tunerInputComboBoxUC.SelectTunerInput(tuneParm, False)
                        End If
                    End If
                    SetTunerAction(TunerActions.ScheduleCapture, False)

                Else

                    If tunedTuner.IsTunerManualCapturingStarted Then
                        ' A running manual recording is restored in the UI only. userClicked False
                        ' skips the gates and does not wake the thread, so no new capture is
                        ' submitted. The counter resumes at the seconds since the actual start
                        ' plus one; 90.4 seconds gives 90 + 1 = 91.
                        StartManualCapture(False, Convert.ToInt32(New TimeSpan(Now.Ticks - tunedTuner.StartTimeActualValue.Ticks).TotalSeconds) + 1)
                    Else
                        ' Update status to ready before rechecking all schedule items (so screen does not display my old status for up to one minute)
                        UpdateTunerStatusMsg("Ready ...")
                        UpdateComponentEnabled(manualRecordingGroupBox, True)
                        UpdateComponentEnabled(startManualRecordButton, True)
                        UpdateComponentEnabled(scheduledRecordingGroupBox, True)
                        UpdateComponentEnabled(dvbtChannelScanButton, True)
                        SetTunerAction(TunerActions.None, False)
                    End If
                End If

            Catch ex As Exception
                LogException(ex)
                ' This error usually happened if the graph is not properly disposed in last run before opening GraphEdit 
                DisposeSBERenderGraph()
                OnActionItemFailed(New TunerScheduleItem With {.m_tuner = tunedTuner, .tunerFriendlyID = TunerFriendlyID}, Nothing)
            End Try

        Catch ex As Exception
            LogException(ex)
        Finally
            UpdateComponentEnabled(sbeRenderRefreshButton, True)
            LogLn("OnRenderSBESource DONE.")
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the control thread. It turns an action into a Tuner item that starts now and stops
    ''' five seconds later, and hands it to listeners through AddTunerAction. Tuning IDs come from
    ''' DVBParam only for DVB-T input on actions other than scan and preview stop; otherwise they
    ''' stay zero. Any failure goes to OnActionItemFailed.
    ''' </summary>
    Private Sub SubmitTunerAction(ByVal m_tunerAction As TunerActions)

        Dim newTuner As Tuner = Nothing
        Try

            LnLog("SubmitTunerAction...")

            Log("tunerAction: " & m_tunerAction.ToString)

            ' Points the helper's log at this class's log writer before the request is built.
            CalbeVex.Instance.LogFile = Logger.logWriter

            ' We use Now instead of the current time registered from the time server as it is 
            ' very important that the tuner card starts ASAP to ensure recordings contain all 
            ' of the desired content. The GetCVNetworkDateTimeNowOffset function caused a delay 
            ' of about 10 seconds due to being blocked by a time zone object somewhere in .NET, 
            ' meaning all of the video content was not recorded fully.
            Dim timeNow As DateTime = CalbeVex.Instance().GetDVRStartActionDateTimeOffset()
            Dim timeBufferedPlusFiveSeconds As DateTime = timeNow.AddSeconds(5)

            Dim videoSource As TunerInput = TunerInput.Composite
            Dim frequency As Integer = 0
            Dim netwkId As Integer = 0
            Dim tsId As Integer = 0
            Dim sid As Integer = 0
            Dim audioPid As Integer = 0
            Dim videoPid As Integer = 0
            Dim subChannel As String = String.Empty

            ' A scan uses sub-channel input with every ID left at zero.
            If m_tunerAction = TunerActions.DVBTScan Then
                videoSource = TunerInput.SubChannelID
            End If

            If Not IsExternalInput() AndAlso m_tunerAction <> TunerActions.DVBTScan AndAlso m_tunerAction <> TunerActions.PreviewStop Then
                videoSource = TunerInput.SubChannelID
                frequency = CInt(DVBParam.Frequency)
                netwkId = GetOriginalNetworkId()
                tsId = GetTransportStreamId()
                sid = GetServiceId()
                audioPid = CInt(GetAudioId())
                videoPid = CInt(GetVideoId())
                subChannel = DVBParam.ChannelName
            End If

            ' A scan starts in the ScanDVBTSource state; every other action starts Initialised.
            Dim initialStatus As TunerWorkStates = TunerWorkStates.Initialised
            If m_tunerAction = TunerActions.DVBTScan Then
                initialStatus = TunerWorkStates.ScanDVBTSource
            End If

            newTuner = New Tuner With {.Action = m_tunerAction, .VideoSource = videoSource, .Frequency = frequency, _
                            .ONID = netwkId, .TSID = tsId, .SID = sid, .AudioID = audioPid, .VideoID = videoPid, _
                            .StartTime = CalbeVex.Instance.ToDateTimeString_ISO8601(timeNow), .StopTime = CalbeVex.Instance.ToDateTimeString_ISO8601(timeBufferedPlusFiveSeconds), _
                            .SubChannel = subChannel, .SBEProfile = String.Empty, .Status = initialStatus}

            ' Raise the event AddTunerAction in CDVRController.OnAddTunerAction, which is going to add the tuner action
            ' to ActionQueue which is the DVR action item queue for this ElvaRia tuner
            ' ActionQueue.Instance.AddActionItem will raise the event DispatchAction -> OnDispatchAction
            LnLog("Raising AddTunerAction...")
            RaiseEvent AddTunerAction(New TunerScheduleItem With {.m_tuner = newTuner, .tunerFriendlyID = TunerFriendlyID}, EventArgs.Empty)

            LogLn("SubmitTunerAction DONE.")
        Catch ex As Exception
            LogException(ex)
            OnActionItemFailed(New TunerScheduleItem With {.m_tuner = newTuner, .tunerFriendlyID = TunerFriendlyID}, Nothing)
        End Try


    End Sub

    ''' <summary>
    ''' DVB-T support is decided from the hardware name the queue reports.
    ''' </summary>
    Public Function IsTunerSupportDVBTTV() As Boolean
        Return DirectShowUtils.Instance.TunerSupportDVBT(ActionQueue.Instance(TunerFriendlyID).GetTunerName())
    End Function

    Public Function IsTunerSupportExternalInput() As Boolean
        Return ActionQueue.Instance(TunerFriendlyID).IsTunerSupportExternalInput()
    End Function

    ''' <summary>
    ''' Stops the graph before disposing it, then paints the panel black so the last frame is
    ''' cleared. The refresh button is disabled even when no graph existed, and OnRenderSBESource
    ''' re-enables it.
    ''' </summary>
    Private Sub DisposeSBERenderGraph()
        Try
            If Not IsNothing(timeShiftSourceGraph) Then
                timeShiftSourceGraph.Stop()
                timeShiftSourceGraph.Dispose()
                timeShiftSourceGraph = Nothing
                ' Clear preview panel winodw
                CalbeVex.Instance.UpdateComponentBackColor(Me.previewPanel, Color.Black)
            End If
            UpdateComponentEnabled(sbeRenderRefreshButton, False)
        Catch ex As Exception
            LogException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Releases both recording timers and sets their fields to Nothing.
    ''' </summary>
    Public Sub DisposeTimers()
        DisposeRecordingProgressUpdateTimer()
        If Not IsNothing(manualRecordingTimer) Then
            manualRecordingTimer.Dispose()
            manualRecordingTimer = Nothing
        End If
    End Sub

    ''' <summary>
    ''' The composite input is represented by the absence of a DVB service.
    ''' </summary>
    Private Function IsExternalInput() As Boolean
        Return IsNothing(DVBParam)
    End Function

    Private Function GetTunerInutDisplay() As String
        If Not IsExternalInput() Then
            Return DVBParam.ChannelName
        Else
            Return TunerInput.Composite.ToString
        End If
    End Function


    ''' <summary>
    ''' Any non-empty profile name counts as valid; the file itself is not checked.
    ''' </summary>
    Public Function IsValidSBEProfile() As Boolean
        Return Not SBEProfile.Equals(String.Empty)
    End Function

    ''' <summary>
    ''' Reads under the same shared lock that OnLowHDSpaceEvent writes under.
    ''' </summary>
    Private Function EnoughHDSpace() As Boolean
        SyncLock LowHDSpaceSyncObj
            Return Not IsLowHDSpace
        End SyncLock
    End Function

    ''' <summary>
    ''' Maps tuning IDs back to a combo entry. The special action returns a placeholder with no
    ''' input. All four IDs at zero means composite and returns that entry from DVBChannelList.
    ''' Otherwise the service is resolved from the tuning file and matched with Equals against the
    ''' non-external entries; with no match the result is Nothing.
    ''' </summary>
    Public Function GetDVBChannel(ByVal countryCode As Integer, ByVal freq As Integer, ByVal onid As Integer, ByVal tsid As Integer, _
                                  ByVal sid As Integer, Optional ByVal tunerAction As TunerActions = TunerActions.PreviewStart) As TunerComboBoxItem
        If tunerAction = TunerActions.SpecifyValidSBEProfileWithouSubChannel Then
            ' when there is a valid SBE profile exis in the DVR registry, but there could be no matched subchannel name
            ' don't need to load the preview control panel
            Return New TunerComboBoxItem(1, Nothing)
        End If

        If freq = 0 AndAlso onid = 0 AndAlso tsid = 0 AndAlso sid = 0 Then
            Dim tmpMap As ChannelToVideoInputMap = DVBChannelList.Find(Function(p) p.VideoInputObj.vi = TunerInput.Composite)
            Return tmpMap.VideoInputObj
        End If

        Dim freeviewXMLFile As String = DirectShowUtils.Instance.GetFreeViewXMLFileInfo(ApplicationSource.DVR, TunerFriendlyID).FullName

        Dim dvbDevice As ICVTunerInput = CalbeVex.Instance.GetDVBServiceByTuningParam(ApplicationSource.DVR, TunerInput.SubChannelID, _
                                                                                         freq, onid, tsid, sid, _
                                                                                         TunerFriendlyID, Nothing, freeviewXMLFile, Nothing)


        If Not IsNothing(dvbDevice) Then
            For Each channelVideoMap As ChannelToVideoInputMap In DVBChannelList
                ' Use index to get item, since the item string display in the tunerInputComboBoxUC has been updated to not contain LCN 
                If channelVideoMap.VideoInputObj.GetType Is GetType(TunerComboBoxItem) Then
                    Dim tuneItem As TunerComboBoxItem = channelVideoMap.VideoInputObj
                    If Not tuneItem.IsExternalInput AndAlso tuneItem.TunerInputDVBService.Equals(dvbDevice) Then
                        Return tuneItem
                    End If
                End If

            Next

        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Every tooltip change is also raised through OnTooltipContentUpdate with the tuner number.
    ''' </summary>
    Private Sub SetTooltip(ByVal guiComp As Control, ByVal newTTValue As String)
        ToolTipHelper.SetToolTip(guiComp, newTTValue)

        RaiseEvent OnTooltipContentUpdate(TunerFriendlyID, newTTValue)
    End Sub

    ''' <summary>
    ''' Reads the progress file on the UI thread and invalidates the panel so previewPanel_Paint
    ''' draws the new figures. A missing file leaves the old figures in place.
    ''' </summary>
    Private Sub UpdateScanDVBTProgress()
        If previewPanel.InvokeRequired Then
            previewPanel.Invoke(New Action(AddressOf UpdateScanDVBTProgress))
        Else
            Dim progress As XmlDVRScanDVBTProgress = CalbeVex.Instance.ReadXmlDVRScanDVBTProgress(TunerFriendlyID)
            If Not IsNothing(progress) Then
                scanDonePercentage = progress.ScanProgress.ToString
                Log("scanDonePercentage : " & scanDonePercentage.ToString)
                numScannedChannels = progress.NumberOfChannelsFound.ToString
                previewPanel.Invalidate()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Picks the combo entry for the current input: the explicit IDs when all four are positive,
    ''' composite when DVBParam is Nothing, and otherwise DVBParam's own IDs.
    ''' </summary>
    Private Function GetTunerInputWrapper(Optional ByVal freq As Integer = 0, _
                                          Optional ByVal onid As Integer = 0, _
                                          Optional ByVal tsid As Integer = 0, _
                                          Optional ByVal sid As Integer = 0) As TunerComboBoxItem
        Dim prevTunerInput As TunerComboBoxItem = Nothing

        If freq > 0 AndAlso onid > 0 AndAlso tsid > 0 AndAlso sid > 0 Then
            prevTunerInput = GetDVBChannel(0, freq, onid, tsid, sid)
        ElseIf IsExternalInput() Then
            prevTunerInput = GetDVBChannel(0, 0, 0, 0, 0)
        Else
            prevTunerInput = GetDVBChannel(0, CInt(DVBParam.Frequency), GetOriginalNetworkId(), GetTransportStreamId(), GetServiceId())
        End If

        Return prevTunerInput
    End Function

    ''' <summary>
    ''' Disposes the graph, then overlays a 100 by 100 channel icon centred in the preview; for
    ''' example, a 400 by 300 panel places it at (150, 100).
    ''' </summary>
    Private Sub ShowTunerInputSwitchIcon()
        ' Display switching icon
        DisposeSBERenderGraph()
        Dim prevTunerInput As TunerComboBoxItem = GetTunerInputWrapper()
        Dim transparentPanelShow As New TransparantPanel
        transparentPanelShow.ChannelIconToTune = prevTunerInput.GetIcon_ChannelSwitch()
        transparentPanelShow.ChannelIconKey = prevTunerInput.ChannelIconResource
        transparentPanelShow.Size = New System.Drawing.Size(100, 100)
        transparentPanelShow.Location = New Point(Convert.ToInt32((previewPanel.Width - transparentPanelShow.Width) / 2), _
                                                  Convert.ToInt32((previewPanel.Height - transparentPanelShow.Height) / 2))

        prevTunerInput.LoadChannelSwitchControl(previewPanel, transparentPanelShow)
        transparentPanelShow.Show()
    End Sub

    ''' <summary>
    ''' Only "1" means muted. A failed read counts as not muted.
    ''' </summary>
    Private Function IsDVRSoundMuteByDefault() As Boolean
        Dim value As String
        Dim result As Boolean = False
        Try
            value = RegistryEditor.Instance().Read("DVRMuteSound")

            If Not IsNothing(value) AndAlso value = "1" Then
                result = True
            Else
                result = False
            End If
        Catch ex As Exception
            ' no operations
        End Try
        Return result
    End Function

    Public Function IsTunerMute() As Boolean
        Return muteSoundCheckBox.Checked
    End Function

    Public Sub SetTunerMute(ByVal mute As Boolean)
        muteSoundCheckBox.Checked = mute
    End Sub

    ''' <summary>
    ''' Starts a scan after three gates: idle and schedule through ContinueToTune (disk is not
    ''' checked), no scheduled item queued, and DVB-T support. Each refusal goes to a dialog or the
    ''' status line, depending on displayDialogue. On success it locks the UI, resets the figures,
    ''' puts the combo in Scanning, clears DVBParam, queues the scan and starts the polling thread.
    ''' </summary>
    Private Function InitDVBTChannelScan(ByVal resetScanProgress As Boolean, Optional ByVal displayDialogue As Boolean = True) As Boolean
        LnLog("InitDVBTChannelScan...")

        Dim shortMsg As String = String.Empty
        Dim longMsg As String = String.Empty
        Dim isPossible As Boolean = ContinueToTune(True, True, False, shortMsg, longMsg)
        If Not isPossible Then
            Log(shortMsg)
            If displayDialogue Then
                MsgBox(longMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Digital Video Recorder")
            Else
                UpdateTunerStatusMsg(shortMsg)
            End If

            Return False
        End If

        If Not IsNothing(ActionQueue.Instance(TunerFriendlyID).GetNextScheduleItem()) Then
            If displayDialogue Then
                MsgBox(String.Format("The ElvaRia Digital Video Recorder detected schedule recordings in the queue.{0}{0}Please remove all scheduled items before scanning {1} channels.", vbCrLf, "Freeview (DVBT)"), MsgBoxStyle.Exclamation, "Digital Video Recording")
            Else
                UpdateTunerStatusMsg("Remove all scheduled items before scanning.")
            End If

            Return False
        End If

        If Not IsTunerSupportDVBTTV() Then
            Dim tunerName As String = ActionQueue.Instance(TunerFriendlyID).GetTunerDisplayName()
            If displayDialogue Then
                MsgBox(String.Format("The ElvaRia Digital Video Recorder detected {0} (tuner {1}) does not support {2}.", tunerName, TunerFriendlyID.ToString, "Freeview (DVBT)"), MsgBoxStyle.Exclamation, "Digital Video Recording")
            Else
                UpdateTunerStatusMsg(String.Format("This TV tuner hardware doesn't support {0}.", "Freeview (DVBT)"))
            End If
            Return False
        End If

        ' Set control objects
        scanningDigitalTv = True
        UpdateComponentEnabled(dvbtChannelScanButton, False)
        UpdateComponentEnabled(sbeRenderRefreshButton, False)

        UpdateComponentEnabled(manualRecordingGroupBox, False)
        UpdateComponentEnabled(scheduledRecordingGroupBox, False)

        legacyTuningXmlFileMsg = String.Empty

        scanDonePercentage = "0"
        numScannedChannels = "0"

        ' UI update. Have to call this tunerActionDone before SubmitTunerAction to
        ' avoid the UI update of freeview scan completes (at VideoInputChanged) earlier than 
        ' the RaiseTunerActionDone 
        tunerInputComboBoxUC.SetTunerActionDone(TunerInputStates.Scanning)

        ' Tell the sock thread about the action
        DVBParam = Nothing
        SetTunerAction(TunerActions.DVBTScan, True)
        SetTooltip(previewPanel, "")
        ' Monitor progress
        Dim progressCheckerThread As Threading.Thread = ThreadFactory.CreateThread(New Threading.ParameterizedThreadStart(AddressOf OnReadScanDVBTProgress))
        progressCheckerThread.Start(resetScanProgress)

        Return True
    End Function

    ''' <summary>
    ''' Reverses InitDVBTChannelScan. Manual start is enabled only when a tuned item exists. It also
    ''' clears scanningDigitalTv and deletes the progress file, so IsTunerScanningDVBTChannel stops
    ''' reporting a scan.
    ''' </summary>
    Private Sub FinalizeDVBTChannelScan()
        LnLog("FinalizeDVBTChannelScan...")
        ' Restore control objects
        UpdateComponentEnabled(dvbtChannelScanButton, True)
        UpdateComponentEnabled(sbeRenderRefreshButton, True)

        UpdateComponentEnabled(manualRecordingGroupBox, True)
        UpdateComponentEnabled(scheduledRecordingGroupBox, True)

        UpdateComponentEnabled(startManualRecordButton, Not IsNothing(ActionQueue.Instance(TunerFriendlyID).GetItemWithValidSBEProfile))

        UpdateTunerStatusMsg("Ready ...")

        tunerInputComboBoxUC.SetTunerActionDone(TunerInputStates.Idle)
        SetTunerAction(TunerActions.None, False)

        scanningDigitalTv = False

        Try
            Dim progressFileInfo As FileInfo = CalbeVex.Instance().GetTunerScanDVBTProgressFile(CalbeVex.Instance().GetALROTIAFileWatchDirectory().FullName, TunerFriendlyID)
            If progressFileInfo.Exists Then progressFileInfo.Delete()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Two WMI queries, polled at one-second intervals, for process creation and deletion. Their
    ''' handlers watch for the logon screen process and flip WindowsDesktopOn.
    ''' </summary>
    Private Sub RegisterWindowsProcessInstanceEvent()
        Dim interval As New TimeSpan(0, 0, 1)
        Dim queryString As New WqlEventQuery("__InstanceCreationEvent", interval, "TargetInstance isa ""Win32_Process""")

        WMIStartWatcher = New ManagementEventWatcher(queryString)
        WMIStartWatcher.Start()
        AddHandler WMIStartWatcher.EventArrived, AddressOf OnStartEventArrived

        Dim deletionQuery As New WqlEventQuery("__InstanceDeletionEvent", interval, "TargetInstance isa ""Win32_Process""")
        WMIStopWatcher = New ManagementEventWatcher(deletionQuery)
        WMIStopWatcher.Start()
        AddHandler WMIStopWatcher.EventArrived, AddressOf OnStopEventArrived
    End Sub

    ''' <summary>
    ''' Runs on a WMI thread. The process name comparison is case-sensitive.
    ''' </summary>
    Private Sub OnStartEventArrived(ByVal sender As Object, ByVal e As EventArrivedEventArgs)
        Dim instanceObject As ManagementBaseObject = CType(e.NewEvent("TargetInstance"), ManagementBaseObject)
        Dim processName As String = DirectCast(instanceObject("Name"), String)

        If processName.Equals("LogonUI.exe") Then
            WindowsDesktopOn = False
            Log("LogonUI.exe, WindowsDesktopOn: " & WindowsDesktopOn.ToString)
        End If
    End Sub

    Private Sub OnStopEventArrived(ByVal sender As Object, ByVal e As EventArrivedEventArgs)
        Dim instanceObject As ManagementBaseObject = CType(e.NewEvent("TargetInstance"), ManagementBaseObject)
        Dim processName As String = DirectCast(instanceObject("Name"), String)

        If processName.Equals("LogonUI.exe") Then
            WindowsDesktopOn = True
            Log("LogonUI.exe, WindowsDesktopOn: " & WindowsDesktopOn.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Only a remote disconnect changes state, by turning the desktop flag off; the WMI deletion
    ''' handler is what turns it back on. Every other reason is only logged.
    ''' </summary>
    Private Sub SystemEvents_SessionSwitch(ByVal sender As Object, ByVal e As Microsoft.Win32.SessionSwitchEventArgs)
        If e.Reason = Microsoft.Win32.SessionSwitchReason.SessionLock Then
            Log("SessionLock")
        ElseIf e.Reason = Microsoft.Win32.SessionSwitchReason.SessionUnlock Then
            Log("SessionUnlock")
        ElseIf e.Reason = Microsoft.Win32.SessionSwitchReason.SessionLogon Then
            Log("SessionLogon")
        ElseIf e.Reason = Microsoft.Win32.SessionSwitchReason.SessionLogoff Then
            Log("SessionLogoff")
        ElseIf e.Reason = Microsoft.Win32.SessionSwitchReason.ConsoleConnect Then
            Log("ConsoleConnect")
        ElseIf e.Reason = Microsoft.Win32.SessionSwitchReason.ConsoleDisconnect Then
            Log("ConsoleDisconnect")
        ElseIf e.Reason = Microsoft.Win32.SessionSwitchReason.RemoteConnect Then
            Log("RemoteConnect")
        ElseIf e.Reason = Microsoft.Win32.SessionSwitchReason.RemoteDisconnect Then
            Log("RemoteDisconnect")
            WindowsDesktopOn = False
        ElseIf e.Reason = Microsoft.Win32.SessionSwitchReason.SessionRemoteControl Then
            Log("SessionRemoteControl")
        End If
    End Sub

    ''' <summary>
    ''' Requests a re-render. It is blocked when no queue item is ready to render or a schedule item
    ''' is coming soon (the message says 30 seconds), and the block is shown by dialog or status
    ''' line. Otherwise the refresh button is disabled and Render is set with the thread woken. Idle
    ''' and disk are not checked here.
    ''' </summary>
    Private Sub RefreshSBE(Optional ByVal displayWarningMsg As Boolean = True, Optional ByVal checkTunerState As Boolean = True)
        Try
            Dim blockingMsg As String = String.Empty
            Dim messageBoxMsg As String = String.Empty

            Dim toTune As Boolean = True
            Dim tunedTuner As Tuner = ActionQueue.Instance(TunerFriendlyID).GetItemWithValidSBEProfile()
            If IsNothing(tunedTuner) OrElse Not tunedTuner.IsTunerReadyForRender() Then
                blockingMsg = "TV tuner is not switched to a valid source."
                toTune = False
            End If

            If toTune Then
                Dim nextScheduleItem As Tuner = ActionQueue.Instance(TunerFriendlyID).GetScheduleItems_ComingSoon()
                If Not IsNothing(nextScheduleItem) Then
                    blockingMsg = String.Format("a schedule recording will start in less than {0} seconds.", 30)
                    toTune = False
                End If
            End If

            If Not toTune AndAlso Not blockingMsg.Equals(String.Empty) Then
                messageBoxMsg = "The ElvaRia Digital Video Recorder detected that " & blockingMsg
                Log(blockingMsg)
                If displayWarningMsg Then
                    MsgBox(messageBoxMsg, MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                Else
                    UpdateTunerStatusMsg(CalbeVex.Instance().UppercaseFirstLetter(blockingMsg))
                End If
                Return


            Else

                UpdateComponentEnabled(sbeRenderRefreshButton, False)
                SetTunerAction(TunerActions.Render, True)
            End If

        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Holds the reader lock only long enough to copy the value. A lock not granted within 10
    ''' seconds throws ApplicationException, which is logged and reported as None. The Finally
    ''' releases only a lock this thread actually holds.
    ''' </summary>
    Public Function GetTunerAction() As TunerActions
        Try
            TunerActionRWLock.AcquireReaderLock(10000)
            Return TunerAction

        Catch ex As Exception
            LogException(ex)
            Return TunerActions.None
        Finally
            If Not IsNothing(TunerActionRWLock) AndAlso TunerActionRWLock.IsReaderLockHeld Then
                TunerActionRWLock.ReleaseReaderLock()
            End If
        End Try
    End Function

    Public Sub StopTunerPreviewing()
        SetTunerAction(TunerActions.PreviewStop, True)
    End Sub

    ''' <summary>
    ''' Takes the writer lock for up to 10 seconds; on timeout the value is unchanged and the error
    ''' is only logged. toSet False records the action for checks such as IsTunerIdle without waking
    ''' the control thread.
    ''' </summary>
    Private Sub SetTunerAction(ByVal newValue As TunerActions, Optional ByVal toSet As Boolean = True)
        Try
            TunerActionRWLock.AcquireWriterLock(10000)
            TunerAction = newValue
            If toSet Then
                _queueEvent.Set()
            End If

        Catch ex As Exception
            LogException(ex)
        Finally
            If Not IsNothing(TunerActionRWLock) AndAlso TunerActionRWLock.IsWriterLockHeld Then
                TunerActionRWLock.ReleaseWriterLock()
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Starts the manual counter and UI. With userClicked True, all three gates run and
    ''' CaptureStart wakes the control thread; with False (resume after render), the gates are
    ''' skipped and the action is only recorded. The limit labels are hidden because a manual
    ''' recording has no planned end, and the target is set to 86400 ticks.
    ''' </summary>
    Private Sub StartManualCapture(ByVal userClicked As Boolean, Optional ByVal initialElapsedTimeCounter As Integer = 0)
        Try
            LnLog("=================================================")
            Log("User requested a manual recording on " & ActionQueue.Instance(TunerFriendlyID).TunerDisplayName)

            Dim shortMsg As String = String.Empty
            Dim longMsg As String = String.Empty
            Dim isPossible As Boolean = True
            If userClicked Then
                isPossible = ContinueToTune(True, True, True, shortMsg, longMsg)
            End If

            If Not isPossible Then
                Log(shortMsg)
                MsgBox(longMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Digital Video Recorder")
                Return
            End If

            UpdateComponentEnabled(manualRecordingGroupBox, True)
            UpdateComponentEnabled(startManualRecordButton, False)
            UpdateComponentEnabled(dvbtChannelScanButton, False)

            elapsedTimeCounter = initialElapsedTimeCounter

            UpdateRecordingProgress(elapsedTimeCounter)

            elapsedTimeTarget = 86400

            slashLabel.Visible = False
            progressHourLimitLabel.Visible = False
            progressMinuteLimitLabel.Visible = False
            progressSecondLimitLabel.Visible = False
            Label18.Visible = False
            Label19.Visible = False
            Label12.Visible = False

            SetTunerAction(TunerActions.CaptureStart, userClicked)
            UpdateTunerStatusMsg("Recording...")

            manualRecordingTimer.Enabled = True

            UpdateComponentEnabled(stopManualRecordButton, True)

        Catch ex As Exception
            Log("Encountered an Exception to start manual recording.")

            manualRecordingTimer.Enabled = False
            UpdateComponentEnabled(startManualRecordButton, True)
            UpdateComponentEnabled(dvbtChannelScanButton, True)

            UpdateRecordingProgress(0)

            MsgBox("The ElvaRia Digital Video Recorder cannot start recording." & vbCrLf & vbCrLf & _
                   "Please restart ElvaRia Digital Video Recorder and try again.", _
                   MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")

        End Try

    End Sub


    ''' <summary>
    ''' Refused under 15 counted seconds: a counter of 14 shows the minimum-length message and keeps
    ''' recording. Also refused when a schedule item is near. The timer is stopped only after both
    ''' checks pass, so a refusal from a tick is retried on the next tick.
    ''' </summary>
    Private Sub StopManualCapture(ByVal displayMsg As Boolean)
        Try

            If elapsedTimeCounter < 15 Then
                If displayMsg Then
                    MsgBox(String.Format("The mimimum recording length of the ElvaRia Digital Video Recorder is {0} seconds.", 15), MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
                Else
                    UpdateTunerStatusMsg(String.Format("The mimimum recording length is {0} seconds.", 15))
                End If

                Return
            End If

            Dim shortMsg As String = String.Empty
            Dim longMsg As String = String.Empty
            ' Only the schedule gate applies; a busy tuner or low disk does not block a stop.
            Dim toStop As Boolean = ContinueToTune(False, True, False, shortMsg, longMsg)
            If Not toStop Then
                Log(shortMsg)
                If displayMsg Then
                    MsgBox(longMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "ElvaRia Digital Video Recorder")
                Else
                    UpdateTunerStatusMsg(shortMsg)
                End If
                Return
            End If

            manualRecordingTimer.Enabled = False
            UpdateComponentEnabled(stopManualRecordButton, False)

            LnLog("=================================================")
            Log("Stopped a manual recording on " & ActionQueue.Instance(TunerFriendlyID).TunerDisplayName)

            SetTunerAction(TunerActions.CaptureStop, True)

            UpdateTunerStatusMsg("Stopped")

            ' for Vista and up
            Application.DoEvents()

            UpdateComponentEnabled(startManualRecordButton, True)

            RaiseEvent EventUpdateLocalSpace(Me, EventArgs.Empty)

        Catch ex As Exception
            LogException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Every status line gets the "  Status: " prefix.
    ''' </summary>
    Private Sub UpdateTunerStatusMsg(ByVal msg As String)
        UpdateComponentText(statusLabel, String.Format("  Status: {0}", msg))
    End Sub

    ''' <summary>
    ''' Returns 0 for non-DVB-T input. DVBParam must not be Nothing, because IsInputDVBT is read
    ''' from it; the four getters below follow the same rule.
    ''' </summary>
    Public Function GetOriginalNetworkId() As UShort
        Dim id As UShort = 0
        If DVBParam.IsInputDVBT Then
            id = DirectCast(DVBParam, DvbService).DvbNetwork.OriginalNetworkID
        End If
        Return id
    End Function

    Public Function GetTransportStreamId() As UShort
        Dim id As UShort = 0
        If DVBParam.IsInputDVBT Then
            id = DirectCast(DVBParam, DvbService).DvbNetwork.TransportStreamID
        End If
        Return id
    End Function

    Public Function GetServiceId() As UShort
        Dim id As UShort = 0
        If DVBParam.IsInputDVBT Then
            id = DirectCast(DVBParam, DvbService).ServiceID
        End If
        Return id
    End Function

    Public Function GetAudioId() As UInteger
        Dim id As UInteger = 0
        If DVBParam.IsInputDVBT Then
            id = DirectCast(DVBParam, DvbService).AudioPID
        End If
        Return id
    End Function

    Public Function GetVideoId() As UInteger
        Dim id As UInteger = 0
        If DVBParam.IsInputDVBT Then
            id = DirectCast(DVBParam, DvbService).Video.PID
        End If
        Return id
    End Function

    ''' <summary>
    ''' Draws only when the tuner is idle. The drawing is not retained, so the next paint of the
    ''' panel replaces it.
    ''' </summary>
    Private Sub DrawRescanWarningMsg()
        If IsTunerIdle() Then
            Dim textBoxRect As New RectangleF(New PointF(30, 110), New SizeF(360, 80))
            Using g As Graphics = previewPanel.CreateGraphics()
                DrawText(g, legacyTuningXmlFileMsg, textBoxRect)
            End Using
        End If
    End Sub

End Class
