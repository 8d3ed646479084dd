' Represents one tuner on a capture host together with the channel it carries, and decides how its
' recordings are imported or exported. The constructors set the output mode from Envt.Standalone
' and the streaming mode. Create instead reads the channel name from the host's config file. The
' capture directory comes from CalbeVex.Instance() using a UNC path built from the host IP, and
' DiskXMLPath and GetDiskSpaceOnChannel read a DiskSpace.xml file from that directory. IsHD looks
' the channel up in the host's DVB-T tuning file.
Imports System.Collections.Generic
Imports CaptureAndConvert
Imports CaptureAndConvert.Graphs
Imports CalbeVex
Public Class SubChannel
    Private _Host As CV247Host
    Public Property Host() As CV247Host
        Get
            Return _Host
        End Get
        Set(ByVal value As CV247Host)
            _Host = value
        End Set
    End Property

#Region "Public Properties"

    ''' <summary>
    ''' Joins fixed text, the channel name and the tuner ID, so channel "News" on tuner 3 gives
    ''' "_TUNER_News_3".
    ''' </summary>
    Public Function GetTunerRecordingDirStr() As String
        Return "_TUNER_" & SubChannelName & "_" & TunerFriendlyID
    End Function
    ''' <summary>
    ''' Both constructors set this field, and SubChannelName, Equals and IsHD all read its
    ''' ChannelName.
    ''' </summary>
    Private tunerDS As ICVTunerInput
    Dim _tunerFriendlyID As Byte
    Public Property DefaultImg() As Image
    Public ReadOnly Property TunerDVBService() As ICVTunerInput
        Get
            Return tunerDS
        End Get
    End Property
    Public ReadOnly Property SubChannelName() As String
        Get
            Return tunerDS.ChannelName
        End Get
    End Property
    Public ReadOnly Property TunerFriendlyID() As Byte
        Get
            Return _tunerFriendlyID
        End Get
    End Property
    ''' <summary>
    ''' Resolves the capture directory again on every read. Callers test the result against
    ''' String.Empty, not Nothing, to detect a missing file.
    ''' </summary>
    Public ReadOnly Property DiskXMLPath() As String
        Get
            Dim pathDiskXML As String = ""
            Dim tunerFullPath As String = System.IO.Path.Combine(TunerRecordDir().FullName, "DiskSpace.xml")
            If System.IO.File.Exists(tunerFullPath) Then
                pathDiskXML = tunerFullPath
            End If
            Return pathDiskXML
        End Get
    End Property
    Public Property CapturedShowList() As List(Of EQTag)
    Public Property ChannelLabel() As ImageLabel
    Public Property CVLiveStreamingMode() As LiveStreamingModes = LiveStreamingModes.None
    Public Property CVLiveStreamingQuality() As LiveStreamingQuality = LiveStreamingQuality.High
    Public Property outputOption() As CV247ManagerOutputModes = CV247ManagerOutputModes.ImportOnly


#End Region

#Region "Constructors"
    ''' <summary>
    ''' Wraps the bare channel name in a new DVBService. CVLiveStreamingMode is assigned before
    ''' IsLiveStreamingDevice is called because that check reads it.
    ''' </summary>
    Public Sub New(ByVal subChannelName As String, ByVal tunerFriendlyID As Byte, ByVal m_obletra As CV247Host, ByVal streamingMode As CaptureAndConvert.LiveStreamingModes)
        tunerDS = New DVBService()
        tunerDS.ChannelName = subChannelName

        _tunerFriendlyID = tunerFriendlyID
        Host = m_obletra
        CVLiveStreamingMode = streamingMode
        ' When not standalone, a live-streaming device gets ImportExportSeperately and any other
        ' tuner gets ImportOnly. A standalone setup always gets ExportOnly.
        If Not Envt.Standalone Then
            If Me.IsLiveStreamingDevice Then
                outputOption = CV247ManagerOutputModes.ImportExportSeperately
            Else
                outputOption = CV247ManagerOutputModes.ImportOnly
            End If
        Else
            outputOption = CV247ManagerOutputModes.ExportOnly
        End If
    End Sub
    ''' <summary>
    ''' Applies the same output-mode rules as the name-based constructor but keeps the tuner input
    ''' object it is given.
    ''' </summary>
    Public Sub New(ByVal ds As ICVTunerInput, ByVal tunerFriendlyID As Byte, ByVal m_obletra As CV247Host, ByVal streamingMode As CaptureAndConvert.LiveStreamingModes)
        tunerDS = ds

        _tunerFriendlyID = tunerFriendlyID
        Host = m_obletra
        CVLiveStreamingMode = streamingMode
        If Not Envt.Standalone Then
            If Me.IsLiveStreamingDevice Then
                outputOption = CV247ManagerOutputModes.ImportExportSeperately
            Else
                outputOption = CV247ManagerOutputModes.ImportOnly
            End If
        Else
            outputOption = CV247ManagerOutputModes.ExportOnly
        End If

    End Sub
