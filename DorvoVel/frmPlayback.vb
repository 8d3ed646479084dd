' A Windows Forms dialog that lets the user change a CvPlayer's playback rate and pitch and toggle
' between play and pause. A player is attached through MainPlayer, which subscribes to its rate,
' pitch and state events. Those events and the form's Load handler feed the Update*Display
' methods, which move onto the UI thread and copy player values into the controls. Track bar,
' numeric box and button input flows back into the player's PlaySpeed object. The shared
' blUpdating flag keeps programmatic control updates from being written back to the player, and
' closing the form detaches every handler.
Imports System.ComponentModel
Imports System.Threading
Imports DorvoVel.PlayerControl

Partial Friend Class frmPlayback
    Implements ICvPlayerController

    ''' <summary>
    ''' Preference option group dialog Guid
    ''' </summary>
    Friend Const PREFERENCE_OPTION_ID As String = "{913B53B8-7662-47d3-8C5E-8D097BCE6007}"
    ''' <summary>
    ''' True while the form itself is writing values into the controls. The scroll and ValueChanged
    ''' handlers check it and skip pushing values back to the player, which stops a display refresh
    ''' from feeding back into a rate or pitch change. It is set by the load handler and the display
    ''' updates and cleared in their Finally blocks.
    ''' </summary>
    Private blUpdating As Boolean

    ''' <summary>
    ''' Main cntPlayer instance.
    ''' </summary>
    Private cntPlayer As CvPlayer

    ''' <summary>
    ''' The setter goes through ConnectToPlayer, so assigning Nothing or a disposed player is
    ''' ignored and the current player stays connected.
    ''' </summary>
    Friend Property MainPlayer() As CvPlayer Implements ICvPlayerController.MainPlayer
        Get
            Return Me.cntPlayer
        End Get
        Set(ByVal vNewValue As CvPlayer)
            Me.ConnectToPlayer(vNewValue)
        End Set
    End Property

    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.blUpdating = False
        Me.cntPlayer = Nothing

    End Sub

    ''' <summary>
    ''' Returns early for Nothing or a disposed player. Otherwise it detaches from the previous
    ''' player first, so handlers are never attached to two players at once. Reassigning the same
    ''' player detaches and then reattaches it, so its handlers are not added twice.
    ''' </summary>
    Private Sub ConnectToPlayer(ByVal lpNewPlayer As CvPlayer) Implements ICvPlayerController.ConnectToPlayer

        If (lpNewPlayer Is Nothing) OrElse (lpNewPlayer.Disposed) Then
            Exit Sub
        End If

        'Disconnect from current cntPlayer.
        DisconnectFromPlayer()
        'Connect to new cntPlayer.
        Me.cntPlayer = lpNewPlayer
        'Attach events to the new cntPlayer.
        AddHandler Me.cntPlayer.PlaybackControl.PlaySpeed.PlaybackRateChanged, AddressOf Me.OnPlaybackRateChanged
        AddHandler Me.cntPlayer.PlaybackControl.PlaySpeed.PlaybackPitchChanged, AddressOf Me.OnPlaybackPitchChanged
        ' State changes drive the Play/Pause button text and the rewind to zero on Stopped in
        ' OnPlayerStateChanged.
        AddHandler Me.cntPlayer.PlayerStateChanged, AddressOf Me.OnPlayerStateChanged

    End Sub

    ''' <summary>
    ''' Removes the three handlers added in ConnectToPlayer and must stay in step with them. Calling
    ''' it with no player connected does nothing, so the close handler and ConnectToPlayer can both
    ''' call it freely.
    ''' </summary>
    Private Sub DisconnectFromPlayer() Implements ICvPlayerController.DisconnectFromPlayer

        If (Me.cntPlayer Is Nothing) Then
            Exit Sub
        End If
        'Detach events from the current cntPlayer.
        If Not (Me.cntPlayer Is Nothing) Then
            RemoveHandler Me.cntPlayer.PlaybackControl.PlaySpeed.PlaybackRateChanged, AddressOf Me.OnPlaybackRateChanged
            RemoveHandler Me.cntPlayer.PlaybackControl.PlaySpeed.PlaybackPitchChanged, AddressOf Me.OnPlaybackPitchChanged
            RemoveHandler Me.cntPlayer.PlayerStateChanged, AddressOf Me.OnPlayerStateChanged
        End If

        'Set cntPlayer to nothing
        Me.cntPlayer = Nothing

    End Sub

