Imports System.Windows.Forms

''' <summary>
''' Dialog that edits the navigation step of the connected player. Control edits write into the
''' player's NaviSpeed, and the player's change events refresh the controls. While cntPlayer is
''' Nothing, every handler except the speed combobox ones does nothing.
''' </summary>
Friend Class frmNavigation
    Implements ICvPlayerController

    ''' <summary>
    ''' Preference option identifier.
    ''' </summary>
    Friend Const PREFERENCE_OPTION_ID As String = "{D8D6C207-B99B-4384-9861-9448D722614F}"
    ''' <summary>
    ''' Parameterless signature used to re-post the update methods to the UI thread through
    ''' BeginInvoke.
    ''' </summary>
    Private Delegate Sub ProcedureDelegate()

#Region "Declare Variables"
    ''' <summary>
    ''' Update flag.
    ''' </summary>
    Private blUpdating As Boolean

    ''' <summary>
    ''' Player instance.
    ''' </summary>
    Private cntPlayer As PlayerControl.CvPlayer

    ''' <summary>
    ''' Instance of the main player.
    ''' </summary>
    Friend Property MainPlayer() As PlayerControl.CvPlayer Implements ICvPlayerController.MainPlayer
        Get
            Return Me.cntPlayer
        End Get
        Set(ByVal NewValue As PlayerControl.CvPlayer)
            ' A Nothing or disposed player is ignored and the current connection stays in place,
            ' so assigning Nothing does not disconnect.
            Me.ConnectToPlayer(NewValue)
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Handles the FormClosed event of the Me control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.Forms.FormClosedEventArgs" /> instance containing the event data.</param>
    Private Sub frmNavigation_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Removes the form's handlers from the player so the player stops calling into a closed
        ' form. Failures are swallowed so closing always completes.
        Try
            Me.DisconnectFromPlayer()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Handles the KeyDown event of the Me control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.Forms.KeyEventArgs" /> instance containing the event data.</param>
    ''' <remarks>
    ''' Record exception in log if any.
    ''' </remarks>
    Private Sub frmNavigation_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If Not Me.cntPlayer Is Nothing Then
                ' KeyPreview is on, so these shortcuts work whichever control has focus. Alt must
                ' be up, and Ctrl alone gives a single step. The key set here must match the text
                ' built in UpdateDescription.
                If e.Control = True And e.Shift = False And e.Alt = False AndAlso (e.KeyCode = Keys.Right Or e.KeyCode = Keys.OemPeriod Or e.KeyCode = Keys.C) Then
                    ' Positions and NaviSpeed.Speed are in 100-nanosecond units, 10^7 per second, so a
                    ' speed of 30,000,000 moves 3 seconds.
                    Me.cntPlayer.CurrentPositionIn100NanoSec += Me.cntPlayer.PlaybackControl.NaviSpeed.Speed
                ElseIf e.Control = True And e.Shift = True And e.Alt = False AndAlso (e.KeyCode = Keys.Right Or e.KeyCode = Keys.OemPeriod Or e.KeyCode = Keys.C) Then
                    ' With Shift the step is multiplied by the scale; d = 30,000,000 and scale 10
                    ' move 300,000,000, which is 30 seconds.
                    Me.cntPlayer.CurrentPositionIn100NanoSec += Me.cntPlayer.PlaybackControl.NaviSpeed.Speed * Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale
                ElseIf e.Control = True And e.Shift = False And e.Alt = False AndAlso (e.KeyCode = Keys.Left Or e.KeyCode = Keys.Oemcomma Or e.KeyCode = Keys.X) Then
                    Me.cntPlayer.CurrentPositionIn100NanoSec -= Me.cntPlayer.PlaybackControl.NaviSpeed.Speed
                ElseIf e.Control = True And e.Shift = True And e.Alt = False AndAlso (e.KeyCode = Keys.Left Or e.KeyCode = Keys.Oemcomma Or e.KeyCode = Keys.X) Then
                    Me.cntPlayer.CurrentPositionIn100NanoSec -= Me.cntPlayer.PlaybackControl.NaviSpeed.Speed * Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale
                End If
            End If
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling key down event.", "{C945C830-660A-45ba-AA74-8E2E212B2C3D}")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Load event of the Me control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub frmNavigation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Keeps the control event handlers from writing back to the player while the controls
            ' are being filled.
            Me.blUpdating = True

            Me.Text = String.Format("{0} - {1}", My.Application.Info.Title, "Adjust Navigation Speed")

            ' Needs cntPlayer already set, so MainPlayer must be assigned before the form loads.
            ' The track bar range must exist before UpdateNavigationSpeedDisplay clamps its value,
            ' and the combobox items must exist before their text is set.
            Call Me.InitializeTrackBar()
            Call Me.InitializeComboBox()

            Call Me.UpdateNavigationAccuracyDisplay()
            Call Me.UpdateNavigationSpeedDisplay()
            Call Me.UpdateNavigationSpeedScaleDisplay()
            Call Me.UpdateDescription()
            Call Me.UpdatePlayerStateDisplay()
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while loading the adjust navigation speed form.", "{773CBB68-8AA0-43c1-A605-544DEE248046}")
        Finally
            Me.blUpdating = False
        End Try
    End Sub

    ''' <summary>
    ''' Handles the form moved event, and update paint.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub frmNavigation_LocationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        Try
            If Me.cntPlayer Is Nothing Then Exit Sub

            Me.cntPlayer.RepaintRenderer()
        Catch ex As Exception
        End Try
    End Sub

