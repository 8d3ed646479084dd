' Runs the startup setup and environment checks for a subtitle editing form, and also holds small
' text and shortcut-key helpers and the refresh button handler. InitializeParameters resets the
' flags, counters, wait handles and controllers that other methods of the class share, and points
' the file controller at the subtitle dataset. VerifyEnvironment and CheckLibraryPath only warn
' through message boxes and never stop startup. Apart from the OS check and the refresh handler,
' each method passes on ThreadAbortException and logs any other exception instead of raising it,
' and the helper functions return an empty string on error.
Imports FenviNor
Imports DorvoVel.PlayerControl
Imports DorvoVel.TextControl

Partial Class ElvaRiaSubtitleEditForm
  Inherits System.Windows.Forms.Form

#Region "Instance Fields"

#End Region

#Region "Delegate Declarations"

  Private Delegate Sub ProcedureDelegate()
  Private Delegate Sub ProcedureWithParaDelegate(ByVal sender As Object, ByVal value As Object)

#End Region

#Region "Events"

  Friend Delegate Sub ProcessProgressChangedEventHandler(ByVal sender As Object, ByVal e As CvEventArgs)
  Friend Delegate Sub StateChangedEventHandler(ByVal sender As Object, ByVal e As CvEventArgs)

#End Region

#Region "Enumeration"

  ''' <summary>
  ''' The values are distinct powers of two, so they can be combined with Or and tested with And,
  ''' with Unknown meaning no field is set.
  ''' </summary>
  Private Enum EditField
    Unknown = 0
    CurrentTime = 1
    StartTime = 2
    EndTime = 4
  End Enum

  Private Enum EditMode
    Normal
    Add
    Edit
  End Enum

  Private Enum SubtitleItemState
    Unknown
    Normal
    Conflict
  End Enum

#End Region

#Region "Initialization"

  Private Sub InitializeParameters()
    Try
      'This code formats the splash screens and waits for the background worker
      'to initiate the load of the main form
      BindWithSplashScreen()


      'Assign default value(s) to local parameter(s)
      blSuspendUiUpdate = False
      blSuspendDataGridUpdate = False
      blUpdatingDataSet = False
      blDisableTimeLabelClick = True
      blAutoExportToLibrary = True
      blFirstTabPress = False
      intProcCount = 0
      intNumProcOnLoad = 8
      ' These record the group box height and grid width as they are when this runs, before
      ' anything else changes the layout.
      intOrgGrbPlayerAndDataHeight = Me.grbPlayerAndData.Height
      intOrgDataGridWidth = Me.dgvSubtitleItem.Width
      Me.intNxtNewStartTime = -1
      Me.cntPlayer = Nothing
      Me.ctrlText = New CvTextControl
      ' Because the mutex is named after the form's type, any instance that opens a mutex by that
      ' name shares it. False means this thread does not own it when it is created.
      Me.mutMainProcess = New Threading.Mutex(False, Me.GetType.Name)
      Me.intProcProgress = 0
      Me.cntStrState = String.Empty
      Me.cntTrkRegHandle = Nothing
      ' The event starts unsignaled. Each Set releases one waiting thread, and the event then
      ' resets by itself.
      Me.cntTrkSigHandle = New Threading.AutoResetEvent(False)
      Me.cntTrkState = New CvEventArgs
      Me.cntDgvRegHandle = Nothing
      Me.cntDgvSigHandle = New Threading.AutoResetEvent(False)
      Me.cntDgvState = New CvEventArgs
      Me.ctrlSubtitlePreview = New SubtitlePreviewController
      Me.ctrlPlayback = New PlaybackController
      Me.State = "Copying files from ElvaRia Library..."

      'Initialize control(s)
      Me.ctrlFile = New FileController
      ' The dataset is assigned right after the file controller is created, before the video
      ' details and speed controls are set up.
      Me.ctrlFile.SubtitleData = Me.dsSubtitle
      Me.cntLstMiOpenedMovies = New Collections.ArrayList
      Me.UpdateVideoDetails()
      Me.InitializePlaybackSpeedControls()
      Me.lblStatusBarActivityIndicator.Text = String.Empty

    Catch ex As Threading.ThreadAbortException
      ' A thread abort is passed back to the caller so it is not swallowed like an ordinary error.
      Throw ex
    Catch ex As Exception
      ' If any step fails, the steps after it are skipped and the caller is not told.
      CvLog.RecordMessage(ex, _
                    "Error occurred while initializing parameters.", _
                    "{6A70B2BC-2598-49c3-B665-20FCC546D32A}")
    End Try
  End Sub

  Private Sub VerifyEnvironment()
    Dim s_check_result As String = String.Empty

    Try
      'Update state
      Me.State = "Checking operating system requirements..."

      'Check operating system requirements
      s_check_result = Me.Check247ManagerOperatingSystemRequirements

      ' A result of Nothing skips the check quietly. An empty string means the requirements are
      ' met, and any other text is shown as a warning.
      If s_check_result Is Nothing Then Return

      If s_check_result.Length > 0 Then
        ' The result fragments begin with a space and are appended after "Details:".
        MsgBox("Program may not run properly in the current OS." & vbCrLf & vbCrLf & _
               "Details: " & s_check_result, MsgBoxStyle.Critical, My.Application.Info.Title)
      End If

    Catch ex As Threading.ThreadAbortException
      Throw ex
    Catch ex As Exception
      CvLog.RecordMessage(ex, _
                    "Error occurred while verifying the current environment.", _
                    "{8E77FBE1-D558-4fb2-85B5-51731BEF24F0}")
    End Try
  End Sub

