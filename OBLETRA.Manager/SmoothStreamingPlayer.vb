' Hosts a live-stream preview window in which an embedded web page runs the streaming player, and
' drives that player from Windows Forms controls and a foot pedal. The form calls the page's
' script functions through InvokeScript wrappers, and the page calls back into the form's public
' methods (state changes, errors) because the form is its ObjectForScripting. Positions exchanged
' with the script are ticks relative to RecordingStartTime, while the hour, minute, second and
' AM/PM console shows absolute times that are converted with that offset before each seek. Foot
' pedal input flows through press and release handlers that combine bit flags, a short-stroke
' counting timer and a background play-while-navigate loop, coordinated by interlocked sync points
' and a play/pause lock shared by all instances. Several open players use shared static events to
' split their audio between the left and right channels.
Imports System.Globalization
Imports System.IO
Imports System.Windows.Forms
Imports System.Threading
Imports ElvaRia.Components.DVRUtility
Imports System.Windows.Forms.ToolTip
Imports System.IO.Pipes

Imports CaptureAndConvert
Imports CaptureAndConvert.Utilities

Imports CalbeVex
Imports ElvaRia.Components.FootpedalLibrary
Imports ElvaRia.Components.Configuration
Imports ElvaRia.Components.ProfileManager

''' <summary>
''' ComVisible is needed so that the page's script can reach this form's public methods through
''' WebBrowser.ObjectForScripting.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)> _
Public Class SmoothStreamingPlayer


    ''' <summary>
    ''' Pairs a command with a seek position in ticks; ToString renders both on two lines for
    ''' logging.
    ''' </summary>
    Public Class SSME_CMD
        Public cmd As SmoothStreamingCMD = SmoothStreamingCMD.Init
        Public seekPos As Long = 0
        Public Sub New()
        End Sub
        Public Overrides Function ToString() As String
            Return "cmd: " + cmd.ToString + vbCrLf + "seekPos: " + seekPos.ToString
        End Function
    End Class
    Public Enum SmoothStreamingCMD
        Init
        Play
        Pause
        Seek
    End Enum
    ''' <summary>
    ''' States reported by the page script through SmoothPlayer_StateChanged; the first eight take
    ''' the values 0 to 7 in order, while ClipPlaying is set apart at 100.
    ''' </summary>
    Public Enum SmoothStreamingMediaElementState
        Closed
        Opening
        Buffering
        Playing
        Paused
        Stopped
        Individualizing
        AcquiringLicense

        ClipPlaying = 100
    End Enum

    ''' <summary>
    ''' The script receives these values as the text of their Double form, so Left becomes "-1",
    ''' EqualVolume "0" and Right "1".
    ''' </summary>
    Enum SmoothStreamingPlayerAudioBalances As Integer
        Left = -1
        EqualVolume = 0
        Right = 1
    End Enum
    ''' <summary>
    ''' Raised once the form has closed, after the shared PlayerExit notification.
    ''' </summary>
    Public Event SSPlayerClosed As EventHandler

