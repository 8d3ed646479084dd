Imports System.IO
Imports System.Xml.Serialization
Imports CaptureAndConvert
Imports CaptureAndConvert.Graphs

Namespace OBLETRA.Utility
    ''' <summary>
    ''' The tuner side of the utility: finding tuners, their schedules, their action queues and
    ''' the xml stores the capture program keeps.
    ''' </summary>
    Partial Public Class CalbeVex

#Region "Tuners"

        ''' <summary>
        ''' The tuner with this friendly id, or Nothing when it is not installed.
        ''' </summary>
        Public Function FindTVTuner(ByVal appSource As ApplicationSource, ByVal tunerFriendlyID As Byte, ByVal precedentDiffTunersNumber As Byte, ByVal tunerName As CV_TUNER) As CaptureDevice
            Try
                Dim finder As New CaptureDeviceFinder()
                finder.FindATuner(appSource, CVCultureInfo.CountryCode, tunerFriendlyID, precedentDiffTunersNumber, tunerName)
                Return finder.Devices.FirstOrDefault()
            Catch ex As Exception
                Log("FindTVTuner T" & tunerFriendlyID.ToString() & " failed: " & ex.Message)
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' All installed tuners; an empty list when none can be found.
        ''' </summary>
        Public Function FindTVTuners(ByVal appSource As ApplicationSource, ByVal countryCode As Integer) As IList(Of CaptureDevice)
            Try
                Dim finder As New CaptureDeviceFinder()
                finder.FindAllTuners(appSource, countryCode)
                Return finder.Devices
            Catch ex As Exception
                Log("FindTVTuners failed: " & ex.Message)
                Return New List(Of CaptureDevice)
            End Try
        End Function

        ''' <summary>
        ''' A channel scan graph on the device, reporting to the given handlers and log.
        ''' </summary>
        Public Function CreateTunerScanGraph(ByVal appSource As ApplicationSource, ByVal device As CaptureDevice, ByVal eventHandler As OnEvent, ByVal failureHandler As OnFailure, ByVal logger As TextWriterTraceListener) As CaptureGraph
            Dim graph As CaptureGraph = GraphCreator.CreateTunerScanGraph(appSource, IntPtr.Zero, device, device.GetTunerInput())
            graph.TunerLog = logger
            graph.EventCallback = eventHandler
            graph.FailureCallback = failureHandler
            Return graph
        End Function

        ''' <summary>
        ''' The services a channel scan saved in the tuning file, each with its network; an empty
        ''' list when there is no file.
        ''' </summary>
        Public Function GetTunerServiceList(ByVal videoSource As TunerInput, ByVal tuningXmlFile As String, ByVal tunerFriendlyID As Integer) As List(Of ICVTunerInput)
            Dim services As New List(Of ICVTunerInput)
            If String.IsNullOrEmpty(tuningXmlFile) OrElse Not File.Exists(tuningXmlFile) Then Return services
            For Each network As DvbNetwork In CaptureAndConvert.Utilities.DirectShowUtils.Instance().GetDVBTNetworkList(tuningXmlFile)
                For Each service As DvbService In network.DvbServices
                    If service.DVBNetwork Is Nothing Then service.DVBNetwork = network
                    If service.Frequency = 0 Then service.Frequency = CUInt(network.Frequency)
                    service.VI = videoSource
                    services.Add(service)
                Next
            Next
            Return services
        End Function

        ''' <summary>
        ''' The service with these tuning parameters (frequency, ONID, TSID and SID), else the one
        ''' named subChannel, from the list or, when none is given, from the tuning file; Nothing
        ''' when there is none.
        ''' </summary>
        Public Function GetDVBServiceByTuningParam(ByVal appSource As ApplicationSource, ByVal videoSource As TunerInput, ByVal frequency As Integer, _
                                                   ByVal onid As Integer, ByVal tsid As Integer, ByVal sid As Integer, ByVal tunerFriendlyID As Integer, _
                                                   ByVal subChannel As String, ByVal tuningXmlFile As String, ByVal serviceList As List(Of ICVTunerInput)) As ICVTunerInput
            Dim services As List(Of ICVTunerInput) = If(serviceList, GetTunerServiceList(videoSource, tuningXmlFile, tunerFriendlyID))
            Dim dvbServices As List(Of DvbService) = services.OfType(Of DvbService)().ToList()
            Dim found As DvbService = dvbServices.Find(Function(p1) p1.Frequency = CUInt(frequency) AndAlso p1.ServiceID = sid _
                                                           AndAlso p1.DVBNetwork IsNot Nothing AndAlso p1.DVBNetwork.OriginalNetworkID = onid AndAlso p1.DVBNetwork.TransportStreamID = tsid)
            If found Is Nothing AndAlso Not String.IsNullOrEmpty(subChannel) Then
                found = dvbServices.Find(Function(p1) String.Equals(p1.ServiceName, subChannel, StringComparison.OrdinalIgnoreCase))
            End If
            Return found
        End Function

        ''' <summary>
        ''' True when the file lies in the DVR capture folder (setting CaptureFolder).
        ''' </summary>
        Public Function IsExternalVideoFileInDVRCaptureFolder(ByVal videoFile As String) As Boolean
            Dim capturePath As String = CStr(ReadCV247RegistryValue("CaptureFolder", String.Empty))
            If capturePath = String.Empty Then Return False
            Dim folder As String = Path.GetDirectoryName(Path.GetFullPath(videoFile))
            Return String.Equals(folder.TrimEnd(Path.DirectorySeparatorChar), Path.GetFullPath(capturePath).TrimEnd(Path.DirectorySeparatorChar), StringComparison.OrdinalIgnoreCase)
        End Function

        Public Function GetTunerReception(ByVal tunerInput As ICVTunerInput, ByVal graph As CaptureGraph, ByVal submitTuneRequest As Boolean) As TunerReception
            Return graph.GetTunerReception(tunerInput, submitTuneRequest)
        End Function

        ''' <summary>
        ''' The state a tuner reports after carrying out the action.
        ''' </summary>
        Public Function GetTunerStatus(ByVal action As TunerActions, ByVal isLowHDSpace As Boolean, ByVal encounteredError As Boolean) As TunerWorkStates
            If encounteredError Then Return TunerWorkStates.EncounteredException
            If isLowHDSpace Then Return TunerWorkStates.LowHDSpace
            Select Case action
                Case TunerActions.Start_Capture, TunerActions.CaptureStart, TunerActions.ScheduleCapture, TunerActions.Capture
                    Return TunerWorkStates.IsCapturing
                Case TunerActions.PreviewStart, TunerActions.PREVIEW_LIVE_STREAM
                    Return TunerWorkStates.IsPreviewing
                Case TunerActions.Stop_Capture, TunerActions.CaptureStop, TunerActions.STOP_CAPTURE_SCHEDULE
                    Return TunerWorkStates.IsRecordingStopped
                Case TunerActions.Stop_Preview, TunerActions.PreviewStop, TunerActions.Stop
                    Return TunerWorkStates.Stopped
                Case TunerActions.ScanDVBT, TunerActions.DVBTScan
                    Return TunerWorkStates.Running
            End Select
            Return TunerWorkStates.Idle
        End Function

        ''' <summary>
        ''' The pipe message that tells a tuner's state, e.g. "OBLETRA::TunerWorkState#IsCapturing".
        ''' </summary>
        Public Function GetIPCMessage(ByVal status As TunerWorkStates) As String
            Return Global.CalbeVex.CV247IPCMessage.OBLETRA_C2S_TUNER_WORK_STATE & "#" & status.ToString()
        End Function

        ''' <summary>
        ''' Free bytes on the drive of the DVR capture folder (setting CaptureFolder; the temp
        ''' folder when unset).
        ''' </summary>
        Public Function GetDVRHardDriveFreeSpaceInByte(ByVal appSource As ApplicationSource) As ULong
            Dim capturePath As String = CStr(ReadCV247RegistryValue("CaptureFolder", Path.GetTempPath()))
            Return GetHardDriveFreeSpace(capturePath)
        End Function

        ''' <summary>
        ''' Logs a cloud alert when Cloud 24-7 is on.
        ''' </summary>
        Public Sub ReportCloudAlertEmailEvent(ByVal eventId As CV247Events, ByVal message As String, ByVal tunerFriendlyID As Byte)
            If Not IsCloud247Enabled() Then Return
            Dim line As String = String.Format("Cloud alert {0} T{1}: {2}", eventId, tunerFriendlyID, message)
            Log(line)
            Trace.WriteLine(NowTimeString() & line)
        End Sub