#Region "Check Requirements"

  ''' <summary>
  ''' Only the first matching ElseIf branch runs. For example, Vista with service pack major 0
  ''' yields the Vista message, while Vista with service pack 1 yields an empty string. The Server
  ''' 2003 branch sets nothing, so that OS passes. There is no Try here, so detector errors reach
  ''' VerifyEnvironment, which logs them.
  ''' </summary>
  Private Function Check247ManagerOperatingSystemRequirements() As String
    Dim s_check_result As String = String.Empty
    Dim ctrlOdt As New CaptureAndConvert.Utilities.OperatingSystemDetector

    ctrlOdt.QueryForProperties()

    'Check version of Windows
    If ctrlOdt.IsUnknownWindowsVersion Then
      'ElvaRia 24/7 Manager will not run on unknown OS
      s_check_result = " does not support current Windows version."

    ElseIf ctrlOdt.IsWindowsServer2008 Then
      s_check_result = " does not support Windows Server 2008."

    ElseIf ctrlOdt.IsWindowsVista Then
      'Check for Service Pack 1
      If ctrlOdt.ServicePackMajorNumber < 1 Then
        'Service Pack 1 has not been installed
        'ElvaRia 24/7 Manager may not run
        s_check_result = " does not support Windows Vista without Service Pack 1 being installed."
      End If

    ElseIf ctrlOdt.IsWindowsXP Then
      'Check for Service Pack 2
      If ctrlOdt.ServicePackMajorNumber < 2 Then
        'Service Pack 2 has not been installed
        'ElvaRia 24/7 Manager may not run
        s_check_result = " does not support Windows XP without Service Pack 2 being installed."
      End If

    ElseIf ctrlOdt.IsWindowsServer2003 Then
      'CvIe does not support Server 2003 due to unable to install ElvaRia Desktop Integration due to CD burning

    ElseIf ctrlOdt.IsWindows2000 Then
      s_check_result = " does not support Windows 2000."
    End If

    Return s_check_result
  End Function

