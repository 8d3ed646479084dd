Friend Class SubtitleManagerController
    Implements IDisposable
    ''' <summary>
    ''' Both lookups open this key under LocalMachine read-only, while SetEditorFileEnableStatus
    ''' opens it with CreateSubKey, which also creates the key if it is missing.
    ''' </summary>
    Private Const EDITOR_REG_KEY_NAME As String = "SOFTWARE\ElvaRia\ElvaRia Subtitle"
    Private Const EDITOR_REG_PATH As String = "Path"
    Private Const EDITOR_REG_ENABLED As String = "Enabled"
    ''' <summary>
    ''' GetEditorFilePathFromDefault joins this name to the entry assembly's directory.
    ''' </summary>
    Private Const DEFAULT_EXE_NAME As String = "ElvaRia Subtitle Creator.exe"
    ''' <summary>
    ''' Matched by plain string equality against the GuidAttribute text, so the case and format must
    ''' match the attribute exactly.
    ''' </summary>
    Private Const DEFAULT_ASSEMBLY_GUID As String = "e8abdd0d-59a3-40e5-bcab-5e33af4144d2"

    ''' <summary>
    ''' Set True only by a lookup that confirmed the file exists on disk.
    ''' </summary>
    Private blExist As Boolean = False
    Private blEnabled As Boolean = False
    ''' <summary>
    ''' Starts empty and is only ever given non-empty paths, so the Length checks in the
    ''' StartProcess overloads cannot meet Nothing.
    ''' </summary>
    Private strEditorFilePath As String = String.Empty
    ''' <summary>
    ''' Untyped list, so StopProcesses casts each item back to Process. Entries are removed only by
    ''' StopProcesses or Dispose.
    ''' </summary>
    Private cntLstEditorProce As New ArrayList
    ''' <summary>
    ''' Both events pass the message text as e.
    ''' </summary>
    Friend Delegate Sub OsNotSupportsEventHandler(ByVal sender As Object, ByVal e As Object)
    Friend Delegate Sub FrameworkNotSupportsEventHandler(ByVal sender As Object, ByVal e As Object)
    Friend Event OsNotSupports As OsNotSupportsEventHandler
    Friend Event FrameworkNotSupports As FrameworkNotSupportsEventHandler

    Friend ReadOnly Property EnvironmentSuitable() As Boolean
        Get
            ' Not cached, so each read repeats the OS check, including any message box and event.
            Return EnvironmentIsSuitable()
        End Get
    End Property

    Friend ReadOnly Property Exist() As Boolean
        Get
            Return blExist
        End Get
    End Property

    ''' <summary>
    ''' Reads the state found at construction or last set. Setting it also writes the registry value.
    ''' </summary>
    Friend Property Enabled() As Boolean
        Get
            ' Holds the cached value and does not reread the registry.
            Return blEnabled
        End Get
        Set(ByVal blValue As Boolean)
            blEnabled = blValue
            ' The field changes first, so if the registry write fails it is logged and the
            ' property still reports the new value.
            SetEditorFileEnableStatus(blValue)
        End Set
    End Property

    Public Sub New()
        ' Exceptions from the lookups are logged rather than thrown, so construction succeeds even
        ' when no editor is found.
        Initialize()
    End Sub