#End Region

#Region "Schedules"

        Public Function ReadXmlConfigUtility(ByVal configFile As FileInfo) As TunerConfig
            Return ReadXml(Of TunerConfig)(configFile)
        End Function

        ''' <summary>
        ''' The schedule time of the event in the tuner's configuration (its time of day counts).
        ''' </summary>
        Public Function GetTunerScheduleTime(ByVal tuner As TunerConfig.Tuner, ByVal recordingEvent As RecordingEvents) As DateTime
            Select Case recordingEvent
                Case RecordingEvents.RecordStart
                    Return ParseDate(tuner.StartTime, False)
                Case RecordingEvents.Snapshot
                    Return ParseDate(tuner.SnapshotTime, False)
                Case Else
                    Return ParseDate(tuner.StopTime, False)
            End Select
        End Function

        ''' <summary>
        ''' The next time the daily schedule time comes round: today at its time of day, or
        ''' tomorrow when that has passed.
        ''' </summary>
        Public Function GetTunerScheduleRecordingTime_Actual(ByVal scheduleTime As DateTime) As DateTime
            Dim actual As DateTime = DateTime.Today.Add(scheduleTime.TimeOfDay)
            If actual < DateTime.Now Then actual = actual.AddDays(1)
            Return actual
        End Function

        ''' <summary>
        ''' The next time the event of the tuner's daily schedule (config.xml) comes round;
        ''' DateTime.MinValue when the tuner has no schedule.
        ''' </summary>
        Public Function GetTunerScheduleRecordingTime_Actual(ByVal tunerFriendlyID As Integer, ByVal recordingEvent As RecordingEvents) As DateTime
            Dim config As TunerConfig = ReadXmlConfigUtility(GetFullPathToCV247ConfigFile(Nothing))
            If tunerFriendlyID < 1 OrElse tunerFriendlyID > config.Tuners.Count Then Return DateTime.MinValue
            Return GetTunerScheduleRecordingTime_Actual(GetTunerScheduleTime(config.Tuners(tunerFriendlyID - 1), recordingEvent))
        End Function

        ''' <summary>
        ''' What the tuner records: the service by its tuning parameters (a DVB service for DVB
        ''' inputs), with the record start, stop and snapshot events.
        ''' </summary>
        Public Function GetTunerSchedule(ByVal appSource As ApplicationSource, ByVal tunerInput As TunerInput, ByVal tunerFriendlyID As Integer, _
                                         ByVal frequency As Integer, ByVal onid As Integer, ByVal tsid As Integer, ByVal sid As Integer, ByVal subChannel As String, _
                                         ByVal startTime As DateTime, ByVal stopTime As DateTime, ByVal snapshotTime As DateTime) As TunerSchedule
            Dim service As ICVTunerInput
            If tunerInput = TunerInput.DVBT OrElse tunerInput = TunerInput.DVBS Then
                Dim dvb As New DvbService()
                dvb.DVBNetwork = New DvbNetwork()
                dvb.DVBNetwork.OriginalNetworkID = CUShort(onid)
                dvb.DVBNetwork.TransportStreamID = CUShort(tsid)
                dvb.ServiceID = CUShort(sid)
                If subChannel IsNot Nothing Then dvb.ServiceName = subChannel
                service = dvb
            Else
                service = New ICVTunerInput()
                If subChannel IsNot Nothing Then service.ChannelName = subChannel
            End If
            service.VI = tunerInput
            service.Frequency = CUInt(frequency)
            Log(String.Format("GetTunerSchedule T{0}: {1} {2}/{3}/{4}/{5}", tunerFriendlyID, tunerInput, frequency, onid, tsid, sid))
            Return New TunerSchedule With {.TuningService = service,
                                           .RecStart = New TunerScheduleEvent(RecordingEvents.RecordStart, startTime),
                                           .RewStop = New TunerScheduleEvent(RecordingEvents.RecordEnd, stopTime),
                                           .Snapshot = New TunerScheduleEvent(RecordingEvents.Snapshot, snapshotTime)}
        End Function

#End Region

#Region "Xml stores"

        Private Function ReadXml(Of T As New)(ByVal xmlFile As FileInfo) As T
            If Not File.Exists(xmlFile.FullName) Then Return New T()
            Dim serializer As New XmlSerializer(GetType(T))
            Using reader As New StreamReader(xmlFile.FullName)
                Return DirectCast(serializer.Deserialize(reader), T)
            End Using
        End Function

        ''' <summary>
        ''' A tuner's action queue; an empty one when the file is missing.
        ''' </summary>
        Public Function ReadXmlDVRTunerAction(ByVal queueFile As FileInfo) As XmlDVRTunerAction
            Return ReadXml(Of XmlDVRTunerAction)(queueFile)
        End Function

        Public Function ReadXmlDVRTunerAction(ByVal tunerFriendlyID As Integer, ByVal reader As DVR_STAKEHOLDER) As XmlDVRTunerAction
            Return ReadXmlDVRTunerAction(GetWatchXMLQueueDVRAction(GetALROTIAFileWatchDirectory().FullName, tunerFriendlyID))
        End Function

        ''' <summary>
        ''' Writes the tuner's action queue file, marked with its writer.
        ''' </summary>
        Public Sub WriteXmlDVRTunerAction(ByVal action As XmlDVRTunerAction, ByVal owner As DVR_STAKEHOLDER, ByVal tunerFriendlyID As Integer)
            action.Owner = owner
            WriteXmlObject(GetWatchXMLQueueDVRAction(GetALROTIAFileWatchDirectory().FullName, tunerFriendlyID), action, GetType(XmlDVRTunerAction))
        End Sub

        Public Function ReadXmlTunerRecording(ByVal xmlFile As FileInfo) As XmlTunerRecording
            Return ReadXml(Of XmlTunerRecording)(xmlFile)
        End Function

        Public Sub WriteXmlTunerRecording(ByVal xmlFile As FileInfo, ByVal recording As XmlTunerRecording)
            WriteXmlObject(xmlFile, recording, GetType(XmlTunerRecording))
        End Sub

        Public Function ReadXmlTunerReception(ByVal xmlFile As FileInfo) As XmlDVBTReception
            Return ReadXml(Of XmlDVBTReception)(xmlFile)
        End Function

        Public Sub WriteXmlTunerReception(ByVal xmlFile As FileInfo, ByVal reception As XmlDVBTReception)
            WriteXmlObject(xmlFile, reception, GetType(XmlDVBTReception))
        End Sub

        ''' <summary>
        ''' The optimise queue entry; Nothing when the file is missing.
        ''' </summary>
        Public Function ReadXmlDVROptimise(ByVal xmlFile As FileInfo) As Global.CalbeVex.XmlDVROptimise
            If Not File.Exists(xmlFile.FullName) Then Return Nothing
            Return ReadXml(Of Global.CalbeVex.XmlDVROptimise)(xmlFile)
        End Function

        Public Sub WriteXmlDVROptimise(ByVal xmlFile As FileInfo, ByVal optimise As Global.CalbeVex.XmlDVROptimise)
            WriteXmlObject(xmlFile, optimise, GetType(Global.CalbeVex.XmlDVROptimise))
        End Sub

        ''' <summary>
        ''' The external video entry; Nothing when the file is missing.
        ''' </summary>
        Public Function ReadXmlDVRExternal(ByVal xmlFile As FileInfo) As Global.CalbeVex.XmlDVRExternal
            If Not File.Exists(xmlFile.FullName) Then Return Nothing
            Return ReadXml(Of Global.CalbeVex.XmlDVRExternal)(xmlFile)
        End Function

        Public Sub WriteXmlDVRExternal(ByVal xmlFile As FileInfo, ByVal external As Global.CalbeVex.XmlDVRExternal)
            WriteXmlObject(xmlFile, external, GetType(Global.CalbeVex.XmlDVRExternal))
        End Sub

#End Region

    End Class
End Namespace