#End Region

  Private Sub CheckLibraryPath()
    Dim s_lib_server_dp As String = String.Empty
    Dim s_lib_server_dbp As String = String.Empty
    Dim ctrlCvNes As CvNetEx = Nothing

    Try
      ctrlCvNes = New CvNetEx
      s_lib_server_dp = ctrlCvNes.GetLibraryServerDataPath
      ' The directory and the database file are checked separately, so both warnings can appear
      ' one after the other.
      If Not IO.Directory.Exists(s_lib_server_dp) Then
        MsgBox("Cannot find library binary data path." & vbCrLf & vbCrLf & _
               s_lib_server_dp & vbCrLf & vbCrLf & _
               "Program may not run properly.",
               MsgBoxStyle.Critical, My.Application.Info.Title)
      End If
      s_lib_server_dbp = ctrlCvNes.GetLibraryServerDatabasePath
      If Not IO.File.Exists(s_lib_server_dbp) Then
        MsgBox("Cannot find library database file." & vbCrLf & vbCrLf & _
               s_lib_server_dbp & vbCrLf & vbCrLf & _
               "Program may not run properly.",
               MsgBoxStyle.Critical, My.Application.Info.Title)
      End If

    Catch ex As Threading.ThreadAbortException
      Throw ex
    Catch ex As Exception
      CvLog.RecordMessage(ex, _
                    "Error occurred while checking the current library path.", _
                    "{B09226A1-23DB-41d3-8947-2D66A1861EBC}")
    Finally
      ' The CvNetEx instance is disposed even when a check throws.
      If Not ctrlCvNes Is Nothing Then
        ctrlCvNes.Dispose()
      End If
    End Try
  End Sub

#End Region

#Region "Helper Functions"
  Private Function GetTrimmedSubtitleContentFromTextBox() As String
    Dim str_text As String = String.Empty
    Dim str_line As String
    Try
      ' Each line is trimmed and blank lines are dropped. For example, "  Hi ", "", " there"
      ' becomes "Hi" and "there" joined by a newline.
      For Each str_line In Me.txtSubtitleText.Lines
        str_line = str_line.Trim
        If str_line.Length > 0 Then
          str_text &= str_line.Trim & vbNewLine
        End If
      Next
      ' This removes the newline added after the last kept line.
      str_text = str_text.Trim
      str_text = str_text.TrimEnd(Chr(Keys.Tab))
      Return str_text
    Catch ex As Threading.ThreadAbortException
      Throw ex
    Catch ex As Exception
      CvLog.RecordMessage(ex, _
                    "Error occurred while getting trimmed subtitle text", _
                    "{B3D1C248-3582-423c-9F8C-AAB1F13D69A1}")
      Return String.Empty
    End Try
  End Function

  Private Function GetShortcutKeyString(ByVal lpKeys As Keys) As String
    Dim chr_trim() As Char = {" "c, "+"c}
    Dim str_keys As String = String.Empty
    Try
      ' Each modifier bit is cleared once it is named, so only the key code remains for GetName.
      ' For example, Control Or S gives "Ctrl + S".
      If (lpKeys And Keys.Control) > 0 Then
        str_keys &= "Ctrl + "
        lpKeys = lpKeys And Not Keys.Control
      End If
      If (lpKeys And Keys.Alt) > 0 Then
        str_keys &= "Alt + "
        lpKeys = lpKeys And Not Keys.Alt
      End If
      If (lpKeys And Keys.Shift) > 0 Then
        str_keys &= "Shift + "
        lpKeys = lpKeys And Not Keys.Shift
      End If
      If lpKeys > 0 Then
        ' If the remaining value is not a single named Keys member, GetName returns Nothing and
        ' the concatenation adds nothing.
        str_keys &= [Enum].GetName(GetType(Keys), lpKeys)
      End If
      ' This strips the trailing " + " when only modifiers were pressed, so Shift alone gives
      ' "Shift".
      str_keys = str_keys.Trim(chr_trim)
      Return str_keys
    Catch ex As Threading.ThreadAbortException
      Throw ex
    Catch ex As Exception
      CvLog.RecordMessage(ex, _
                    "Error occurred while getting shortcut key string." & vbCrLf & _
                    "Shortcut Key: " & CInt(lpKeys), _
                    "{4601B472-6563-4e49-BCE0-AEF20ABECB2E}")
      Return String.Empty
    End Try
  End Function

#End Region

#Region "Event Handlers - Button"

  Private Sub btnRefresh_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRefresh.Click
    ' Nothing happens until a player has been created.
    If IsNothing(Me.cntPlayer) = False Then
      ' The button stays disabled while the video reloads and the track bar is rebound. The track
      ' bar value is updated last, after the rebinding.
      Me.btnRefresh.Enabled = False
      Me.cntPlayer.ReloadInputVideo()
      Me.BindPlayerToTrackBar()
      Me.btnRefresh.Enabled = True
      UpdateTrackBarValue()
    End If
  End Sub

#End Region

End Class