#Region "constructor"
    ''' <summary>
    ''' Shared across all instances: each player raises these on load and on close, and every open
    ''' player handles them to rebalance its own audio against the others.
    ''' </summary>
    Public Shared Event PlayerEnter As EventHandler
    Public Shared Event PlayerExit As EventHandler

    Public Property LogWriter As TextWriterTraceListener = Nothing
    Public Property SubChannelName As String = String.Empty

    ''' <summary>
    ''' AnchorPoint and StreamPosition hold player positions in ticks relative to
    ''' RecordingStartTime, not absolute times.
    ''' </summary>
    Public Property AnchorPoint As Long = 0
    Public Property StreamPosition As Long = 0
    Private Property MuteAudio As Boolean = False
    ''' <summary>
    ''' Set when the script reports a fatal error or an unhandled exception; FormClosed then skips
    ''' CloseLivePlayer and does not call into the script again.
    ''' </summary>
    Public Property IsFatalErrorOrAborted() As Boolean = False
    Private Property CV247IP4Address As String = String.Empty
    Public Property CV247IPHost As String = String.Empty
    Public Property TunerFriendlyID As Byte = 0

    ''' <summary>
    ''' Absolute time that player position zero maps to; every conversion between console time and
    ''' player ticks adds or subtracts its Ticks.
    ''' </summary>
    Public Property RecordingStartTime As DateTime
    Public Property SmoothPlayerState As SmoothStreamingMediaElementState
    ''' <summary>
    ''' Bit flags for the pedal buttons currently held: a press ORs a flag in and a release XORs it
    ''' back out.
    ''' </summary>
    Private Property mFootPedalStatus As FootPedalStatus = 0
    ''' <summary>
    ''' Each sync point holds 0 when free, 1 while a worker pass is running, and -1 once a waiting
    ''' thread has claimed it to stop the worker; every claim goes through
    ''' Interlocked.CompareExchange.
    ''' </summary>
    Private syncPointPlayWhileNavigate As Integer = 0
    Private syncPointShortStrokeCounting As Integer = 0
    ''' <summary>
    ''' Counts short-stroke timer events since the last pedal press; the eighth event switches to
    ''' continuous navigation.
    ''' </summary>
    Private shortStrokeCounter As Long = 0
    ''' <summary>
    ''' True while a play-while-navigate worker is wanted; clearing it asks the worker loop to end.
    ''' </summary>
    Private onPlayAndSeek As Boolean = False
    ''' <summary>
    ''' Pedal periods are stored in ticks, converted in the constructor from the seconds held in
    ''' settings.
    ''' </summary>
    Private Property FootpedalQuickJumpPeriod As Long
    Private Property FootpedalRewindAndPausePeriod As Long
    Private Property FootpedalPlayPeriod As Long
    Private sspStartTimer As Threading.Timer
    Private playbackMode As LiveStreamingModes = 0
    Public Property CVEditTag As EQTag = Nothing
    Public Property CVLiveStreamingQuality As LiveStreamingQuality = 0

    ''' <summary>
    ''' Number of players open in the process, shared by all instances: raised in the constructor,
    ''' lowered in FormClosed, and read when the initial audio balance is chosen.
    ''' </summary>
    Private Shared instanceCount As Object = 0
    ''' <summary>
    ''' Shared by all instances, so play and pause requests coming from different players and
    ''' threads run one at a time.
    ''' </summary>
    Private Shared syncLockPlay As New Object

    Private fpc As FootPedalControl = FootPedalControl.Instance
    ''' <summary>
    ''' 0 means the time console is not being edited. FreezeTimeUpdate sets it to 1 and
    ''' TimerNoUserAction counts it upward; position refreshes stay suppressed while the value is 1
    ''' to 3.
    ''' </summary>
    Private noUserActionCounter As Long = 0
    ''' <summary>
    ''' Set to the current time on both activation and deactivation; IsLastRunningInstance uses it
    ''' to find the window the user touched most recently.
    ''' </summary>
    Public Property DeactiveTime As DateTime
    ''' <summary>
    ''' Offset of the server clock from the local clock, measured once during construction; it stays
    ''' zero if the measurement fails or is skipped.
    ''' </summary>
    Protected Property ClockDiff As TimeSpan = New TimeSpan(0)

    ''' <summary>
    ''' Sizes the window, points the browser at the tuner's player page and exposes this form to its
    ''' script, then converts the pedal periods from seconds to ticks (1 second is 10^7 ticks, so a
    ''' setting of 2.5 becomes 25,000,000). Script initialization waits for OnDocumentCompleted. The
    ''' clock offset is measured synchronously here, so construction does not finish until the
    ''' external command does.
    ''' </summary>
    Public Sub New(m_tunerFriendlyID As Byte, uncIP4 As String, cv247host As String, m_playbackMode As LiveStreamingModes, streamingQuality As LiveStreamingQuality)
        InitializeComponent()

        ' The count goes up before the page loads, so SmoothPlayerInitSmoothPlayer later sees a
        ' total that includes this player.
        instanceCount += 1

        CV247IP4Address = uncIP4
        CV247IPHost = cv247host
        TunerFriendlyID = m_tunerFriendlyID
        playbackMode = m_playbackMode
        CVLiveStreamingQuality = streamingQuality
        ResizeVideoFrameSize(CVLiveStreamingQuality)
        WebBrowser1.Url = New Uri(CalbeVex.Instance.GetTunerSmoothStreamingPlayerHomePage(TunerFriendlyID, CV247IP4Address), UriKind.Absolute)
        WebBrowser1.Refresh()
        WebBrowser1.AllowNavigation = True
        WebBrowser1.AllowWebBrowserDrop = False
        WebBrowser1.IsWebBrowserContextMenuEnabled = False
        WebBrowser1.WebBrowserShortcutsEnabled = False
        ' Makes this form's public methods callable from the page's script.
        WebBrowser1.ObjectForScripting = Me
        AddHandler WebBrowser1.DocumentCompleted, AddressOf OnDocumentCompleted
        FootpedalQuickJumpPeriod = CLng(My.Settings.QuickJumpPeriod * 10 ^ 7)
        FootpedalRewindAndPausePeriod = CLng(My.Settings.RewindPausePeriod * 10 ^ 7)
        FootpedalPlayPeriod = CLng(My.Settings.PlayPeriod * 10 ^ 7)
        InitFootPedal()
        AddHandler PlayerEnter, AddressOf OnPlayerEntered
        AddHandler PlayerExit, AddressOf OnPlayerExit
        Detect247ServerClockOffset()
    End Sub

    ''' <summary>
    ''' Raising PlayerEnter here moves every other open player's audio to the left; this instance
    ''' ignores its own event.
    ''' </summary>
    Private Sub SmoothStreamingPlayer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Text = String.Format("{0} ({1})", Me.Text, CV247IPHost)
            UpdatePlayerStatus(String.Format("Opening Live Preview ({0})...", Me.GetSmoothStreamingPlaybackModeDescription))
            CalbeVex.Instance.UpdateComponentText(lblChannelValue, SubChannelName)
            RaiseEvent PlayerEnter(Me, EventArgs.Empty)

            ' Controls(0) of a NumericUpDown is its spin-button part; hiding it leaves only the
            ' text area, so values change through the arrow keys handled below.
            NumericUpDownHH.Controls(0).Hide()
            NumericUpDownMM.Controls(0).Hide()
            NumericUpDownSS.Controls(0).Hide()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

#End Region

#Region "elvaria player ui control"
    ''' <summary>
    ''' Stops any play-while-navigate worker before the form goes away; passing True lets the wait
    ''' give up after 2000 spins, so closing cannot hang on a worker that never releases.
    ''' </summary>
    Private Sub SmoothStreamingPlayer_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            Cursor.Current = Cursors.WaitCursor
            LnLog("SmoothStreamingPlayer_FormClosing...")
            Me.WaitForPlayWhileNavigateToComplete(True)
            LogLn("SmoothStreamingPlayer_FormClosing done.")
        Catch ex As Exception
            LogException(ex)
        Finally
            Cursor.Current = Cursors.Default
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the anchor label centred over the browser after every resize.
    ''' </summary>
    Private Sub SmoothStreamingPlayer_SizeChanged(sender As Object, e As EventArgs) Handles Me.SizeChanged
        RelocateAnchorLabel()
    End Sub
    ''' <summary>
    ''' Teardown order: the short-stroke timer is stopped and the pedal handlers are detached first,
    ''' so no pedal event reaches a disposed browser. The player is then disposed unless a fatal
    ''' error already occurred. Last, the other players and listeners are notified and the shared
    ''' handlers are detached.
    ''' </summary>
    Private Sub SmoothStreamingPlayer_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        Try
            LnLog("SmoothStreamingPlayer_FormClosed...")
            StopShortStrokeCountingTimer()
            RemoveFootpedalHandlers()
            If Not IsFatalErrorOrAborted Then
                CloseLivePlayer()
            End If
            LogLn("SmoothStreamingPlayer_FormClosed done.")
            RaiseEvent PlayerExit(Me, EventArgs.Empty)
            RaiseEvent PlayerExit(Me, EventArgs.Empty)
            RaiseEvent SSPlayerClosed(Me, EventArgs.Empty)
            RemoveHandler PlayerEnter, AddressOf OnPlayerEntered
            RemoveHandler PlayerExit, AddressOf OnPlayerExit
            instanceCount -= 1
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub btnOK_Click(sender As System.Object, e As System.EventArgs) Handles btnOK.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' The anchor is stored as relative ticks but shown to the user as an absolute time and date.
    ''' </summary>
    Private Sub btnSetAnchorPoint_Click(sender As System.Object, e As System.EventArgs) Handles btnSetAnchorPoint.Click
        Try
            AnchorPoint = GetStreamingPosition()
            UpdateAnchorTimeLabel(GetPlayerRealTimePositionFormated())
            RelocateAnchorLabel()
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' DocumentCompleted also fires for frames and blank pages, so only the event for the top-level
    ''' page URL goes on. Initialization is then delayed one second on a thread-pool timer (a period
    ''' of -1 makes it fire once), and the wrappers marshal its script calls back to the UI thread.
    ''' </summary>
    Private Sub OnDocumentCompleted(sender As Object, e As WebBrowserDocumentCompletedEventArgs)
        Try
            If sender IsNot WebBrowser1 Then
                Return
            End If
            If e.Url.AbsolutePath.Equals("blank") Then
                Return
            End If
            If e.Url.AbsolutePath <> CType(sender, WebBrowser).Url.AbsolutePath Then
                Return
            End If
            Log("WebBrowser1.ReadyState: " & WebBrowser1.ReadyState.ToString)
            If WebBrowser1.ReadyState = WebBrowserReadyState.Complete Then
                sspStartTimer = New Threading.Timer(Sub(state) SmoothPlayerInitSmoothPlayer(), Nothing, 1000, -1)
            End If
            timerUpdatePlayerPosition.Enabled = True
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the console from the player on every tick, except while the user is editing, when
    ''' noUserActionCounter at 1 to 3 skips the refresh. For example, a key press sets 1, and after
    ''' three TimerNoUserAction ticks the counter reaches 4 and refreshes resume.
    ''' </summary>
    Private Sub timerUpdatePlayerPosition_Tick(sender As System.Object, e As System.EventArgs) Handles timerUpdatePlayerPosition.Tick
        Try
            If noUserActionCounter > 0 AndAlso noUserActionCounter < 4 Then
                Return
            End If
            UpdateTimeConsoleString(RecordingStartTime.AddTicks(SmoothPlayer_Position()))
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Only counts; the thresholds are checked in timerUpdatePlayerPosition_Tick.
    ''' </summary>
    Private Sub TimerNoUserAction_Tick(sender As System.Object, e As System.EventArgs) Handles TimerNoUserAction.Tick
        Try
            noUserActionCounter += 1
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Entering any console field starts the idle counter; leaving it stops the counter and resets
    ''' it to 0, which re-enables refreshes at once.
    ''' </summary>
    Private Sub NumericUpDownHH_Enter(sender As System.Object, e As System.EventArgs) Handles NumericUpDownHH.Enter
        TimerNoUserAction.Start()
    End Sub
    Private Sub NumericUpDownHH_Leave(sender As System.Object, e As System.EventArgs) Handles NumericUpDownHH.Leave
        ResetUserActionTimer()
    End Sub
    ''' <summary>
    ''' Up and Down carry into the neighbouring fields and clamp to the stream's bounds, and the new
    ''' time is sought in KeyUp. When a step would pass the live edge or the recording start, the
    ''' console is set to that limit and the hour is moved one step the other way, countering the
    ''' step the arrow key itself applies.
    ''' </summary>
    Private Sub NumericUpDownHH_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles NumericUpDownHH.KeyDown
        Try
            FreezeTimeUpdate()
            Select Case e.KeyCode
                Case Keys.Right
                    NumericUpDownMM.Focus()
                Case Keys.Left
                    cmboBoxAMPM.Focus()
                Case Keys.Up
                    If CalbeVex.Instance.ParseDate(ReadTimeConsoleString(), False).AddHours(1) >= GetLiveStreamingTime() Then
                        UpdateTimeConsoleString(GetLiveStreamingTime())
                        NumericUpDownHH.Value -= 1
                        Return
                    End If
                    ' At Maximum - 1 the hour wraps to Minimum; at Maximum - 2 the step crosses
                    ' the AM/PM boundary, so the designator flips and may move the date.
                    If NumericUpDownHH.Value = NumericUpDownHH.Maximum - 1 Then
                        NumericUpDownHH.Value = NumericUpDownHH.Minimum
                    ElseIf NumericUpDownHH.Value = NumericUpDownHH.Maximum - 2 Then
                        ChangeTimeDesignator(True)
                    End If
                Case Keys.Down
                    If CalbeVex.Instance.ParseDate(ReadTimeConsoleString(), False).AddHours(-1) <= RecordingStartTime Then
                        UpdateTimeConsoleString(RecordingStartTime)
                        NumericUpDownHH.Value += 1
                        Return
                    End If
                    ' Mirror of the Up case: Minimum + 1 wraps to Maximum, and Maximum - 1 flips
                    ' the designator backward.
                    If NumericUpDownHH.Value = NumericUpDownHH.Minimum + 1 Then
                        NumericUpDownHH.Value = NumericUpDownHH.Maximum
                    ElseIf NumericUpDownHH.Value = NumericUpDownHH.Maximum - 1 Then
                        ChangeTimeDesignator(False)
                    End If
            End Select
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Seeks after each key release to whatever the console now shows, without rewriting the
    ''' console.
    ''' </summary>
    Private Sub NumericUpDownHH_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles NumericUpDownHH.KeyUp
        Try
            UpdateCVPlayerCurrentPosition(ReadTimeConsoleString, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub


    Private Sub NumericUpDownMM_Enter(sender As System.Object, e As System.EventArgs) Handles NumericUpDownMM.Enter
        TimerNoUserAction.Start()
    End Sub
    Private Sub NumericUpDownMM_Leave(sender As System.Object, e As System.EventArgs) Handles NumericUpDownMM.Leave
        ResetUserActionTimer()
    End Sub
    ''' <summary>
    ''' Same scheme as the hour field, with a carry into the hour when the minutes roll over.
    ''' </summary>
    Private Sub NumericUpDownMM_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles NumericUpDownMM.KeyDown
        Try
            FreezeTimeUpdate()
            Select Case e.KeyCode
                Case Keys.Right
                    NumericUpDownSS.Focus()
                Case Keys.Left
                    NumericUpDownHH.Focus()
                Case Keys.Up
                    If CalbeVex.Instance.ParseDate(ReadTimeConsoleString(), False).AddMinutes(1) >= GetLiveStreamingTime() Then
                        UpdateTimeConsoleString(GetLiveStreamingTime())
                        NumericUpDownMM.Value -= 1
                        Return
                    End If
                    ' A minute rollover carries into the hour: the hour wraps from Maximum - 1 to
                    ' Minimum + 1, crosses AM/PM from Maximum - 2, or otherwise steps by one.
                    If NumericUpDownMM.Value = NumericUpDownMM.Maximum - 1 Then
                        NumericUpDownMM.Value = NumericUpDownMM.Minimum
                        If NumericUpDownHH.Value = NumericUpDownHH.Maximum - 1 Then
                            NumericUpDownHH.Value = NumericUpDownHH.Minimum + 1
                        ElseIf NumericUpDownHH.Value = NumericUpDownHH.Maximum - 2 Then
                            NumericUpDownHH.Value += 1
                            ChangeTimeDesignator(True)
                        Else
                            NumericUpDownHH.Value += 1
                        End If
                    End If
                Case Keys.Down
                    If CalbeVex.Instance.ParseDate(ReadTimeConsoleString(), False).AddMinutes(-1) <= RecordingStartTime Then
                        UpdateTimeConsoleString(RecordingStartTime)
                        NumericUpDownMM.Value += 1
                        Return
                    End If
                    ' Borrows from the hour, mirroring the Up case.
                    If NumericUpDownMM.Value = NumericUpDownMM.Minimum + 1 Then
                        NumericUpDownMM.Value = NumericUpDownMM.Maximum
                        If NumericUpDownHH.Value = NumericUpDownHH.Minimum + 1 Then
                            NumericUpDownHH.Value = NumericUpDownHH.Maximum - 1
                        ElseIf NumericUpDownHH.Value = NumericUpDownHH.Maximum - 1 Then
                            NumericUpDownHH.Value -= 1
                            ChangeTimeDesignator(False)
                        Else
                            NumericUpDownHH.Value -= 1
                        End If
                    End If
            End Select
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    Private Sub NumericUpDownMM_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles NumericUpDownMM.KeyUp
        Try
            UpdateCVPlayerCurrentPosition(ReadTimeConsoleString, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub NumericUpDownSS_Enter(sender As System.Object, e As System.EventArgs) Handles NumericUpDownSS.Enter
        TimerNoUserAction.Start()
    End Sub
    Private Sub NumericUpDownSS_Leave(sender As System.Object, e As System.EventArgs) Handles NumericUpDownSS.Leave
        ResetUserActionTimer()
    End Sub
    ''' <summary>
    ''' Seconds follow the same pattern, with carries cascading into the minutes and then the hours.
    ''' </summary>
    Private Sub NumericUpDownSS_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles NumericUpDownSS.KeyDown
        Try
            FreezeTimeUpdate()
            Select Case e.KeyCode
                Case Keys.Right
                    cmboBoxAMPM.Focus()
                Case Keys.Left
                    NumericUpDownMM.Focus()
                Case Keys.Up
                    If CalbeVex.Instance.ParseDate(ReadTimeConsoleString(), False).AddSeconds(1) >= GetLiveStreamingTime() Then
                        UpdateTimeConsoleString(GetLiveStreamingTime())
                        NumericUpDownSS.Value -= 1
                        Return
                    End If
                    ' A second rollover carries into the minute, and a minute rollover carries
                    ' further into the hour.
                    If NumericUpDownSS.Value = NumericUpDownSS.Maximum - 1 Then
                        NumericUpDownSS.Value = NumericUpDownSS.Minimum
                        If NumericUpDownMM.Value = NumericUpDownMM.Maximum - 1 Then
                            NumericUpDownMM.Value = NumericUpDownMM.Minimum + 1
                            If NumericUpDownHH.Value = NumericUpDownHH.Maximum - 1 Then
                                NumericUpDownHH.Value = NumericUpDownHH.Minimum + 1
                            ElseIf NumericUpDownHH.Value = NumericUpDownHH.Maximum - 2 Then
                                NumericUpDownHH.Value += 1
                                ChangeTimeDesignator(True)
                            Else
                                NumericUpDownHH.Value += 1
                            End If
                        Else
                            NumericUpDownMM.Value += 1
                        End If
                    End If
                Case Keys.Down
                    If CalbeVex.Instance.ParseDate(ReadTimeConsoleString(), False).AddSeconds(-1) <= RecordingStartTime Then
                        UpdateTimeConsoleString(RecordingStartTime)
                        NumericUpDownSS.Value += 1
                        Return
                    End If
                    If NumericUpDownSS.Value = NumericUpDownSS.Minimum + 1 Then
                        NumericUpDownSS.Value = NumericUpDownSS.Maximum
                        If NumericUpDownMM.Value = NumericUpDownMM.Minimum + 1 Then
                            NumericUpDownMM.Value = NumericUpDownMM.Maximum - 1
                            If NumericUpDownHH.Value = NumericUpDownHH.Minimum + 1 Then
                                NumericUpDownHH.Value = NumericUpDownHH.Maximum - 1
                            ElseIf NumericUpDownHH.Value = NumericUpDownHH.Maximum - 1 Then
                                NumericUpDownHH.Value -= 1
                                ChangeTimeDesignator(False)
                            Else
                                NumericUpDownHH.Value -= 1
                            End If
                        Else
                            NumericUpDownMM.Value -= 1
                        End If
                    End If
            End Select
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Passing isSeconds as True makes the seek land one second after the console time.
    ''' </summary>
    Private Sub NumericUpDownSS_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles NumericUpDownSS.KeyUp
        Try
            UpdateCVPlayerCurrentPosition(ReadTimeConsoleString, False, True)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub cmboBoxAMPM_Enter(sender As System.Object, e As System.EventArgs) Handles cmboBoxAMPM.Enter
        TimerNoUserAction.Start()
    End Sub
    Private Sub cmboBoxAMPM_Leave(sender As System.Object, e As System.EventArgs) Handles cmboBoxAMPM.Leave
        ResetUserActionTimer()
    End Sub
    ''' <summary>
    ''' Left and Right cycle focus around the four console fields; marking the keys handled stops
    ''' the combo box from also acting on them.
    ''' </summary>
    Private Sub cmboBoxAMPM_KeyDown(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles cmboBoxAMPM.KeyDown
        Try
            FreezeTimeUpdate()
            Select Case e.KeyCode
                Case Keys.Left
                    NumericUpDownSS.Focus()
                    e.Handled = True
                Case Keys.Right
                    NumericUpDownHH.Focus()
                    e.Handled = True
            End Select
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    Private Sub cmboBoxAMPM_KeyUp(sender As System.Object, e As System.Windows.Forms.KeyEventArgs) Handles cmboBoxAMPM.KeyUp
        Try
            UpdateCVPlayerCurrentPosition(ReadTimeConsoleString, False, False)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the key handlers, a committed AM/PM choice also writes the clamped result back into
    ''' the console.
    ''' </summary>
    Private Sub cmboBoxAMPM_SelectionChangeCommitted(sender As System.Object, e As System.EventArgs) Handles cmboBoxAMPM.SelectionChangeCommitted
        UpdateCVPlayerCurrentPosition(ReadTimeConsoleString, True, False)
    End Sub
#End Region

#Region "smooth player event"
    ''' <summary>
    ''' Called by the page script on each state change. The anchor button is enabled only while the
    ''' player is playing. PlayAndWait and PauseAndWait poll SmoothPlayerState, so this callback is
    ''' what releases them. The status label is updated from a queued work item.
    ''' </summary>
    Public Sub SmoothPlayer_StateChanged(ByVal ssmes As SmoothStreamingMediaElementState)
        SmoothPlayerState = ssmes

        Dim msg As String = GetSmoothPlayerStateDesc()
        If SmoothPlayerState = SmoothStreamingMediaElementState.Playing Then
            msg = msg + "..."
            btnSetAnchorPoint.Enabled = True
        ElseIf SmoothPlayerState = SmoothStreamingMediaElementState.Buffering Then
            msg = msg + "..."
            btnSetAnchorPoint.Enabled = False
        Else
            btnSetAnchorPoint.Enabled = False
        End If

        ThreadFactory.QueueUserWorkItem(Sub() UpdatePlayerStatus(msg))
    End Sub

#Region "smoothPlayer event"
    ''' <summary>
    ''' Marks the player as failed so that FormClosed will not call into the script again, then
    ''' tells the user to restart.
    ''' </summary>
    Public Sub SmoothPlayer_SmoothStreamingErrorOccurred(errMsg As String)
        LnLog("SmoothPlayer_SmoothStreamingErrorOccurred")
        Log(errMsg)
        IsFatalErrorOrAborted = True
        MsgBox(String.Format("{0} has detected a fatal error. Please restart the {1} and try again.{2}{3}", "ElvaRia 24-7 Live Preview", "ElvaRia 24-7 Live Preview", vbCrLf & vbCrLf, errMsg), MsgBoxStyle.Information, "ElvaRia 24-7 Live Preview")
    End Sub
    Public Sub SmoothPlayer_SeekCompleted(seekPos As Long)
    End Sub
    Public Sub SmoothPlayer_MediaOpened()
        LnLog("SmoothPlayer_MediaOpened")
    End Sub
    Public Sub SmoothPlayer_MediaEnded()
        LnLog("SmoothPlayer_MediaEnded")
    End Sub
    Public Sub SmoothPlayer_ChunkDownloadFailed()
        LnLog("SmoothPlayer_ChunkDownloadFailed")
    End Sub
    ''' <summary>
    ''' Like a script error, a reported unhandled exception marks the player as failed, but it is
    ''' only logged.
    ''' </summary>
    Public Sub Application_UnhandledException(errMsg As String)
        IsFatalErrorOrAborted = True
        LnLog("Application_UnhandledException " + errMsg)
    End Sub

    ''' <summary>
    ''' Each wrapper calls the script function of the same name. Document access needs the browser's
    ''' own thread, so a call from any other thread re-enters the wrapper through Invoke and blocks
    ''' until it has run there.
    ''' </summary>
    Protected Sub SmoothPlayer_Play()
        If WebBrowser1.InvokeRequired Then
            WebBrowser1.Invoke(New Action(AddressOf SmoothPlayer_Play))
        Else
            WebBrowser1.Document.InvokeScript("SmoothPlayer_Play", New [Object]() {""})
        End If
    End Sub

    Protected Sub SmoothPlayer_Pause()
        If WebBrowser1.InvokeRequired Then
            WebBrowser1.Invoke(New Action(AddressOf SmoothPlayer_Pause))
        Else
            WebBrowser1.Document.InvokeScript("SmoothPlayer_Pause", New [Object]() {""})
        End If
    End Sub

    Protected Function SmoothPlayer_StartSeekToLive() As Boolean
        If WebBrowser1.InvokeRequired Then
            Return CBool(WebBrowser1.Invoke(New Func(Of Boolean)(AddressOf SmoothPlayer_StartSeekToLive)))
        Else
            Return CType(WebBrowser1.Document.InvokeScript("SmoothPlayer_StartSeekToLive", New [Object]() {""}), Boolean)
        End If
    End Function

    ''' <summary>
    ''' Returns 0 once the browser is gone, so timers and workers that poll after CloseLivePlayer
    ''' get a zero position instead of touching a disposed control.
    ''' </summary>
    Protected Function SmoothPlayer_Position() As Long
        If IsNothing(WebBrowser1) OrElse WebBrowser1.IsDisposed Then
            Return 0
        End If
        If WebBrowser1.InvokeRequired Then
            Return CLng(WebBrowser1.Invoke(New Func(Of Long)(AddressOf SmoothPlayer_Position)))
        Else
            Return CType(WebBrowser1.Document.InvokeScript("SmoothPlayer_Position", New [Object]() {""}), Long)
        End If
    End Function




    Protected Sub SmoothPlayer_SetNewPosition(newPositionTicks As Long)
        If WebBrowser1.InvokeRequired Then
            WebBrowser1.Invoke(New Action(Of Long)(AddressOf SmoothPlayer_SetNewPosition), newPositionTicks)
        Else
            WebBrowser1.Document.InvokeScript("SmoothPlayer_SetNewPosition", New [Object]() {newPositionTicks})
        End If
    End Sub

    Protected Function SmoothPlayer_EndPosition() As Long
        If WebBrowser1.InvokeRequired Then
            Return CLng(WebBrowser1.Invoke(New Func(Of Long)(AddressOf SmoothPlayer_EndPosition)))
        Else
            Return CType(WebBrowser1.Document.InvokeScript("SmoothPlayer_EndPosition", New [Object]() {""}), Long)
        End If
    End Function

    ''' <summary>
    ''' Wrappers without an InvokeRequired check must be called on the UI thread.
    ''' </summary>
    Protected Function SmoothPlayer_NaturalDuration() As Long
        Return CType(WebBrowser1.Document.InvokeScript("SmoothPlayer_NaturalDuration", New [Object]() {""}), Long)
    End Function

    Protected Function SmoothPlayer_TrailingWindowDuration() As Long
        Return CType(WebBrowser1.Document.InvokeScript("SmoothPlayer_TrailingWindowDuration", New [Object]() {""}), Long)
    End Function


    Protected Function SmoothPlayer_BufferingProgress() As Double
        Return CType(WebBrowser1.Document.InvokeScript("SmoothPlayer_BufferingProgress", New [Object]() {""}), Long)
    End Function

    Protected Function SmoothPlayer_BufferingTime() As Long
        Return CType(WebBrowser1.Document.InvokeScript("SmoothPlayer_BufferingTime", New [Object]() {""}), Long)
    End Function

    Protected Function SmoothPlayer_ClipPosition() As Long
        Return CType(WebBrowser1.Document.InvokeScript("SmoothPlayer_ClipPosition", New [Object]() {""}), Long)
    End Function

    Protected Function SmoothPlayer_LiveBackOff() As Long
        Return CType(WebBrowser1.Document.InvokeScript("SmoothPlayer_LiveBackOff", New [Object]() {""}), Long)
    End Function

    Protected Function SmoothPlayerLivePlaybackOffset() As Long
        Return CType(WebBrowser1.Document.InvokeScript("SmoothPlayerLivePlaybackOffset", New [Object]() {""}), Long)
    End Function

    ''' <summary>
    ''' A fixed list, not read from the script.
    ''' </summary>
    Protected Function SmoothPlayer_SupportedPlaybackRates() As Double()
        Return New Double() {-8, -4, 0.5, 1, 4, 8}
    End Function

    Protected Sub SmoothPlayer_SetRecordingStartTimeTicks(value As Long)
        If WebBrowser1.InvokeRequired Then
            WebBrowser1.Invoke(New Action(Of Long)(AddressOf SmoothPlayer_SetRecordingStartTimeTicks), value)
        Else
            WebBrowser1.Document.InvokeScript("SmoothPlayer_SetRecordingStartTimeTicks", New [Object]() {value})
        End If
    End Sub

    Protected Sub SmoothPlayer_SetSmoothStreamingSource(value As String)
        If WebBrowser1.InvokeRequired Then
            WebBrowser1.Invoke(New Action(Of String)(AddressOf SmoothPlayer_SetSmoothStreamingSource), value)
        Else
            WebBrowser1.Document.InvokeScript("SmoothPlayer_SetSmoothStreamingSource", New [Object]() {value})
            Log("SmoothPlayer_SetSmoothStreamingSource: " + value)
        End If
    End Sub

    Protected Sub SmoothPlayer_SetPlaybackMode(value As String)
        If WebBrowser1.InvokeRequired Then
            WebBrowser1.Invoke(New Action(Of String)(AddressOf SmoothPlayer_SetPlaybackMode), value)
        Else
            WebBrowser1.Document.InvokeScript("SmoothPlayer_SetPlaybackMode", New [Object]() {value})
            Log("SmoothPlayer_SetPlaybackMode: " + value)
        End If
    End Sub

    Protected Sub SmoothPlayer_DisposeSSME()
        If WebBrowser1.InvokeRequired Then
            WebBrowser1.Invoke(New Action(Of String)(AddressOf SmoothPlayer_DisposeSSME), New [Object]() {})
        Else
            WebBrowser1.Document.InvokeScript("SmoothPlayer_DisposeSSME", New [Object]() {""})
            Log("SmoothPlayer_DisposeSSME")
        End If
    End Sub

    ''' <summary>
    ''' Formats the enum as a Double string and hands it to the string overload; Right, for example,
    ''' becomes "1".
    ''' </summary>
    Protected Sub SmoothPlayer_SetAudioBanlance(value As SmoothStreamingPlayerAudioBalances)
        SmoothPlayer_SetAudioBanlance(CDbl(value).ToString)
    End Sub
    Protected Sub SmoothPlayer_SetAudioBanlance(value As String)
        If WebBrowser1.InvokeRequired Then
            WebBrowser1.Invoke(New Action(Of String)(AddressOf SmoothPlayer_SetAudioBanlance), value)
        Else
            WebBrowser1.Document.InvokeScript("SmoothPlayer_SetAudioBanlance", New [Object]() {value})
            Log("SmoothPlayer_SetAudioBanlance: " + value)
        End If
    End Sub

#End Region
#End Region

#Region "ui"
    ''' <summary>
    ''' Saves the final position into StreamPosition before tearing down the script's media element
    ''' and the browser; from then on SmoothPlayer_Position returns 0.
    ''' </summary>
    Private Sub CloseLivePlayer()
        StreamPosition = GetStreamingPosition()
        SmoothPlayer_DisposeSSME()
        If Not IsNothing(WebBrowser1) Then
            WebBrowser1.Dispose()
            WebBrowser1 = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Returns without effect before the label has a window handle or when there is no message,
    ''' because it can run from a queued work item at any time.
    ''' </summary>
    Private Sub UpdatePlayerStatus(ByVal msg As String)
        Try
            If Not lblStatusValue.IsHandleCreated Then
                Return
            End If
            If IsNothing(msg) Then
                Return
            End If
            CalbeVex.Instance.UpdateComponentText(lblStatusValue, msg)
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    Private Sub UpdateAnchorTimeLabel(ByVal timeValue As String)
        If Not lblAnchorPoint.Visible Then
            CalbeVex.Instance.UpdateComponentVisible(lblAnchorPoint, True)
            lblAnchorPoint.BringToFront()
        End If
        CalbeVex.Instance.UpdateComponentText(lblAnchorPoint, "Anchor point set at " & timeValue)
    End Sub
    Private Function GetPlayerPositionFormated() As String
        Return GetFormatedTimeSpan(GetStreamingPosition())
    End Function
    Private Function GetPlayerRealTimePositionFormated() As String
        Return GetFormatedDateTime(GetStreamingPositionABS())
    End Function
    ''' <summary>
    ''' Treats the ticks as a time of day counted from DateTime zero, so 36,000,000,000 ticks (one
    ''' hour) give "01:00:00"; spans of 24 hours or more wrap around.
    ''' </summary>
    Private Function GetFormatedTimeSpan(ticks As Long) As String
        Dim ts As DateTime = New DateTime(ticks)
        Return ts.ToString("HH:mm:ss")
    End Function

    Private Function GetFormatedDateTime(ticks As Long) As String
        Dim ts As DateTime = New DateTime(ticks)
        Return ts.ToString("HH:mm:ss dd/MM/yyyy")
    End Function
    Private Function GetStreamingPosition() As Long
        Return SmoothPlayer_Position()
    End Function
    ''' <summary>
    ''' Absolute time of the current position in ticks: the start time plus the relative position.
    ''' </summary>
    Private Function GetStreamingPositionABS() As Long
        Return RecordingStartTime.Ticks + GetStreamingPosition()
    End Function

#End Region

#Region "footpedal imp"

    ''' <summary>
    ''' Acts only when this window is the most recent player for its tuner. A press with no button
    ''' recorded as down resets the flags and pauses. Start/stop with rewind or fast-forward already
    ''' held starts continuous navigation; otherwise it plays. Fast-forward or rewind with
    ''' start/stop held jumps FootpedalQuickJumpPeriod with a forced seek and plays. Pressed alone,
    ''' either one jumps without forcing and starts the short-stroke counter, which turns a long
    ''' hold into continuous navigation.
    ''' </summary>
    Private Sub OnFootPedalPressed(sender As Object, e As FootpedalEventArgs)
        Try
            If Not IsLastRunningInstance() Then
                Return
            End If

            Dim foot As Footpedal = Footpedals.Pedals(e.index)
            If IsFootPedalAtInvalidStatus(foot) Then
                Me.WaitForPlayWhileNavigateToComplete(False)
                Me.PauseAndWait()
                Return
            End If

            If e.button.IsStartStop Then
                If foot.FastForwardPressed Then
                    Me.StartPlayWhileNavigate()
                ElseIf foot.RewindPressed Then
                    Me.StartPlayWhileNavigate()
                ElseIf Not Me.IsPlayerState_Playing Then
                    Me.PlayAndWait()
                End If
                mFootPedalStatus = mFootPedalStatus Or FootPedalStatus.StartStop

            ElseIf e.button.IsFastForward Then
                If foot.StartStopPressed Then
                    Me.NavigateOn(FootpedalQuickJumpPeriod, True)
                    Me.StartShortStrokeCountingTimer(0)
                    Me.PlayAndWait()
                ElseIf foot.FastForwardPressed Then
                    Me.NavigateOn(FootpedalQuickJumpPeriod, False)
                    Me.StartShortStrokeCountingTimer(0)
                End If
                mFootPedalStatus = mFootPedalStatus Or FootPedalStatus.FastForward

            ElseIf e.button.IsRewind Then
                If foot.StartStopPressed Then
                    Me.NavigateOn(0 - FootpedalQuickJumpPeriod, True)
                    Me.StartShortStrokeCountingTimer(0)
                    Me.PlayAndWait()
                ElseIf foot.RewindPressed Then
                    Me.NavigateOn(0 - FootpedalQuickJumpPeriod, False)
                    Me.StartShortStrokeCountingTimer(0)
                End If
                mFootPedalStatus = mFootPedalStatus Or FootPedalStatus.Rewind
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Every release first stops the short-stroke counter, ends any navigation worker and pauses.
    ''' The released button's flag is then toggled off, and the remaining flags decide what resumes:
    ''' playback from the current position, or a jump followed by continuous navigation forward or
    ''' back. A release that leaves no button down ends at the invalid-status check.
    ''' </summary>
    Private Sub OnFootPedalRelease(sender As Object, e As FootpedalEventArgs)
        Try
            If Not IsLastRunningInstance() Then
                Return
            End If
            Me.StopShortStrokeCountingTimer()

            Dim foot As Footpedal = Footpedals.Pedals(e.index)
            Dim button = foot.GetActiveFootPedalButton()
            If IsFootPedalAtInvalidStatus(foot) Then
                Me.WaitForPlayWhileNavigateToComplete(False)
                Me.PauseAndWait()
                Return
            End If

            Me.WaitForPlayWhileNavigateToComplete(False)
            Me.PauseAndWait()
            If e.button.IsRewind Then
                mFootPedalStatus = mFootPedalStatus Xor FootPedalStatus.Rewind
            ElseIf e.button.IsFastForward Then
                mFootPedalStatus = mFootPedalStatus Xor FootPedalStatus.FastForward
            ElseIf e.button.IsStartStop Then
                mFootPedalStatus = mFootPedalStatus Xor FootPedalStatus.StartStop
                ' When releasing start/stop leaves the flags at their initial value, the player
                ' steps back FootpedalRewindAndPausePeriod.
                If fpc.IsFootPedalInitial(mFootPedalStatus) Then
                    Me.NavigateOn(0 - FootpedalRewindAndPausePeriod)
                End If
            End If

            If fpc.IsFootPedalPlay(mFootPedalStatus) Then
                Me.UpdateCVPlayerCurrentPosition(SmoothPlayer_Position(), True)
                Me.PlayAndWait()
            ElseIf fpc.IsFootPedalFF(mFootPedalStatus) Then
                Me.NavigateOn(FootpedalQuickJumpPeriod)
                Me.StartPlayWhileNavigate()
            ElseIf fpc.IsFootPedalRW(mFootPedalStatus) Then
                Me.NavigateOn(0 - FootpedalQuickJumpPeriod)
                Me.StartPlayWhileNavigate()
            End If

            If fpc.IsFootPedalInitial(mFootPedalStatus) Then
                'update mFootPedalStatus
                Me.ResetFootPedalStatus()
            End If
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Function IsFootPedalPressed() As Boolean
        If Not fpc.IsFootPedalDetected(False) Then
            Return False
        End If
        Dim Pedal1 As Footpedal = Footpedals.Pedals(0)
        Return Not IsNothing(Pedal1) AndAlso Pedal1.StartStopPressed OrElse Pedal1.RewindPressed OrElse Pedal1.FastForwardPressed
    End Function

    ''' <summary>
    ''' Treats "no button down" as an invalid state and resets the flags. An exception while reading
    ''' the pedal is also treated as invalid, so callers pause.
    ''' </summary>
    Private Function IsFootPedalAtInvalidStatus(ByVal pedal As Footpedal) As Boolean
        Try
            If (Not pedal.RewindPressed AndAlso Not pedal.FastForwardPressed AndAlso Not pedal.StartStopPressed) Then
                Log("bad foot pedal status!")
                Me.ResetFootPedalStatus()
                Return True
            End If
            Return False
        Catch ex As Exception
            LogException(ex)
            Return True
        End Try
    End Function
    Private Sub ResetFootPedalStatus()
        Try
            Me.mFootPedalStatus = FootPedalStatus.Initial
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Runs once per timer event, and the sync point drops overlapping events. After 8 events since
    ''' the timer started, the timer stops and continuous navigation begins, so a quick tap is
    ''' released before that point while a long hold keeps moving. Only the event that took the
    ''' claim releases it.
    ''' </summary>
    Private Sub shortStrokeTimer_MyTimerElapsed(ByVal sender As Object, ByVal e As TimeElapsedEventArgs) Handles shortStrokeTimer.MyTimerElapsed
        Dim claimed As Boolean = False
        Try
            If Not Me.shortStrokeTimer.Enabled Then
                Return
            End If
            If Interlocked.CompareExchange(syncPointShortStrokeCounting, 1, 0) <> 0 Then
                Log("shortstroke timer: reentrancy!!!")
                Return
            End If
            claimed = True
            shortStrokeCounter += 1
            If shortStrokeCounter >= 8 Then
                shortStrokeTimer.Stop()
                Me.StartPlayWhileNavigate()
            End If
        Catch ex As Exception
            LogException(ex)
        Finally
            If claimed Then
                syncPointShortStrokeCounting = 0
            End If
        End Try
    End Sub
    ''' <summary>
    ''' A positive dueTime blocks the calling thread first and then rechecks the pedal, skipping the
    ''' start if nothing is pressed; callers here pass 0. The sync point and counter are reset
    ''' before the timer starts.
    ''' </summary>
    Private Sub StartShortStrokeCountingTimer(Optional ByVal dueTime As Long = 0)
        Try
            If IsNothing(shortStrokeTimer) Then
                Return
            End If
            If dueTime > 0 Then
                Thread.Sleep(CType(dueTime, Integer))
                If IsFootPedalAtInvalidStatus(Footpedals.Pedals(0)) Then
                    Return
                End If
            End If
            syncPointShortStrokeCounting = 0
            shortStrokeCounter = 0
            shortStrokeTimer.Start()
        Catch ex As ThreadAbortException
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Stops the timer, then claims the sync point with -1, so an elapsed handler already running
    ''' finishes first and any later one finds the point taken. After 2000 spins of at least 1 ms
    ''' each, the point is forced free so the next claim succeeds. The point and the counter both
    ''' end at 0.
    ''' </summary>
    Private Sub StopShortStrokeCountingTimer()
        LnLog("StopShortStrokeCountingTimer...")
        If Not IsNothing(Me.shortStrokeTimer) AndAlso Me.shortStrokeTimer.Enabled Then
            Log("shortStrokeTimer is started.")
            shortStrokeTimer.Stop()
            Dim count As Integer = 0
            While Interlocked.CompareExchange(syncPointShortStrokeCounting, -1, 0) <> 0 'wait until shortStrokeTimer_MyTimerElapsed exits.
                Thread.Sleep(1)
                count += 1
                If count = 2000 Then
                    syncPointShortStrokeCounting = 0
                End If
            End While
            Log(String.Format("waited {0} times for short stroke timer to exit.", count))
            syncPointShortStrokeCounting = 0
        Else
            Log("shortstrok timer is not started.")
        End If
        shortStrokeCounter = 0
        LogLn("StopShortStrokeCountingTimer done.")
    End Sub
#End Region

#Region "Footpedal control"
    ''' <summary>
    ''' Jumps fSpan ticks from the current player position; a negative span moves back.
    ''' </summary>
    Private Sub NavigateOn(ByVal fSpan As Long, Optional ByVal forceToSeek As Boolean = True)
        Me.UpdateCVPlayerCurrentPosition(SmoothPlayer_Position() + fSpan, forceToSeek)
    End Sub

    Private Sub LogFootPedalStatus(ByVal value As FootPedalStatus)
        Log("footpdeal: " + System.Enum.GetName(GetType(FootPedalStatus), CType(value, [Enum])))
    End Sub

    ''' <summary>
    ''' Pedal handlers are attached only if the pedal initializes, and RemoveFootpedalHandlers
    ''' detaches them only if the pedal is detected.
    ''' </summary>
    Private Sub InitFootPedal()
        If fpc.InitFootPedal Then
            fpc.OnFootpedalPressed(AddressOf OnFootPedalPressed, True)
            fpc.OnFootpedalReleased(AddressOf OnFootPedalRelease, True)
        End If
    End Sub

    Private Sub RemoveFootpedalHandlers()
        If fpc.IsFootPedalDetected(False) Then
            fpc.OnFootpedalPressed(AddressOf OnFootPedalPressed, False)
            fpc.OnFootpedalReleased(AddressOf OnFootPedalRelease, False)
        End If
    End Sub
    Private Function IsPlayerState_Playing() As Boolean
        Return SmoothPlayerState = SmoothStreamingMediaElementState.Playing
    End Function
    Private Function IsPlayerState_Paused() As Boolean
        Return SmoothPlayerState = SmoothStreamingMediaElementState.Paused
    End Function

    ''' <summary>
    ''' onPlayAndSeek limits each player to one queued worker; WaitForPlayWhileNavigateToComplete
    ''' clears the flag.
    ''' </summary>
    Private Sub StartPlayWhileNavigate()
        If onPlayAndSeek Then
            Return
        End If
        onPlayAndSeek = True
        ThreadFactory.QueueUserWorkItem(AddressOf OnPlayWhileNavigate)
    End Sub
    ''' <summary>
    ''' Loop that keeps stepping the position while fast-forward or rewind is held. Each pass claims
    ''' the sync point and releases it at the end, so a waiting thread can claim it between passes,
    ''' which makes the next pass exit. With start/stop also held, each step is followed by
    ''' FootpedalPlayPeriod of playback and then a seek to the exact end of that span.
    ''' </summary>
    Private Sub OnPlayWhileNavigate()
        Try
            Dim timePoint1 As Long = 0
            Dim pos As Long = SmoothPlayer_Position()

            Do While onPlayAndSeek
                Try
                    If Interlocked.CompareExchange(syncPointPlayWhileNavigate, 1, 0) <> 0 Then
                        Log("syncPointPlayWhileNavigate: reentrancy!!!")
                        Exit Sub
                    End If
                Catch ex As Exception
                    LogException(ex)
                End Try

                Dim foot As Footpedal = Footpedals.Pedals(0)
                If foot.FastForwardPressed Then
                    ' timePoint1 marks where the previous play span ended; if the player has
                    ' already run 1 second or more past it, this step's jump is skipped.
                    If (timePoint1 > 0 AndAlso pos > timePoint1) AndAlso (New TimeSpan(pos - timePoint1).TotalSeconds >= 1) Then
                        Log("skip seeking.")
                    Else
                        pos += Me.FootpedalQuickJumpPeriod
                        Me.UpdateCVPlayerCurrentPosition(pos, True)
                    End If
                ElseIf foot.RewindPressed Then
                    ' Rewind steps back an extra half second when the jump is 2 seconds or less:
                    ' with a 1-second period (10,000,000 ticks), each pass moves back 15,000,000
                    ' ticks, or 1.5 seconds.
                    Dim delta As Long = FootpedalQuickJumpPeriod
                    If (FootpedalQuickJumpPeriod <= 20000000) Then
                        delta += 5000000 'add 0.5 second advance
                    End If
                    pos -= delta
                    Me.UpdateCVPlayerCurrentPosition(pos, True)
                Else
                    Log("pedal invalid button!")
                    Exit Do
                End If

                If foot.StartStopPressed Then
                    If onPlayAndSeek Then
                        Dim timePoint2 As Long = pos + Me.FootpedalPlayPeriod
                        timePoint1 = timePoint2
                        If (Me.FootpedalPlayPeriod > 0) Then
                            Me.PauseAndWait()
                            Me.PlayAndWait()

                            ' Polls every 10 ms while pumping messages, and stops early with a
                            ' pause if navigation is cancelled.
                            Do While pos < timePoint2
                                Thread.Sleep(10)
                                Application.DoEvents()
                                If Not onPlayAndSeek Then
                                    Me.PauseAndWait()
                                    Exit Do
                                End If
                                pos = SmoothPlayer_Position()
                            Loop
                            ' If playback overshot or fell short of the span's end, it seeks
                            ' exactly to that end so the next step starts from a known point.
                            If pos <> timePoint2 Then
                                UpdateCVPlayerCurrentPosition(timePoint2, False)
                                pos = SmoothPlayer_Position()
                            End If
                        End If
                    Else
                        Exit Do
                    End If
                End If
                Me.syncPointPlayWhileNavigate = 0
            Loop
        Catch ex As Exception
            LogException(ex)
        Finally
            Me.syncPointPlayWhileNavigate = 0
        End Try
    End Sub

    ''' <summary>
    ''' Holds the shared lock while waiting for SmoothPlayer_StateChanged to report Playing; the
    ''' wait has no timeout.
    ''' </summary>
    Private Sub PlayAndWait()
        SyncLock syncLockPlay
            SmoothPlayer_Play()
            Do While Not IsPlayerState_Playing()
                Thread.Sleep(50)
            Loop
        End SyncLock
    End Sub

    Private Sub PauseAndWait()
        SyncLock syncLockPlay
            SmoothPlayer_Pause()
            Do While Not IsPlayerState_Paused()
                Thread.Sleep(50)
            Loop
        End SyncLock
    End Sub
    ''' <summary>
    ''' Parses console text of the form hour:minute:second designator, date, and seeks there. The
    ''' date label can be a day off, so a time outside the recording is shifted by one day when that
    ''' brings it inside. Example: recording started 22:00 on day D and the live edge is 01:00 on
    ''' D+1; the console reads 00:30 on D, which is before the start, while 00:30 on D+1 lies
    ''' inside, so that time is used. Text that does not parse is ignored.
    ''' </summary>
    Private Sub UpdateCVPlayerCurrentPosition(ByVal newPostion As String, ByVal updateConsoleTime As Boolean, ByVal isSeconds As Boolean)

        Dim d1 As DateTime
        If DateTime.TryParse(newPostion, d1) Then
            If d1 <= RecordingStartTime Then
                If d1.AddDays(1) <= RecordingStartTime Then
                    d1 = RecordingStartTime
                ElseIf d1.AddDays(1) >= GetLiveStreamingTime() Then
                    d1 = GetLiveStreamingTime()
                Else
                    d1 = d1.AddDays(1)
                End If
                If updateConsoleTime Then
                    UpdateTimeConsoleString(d1)
                End If
            ElseIf d1 >= GetLiveStreamingTime() Then
                If d1.AddDays(-1) >= GetLiveStreamingTime() Then
                    d1 = GetLiveStreamingTime()
                ElseIf d1.AddDays(-1) <= RecordingStartTime Then
                    d1 = RecordingStartTime
                Else
                    d1 = d1.AddDays(-1)
                End If
                If updateConsoleTime Then
                    UpdateTimeConsoleString(d1)
                End If
            End If

            ' Final clamp: the time never goes before the start, and a time later than the server
            ' clock is pulled back to 600,000,000 ticks (60 seconds) before server time. The ticks
            ' are then made relative to RecordingStartTime.
            If d1 < RecordingStartTime Then
                d1 = RecordingStartTime
            ElseIf d1 > Get247ServerClockTime() Then
                d1 = New DateTime(Get247ServerClockTime.Ticks - 600000000)
            End If

            UpdateCVPlayerCurrentPosition(If(isSeconds, d1.AddSeconds(1).Ticks, d1.Ticks) - RecordingStartTime.Ticks)
        End If
    End Sub
    ''' <summary>
    ''' Returns early when the player is already at the target, unless the seek is forced; a forced
    ''' seek pauses first. It then repeats set-position requests, pumping messages between them,
    ''' until the player reports the exact target or two seconds of clock time have passed, so a
    ''' target that cannot be reached is abandoned.
    ''' </summary>
    Private Sub UpdateCVPlayerCurrentPosition(ByVal newPosition As Long, Optional ByVal forceToSeek As Boolean = False)
        Dim serverNowTime As DateTime = Get247ServerClockTime()
        Dim prePos As Long = SmoothPlayer_Position()
        If Not forceToSeek AndAlso prePos = newPosition Then
            Return
        End If

        If forceToSeek Then
            PauseAndWait()
        End If


        Do While prePos <> newPosition AndAlso New TimeSpan(Get247ServerClockTime().Ticks - serverNowTime.Ticks).TotalSeconds < 2 'ignore expensive (more than 2 seconds) seek request
            Thread.Sleep(1)
            SmoothPlayer_SetNewPosition(newPosition)
            Application.DoEvents()
            prePos = SmoothPlayer_Position()
        Loop
    End Sub
#End Region

#Region "smooth player control"

    Private Function GetSmoothPlayerStateDesc() As String
        Return [Enum].GetName(GetType(SmoothStreamingMediaElementState), CType(SmoothPlayerState, [Enum]))
    End Function

    ''' <summary>
    ''' Sets mode, start time and source in that order, then the audio balance: a player that is not
    ''' the only one open starts on the right channel, while the others move left through
    ''' OnPlayerEntered.
    ''' </summary>
    Protected Sub SmoothPlayerInitSmoothPlayer()
        SmoothPlayer_SetPlaybackMode(Int(playbackMode).ToString)
        SmoothPlayer_SetRecordingStartTimeTicks(RecordingStartTime.Ticks)
        SmoothPlayer_SetSmoothStreamingSource(CalbeVex.Instance.GetTunerSmoothStreamingSource(TunerFriendlyID, CV247IP4Address))
        SmoothPlayer_SetAudioBanlance(If(instanceCount > 1, SmoothStreamingPlayerAudioBalances.Right, SmoothStreamingPlayerAudioBalances.EqualVolume))
    End Sub

    Private Function GetSmoothStreamingPlaybackModeDescription() As String
        Dim strSSPlaybackMode As String
        Select Case playbackMode
            Case LiveStreamingModes.AudioVideo
                strSSPlaybackMode = "Audio and Video"
            Case LiveStreamingModes.AudioOnly
                strSSPlaybackMode = "Audio only"
            Case LiveStreamingModes.VideoOnly
                strSSPlaybackMode = "Video only"
            Case Else
                strSSPlaybackMode = "Audio and Video"
        End Select
        Return strSSPlaybackMode
    End Function

    ''' <summary>
    ''' AudioOnly always gets the minimum size; VeryGood keeps the designer size, Best uses 930 by
    ''' 697, and any other quality gets the minimum.
    ''' </summary>
    Private Sub ResizeVideoFrameSize(streamingQuality As LiveStreamingQuality)
        Dim newframeHeight As Integer = Me.MinimumSize.Height
        Dim newframeWidth As Integer = Me.MinimumSize.Width
        If playbackMode <> LiveStreamingModes.AudioOnly Then
            Select Case streamingQuality
                Case LiveStreamingQuality.VeryGood
                    newframeHeight = Me.Height
                    newframeWidth = Me.Width
                Case LiveStreamingQuality.Best
                    newframeHeight = 697
                    newframeWidth = 930
            End Select
        End If
        Me.Size = New Size(newframeWidth, newframeHeight)
        Me.CenterToScreen()
    End Sub
    ''' <summary>
    ''' Centres the anchor label horizontally over the browser using the measured text width: a
    ''' browser 800 wide at X 10 with a 200-pixel label puts the label at X 310.
    ''' </summary>
    Private Sub RelocateAnchorLabel()
        Dim graphicx As System.Drawing.Graphics = Nothing
        Try
            graphicx = Me.CreateGraphics()
            Dim labelWidth As Integer = graphicx.MeasureString(Me.lblAnchorPoint.Text, Me.lblAnchorPoint.Font).Width
            Me.lblAnchorPoint.Location = New Point((Me.WebBrowser1.Width - labelWidth) / 2 + Me.WebBrowser1.Location.X, lblAnchorPoint.Location.Y)
        Catch ex As Exception
            LogException(ex)
        Finally
            If Not IsNothing(graphicx) Then
                graphicx.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Asks the navigation worker to stop, then spins until it can claim the sync point with -1;
    ''' while -1 is held, any further pass of the worker exits. Only when exitApp is True does it
    ''' force the point free after 2000 spins; otherwise it waits for as long as the worker holds
    ''' the point. The point is left at 0.
    ''' </summary>
    Private Sub WaitForPlayWhileNavigateToComplete(Optional ByVal exitApp As Boolean = False)
        If onPlayAndSeek Then
            onPlayAndSeek = False
            Dim count As Integer = 0
            While Interlocked.CompareExchange(syncPointPlayWhileNavigate, -1, 0) <> 0 'wait until PlayWhileNavigate exits.
                Thread.Sleep(1)
                count += 1
                If exitApp AndAlso count = 2000 Then
                    syncPointPlayWhileNavigate = 0
                End If
            End While
            Log(String.Format("waited {0} times for PlayWhileNavigate to exit.", count))
            syncPointPlayWhileNavigate = 0
        End If
    End Sub

#Region "CVSmooth"
    Private Function IsCMD_Play(cmd As SmoothStreamingCMD) As Boolean
        Return cmd = SmoothStreamingCMD.Play
    End Function

    Private Function IsCMD_Pause(cmd As SmoothStreamingCMD) As Boolean
        Return cmd = SmoothStreamingCMD.Pause
    End Function

    Private Function IsCMD_Seek(cmd As SmoothStreamingCMD) As Boolean
        Return cmd = SmoothStreamingCMD.Seek
    End Function

    ''' <summary>
    ''' Each arrival of another player sends this one to the left channel, and each departure
    ''' returns it to both channels.
    ''' </summary>
    Private Sub OnPlayerEntered(sender As Object, e As EventArgs)
        If sender IsNot Me Then
            SmoothPlayer_SetAudioBanlance(SmoothStreamingPlayerAudioBalances.Left)
        End If
    End Sub

    Private Sub OnPlayerExit(sender As Object, e As EventArgs)
        If sender IsNot Me Then
            SmoothPlayer_SetAudioBanlance(SmoothStreamingPlayerAudioBalances.EqualVolume)
        End If
    End Sub

#End Region


#End Region


#Region "logging"

    ''' <summary>
    ''' Synchronized locks on the instance, so lines written from the UI, timer and worker threads
    ''' do not interleave, and every write is flushed. The variants differ only in timestamp and
    ''' blank lines: LnLog adds a blank line before, LogLn adds one after, and Log2 writes raw text
    ''' with no timestamp.
    ''' </summary>
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Sub LogException(ByVal ex As Exception)
        If Not IsNothing(ex) AndAlso Not IsNothing(LogWriter) Then
            LogWriter.WriteLine(ex.ToString)
            LogWriter.Flush()
        End If
    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Sub Log(ByVal msg As String)
        If Not IsNothing(msg) AndAlso Not IsNothing(LogWriter) Then
            LogWriter.WriteLine(CalbeVex.Instance.NowTimeString + msg)
            LogWriter.Flush()
        End If
    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Sub Log2(ByVal msg As String)
        If Not IsNothing(msg) AndAlso Not IsNothing(LogWriter) Then
            LogWriter.Write(msg)
            LogWriter.Flush()
        End If
    End Sub

    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Sub LnLog(ByVal msg As String)
        If Not IsNothing(msg) AndAlso Not IsNothing(LogWriter) Then
            LogWriter.WriteLine(vbCrLf + CalbeVex.Instance.NowTimeString + msg)
            LogWriter.Flush()
        End If

    End Sub
    <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)> _
    Public Sub LogLn(ByVal msg As String)
        If Not IsNothing(msg) AndAlso Not IsNothing(LogWriter) Then
            LogWriter.WriteLine(CalbeVex.Instance.NowTimeString + msg + vbCrLf)
            LogWriter.Flush()
        End If

    End Sub
#End Region


#Region "ui control"
    ''' <summary>
    ''' The new balloon is shown before the one stored in the control's Tag is destroyed, and it
    ''' then replaces that one in Tag; any failure is swallowed.
    ''' </summary>
    Private Sub ShowTooltipGoToTimePoint(ByRef ctrl As Control)
        Try
            Dim tt As New CBalloonToolTip
            tt.Style = CBalloonToolTip.ttStyleEnum.TTStandard
            tt.Icon = CBalloonToolTip.ttIconType.TTIconInfo
            tt.Title = "Time Box"
            tt.TipText = "This value specifies a time point in the live stream to navigate to." + vbCrLf + _
                    "A valid time value could be 8:00 AM, 12:20 PM, 2:30:30 PM." + vbCrLf + _
                    "After entering a valid time, press the 'Enter' key or click the" + vbCrLf + _
                    "'Go to' button."
            tt.CreateToolTip(ctrl.Handle.ToInt32)
            tt.Show(ctrl.Left, ctrl.Top, Me.Handle.ToInt32)
            If Not IsNothing(ctrl.Tag) Then
                CType(ctrl.Tag, CBalloonToolTip).Destroy()
            End If
            ctrl.Tag = tt
        Catch ex As Exception
        End Try
    End Sub
    Private Sub HideBalloonTooltip(ByVal ctrl As Control)
        Try
            Dim tt As CBalloonToolTip = ctrl.Tag
            If Not IsNothing(tt) Then
                tt.Destroy()
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Flips AM/PM. Stepping back from AM to PM moves the date label one day back, and stepping
    ''' forward from PM to AM moves it one day ahead.
    ''' </summary>
    Private Sub ChangeTimeDesignator(moveForward As Boolean)
        If cmboBoxAMPM.Text.Equals("AM") Then
            cmboBoxAMPM.SelectedIndex = 1
            If Not moveForward Then
                lblStreamingCurrentTimeValue.Text = CalbeVex.Instance.ToShortDateString(CalbeVex.Instance.ParseDate(lblStreamingCurrentTimeValue.Text.Trim, False).AddDays(-1))
            End If
        Else
            cmboBoxAMPM.SelectedIndex = 0
            If moveForward Then
                lblStreamingCurrentTimeValue.Text = CalbeVex.Instance.ToShortDateString(CalbeVex.Instance.ParseDate(lblStreamingCurrentTimeValue.Text.Trim, False).AddDays(1))
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the text that UpdateCVPlayerCurrentPosition and ParseDate parse, in the form
    ''' hour:minute:second designator, date.
    ''' </summary>
    Private Function ReadTimeConsoleString() As String
        Log("console time: " + NumericUpDownHH.Value.ToString + ":" + NumericUpDownMM.Value.ToString + ":" & NumericUpDownSS.Value & " " + CStr(cmboBoxAMPM.SelectedItem).Trim + ", " + lblStreamingCurrentTimeValue.Text.Trim)
        Return NumericUpDownHH.Value.ToString + ":" + NumericUpDownMM.Value.ToString + ":" & NumericUpDownSS.Value & " " + CStr(cmboBoxAMPM.SelectedItem).Trim + ", " + lblStreamingCurrentTimeValue.Text.Trim
    End Function

    ''' <summary>
    ''' Writes a time into the console. The invariant "tt" yields AM or PM to match the combo items,
    ''' and "hh" gives the 12-hour hour, so 13:05:09 shows 01, 5, 9 and PM.
    ''' </summary>
    Private Sub UpdateTimeConsoleString(ByVal playerPosition As DateTime)
        cmboBoxAMPM.SelectedItem = playerPosition.ToString("tt", CultureInfo.InvariantCulture)
        lblStreamingCurrentTimeValue.Text = CalbeVex.Instance.ToShortDateString(playerPosition)
        NumericUpDownHH.Value = playerPosition.ToString("hh", CultureInfo.InvariantCulture)
        NumericUpDownMM.Value = playerPosition.Minute
        NumericUpDownSS.Value = playerPosition.Second
        Log("console time updated: " + NumericUpDownHH.Value.ToString + ":" + NumericUpDownMM.Value.ToString + ":" & NumericUpDownSS.Value & " " + CStr(cmboBoxAMPM.SelectedItem).Trim + ", " + lblStreamingCurrentTimeValue.Text.Trim)
    End Sub

    ''' <summary>
    ''' Live edge as an absolute time: the start time plus the script's end position.
    ''' </summary>
    Private Function GetLiveStreamingTime() As DateTime
        Return RecordingStartTime.AddTicks(SmoothPlayer_EndPosition())
    End Function
#End Region
    Private Sub ResetUserActionTimer()
        TimerNoUserAction.Stop()
        noUserActionCounter = 0
    End Sub
    ''' <summary>
    ''' Sets the counter to 1, the first suppressed value, so console refreshes pause while keys are
    ''' being handled.
    ''' </summary>
    Private Sub FreezeTimeUpdate()
        noUserActionCounter = 1
    End Sub
    Private Sub SmoothStreamingPlayer_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Activated
        DeactiveTime = Now
    End Sub
    Private Sub SmoothStreamingPlayer_Deactivate(sender As Object, e As System.EventArgs) Handles MyBase.Deactivate
        DeactiveTime = Now
    End Sub
    ''' <summary>
    ''' Among open player and finder windows, picks the one whose DeactiveTime is most recent, and
    ''' returns True only if that window is a player for this tuner. Example: a player activated 2
    ''' seconds ago wins over a finder deactivated 5 seconds ago. All players on the same tuner get
    ''' the same result.
    ''' </summary>
    Private Function IsLastRunningInstance() As Boolean
        Dim PtTime As Long = 0
        Dim tunerFrdID As Byte = 0
        Dim isSSPlayer As Boolean = False
        For Each frm As Form In Application.OpenForms
            If TypeOf frm Is SmoothStreamingPlayer Then
                With CType(frm, SmoothStreamingPlayer)
                    Dim ts As Long = (DateAndTime.Now.Ticks - .DeactiveTime.Ticks)
                    If PtTime = 0 Then
                        PtTime = ts
                        tunerFrdID = .TunerFriendlyID
                        isSSPlayer = True
                    ElseIf ts < PtTime Then
                        PtTime = ts
                        tunerFrdID = .TunerFriendlyID
                        isSSPlayer = True
                    End If
                End With
            ElseIf TypeOf frm Is ShowFinder Then
                With CType(frm, ShowFinder)
                    Dim ts As Long = (DateAndTime.Now.Ticks - .DeactiveTime.Ticks)
                    If PtTime = 0 Then
                        PtTime = ts
                        tunerFrdID = .TunerFriendlyID
                        isSSPlayer = False
                    ElseIf ts < PtTime Then
                        PtTime = ts
                        tunerFrdID = .TunerFriendlyID
                        isSSPlayer = False
                    End If
                End With
            End If
        Next
        Return (tunerFrdID = TunerFriendlyID AndAlso isSSPlayer)
    End Function


    ''' <summary>
    ''' Local time shifted by the offset measured at construction.
    ''' </summary>
    Private Function Get247ServerClockTime() As DateTime
        Return DateAndTime.Now + ClockDiff
    End Function

    ''' <summary>
    ''' Runs the Windows net time command against the host. If the first non-empty output line has
    ''' the expected prefix, the rest is parsed as a date and server time minus local time is
    ''' stored. Example: a server reading 10:00:05 while local time reads 10:00:00 gives ClockDiff
    ''' of +5 seconds. A host containing a space, tab, quote or slash returns without running the
    ''' command, and failures are logged and leave ClockDiff at zero.
    ''' </summary>
    Private Sub Detect247ServerClockOffset()
        Try
            If Not String.IsNullOrEmpty(CV247IPHost) AndAlso CV247IPHost.IndexOfAny(New Char() {" "c, ControlChars.Tab, """"c, "/"c}) >= 0 Then
                Return
            End If
            Using p As New Process
            p.StartInfo.UseShellExecute = False
            p.StartInfo.RedirectStandardOutput = True
            p.StartInfo.FileName = "net"
            p.StartInfo.Arguments = Convert.ToString("time \\") & CV247IPHost
            p.Start()
            p.WaitForExit()
            Dim rows As New List(Of String)()
            While Not p.StandardOutput.EndOfStream
                Dim r As String = p.StandardOutput.ReadLine()
                If Not String.IsNullOrEmpty(r) Then
                    rows.Add(r)
                End If
            End While
            Dim cvServerTime As String = String.Empty
            If rows.Count > 0 AndAlso rows(0).ToLower.StartsWith("current time at " & "\\" & CV247IPHost.ToLower & " is ") Then
                cvServerTime = rows(0).Substring(("Current time at " & "\\" & CV247IPHost.ToLower & " is ").Length)
                ClockDiff = DateTime.Parse(cvServerTime) - DateAndTime.Now()
                Log("ClockDiff: " & ClockDiff.ToString)
            End If
            End Using
        Catch ex As Exception
            LogException(ex)
        End Try
    End Sub

    Private Sub NumericUpDownHH_PreviewKeyDown(sender As System.Object, e As System.Windows.Forms.PreviewKeyDownEventArgs)

    End Sub
End Class