#Region " Initialization Methods "

    ''' <summary>
    ''' Initialize track bar.
    ''' </summary>
    Private Sub InitializeTrackBar()

        Try
            ' Both ranges are percentages of normal speed, where a rate of 1.0 shows as 100. With
            ' 38 to 162 the span is 124, so SmallChange is CInt(1.24) = 1 and LargeChange is
            ' CInt(12.4) = 12. The limits match numRate in InitializeNumericUpDown, so both
            ' controls clamp the same way.
            Me.trkPlaybackRate.Minimum = 38
            Me.trkPlaybackRate.Maximum = 162
            Me.trkPlaybackRate.SmallChange = CInt((Me.trkPlaybackRate.Maximum - Me.trkPlaybackRate.Minimum) / 100)
            Me.trkPlaybackRate.LargeChange = CInt((Me.trkPlaybackRate.Maximum - Me.trkPlaybackRate.Minimum) / 10)

            Me.trkPlaybackPitch.Minimum = 38
            Me.trkPlaybackPitch.Maximum = 162
            Me.trkPlaybackPitch.SmallChange = CInt((Me.trkPlaybackPitch.Maximum - Me.trkPlaybackPitch.Minimum) / 100)
            Me.trkPlaybackPitch.LargeChange = CInt((Me.trkPlaybackPitch.Maximum - Me.trkPlaybackPitch.Minimum) / 10)
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while initializing track bar.", "{C2D8E279-4127-44b2-A885-265480C4B538}")
        End Try

    End Sub
    ''' <summary>
    ''' Initialize numeric up down.
    ''' </summary>
    Private Sub InitializeNumericUpDown()

        Try
            Me.numRate.Minimum = 38
            Me.numRate.Maximum = 162

            ' With the limits above, the label reads "(38%  -  162%)".
            Me.lblRateDescription.Text = String.Format("({0}%  -  {1}%)", Me.numRate.Minimum, Me.numRate.Maximum)

        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while initializing numeric up down.", "{2A5FB374-FCD7-40fe-B427-E3289DA10A63}")
        End Try

    End Sub

#End Region