#Region "GroupBox: Basic Options"
    ''' <summary>
    ''' Handles the Scroll event of the trkNavigationSpeed control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub trkNavigationSpeed_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkNavigationSpeed.Scroll, TrackBar1.Scroll
        Try
            If Me.cntPlayer Is Nothing Then Exit Sub
            If Me.blUpdating = True Then Exit Sub

            ' A track bar value counts units of 10^-accuracy seconds. With accuracy 3 and value
            ' 500, d = 10^4 * 500 = 5,000,000, which is 0.5 seconds.
            Me.cntPlayer.PlaybackControl.NaviSpeed.Speed = (10 ^ 7 / (10 ^ Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy)) * Me.trkNavigationSpeed.Value
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while changing the navigation speed.", "{612E733B-65A9-419a-BDFF-2962754D95CD}")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the KeyDown event of the cmbNaviAccuracy control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.Forms.KeyEventArgs" /> instance containing the event data.</param>
    Private Sub cmbNaviAccuracy_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbNaviAccuracy.KeyDown, ComboBox1.KeyDown
        ' Accuracy typed into the box is applied only on Enter with no modifier keys, and text
        ' that is not an integer is ignored. The display is refreshed by
        ' OnPlaybackNavigationAccuracyChanged, not here.
        Dim lnAccuracy As Integer = 0

        Try
            If Me.cntPlayer Is Nothing Then Exit Sub
            If Me.blUpdating = True Then Exit Sub

            If e.Control = False And e.Shift = False And e.Alt = False Then
                If e.KeyCode = Keys.Enter Then
                    If Integer.TryParse(Me.cmbNaviAccuracy.Text, lnAccuracy) = True Then
                        Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy = lnAccuracy
                    End If
                End If
            End If

        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling navigation accuracy combobox key down event.", "{F2BD5B0A-5A58-4f5c-BCB4-17644009FC38}")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the SelectedIndexChanged event of the cmbNaviAccuracy control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub cmbNaviAccuracy_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNaviAccuracy.SelectedIndexChanged, ComboBox1.SelectedIndexChanged
        Dim lnAccuracy As Integer = 0

        Try
            If Me.cntPlayer Is Nothing Then Exit Sub
            If Me.blUpdating = True Then Exit Sub

            If Integer.TryParse(Me.cmbNaviAccuracy.Text, lnAccuracy) = True Then
                Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy = lnAccuracy
            End If

        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling navigation accuracy combobox index changed event.", "{BC007803-3F8D-4584-8A88-DE39743A08B3}")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the KeyDown event of the cmbNavigationSpeed control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.Forms.KeyEventArgs" /> instance containing the event data.</param>
    Private Sub cmbNavigationSpeed_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbNaviSpeed.KeyDown, ComboBox2.KeyDown
        ' The speed is entered in seconds and stored in 100-nanosecond units, so 2.5 becomes
        ' 25,000,000. Double.TryParse uses the current culture, so the decimal separator follows
        ' the user's locale.
        Dim ldSpeed As Double = 0
        Try
            If Me.blUpdating = True Then Exit Sub

            If e.KeyCode = Keys.Enter Then
                If Double.TryParse(Me.cmbNaviSpeed.Text, ldSpeed) = True Then
                    Me.cntPlayer.PlaybackControl.NaviSpeed.Speed = ldSpeed * 10 ^ 7
                End If
            End If

        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling navigation speed combobox key down event.", "{A40EE3ED-AEE7-4d3f-8CE2-E2DF2C8EE616}")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the SelectedIndexChanged event of the cmbNavigationSpeed control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub cmbNavigationSpeed_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNaviSpeed.SelectedIndexChanged, ComboBox2.SelectedIndexChanged
        Dim ldSpeed As Double = 0.0
        Try
            If Me.blUpdating = True Then Exit Sub

            If Double.TryParse(Me.cmbNaviSpeed.Text, ldSpeed) = True Then
                Me.cntPlayer.PlaybackControl.NaviSpeed.Speed = ldSpeed * 10 ^ 7
            End If

        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling navigation speed combobox selected index changed event.", "{8BD901ED-0B1F-444c-9D70-F9608D05B325}")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the KeyDown event of the cmbNaviSpeedScale control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.Windows.Forms.KeyEventArgs" /> instance containing the event data.</param>
    Private Sub cmbNaviSpeedScale_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbNaviSpeedScale.KeyDown, ComboBox3.KeyDown
        ' A scale typed into the box is applied only on Enter, and text that is not an integer
        ' is ignored.
        Dim lnScale As Integer = 0
        Try
            If Me.blUpdating = True Then Exit Sub
            If Me.cntPlayer Is Nothing Then Exit Sub

            If e.KeyCode = Keys.Enter AndAlso Integer.TryParse(Me.cmbNaviSpeedScale.Text, lnScale) = True Then
                Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale = lnScale
            End If

        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling navigation scale combobox key down event.", "{34D88468-8ECD-482e-B30F-40332C7BB2B3}")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the SelectedIndexChanged event of the cmbNaviSpeedScale control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub cmbNaviSpeedScale_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNaviSpeedScale.SelectedIndexChanged, ComboBox3.SelectedIndexChanged
        Dim lnScale As Integer = 0
        Try
            If Me.blUpdating = True Then Exit Sub
            If Me.cntPlayer Is Nothing Then Exit Sub

            If Integer.TryParse(Me.cmbNaviSpeedScale.Text, lnScale) = True Then
                Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale = lnScale
            End If

        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling navigation scale combobox selected index changed event.", "{8A671742-527D-44fb-B905-7A9D7926C9DA}")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the btnPlayOrPause control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub btnPlayerOrPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlayOrPause.Click
        Try
            If Me.cntPlayer Is Nothing Then Exit Sub

            ' Any state other than Playing, including Stopped and Unknown, starts playback. The
            ' button caption changes through OnPlayerStateChanged, not here.
            If Me.cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Playing Then
                Me.cntPlayer.Pause()
            Else
                Me.cntPlayer.Play()
            End If
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while changing playback status.", "{2CB20836-6350-4d10-8ED8-69376A1C493F}")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the Click event of the btnReset control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click
        Try
            ' Defaults are accuracy 3 (milliseconds), a step of 30,000,000 (3 seconds) and a scale
            ' of 10, so Ctrl+Shift moves 30 seconds.
            Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy = CvConstants.NORMAL_NAVIGATION_SPEED_ACCURACY
            Me.cntPlayer.PlaybackControl.NaviSpeed.Speed = CvConstants.NORMAL_NAVIGATION_SPEED
            Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale = CvConstants.NORMAL_NAVIGATION_SPEED_SCALE
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while reset navigation speed.", "{32F88ECD-7451-428e-9D46-0BFE25DEE8E1}")
        End Try

    End Sub

    ''' <summary>
    ''' Handles the Click event of the btnClose control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Try
            Me.Close()
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while trying to close adjust navigation speed form.", "{7FB24D87-437D-4338-A5A0-74DE6036648E}")
        End Try
    End Sub
