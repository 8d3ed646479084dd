' A Windows Forms panel that shows and edits a CvPlayer's navigation settings (accuracy, step
' speed and speed scale) and turns Ctrl-key shortcuts into position jumps. ConnectToPlayer
' subscribes to the player's NaviSpeed change events, and each event re-runs the matching
' Update…Display methods, marshalled to the UI thread. User edits in the track bar and combo boxes
' write back to NaviSpeed, which raises those events again to refresh the controls. The blUpdating
' flag breaks that loop while code fills the controls. MainPlayer should be assigned before Load,
' since the track bar setup reads the player directly.
Imports DorvoVel.PlayerControl

Friend Class pnlNavigation
    Implements ICvPlayerController

    Friend Const PREFERENCE_OPTION_ID As String = "{466E807D-092E-48e5-BCC6-92E2CBC15E76}"

    ''' <summary>
    ''' Set while code writes to the controls so their Scroll, KeyDown and SelectedIndexChanged
    ''' handlers return early instead of pushing the same value back to NaviSpeed.
    ''' </summary>
    Private blUpdating As Boolean

    ''' <summary>
    ''' Player currently connected; Nothing before the first valid assignment and after
    ''' DisconnectFromPlayer.
    ''' </summary>
    Private cntPlayer As CvPlayer

    ''' <summary>
    ''' The setter delegates to ConnectToPlayer, so assigning Nothing or a disposed player is
    ''' ignored and leaves the current player connected.
    ''' </summary>
    Friend Property MainPlayer() As CvPlayer Implements ICvPlayerController.MainPlayer
        Get
            Return cntPlayer
        End Get
        Set(ByVal value As CvPlayer)
            ConnectToPlayer(value)
        End Set
    End Property

    ''' <summary>
    ''' Rejects Nothing and disposed players, then detaches any current player first so that
    ''' handlers are neither left on the old player nor added twice when the same player is assigned
    ''' again. The controls are not refreshed here; they change only when a NaviSpeed event fires or
    ''' on Load.
    ''' </summary>
    Private Overloads Sub ConnectToPlayer(ByVal lpNewPlayer As CvPlayer) Implements ICvPlayerController.ConnectToPlayer
        'No new player
        If lpNewPlayer Is Nothing Then
            Return
        End If

        'Not valid new player
        If lpNewPlayer.Disposed Then
            Return
        End If

        'Clean up
        Call DisconnectFromPlayer()

        'Connect eventhandlers
        cntPlayer = lpNewPlayer
        ' Each handler must be removed with the same AddressOf target in DisconnectFromPlayer, or
        ' the player keeps calling this panel.
        AddHandler cntPlayer.PlaybackControl.NaviSpeed.PlaybackNavigationAccuracyChanged, AddressOf OnPlaybackNavigationAccuracyChanged
        AddHandler cntPlayer.PlaybackControl.NaviSpeed.PlaybackNavigationSpeedChanged, AddressOf OnPlaybackNavigationChanged
        AddHandler cntPlayer.PlaybackControl.NaviSpeed.PlaybackNavigationSpeedScaleChanged, AddressOf OnPlaybackNavigationScaleChanged
    End Sub

    ''' <summary>
    ''' Detaches the three NaviSpeed handlers, in reverse order of attachment, and forgets the
    ''' player; calling it with no player does nothing.
    ''' </summary>
    Private Overloads Sub DisconnectFromPlayer() Implements ICvPlayerController.DisconnectFromPlayer
        'No Player
        If cntPlayer Is Nothing Then
            Return
        End If

        'Release eventhandler
        RemoveHandler cntPlayer.PlaybackControl.NaviSpeed.PlaybackNavigationSpeedScaleChanged, AddressOf OnPlaybackNavigationScaleChanged
        RemoveHandler cntPlayer.PlaybackControl.NaviSpeed.PlaybackNavigationSpeedChanged, AddressOf OnPlaybackNavigationChanged
        RemoveHandler cntPlayer.PlaybackControl.NaviSpeed.PlaybackNavigationAccuracyChanged, AddressOf OnPlaybackNavigationAccuracyChanged
        ' Clearing the reference makes every handler that checks cntPlayer Is Nothing a no-op
        ' until a new player is connected.
        cntPlayer = Nothing
    End Sub

    ''' <summary>
    ''' Sizes the track bar so that one tick equals 10^-accuracy seconds, covering about 0.001 s to
    ''' 10 s. Reading cntPlayer without a check means a missing player raises an exception, which is
    ''' logged here.
    ''' </summary>
    Private Sub InitializeTrackBar()
        Try
            ' The track bar's Minimum is an Integer, so the product is rounded: accuracy 3 gives
            ' 1, accuracy 2 gives 0.1, which becomes 0.
            trkNavigationSpeed.Minimum = 0.001 * (10 ^ cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy)
            ' Accuracies below 3 round the minimum to 0, so it is raised to one tick (for example
            ' 0.01 s at accuracy 2).
            If trkNavigationSpeed.Minimum = 0 Then
                trkNavigationSpeed.Minimum = 1
            End If
            ' With accuracy 2 the maximum is 1000 ticks, which at 0.01 s per tick is 10 seconds.
            trkNavigationSpeed.Maximum = 10 * (10 ^ cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy)
            ' Steps are 1% and 10% of the range; for 1..1000 that is 999/100, stored as 10, and
            ' 999/10, stored as 100.
            trkNavigationSpeed.SmallChange = (trkNavigationSpeed.Maximum - trkNavigationSpeed.Minimum) / 100
            trkNavigationSpeed.LargeChange = (trkNavigationSpeed.Maximum - trkNavigationSpeed.Minimum) / 10
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while initializing track bar.", "{D0865F19-6786-4911-86C8-8FFD0376C514}")
        End Try
    End Sub

    ''' <summary>
    ''' Fills the three drop-downs with fixed choices. Users may also type values, which the KeyDown
    ''' handlers accept on Enter.
    ''' </summary>
    Private Sub InitializeComboBox()
        Dim intIndex As Long = 0

        Try

            cmbNaviAccuracy.Items.Clear()
            ' Accuracy choices are 0 to 5 decimal places of a second.
            For i As Integer = 0 To 5 Step 1
                cmbNaviAccuracy.Items.Add(i)
            Next

            cmbNaviSpeed.Items.Clear()
            ' Steps in 100-nanosecond units: 10,000,000 to 100,000,000, shown as 1 to 10 seconds.
            For intIndex = 10000000 To 100000000 Step 10000000
                cmbNaviSpeed.Items.Add(Math.Round(intIndex / 10000000, 3))
            Next

            cmbNaviSpeedScale.Items.Clear()
            ' Scale choices are 10, 20, … 100.
            For i As Integer = 1 To 10 Step 1
                cmbNaviSpeedScale.Items.Add(10 * i)
            Next
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while initialize combobox.", "{BDC82DF8-62A6-483a-859E-4F17D059CB10}")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the current accuracy and rebuilds the track bar range, because the meaning of one tick
    ''' depends on accuracy.
    ''' </summary>
    Private Sub UpdateNavigationAccuracyDisplay()
        Try
            'No Player
            If cntPlayer Is Nothing Then Return
            ' Event handlers may run on a non-UI thread; the method re-queues itself on the
            ' control's thread and returns at once.
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf UpdateNavigationAccuracyDisplay))
            Else
                Dim intIndex As Integer = 0
                Try
                    ' Setting combo box text can raise SelectedIndexChanged; the flag stops that
                    ' from writing the value back to NaviSpeed.
                    blUpdating = True
                    'Initialize
                    Call InitializeTrackBar()
                    ' InitializeTrackBar above has already rescaled the track bar for the new
                    ' accuracy before the speed display positions its thumb.
                    cmbNaviAccuracy.Text = cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy
                    ' The label shows the size of one step, 10^-accuracy; accuracy 2 gives "(0.01
                    ' second)".
                    lblNaviAccuracyMeasurement.Text = String.Format("({0} second)", 10 ^ (-1 * cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy))
                Catch ex As Exception
                    Call CvLog.RecordMessage(ex, "Error occurred while updating navigation accuracy.", "{53DA75E9-9927-4b74-87FF-7CDE577D378F}")
                Finally
                    blUpdating = False
                End Try
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while updating navigation accuracy.", "{175A14EC-FEC8-4452-9EBD-40327B7DAF6C}")
        End Try
    End Sub

    ''' <summary>
    ''' Moves the track bar thumb and fills the speed combo box and range label from
    ''' NaviSpeed.Speed, which is in 100-nanosecond units (10,000,000 per second).
    ''' </summary>
    Private Sub UpdateNavigationSpeedDisplay()
        Try
            'No Player
            If cntPlayer Is Nothing Then Return
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf UpdateNavigationSpeedDisplay))
            Else
                Dim intIndex As Integer = 0
                Dim intDigits As Integer = 0
                Dim intStep As Long = 0
                Dim dblNavigationSpeed As Double = 0
                Dim strMeasurement As String = String.Empty
                Try
                    blUpdating = True
                    'Initialize
                    intIndex = cntPlayer.PlaybackControl.NaviSpeed.Speed / 10000000 * (10 ^ cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy)
                    ' The tick index is speed in seconds times 10^accuracy; 15,000,000 at accuracy
                    ' 2 gives 1.5 × 100 = 150. Out-of-range values are clamped so the Value
                    ' assignment stays within the bar's limits.
                    If intIndex < trkNavigationSpeed.Minimum Then
                        trkNavigationSpeed.Value = trkNavigationSpeed.Minimum
                    ElseIf intIndex > trkNavigationSpeed.Maximum Then
                        trkNavigationSpeed.Value = trkNavigationSpeed.Maximum
                    Else
                        trkNavigationSpeed.Value = intIndex
                    End If

                    ' Seconds are rounded to the accuracy's number of decimals; 12,345,678 at
                    ' accuracy 2 shows 1.23.
                    dblNavigationSpeed = Math.Round(cntPlayer.PlaybackControl.NaviSpeed.Speed / 10000000, cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy)
                    cmbNaviSpeed.Text = dblNavigationSpeed
                    ' Only values above 1 use the plural, so exactly 1 shows "second".
                    If dblNavigationSpeed > 1 Then
                        strMeasurement = "seconds"
                    Else
                        strMeasurement = "second"
                    End If

                    ' Log10(0.001) is -3, so the outer branch is always taken. The result is 3
                    ' digits when the scale is negative or the accuracy is below 3, and otherwise
                    ' the accuracy itself.
                    intDigits = Math.Log10(0.001)
                    If intDigits < 0 Then
                        If (cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale < 0) Then
                            intDigits = Math.Ceiling(Math.Abs(intDigits))
                        ElseIf (Math.Abs(intDigits) > cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy) Then
                            intDigits = Math.Ceiling(Math.Abs(intDigits))
                        Else
                            intDigits = cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy
                        End If
                    Else
                        intDigits = cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy
                    End If
                    ' Converts the bar's minimum tick back to 100-nanosecond units; at accuracy 2
                    ' the minimum is 1, so 10,000,000 / 100 × 1 = 100,000, which is 0.01 s.
                    intStep = (10000000 / (10 ^ cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy)) * trkNavigationSpeed.Minimum
                    ' Produces text such as "seconds (0.01 - 10)", giving the smallest selectable
                    ' step and the fixed 10-second top of the range.
                    lblNaviSpeedMeasurement.Text = String.Format("{0} ({1} - {2})", strMeasurement, Math.Round(intStep / 10000000, intDigits), Math.Round(10, cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy))

                Catch ex As Exception
                    ' The inner failure goes to the outer handler, which logs it; the Finally
                    ' block still clears blUpdating first.
                    Throw ex
                Finally
                    blUpdating = False
                End Try
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while updating speed display.", "{882BCC37-8DFE-4816-82C6-477CA4A361DC}")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors NavigationSpeedScale into its combo box and sets the unit label, guarded by
    ''' blUpdating like the other displays.
    ''' </summary>
    Private Sub UpdateNavigationSpeedScaleDisplay()
        Try
            'No Player
            If cntPlayer Is Nothing Then Return
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf UpdateNavigationSpeedScaleDisplay))
            Else
                Dim strMeasurement As String = String.Empty
                Try
                    blUpdating = True

                    cmbNaviSpeedScale.Text = cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale
                    ' As with seconds, only a scale above 1 is plural, so 1 shows "time".
                    If cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale > 1 Then
                        strMeasurement = "times"
                    Else
                        strMeasurement = "time"
                    End If
                    lblNaviSpeedScaleMeasurement.Text = String.Format("{0}", strMeasurement)
                Catch ex As Exception
                    Throw ex
                Finally
                    blUpdating = False
                End Try
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while updating navigation speed scale display.", "{9D014005-8B8C-4f35-9E0A-3595F33D3BFE}")
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the help text from the current speed and scale, so the figures match what
    ''' pnlNavigation_KeyDown will actually apply.
    ''' </summary>
    Private Sub UpdateDescription()
        Dim dblNavigationSpeed As Double = 0
        Dim dblSkipBySpeed As Double = 0
        Dim strMeasurementNavigation As String = String.Empty
        Dim strMeasurementSkipSpeed As String = String.Empty

        Try
            'No Player
            If cntPlayer Is Nothing Then Return
            If Me.InvokeRequired Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf UpdateDescription))
            Else
                Try
                    blUpdating = True

                    dblNavigationSpeed = Math.Round(cntPlayer.PlaybackControl.NaviSpeed.Speed / 10000000, cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy)
                    ' The Shift jump is step times scale; 0.5 s with scale 10 gives 5 seconds.
                    dblSkipBySpeed = dblNavigationSpeed * cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale

                    If dblNavigationSpeed > 1 Then
                        strMeasurementNavigation = "seconds"
                    Else
                        strMeasurementNavigation = "second"
                    End If
                    If dblSkipBySpeed > 1 Then
                        strMeasurementSkipSpeed = "seconds"
                    Else
                        strMeasurementSkipSpeed = "second"
                    End If

                    ' The keys listed here must match the combinations tested in
                    ' pnlNavigation_KeyDown.
                    txtNavigationSpeedDescription.Text = _
                        String.Format("Press [Ctrl] + [->] / [.] / [C] will move {0} {1} forward;" & vbCrLf & _
                                            "Press [Ctrl] + [<-] / [,] / [X] will move {2} {3} backward." & vbCrLf & vbCrLf & _
                                            "Press [Ctrl] + [Shift] + [->] / [.] / [C] will move {4} {5} forward;" & vbCrLf & _
                                            "Press [Ctrl] + [Shift] + [<-] / [,] / [X] will move {6} {7} backward.", _
                                            dblNavigationSpeed, strMeasurementNavigation, _
                                            dblNavigationSpeed, strMeasurementNavigation, _
                                            dblSkipBySpeed, strMeasurementSkipSpeed, _
                                            dblSkipBySpeed, strMeasurementSkipSpeed)
                Catch ex As Exception
                    Throw ex
                Finally
                    blUpdating = False
                End Try
            End If
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while updating description.", "{C5F1D99C-2094-4602-8DC3-4FE4EAA6E1F7}")
        End Try
    End Sub

    ''' <summary>
    ''' Detaching on dispose stops the player from raising events into a disposed panel and from
    ''' holding a reference to it.
    ''' </summary>
    Private Sub pnlNavigation_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Call DisconnectFromPlayer()
    End Sub

    ''' <summary>
    ''' Moves the player's position by one step with Ctrl, or by step × scale with Ctrl+Shift; Alt
    ''' cancels both. Position and Speed share 100-nanosecond units, so they are added directly.
    ''' </summary>
    Private Sub pnlNavigation_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            If cntPlayer IsNot Nothing Then
                ' In VB the = comparisons bind tighter than And, so this reads Control And (Not
                ' Shift) And (Not Alt) And one of Right, period or C.
                If e.Control And e.Shift = False And e.Alt = False And _
                    (e.KeyCode = Keys.Right Or _
                        e.KeyCode = Keys.OemPeriod Or _
                        e.KeyCode = Keys.C) Then
                    'Forward
                    cntPlayer.CurrentPositionIn100NanoSec += cntPlayer.PlaybackControl.NaviSpeed.Speed
                ElseIf e.Control And e.Shift And e.Alt = False And _
                    (e.KeyCode = Keys.Right Or _
                        e.KeyCode = Keys.OemPeriod Or _
                        e.KeyCode = Keys.C) Then
                    'Forward
                    cntPlayer.CurrentPositionIn100NanoSec += cntPlayer.PlaybackControl.NaviSpeed.Speed * cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale
                ElseIf e.Control And e.Shift = False And e.Alt = False And _
                    (e.KeyCode = Keys.Left Or _
                        e.KeyCode = Keys.Oemcomma Or _
                        e.KeyCode = Keys.X) Then
                    'Backward
                    cntPlayer.CurrentPositionIn100NanoSec -= cntPlayer.PlaybackControl.NaviSpeed.Speed
                ElseIf e.Control And e.Shift And e.Alt = False And _
                    (e.KeyCode = Keys.Left Or _
                        e.KeyCode = Keys.Oemcomma Or _
                        e.KeyCode = Keys.X) Then
                    'Backward
                    cntPlayer.CurrentPositionIn100NanoSec -= cntPlayer.PlaybackControl.NaviSpeed.Speed * cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale
                End If
            End If
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while handling key down event.", "{C945C830-660A-45ba-AA74-8E2E212B2C3D}")
        End Try
    End Sub

    ''' <summary>
    ''' Initial fill: the ranges and lists come first so that the display methods that follow can
    ''' set values within them.
    ''' </summary>
    Private Sub pnlNavigation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The display methods also set and clear this flag in their own Finally blocks, so it
            ' is not held True for the whole of Load.
            blUpdating = True
            Me.Text = String.Format("{0} - {1}", My.Application.Info.Title, "Adjust Navigation Speed")
            Call InitializeTrackBar()
            Call InitializeComboBox()
            Call UpdateNavigationAccuracyDisplay()
            Call UpdateNavigationSpeedDisplay()
            Call UpdateNavigationSpeedScaleDisplay()
            Call UpdateDescription()
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while loading the adjust navigation speed form.", "{773CBB68-8AA0-43c1-A605-544DEE248046}")
        Finally
            blUpdating = False
        End Try
    End Sub

    ''' <summary>
    ''' Asks the player to repaint its video surface when the panel moves, presumably because the
    ''' window could leave stale pixels; any failure is ignored.
    ''' </summary>
    Private Sub pnlNavigation_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        Try
            If cntPlayer Is Nothing Then
                Return
            End If
            Call cntPlayer.RepaintRenderer()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Turns the thumb position into a step and stores it; the resulting speed-changed event then
    ''' refreshes the labels and description.
    ''' </summary>
    Private Sub trkNavigationSpeed_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkNavigationSpeed.Scroll, trkNavigationSpeed.Scroll
        Try
            If cntPlayer Is Nothing Then
                Return
            End If
            If blUpdating Then
                Return
            End If
            ' Each tick is 10,000,000 / 10^accuracy units; at accuracy 2, tick 150 gives 100,000 ×
            ' 150 = 15,000,000, which is 1.5 s.
            cntPlayer.PlaybackControl.NaviSpeed.Speed = (10000000 / (10 ^ cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy)) * trkNavigationSpeed.Value
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while changing the navigation speed.", "{612E733B-65A9-419a-BDFF-2962754D95CD}")
        End Try
    End Sub

    ''' <summary>
    ''' Typed accuracy is committed only on a plain Enter with no modifiers; text that does not
    ''' parse as an integer is ignored.
    ''' </summary>
    Private Sub cmbNaviAccuracy_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbNaviAccuracy.KeyDown, cmbNaviAccuracy.KeyDown
        Dim intNaviAccuracy As Integer = 0
        Try
            If cntPlayer Is Nothing Then
                Return
            End If
            If blUpdating Then
                Return
            End If
            If e.Control = False And e.Shift = False And e.Alt = False And e.KeyCode = Keys.Enter AndAlso Integer.TryParse(cmbNaviAccuracy.Text, intNaviAccuracy) Then
                cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy = intNaviAccuracy
            End If
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while handling navigation accuracy combobox key down event.", "{F2BD5B0A-5A58-4f5c-BCB4-17644009FC38}")
        End Try
    End Sub

    ''' <summary>
    ''' Selection from the list commits at once; the flag check skips changes caused by
    ''' UpdateNavigationAccuracyDisplay setting the text.
    ''' </summary>
    Private Sub cmbNaviAccuracy_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNaviAccuracy.SelectedIndexChanged, cmbNaviAccuracy.SelectedIndexChanged
        Dim intNaviAccuracy As Integer = 0
        Try
            If cntPlayer Is Nothing Then
                Return
            End If
            If blUpdating Then
                Return
            End If
            If Integer.TryParse(cmbNaviAccuracy.Text, intNaviAccuracy) Then
                cntPlayer.PlaybackControl.NaviSpeed.NavigationAccuracy = intNaviAccuracy
            End If
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while handling navigation accuracy combobox index changed event.", "{BC007803-3F8D-4584-8A88-DE39743A08B3}")
        End Try
    End Sub

    ''' <summary>
    ''' Typed seconds are committed on Enter; unlike the accuracy handlers there is no player check,
    ''' so with no player the exception is logged below.
    ''' </summary>
    Private Sub cmbNavigationSpeed_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbNaviSpeed.KeyDown, cmbNaviSpeed.KeyDown
        Dim dblNavigationSpeed As Double = 0
        Try
            If blUpdating Then
                Return
            End If
            If e.KeyCode = Keys.Enter AndAlso Double.TryParse(cmbNaviSpeed.Text, dblNavigationSpeed) Then
                ' Seconds become 100-nanosecond units: 1.5 gives 15,000,000.
                cntPlayer.PlaybackControl.NaviSpeed.Speed = 10000000 * dblNavigationSpeed
            End If
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while handling navigation speed combobox key down event.", "{A40EE3ED-AEE7-4d3f-8CE2-E2DF2C8EE616}")
        End Try
    End Sub

    ''' <summary>
    ''' Same conversion as the KeyDown handler, applied when an item is picked from the list.
    ''' </summary>
    Private Sub cmbNavigationSpeed_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbNaviSpeed.SelectedIndexChanged, cmbNaviSpeed.SelectedIndexChanged
        Dim dblNavigationSpeed As Double = 0
        Try
            If blUpdating Then
                Return
            End If
            If Double.TryParse(cmbNaviSpeed.Text, dblNavigationSpeed) Then
                cntPlayer.PlaybackControl.NaviSpeed.Speed = 10000000 * dblNavigationSpeed
            End If
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while handling navigation speed combobox selected index changed event.", "{8BD901ED-0B1F-444c-9D70-F9608D05B325}")
        End Try
    End Sub

    ''' <summary>
    ''' Typed scale is committed on Enter if it parses as an integer; other text is ignored.
    ''' </summary>
    Private Sub cmbNaviSpeedScale_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbNaviSpeedScale.KeyDown, cmbNaviSpeedScale.KeyDown
        Dim intNavigationSpeedScale As Integer
        Try
            If blUpdating Then
                Return
            End If
            If cntPlayer Is Nothing Then
                Return
            End If
            If e.KeyCode = Keys.Enter AndAlso Integer.TryParse(cmbNaviSpeedScale.Text, intNavigationSpeedScale) Then
                cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale = intNavigationSpeedScale
            End If
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while handling navigation scale combobox key down event.", "{34D88468-8ECD-482e-B30F-40332C7BB2B3}")
        End Try
    End Sub

    ''' <summary>
    ''' A picked scale from the list is stored directly; NaviSpeed's scale-changed event then
    ''' updates the label and description.
    ''' </summary>
    Private Sub cmbNaviSpeedScale_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbNaviSpeedScale.SelectedIndexChanged, cmbNaviSpeedScale.SelectedIndexChanged
        Dim intNavigationSpeedScale As Integer
        Try
            If blUpdating Then
                Return
            End If
            If cntPlayer Is Nothing Then
                Return
            End If
            If Integer.TryParse(cmbNaviSpeedScale.Text, intNavigationSpeedScale) Then
                cntPlayer.PlaybackControl.NaviSpeed.NavigationSpeedScale = intNavigationSpeedScale
            End If
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while handling navigation scale combobox selected index changed event.", "{8A671742-527D-44fb-B905-7A9D7926C9DA}")
        End Try
    End Sub

    ''' <summary>
    ''' The order matters: the accuracy display rebuilds the track bar range before the speed
    ''' display clamps and places the thumb within it, and the description then uses the newly
    ''' rounded speed.
    ''' </summary>
    Private Sub OnPlaybackNavigationAccuracyChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'Update Display
            Call UpdateNavigationAccuracyDisplay()
            Call UpdateNavigationSpeedDisplay()
            Call UpdateDescription()
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while handling navigation accuracy changed.", "{F4535F11-C43C-49bc-BFD3-8B2AAA0442FD}")
        End Try
    End Sub

    ''' <summary>
    ''' A speed change affects the thumb, the speed text and the description, but not the accuracy
    ''' or the bar range.
    ''' </summary>
    Private Sub OnPlaybackNavigationChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Call UpdateNavigationSpeedDisplay()
            Call UpdateDescription()
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while handling playback navigation changed event.", "{9953DE1E-4477-48f1-8764-2B820C5B58EF}")
        End Try
    End Sub

    ''' <summary>
    ''' A scale change affects only the scale display and the Shift-jump figures in the description.
    ''' </summary>
    Private Sub OnPlaybackNavigationScaleChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            Call UpdateNavigationSpeedScaleDisplay()
            Call UpdateDescription()
        Catch ex As System.Threading.ThreadAbortException
            Throw ex
        Catch ex As Exception
            Call CvLog.RecordMessage(ex, "Error occurred while handling navigation scale changed event.", "{B71F4896-E821-4dae-9713-4F0B057D1DDF}")
        End Try
    End Sub

    ''' <summary>
    ''' Parameterless delegate used by BeginInvoke so the update methods can re-run themselves on
    ''' the UI thread.
    ''' </summary>
    Private Delegate Sub ProcedureDelegate()
End Class
