' Represents one remote capture host reached through UNC shares, and ties together its tuner
' config, tuner capture folders, recorded-video XML files, search-result panels and logging.
' SetRecordedVideoPath has to run first: it builds the share paths from HostIP and fills the
' capture-folder list, and the size of that list sets the valid range for every 1-based tuner ID.
' CheckSharedFoldersAccessible then stores one health flag per folder. IsHardDriveAccessible reads
' those flags by index, so the sync and validation methods rely on that check having run. The sync
' step copies each remote tuner XML file into a local folder for this host and keeps the local
' child content of matching entries. Validation then removes stale entries from that local copy.
Imports CaptureAndConvert
Imports CalbeVex
Imports System.Xml
Imports System.IO
Imports System.Runtime.CompilerServices

Public Class CV247Host : Implements IDisposable

#Region "Properties"
    Public Property SubChannelList As List(Of SubChannel) = New List(Of SubChannel)
    ''' <summary>
    ''' Holds 1 for an accessible capture folder and 0 for an inaccessible one, in the order of
    ''' ValidCaptureDirList. The constructor argument sets only the capacity, so the list starts
    ''' empty and CheckSharedFoldersAccessible fills it.
    ''' </summary>
    Public Property HealthHardDriveList = New List(Of Integer)(Constants.MAX_SUPPORT_SUB_CHANNELS)
    Public Property HostIP() As String = String.Empty
    Public Property UNCIP4() As String = String.Empty
    Public Property UNCCV247Directory As DirectoryInfo
    Public Property UNCCV247SubtitleDirectory As DirectoryInfo
    Public Property UNCCV247SubtitleSegmentFile As FileInfo
    Public Property CVCulture As _247Culture
    ''' <summary>
    ''' Combines UNCCV247Directory with "config.xml". UNCCV247Directory is only assigned in
    ''' SetRecordedVideoPath, so reading this property earlier fails with a null reference.
    ''' </summary>
    Public ReadOnly Property UNCPathToCV247ConfigFile() As String
        Get
            Return Path.Combine(UNCCV247Directory.FullName, "config.xml")
        End Get
    End Property
    Public Property LastConfigObj As OBLETRA.TunerConfig
    ''' <summary>
    ''' Receives one tuner SubChannel name per LoadConfigFile call and is never cleared, so calling
    ''' it twice duplicates the names.
    ''' </summary>
    Public Property SubChannelNameList As New List(Of String) 'M4042 Legacy for prior installations
    Public Property LogWriter As TextWriterTraceListener
    ''' <summary>
    ''' One entry per configured tuner whose record directory resolved to a value.
    ''' GetValidChannelsNumber returns its count, so it sets the upper bound for every tuner-ID
    ''' check in this class.
    ''' </summary>
    Private Property ValidCaptureDirList As List(Of DirectoryInfo) = New List(Of DirectoryInfo)
    ''' <summary>
    ''' Keeps one named mutex per valid capture directory, in the same order, so index i belongs to
    ''' tuner i+1.
    ''' </summary>
    Public Property LocalCaptureFileMutexList As List(Of System.Threading.Mutex) = New List(Of System.Threading.Mutex)

    Friend WithEvents pnlResultList As Panel
    Friend WithEvents pnlMoreResultList As Panel

    Private m_IsDABTDevice As Boolean = False
    Public ReadOnly Property IsDABTDevice As Boolean
        Get
            Return m_IsDABTDevice
        End Get
    End Property

    Public ReadOnly Property DVBTTuningXmlFile As String
        Get
            ' Builds the path by concatenation, so a host "host1" gives "\\host1\TalmeNex\"
            ' followed by the channels file constant.
            Return "\\" & HostIP & "\TalmeNex\" & CaptureAndConvert.Constants.XML_FREEVIEW_CHANNELS
        End Get
    End Property

    Public Sub New()
    End Sub

#End Region

#Region "Private Functions"

