' Checks the machine for a usable MPEG-4 video decoder and for a sound card, writing settings to
' the current user's registry along the way. CheckMPEG4VideoDecoderAvailable tries four probes in
' a fixed order and stops at the first that succeeds, and each probe turns its own exceptions into
' False. CheckForSoundCard runs a capture-library check first and a WMI device count second,
' combining their outcomes as CheckResult flags. A sound check that finds no device shows a
' Yes/No/Cancel dialog, and the answer is kept in a registry value that decides whether the dialog
' appears next time. The class holds no fields, so separate calls share state only through the
' registry.
Option Strict Off
Imports Microsoft.Win32
Imports System.Threading
Imports System.Management
Imports ElvaRia.Player

Friend Class PlayerEnvironmentScanner
#Region "k - events"
    ''' <summary>
    ''' Raised only from the capture-library sound check, when its install check throws anything
    ''' other than a thread abort; handlers run before the warning dialog is shown.
    ''' </summary>
    Public Event ProcessAborting As EventHandler
#End Region

#Region "k - methods"
    ''' <summary>
    ''' Raises ProcessAborting with this instance as sender; an override that does not call the base
    ''' method keeps the event from reaching handlers.
    ''' </summary>
    Protected Overridable Sub OnProcessAborting(ByVal e As EventArgs)
        RaiseEvent ProcessAborting(Me, e)
    End Sub
#End Region