#End Region

#Region "Player Events"
    ''' <summary>
    ''' Handles the PlaybackNavigationAccuracyChanged event of the cntPlayer control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub OnPlaybackNavigationAccuracyChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.UpdateNavigationAccuracyDisplay()
            Me.UpdateNavigationSpeedDisplay()
            Me.UpdateDescription()
        Catch thrException As Threading.ThreadAbortException
            ' A thread abort is passed through unlogged. Any other exception is logged and
            ' swallowed, so the player's event raise never fails because of this dialog.
            Throw thrException
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling navigation accuracy changed.", "{F4535F11-C43C-49bc-BFD3-8B2AAA0442FD}")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the PlaybackNavigationSpeedChanged event of the cntPlayer control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub OnPlaybackNavigationChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.UpdateNavigationSpeedDisplay()
            Me.UpdateDescription()
        Catch thrException As Threading.ThreadAbortException
            Throw thrException
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling playback navigation changed event.", "{9953DE1E-4477-48f1-8764-2B820C5B58EF}")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the PlaybackNavigationSpeedScaleChanged event of the cntPlayer control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub OnPlaybackNavigationScaleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Me.UpdateNavigationSpeedScaleDisplay()
            Me.UpdateDescription()
        Catch thrException As Threading.ThreadAbortException
            Throw thrException
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling navigation scale changed event.", "{B71F4896-E821-4dae-9713-4F0B057D1DDF}")
        End Try
    End Sub

    ''' <summary>
    ''' Handles the PlayerStateChanged event of the cntPlayer control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="System.EventArgs" /> instance containing the event data.</param>
    Private Sub OnPlayerStateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Only Stopped has an effect: it rewinds the position to 0. Every state still
            ' refreshes the button caption.
            If Me.cntPlayer Is Nothing Then
            ElseIf Me.cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Paused Then
            ElseIf Me.cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Playing Then
            ElseIf Me.cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Stopped Then
                Me.cntPlayer.CurrentPositionIn100NanoSec = 0
            ElseIf Me.cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Unknown Then
            End If

            Me.UpdatePlayerStateDisplay()
        Catch thrException As Threading.ThreadAbortException
            Throw thrException
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling player state changed event.", "{ED64C1DB-2628-4b4a-96C7-2EF3594D8798}")
        End Try
    End Sub
