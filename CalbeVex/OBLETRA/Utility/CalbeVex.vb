Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Xml
Imports System.Xml.Serialization
Imports Microsoft.Win32
Imports CalbeVex

Namespace OBLETRA.Utility
    ''' <summary>
    ''' The 24-7 utility singleton (CalbeVex.dll): thread-safe control updates, date and size
    ''' formatting, tuner capture folders, disk space and the 24-7 settings. Callers reach it as
    ''' CalbeVex.Instance(), CalbeVex.CalbeVex.Instance() or Utility.CalbeVex.Instance().
    ''' </summary>
    Partial Public Class CalbeVex
        Implements IDisposable

        Private Const REG_CV247_KEY As String = "SOFTWARE\ElvaRia\ElvaRia 24-7"
        Private Const MAX_LOG_FILE_SIZE As Long = 10 * 1024 * 1024
        Private Const LOG_FILE_KEEP_DAYS As Integer = 30

        Private Shared _instance As CalbeVex
        Private Shared ReadOnly _syncRoot As New Object()

        Private _cvCultureInfo As CV247CultureInfo
        Private _busyCursor As Cursor
        Private _logFile As TextWriterTraceListener

        Private Sub New()
        End Sub

        Public Shared Function Instance() As CalbeVex
            SyncLock _syncRoot
                If _instance Is Nothing Then
                    _instance = New CalbeVex()
                End If
                Return _instance
            End SyncLock
        End Function

        ''' <summary>
        ''' Where this utility writes its own log lines; Nothing writes none.
        ''' </summary>
        Public Property LogFile() As TextWriterTraceListener
            Get
                Return _logFile
            End Get
            Set(ByVal value As TextWriterTraceListener)
                _logFile = value
            End Set
        End Property

        Private Sub Log(ByVal msg As String)
            If _logFile Is Nothing Then Return
            Try
                _logFile.WriteLine(NowTimeString() & msg)
                _logFile.Flush()
            Catch ex As ObjectDisposedException
                _logFile = Nothing
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            SyncLock _syncRoot
                _logFile = Nothing
                _instance = Nothing
            End SyncLock
        End Sub

#Region "Culture and settings"

        ''' <summary>
        ''' The culture of the 24-7 country code (registry value CountryCode); Australia when the
        ''' value is absent.
        ''' </summary>
        Public ReadOnly Property CVCultureInfo() As CV247CultureInfo
            Get
                If _cvCultureInfo Is Nothing Then
                    Dim code As Short = CShort(ReadCV247RegistryValue(CV247Constants.CV_247_COUNTRY_CODE, CV247Constants.AUS_COUNTRY_CODE))
                    Dim culture As New CV247CultureInfo(code)
                    culture.SetCulture()
                    If culture.DotNetCultureInfo Is Nothing Then
                        culture = New CV247CultureInfo(CV247Constants.AUS_COUNTRY_CODE)
                        culture.SetCulture()
                    End If
                    _cvCultureInfo = culture
                End If
                Return _cvCultureInfo
            End Get
        End Property

        Private Function ReadCV247RegistryValue(ByVal name As String, ByVal defaultValue As Object) As Object
            Try
                Using key As RegistryKey = Registry.LocalMachine.OpenSubKey(REG_CV247_KEY)
                    If key Is Nothing Then Return defaultValue
                    Dim value As Object = key.GetValue(name)
                    If value Is Nothing OrElse value.ToString() = String.Empty Then Return defaultValue
                    Return value
                End Using
            Catch ex As Exception
                Log("Cannot read registry value " & name & ": " & ex.Message)
                Return defaultValue
            End Try
        End Function

        Private Function ReadCV247RegistryFlag(ByVal name As String, ByVal defaultValue As Boolean) As Boolean
            Dim value As Object = ReadCV247RegistryValue(name, defaultValue)
            Dim flag As Boolean
            If Boolean.TryParse(value.ToString(), flag) Then Return flag
            Return Convert.ToInt32(value) <> 0
        End Function

        Public Function IsCloud247Enabled() As Boolean
            Return ReadCV247RegistryFlag("Cloud247", False)
        End Function

        Public Function IsCloudMonitoringEnabled() As Boolean
            Return ReadCV247RegistryFlag("CloudMonitoring", False)
        End Function

        Public Function IsTunerEPGScanEnabled(ByVal tunerFriendlyID As Integer) As Boolean
            Return ReadCV247RegistryFlag("T" & tunerFriendlyID.ToString() & "_EPGScan", True)
        End Function

        Public Function IsTunerNowAndNextEPGEnabled(ByVal tunerFriendlyID As Integer) As Boolean
            Return ReadCV247RegistryFlag("T" & tunerFriendlyID.ToString() & "_NowAndNextEPG", False)
        End Function

        ''' <summary>
        ''' Signal quality (percent) below which a DVB reception is reported as low.
        ''' </summary>
        Public Function ReadLowDVBReceptionThreshold() As Integer
            Return Convert.ToInt32(ReadCV247RegistryValue("LowDVBReceptionThreshold", 50))
        End Function

        Public Function ReadNumberOfShowFinders() As Integer
            Return Convert.ToInt32(ReadCV247RegistryValue("NumberOfShowFinders", 2))
        End Function

        ''' <summary>
        ''' The first IPv4 address of this machine, or the loopback address when it has none.
        ''' </summary>
        Public Function ReadIP4Address() As String
            For Each address As IPAddress In Dns.GetHostAddresses(Dns.GetHostName())
                If address.AddressFamily = AddressFamily.InterNetwork AndAlso Not IPAddress.IsLoopback(address) Then
                    Return address.ToString()
                End If
            Next
            Return IPAddress.Loopback.ToString()
        End Function

        Public Function GetGlobalMutexName(ByVal name As String) As String
            Return "Global\" & name
        End Function

        Public Function IsSmallScreenDVR() As Boolean
            Return Screen.PrimaryScreen.WorkingArea.Height < 800
        End Function