#Region "i - methods"
    ''' <summary>
    ''' Returns True at the first probe that succeeds, so a later probe runs only when every earlier
    ''' one returned False. The registry-writing probe is last, so its writes happen only when the
    ''' other three fail. Example: when a qualifying DLL is found, the second probe returns True and
    ''' the last two never run.
    ''' </summary>
    Public Function CheckMPEG4VideoDecoderAvailable() As Boolean
        Try
            If CheckXviDAvailable() Then
                Return True
            ElseIf CheckDivxAvailable() Then
                Return True
            ElseIf CheckWindows7MP4DecoderAvailable() Then
                Return True
            ElseIf CheckFFDshowAvailable() Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Availability here means only that the player's check call returned without throwing; any
    ''' exception is read as no decoder.
    ''' </summary>
    Private Function CheckXviDAvailable() As Boolean
        Try
            SeamlessPlayer.CheckXviDVideoDecoder()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function CheckDivxAvailable() As Boolean
        Try
            ' The DLL is looked for only in the system directory; a missing file, or any error
            ' while reading its version, gives False.
            Dim FileFullPath As String = Environment.SystemDirectory & "\divx.dll"
            If IO.File.Exists(FileFullPath) Then
                Dim version As FileVersionInfo = FileVersionInfo.GetVersionInfo(FileFullPath)
                ' Accepts version 6.0 or later, or 5.1 and above within major version 5. For
                ' example 5.2 passes, while 5.0 and 4.9 fail. A file without a version resource
                ' reports major part 0 and so fails.
                If version.FileMajorPart >= 6 Then
                    Return True
                ElseIf version.FileMajorPart = 5 AndAlso version.FileMinorPart >= 1 Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function CheckWindows7MP4DecoderAvailable() As Boolean
        Try
            Dim OSVersion As Version = Environment.OSVersion.Version
            ' Requires OS version 6.1 or later: 6.0 fails, 6.1 passes, and 10.0 passes through the
            ' Major > 6 branch. Only when the version passes is the player's check called, and
            ' that call must return without throwing.
            If OSVersion.Major > 6 OrElse (OSVersion.Major = 6 AndAlso OSVersion.Minor >= 1) Then
                SeamlessPlayer.CheckWindows7MP4Decoder()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    Private Function CheckFFDshowAvailable() As Boolean
        ' The key is opened writable because the method both adds an entry to a per-user allow
        ' list and fills in missing defaults. It is closed on every exit path, by the first two
        ' catch blocks or by the Finally of the last block.
        Dim ffDShowRegisterKey As RegistryKey = Nothing
        Dim UseOnlyIn As String
        Dim ElvaRiaExe As String = "ElvaRia.exe"
        Try
            ffDShowRegisterKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\GNU\ffdshow", True)
            ' OpenSubKey returns Nothing when the key is absent, and CreateSubKey then makes it
            ' under HKEY_CURRENT_USER.
            If ffDShowRegisterKey Is Nothing Then ffDShowRegisterKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\GNU\ffdshow")

            ' With Option Strict Off, a value stored as a number is converted to its string form
            ' here, and a missing value gives Nothing.
            UseOnlyIn = ffDShowRegisterKey.GetValue("useonlyin")
            If IsNothing(UseOnlyIn) Then
                ffDShowRegisterKey.SetValue("useonlyin", ElvaRiaExe)
            Else
                ' Matching is a case-sensitive substring search, so a name found anywhere in the
                ' text counts as present. New entries are joined with a newline. Example: an
                ' existing value "a.exe" becomes "a.exe", NewLine, then the executable name.
                If UseOnlyIn.IndexOf(ElvaRiaExe) = -1 Then
                    ffDShowRegisterKey.SetValue("useonlyin", UseOnlyIn & System.Environment.NewLine & ElvaRiaExe)
                End If
            End If
            ' These three flags are written on every call, replacing whatever was stored, and they
            ' stay in place even if the decoder check below fails.
            ffDShowRegisterKey.SetValue("isUseOnlyin", 1)
            ffDShowRegisterKey.SetValue("isBlacklist", 0)
            ffDShowRegisterKey.SetValue("isCompMgr", 0)
        Catch ex As Exception
            If ffDShowRegisterKey IsNot Nothing Then ffDShowRegisterKey.Close()
            Return False
        End Try

        ' The decoder check runs only after the registry has been prepared, so the allow-list
        ' entry already exists when it runs. If it throws, the key is closed and the method
        ' reports no decoder, but the writes above are not undone.
        Try
            SeamlessPlayer.CheckFfDShowVideoDecoder()
        Catch ex As Exception
            ffDShowRegisterKey.Close()
            Return False
        End Try

        ' Each setting is written only when the value is absent, so values already present,
        ' whether set by the user or by an earlier call, are kept. SetValue infers the kind from
        ' the argument type: integers are stored as DWORD values and strings as REG_SZ.
        Try
            If IsNothing(ffDShowRegisterKey.GetValue("8bps")) Then ffDShowRegisterKey.SetValue("8bps", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("aasc")) Then ffDShowRegisterKey.SetValue("aasc", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("asv1")) Then ffDShowRegisterKey.SetValue("asv1", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("blacklist")) Then ffDShowRegisterKey.SetValue("blacklist", "explorer.exe;oblivion.exe;morrowind.exe;")
            If IsNothing(ffDShowRegisterKey.GetValue("cram")) Then ffDShowRegisterKey.SetValue("cram", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("cscd")) Then ffDShowRegisterKey.SetValue("cscd", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("cvid")) Then ffDShowRegisterKey.SetValue("cvid", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("cyuv")) Then ffDShowRegisterKey.SetValue("cyuv", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("div3")) Then ffDShowRegisterKey.SetValue("div3", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor0")) Then ffDShowRegisterKey.SetValue("dlgCustColor0", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor0")) Then ffDShowRegisterKey.SetValue("dlgCustColor0", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor1")) Then ffDShowRegisterKey.SetValue("dlgCustColor1", 1052688)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor10")) Then ffDShowRegisterKey.SetValue("dlgCustColor10", 10526880)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor11")) Then ffDShowRegisterKey.SetValue("dlgCustColor11", 11579568)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor12")) Then ffDShowRegisterKey.SetValue("dlgCustColor12", 12632256)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor13")) Then ffDShowRegisterKey.SetValue("dlgCustColor13", 13684944)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor14")) Then ffDShowRegisterKey.SetValue("dlgCustColor14", 14737632)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor15")) Then ffDShowRegisterKey.SetValue("dlgCustColor15", 16777215)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor2")) Then ffDShowRegisterKey.SetValue("dlgCustColor2", 2105376)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor3")) Then ffDShowRegisterKey.SetValue("dlgCustColor3", 3158064)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor4")) Then ffDShowRegisterKey.SetValue("dlgCustColor4", 4210752)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor5")) Then ffDShowRegisterKey.SetValue("dlgCustColor5", 5263440)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor6")) Then ffDShowRegisterKey.SetValue("dlgCustColor6", 6316128)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor7")) Then ffDShowRegisterKey.SetValue("dlgCustColor7", 7368816)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor8")) Then ffDShowRegisterKey.SetValue("dlgCustColor8", 8421504)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgCustColor9")) Then ffDShowRegisterKey.SetValue("dlgCustColor9", 9474192)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgDecCurrentPage")) Then ffDShowRegisterKey.SetValue("dlgDecCurrentPage", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgPosX")) Then ffDShowRegisterKey.SetValue("dlgPosX", 364)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgPosY")) Then ffDShowRegisterKey.SetValue("dlgPosY", 343)
            If IsNothing(ffDShowRegisterKey.GetValue("dlgRestorePos")) Then ffDShowRegisterKey.SetValue("dlgRestorePos", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("dontaskComp")) Then ffDShowRegisterKey.SetValue("dontaskComp", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("duck")) Then ffDShowRegisterKey.SetValue("duck", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("dvsd")) Then ffDShowRegisterKey.SetValue("dvsd", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("dx50")) Then ffDShowRegisterKey.SetValue("dx50", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("fastH264")) Then ffDShowRegisterKey.SetValue("fastH264", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("ffv1")) Then ffDShowRegisterKey.SetValue("ffv1", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("flv1")) Then ffDShowRegisterKey.SetValue("flv1", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("fps1")) Then ffDShowRegisterKey.SetValue("fps1", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("fvfw")) Then ffDShowRegisterKey.SetValue("fvfw", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("h261")) Then ffDShowRegisterKey.SetValue("h261", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("h263")) Then ffDShowRegisterKey.SetValue("h263", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("h264")) Then ffDShowRegisterKey.SetValue("h264", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("hfyu")) Then ffDShowRegisterKey.SetValue("hfyu", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("isBlacklist")) Then ffDShowRegisterKey.SetValue("isBlacklist", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("isCompMgr")) Then ffDShowRegisterKey.SetValue("isCompMgr", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("isUseonlyin")) Then ffDShowRegisterKey.SetValue("isUseonlyin", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("iv32")) Then ffDShowRegisterKey.SetValue("iv32", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("lang")) Then ffDShowRegisterKey.SetValue("lang", "en")
            If IsNothing(ffDShowRegisterKey.GetValue("lastPage")) Then ffDShowRegisterKey.SetValue("lastPage", 116)
            If IsNothing(ffDShowRegisterKey.GetValue("loco")) Then ffDShowRegisterKey.SetValue("loco", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("lvCodecsSelected")) Then ffDShowRegisterKey.SetValue("lvCodecsSelected", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("lvCodecsWidth0")) Then ffDShowRegisterKey.SetValue("lvCodecsWidth0", 90)
            If IsNothing(ffDShowRegisterKey.GetValue("lvCodecsWidth0")) Then ffDShowRegisterKey.SetValue("lvCodecsWidth0", 90)
            If IsNothing(ffDShowRegisterKey.GetValue("lvCodecsWidth1")) Then ffDShowRegisterKey.SetValue("lvCodecsWidth1", 76)
            If IsNothing(ffDShowRegisterKey.GetValue("lvCodecsWidth2")) Then ffDShowRegisterKey.SetValue("lvCodecsWidth2", 202)
            If IsNothing(ffDShowRegisterKey.GetValue("lvKeysWidth0")) Then ffDShowRegisterKey.SetValue("lvKeysWidth0", 240)
            If IsNothing(ffDShowRegisterKey.GetValue("lvKeysWidth1")) Then ffDShowRegisterKey.SetValue("lvKeysWidth1", 90)
            If IsNothing(ffDShowRegisterKey.GetValue("lvWidth0")) Then ffDShowRegisterKey.SetValue("lvWidth0", 300)
            If IsNothing(ffDShowRegisterKey.GetValue("mjpg")) Then ffDShowRegisterKey.SetValue("mjpg", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("mp41")) Then ffDShowRegisterKey.SetValue("mp41", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("mp42")) Then ffDShowRegisterKey.SetValue("mp42", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("mp43")) Then ffDShowRegisterKey.SetValue("mp43", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("mp4v")) Then ffDShowRegisterKey.SetValue("mp4v", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("mpegAVI")) Then ffDShowRegisterKey.SetValue("mpegAVI", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("mpg1")) Then ffDShowRegisterKey.SetValue("mpg1", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("mpg2")) Then ffDShowRegisterKey.SetValue("mpg2", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("mss1")) Then ffDShowRegisterKey.SetValue("mss1", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("mss2")) Then ffDShowRegisterKey.SetValue("mss2", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("mszh")) Then ffDShowRegisterKey.SetValue("mszh", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("png1")) Then ffDShowRegisterKey.SetValue("png1", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("qpeg")) Then ffDShowRegisterKey.SetValue("qpeg", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("qtrle")) Then ffDShowRegisterKey.SetValue("qtrle", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("qtrpza")) Then ffDShowRegisterKey.SetValue("qtrpza", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("raw_rawv")) Then ffDShowRegisterKey.SetValue("raw_rawv", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("rawv")) Then ffDShowRegisterKey.SetValue("rawv", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("rle")) Then ffDShowRegisterKey.SetValue("rle", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("rt21")) Then ffDShowRegisterKey.SetValue("rt21", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("showHints")) Then ffDShowRegisterKey.SetValue("showHints", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("subTextpin")) Then ffDShowRegisterKey.SetValue("subTextpin", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("subTextpinSSA")) Then ffDShowRegisterKey.SetValue("subTextpinSSA", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("svq1")) Then ffDShowRegisterKey.SetValue("svq1", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("svq3")) Then ffDShowRegisterKey.SetValue("svq3", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("theo")) Then ffDShowRegisterKey.SetValue("theo", 3)
            If IsNothing(ffDShowRegisterKey.GetValue("translateMode")) Then ffDShowRegisterKey.SetValue("translateMode", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("trayIcon")) Then ffDShowRegisterKey.SetValue("trayIcon", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("tscc")) Then ffDShowRegisterKey.SetValue("tscc", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("ulti")) Then ffDShowRegisterKey.SetValue("ulti", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("vcr1")) Then ffDShowRegisterKey.SetValue("vcr1", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("vixl")) Then ffDShowRegisterKey.SetValue("vixl", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("vp3")) Then ffDShowRegisterKey.SetValue("vp3", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("vp5")) Then ffDShowRegisterKey.SetValue("vp5", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("vp6")) Then ffDShowRegisterKey.SetValue("vp6", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("vp6f")) Then ffDShowRegisterKey.SetValue("vp6f", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("wmv1")) Then ffDShowRegisterKey.SetValue("wmv1", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("wmv2")) Then ffDShowRegisterKey.SetValue("wmv2", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("wmv3")) Then ffDShowRegisterKey.SetValue("wmv3", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("wmvp")) Then ffDShowRegisterKey.SetValue("wmvp", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("wnv1")) Then ffDShowRegisterKey.SetValue("wnv1", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("wvc1")) Then ffDShowRegisterKey.SetValue("wvc1", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("wvp2")) Then ffDShowRegisterKey.SetValue("wvp2", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("xvid")) Then ffDShowRegisterKey.SetValue("xvid", 1)
            If IsNothing(ffDShowRegisterKey.GetValue("zlib")) Then ffDShowRegisterKey.SetValue("zlib", 0)
            If IsNothing(ffDShowRegisterKey.GetValue("zmbv")) Then ffDShowRegisterKey.SetValue("zmbv", 0)

            ' Reaching here means the decoder check succeeded. A failure while writing the
            ' defaults still turns the result into False.
            Return True
        Catch ex As Exception
            Return False
        Finally
            ' The Finally runs after either Return, so the key is closed whether or not all the
            ' defaults were written.
            ffDShowRegisterKey.Close()
        End Try
    End Function

    Private Sub OpenLinkInWebBrowser(ByVal lpStrUrl As String)
        Dim myProc As Process = Nothing
        Dim myProcInfo As ProcessStartInfo = Nothing

        myProcInfo = New ProcessStartInfo()
        myProcInfo.FileName = lpStrUrl
        myProcInfo.CreateNoWindow = False

        myProc = New Process
        myProc.StartInfo = myProcInfo
        myProc.Start()
    End Sub