#Region " Display Update Methods "

    ''' <summary>
    ''' Update speed display.
    ''' </summary>
    Private Sub UpdateSpeedDisplay()

        Try
            ' The null check runs before the thread check, and the queued call repeats it. A
            ' player disconnected between queuing and running therefore leaves the display
            ' untouched.
            If (Me.cntPlayer Is Nothing) Then Exit Sub

            ' Player events can arrive on a non-UI thread. BeginInvoke queues this same method on
            ' the UI thread without waiting and returns; the queued call then passes this check
            ' and does the work.
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf Me.UpdateSpeedDisplay))
                Exit Sub
            End If

            Dim nTrackBarSpeed As Integer = 0
            Dim nNumericUpDownRate As Integer = 0

            Try
                'Setting this to True in order to ignore the ValueChanged events
                'so that speed is not accidentally changed while we update the
                'controls that display the speed.
                Me.blUpdating = True

                'Display TrackBar Speed
                nTrackBarSpeed = CInt(Me.cntPlayer.PlaybackControl.PlaySpeed.PlaybackRate * 100)
                ' The player's rate is multiplied by 100 and rounded by CInt, then clamped because
                ' setting a TrackBar Value outside Minimum and Maximum throws. For example, a rate
                ' of 0.25 gives 25, which is below 38, so the bar sits at 38. A rate of 1.5 gives
                ' 150, which is shown as is.
                If nTrackBarSpeed < Me.trkPlaybackRate.Minimum Then
                    Me.trkPlaybackRate.Value = Me.trkPlaybackRate.Minimum
                ElseIf nTrackBarSpeed > Me.trkPlaybackRate.Maximum Then
                    Me.trkPlaybackRate.Value = Me.trkPlaybackRate.Maximum
                Else
                    Me.trkPlaybackRate.Value = nTrackBarSpeed
                End If

                'Display NumericUpDown Speed
                nNumericUpDownRate = CInt(Me.cntPlayer.PlaybackControl.PlaySpeed.PlaybackRate * 100)
                ' NumericUpDown also throws on an out-of-range Value, so the same clamp is
                ' repeated. Setting Value raises numRate_ValueChanged, which returns early because
                ' blUpdating is True.
                If nNumericUpDownRate < Me.numRate.Minimum Then
                    Me.numRate.Value = Me.numRate.Minimum
                ElseIf nNumericUpDownRate > Me.numRate.Maximum Then
                    Me.numRate.Value = Me.numRate.Maximum
                Else
                    Me.numRate.Value = nNumericUpDownRate
                End If

            Catch ex As Exception
                ' The error is passed to the outer catch, which logs it.
                Throw ex
            Finally
                ' Cleared even when a control update fails; otherwise every later user change to
                ' rate or pitch would be ignored.
                Me.blUpdating = False
            End Try
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating speed display.", "{D59B10F2-A3AE-4117-BC4F-990B9A402B5C}")
        End Try

    End Sub
    ''' <summary>
    ''' Update pitch display.
    ''' </summary>
    Private Sub UpdatePitchDisplay()

        Try
            If (Me.cntPlayer Is Nothing) Then Exit Sub

            If Me.InvokeRequired Then
                ' Same thread-switching step as in UpdateSpeedDisplay, re-queuing this method on
                ' the UI thread.
                Me.BeginInvoke(New ProcedureDelegate(AddressOf Me.UpdatePitchDisplay))
                Exit Sub
            End If

            Dim nTrackBarPitchValue As Integer = 0
            Dim nLabelPitchValue As Integer = 0

            Try
                'Set this to True so we can ignore the ValueChanged event
                'that fires when we set the pitch value.
                'Without this the user may not be able to set the pitch
                'value with the trackbar
                Me.blUpdating = True

                'Display TrackBar Pitch
                nTrackBarPitchValue = CInt(Me.cntPlayer.PlaybackControl.PlaySpeed.PlaybackPitchRate * 100)
                ' The pitch track bar is clamped to 38 to 162 in the same way as the rate bar.
                If nTrackBarPitchValue < Me.trkPlaybackPitch.Minimum Then
                    Me.trkPlaybackPitch.Value = Me.trkPlaybackPitch.Minimum
                ElseIf nTrackBarPitchValue > Me.trkPlaybackPitch.Maximum Then
                    Me.trkPlaybackPitch.Value = Me.trkPlaybackPitch.Maximum
                Else
                    Me.trkPlaybackPitch.Value = nTrackBarPitchValue
                End If

                'Display Pitch in Percent Terms
                nLabelPitchValue = CInt(Me.cntPlayer.PlaybackControl.PlaySpeed.PlaybackPitchRate * 100)
                ' The percentage label is not clamped. A pitch rate of 2.0 shows "200%" while the
                ' track bar stays at 162.
                Me.lblPitchPct.Text = String.Format("{0}%", nLabelPitchValue)

            Catch ex As ThreadAbortException
                Throw ex
            Catch ex As Exception
                Throw ex
            Finally
                Me.blUpdating = False
            End Try
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating pitch display.", "{E5808728-8CC6-45df-93B3-C1A5D1BA21A5}")
        End Try

    End Sub
    ''' <summary>
    ''' Update player state display.
    ''' </summary>
    Private Sub UpdatePlayerStateDisplay()

        Try
            If (Me.cntPlayer Is Nothing) Then Exit Sub

            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf Me.UpdatePlayerStateDisplay))
                Exit Sub
            End If

            ' Any state other than Playing, including Paused, Stopped and Unknown, shows "Play".
            ' This matches btnPlayOrPause_Click, which pauses only when the state is Playing.
            If Me.cntPlayer.State = CvPlayer.PlayerState.Playing Then
                Me.btnPlayOrPause.Text = "Pause"
            Else
                Me.btnPlayOrPause.Text = "Play"
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating cntPlayer state displaying.", "{4296D939-9B26-4608-9145-9A40C2D02B48}")
        End Try

    End Sub

#End Region

#Region " Form Event Handlers "

    ''' <summary>
    ''' Form load event handler.
    ''' </summary>
    Private Sub frmPlayback_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Try
            'Set blUpdating to True for initialization
            Me.blUpdating = True

            'Set form title.
            Me.Text = My.Application.Info.Title & " - Adjust Playback Speed"

            'Initialize controls.
            Me.InitializeTrackBar()
            ' The control ranges must be set before the display updates, or the clamping would use
            ' the controls' default limits.
            Me.InitializeNumericUpDown()
            'Update displays
            Me.UpdateSpeedDisplay()
            ' Each update method clears blUpdating in its own Finally. After UpdateSpeedDisplay
            ' returns, the flag is already False for the remaining calls, and the outer Finally
            ' clears it again.
            Me.UpdatePitchDisplay()
            Me.UpdatePlayerStateDisplay()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while playback speed control form is being loaded.", "{5BDBB25D-BA4F-49bb-9FC4-3867E11B2316}")
        Finally
            'Set Back to false
            Me.blUpdating = False
        End Try

    End Sub
    ''' <summary>
    ''' Form location has changed in screen.
    ''' </summary>
    Private Sub frmPlayback_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged

        Try
            If (Me.cntPlayer Is Nothing) Then Exit Sub
            ' Moving the dialog asks the player to repaint its renderer. Errors other than thread
            ' aborts are ignored here without logging.
            Me.cntPlayer.RepaintRenderer()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Form closed event handler.
    ''' </summary>
    Private Sub frmPlayback_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

        Try
            ' Detaching stops player events from reaching the display methods of a closed form.
            Me.DisconnectFromPlayer()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while form closed.", "{FE9E59C1-CE49-4c06-B003-003246F063D5}")
        End Try

    End Sub