#Region "UIRelated"

    ''' <summary>
    ''' Returns the first *.cfs file in the IndexCache folder, or an empty string if there is none.
    ''' Directory.GetFiles throws when the folder is missing, and it does not guarantee file order,
    ''' so "first" is whichever file it lists first.
    ''' </summary>
    Public Function UNCPathToCV247LuceneIndexFile() As String
        Dim indexFilesArray() As String = Directory.GetFiles(Path.Combine(UNCCV247Directory.FullName, "IndexCache"), "*.cfs")
        If Not IsNothing(indexFilesArray) AndAlso indexFilesArray.Count > 0 Then
            Return indexFilesArray(0)
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Gives the panel focus when it is clicked, pulling focus away from any other control on the
    ''' form.
    ''' </summary>
    Private Sub pnlResultList_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlResultList.MouseDown
        Me.pnlResultList.Focus()
    End Sub
    Private Sub pnlMoreResultList_MouseDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pnlMoreResultList.MouseDown
        Me.pnlMoreResultList.Focus()
    End Sub
    ''' <summary>
    ''' Disposing a panel also removes it from its parent. Setting the field to Nothing lets the
    ''' Create methods build a fresh panel next time.
    ''' </summary>
    Public Sub DisposeSearchPanel()
        If Not IsNothing(pnlResultList) Then
            pnlResultList.Dispose()
            pnlResultList = Nothing
        End If

        If Not IsNothing(pnlMoreResultList) Then
            pnlMoreResultList.Dispose()
            pnlMoreResultList = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Builds the panel only once per host. It is placed 15 pixels below the first
    ''' SearchResultDeviceControl in the parent, or at y=76 if there is none. For example, a device
    ''' control at y=20 with height 40 puts the panel at y=75. The "Searching ..." label is added
    ''' first so it sits at Controls(0), which the add and clear methods depend on.
    ''' </summary>
    Public Sub CreateSearchResultListPanel(ByVal parentPanel As Control)
        If IsNothing(pnlResultList) Then
            pnlResultList = New System.Windows.Forms.Panel
            pnlResultList.SuspendLayout()
            pnlResultList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            pnlResultList.AutoScroll = True
            pnlResultList.BackColor = System.Drawing.Color.Transparent
            pnlResultList.Location = New System.Drawing.Point(15, 76)
            Dim devControl = GetSearchResultDeviceControl(parentPanel)
            If Not IsNothing(devControl) Then
                pnlResultList.Location = New System.Drawing.Point(15, devControl.Location.Y + devControl.Height + 15)
            End If

            pnlResultList.Name = "pnlResultList" & Me.HostIP
            pnlResultList.Size = New System.Drawing.Size(656, 456)
            pnlResultList.TabIndex = 101
            pnlResultList.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))

            parentPanel.Controls.Add(pnlResultList)
            Dim label = CreateSearchLabel()
            pnlResultList.Controls.Add(label)
            pnlResultList.ResumeLayout(False)
        End If
    End Sub

    ''' <summary>
    ''' Same layout as the main result panel, but for results of a specific title. It is shown with
    ''' its own tab index and its own name suffix.
    ''' </summary>
    Public Sub CreateSearchMoreResultListPanel(ByVal parentPanel As Control)
        If IsNothing(pnlMoreResultList) Then
            pnlMoreResultList = New System.Windows.Forms.Panel
            pnlMoreResultList.SuspendLayout()
            pnlMoreResultList.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                                                    Or System.Windows.Forms.AnchorStyles.Left) _
                                                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
            pnlMoreResultList.AutoScroll = True
            pnlMoreResultList.BackColor = System.Drawing.Color.Transparent
            pnlMoreResultList.Location = New System.Drawing.Point(15, 76)
            Dim devControl = GetSearchResultDeviceControl(parentPanel)
            If Not IsNothing(devControl) Then
                pnlMoreResultList.Location = New System.Drawing.Point(15, devControl.Location.Y + devControl.Height + 15)
            End If

            pnlMoreResultList.Name = "pnlMoreResultList" & Me.HostIP
            pnlMoreResultList.Size = New System.Drawing.Size(656, 456)
            pnlMoreResultList.TabIndex = 102
            pnlMoreResultList.Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))

            parentPanel.Controls.Add(pnlMoreResultList)
            Dim label = CreateSearchLabel()
            pnlMoreResultList.Controls.Add(label)
            pnlMoreResultList.ResumeLayout(False)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first matching child in the parent's Controls order, or Nothing if none exists.
    ''' </summary>
    Private Function GetSearchResultDeviceControl(parentPanel As Control) As SearchResultDeviceControl
        For Each ctrl As Control In parentPanel.Controls
            If TypeOf ctrl Is SearchResultDeviceControl Then
                Return CType(ctrl, SearchResultDeviceControl)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' An empty titleid sends the results to the main panel; any other value sends them to the
    ''' more-results panel. The matching Create method must have run first, or targetPanel is
    ''' Nothing. Controls(0) is the "Searching ..." label. If the panel has no window handle yet,
    ''' the label is hidden and the results are dropped.
    ''' </summary>
    Public Sub AddSearchResultListToPanel(titleid As String, researchResultList As List(Of Control))
        Dim targetPanel = If(titleid.Equals(String.Empty), pnlResultList, pnlMoreResultList)
        targetPanel.Controls(0).Hide()
        If targetPanel.IsHandleCreated Then
            If targetPanel.InvokeRequired = True Then
                ' Results may be built on a worker thread. BeginInvoke queues the add onto the
                ' panel's UI thread without waiting for it to finish.
                targetPanel.BeginInvoke(New System.Action(Of Panel, List(Of Control))(AddressOf OnAddUserControls), targetPanel, researchResultList)
            Else
                OnAddUserControls(targetPanel, researchResultList)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes and disposes every result control on the more-results panel but keeps index 0, the
    ''' "Searching ..." label, which is shown again at the end. Indices are gathered from highest to
    ''' lowest, so each removal leaves the lower indices still valid.
    ''' </summary>
    Public Sub ClearCtrSearchResultControls()
        If Not IsNothing(pnlMoreResultList) Then
            Dim indexToRemoveList As New List(Of Integer)
            For index As Integer = pnlMoreResultList.Controls.Count - 1 To 1 Step -1
                indexToRemoveList.Add(index)
            Next

            pnlMoreResultList.SuspendLayout()
            For Each index As Integer In indexToRemoveList
                Dim item = pnlMoreResultList.Controls(index)
                ' Every control above index 0 is cast to ctrSearchResult, so any other control
                ' type there would throw InvalidCastException.
                Dim ctrSearch As ctrSearchResult = CType(item, ctrSearchResult)
                pnlMoreResultList.Controls.Remove(ctrSearch)
                ctrSearch.Dispose()
                ' Processes pending window messages after each disposal so the UI stays responsive
                ' while a long list is cleared.
                Application.DoEvents()
            Next
            pnlMoreResultList.ResumeLayout()
            pnlMoreResultList.Refresh()
            pnlMoreResultList.Controls(0).Show()
        End If
    End Sub

    ''' <summary>
    ''' Every panel gets a new label instance. The label text is shown while a search is running and
    ''' hidden once results arrive.
    ''' </summary>
    Private Function CreateSearchLabel() As Label
        Return New System.Windows.Forms.Label() With {.Location = New System.Drawing.Point(270, 200),
                                                      .Name = "lblSearch" & Me.HostIP,
                                                      .Size = New System.Drawing.Size(100, 23),
                                                      .TabIndex = 102,
                                                      .Text = "Searching ...",
                                                      .ForeColor = System.Drawing.Color.FromArgb(CType(CType(72, Byte), Integer), CType(CType(72, Byte), Integer), CType(CType(72, Byte), _
                                                                                                                                                                        Integer)),
                                                      .Font = New System.Drawing.Font("Segoe UI", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))}

    End Function

    ''' <summary>
    ''' Stacks ctrSearchResult items vertically by accumulating their heights. For example, heights
    ''' 80, 60 and 80 place the items at y=0, 80 and 140. An item whose render returns False is
    ''' skipped for positioning only: AddRange still adds it where it already was, together with any
    ''' controls that are not ctrSearchResult.
    ''' </summary>
    Private Sub OnAddUserControls(ByVal m_control As Panel, ByVal researchResultList As List(Of Control))
        m_control.SuspendLayout()
        Dim location As Integer
        For Each item In researchResultList.OfType(Of ctrSearchResult)()
            If Not item.render Then
                Log("Cound not render search result, ship this show. ")
                Continue For
            End If
            item.Location = New Point(0, location)
            location += item.Height
        Next
        m_control.Controls.AddRange(researchResultList.ToArray())
        m_control.ResumeLayout()
        Application.DoEvents()
    End Sub

#End Region

    Public Sub LoadConfigFile()
        ' config.xml is read only once per host. Later calls reuse the cached object, including
        ' one already loaded by InitializeRecordVideoPath.
        If IsNothing(LastConfigObj) Then
            LastConfigObj = CalbeVex.Instance.ReadXmlConfigUtility(New IO.FileInfo(UNCPathToCV247ConfigFile))
        End If


        ' Config values are logged before the country-code check, so a rejected config still
        ' leaves its details in the log.
        Log("State: " & LastConfigObj.State)
        Log("Region: " & LastConfigObj.Region)
        Log("AccountID: " & LastConfigObj.AccountID.ToString())
        Log("UNCIP: " & LastConfigObj.IP4Adress)

        UNCIP4 = LastConfigObj.IP4Adress

        ' Throwing here stops the rest of the load, so a config with an unsupported country code
        ' leaves SubChannelNameList and IsDABTDevice unchanged.
        If Not CV247CultureInfo.IsCountryCodeSupported(LastConfigObj.CountryCode) Then
            Log("Detected an invalid country code: " & LastConfigObj.CountryCode.ToString())
            Throw New ApplicationException("Invalid country code: " & LastConfigObj.CountryCode.ToString())
        End If

        ' Counts the tuners that report DABT support. The device counts as DABT only when the
        ' count equals the total, so 3 of 4 gives False. A config with no tuners gives 0 = 0,
        ' which is True.
        Dim countDABT = 0 ' BLC 87
        For Each t In LastConfigObj.Tuners
            SubChannelNameList.Add(t.SubChannel)
            If (t.SupportDABT) Then ' BLC 87
                countDABT += If(t.SupportDABT, 1, 0)
            End If
        Next
        '' if ALL the tuners are DABTs ---> treat this as DABT device
        m_IsDABTDevice = (countDABT = LastConfigObj.Tuners.Count)

    End Sub

    ''' <summary>
    ''' Reads config.xml unconditionally and replaces LastConfigObj, then asks a temporary
    ''' SubChannel for each tuner's record directory. It does nothing when the config file is
    ''' absent, which leaves the valid-channel count at zero. ValidCaptureDirList is never cleared,
    ''' so repeated calls append to it.
    ''' </summary>
    Private Sub InitializeRecordVideoPath()
        If (File.Exists(UNCPathToCV247ConfigFile)) Then
            LastConfigObj = CalbeVex.Instance.ReadXmlConfigUtility(New IO.FileInfo(UNCPathToCV247ConfigFile))
            Dim validCaptureDir As DirectoryInfo
            For Each t In LastConfigObj.Tuners
                Dim subChannel = New SubChannel(t.SubChannel, t.ID, Me, LiveStreamingModes.RecordedVideo)
                ' TunerRecordDir fills validCaptureDir through its argument. The variable is
                ' declared outside the loop, so a tuner that does not assign it carries over the
                ' previous tuner's value.
                subChannel.TunerRecordDir(validCaptureDir)

                If Not IsNothing(validCaptureDir) Then
                    ValidCaptureDirList.Add(validCaptureDir)
                End If
            Next

            ' Starting at the current mutex count means repeated calls only add mutexes for
            ' directories that do not have one yet. For the second directory the base name is
            ' "RecordedVideoXmlLock" & HostIP & "_2", which GetGlobalMutexName then turns into the
            ' final name. Each mutex is created unowned.
            For index As Integer = LocalCaptureFileMutexList.Count To ValidCaptureDirList.Count - 1
                LocalCaptureFileMutexList.Add(New System.Threading.Mutex(False, CalbeVex.Instance.GetGlobalMutexName("RecordedVideoXmlLock" & Me.HostIP & "_" & (index + 1).ToString())))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the first subchannel whose 1-based tuner ID matches, or Nothing if the list is empty
    ''' or has no match.
    ''' </summary>
    Public Function GetSubChannelByTunerFriendlyID(tunerFriendlyID As Byte) As SubChannel
        If IsNothing(SubChannelList) OrElse SubChannelList.Count = 0 Then Return Nothing
        Return SubChannelList.Find(Function(p1) p1.TunerFriendlyID = tunerFriendlyID)
    End Function

    ''' <summary>
    ''' Matches on both tuner ID and name. The name comparison is case-sensitive.
    ''' </summary>
    Public Function GetSubChannelByName(tunerFriendlyID As Byte, subChannelName As String) As SubChannel
        If IsNothing(SubChannelList) OrElse SubChannelList.Count = 0 Then Return Nothing
        Return SubChannelList.Find(Function(p1) p1.SubChannelName.Equals(subChannelName) AndAlso p1.TunerFriendlyID = tunerFriendlyID)
    End Function

    ''' <summary>
    ''' Returns True only when GetSubChannelByName finds a match that List.Contains also reports as
    ''' present.
    ''' </summary>
    Public Function IsSubChannelFoundInChannelList(tunerFriendlyID As Byte, subChannelName As String) As Boolean
        Dim subChannel = GetSubChannelByName(tunerFriendlyID, subChannelName)
        If subChannel Is Nothing Then
            Return False
        ElseIf SubChannelList.Contains(subChannel) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function IsSubChannelFoundInChannelList2(tunerFriendlyID As Byte) As Boolean
        If IsNothing(SubChannelList) OrElse SubChannelList.Count = 0 Then Return False
        Return Not IsNothing(SubChannelList.Find(Function(p1) p1.TunerFriendlyID = tunerFriendlyID))
    End Function

    ''' <summary>
    ''' Valid IDs run from 1 to the number of valid capture folders, and the flag is read at index
    ''' ID-1. If CheckSharedFoldersAccessible has not filled the list, Item throws and the catch
    ''' returns False. Flags are only ever appended, so a second check leaves the first run's values
    ''' in front.
    ''' </summary>
    Public Function IsHardDriveAccessible(tunerFriendlyID As Byte) As Boolean
        Try
            If (tunerFriendlyID < 1) OrElse (tunerFriendlyID > Me.GetValidChannelsNumber) Then
                Log("Detected an invalid tuner friendly id: " & tunerFriendlyID)
                Return False
            End If

            Return (HealthHardDriveList.Item(tunerFriendlyID - 1) = 1)

        Catch ex As Exception
            Log("Encountered an exception in IsHardDriveAccessible" & vbCrLf & ex.ToString())
            IsHardDriveAccessible = False
        End Try
    End Function

    ''' <summary>
    ''' Sets the subtitle directory to IndexCache and the segment file to "segments" under the host
    ''' share.
    ''' </summary>
    Public Sub SetRecordedVideoPath()
        ' Path.Combine("\\", HostIP, ...) gives "\\HostIP\TalmeNex". This must run before
        ' anything reads UNCCV247Directory, and it also loads the tuner capture folders.
        UNCCV247Directory = New DirectoryInfo(Path.Combine("\\", HostIP, "TalmeNex"))
        UNCCV247SubtitleDirectory = New DirectoryInfo(Path.Combine(UNCCV247Directory.FullName, "IndexCache"))
        UNCCV247SubtitleSegmentFile = New FileInfo(Path.Combine(UNCCV247SubtitleDirectory.FullName, "segments"))
        InitializeRecordVideoPath()
    End Sub

    ''' <summary>
    ''' Throws if the host root share is missing. Otherwise it probes each capture folder and adds
    ''' one health flag per folder to HealthHardDriveList. errMsg is written only when at least one
    ''' folder fails, so a fully healthy host leaves the caller's value as it was.
    ''' </summary>
    Public Sub CheckSharedFoldersAccessible(ByRef errMsg As String)
        Try
            LnLog("Checking " & UNCCV247Directory.FullName & "...")
            If Not UNCCV247Directory.Exists Then
                Throw New ApplicationException("Could not access shared folder: " & UNCCV247Directory.FullName & vbCrLf & vbCrLf &
                                               "Some possible reasons are:" & vbCrLf & vbCrLf &
                                               "1. C:\TalmeNex folder on the 24-7 is not accessible." & vbCrLf &
                                               "2. The ElvaRia 24-7 Manager and the 24-7 device are not in the same Workgroup or Domain." & vbCrLf &
                                               "3. The 24-7 device is offline." & vbCrLf &
                                               "4. A hard drive may have stopped working on the 24-7 device." & vbCrLf &
                                               "5. An invalid registry: 'Name' value was presented on the ElvaRia 24-7 Manager machine.")
            Else
                Log(UNCCV247Directory.FullName & " is accessible." & vbCrLf)
            End If

            Dim notAccessibleList As New ArrayList(GetValidChannelsNumber())
            For Each dir As DirectoryInfo In ValidCaptureDirList
                LnLog("Checking " & dir.FullName & "...")
                Dim isAccess = False

                Try
                    ' A count can never be below zero, so the test here succeeds whenever
                    ' GetDirectories returns. Accessibility therefore depends on Exists being True
                    ' and on listing the folder not throwing; if listing throws, isAccess stays
                    ' False.
                    isAccess = dir.Exists AndAlso Not dir.GetDirectories().Count < 0
                Catch ex As Exception
                    LogException(ex)
                End Try

                If isAccess Then
                    'The drive is fine 
                    HealthHardDriveList.Add(1)
                    Log("Accessible.")
                Else
                    HealthHardDriveList.Add(0)
                    notAccessibleList.Add(dir.FullName & vbCrLf)
                    Log("Not accessible!!")
                End If
            Next
            If notAccessibleList.Count > 0 Then
                ' Two or more failures get the plural header and one failure gets the singular
                ' one. Each failed path already ends with a line break, so the paths are appended
                ' one per line.
                If notAccessibleList.Count > 1 Then
                    'at least a video capture path is not accessible
                    errMsg = "The following folder shares are inaccessible:" & vbCrLf & vbCrLf
                Else
                    errMsg = "The following folder share is inaccessible:" & vbCrLf & vbCrLf
                End If

                For Each i As String In notAccessibleList
                    errMsg = errMsg & i
                Next
            End If
        Catch ex As Exception
            ' Logs the failure and rethrows, so callers still see the missing-share message.
            Log("Encountered an exception in CheckSharedFoldersAccessible" & vbCrLf & ex.ToString())
            Throw ex
        End Try
    End Sub

    Public Function GetValidChannelsNumber() As Byte
        ' Converts the folder count to Byte to match the Byte tuner IDs used everywhere else. This
        ' limits the valid range to the count of resolved capture directories.
        Return CByte(ValidCaptureDirList.Count)
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        ' Two hosts are equal when their HostIP strings match after ToUpper, so letter case is
        ' ignored.
        If obj Is Nothing OrElse Not TypeOf obj Is CV247Host Then Return False
        Return CType(obj, CV247Host).HostIP.ToUpper().Equals(Me.HostIP.ToUpper())
    End Function

    ''' <summary>
    ''' Copies the remote tuner XML file to the local path. For each remote Program or QItem entry,
    ''' the child nodes of the local entry with the same FileName attribute replace the remote
    ''' entry's children. The result therefore has the remote set of entries, local entries not
    ''' present remotely are dropped, and local child content is kept for matching files.
    ''' </summary>
    Public Sub SyncCaptureXmlFilesWith247ByTunerInstance(tunerFriendlyID As Byte)
        Try
            If Not IsHardDriveAccessible(tunerFriendlyID) Then
                Log(vbCrLf & "Tuner " & tunerFriendlyID.ToString() & " is not accessible!!!")
                Return
            End If
            '''''''''''''''''''''''''
            'Load .xml local files
            Dim local247CaptureXmlFileName = Me.GetLocal247CaptureXmlFileName((tunerFriendlyID))
            Dim remote247CaptureXmlFileName = Me.Get247CaptureXmlFileName(tunerFriendlyID)

            Dim rootLocalElem As XElement = Nothing
            Dim rootRemoteElem As XElement = Nothing

            If File.Exists(remote247CaptureXmlFileName) Then
                'if the remote file has been generated already 
                rootRemoteElem = XElement.Load(remote247CaptureXmlFileName)

                If File.Exists(local247CaptureXmlFileName) Then
                    'if capture file already exists on client pc
                    rootLocalElem = XElement.Load(local247CaptureXmlFileName)

                    Dim remoteVideoNodeList As IEnumerable(Of XElement)

                    ' A file counts as Program-based if any child element has the local name
                    ' Program; otherwise QItem elements are used. The local file is checked
                    ' separately the same way, so the two files may use different element names.
                    If (rootRemoteElem.Elements.Where(Function(x) x.Name.LocalName.Equals("Program")).Count() > 0) Then
                        remoteVideoNodeList = rootRemoteElem.Elements(XName.Get("Program", ""))
                    Else
                        remoteVideoNodeList = rootRemoteElem.Elements(XName.Get("QItem", ""))
                    End If

                    For Each remoteVideoNode In remoteVideoNodeList
                        Dim queryResult As XElement = Nothing
                        If (rootLocalElem.Elements.Where(Function(x) x.Name.LocalName.Equals("Program")).Count() > 0) Then
                            queryResult = rootLocalElem.Elements(XName.Get("Program", "")).FirstOrDefault(Function(x) x.Attribute("FileName").Value.Equals(remoteVideoNode.Attribute("FileName").Value))
                        Else
                            queryResult = rootLocalElem.Elements(XName.Get("QItem", "")).FirstOrDefault(Function(x) x.Attribute("FileName").Value.Equals(remoteVideoNode.Attribute("FileName").Value))
                        End If

                        If Not queryResult Is Nothing Then
                            remoteVideoNode.ReplaceNodes(queryResult.Nodes())
                        End If
                    Next

                End If
            Else
                'no 247 capture file exists
                rootRemoteElem = New XElement("CapturedDVBT")
            End If

            'Save the new file
            rootRemoteElem.Save(local247CaptureXmlFileName)

        Catch ex As Exception
            ' Errors are logged and not rethrown, so one failing tuner does not stop the loop in
            ' SyncCaptureXmlFilesWith247.
            Log(String.Format("Sync channel {0} error: {1}", tunerFriendlyID, ex.ToString()))
        End Try
    End Sub

    Public Sub SyncCaptureXmlFilesWith247()

        Try
            LnLog("SyncCaptureXmlFilesWith247...")
            ' The local per-host folder must exist before XElement.Save, which fails on a missing
            ' directory.
            If Not GetLocal247CaptureFolder().Exists Then
                GetLocal247CaptureFolder().Create()
            End If

            ' Tuner IDs are 1-based, matching the range checks in the per-tuner methods.
            For index As Integer = 1 To GetValidChannelsNumber()
                SyncCaptureXmlFilesWith247ByTunerInstance(index)
            Next

            LnLog("Remote 24-7 capture xml files are successfully merged with local xml files." & vbCrLf)
        Catch ex As Exception
            Log("Encountered an exception in SyncCaptureXmlFilesWith247" & vbCrLf & ex.ToString())
        End Try

    End Sub

    Public Function Get247CaptureXmlFileName(tunerFriendlyID As Byte) As String
        ' Rejects IDs outside 1 to the valid-channel count before resolving the remote capture
        ' folder.
        If (tunerFriendlyID < 1) OrElse (tunerFriendlyID > Me.GetValidChannelsNumber) Then
            Throw New ApplicationException("Invalid tuner device instance: " & tunerFriendlyID.ToString())
        End If

        Return CalbeVex.Instance.GetFullPathToCaptureXmlFile(Get247CaptureFolder(tunerFriendlyID)).FullName
    End Function

    ''' <summary>
    ''' Builds a SubChannel for the ID and uses its record directory as the remote capture folder.
    ''' </summary>
    Private Function Get247CaptureFolder(tunerFriendlyID As Byte) As String
        If (tunerFriendlyID < 1) OrElse (tunerFriendlyID > Me.GetValidChannelsNumber) Then
            Throw New ApplicationException("Invalid tuner device instance: " & tunerFriendlyID.ToString())
        End If
        Return (SubChannel.Create(tunerFriendlyID, Me).TunerRecordDir).FullName
    End Function

    Public Function GetLocal247CaptureXmlFileName(tunerFriendlyID As Byte) As String
        If (tunerFriendlyID < 1) Or ((tunerFriendlyID > Me.GetValidChannelsNumber)) Then
            Throw New ApplicationException("Invalid tuner device instance: " & tunerFriendlyID.ToString())
        End If

        ' Tuner 2 gives "T2_Capture.xml" under BaseDirectory\247\HostIP.
        Dim filename = "T" & tunerFriendlyID.ToString() & "_Capture.xml"
        Return Path.Combine(Me.GetLocal247CaptureFolder.FullName, filename)
    End Function

    Public Function GetLocal247CaptureFolder() As DirectoryInfo
        Return New DirectoryInfo(Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "247", Me.HostIP))
    End Function

    ''' <summary>
    ''' Prunes the local capture XML file of entries whose video file is missing from the remote
    ''' capture folder and that started at least 3 days ago, then rewrites the file with
    ''' indentation. A missing local file throws IOException. An unhealthy drive returns early and
    ''' leaves the file untouched.
    ''' </summary>
    Public Sub ValidateCaptureXmlFile(tunerInstance As Byte)
        Dim capturedXmlFilename = GetLocal247CaptureXmlFileName(tunerInstance)
        Dim capturedDir = Path.GetDirectoryName(Get247CaptureXmlFileName(tunerInstance)) & "\"

        LnLog("Validating " & capturedXmlFilename & "...")

        If IsHardDriveAccessible(tunerInstance) = False Then
            Log("Capture hard drive on tuner " & tunerInstance.ToString() & " is not working.")
            Return
        End If

        If Not File.Exists(capturedXmlFilename) Then
            Log(vbCrLf & "Could not locate local " & capturedXmlFilename & ". No recorded videos can be displayed on Tuner " & tunerInstance & "!!!")

            Throw New IOException("Could not locate local " & capturedXmlFilename)
        Else
            Log(capturedXmlFilename & " is located.")
        End If

        Dim xmlWriter As XmlTextWriter
        Try
            Dim doc = New XmlDocument()
            ' Setting XmlResolver to Nothing stops the document from resolving external resources
            ' while it loads.
            doc.XmlResolver = Nothing
            doc.Load(capturedXmlFilename)
            Dim mainIter = doc.ChildNodes.GetEnumerator()
            Dim subIter As XmlNode = Nothing
            Dim removeNodeList = New ArrayList()

            While mainIter.MoveNext()
                subIter = mainIter.Current
                If subIter.NodeType = XmlNodeType.Element And subIter.Name.Equals("CapturedDVBT") Then
                    Dim itemIter = subIter.ChildNodes.GetEnumerator()
                    Dim itemNode As XmlNode = Nothing
                    While (itemIter.MoveNext())
                        itemNode = itemIter.Current
                        Dim attrs As XmlAttributeCollection = itemNode.Attributes
                        ' Assumes the first attribute of each entry is the video file name and the
                        ' third is the start time in ticks.
                        Dim xmlFileNameAttr = attrs(0)
                        Dim fileName As String = capturedDir & "\" & xmlFileNameAttr.Value

                        Dim isFileExists = True
                        Dim isTaskDeletionExpired = False
                        If Not File.Exists(fileName) Then
                            isFileExists = False
                            Log(vbCrLf & "[NOT FOUND] " & fileName)
                        Else
                            Log(vbCrLf & "[FOUND] " & fileName)
                        End If


                        Dim startTimeAttr = attrs(2)
                        Dim startTimeTicks = Convert.ToInt64(startTimeAttr.Value)
                        Dim recordedDurationTimeSpan = New TimeSpan(Now.Ticks - startTimeTicks)
                        ' Age is measured from the start-time ticks to now. An entry that started
                        ' 4 days ago with its file missing is removed; one that started 1 day ago
                        ' is kept even when the file is missing, and one whose file still exists
                        ' is kept at any age.
                        If recordedDurationTimeSpan.TotalDays >= 3 Then
                            isTaskDeletionExpired = True
                            Log("Video is recorded 3 days ago.")
                        Else
                            Log("Video is recorded within 3 days.")
                        End If

                        If Not isFileExists And isTaskDeletionExpired Then
                            'We need to remove the xml nodes as the file is not avaialbe
                            removeNodeList.Add(itemNode)
                            Log("[REMOVE] " & fileName & " from the xml file.")
                        End If
                    End While
                End If

            End While

            ' Nodes are removed only after the enumeration ends, because removing child nodes
            ' during the enumeration would change the collection being enumerated. RemoveChild is
            ' called on subIter, the last top-level node the outer loop visited.
            Dim removeIter = removeNodeList.GetEnumerator
            Dim removeNode As XmlNode
            While removeIter.MoveNext()
                removeNode = removeIter.Current
                subIter.RemoveChild(removeNode)
            End While

            xmlWriter = New XmlTextWriter(capturedXmlFilename, Nothing)
            xmlWriter.Formatting = System.Xml.Formatting.Indented
            doc.WriteContentTo(xmlWriter)
            xmlWriter.Flush()
            Log(capturedXmlFilename & " is validated")
        Catch ex As Exception
            Log("Encountered an exception in ValidateCaptureXmlFile" & vbCrLf & ex.ToString())
            Throw
        Finally
            If Not IsNothing(xmlWriter) Then
                xmlWriter.Close()
            End If
        End Try
    End Sub

    Public Function GetTunerConfigObject(tunerFriendlyID As Byte) As TunerConfig.Tuner
        ' Tuner IDs are 1-based, so ID n reads config tuner n-1. No range check is done here.
        Return LastConfigObj.Tuners.Item(tunerFriendlyID - 1)
    End Function