#End Region

#Region "methods"

    ''' <summary>
    ''' Returns True for ExportOnly or ImportExportSeperately, and False for ImportOnly.
    ''' </summary>
    Public Function ShowDropDownOutputMenu() As Boolean
        Return IsOutputExportOnly() OrElse IsOutputImportExport()
    End Function

    Public Function IsOutputImportOnly() As Boolean
        Return outputOption = CV247ManagerOutputModes.ImportOnly
    End Function
    Public Function IsOutputImportExport() As Boolean
        Return outputOption = CV247ManagerOutputModes.ImportExportSeperately
    End Function
    Public Function IsOutputExportOnly() As Boolean
        Return outputOption = CV247ManagerOutputModes.ExportOnly
    End Function
    Public Shared Function Create(ByVal tunerFriendlyID As Byte, ByVal m_OBLETRA As CV247Host) As SubChannel
        Dim xml As New Xml.XmlDocument()
        xml.Load(m_OBLETRA.UNCPathToCV247ConfigFile)
        Dim xpath As String = String.Format("/Param/Tuner[@ID={0}]/@SubChannel", tunerFriendlyID)

        Dim subChannelName As String = xml.SelectSingleNode(xpath).Value
        Return New SubChannel(subChannelName, tunerFriendlyID, m_OBLETRA, LiveStreamingModes.None)
    End Function
    ''' <summary>
    ''' Two instances are equal when host IP, tuner ID and channel name all match. Streaming and
    ''' output modes are not compared.
    ''' </summary>
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        If obj Is Nothing OrElse Not (TypeOf obj Is SubChannel) Then
            Return False
        Else
            Dim subc As SubChannel = DirectCast(obj, SubChannel)
            Return subc.Host.HostIP.Equals(Host.HostIP) AndAlso subc.TunerFriendlyID = _tunerFriendlyID AndAlso subc.SubChannelName.Equals(tunerDS.ChannelName)
        End If
    End Function
    ''' <summary>
    ''' Falls back to "(Hard drive space not available)" when DiskSpace.xml is absent or empty, or
    ''' when deserializing it yields Nothing. Otherwise it divides currentDiskSpace by 1024 three
    ''' times and rounds to two places, so 5368709120 becomes "(5 GB Available)".
    ''' </summary>
    Public Function GetDiskSpaceOnChannel() As String
        Dim diskInfo As String = "(Hard drive space not available)"
        If DiskXMLPath.Equals(String.Empty) Then
            Return diskInfo
        End If

        Dim dxml As New System.IO.FileInfo(DiskXMLPath)


        ' Skips deserialization for a zero-length file, which holds no XML element to read.
        If dxml.Exists AndAlso dxml.Length > 0 Then
            Dim xreader As New Xml.XmlTextReader(DiskXMLPath)
            Dim mySerializer As New Xml.Serialization.XmlSerializer(GetType(CalbeVex.HardDriveSpace))

            Dim myDSSettings As New CalbeVex.HardDriveSpace()

            myDSSettings = DirectCast(mySerializer.Deserialize(xreader), CalbeVex.HardDriveSpace)
            If myDSSettings IsNot Nothing Then
                diskInfo = (Math.Round(myDSSettings.currentDiskSpace / 1024 / 1024 / 1024, 2)).ToString() + " GB Available"
                diskInfo = "(" + diskInfo + ")"
            End If
            xreader.Close()
        End If
        Return diskInfo
    End Function

    ''' <summary>
    ''' Passes the tuner ID and "\\" plus the host IP, returns the call's success flag, and hands
    ''' the directory back through the ByRef argument.
    ''' </summary>
    Public Function TunerRecordDir(ByRef uncCaptureDirInfo As System.IO.DirectoryInfo) As Boolean
        Return CalbeVex.Instance().GetCaptureDirectory_Actual(_tunerFriendlyID, "\\" & Host.HostIP, uncCaptureDirInfo)
    End Function

    ''' <summary>
    ''' Discards the success flag and returns whatever the call left in the variable, which starts
    ''' as Nothing.
    ''' </summary>
    Public Function TunerRecordDir() As System.IO.DirectoryInfo
        Dim uncCaptureDirInfo As System.IO.DirectoryInfo = Nothing
        CalbeVex.Instance().GetCaptureDirectory_Actual(_tunerFriendlyID, "\\" & Host.HostIP, uncCaptureDirInfo)
        Return uncCaptureDirInfo
    End Function
    ''' <summary>
    ''' Returns False when the tuning file or the matching node is missing. Otherwise any HD value
    ''' except "false", compared case-insensitively, counts as HD.
    ''' </summary>
    Public ReadOnly Property IsHD() As Boolean
        Get
            Dim isHDChannel As Boolean = False
            Dim filePath As String = Host.DVBTTuningXmlFile
            If System.IO.File.Exists(filePath) Then
                Dim xmlDoc As System.Xml.XmlDocument = New Xml.XmlDocument()
                xmlDoc.Load(filePath)
                ' The tuning file's elements live in a namespace, so the XPath uses the "c" prefix
                ' registered here.
                Dim xmlMgr As New Xml.XmlNamespaceManager(xmlDoc.NameTable)
                xmlMgr.AddNamespace("c", "http://www.elvaria.com.au")
                ' Selects the HD attribute of the Video element under the DVBService whose Name
                ' equals this channel's name.
                Dim nodePath As String = String.Format("/c:Channel/c:DvbNetworks/c:DVBNetwork/c:DvbServices/c:DVBService[@Name = '{0}']/c:Video/@HD", tunerDS.ChannelName)
                Dim node As System.Xml.XmlNode = xmlDoc.SelectSingleNode(nodePath, xmlMgr)
                If node IsNot Nothing Then
                    isHDChannel = IIf(node.Value.ToLower() = "false", False, True)
                End If
            End If
            Return isHDChannel
        End Get
    End Property
    Public Sub SetChannelLabelBackgroundImage(ByVal isDefault As Boolean)
        ChannelLabel.ChannelImage = If(isDefault, DefaultImg, DefaultImg)
    End Sub
    ''' <summary>
    ''' Covers CVLive and CVLiveStreamingServer only.
    ''' </summary>
    Public Function IsLiveStreamingEnabled() As Boolean
        Return CVLiveStreamingMode = CaptureAndConvert.LiveStreamingModes.CVLive OrElse CVLiveStreamingMode = CaptureAndConvert.LiveStreamingModes.CVLiveStreamingServer
    End Function
    ''' <summary>
    ''' Also counts CVMP4Server, so an MP4 server tuner gets ImportExportSeperately output while
    ''' IsLiveStreamingEnabled still returns False for it.
    ''' </summary>
    Public Function IsLiveStreamingDevice() As Boolean
        Return CVLiveStreamingMode = CaptureAndConvert.LiveStreamingModes.CVLive OrElse CVLiveStreamingMode = CaptureAndConvert.LiveStreamingModes.CVLiveStreamingServer OrElse CVLiveStreamingMode = CaptureAndConvert.LiveStreamingModes.CVMP4Server
    End Function
#End Region

  End Class