#End Region

#Region "Functions: Interfaces implementation"

    ''' <summary>
    ''' Connect to player control.
    ''' </summary>
    ''' <param name="lpNewPlayer">The new player.</param>
    Private Sub ConnectToPlayer(ByVal lpNewPlayer As PlayerControl.CvPlayer) Implements DorvoVel.ICvPlayerController.ConnectToPlayer
        If lpNewPlayer Is Nothing Then Exit Sub
        If lpNewPlayer.Disposed = True Then Exit Sub

        ' Drops the handlers on any previous player first, so two players never drive this form at
        ' once.
        Me.DisconnectFromPlayer()

        Me.cntPlayer = lpNewPlayer
        AddHandler Me.cntPlayer.PlaybackControl.NaviSpeed.PlaybackNavigationAccuracyChanged, AddressOf Me.OnPlaybackNavigationAccuracyChanged
        AddHandler Me.cntPlayer.PlaybackControl.NaviSpeed.PlaybackNavigationSpeedChanged, AddressOf Me.OnPlaybackNavigationChanged
        AddHandler Me.cntPlayer.PlaybackControl.NaviSpeed.PlaybackNavigationSpeedScaleChanged, AddressOf Me.OnPlaybackNavigationScaleChanged
        AddHandler Me.cntPlayer.PlayerStateChanged, AddressOf Me.OnPlayerStateChanged
    End Sub

    ''' <summary>
    ''' Disconnect from player control.
    ''' </summary>
    Private Sub DisconnectFromPlayer() Implements DorvoVel.ICvPlayerController.DisconnectFromPlayer
        If Me.cntPlayer Is Nothing Then
            Exit Sub
        End If

        ' Handlers are removed in reverse order of adding. cntPlayer is cleared last because
        ' RemoveHandler still needs it.
        RemoveHandler Me.cntPlayer.PlayerStateChanged, AddressOf Me.OnPlayerStateChanged
        RemoveHandler Me.cntPlayer.PlaybackControl.NaviSpeed.PlaybackNavigationSpeedScaleChanged, AddressOf Me.OnPlaybackNavigationScaleChanged
        RemoveHandler Me.cntPlayer.PlaybackControl.NaviSpeed.PlaybackNavigationSpeedChanged, AddressOf Me.OnPlaybackNavigationChanged
        RemoveHandler Me.cntPlayer.PlaybackControl.NaviSpeed.PlaybackNavigationAccuracyChanged, AddressOf Me.OnPlaybackNavigationAccuracyChanged

        Me.cntPlayer = Nothing
    End Sub
#End Region

#Region "Functions: Initialization"
    ''' <summary>
    ''' Initialize track bar.
    ''' </summary>
    Private Sub InitializeTrackBar()
        Try
            ' Minimum step is one millisecond expressed in track bar units. Accuracy 3 gives 1,
            ' and accuracy 5 gives 100. Below accuracy 3 the result is a fraction that becomes 0
            ' in the Integer property, hence the fallback to 1.
            Me.trkNavigationSpeed.Minimum = 10 ^ (-3) * (10 ^ Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy)

            If Me.trkNavigationSpeed.Minimum = 0 Then
                Me.trkNavigationSpeed.Minimum = 1
            End If

            ' Maximum is always 10 seconds. Accuracy 3 gives 10,000, and accuracy 5 gives
            ' 1,000,000.
            Me.trkNavigationSpeed.Maximum = 10 * (10 ^ Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy)
            ' The results are rounded into Integer properties. With accuracy 3 (range 1 to
            ' 10,000), SmallChange is 100 and LargeChange is 1,000.
            Me.trkNavigationSpeed.SmallChange = (Me.trkNavigationSpeed.Maximum - Me.trkNavigationSpeed.Minimum) / 100
            Me.trkNavigationSpeed.LargeChange = (Me.trkNavigationSpeed.Maximum - Me.trkNavigationSpeed.Minimum) / 10
        Catch thrException As Threading.ThreadAbortException
            Throw thrException
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while initializing track bar.", "{D0865F19-6786-4911-86C8-8FFD0376C514}")
        End Try
    End Sub

    ''' <summary>
    ''' Initialize comboBox.
    ''' </summary>
    Private Sub InitializeComboBox()
        Dim jj As Long = 0
        Try
            'Initialize navigation accurancy combobox.
            Me.cmbNaviAccuracy.Items.Clear()

            ' Accuracy is the number of decimal places of a second, from 0 to 5.
            For i = 0 To 5
                Me.cmbNaviAccuracy.Items.Add(i)
            Next

            'Initialize major speed combobox.
            Me.cmbNaviSpeed.Items.Clear()
            ' jj walks from 1 to 10 seconds in steps of 10^7, giving ten whole-second entries.
            jj = 10000000
            While jj <= 100000000
                Me.cmbNaviSpeed.Items.Add(Math.Round(jj / (10 ^ 7), 3))
                jj += 10 ^ 7
            End While

            'Initialize speed scale combobox.
            Me.cmbNaviSpeedScale.Items.Clear()

            ' Scale choices are 10, 20 and so on up to 100.
            For i = 1 To 10
                Me.cmbNaviSpeedScale.Items.Add(10 * i)
            Next

        Catch thrException As Threading.ThreadAbortException
            Throw thrException
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while initialize combobox.", "{BDC82DF8-62A6-483a-859E-4F17D059CB10}")
        End Try
    End Sub
#End Region

#Region "Sub: Update player display"
    ''' <summary>
    ''' Updates the navigation accuracy display.
    ''' </summary>
    Private Sub UpdateNavigationAccuracyDisplay()
        Try
            If Me.cntPlayer Is Nothing Then Exit Sub

            'Invoke the method to update display if current thread is not the same as the thread.
            If Me.InvokeRequired Then
                ' Player events may arrive on another thread. BeginInvoke queues this method on
                ' the UI thread, where the checks run again. Calls queued one after another run in
                ' that same order.
                Me.BeginInvoke(New ProcedureDelegate(AddressOf Me.UpdateNavigationAccuracyDisplay))
                Exit Sub
            End If

            Dim lnSpeed As Integer = 0
            Try
                'Disable update lock.
                Me.blUpdating = True

                'Refresh track bar.
                Call Me.InitializeTrackBar()

                ' blUpdating is set, so the SelectedIndexChanged raised by this assignment does
                ' not write back to the player.
                Me.cmbNaviAccuracy.Text = Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy
                ' Accuracy 3 shows "(0.001 second)", which replaces the designer's placeholder
                ' text.
                Me.lblNaviAccuracyMeasurement.Text = String.Format("({0} second)", 10 ^ (-1 * Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy))
            Catch ex As Exception
                CvLog.RecordMessage(ex, "Error occurred while updating navigation accuracy.", "{53DA75E9-9927-4b74-87FF-7CDE577D378F}")
            Finally
                Me.blUpdating = False
            End Try
        Catch thrException As Threading.ThreadAbortException
            Throw thrException
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating navigation accuracy.", "{175A14EC-FEC8-4452-9EBD-40327B7DAF6C}")
        End Try
    End Sub

    ''' <summary>
    ''' Updates the speed display.
    ''' </summary>
    Private Sub UpdateNavigationSpeedDisplay()
        Try
            If Me.cntPlayer Is Nothing Then Exit Sub

            'Invoke the method to update display if current thread is not the same as the thread.
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf Me.UpdateNavigationSpeedDisplay))
                Exit Sub
            End If

            Dim lnSpeed As Int32 = 0
            Dim lnScalePosition As Int32 = 0
            Dim liSpeed As Int64 = 0
            Dim ldSpeed As Double = 0
            Dim lpSpeedUnit As String = String.Empty
            Try
                'Disable update lock.
                Me.blUpdating = True

                'Calculate and update track bar.
                lnSpeed = CInt(Me.cntPlayer.PlaybackControl.NaviSpeed.Speed / (10 ^ 7) * (10 ^ Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy))
                ' lnSpeed is the step in track bar units; d = 30,000,000 at accuracy 3 gives
                ' 3,000. Value is clamped because TrackBar.Value throws when outside Minimum to
                ' Maximum.
                If lnSpeed < Me.trkNavigationSpeed.Minimum Then
                    Me.trkNavigationSpeed.Value = Me.trkNavigationSpeed.Minimum
                ElseIf lnSpeed > Me.trkNavigationSpeed.Maximum Then
                    Me.trkNavigationSpeed.Value = Me.trkNavigationSpeed.Maximum
                Else
                    Me.trkNavigationSpeed.Value = lnSpeed
                End If

                'Update accuracy and unit display.
                ldSpeed = Math.Round(Me.cntPlayer.PlaybackControl.NaviSpeed.Speed / (10 ^ 7), Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy)

                ' ldSpeed is rounded to the accuracy's decimal places, so d = 12,345,678 at
                ' accuracy 2 shows 1.23.
                Me.cmbNaviSpeed.Text = ldSpeed
                ' Values of 1 or less use the singular, so 0.5 shows "second".
                If (ldSpeed > 1) Then
                    lpSpeedUnit = "seconds"
                Else
                    lpSpeedUnit = "second"
                End If

                'Calculate and update speed accuracy range.
                'get the minimum accracy by recording the position of number after zeros in minimum speed.
                lnScalePosition = CInt(Math.Log10(10 ^ -3))
                ' Log10(10^-3) is -3, so this branch always runs. The label then uses the larger
                ' of 3 and the accuracy as its decimal places, or 3 when the scale is negative.
                If lnScalePosition < 0 Then
                    If Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale < 0 Then
                        lnScalePosition = System.Convert.ToInt32(Math.Ceiling(Math.Abs(lnScalePosition)))
                    Else
                        If Math.Abs(lnScalePosition) > Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy Then
                            lnScalePosition = System.Convert.ToInt32(Math.Ceiling(Math.Abs(lnScalePosition)))
                        Else
                            lnScalePosition = Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy
                        End If
                    End If
                Else
                    lnScalePosition = Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy
                End If

                ' Converts the track bar minimum back to 100-nanosecond units. Accuracy 3 gives
                ' 10,000 (0.001 s), and accuracy 1 gives 1,000,000 (0.1 s), so the label reads
                ' "seconds (0.001 - 10)" or "seconds (0.1 - 10)".
                liSpeed = 10 ^ 7 / (10 ^ Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy) * Me.trkNavigationSpeed.Minimum
                Me.lblNaviSpeedMeasurement.Text = String.Format("{0} ({1} - {2})", lpSpeedUnit, Math.Round((liSpeed / (10 ^ 7)), lnScalePosition), Math.Round(10.0, Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy))
            Catch ex As Exception
                ' Hands the failure to the outer handler for logging, after Finally has cleared
                ' the flag.
                Throw ex
            Finally
                Me.blUpdating = False
            End Try
        Catch thrException As Threading.ThreadAbortException
            Throw thrException
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating speed display.", "{882BCC37-8DFE-4816-82C6-477CA4A361DC}")
        End Try
    End Sub

    ''' <summary>
    ''' Updates the scale display.
    ''' </summary>
    Private Sub UpdateNavigationSpeedScaleDisplay()
        Try
            'Invoke the method to update display if current thread is not the same as the thread.
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf Me.UpdateNavigationSpeedScaleDisplay))
                Exit Sub
            End If
            Dim lpUnit As String = String.Empty
            Try
                'Disable locking.
                Me.blUpdating = True

                Me.cmbNaviSpeedScale.Text = Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale

                ' A scale of 1 or less uses "time".
                If Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale > 1 Then
                    lpUnit = "times"
                Else
                    lpUnit = "time"
                End If

                Me.lblNaviSpeedScaleMeasurement.Text = String.Format("{0}", lpUnit)
            Catch ex As Exception
                Throw ex
            Finally
                'Enable locking.
                Me.blUpdating = False
            End Try
        Catch thrException As Threading.ThreadAbortException
            Throw thrException
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating navigation speed scale display.", "{9D014005-8B8C-4f35-9E0A-3595F33D3BFE}")
        End Try
    End Sub

    ''' <summary>
    ''' Updates the description.
    ''' </summary>
    Private Sub UpdateDescription()
        Try
            'Invoke the method to update display if current thread is not the same as the thread.
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf Me.UpdateDescription))
                Exit Sub
            End If

            Dim ldSpeed As Double = 0.0
            Dim ldScaleSpeed As Double = 0.0
            Dim lpSpeedUnit As String = String.Empty
            Dim lpScaleSpeedUnit As String = String.Empty
            Try
                'Disable update lock.
                Me.blUpdating = True

                ldSpeed = Math.Round(Me.cntPlayer.PlaybackControl.NaviSpeed.Speed / (10 ^ 7), Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy)
                ' Uses the rounded speed, so the text can differ from the real move. For d =
                ' 12,345,678, accuracy 2 and scale 10, the text says 12.3 while Ctrl+Shift moves
                ' 12.345678 seconds.
                ldScaleSpeed = ldSpeed * Me.cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale
                If ldSpeed > 1 Then
                    lpSpeedUnit = "seconds"
                Else
                    lpSpeedUnit = "second"
                End If

                If ldScaleSpeed > 1 Then
                    lpScaleSpeedUnit = "seconds"
                Else
                    lpScaleSpeedUnit = "second"
                End If

                Me.txtNavigationSpeedDescription.Text = String.Format("Press [Ctrl] + [->] / [.] / [C] will move {0} {1} forward;" & vbNewLine &
                    "Press [Ctrl] + [<-] / [,] / [X] will move {2} {3} backward." & vbNewLine & vbNewLine &
                    "Press [Ctrl] + [Shift] + [->] / [.] / [C] will move {4} {5} forward;" & vbNewLine &
                    "Press [Ctrl] + [Shift] + [<-] / [,] / [X] will move {6} {7} backward.",
                    ldSpeed, lpSpeedUnit, ldSpeed, lpSpeedUnit, ldScaleSpeed, lpScaleSpeedUnit, ldScaleSpeed, lpScaleSpeedUnit)
            Catch ex As Exception
                Throw ex
            Finally
                Me.blUpdating = False
            End Try
        Catch thrException As Threading.ThreadAbortException
            Throw thrException
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating description.", "{C5F1D99C-2094-4602-8DC3-4FE4EAA6E1F7}")
        End Try
    End Sub

    ''' <summary>
    ''' Updates the player status.
    ''' </summary>
    Private Sub UpdatePlayerStateDisplay()
        Try
            If Me.cntPlayer Is Nothing Then Exit Sub

            'Invoke the method to update display if current thread is not the same as the thread.
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf Me.UpdatePlayerStateDisplay))
                Exit Sub
            End If

            ' Only Playing offers "Pause"; every other state, including Unknown, offers "Play".
            If (Me.cntPlayer.State = PlayerControl.CvPlayer.PlayerState.Playing) Then
                Me.btnPlayOrPause.Text = "Pause"
            Else
                Me.btnPlayOrPause.Text = "Play"
            End If

        Catch thrException As Threading.ThreadAbortException
            Throw thrException
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating player state displaying.", "{4296D939-9B26-4608-9145-9A40C2D02B48}")
        End Try
    End Sub
#End Region
End Class