#Region "Logging"
    ''' <summary>
    ''' Synchronized locks on this instance, so concurrent log calls from worker threads do not
    ''' interleave their lines. Without a LogWriter, output goes to Trace instead.
    ''' </summary>
    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub LogException(ex As Exception)
        If Not IsNothing(ex) Then
            If Not IsNothing(LogWriter) Then
                LogWriter.WriteLine(ex.ToString())
                LogWriter.Flush()
            Else
                Trace.WriteLine(ex.ToString())
            End If
        End If
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub Log(msg As String)
        If Not IsNothing(msg) Then
            If Not IsNothing(LogWriter) Then
                LogWriter.WriteLine(CalbeVex.Instance.NowTimeString & msg)
                LogWriter.Flush()
            Else
                Trace.WriteLine(msg)
            End If
        End If
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub Log2(msg As String)
        If Not IsNothing(msg) Then
            If Not IsNothing(LogWriter) Then
                LogWriter.Write(msg)
                LogWriter.Flush()
            Else
                Trace.Write(msg)
            End If
        End If
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub LnLog(msg As String)
        If Not IsNothing(msg) Then
            If Not IsNothing(LogWriter) Then
                LogWriter.WriteLine(vbCrLf & CalbeVex.Instance.NowTimeString & msg)
                LogWriter.Flush()
            Else
                Trace.WriteLine(msg)
            End If
        End If
    End Sub

    <MethodImpl(MethodImplOptions.Synchronized)>
    Public Sub LogLn(msg As String)
        If Not IsNothing(msg) Then
            If Not IsNothing(LogWriter) Then
                LogWriter.WriteLine(CalbeVex.Instance.NowTimeString & msg & vbCrLf)
                LogWriter.Flush()
            Else
                Trace.WriteLine(msg)
            End If
        End If
    End Sub
#End Region

#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' The log file is closed on any first call. The mutexes are closed only when disposing is
        ' True, and the list is cleared so they cannot be closed twice.
        If Not disposedValue Then
            Utilities.Logger.CloseLogFileAndRemoveFromTraceListener(LogWriter)
            If disposing AndAlso Not IsNothing(LocalCaptureFileMutexList) Then
                For Each m In LocalCaptureFileMutexList
                    m.Close()
                Next
                LocalCaptureFileMutexList.Clear()
            End If
        End If
        ' Set even on repeat calls, so the cleanup above runs at most once.
        disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' The object is already cleaned up, so it is taken off the finalization queue.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