#End Region

#Region "c - types"
    ''' <summary>
    ''' These are flags combined with Or. Checked marks that a check finished or failed with an
    ''' exception, and HaveProblem marks that no sound card was found or that the check threw.
    ''' Unchecked is zero and adds nothing. Example: no device gives 2 Or 1 = 3, and a clean pass
    ''' gives 0 Or 1 = 1.
    ''' </summary>
    Private Enum CheckResult
        Unchecked = 0
        Checked = &H1
        HaveProblem = &H2
    End Enum
#End Region

#Region "m - constants"
    ''' <summary>
    ''' This is the value name under the current user's library key that stores the dialog answer: 1
    ''' shows the warning again, 0 suppresses it, and absence means ask again.
    ''' </summary>
    Private Const SHOW_NO_SOUNDCARD_WARNING As String = "ShowNoSoundcardWarning"
#End Region

#Region "i - methods - check platform and sound card and codecs"
    ''' <summary>
    ''' The WMI count runs only when the capture-library check reported no problem, so the dialog
    ''' appears at most once per call. Example: a clean capture check returns 1, and 1 And 2 = 0, so
    ''' WMI runs; a failed one returns 3, and 3 And 2 = 2, so WMI is skipped. The WMI result is not
    ''' used further.
    ''' </summary>
    Public Sub CheckForSoundCard()
        Try
            Dim result As CheckResult = CheckForSoundCardByCac()
            If (result And CheckResult.HaveProblem) = 0 Then
                CheckForSoundCardByMgt()
            End If
        Catch ex As Exception
            ' Failures are written to the console and not rethrown, so callers get no signal from
            ' this method.
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Counts the objects WMI returns for the sound-device class; zero devices shows the dialog and
    ''' sets HaveProblem. Any exception, from the query or from the dialog code, returns 3
    ''' (HaveProblem and Checked), the same value as a failed check.
    ''' </summary>
    Private Function CheckForSoundCardByMgt() As CheckResult
        Dim result As CheckResult = CheckResult.Unchecked
        Dim totalSoundcard As Long = 0

        Try
            Dim query As ManagementObjectSearcher = Nothing
            query = New ManagementObjectSearcher("Select ProductName from Win32_SoundDevice")

            Dim disk As ManagementObject
            Dim queryCollection As ManagementObjectCollection
            queryCollection = query.Get()
            ' Each returned object is disposed right after its name is logged and counted.
            For Each disk In queryCollection
                Console.WriteLine("Sound card {0}", disk.GetPropertyValue("ProductName"))
                totalSoundcard += 1
                disk.Dispose()
            Next
            queryCollection.Dispose()
            query.Dispose()

            If totalSoundcard <= 0 Then
                TryToShowNoSoundcardWarningMessage()
                result = result Or CheckResult.HaveProblem
            End If

            Return result Or CheckResult.Checked
        Catch ex As Exception
            Return CheckResult.Unchecked Or CheckResult.HaveProblem Or CheckResult.Checked
        End Try
    End Function

    Private Function CheckForSoundCardByCac() As CheckResult
        Dim result As CheckResult = CheckResult.Unchecked

        Try
            ' The inner Try separates the install check from the warning path. Any non-abort
            ' exception from the check means no sound card, while an exception thrown by event
            ' handlers or the dialog code reaches the outer Try, which returns 3.
            Try
                CaptureAndConvert.CaptureDeviceFinder.CheckSoundCardInstall()
            Catch ex As Threading.ThreadAbortException
                ' A thread abort is rethrown so that it skips the event and the dialog instead of
                ' passing for a missing sound card.
                Throw ex
            Catch ex As Exception
                ' Really no sound card.
                OnProcessAborting(EventArgs.Empty)
                TryToShowNoSoundcardWarningMessage()
                result = result Or CheckResult.HaveProblem
            End Try

            ' With no exception the result is 1 (Checked only); after the dialog path it is 3.
            Return result Or CheckResult.Checked
        Catch ex As Exception
            Return CheckResult.Unchecked Or CheckResult.HaveProblem Or CheckResult.Checked
        End Try
    End Function

    Private Sub TryToShowNoSoundcardWarningMessage()
        ' Nothing means no stored answer, and If(showWarning, True) treats it as True, so the
        ' dialog is shown the first time and again after any Cancel.
        Dim showWarning As Boolean? = Me.GetShouldShowNoSoundcardWarningValue()
        Select Case If(showWarning, True)
            Case True
                ' MsgBox returns a MsgBoxResult, which is cast to DialogResult. Yes and No have
                ' the same numeric values in both enums, so the Case tests below match.
                Dim result As DialogResult = CType(MsgBox("ElvaRia Publisher could not detect a sound card. This may prevent video and audio files from playing properly." & vbNewLine _
                                                          & vbNewLine _
                                                          & "If a sound card is installed, it may need to be activated by plugging in speakers or headphones." & vbNewLine _
                                                          & vbNewLine _
                                                          & "If you want to see this message again, please press Yes; otherwise, please press No. " _
                                                          & "If you want to decide it later, please press Cancel.", _
                                  MsgBoxStyle.YesNoCancel Or MsgBoxStyle.Critical,
                                  "ElvaRia Publisher"), DialogResult)
                ' Yes stores 1 and No stores 0. Cancel, including closing the dialog, reaches Case
                ' Else, which deletes the stored value so the next check asks again.
                Select Case result
                    Case CType(CType(DialogResult.Yes, Int32), DialogResult)
                        Me.SetShouldShowNoSoundcardWarningValue(True)
                    Case CType(CType(DialogResult.No, Int32), DialogResult)
                        Me.SetShouldShowNoSoundcardWarningValue(False)
                    Case Else
                        Me.SetShouldShowNoSoundcardWarningValue(Nothing)
                End Select
            ' A stored 0 ends here, and nothing is shown.
            Case False
                Return
        End Select
    End Sub

    ''' <summary>
    ''' Returns True when the stored value converts to a positive number, False for zero or a
    ''' negative number, and Nothing when the key or value is absent. Example: "1" gives True and
    ''' "0" gives False.
    ''' </summary>
    Private Function GetShouldShowNoSoundcardWarningValue() As Boolean?
        Using KeyVideoScan As Microsoft.Win32.RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\ElvaRia\ElvaRia Library", False)
            If KeyVideoScan IsNot Nothing Then
                Dim objValue As Object = KeyVideoScan.GetValue(SHOW_NO_SOUNDCARD_WARNING)
                If objValue IsNot Nothing Then
                    ' Under Option Strict Off the string is converted to Integer implicitly. Text
                    ' that is not a number throws, and the exception reaches the sound check that
                    ' is showing the dialog.
                    Dim value As Integer = objValue.ToString()
                    Return (value > 0)
                End If
            End If
            Return Nothing
        End Using
    End Function

    ''' <summary>
    ''' Both Returns give False, and the callers ignore the result. Passing Nothing deletes the
    ''' value, and DeleteValue with False as its second argument does not throw when the value is
    ''' already missing.
    ''' </summary>
    Private Function SetShouldShowNoSoundcardWarningValue(ByVal showWarning As Boolean?) As Object
        ' The key is created under the current user hive, so a user without administrator rights
        ' can keep the choice. If writing fails, the exception propagates to the check that
        ' showed the dialog.
        Using KeyVideoScan As Microsoft.Win32.RegistryKey = Registry.CurrentUser.CreateSubKey("SOFTWARE\ElvaRia\ElvaRia Library")
            If KeyVideoScan IsNot Nothing Then
                If showWarning Is Nothing Then
                    KeyVideoScan.DeleteValue(SHOW_NO_SOUNDCARD_WARNING, False)
                    Return False
                End If

                ' True writes DWORD 1 and False writes DWORD 0, which matches the value > 0 test
                ' in the getter.
                If showWarning Then
                    KeyVideoScan.SetValue(SHOW_NO_SOUNDCARD_WARNING, 1)
                Else
                    KeyVideoScan.SetValue(SHOW_NO_SOUNDCARD_WARNING, 0)
                End If
            End If
        End Using

        Return False
    End Function

#End Region
End Class