#End Region

#Region " Playback Rate "

    ''' <summary>
    ''' Playback rate track bar scroll event handler.
    ''' </summary>
    Private Sub trkPlaybackRate_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkPlaybackRate.Scroll

        Try
            If (Me.cntPlayer Is Nothing) Then Exit Sub
            If Me.blUpdating Then Exit Sub

            ' VB's "/" on two Integers gives a Double, so a value of 125 sets a rate of 1.25. The
            ' numeric box catches up through OnPlaybackRateChanged when the player raises that
            ' event.
            Me.cntPlayer.PlaybackControl.PlaySpeed.PlaybackRate = Me.trkPlaybackRate.Value / 100
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Reset playback rate click event handler.
    ''' </summary>
    Private Sub btnResetPlaybackRate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnResetPlaybackRate.Click

        Try
            If (Me.cntPlayer Is Nothing) Then Exit Sub

            ' The controls are not touched here; they refresh only through OnPlaybackRateChanged.
            Me.cntPlayer.PlaybackControl.PlaySpeed.ResetPlaybackRate()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while resetting the playback speed.", "{A2FB74C1-9A8F-4c94-9059-5C8DBA9777DF}")
        End Try

    End Sub
    ''' <summary>
    ''' Numeric up down value changed event handler.
    ''' </summary>
    Private Sub numRate_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numRate.ValueChanged

        Try
            If (Me.cntPlayer Is Nothing) Then Exit Sub
            If Me.blUpdating Then Exit Sub

            ' ValueChanged also fires when code sets Value, which is why the blUpdating check
            ' matters here. Decimal.Divide keeps the percentage exact before conversion, so 75
            ' becomes 0.75.
            Me.cntPlayer.PlaybackControl.PlaySpeed.PlaybackRate = Convert.ToDouble(Decimal.Divide(Me.numRate.Value, 100))
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region " Playback Pitch "

    ''' <summary>
    ''' Playback pitch track bar scroll event handler.
    ''' </summary>
    Private Sub trkPlaybackPitch_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkPlaybackPitch.Scroll

        Try
            If (Me.cntPlayer Is Nothing) Then Exit Sub
            If Me.blUpdating Then Exit Sub

            ' Uses the same mapping as the rate bar: 80 sets a pitch rate of 0.8, and the label
            ' and bar refresh through OnPlaybackPitchChanged.
            Me.cntPlayer.PlaybackControl.PlaySpeed.PlaybackPitchRate = Me.trkPlaybackPitch.Value / 100
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling playback pitch scroll.", "{C410455D-A73E-44ae-9F99-E6A92017D974}")
        End Try

    End Sub
    ''' <summary>
    ''' Reset pitch rate click event handler.
    ''' </summary>
    Private Sub btnResetPlaybackPitch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnResetPlaybackPitch.Click

        Try
            If (Me.cntPlayer Is Nothing) Then Exit Sub
            Me.cntPlayer.PlaybackControl.PlaySpeed.ResetPlaybackPitch()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while resetting playback pitch.", "{0ABC6BE5-2338-463e-B3C3-552187000846}")
        End Try

    End Sub

#End Region

#Region " Control Buttons "

    ''' <summary>
    ''' Play or pause click event handler.
    ''' </summary>
    Private Sub btnPlayOrPause_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPlayOrPause.Click

        Try
            If (Me.cntPlayer Is Nothing) Then Exit Sub
            ' Pauses only from Playing; every other state calls Play. The button text follows
            ' through the state change event.
            If Me.cntPlayer.State = CvPlayer.PlayerState.Playing Then
                Me.cntPlayer.Pause()
            Else
                Me.cntPlayer.Play()
            End If
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while toogling play or pause.", "{12982747-90BC-4bea-8F0C-F648F94549C9}")
        End Try

    End Sub
    ''' <summary>
    ''' Reset all click event handler.
    ''' </summary>
    Private Sub btnResetAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnResetAll.Click

        Try
            If (Me.cntPlayer Is Nothing) Then Exit Sub
            ' A single Reset call on PlaySpeed, separate from the per-setting reset methods used
            ' by the other two buttons.
            Me.cntPlayer.PlaybackControl.PlaySpeed.Reset()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while resetting all.", "{70839DDC-EF64-423c-88B0-7C0F059CDC0B}")
        End Try

    End Sub
    ''' <summary>
    ''' Close button click event handler.
    ''' </summary>
    Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click

        Try
            ' Close raises FormClosed, which disconnects from the player.
            Me.Close()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while closing the form.", "{91CD325D-4342-41ba-A5AB-5696ACDF47A6}")
        End Try

    End Sub

