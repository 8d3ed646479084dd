Imports ElvaRia.Components.DvrUtility.CBase_Mgd
Imports ElvaRia.Components.Configuration
Imports CaptureAndConvert
Imports CaptureAndConvert.Graphs
Imports CaptureAndConvert.Utilities
Imports System.IO

Partial Public Class addScheduleItemForManagedCPP
    ''' <summary>
    ''' This Event will Add the selected tuner to the OBLETRA queue
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Event AddTunerAction As EventHandler

    ''' <summary>
    ''' Grants access to the Inherited Class - CDVRRecordControl
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property base() As CDVRRecordControl
    ' =================================================================================

    ''' <summary>
    ''' Gets or sets preview panel mode.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property previewPanelMode() As TunerInput
    ' =================================================================================

    ''' <summary>
    ''' Gets or sets current channel.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property channelName() As String

    Private dvbtChannelNames As List(Of String)
    Private dvbtTuningParams As List(Of DvbService)

    ' instance.
    Private Shared _instance As IList(Of addScheduleItemForManagedCPP)
    ' =================================================================================

    Private Property TunerFriendlyID() As Byte

    Public Shared Function Instance(ByVal tunerFriendlyID As Byte) As addScheduleItemForManagedCPP
        ' Out-of-range tuner IDs are clamped into 1..6, so any ID above 6 shares the tuner 6
        ' form and 0 shares the tuner 1 form.
        If tunerFriendlyID > 6 Then
            tunerFriendlyID = 6
        End If
        If tunerFriendlyID < 1 Then
            tunerFriendlyID = 1
        End If
        'NOTE: because this collection is only used for reference in
        '      detemining the need for instantiation of an object
        '     there is no need to lock it.
        If IsNothing(_instance) Then
            ' The six slots are pre-filled with Nothing because the List indexer can only
            ' replace existing elements, not extend the list. Slot n-1 holds the form for
            ' tuner n.
            _instance = New List(Of addScheduleItemForManagedCPP)(6)
            For i As Integer = 0 To 5 Step 1
                _instance.Add(Nothing)
            Next i
        End If
        If IsNothing(_instance(tunerFriendlyID - 1)) Then
            ' Creating a form also registers it with the action queue and record control for
            ' this tuner. The Disposed handler undoes both registrations, so the two must stay
            ' paired.
            _instance(tunerFriendlyID - 1) = New addScheduleItemForManagedCPP(tunerFriendlyID)

            ' add hooks
            ' @ ActionQueue: 
            ActionQueue.Instance(tunerFriendlyID).SetScheduleItemManagerEvents(tunerFriendlyID, True)

            '@ DVRRecordControl
            CDVRRecordControl.Instance(tunerFriendlyID).SetScheduleItemManagerEvents(tunerFriendlyID, True)
        End If
        Return _instance(tunerFriendlyID - 1)
    End Function

    ''' <summary>
    ''' Constructor - otherwise identical to default
    ''' </summary>
    ''' <param name="m_tunerFriendlyID"></param>
    ''' <remarks></remarks>
    Protected Sub New(ByVal m_tunerFriendlyID As Byte)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        TunerFriendlyID = m_tunerFriendlyID
    End Sub

    ''' <summary>
    ''' Queries the digital TV channel XML file
    ''' and retrieves the channel names and the tuning parameter list.
    ''' </summary>
    ''' <remarks>
    ''' 1) dvbtChannelNames list gets populated with the channel name list retreived
    ''' 2) dvbtTuningParams list gets populated with the services read from the channel XML file
    '''    where it has all the tuning parameters.
    ''' </remarks>
    Public Sub GetDvbtTvChannelParameterList(ByVal digitalTvXmlPath As String)
        Try
            If Not base.IsTunerSupportDVBTTV Then
                Throw New ApplicationException("Current graph does not support digital TV recording.")
            End If

            ' The lists are created only in Load when digital TV is available, so calling this
            ' before then throws here.
            If IsNothing(dvbtChannelNames) Then
                Log("dvbtChannelNames list has a NULL reference")
                Throw New ApplicationException("dvbtChannelNames list has a NULL reference!")
            End If

            If IsNothing(dvbtTuningParams) Then
                Log("dvbtTuningParams list has a NULL reference!")
                Throw New ApplicationException("dvbtTuningParams list has a NULL reference")
            End If

            If Not base.IsDTTChannleScanned(base.TunerFriendlyID) Then
                Log("No digital TV scanning done yet.")
                Throw New ApplicationException("It seems that there is no digital TV scanning has been done yet. Please scan digital TV channels first.")
            End If

            If Not File.Exists(digitalTvXmlPath) Then
                Log("Could not find DigitalTVChannel.xml file.")
                Throw New ApplicationException("Could not find DigitalTVChannel.xml file. Please scan digital TV channels first")
            End If

            ' Both lists are cleared and filled in the same order, so index i in the names
            ' matches index i in the services.
            dvbtChannelNames.Clear()
            dvbtTuningParams.Clear()

            Dim getResult As List(Of DvbNetwork) = DirectShowUtils.Instance.GetDVBTNetworkList(digitalTvXmlPath)

            ' A Nothing result leaves both lists empty, and no channel can be picked.
            If getResult IsNot Nothing Then
                For Each network As DvbNetwork In getResult
                    For Each service As DvbService In network.DvbServices
                        'specify the reference of DvbNetwork
                        service.DvbNetwork = network
                        ' High-definition services are left out when HD is disabled in the DVR
                        ' configuration. Invisible services are dropped next.
                        If Not CConfig.DVR.EnableHD AndAlso service.Video.IsHighDefVideo Then
                            Continue For
                        End If
                        If Not service.IsVisible Then Continue For
                        dvbtTuningParams.Add(service)
                        dvbtChannelNames.Add(service.ServiceName)
                    Next
                Next
            End If

        Catch ex As Exception
            Log(ex.ToString)
            ' The caller in Load catches and logs this again, so failures appear twice in the
            ' log.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Remove from the instance array so anyone trying to reference this instance creates a new instance
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub addScheduleItemForManagedCPP_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Unhooks the events before clearing the slot, so the next Instance call builds a
        ' fresh form and registers it again instead of returning a disposed one.
        If Not IsNothing(_instance) Then
            If Not IsNothing(_instance(TunerFriendlyID - 1)) Then

                'remove from ActionQueue
                ActionQueue.Instance(TunerFriendlyID).SetScheduleItemManagerEvents(TunerFriendlyID, False)

                'Remvoe From DVRRecordControl
                CDVRRecordControl.Instance(TunerFriendlyID).SetScheduleItemManagerEvents(TunerFriendlyID, False)

                _instance(TunerFriendlyID - 1) = Nothing 'remove element from List(Of addNewSchedudle)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the form with default values and a quick check for funtionality that will not work when loaded.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub addScheduleItem_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' check some property for sure
            If Not Me.base.IsTunerSupportExternalInput AndAlso Not Me.base.IsTunerSupportDVBTTV() Then
                Throw New ApplicationException("Current tuner doesn't support External Input and Digital TV recording")
            End If
            ' The form is kept per tuner and reused, so a result from an earlier showing must
            ' not carry over.
            Me.DialogResult = DialogResult.None

            ' populate record mode list
            ' channels combo box visibility will be toogled on recordModeComboBox changed
            Dim fvConfigFilePath As String

            recordModeComboBox.Items.Clear()

            Dim shouldSelectRecordMode As Boolean = False
            ' validate against available tv system
            If Me.base.IsTunerSupportExternalInput Then
                recordModeComboBox.Items.Add("Composite")
                shouldSelectRecordMode = True
            End If

            ' Only the path is taken here. Whether the file exists is checked at each use.
            fvConfigFilePath = DirectShowUtils.Instance().GetFreeViewXMLFileInfo(ApplicationSource.ScheduleAdd, Me.base.TunerFriendlyID).FullName

            LnLog("addScheduleItemForManagedCPP(): tuning file to use: " & fvConfigFilePath)

            If Me.base.IsTunerSupportDVBTTV And _
               Me.base.IsDTTChannleScanned(Me.base.TunerFriendlyID) And File.Exists(fvConfigFilePath) Then
                dvbtChannelNames = New List(Of String)
                dvbtTuningParams = New List(Of DvbService)

                recordModeComboBox.Items.Add("Freeview (DVBT)")
                GetDvbtTvChannelParameterList(fvConfigFilePath)
                shouldSelectRecordMode = True
            End If

            ' Only raised when no mode was added. The outer handler below reports it and
            ' cancels the dialog.
            If Not shouldSelectRecordMode AndAlso (Me.base.IsTunerSupportDVBTTV And (Not Me.base.IsDTTChannleScanned(Me.base.TunerFriendlyID) Or Not File.Exists(fvConfigFilePath))) Then
                Throw New ApplicationException("Current tuner supports digital TV but finds no digital TV channels." & vbNewLine & vbNewLine & _
                    "Please scan digital TV first.")
            End If

            ' select default record mode
            If base.IsTunerSupportExternalInput And Me.previewPanelMode = TunerInput.Composite And Me.channelName = String.Empty Then
                recordModeComboBox.SelectedIndex = 0
            ElseIf base.IsTunerSupportDVBTTV And Me.previewPanelMode = TunerInput.DigitalTV And (Not Me.channelName.Equals(String.Empty)) Then
                channelComboBox.BeginUpdate()
                channelComboBox.Items.AddRange(dvbtChannelNames.ToArray())
                channelComboBox.EndUpdate()
                recordModeComboBox.SelectedItem = "Freeview (DVBT)"
                SelectChannelInChannelComboBox(Me.channelName)
            Else
                If recordModeComboBox.Items.Contains("Composite") Then
                    recordModeComboBox.SelectedIndex = 0
                ElseIf recordModeComboBox.Items.Contains("Freeview (DVBT)") Then
                    channelComboBox.Items.Clear()
                    ShowChannelComboBox()
                    channelComboBox.BeginUpdate()
                    channelComboBox.Items.AddRange(dvbtChannelNames.ToArray())
                    channelComboBox.EndUpdate()
                    recordModeComboBox.SelectedItem = "Freeview (DVBT)"
                End If
                recordModeComboBox.SelectedIndex = 0
            End If

            Me.Refresh()

            ' set default date
            startDateTimePicker.Value = Now

            ' round time
            Dim startTime As Date = GetNextHalfTimeBlock(Now)

            ' round to nearest minute so we can subtract up to 30 seconds
            Dim secondsToRemove As New TimeSpan(0, 0, startTime.Second)
            Dim secondAlignedStartTime As Date = startTime.Subtract(secondsToRemove)

            ' give us 30 seconds tolerance
            Dim remainder As New TimeSpan(secondAlignedStartTime.Ticks - Now.Ticks)

            ' For example, Now 10:17:42 rounds to 10:30:42, trimmed to 10:30:00, more than 30
            ' seconds ahead, so the start is 10:30. Now 10:29:45 gives 10:30:00 only 15
            ' seconds ahead, so the start moves to 11:00. Stop defaults to 30 minutes after
            ' the start.
            If remainder.TotalSeconds > 30 Then
                startTime = secondAlignedStartTime
            Else
                ' otherwise default to 30+30 after
                startTime = secondAlignedStartTime.AddMinutes(30)
            End If
            ' default to 30 minute intervals
            Dim roundTime As Date = startTime.AddMinutes(30)

            ' round to nearest minute so we can subtract up to 30 seconds
            secondsToRemove = New TimeSpan(0, 0, roundTime.Second)
            roundTime = roundTime.Subtract(secondsToRemove)
            ' set the hour and minutes
            Me.scheduledStartHourNumericUpDown.Value = startTime.Hour
            Me.scheduledStartMinuteNumericUpDown.Value = startTime.Minute

            Me.scheduledStopHourNumericUpDown.Value = roundTime.Hour
            Me.scheduledStopMinuteNumericUpDown.Value = roundTime.Minute
        Catch ex As Exception
            Log(ex.ToString)
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
            Me.DialogResult = DialogResult.Cancel
        End Try
    End Sub

    ''' <summary>
    ''' updates displayed start time
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub scheduledStartNumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
scheduledStartHourNumericUpDown.ValueChanged, _
scheduledStartHourNumericUpDown.Leave, _
scheduledStartMinuteNumericUpDown.ValueChanged, _
scheduledStartMinuteNumericUpDown.Leave
        ' Leave is handled as well as ValueChanged, so digits typed but only committed on
        ' leaving still refresh the label.
        startTime12Label.Text = CalbeVex.CalbeVex.Instance.ToLongTimeString(GetStartDateTime())
    End Sub

    ''' <summary>
    '''  updates displayed scheduled end time
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub scheduledStopNumericUpDown_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _
scheduledStopHourNumericUpDown.ValueChanged, _
scheduledStopHourNumericUpDown.Leave, _
scheduledStopMinuteNumericUpDown.ValueChanged, _
scheduledStopMinuteNumericUpDown.Leave
        ' The stop label is computed from the current start, so it follows the same next-day
        ' rollover as the saved item.
        stopTime12Label.Text = CalbeVex.CalbeVex.Instance.ToLongTimeString(GetStopDateTime(GetStartDateTime))
    End Sub

    ''' <summary>
    '''  Creates a DateTime structure representing the scheduled start time
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetStartDateTime() As DateTime
        Dim tempDateTime As Date = DateTime.Parse(CStr(Me.scheduledStartHourNumericUpDown.Value) + ":" + Me.scheduledStartMinuteNumericUpDown.Value.ToString)
        ' The hour and minute are rebuilt into a string and parsed again, so seconds are
        ' always zero. This relies on the current culture parsing back its own long time and
        ' short date strings.
        Return DateTime.Parse(tempDateTime.ToLongTimeString() + " " + (Me.startDateTimePicker.Value.ToShortDateString))
    End Function

    ''' <summary>
    ''' Creates a DateTime structure representing the scheduled stop time
    ''' </summary>
    ''' <param name="startDateTime">End times that make it the start day are ignorred</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetStopDateTime(ByVal startDateTime As DateTime) As DateTime
        Dim tempDateTime As Date = DateTime.Parse(CStr(Me.scheduledStopHourNumericUpDown.Value) + ":" + Me.scheduledStopMinuteNumericUpDown.Value.ToString)
        ' The stop date comes from the start's date, not from the picker, so only the rollover
        ' below can move it to another day.
        Dim tempStopDT As DateTime = DateTime.Parse(tempDateTime.ToLongTimeString() + " " + (startDateTime.Date.ToShortDateString))
        ' A stop at or before the start is taken as the next day. Start 23:30 with stop 00:30
        ' gives 00:30 the following day, one hour long. Equal start and stop gives 24 hours,
        ' which the 6-hour limit then rejects.
        If tempStopDT <= startDateTime Then tempStopDT = tempStopDT.AddDays(1)
        Return tempStopDT
    End Function

    ''' <summary>
    ''' Validates the selected times and adds a new schedule item
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    '''</remarks>
    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Try
            Log("Added a new schedule...")
            Dim scheduleItemDesc As String
            Dim startDateTime As Date = GetStartDateTime()
            ' Stop is derived from this start, so both must be read in this order.
            Dim stopDateTime As Date = GetStopDateTime(startDateTime)
            Dim coaxChannel As String = Nothing

            ' Add 1 more DateTime comparison: "stopDateTime <= Now"
            If startDateTime >= Now() AndAlso stopDateTime >= Now() AndAlso startDateTime <= stopDateTime Then
                'ok
            Else
                MsgBox("The selected schedule item cannot be added. Please make sure the times and date selected are valid.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
                Exit Sub
            End If

            If startDateTime < Now.AddSeconds(5) Then
                MsgBox("The selected schedule item cannot be added. The start time is too close to current time.", MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
                Exit Sub
            End If

            ' make sure this tuner schedule,that has not been used by OBLETRA queue:
            ' (The binding of OBLETRA queue item and  schedule item 
            ' is achieved by tuner ID by ElvaRiaPepeline plug- in.
            ' So, it is NOT within knowledage of adding schedule item.
            Dim tuners As IList(Of OBLETRA.TunerConfig.Tuner) = ActionQueue.Instance(base.TunerFriendlyID()).GetScheduledItems()
            For Each t As OBLETRA.TunerConfig.Tuner In tuners
                ' Overlap is tested with inclusive ends, so back-to-back items also conflict.
                ' A new item stopping at 11:00 collides with an existing one starting at
                ' 11:00. Empty entries in the queue list are skipped.
                If Not IsNothing(t) AndAlso stopDateTime >= t.StartTimeValue AndAlso t.StopTimeValue >= startDateTime Then
                    Dim str As String() = {"The selected start and stop time conflict with an existing schedule item. " & vbNewLine & vbNewLine _
                        & "New schedule item: " & vbNewLine _
                        & "Start Time: " + CalbeVex.CalbeVex.Instance.ToLongTimeShortDateString(startDateTime) + vbNewLine _
                        & "Stop Time: " + CalbeVex.CalbeVex.Instance.ToLongTimeShortDateString(stopDateTime) + vbNewLine _
                        & vbNewLine & "Conflicted schedule item: " & vbNewLine _
                        & "Start Time: " + CalbeVex.CalbeVex.Instance.ToLongTimeShortDateString(t.StartTimeValue) + vbNewLine _
                        & "Stop Time: " + CalbeVex.CalbeVex.Instance.ToLongTimeShortDateString(t.StopTimeValue()) + vbNewLine _
                        & vbNewLine & "Please select a different time or remove the conflicted schedule item."}
                    MsgBox(String.Concat(str), MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                    Exit Sub
                End If
            Next

            Dim timeDifference As TimeSpan = New TimeSpan(stopDateTime.Ticks - startDateTime.Ticks)
            scheduleItemDesc = CalbeVex.CalbeVex.Instance.ToReadableString(timeDifference)

            If timeDifference.TotalSeconds < 30 Then
                Dim str As String() = {"The minimum recording length of a schedule item is 30 seconds. " & vbNewLine & vbNewLine _
                    & "New scheduled item: " & vbNewLine _
                    & "Start Time: " & CStr(startDateTime) & vbNewLine _
                    & "Stop Time: " & CStr(stopDateTime) & vbNewLine _
                    & "Duration: " & scheduleItemDesc & vbNewLine & vbNewLine _
                    & "Please select a different time."}
                MsgBox(String.Concat(str), MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                Exit Sub
            End If

            ' 21600 seconds is the 6-hour maximum.
            If timeDifference.TotalSeconds > 21600 Then
                Dim str As String() = {"The maximum recording length of a schedule item is 6 hours. " & vbNewLine & vbNewLine _
                    & "New scheduled item: " & vbNewLine _
                    & "Start Time: " & CStr(startDateTime) & vbNewLine _
                    & "Stop Time: " & CStr(stopDateTime) & vbNewLine _
                    & "Duration: " & scheduleItemDesc & vbNewLine & vbNewLine _
                    & "Please select a different time."}
                MsgBox(String.Concat(str), MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                Exit Sub
            End If

            Dim manualItem As OBLETRA.TunerConfig.Tuner = ActionQueue.Instance(Me.TunerFriendlyID).GetManualCapturingItem()
            ' Rejects any start earlier than 15 seconds after the manual recording actually
            ' started, including starts before it. A negative difference also passes the test,
            ' so a start at 10:00:00 against a manual start at 10:00:10 is refused.
            If Not IsNothing(manualItem) AndAlso (startDateTime.Ticks - manualItem.StartTimeActualValue.Ticks) < (TimeSpan.TicksPerSecond * 15) Then
                MsgBox("A manual recording has just started. The selected start time is too close to start time of the manual recording." & vbNewLine & vbNewLine & _
                    "Please select a different time.", MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                Exit Sub
            End If

            Dim channelName As String = ""
            Try
                ' Create Tuner
                Dim dateFormat As String = "yyyy.MM.dd-HH.mm.ss"
                Dim recordingMode As String

                Dim audioPid As Integer = 0
                Dim frequency As Integer = 0
                Dim originalNetworkID As Integer = 0
                Dim serviceID As Integer = 0
                Dim transportStreamID As Integer = 0
                Dim videoPid As Integer = 0
                ' Composite leaves every tuning number at 0 and the sub-channel empty. Only
                ' the Freeview branch fills them.
                Dim videoSource As TunerInput = TunerInput.Composite
                Dim subChannel As String = String.Empty

                recordingMode = CStr(recordModeComboBox.SelectedItem)

                If recordingMode.Equals("Freeview (DVBT)") Then
                    channelName = Convert.ToString(channelComboBox.SelectedItem)

                    ' Find returns the first service with that name, so duplicate names map to
                    ' the first one added. If nothing matches, the dereference below throws
                    ' and the inner handler reports it, leaving the dialog open.
                    Dim selectedService As DvbService = dvbtTuningParams.Find(Function(d As DvbService) d.ServiceName = channelName)
                    'setup params according to selected channel
                    videoSource = TunerInput.DigitalTV
                    frequency = selectedService.DvbNetwork.Frequency
                    originalNetworkID = selectedService.DvbNetwork.OriginalNetworkID
                    transportStreamID = selectedService.DvbNetwork.TransportStreamID
                    serviceID = selectedService.ServiceID
                    audioPid = selectedService.AudioPID
                    videoPid = selectedService.Video.PID
                    subChannel = channelName
                End If

                ' Start and stop are handed over as ISO 8601 strings, not DateTime values.
                Dim newAction As New OBLETRA.TunerConfig.Tuner With {.Action = OBLETRA.TunerActions.ScheduleCapture, .VideoSource = videoSource,
                                                                     .Frequency = frequency, .ONID = originalNetworkID, .TSID = transportStreamID, .SID = serviceID, .AudioID = audioPid, .VideoID = videoPid,
                                                                     .StartTime = CalbeVex.CalbeVex.Instance().ToDateTimeString_ISO8601(startDateTime), .StopTime = CalbeVex.CalbeVex.Instance().ToDateTimeString_ISO8601(stopDateTime), .SubChannel = subChannel}
                ' The queue item takes the tuner ID from base.
                Dim tuner As CalbeVex.TunerScheduleItem = New CalbeVex.TunerScheduleItem() With {.m_tuner = newAction, .tunerFriendlyID = Me.base.TunerFriendlyID}
                ' raise this event to wire up to the OBLETRA queue
                RaiseEvent AddTunerAction(tuner, EventArgs.Empty) ' add schedule item

                LnLog("User added a scheduled item at " & Now.ToLongTimeString() & ", " & Now.ToShortDateString())

                Log(("recordingMode:").PadRight(20) & recordingMode)
                Log(("channelName:").PadRight(20) & channelName.ToString())
                Log(("starttimedate:").PadRight(20) & startDateTime.ToString())
                Log(("stoptimedate:").PadRight(20) & stopDateTime.ToString())
            Catch ex As Exception
                MsgBox("The ElvaRia Digital Video Recorder detected an error whilst adding a schedule item." + vbNewLine + vbNewLine + _
                       "Please try it again." & vbNewLine + vbNewLine + ex.ToString, MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
                Exit Sub
            End Try
            ' OK is set only after the event has been raised. Every validation exit above
            ' leaves the dialog open with no result.
            DialogResult = DialogResult.OK
            Close()
        Catch ex As Exception
            MsgBox("The ElvaRia Digital Video Recorder detected an error whilsting adding a schedule item." & vbNewLine + vbNewLine + _
                       ex.ToString, MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
        End Try

    End Sub

    ''' <summary>
    ''' Highlights Entire Hour when the selection is changed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub scheduledStartHourNumericUpDown_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles scheduledStartHourNumericUpDown.Enter
        Try
            ' Selecting the whole text makes typed digits replace the value instead of
            ' appending. Failures here are ignored.
            scheduledStartHourNumericUpDown.Select(0, scheduledStartHourNumericUpDown.Text.Length)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Highlights Entire Minute when the selection is changed.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub scheduledStartMinuteNumericUpDown_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles scheduledStartMinuteNumericUpDown.Enter
        Try
            scheduledStartMinuteNumericUpDown.Select(0, scheduledStartMinuteNumericUpDown.Text.Length)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Highlights Entire Hour when the selection is changed.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub scheduledStopHourNumericUpDown_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles scheduledStopHourNumericUpDown.Enter
        Try
            scheduledStopHourNumericUpDown.Select(0, scheduledStopHourNumericUpDown.Text.Length)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Highlights Entire Minute when the selection is changed.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub scheduledStopMinuteNumericUpDown_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles scheduledStopMinuteNumericUpDown.Enter
        Try
            scheduledStopMinuteNumericUpDown.Select(0, scheduledStopMinuteNumericUpDown.Text.Length)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Attaches the channelComboBox.visibility Property to the recordModeComboBox change
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub recordModeComboBox_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles recordModeComboBox.SelectedIndexChanged
        Dim cb As ComboBox = DirectCast(sender, ComboBox)
        Dim selection As String = CStr(cb.SelectedItem)

        ' Clearing first keeps items from the previous mode out of the channel list.
        channelComboBox.Items.Clear()

        If selection.Equals("Composite") Then
            HideChannelComoBox()
            channelComboBox.Items.Add("Composite")
        ElseIf selection.Equals("Freeview (DVBT)") Then
            ShowChannelComboBox()
            If Not IsNothing(dvbtChannelNames) Then
                channelComboBox.BeginUpdate()
                channelComboBox.Items.AddRange(dvbtChannelNames.ToArray())
                channelComboBox.EndUpdate()
            End If
        End If
        ' Composite adds a placeholder entry, so index 0 exists; an empty Freeview channel list
        ' leaves nothing selected.
        If channelComboBox.Items.Count > 0 Then channelComboBox.SelectedIndex = 0
    End Sub

    ''' Resizes the GUI to it's original (pre-digiTV) size
    Private Sub ResizeGUI()
        Me.SuspendLayout()
        Me.channelComboBox.Visible = True
        ' Unlike the show and hide routines, this sets absolute positions, 170 for the buttons
        ' and 233 for the form height, matching the designer layout with the channel box
        ' shown.
        Me.btnOK.Location = New Point(Me.btnOK.Location.X, 170)
        Me.btnCancel.Location = New Point(Me.btnCancel.Location.X, 170)
        Me.Size = New Size(Me.Size.Width, 233)
        Me.ResumeLayout()
    End Sub

    ''' <summary>
    ''' This will hide the Channels combobox
    ''' </summary>
    ''' <remarks>
    ''' Also moves the OK button up to where the channels combobox was
    ''' and resizes the frame
    ''' 
    ''' Due to bug (?) in the .net framework SuspendLayout() and Resume() layout must be called to force
    ''' the move immediately using these methods. This precaution was taken to allow this solution to be the 
    ''' simplest and most repeatably maintainable when changing the rest of the GUI if needed.
    ''' 
    ''' </remarks>
    Private Sub HideChannelComoBox()
        'Only Hide if already visible
        If channelComboBox.Visible Then
            Me.SuspendLayout()
            Me.channelComboBox.Visible = False
            ' Buttons and form shift by the combo height. The visibility guard keeps hide and
            ' show paired, so repeated calls do not drift the layout.
            Me.btnOK.Location = New Point(Me.btnOK.Location.X, Me.btnOK.Location.Y - Me.channelComboBox.Height)
            Me.btnCancel.Location = New Point(Me.btnCancel.Location.X, Me.btnCancel.Location.Y - Me.channelComboBox.Height)
            Me.Size = New Size(Me.Size.Width, Me.Height - channelComboBox.Height)
            Me.ResumeLayout()
        End If
    End Sub

    ''' <summary>
    ''' This shows the Channels combobox
    ''' </summary>
    ''' <remarks>
    ''' Also moves the OK button down to where the channels combobox was
    ''' and resizes the frame
    ''' 
    ''' Due to bug (?) in the .net framework SuspendLayout() and Resume() layout must be called to force
    ''' the move immediately using these methods. This precaution was taken to allow this solution to be the 
    ''' simplest and most repeatably maintainable when changing the rest of the GUI if needed.
    ''' 
    ''' </remarks>
    Private Sub ShowChannelComboBox()
        'Only show if already hidden
        If Not channelComboBox.Visible Then
            Me.SuspendLayout()
            Me.channelComboBox.Visible = True
            Me.btnOK.Location = New Point(Me.btnOK.Location.X, Me.btnOK.Location.Y + channelComboBox.Height)
            Me.btnCancel.Location = New Point(Me.btnCancel.Location.X, Me.btnCancel.Location.Y + channelComboBox.Height)
            Me.Size = New Size(Me.Size.Width, Me.Height + Me.channelComboBox.Height)
            Me.ResumeLayout()
            ' Pending paint and input messages are processed here, so other handlers can run
            ' before this returns.
            Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Autoselects an item in the channelComboBox by only specifying the string
    ''' </summary>
    ''' <param name="item">The string to select</param>
    ''' <remarks></remarks>
    Private Sub SelectChannelInChannelComboBox(ByVal item As String)
        ' Guard for calls made before the controls exist.
        If IsNothing(channelComboBox) Then Return
        channelComboBox.SelectedItem = item
    End Sub

    ''' <summary>
    ''' Rounds time to next block.
    ''' </summary>
    ''' <remarks></remarks>
    Private Function GetNextHalfTimeBlock(ByVal initStartTime As Date) As Date
        ' Moves to the next :00 or :30 while keeping the seconds. 10:17:42 gives 10:30:42, and
        ' 10:45:10 gives 11:00:10. Exactly 10:30:00 becomes 11:00:00, never itself.
        If (0 <= initStartTime.Minute AndAlso initStartTime.Minute <= 29) Then
            initStartTime = initStartTime.AddMinutes(30 - initStartTime.Minute)
        ElseIf (30 <= initStartTime.Minute AndAlso initStartTime.Minute <= 59) Then
            initStartTime = initStartTime.AddMinutes(60 - initStartTime.Minute)
        End If
        Return initStartTime
    End Function

    ''' <summary>
    ''' call CDVRRecordControl.Log - The pointer to Log function varies between classes.
    ''' </summary>
    ''' <remarks></remarks>
    Private Overloads Sub Log(ByVal msg As String)
        ' base must be assigned before the form is used, since Load and every log call go
        ' through it.
        base.Log(msg)
    End Sub

    ''' <summary>
    ''' call CDVRRecordControl.LnLog - The pointer to Log function varies between classes.
    ''' </summary>
    ''' <remarks></remarks>
    Private Overloads Sub LnLog(ByVal msg As String)
        base.LnLog(msg)
    End Sub

    ''' <summary>
    ''' call CDVRRecordControl.LogLn - The pointer to Log function varies between classes.
    ''' </summary>
    ''' <remarks></remarks>
    Private Overloads Sub LogLn(ByVal msg As String)
        base.LogLn(msg)
    End Sub
End Class
