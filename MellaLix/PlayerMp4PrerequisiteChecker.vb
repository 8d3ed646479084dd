' Decides once per process whether the machine can play H.264 MP4 chapters, and warns the user
' when no decoder is detected. The shared constructor reads a registry value that can suppress
' checking altogether. Check then stops all further checks after its first real codec test,
' whether that test passes or the warning is shown. The user's reply to the warning is written
' back to the same registry value, so it takes effect on the next start. The file also has
' registry helpers for a DivX decoder install and for the list of installed programs.
Imports ElvaRia.Components.OS
Imports Microsoft.Win32
Imports ElvaRia.Upload.Manager

Friend Class PlayerMp4PrerequisiteChecker

    ''' <summary>
    ''' Derived once from PROCESSOR_ARCHITECTURE; for example "AMD64" contains "64" and gives True,
    ''' while "x86" gives False.
    ''' </summary>
    Private Shared is64BitSystem As Boolean
    Private Const SHOW_NO_H264_DECODER_WARNING As String = "ShowNoH264DecoderWarning"

    Public Shared Property H264Extensions As List(Of String)

    ''' <summary>
    ''' 當顯示 Warning 後，就不再顯示
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property StopChecking As Boolean

    ''' <summary>
    ''' 系統 bit
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Property ProcessorArchitecture As String

    Public Shared Property RootForm As LibraryMain

    Shared Sub New()

        ' This runs before anything else, so a stored suppression is in place before the first
        ' Check call.
        ShouldShowWarningMessage()

        H264Extensions = New List(Of String)
        H264Extensions.Add(".mp4")

        ProcessorArchitecture = System.Environment.GetEnvironmentVariable("PROCESSOR_ARCHITECTURE", System.EnvironmentVariableTarget.Machine)
        ' The architecture is read from the machine-level environment, not from the process, so a
        ' 32-bit process on a 64-bit system still sees the 64-bit value.
        is64BitSystem = ProcessorArchitecture.Contains("64")

    End Sub

    ''' <summary>
    ''' Returns True only when a codec test has just passed. A stopped checker, a non-MP4 file and a
    ''' missing codec all return False.
    ''' </summary>
    Public Shared Function Check(ByVal filePath As String) As Boolean

        If StopChecking Then
            Return False
        End If

        ' 如果不是 MP4 啊
        If Not String.IsNullOrEmpty(filePath) AndAlso Not IsMp4Format(filePath) Then
            Return False
        End If

        ' 如果有安裝 H264 Codec 就沒事了
        If IsH264CodecInstalled() Then
            StopChecking = True
            Return True
        End If

        ShowWarningMessage()

        ' This is set after the warning whatever button was pressed, so the dialog appears at most
        ' once per process.
        StopChecking = True
        Return False

    End Function

    ''' <summary>
    ''' 如果已經跳出 warning message, 就不要在跳出了
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub ShouldShowWarningMessage()

        ' If the key is missing, StopChecking keeps its default of False.
        Using regClkLibKey As RegistryKey = Registry.LocalMachine.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Library", False)
            If regClkLibKey IsNot Nothing Then
                Dim val = regClkLibKey.GetValue(SHOW_NO_H264_DECODER_WARNING)
                If val Is Nothing Then
                    StopChecking = False
                Else

                    Dim intResult As Integer = 0
                    ' A value that is not an integer parses to 0, so only a stored positive number
                    ' (for example 1, written when the user answers No) suppresses checking.
                    Integer.TryParse(val.ToString(), intResult)

                    StopChecking = intResult > 0

                End If
            End If
        End Using

    End Sub


    Private Shared Function IsMp4Format(ByVal filePath As String) As Boolean
        If Not String.IsNullOrEmpty(filePath) Then
            ' The extension is lowercased before lookup, so "Clip.MP4" yields ".mp4" and matches.
            Dim strExt As String = IO.Path.GetExtension(filePath).ToLower()
            If H264Extensions.Contains(strExt) Then
                Return True
            End If
        End If
        Return False
    End Function

    Private Shared Function IsCompatibleOs() As Boolean
        If Checker.OSMajorVersion >= 6 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Shared Function IsH264CodecInstalled() As Boolean
        Return CaptureAndConvert.Utilities.DirectShowUtils.CheckMP4CodecInstall(CaptureAndConvert.ApplicationSource.LibraryApplication)
    End Function

    ''' <summary>
    ''' DivX 有一個專門解 h.264 的 sub program. 在安裝時勾選了 ffdshow 就會有機會出現
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Function IsDivXInstalled_DivX() As Boolean

        Dim REGISTRY_DivX As String = "HKEY_LOCAL_MACHINE\SOFTWARE\DivX\Install\DSAVCDecoder"
        Dim KEY_InstallDir As String = "InstallDir"
        Dim KEY_ShutdownModules As String = "ShutdownModules"

        Dim divxInstallDir As String = Nothing

        ' The registry view is chosen to match the system bitness, so the 64-bit view is read on
        ' 64-bit Windows.
        If is64BitSystem Then
            divxInstallDir = RegistryKeyReader.GetRegKey64(REGISTRY_DivX, KEY_InstallDir)
        Else
            divxInstallDir = RegistryKeyReader.GetRegKey32(REGISTRY_DivX, KEY_InstallDir)
        End If

        ' 先確定已安裝
        If String.IsNullOrEmpty(divxInstallDir) OrElse Not IO.Directory.Exists(divxInstallDir) Then
            Return False
        End If

        Dim fileName As String = Nothing
        If is64BitSystem Then
            fileName = RegistryKeyReader.GetRegKey64(REGISTRY_DivX, KEY_ShutdownModules)
        Else
            fileName = RegistryKeyReader.GetRegKey32(REGISTRY_DivX, KEY_ShutdownModules)
        End If

        If String.IsNullOrEmpty(fileName) Then
            Return False
        End If

        ' The decoder counts as installed only if the install directory exists and the file named
        ' by ShutdownModules exists inside it.
        If Not IO.File.Exists(IO.Path.Combine(divxInstallDir, fileName)) Then
            Return False
        End If


        Return True
    End Function

    ''' <summary>
    ''' 顯示對話視窗
    ''' </summary>
    ''' <remarks></remarks>
    Private Shared Sub ShowWarningMessage()

        Dim appName As String = "ElvaRia Publisher"
        If RootForm IsNot Nothing Then
            If LibraryMain.isLocalManager Then
                appName = "ElvaRia Publisher"
            Else
                appName = "ElvaRia Publisher"
            End If
        End If

        Dim codecName As String = "H.264 decoder"
        Dim msg As String = String.Format("{1} could not detect {2} installation. This may prevent H.264 video files from playing properly.{0}{0}If you want to see this message again, please press Yes; otherwise, please press No. If you want to decide it later, please press Cancel.", vbCrLf, appName, codecName)
        ' The default button is the third one, Cancel, which leaves the registry untouched so the
        ' choice can be made on a later start.
        Dim result As DialogResult = MessageBox.Show(RootForm, msg, appName, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button3)

        If result = DialogResult.Yes Then
            ' 刪除 key
            SetNoWarningValue(Nothing)

        ElseIf result = DialogResult.No Then
            ' 新增 key
            SetNoWarningValue(True)
        End If

    End Sub

    Private Shared Sub SetNoWarningValue(ByVal val As Boolean?)

        Try
        ' CreateSubKey opens the key, or creates it when it is absent, so writing works even on
        ' first use.
        Using regClkLibKey As RegistryKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
            If Not val.HasValue Then
                ' 刪除 key
                regClkLibKey.DeleteValue(SHOW_NO_H264_DECODER_WARNING, False)
            Else
                ' 新增 key
                Dim intValue = 0
                If val.Value Then
                    intValue = 1
                End If
                regClkLibKey.SetValue(SHOW_NO_H264_DECODER_WARNING, intValue)
            End If
        End Using
        Catch ex As UnauthorizedAccessException
            ' Without write access the choice applies to this process only.
        Catch ex As Security.SecurityException
            ' Without write access the choice applies to this process only.
        End Try

    End Sub

    Public Shared Function GetInstalledProgramListFromUninstallList() As List(Of String)

        Dim resultList As New List(Of String)

        Using osKey As RegistryKey = Registry.LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Uninstall", False)
            ' Entries are visited in name order, so the returned list follows the order of the
            ' uninstall key names.
            For Each skp In osKey.GetSubKeyNames().OrderBy(Function(n) n)

                Using skpKey As RegistryKey = osKey.OpenSubKey(skp)

                    If skpKey Is Nothing Then
                        Continue For
                    End If

                    Dim result As Boolean = False
                    Dim keyName As String = Nothing
                    Dim valIntResult As Integer = 0
                    Dim valStrResult As String = Nothing

                    ' 1. Bypass the keys which have no uninstall entries
                    keyName = "SystemComponent"
                    valIntResult = skpKey.GetValueInType(Of Integer)(keyName, result)
                    ' An entry is skipped when SystemComponent is greater than zero, and kept only
                    ' when WindowsInstaller is present and not greater than zero.
                    If result AndAlso valIntResult > 0 Then
                        Continue For
                    End If

                    keyName = "WindowsInstaller"
                    valIntResult = skpKey.GetValueInType(Of Integer)(keyName, result)
                    If Not result OrElse valIntResult > 0 Then
                        Continue For
                    End If

                    ' The entry is skipped unless the UninstallString lookup reports success.
                    keyName = "UninstallString"
                    valIntResult = skpKey.GetValueInType(Of Integer)(keyName, result)
                    If Not result Then
                        Continue For
                    End If

                    ' 2. Bypass the keys which are patch
                    keyName = "ReleaseType"
                    valStrResult = skpKey.GetValueInType(Of String)(keyName, result)
                    ' Entries with any non-empty ReleaseType are skipped as patches.
                    If result AndAlso Not String.IsNullOrEmpty(valStrResult) Then
                        Continue For
                    End If


                    keyName = "ParentKeyName"
                    valStrResult = skpKey.GetValueInType(Of String)(keyName, result)
                    ' Any entry that has a ParentKeyName value is skipped.
                    If result Then
                        Continue For
                    End If

                    keyName = "DisplayName"
                    valStrResult = skpKey.GetValueInType(Of String)(keyName, result)
                    ' Only entries whose DisplayName lookup succeeds are added, so the list holds
                    ' display names and not key names.
                    If result Then
                        resultList.Add(valStrResult)

                        Console.WriteLine(valStrResult)
                    End If
                End Using
            Next skp
        End Using

        Return resultList
    End Function

End Class