#End Region

#Region " Cntrl Event Handlers "

    ''' <summary>
    ''' Player rate changed event handler.
    ''' </summary>
    Private Sub OnPlaybackRateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            Me.UpdateSpeedDisplay()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As System.Exception
            CvLog.RecordMessage(ex, "Error occurred while handling playback rate change event.", "{A2813B5A-87BD-4b16-B7A1-537D9B99F058}")
        End Try

    End Sub
    ''' <summary>
    ''' Player pitch changed event handler.
    ''' </summary>
    Private Sub OnPlaybackPitchChanged(ByVal sender As Object, ByVal e As EventArgs)
        ' There is no Try block here; UpdatePitchDisplay catches and logs its own errors.
        Me.UpdatePitchDisplay()
    End Sub
    ''' <summary>
    ''' Player state changed event handler.
    ''' </summary>
    Private Sub OnPlayerStateChanged(ByVal sender As Object, ByVal e As EventArgs)

        Try
            If (Me.cntPlayer Is Nothing) Then Exit Sub

            ' Only states other than Paused and Playing reach the Select. Stopped sets the
            ' position back to 0, and Unknown is left alone. The button text is refreshed for
            ' every state.
            If (Me.cntPlayer.State <> CvPlayer.PlayerState.Paused) AndAlso (Me.cntPlayer.State <> CvPlayer.PlayerState.Playing) Then
                Select Case Me.cntPlayer.State
                    Case CvPlayer.PlayerState.Stopped
                        Me.cntPlayer.CurrentPositionIn100NanoSec = 0
                    Case CvPlayer.PlayerState.Unknown
                        'do nothing
                End Select
            End If

            Me.UpdatePlayerStateDisplay()
        Catch ex As ThreadAbortException
            Throw ex
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling cntPlayer state changed event.", "{5BA78D39-D084-4566-B730-02B0A64571C1}")
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' A parameterless delegate that lets BeginInvoke re-queue the display update methods on the UI
    ''' thread.
    ''' </summary>
    Private Delegate Sub ProcedureDelegate()
End Class