#End Region

#Region "Date and time"

        ''' <summary>
        ''' Log line prefix, e.g. "[10:15:02 AM, 3/02/2010] ".
        ''' </summary>
        Public Function NowTimeString() As String
            Return "[" & ToLongTimeShortDateString(DateTime.Now) & "] "
        End Function

        Public Function ToLongTimeShortDateString(ByVal value As DateTime) As String
            Return ToLongTimeString(value) & ", " & ToShortDateString(value)
        End Function

        Public Function ToLongTimeString(ByVal value As DateTime) As String
            Return value.ToString(CVCultureInfo.DotNetCultureInfo.DateTimeFormat.LongTimePattern, CVCultureInfo.DotNetCultureInfo)
        End Function

        Public Function ToShortDateString(ByVal value As DateTime) As String
            Return value.ToString(CVCultureInfo.DotNetCultureInfo.DateTimeFormat.ShortDatePattern, CVCultureInfo.DotNetCultureInfo)
        End Function

        ''' <summary>
        ''' Culture-free form written to the tuner action files, e.g. "2010-02-03T20:00:05".
        ''' </summary>
        Public Function ToDateTimeString_ISO8601(ByVal value As DateTime) As String
            Return value.ToString("s", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' Reads an ISO 8601 time (as ToDateTimeString_ISO8601 writes) or a date in the 24-7
        ''' culture. Text that is neither throws when throwOnError, else gives DateTime.MinValue.
        ''' </summary>
        Public Function ParseDate(ByVal text As String, ByVal throwOnError As Boolean) As DateTime
            Dim result As DateTime
            If DateTime.TryParseExact(text, "s", CultureInfo.InvariantCulture, DateTimeStyles.None, result) Then Return result
            If DateTime.TryParse(text, CVCultureInfo.DotNetCultureInfo, DateTimeStyles.None, result) Then Return result
            If throwOnError Then
                Throw New FormatException("Not a date: " & text)
            End If
            Return DateTime.MinValue
        End Function

        ''' <summary>
        ''' E.g. 1:30:00 gives "1 hour 30 minutes"; 0:00:45 gives "45 seconds".
        ''' </summary>
        Public Function ToReadableString(ByVal span As TimeSpan) As String
            Dim parts As New List(Of String)
            If span.Days > 0 Then parts.Add(Plural(span.Days, "day"))
            If span.Hours > 0 Then parts.Add(Plural(span.Hours, "hour"))
            If span.Minutes > 0 Then parts.Add(Plural(span.Minutes, "minute"))
            If span.Seconds > 0 OrElse parts.Count = 0 Then parts.Add(Plural(span.Seconds, "second"))
            Return String.Join(" ", parts.ToArray())
        End Function

        Private Shared Function Plural(ByVal count As Integer, ByVal unit As String) As String
            Return count.ToString() & " " & unit & If(count = 1, "", "s")
        End Function

        ''' <summary>
        ''' The time a DVR start action is stamped with: now, to the whole second.
        ''' </summary>
        Public Function GetDVRStartActionDateTimeOffset() As DateTime
            Dim now As DateTime = DateTime.Now
            Return now.AddTicks(-(now.Ticks Mod TimeSpan.TicksPerSecond))
        End Function

#End Region

#Region "Text"

        Public Function UppercaseFirstLetter(ByVal text As String) As String
            If String.IsNullOrEmpty(text) Then Return text
            Return Char.ToUpper(text(0)) & text.Substring(1)
        End Function

        ''' <summary>
        ''' The text as UTF-16 code units read back as UTF-8 text, the form in which a file
        ''' path stands inside an SBE profile read with UTF-8.
        ''' </summary>
        Public Function Utf8ToUtf16(ByVal text As String) As String
            Return System.Text.Encoding.UTF8.GetString(System.Text.Encoding.Unicode.GetBytes(text))
        End Function

        Public Function GetDVBServiceNameDisplay(ByVal serviceName As String, ByVal frequency As Integer) As String
            Return String.Format("{0} ({1:0.###} MHz)", serviceName, frequency / 1000.0R)
        End Function

        Public Function ConvertContentAlignmentToStringFormat(ByVal alignment As ContentAlignment) As StringFormat
            Dim format As New StringFormat()
            Select Case alignment
                Case ContentAlignment.TopLeft, ContentAlignment.MiddleLeft, ContentAlignment.BottomLeft
                    format.Alignment = StringAlignment.Near
                Case ContentAlignment.TopCenter, ContentAlignment.MiddleCenter, ContentAlignment.BottomCenter
                    format.Alignment = StringAlignment.Center
                Case Else
                    format.Alignment = StringAlignment.Far
            End Select
            Select Case alignment
                Case ContentAlignment.TopLeft, ContentAlignment.TopCenter, ContentAlignment.TopRight
                    format.LineAlignment = StringAlignment.Near
                Case ContentAlignment.MiddleLeft, ContentAlignment.MiddleCenter, ContentAlignment.MiddleRight
                    format.LineAlignment = StringAlignment.Center
                Case Else
                    format.LineAlignment = StringAlignment.Far
            End Select
            Return format
        End Function

#End Region

#Region "Colours"

        Public Function GetGUIForeColorEnabled() As Color
            Return Color.FromArgb(64, 64, 64)
        End Function

        Public Function GetGUIForeColorDisabled() As Color
            Return Color.FromArgb(160, 160, 160)
        End Function

        Public Function GetDVRBackColorRGB242() As Color
            Return Color.FromArgb(242, 242, 242)
        End Function

        Public Function GetDVRBackColorRGB248() As Color
            Return Color.FromArgb(248, 248, 248)
        End Function

        ''' <summary>
        ''' Back colour of every second list row.
        ''' </summary>
        Public Function GetDVRBackColorListViewAlter() As Color
            Return GetDVRBackColorRGB242()
        End Function

        Public Function GetDVRBackColorListViewHighlight() As Color
            Return Color.FromArgb(255, 226, 178)
        End Function

#End Region

#Region "Thread-safe control updates"

        ''' <summary>
        ''' Runs the action on the thread that owns the control, waiting for it.
        ''' </summary>
        Public Sub UIThreadInvoke(ByVal ctrl As Control, ByVal action As Action)
            If ctrl.InvokeRequired Then
                ctrl.Invoke(action)
            Else
                action()
            End If
        End Sub

        Public Sub AddControl(ByVal parent As Control, ByVal child As Control)
            UIThreadInvoke(parent, Sub() parent.Controls.Add(child))
        End Sub

        Public Sub RemoveControl(ByVal parent As Control, ByVal child As Control)
            UIThreadInvoke(parent, Sub() parent.Controls.Remove(child))
        End Sub

        ''' <summary>
        ''' Binds the items to the list; an empty valueMember makes SelectedValue the item itself.
        ''' </summary>
        Public Sub AddRangeListControl(ByVal list As ListControl, ByVal items As IList, ByVal displayMember As String, ByVal valueMember As String)
            UIThreadInvoke(list, Sub()
                                     list.DataSource = Nothing
                                     list.DisplayMember = displayMember
                                     list.ValueMember = valueMember
                                     list.DataSource = items
                                 End Sub)
        End Sub

        Public Sub RemoveRangeListControl(ByVal list As ListControl)
            UIThreadInvoke(list, Sub()
                                     list.DataSource = Nothing
                                     Dim combo As ComboBox = TryCast(list, ComboBox)
                                     If combo IsNot Nothing Then combo.Items.Clear()
                                     Dim listBox As ListBox = TryCast(list, ListBox)
                                     If listBox IsNot Nothing Then listBox.Items.Clear()
                                 End Sub)
        End Sub

        Public Sub UpdateComponentText(ByVal ctrl As Control, ByVal text As String)
            UIThreadInvoke(ctrl, Sub() ctrl.Text = text)
        End Sub

        Public Sub UpdateComponentTooltip(ByVal tip As ToolTip, ByVal ctrl As Control, ByVal text As String)
            UIThreadInvoke(ctrl, Sub() tip.SetToolTip(ctrl, text))
        End Sub

        Public Sub UpdateComponentShow(ByVal ctrl As Control)
            UIThreadInvoke(ctrl, Sub() ctrl.Show())
        End Sub

        Public Sub UpdateComponentHide(ByVal ctrl As Control)
            UIThreadInvoke(ctrl, Sub() ctrl.Hide())
        End Sub

        Public Sub UpdateComponentRefresh(ByVal ctrl As Control)
            UIThreadInvoke(ctrl, Sub() ctrl.Refresh())
        End Sub

        Public Sub UpdateComponentBringToFront(ByVal ctrl As Control)
            UIThreadInvoke(ctrl, Sub() ctrl.BringToFront())
        End Sub

        Public Sub UpdateComponentVisible(ByVal ctrl As Control, ByVal visible As Boolean)
            UIThreadInvoke(ctrl, Sub() ctrl.Visible = visible)
        End Sub

        Public Sub UpdateComponentEnable(ByVal ctrl As Control, ByVal enabled As Boolean)
            UIThreadInvoke(ctrl, Sub() ctrl.Enabled = enabled)
        End Sub

        Public Sub UpdateComponentBackColor(ByVal ctrl As Control, ByVal color As Color)
            UIThreadInvoke(ctrl, Sub() ctrl.BackColor = color)
        End Sub

        Public Sub UpdateComponentCheckBoxChecked(ByVal box As CheckBox, ByVal checked As Boolean)
            UIThreadInvoke(box, Sub() box.Checked = checked)
        End Sub

        Public Sub UpdateFormProgressBarValue(ByVal bar As ProgressBar, ByVal value As Integer)
            UIThreadInvoke(bar, Sub() bar.Value = Math.Max(bar.Minimum, Math.Min(bar.Maximum, value)))
        End Sub

        ''' <summary>
        ''' Lowers the form's opacity to nothing in steps, on the form's thread.
        ''' </summary>
        Public Sub UpdateComponentOpacityFadeOut(ByVal form As Form)
            For opacity As Integer = 90 To 0 Step -10
                Dim value As Double = opacity / 100.0R
                UIThreadInvoke(form, Sub()
                                         form.Opacity = value
                                         form.Refresh()
                                     End Sub)
                Thread.Sleep(30)
            Next
        End Sub

        Public Sub UpdateDataGridViewCellItem(ByVal cell As DataGridViewCell, ByVal value As Object)
            UIThreadInvoke(cell.DataGridView, Sub() cell.Value = value)
        End Sub

        Public Sub UpdateDataGridViewCellItemTooltip(ByVal cell As DataGridViewCell, ByVal text As String)
            UIThreadInvoke(cell.DataGridView, Sub() cell.ToolTipText = text)
        End Sub

        Public Sub UpdateListViewItemBackgroundColor(ByVal list As ListView, ByVal item As ListViewItem, ByVal color As Color, ByVal ensureVisible As Boolean)
            UIThreadInvoke(list, Sub()
                                     item.BackColor = color
                                     If ensureVisible Then item.EnsureVisible()
                                 End Sub)
        End Sub

        Public Sub UpdateListViewUnselectAll(ByVal list As ListView)
            UIThreadInvoke(list, Sub() list.SelectedItems.Clear())
        End Sub

        <DllImport("user32.dll", CharSet:=CharSet.Unicode, SetLastError:=True)> _
        Private Shared Function LoadCursorFromFile(ByVal fileName As String) As IntPtr
        End Function

        ''' <summary>
        ''' Shows the animated 24-7 busy cursor (appstar3.ani in the install folder), or the plain
        ''' wait cursor where it cannot be loaded.
        ''' </summary>
        Public Sub InitBusyCursor()
            Dim cursorFile As String = Path.Combine(CV247Constants.OBLETRA_INSTALL_FOLDER, CV247Constants.BYSY_CURSOR_FILE)
            Try
                If File.Exists(cursorFile) Then
                    Dim handle As IntPtr = LoadCursorFromFile(cursorFile)
                    If handle <> IntPtr.Zero Then _busyCursor = New Cursor(handle)
                End If
            Catch ex As Exception
                Log("Busy cursor not loaded: " & ex.Message)
            End Try
            Cursor.Current = If(_busyCursor, Cursors.WaitCursor)
        End Sub

#End Region

#Region "Folders and files"

        ''' <summary>
        ''' Where the capture engine and the DVR exchange their XML files.
        ''' </summary>
        Public Function GetALROTIAFileWatchDirectory() As DirectoryInfo
            Return New DirectoryInfo(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), CV247Constants.OBLETRA_CAPTURE_XML_TEMP_FOLDER))
        End Function

        ''' <summary>
        ''' The 24-7 file watch folder under the install folder, where copies are kept.
        ''' </summary>
        Public Function GetCV247FileWatchDirectory() As DirectoryInfo
            Return New DirectoryInfo(Path.Combine(CV247Constants.OBLETRA_INSTALL_FOLDER, "FileWatch"))
        End Function

        Public Function GetDVRServiceLogDirectoryInfo() As DirectoryInfo
            Return New DirectoryInfo(CV247Constants.OBLETRA_LOG_FOLDER)
        End Function

        Public Function GetDVRServiceIPCLogDirectoryInfo() As DirectoryInfo
            Return New DirectoryInfo(CV247Constants.OBLETRA_LOG_FOLDER2)
        End Function

        ''' <summary>
        ''' The action queue file of a tuner, e.g. "T2_action.xml".
        ''' </summary>
        Public Function GetWatchXMLQueueDVRAction(ByVal folder As String, ByVal tunerFriendlyID As Integer) As FileInfo
            Return New FileInfo(Path.Combine(folder, "T" & tunerFriendlyID.ToString() & "_action.xml"))
        End Function

        Public Function GetTunerScanDVBTProgressFile(ByVal folder As String, ByVal tunerFriendlyID As Integer) As FileInfo
            Return New FileInfo(Path.Combine(folder, "T" & tunerFriendlyID.ToString() & "_ScanDVBTProgress.xml"))
        End Function

        Public Function GetFullPathToCaptureXmlFile(ByVal captureDirectory As DirectoryInfo) As FileInfo
            Return New FileInfo(Path.Combine(captureDirectory.FullName, CV247Constants.RECORDED_VIDEO_XML_FILE))
        End Function

        Public Function GetFullPathToCaptureXmlFile(ByVal captureDirectory As String) As FileInfo
            Return GetFullPathToCaptureXmlFile(New DirectoryInfo(captureDirectory))
        End Function

        ''' <summary>
        ''' config.xml in the given folder, or in the install folder when none is given.
        ''' </summary>
        Public Function GetFullPathToCV247ConfigFile(ByVal folder As DirectoryInfo) As FileInfo
            Dim root As String = If(folder Is Nothing, CV247Constants.OBLETRA_INSTALL_FOLDER, folder.FullName)
            Return New FileInfo(Path.Combine(root, CV247Constants.CV_247_CONFIG_XML_FILE))
        End Function

        Public Sub CreateDirectory(ByVal folder As DirectoryInfo)
            If Not folder.Exists Then folder.Create()
        End Sub

        Public Sub CreateDirectory(ByVal folder As String)
            CreateDirectory(New DirectoryInfo(folder))
        End Sub

        ''' <summary>
        ''' The part of a path below its root: "D:\TalmeNexT1\HD\" gives "TalmeNexT1\HD\".
        ''' </summary>
        Public Function StripRootPortionOfPath(ByVal folder As DirectoryInfo) As String
            Dim root As String = Path.GetPathRoot(folder.FullName)
            Return folder.FullName.Substring(root.Length)
        End Function

        Public Function IsLogFileSizeTooBig(ByVal logFileName As String) As Boolean
            Dim logFile As New FileInfo(logFileName)
            Return logFile.Exists AndAlso logFile.Length > MAX_LOG_FILE_SIZE
        End Function

        ''' <summary>
        ''' Deletes the 24-7 log files not written to for a month.
        ''' </summary>
        Public Sub DetectAndRemoveLogFiles_247()
            Dim folder As New DirectoryInfo(CV247Constants.OBLETRA_LOG_FOLDER)
            If Not folder.Exists Then Return
            For Each logFile As FileInfo In folder.GetFiles("*.*", SearchOption.AllDirectories)
                If logFile.LastWriteTime < DateTime.Now.AddDays(-LOG_FILE_KEEP_DAYS) Then
                    Try
                        logFile.Delete()
                    Catch ex As IOException
                        Log("Cannot delete " & logFile.FullName & ": " & ex.Message)
                    End Try
                End If
            Next
        End Sub

        ''' <summary>
        ''' Deletes a capture file with every file beside it of the same name (index, subtitle and
        ''' metadata files).
        ''' </summary>
        Public Sub DeleteCapturedFileSet(ByVal captureFile As FileInfo)
            If captureFile Is Nothing OrElse Not captureFile.Directory.Exists Then Return
            Dim baseName As String = Path.GetFileNameWithoutExtension(captureFile.Name)
            For Each companion As FileInfo In captureFile.Directory.GetFiles(baseName & ".*")
                Try
                    companion.Delete()
                    Log("Deleted " & companion.FullName)
                Catch ex As IOException
                    Log("Cannot delete " & companion.FullName & ": " & ex.Message)
                End Try
            Next
        End Sub

        ''' <summary>
        ''' True when the file is missing or is not well-formed XML.
        ''' </summary>
        Public Function CheckCorruptedXmlTunerRecording(ByVal xmlFile As FileInfo) As Boolean
            If Not File.Exists(xmlFile.FullName) Then Return True
            Try
                Dim doc As New XmlDocument()
                doc.Load(xmlFile.FullName)
                Return doc.DocumentElement Is Nothing
            Catch ex As XmlException
                Log("Corrupted " & xmlFile.FullName & ": " & ex.Message)
                Return True
            End Try
        End Function

        ''' <summary>
        ''' Serialises the object as the given type into the file, replacing it.
        ''' </summary>
        Public Sub WriteXmlObject(ByVal xmlFile As FileInfo, ByVal value As Object, ByVal type As Type)
            If Not xmlFile.Directory.Exists Then xmlFile.Directory.Create()
            Dim serializer As New XmlSerializer(type)
            Using writer As New StreamWriter(xmlFile.FullName, False, System.Text.Encoding.UTF8)
                serializer.Serialize(writer, value)
            End Using
        End Sub

        Public Function ReadXmlDVRScanDVBTProgress(ByVal tunerFriendlyID As Integer) As XmlDVRScanDVBTProgress
            Dim progressFile As FileInfo = GetTunerScanDVBTProgressFile(GetALROTIAFileWatchDirectory().FullName, tunerFriendlyID)
            If Not progressFile.Exists Then Return New XmlDVRScanDVBTProgress()
            Dim serializer As New XmlSerializer(GetType(XmlDVRScanDVBTProgress))
            Using reader As New StreamReader(progressFile.FullName)
                Return DirectCast(serializer.Deserialize(reader), XmlDVRScanDVBTProgress)
            End Using
        End Function

        Public Sub WriteXmlDVRScanDVBTProgress(ByVal tunerFriendlyID As Integer, ByVal progress As XmlDVRScanDVBTProgress)
            WriteXmlObject(GetTunerScanDVBTProgressFile(GetALROTIAFileWatchDirectory().FullName, tunerFriendlyID), progress, GetType(XmlDVRScanDVBTProgress))
        End Sub

#End Region

#Region "Tuner capture folders and disk space"

        Private Shared ReadOnly TunerRecordDirs As String() = {CV247Constants.TUNER1_REC_DIR, CV247Constants.TUNER2_REC_DIR, CV247Constants.TUNER3_REC_DIR, CV247Constants.TUNER4_REC_DIR, CV247Constants.TUNER5_REC_DIR, CV247Constants.TUNER6_REC_DIR}
        Private Shared ReadOnly TunerRecordDirsHD As String() = {CV247Constants.TUNER1_REC_DIR_HD, CV247Constants.TUNER2_REC_DIR_HD, CV247Constants.TUNER3_REC_DIR_HD, CV247Constants.TUNER4_REC_DIR_HD, CV247Constants.TUNER5_REC_DIR_HD, CV247Constants.TUNER6_REC_DIR_HD}

        Private Function GetTunerRecordDir(ByVal tunerFriendlyID As Integer, ByVal hd As Boolean) As String
            If tunerFriendlyID < 1 OrElse tunerFriendlyID > TunerRecordDirs.Length Then
                Throw New ArgumentOutOfRangeException("tunerFriendlyID", tunerFriendlyID, "Tuners are numbered 1 to " & TunerRecordDirs.Length.ToString() & ".")
            End If
            Return If(hd, TunerRecordDirsHD, TunerRecordDirs)(tunerFriendlyID - 1)
        End Function

        Private Function IsHDEnabled() As Boolean
            Return ReadCV247RegistryFlag(CV247Constants.CV_247_REG_ENABLE_HD, False)
        End Function

        ''' <summary>
        ''' The SD and the HD capture folder of a tuner.
        ''' </summary>
        Public Function GetCaptureDirectoryList_All(ByVal tunerFriendlyID As Integer) As List(Of DirectoryInfo)
            Return New List(Of DirectoryInfo) From {New DirectoryInfo(GetTunerRecordDir(tunerFriendlyID, False)), New DirectoryInfo(GetTunerRecordDir(tunerFriendlyID, True))}
        End Function

        ''' <summary>
        ''' The folder a tuner records into now (HD when EnableHD is set) as seen through the
        ''' given UNC host root ("\\host"), whose shares are named as the folders; True when it exists.
        ''' </summary>
        Public Function GetCaptureDirectory_Actual(ByVal tunerFriendlyID As Integer, ByVal uncRoot As String, ByRef captureDirectory As DirectoryInfo) As Boolean
            Dim localDir As New DirectoryInfo(GetTunerRecordDir(tunerFriendlyID, IsHDEnabled()))
            captureDirectory = New DirectoryInfo(Path.Combine(uncRoot, StripRootPortionOfPath(localDir)))
            Return captureDirectory.Exists
        End Function

        Public Function Get247CaptureDriveRootPathBytunerFriendlyID(ByVal tunerFriendlyID As Integer) As String
            Return Path.GetPathRoot(Path.GetFullPath(GetTunerRecordDir(tunerFriendlyID, False)))
        End Function

        ''' <summary>
        ''' True when the first tunerCount tuners all record onto one drive.
        ''' </summary>
        Public Function AllTunersRecordingToSameDrive(ByVal tunerCount As Integer) As Boolean
            Dim firstRoot As String = Get247CaptureDriveRootPathBytunerFriendlyID(1)
            For id As Integer = 2 To tunerCount
                If Not String.Equals(Get247CaptureDriveRootPathBytunerFriendlyID(id), firstRoot, StringComparison.OrdinalIgnoreCase) Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' A tuner's drive is healthy when it is ready and its capture folder can be written.
        ''' </summary>
        Public Function IsHealthHardDrive(ByVal tunerFriendlyID As Integer) As Boolean
            Try
                Dim drive As New DriveInfo(Get247CaptureDriveRootPathBytunerFriendlyID(tunerFriendlyID))
                If Not drive.IsReady Then Return False
                Dim folder As New DirectoryInfo(GetTunerRecordDir(tunerFriendlyID, IsHDEnabled()))
                CreateDirectory(folder)
                Dim probe As String = Path.Combine(folder.FullName, "~health.tmp")
                File.WriteAllText(probe, String.Empty)
                File.Delete(probe)
                Return True
            Catch ex As Exception
                Log("Hard drive of tuner " & tunerFriendlyID.ToString() & " failed: " & ex.Message)
                Return False
            End Try
        End Function

        Public Function GetHardDriveFreeSpace(ByVal path As String) As ULong
            Return CULng(New DriveInfo(System.IO.Path.GetPathRoot(System.IO.Path.GetFullPath(path))).AvailableFreeSpace)
        End Function

        Public Function GetHardDriveFreeSpaceInMB(ByVal path As String) As ULong
            Return GetHardDriveFreeSpace(path) \ (1024UL * 1024UL)
        End Function

        Public Function GetHardDriveTotalSize(ByVal path As String) As ULong
            Return CULng(New DriveInfo(System.IO.Path.GetPathRoot(System.IO.Path.GetFullPath(path))).TotalSize)
        End Function

        ''' <summary>
        ''' A byte count in the largest unit that keeps it at 1 or more, e.g. 1610612736 gives
        ''' "1.5 GB".
        ''' </summary>
        Public Function GetFormattedHDSpace(ByVal bytes As ULong) As String
            Dim units As String() = {"bytes", "KB", "MB", "GB", "TB"}
            Dim value As Double = bytes
            Dim unit As Integer = 0
            While value >= 1024 AndAlso unit < units.Length - 1
                value /= 1024
                unit += 1
            End While
            Return value.ToString("0.##", CultureInfo.InvariantCulture) & " " & units(unit)
        End Function

        ''' <summary>
        ''' True when the DVR capture folder setting points into a Windows temp folder.
        ''' </summary>
        Public Function IsDVRCapturePathRegistryInWindowsTemp() As Boolean
            Dim capturePath As String = CStr(ReadCV247RegistryValue("CaptureFolder", String.Empty))
            If capturePath = String.Empty Then Return False
            Dim tempPaths As String() = {Path.GetTempPath(), CV247Constants.LOCAL_SYSTEM_TEMP_FOLDER}
            For Each tempPath As String In tempPaths
                If capturePath.StartsWith(tempPath.TrimEnd("\"c, "/"c), StringComparison.OrdinalIgnoreCase) Then Return True
            Next
            Return False
        End Function

#End Region

#Region "Live streaming"

        ''' <summary>
        ''' The smooth streaming player page the 24-7 host serves for a tuner.
        ''' </summary>
        Public Function GetTunerSmoothStreamingPlayerHomePage(ByVal tunerFriendlyID As Integer, ByVal ip4Address As String) As String
            Return String.Format("http://{0}/T{1}/player.html", ip4Address, tunerFriendlyID)
        End Function

        Public Function GetTunerSmoothStreamingSource(ByVal tunerFriendlyID As Integer, ByVal ip4Address As String) As String
            Return String.Format("http://{0}/T{1}/T{1}.isml/manifest", ip4Address, tunerFriendlyID)
        End Function

#End Region

    End Class
End Namespace