#Region " Private "

    Private Sub Initialize()
        Try
            ' Order matters: the registry only wins when its path exists and its flag is on.
            ' Otherwise the default location gets a chance to overwrite the path.
            If InitializeFromRegistry() Then Return
            If InitializeFromDefault() Then Return
            ' The scan's result is ignored here. On failure it leaves the fields as the earlier
            ' steps set them.
            InitializeFromAssembly()
        Catch lpHdlEx As System.Threading.ThreadAbortException
            ' Thread aborts are rethrown so the general handler below does not swallow them. The
            ' same pattern recurs in the other methods.
            Throw lpHdlEx
        Catch lpHdlEx As Exception
            ' After a failure the object keeps whatever path and flags were set before the
            ' exception.
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, "An error occurred while initializing subtitle editor controller.", "{75C95D8C-9F29-4acb-9BEA-ECA36A9A853D}")
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the registry path names an existing file and the registry enabled
    ''' flag is on.
    ''' </summary>
    Private Function InitializeFromRegistry() As Boolean
        Dim strEditorFilePathFromRegistry As String = String.Empty
        Try
            ' Get editor file path from registry.
            strEditorFilePathFromRegistry = GetEditorFilePathFromRegistry()
            ' GetEditorFilePathFromRegistry has already made the path absolute, so File.Exists
            ' checks the resolved location.
            If strEditorFilePathFromRegistry IsNot Nothing AndAlso strEditorFilePathFromRegistry.Length > 0 AndAlso System.IO.File.Exists(strEditorFilePathFromRegistry) Then
                blExist = True
                ' Set before the enabled check, so a disabled entry still leaves Exist True and
                ' this path in place when the method returns False.
                strEditorFilePath = strEditorFilePathFromRegistry

                ' Check if editor program is enabled in registry.
                If EditorEnabledInRegistry() Then
                    blEnabled = True
                    Return True
                End If
            End If

            ' False tells Initialize to try the default location next.
            Return False
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, Nothing, "{4D8FA0AA-5000-4905-96BA-F10176A42D8A}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' No registry flag is consulted here, so a file found beside the entry assembly is always
    ''' treated as enabled.
    ''' </summary>
    Private Function InitializeFromDefault() As Boolean
        Dim strEditorFilePathFromDefault As String = String.Empty
        Try
            ' Get editor file path from default directory.
            strEditorFilePathFromDefault = GetEditorFilePathFromDefault()
            ' An empty result from GetEditorFilePathFromDefault means the entry assembly could not
            ' be located.
            If strEditorFilePathFromDefault IsNot Nothing AndAlso strEditorFilePathFromDefault.Length > 0 AndAlso System.IO.File.Exists(strEditorFilePathFromDefault) Then
                blExist = True
                blEnabled = True
                strEditorFilePath = strEditorFilePathFromDefault
                Return True
            End If
            Return False
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, Nothing, "{222C2100-2CA9-41a4-80A6-15B275368B4C}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Scans the startup directory as a last resort, and any file it accepts is marked enabled.
    ''' </summary>
    Private Function InitializeFromAssembly() As Boolean
        Dim strEditorFilePathFromAssembly As String = String.Empty
        Try
            ' Get editor file path from ElvaRia products assembly.
            strEditorFilePathFromAssembly = GetEditorFilePathFromGuid()
            ' An empty result means no executable in the directory carried the matching Guid.
            If Not String.IsNullOrEmpty(strEditorFilePathFromAssembly) AndAlso System.IO.File.Exists(strEditorFilePathFromAssembly) Then
                blExist = True
                blEnabled = True
                strEditorFilePath = strEditorFilePathFromAssembly
                Return True
            End If
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, Nothing, "{7B618EC2-51F7-4139-903D-524065CB52BC}")
        End Try
        Return False
    End Function

#End Region

#Region " IDisposable Methods "

    ''' <summary>
    ''' Releases process handles only and does not kill the editor processes; call StopProcesses
    ''' first to end them.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(ByVal disposing As Boolean).
        Dispose(True)
        ' The class has no finalizer, but the call keeps the usual disposal pattern intact.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Only managed Process objects are held, so nothing is done when disposing is False.
    ''' </summary>
    Protected Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            For Each hdlProcess As System.Diagnostics.Process In cntLstEditorProce
                ' Process.Start(String) can return Nothing when no new process is started, so null
                ' entries may be in the list.
                If hdlProcess IsNot Nothing Then hdlProcess.Dispose()
            Next
            ' Cleared after disposing so a second Dispose call finds nothing to release.
            cntLstEditorProce.Clear()
        End If
    End Sub

#End Region

#Region " Public Methods "

    ''' <summary>
    ''' Start editor program process.
    ''' </summary>
    Private Sub StartProcess()
        ' Launches the editor with no arguments.
        Dim hdlProcess As System.Diagnostics.Process = Nothing
        Try
            ' Start new process if editor program file path is not empty.
            If strEditorFilePath.Length > 0 Then
                ' A Nothing result is still added to the list, and the null checks in
                ' StopProcesses and Dispose allow for it.
                hdlProcess = Process.Start(strEditorFilePath)
                cntLstEditorProce.Add(hdlProcess)
            End If
        Catch lpHdlEx As System.Threading.ThreadAbortException
            Throw lpHdlEx
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, "Error occurred while starting up editor process.", "{17994591-79A5-419e-A591-777001AE9D60}")
        End Try
    End Sub

    ''' <summary>
    ''' Start editor program process by file ID.
    ''' </summary>
    ''' <param name="intFileId">file id.</param>
    Friend Sub StartProcess(ByVal intFileId As Integer)
        ' Opens the editor on a file ID passed with the -c switch.
        Dim strCommand As String = String.Empty
        Dim hdlProcess As System.Diagnostics.Process = Nothing
        Dim hdlStartInfo As System.Diagnostics.ProcessStartInfo = Nothing
        Try
            ' Start new process if editor program file path is not empty.
            If strEditorFilePath.Length > 0 Then
                ' Construct command arguments.
                strCommand = "-c {0} "
                ' For intFileId 42 the arguments become "-c 42 ", trailing space included.
                strCommand = String.Format(strCommand, intFileId)

                ' Setup process start information.
                hdlStartInfo = New ProcessStartInfo
                hdlStartInfo.FileName = strEditorFilePath
                hdlStartInfo.Arguments = strCommand

                ' Start new process.
                hdlProcess = New Process
                hdlProcess.StartInfo = hdlStartInfo
                ' If the executable has gone missing since lookup, Start throws, the error is
                ' logged with the file ID, and nothing is added to the list.
                hdlProcess.Start()
                cntLstEditorProce.Add(hdlProcess)
            End If
        Catch lpHdlEx As System.Threading.ThreadAbortException
            Throw lpHdlEx
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, "Error occurred while starting up editor process." & vbCrLf & "File ID: " & CStr(intFileId), "{6DC28C40-A80C-446e-B359-9F9182997D8D}")
        End Try
    End Sub

    ''' <summary>
    ''' Passes a base URL and a chapter checksum with the -clk switch.
    ''' </summary>
    Friend Sub StartProcess(ByVal clkBaseUrl As String, ByVal clkChapterChecksum As String)
        Dim strCommand As String = String.Empty
        Dim hdlProcess As System.Diagnostics.Process = Nothing
        Dim hdlStartInfo As System.Diagnostics.ProcessStartInfo = Nothing
        Try
            ' Start new process if editor program file path is not empty.
            If strEditorFilePath.Length > 0 Then
                ' Setup arguments.
                strCommand = "-clk ""{0}"" {1} "
                ' For ("C:\work", "ab12") this gives -clk "C:\work" ab12 with a trailing space.
                ' Only the URL is quoted, so the checksum arrives as one argument only if it has
                ' no spaces.
                strCommand = String.Format(strCommand, clkBaseUrl, clkChapterChecksum)

                ' Setup process start information.
                hdlStartInfo = New ProcessStartInfo
                hdlStartInfo.FileName = strEditorFilePath
                hdlStartInfo.Arguments = strCommand

                ' Start new process.
                hdlProcess = New Process
                hdlProcess.StartInfo = hdlStartInfo
                hdlProcess.Start()
                ' Added only after Start succeeds, so the list never holds an unstarted Process
                ' from this overload.
                cntLstEditorProce.Add(hdlProcess)
            End If
        Catch lpHdlEx As System.Threading.ThreadAbortException
            Throw lpHdlEx
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, "Error occurred while starting up editor process for working folder video." & vbCrLf & "Chapter Checksum: " & clkChapterChecksum, "{87EA3A4E-C7D6-4918-BA7F-9ABDF3E316B9}")
        End Try
    End Sub

    ''' <summary>
    ''' Passes a chapter ID and a video file path with the -v switch.
    ''' </summary>
    Friend Sub StartProcess(ByVal chapterId As Integer, ByVal videoFilePath As String)
        Dim strCommand As String = String.Empty
        Dim hdlProcess As System.Diagnostics.Process = Nothing
        Dim hdlStartInfo As System.Diagnostics.ProcessStartInfo = Nothing
        Try
            If strEditorFilePath.Length > 0 Then
                ' Construct command arguments.
                strCommand = "-v {0} ""{1}"""
                ' For chapterId 7 and path C:\v\a.mp4 this gives -v 7 "C:\v\a.mp4". The path is
                ' quoted so spaces in it stay within one argument.
                strCommand = String.Format(strCommand, chapterId, videoFilePath)

                ' Setup process start information.
                hdlStartInfo = New ProcessStartInfo
                hdlStartInfo.FileName = strEditorFilePath
                hdlStartInfo.Arguments = strCommand

                ' Start new process.
                hdlProcess = New Process
                hdlProcess.StartInfo = hdlStartInfo
                hdlProcess.Start()
                cntLstEditorProce.Add(hdlProcess)
            End If
        Catch lpHdlEx As System.Threading.ThreadAbortException
            Throw lpHdlEx
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, String.Format("Error occurred while starting up subtitle editor process for library video that does not have binary data available. Chapter ID: {0}; Chapter File Path: {1}", chapterId, videoFilePath), "{9A716A75-D7B2-4542-B743-A9F2706596B9}")
        End Try
    End Sub

    ''' <summary>
    ''' Walks the list by index. A successfully handled entry is removed, so the same index then
    ''' points at the next one. An entry that fails is logged, the index moves past it, and it stays
    ''' in the list for Dispose.
    ''' </summary>
    Friend Sub StopProcesses()
        Dim hdlProcess As System.Diagnostics.Process = Nothing
        Dim intCount As Integer = 0
        Try
            While intCount < cntLstEditorProce.Count
                hdlProcess = Nothing
                Try
                    ' Null entries pass the cast and are removed without a kill.
                    hdlProcess = DirectCast(cntLstEditorProce.Item(intCount), System.Diagnostics.Process)
                    ' If process is started, then kill it.
                    If EditorStarted(hdlProcess) Then
                        hdlProcess.Kill()
                        ' With no timeout this blocks until the process has ended, so the handle
                        ' is disposed only after exit.
                        hdlProcess.WaitForExit()
                    End If
                    ' Remove matches the first equal item, which here is the same object at the
                    ' current index.
                    cntLstEditorProce.Remove(hdlProcess)
                    If hdlProcess IsNot Nothing Then hdlProcess.Dispose()
                Catch lpHdlEx As System.Threading.ThreadAbortException
                    Throw lpHdlEx
                Catch lpHdlEx As Exception
                    FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, "Error occurred while stopping process.", "{E3329D20-FD16-4757-985C-8E600E8EFCF1}")
                    ' Each pass either shrinks the list or advances the index, so the loop always
                    ' ends.
                    intCount += 1
                End Try
            End While
        Catch lpHdlEx As System.Threading.ThreadAbortException
            Throw lpHdlEx
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, "Error occurred while stopping processes.", "{640AA3B1-5079-4302-B5A3-4B4F1292810E}")
        End Try
    End Sub

#End Region

#Region " Helper Methods "

    ''' <summary>
    ''' The parameter hides the field of the same name; the Enabled setter updates the field.
    ''' </summary>
    Private Sub SetEditorFileEnableStatus(ByVal blEnabled As Boolean)
        ' Writes the Enabled value as an Integer, 1 or 0, to the key under LocalMachine. Writing
        ' there usually needs administrative rights, and a refusal is logged, not thrown.
        Dim hdlSubKey As Microsoft.Win32.RegistryKey = Nothing
        Try
            hdlSubKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(EDITOR_REG_KEY_NAME)
            If hdlSubKey IsNot Nothing Then
                If blEnabled Then
                    hdlSubKey.SetValue(EDITOR_REG_ENABLED, 1)
                Else
                    hdlSubKey.SetValue(EDITOR_REG_ENABLED, 0)
                End If
            End If
        Catch lpHdlEx As System.Threading.ThreadAbortException
            Throw lpHdlEx
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, "Error occurred while setting subtitle editor enabled status.", "{F500A8A2-0216-40e9-BF16-2236A089496E}")
        Finally
            ' Closed in Finally so the key handle is released even when SetValue fails.
            If hdlSubKey IsNot Nothing Then hdlSubKey.Close()
        End Try
    End Sub

    Private Function EnvironmentIsSuitable() As Boolean
        ' Starts True, and only a failed OS check or an exception makes it False.
        Dim blEnvironment As Boolean = True
        Try
            If Not Check247ManagerOperatingSystemRequirements() Then
                blEnvironment = False
            End If
            Return blEnvironment
        Catch lpHdlEx As System.Threading.ThreadAbortException
            Throw lpHdlEx
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, "Error occurred while checking whether environment is suitable or not.", "{B7D1851A-78FF-4e78-88BC-F93F3FA3C28F}")
            ' An error during the check counts as unsuitable.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Get editor program path.
    ''' </summary>
    ''' <returns>Editor program path.</returns>
    Private Function GetEditorFilePathFromRegistry() As String
        ' Returns the registry Path value as a full path, or an empty string when the key or value
        ' is missing or unreadable.
        Dim strEditorFilePath As String = String.Empty
        Dim hdlSubKey As Microsoft.Win32.RegistryKey = Nothing
        Dim fiEditor As System.IO.FileInfo = Nothing
        Try
            ' Get editor program path.
            hdlSubKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(EDITOR_REG_KEY_NAME, False)
            If hdlSubKey IsNot Nothing Then
                ' The empty default covers a missing value. A value that cannot convert to String
                ' throws, is logged, and yields an empty result.
                strEditorFilePath = CType(hdlSubKey.GetValue(EDITOR_REG_PATH, String.Empty), String)
                If strEditorFilePath.Length > 0 Then
                    ' Construct FileInfo for editor program.
                    fiEditor = New System.IO.FileInfo(strEditorFilePath)
                    ' FullName resolves a relative registry path against the current directory,
                    ' for example "editor.exe" run from C:\app becomes C:\app\editor.exe.
                    strEditorFilePath = fiEditor.FullName
                End If
            End If
            Return strEditorFilePath
        Catch lpHdlEx As System.Threading.ThreadAbortException
            Throw lpHdlEx
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, "Error occurred while getting editor program path.", "{59B7181A-D9BD-4faf-9835-A643F056B77A}")
            Return String.Empty
        Finally
            If hdlSubKey IsNot Nothing Then hdlSubKey.Close()
        End Try
    End Function

    ''' <summary>
    ''' Get editor program path from default location.
    ''' </summary>
    ''' <returns>default editor program path.</returns>
    Private Function GetEditorFilePathFromDefault() As String
        Dim strEditorFilePath As String = String.Empty
        Try
            ' GetEntryAssembly is Nothing when the process was started from unmanaged code. The
            ' resulting exception is logged and an empty string is returned.
            Return System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetEntryAssembly.Location), DEFAULT_EXE_NAME)
        Catch lpHdlEx As System.Threading.ThreadAbortException
            Throw lpHdlEx
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, Nothing, "{0431A7CB-5C58-4bb8-B8A2-541E95958090}")
            Return String.Empty
        End Try
    End Function

    Private Function GetEditorFilePathFromGuid() As String
        ' Starts at 0, so the first matching assembly is accepted even with version 0.0.0.0.
        Dim dbByCurrentVersionNumber As Double = 0
        Dim strExePath As String = String.Empty
        Try
            ' Scans Application.StartupPath, which can differ from the entry assembly directory
            ' used by the default lookup.
            Dim dibApplicationDirectory As New System.IO.DirectoryInfo(Application.StartupPath)
            ' Find all executable files in application directory.
            For Each hdlFileInfo As System.IO.FileInfo In dibApplicationDirectory.GetFiles("*.exe")
                Dim dbByVersionNumber As Double = 0
                Dim objAttributes() As Object = Nothing
                Dim hdlAssembly As System.Reflection.Assembly = Nothing
                Try
                    ' These two executables are skipped by exact, case-sensitive name before any
                    ' load is attempted.
                    If hdlFileInfo.Name = "ffmpeg.exe" OrElse hdlFileInfo.Name = "ffprobe.exe" Then
                        Continue For
                    End If
                    ' LoadFile loads each candidate into this process, and it stays loaded. A
                    ' native executable throws here, is logged, and the scan moves on.
                    hdlAssembly = System.Reflection.Assembly.LoadFile(hdlFileInfo.FullName)
                    objAttributes = hdlAssembly.GetCustomAttributes(GetType(System.Runtime.InteropServices.GuidAttribute), False)
                    ' Only the first GuidAttribute is compared.
                    If objAttributes.Length > 0 AndAlso (DirectCast(objAttributes(0), System.Runtime.InteropServices.GuidAttribute)).Value = DEFAULT_ASSEMBLY_GUID Then
                        dbByVersionNumber = GetVersionNumber(hdlAssembly.GetName.Version)

                        If dbByVersionNumber >= dbByCurrentVersionNumber Then
                            strExePath = hdlFileInfo.FullName
                            dbByCurrentVersionNumber = dbByVersionNumber
                        End If
                    End If
                Catch lpHdlEx As Exception
                    FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, Nothing, "{65C1CDB5-40D9-4100-8EA4-62CBB71EAC1C}")
                End Try
            Next
            ' Stays empty when no file matched, which InitializeFromAssembly treats as not found.
            Return strExePath
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, Nothing, "{6AB1071E-27ED-4050-8E98-47C28D0FBAAA}")
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Check whether or not editor program is enabled in registry.
    ''' </summary>
    ''' <returns>True if editor program is enabled in registry; false otherwise.</returns>
    Private Function EditorEnabledInRegistry() As Boolean
        ' Returns True when the key exists and its Enabled value is positive. A missing value
        ' defaults to 1 and counts as enabled, a missing key gives False, and a value that cannot
        ' convert to Integer is logged and gives False.
        Dim blEnabled As Boolean = False
        Dim hdlSubKey As Microsoft.Win32.RegistryKey = Nothing
        Try
            hdlSubKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(EDITOR_REG_KEY_NAME, False)
            ' A stored string such as "1" converts and passes, while 0 or any negative number
            ' fails.
            If hdlSubKey IsNot Nothing AndAlso CType(hdlSubKey.GetValue(EDITOR_REG_ENABLED, 1), Integer) > 0 Then
                blEnabled = True
            End If
            Return blEnabled
        Catch lpHdlEx As System.Threading.ThreadAbortException
            Throw lpHdlEx
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, "Error occurred while checking whether subtitle editor is enabled.", "{33572E4C-D21B-4cda-8B4C-9046F4191252}")
            Return False
        Finally
            If hdlSubKey IsNot Nothing Then hdlSubKey.Close()
        End Try
    End Function

    ''' <summary>
    ''' Check whether or not the specified editor program process has been started.
    ''' </summary>
    ''' <param name="lpHdlEditorProc">Editor program process object.</param>
    ''' <returns>True if program has been started; false otherwise.</returns>
    Private Function EditorStarted(ByVal lpHdlEditorProc As System.Diagnostics.Process) As Boolean
        ' Treats a Process as running unless it is Nothing or HasExited is True. If HasExited
        ' throws, for example when access is denied, the error is logged and False is returned.
        Dim blStarted As Boolean = True
        Try
            If lpHdlEditorProc Is Nothing Then
                blStarted = False
            ElseIf lpHdlEditorProc.HasExited Then
                blStarted = False
            End If
            Return blStarted
        Catch lpHdlEx As System.Threading.ThreadAbortException
            Throw lpHdlEx
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, "Error occurred while checking whether or not the program has been started.", "{FF1AE9B4-0E3F-431d-A2EC-A480625C9C1E}")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks the flags in order and the first true one decides. Only branches that set a message
    ''' fail. Server 2003 and any version not listed pass, and Vista and XP pass once their service
    ''' pack meets the minimum shown.
    ''' </summary>
    Private Function Check247ManagerOperatingSystemRequirements() As Boolean
        Dim blResult As Boolean = True
        Dim strReportMessage As String = String.Empty
        Dim hdlOperatingSystemDetector As CaptureAndConvert.Utilities.OperatingSystemDetector = Nothing
        Try
            hdlOperatingSystemDetector = New CaptureAndConvert.Utilities.OperatingSystemDetector
            ' Properties are queried before any flag is read, since the detector is fresh.
            hdlOperatingSystemDetector.QueryForProperties()
            ' Check support of current Windows version.
            If hdlOperatingSystemDetector.IsUnknownWindowsVersion Then
                strReportMessage = " does not support current Windows version."
            ElseIf hdlOperatingSystemDetector.IsWindowsServer2008 Then
                strReportMessage = " does not support Windows Server 2008."
            ElseIf hdlOperatingSystemDetector.IsWindowsVista Then
                If hdlOperatingSystemDetector.ServicePackMajorNumber < 1 Then
                    strReportMessage = " does not support Windows Vista without Service Pack 1 being installed."
                End If
            ElseIf hdlOperatingSystemDetector.IsWindowsXP Then
                If hdlOperatingSystemDetector.ServicePackMajorNumber < 2 Then
                    strReportMessage = " does not support Windows XP without Service Pack 2 being installed."
                End If
            ElseIf hdlOperatingSystemDetector.IsWindowsServer2003 Then
                ' Supported; Do nothing.
            ElseIf hdlOperatingSystemDetector.IsWindows2000 Then
                strReportMessage = " does not support Windows 2000."
            Else
                ' Treat all other windows versions as implicitly supported; Do nothing.
            End If
            ' Inform user if there is message.
            If strReportMessage.Length > 0 Then
                ' The blocking message box appears before the event is raised, so handlers run
                ' only after the user dismisses it. The text begins with a space and is shown as
                ' is.
                MsgBox(strReportMessage, MsgBoxStyle.OkOnly, "ElvaRia Subtitle Creator")
                RaiseEvent OsNotSupports(Me, strReportMessage)
                blResult = False
            Else
                blResult = True
            End If
            Return blResult
        Catch lpHdlEx As System.Threading.ThreadAbortException
            Throw lpHdlEx
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, "Error occurred while Check247ManagerOperatingSystemRequirements.", "{227AE5CF-0897-4c96-8B4A-E7953C40BEA1}")
            ' A detector failure is logged and reported as unsupported, with no message box or
            ' event.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Checks only that the version 3.5 assembly-folders key exists, not its contents. If it is
    ''' absent, FrameworkNotSupports is raised with a fixed message before False is returned.
    ''' </summary>
    Private Function DotNet35IsInstalled() As Boolean
        Dim blResult As Boolean = False
        Dim strReportMessage As String = String.Empty
        Dim hdlSubKey As Microsoft.Win32.RegistryKey = Nothing
        Try
            hdlSubKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("SOFTWARE\Microsoft\.NETFramework\AssemblyFolders\v3.5", False)
            If hdlSubKey Is Nothing Then
                blResult = False
            Else
                blResult = True
            End If

            If Not blResult Then
                strReportMessage = ".Net Framework 3.5 installation is not found."
                RaiseEvent FrameworkNotSupports(Me, strReportMessage)
            End If
            Return blResult
        Catch lpHdlEx As System.Threading.ThreadAbortException
            Throw lpHdlEx
        Catch lpHdlEx As Exception
            FenviNor.Log.LoggerManager(Of GeneralLogger).RecordMessage(lpHdlEx, "Error occurred while checking if .Net 3.5 is installed.", "{FB7CCF62-DB0C-4a1a-B549-DA5EBC92A82E}")
            Return False
        Finally
            ' Closed in Finally so the key is released on every path.
            If hdlSubKey IsNot Nothing Then hdlSubKey.Close()
        End Try
    End Function

    ''' <summary>
    ''' Get version number corresponding to the specified version object.
    ''' </summary>
    ''' <param name="lpHdlVersion">Version object.</param>
    ''' <returns>Version number corresponding to the specified version object.</returns>
    Private Function GetVersionNumber(ByVal lpHdlVersion As Version) As Double
        ' Return 0 if version object is null-reference.
        If lpHdlVersion Is Nothing Then Return 0
        ' Gives each version part three decimal digits, so versions compare correctly only while
        ' minor, build and revision stay below 1000.
        Dim dbFactor As Double = 1000
        Return lpHdlVersion.Revision + lpHdlVersion.Build * (dbFactor ^ 1) + lpHdlVersion.Minor * (dbFactor ^ 2) + lpHdlVersion.Major * (dbFactor ^ 3)
    End Function

#End Region

End Class
