''' <summary>
''' Time entry control that keeps one TimeSpan and shows its hour, minute, second and millisecond
''' parts in four masked boxes, with a spinner holding the same value in ticks.
''' </summary>
Friend Class TimeSelectionBox

#Region "Declaration"

    ''' <summary>
    ''' Lets UpdateTimeDisplay queue itself onto the UI thread when it is called from another
    ''' thread.
    ''' </summary>
    Private Delegate Sub UpdateUiDelegate()
#Region "Enumeration"
    ''' <summary>
    ''' Records which field last received focus. SaveTimeChanges and the spinner increment both
    ''' depend on it.
    ''' </summary>
    Private Enum SelectedTimeUnit As Integer
        None = 0
        Hour = 1
        Minute = 2
        [Second] = 4
        MillionSecond = 8

    End Enum
#End Region

#Region "VariableDeclaration"
    ' Variables to store selected time unit, such as hour, minute, second, milliSecond
    Private intCntSelectedTimeUnit As SelectedTimeUnit

    ' Variable to store time value
    Private intTime As System.TimeSpan

#End Region

#Region "Events"
    ' Raised when a invalid time input is received
    Friend Event TimeInputInvalid(ByVal sender As Object, ByVal e As FenviNor.CvEventArgs)

    ' Raised when the time of the control has changed.
    Friend Event TimeUpdated(ByVal sender As Object, ByVal e As FenviNor.CvEventArgs)

    ' Raised when the text box loose its focus
    Friend Event TimeEditingComplete(ByVal sender As Object, ByVal e As FenviNor.CvEventArgs)

#End Region

#End Region

#Region "Function"

    ''' <summary>
    ''' The unit stays None until Load runs, so SaveTimeChanges changes nothing before then.
    ''' </summary>
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Initialize global variables
        intCntSelectedTimeUnit = SelectedTimeUnit.None
        intTime = TimeSpan.Zero
    End Sub


#Region "Property"
    ''' <summary>
    ''' Get the time value of this time selection box
    ''' </summary>
    Public Property TimeTicks() As Long
        Get
            ' A tick is 100 ns, so 1.5 s reads as 15,000,000.
            Return Me.intTime.Ticks
        End Get
        Set(ByVal value As Long)
            Me.Time = New TimeSpan(value)
        End Set
    End Property

    ''' <summary>
    ''' Get or set the time value of this time selection box
    ''' </summary>
    Public Property Time() As TimeSpan
        Get
            Return Me.intTime
        End Get
        Set(ByVal value As TimeSpan)
            ' A negative TimeSpan is stored as zero, because the spinner holds only non-negative
            ' ticks.
            If value < TimeSpan.Zero Then value = TimeSpan.Zero
            Me.intTime = value
            ' When the ticks differ from the spinner's value, this raises numTime.ValueChanged,
            ' which also raises TimeUpdated.
            Me.UpdateTimeDisplay()
        End Set
    End Property
#End Region


#End Region

#Region "Event Handler"
    Private Sub TimeSelectionBox_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Second is the default unit, matching the TicksPerSecond increment set below.
        Try
            ' Initial last tiime focused
            intCntSelectedTimeUnit = SelectedTimeUnit.Second

            'Make MaskedTextBox to Beep
            Me.txtHour.BeepOnError = True
            Me.txtMinutes.BeepOnError = True
            Me.txtSecond.BeepOnError = True
            Me.txtMillionSecond.BeepOnError = True

            ' Set the maximum and minimum size of the numeric up-down.
            Me.numTime.Maximum = TimeSpan.MaxValue.Ticks
            ' With Minimum at zero, the spinner holds only non-negative ticks. Assigning it a
            ' lower Value throws ArgumentOutOfRangeException.
            Me.numTime.Minimum = TimeSpan.Zero.Ticks

            ' One spinner step is one second until another field is entered.
            Me.numTime.Increment = TimeSpan.TicksPerSecond

            'Display time on UI
            Me.UpdateTimeDisplay()
        Catch ThreadEx As Threading.ThreadAbortException
            ' This clause must stay ahead of the general Exception clause so thread aborts
            ' propagate instead of being logged. The same order is kept in every handler.
            Throw ThreadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while loading time selection box.", _
                                "{6B016971-9EEF-4a9d-A4DD-ADE2BD583CC8}")
        End Try
    End Sub


#Region "Hour TextBox Event Handler"
    ''' <summary>
    ''' Raised when getting the focus
    ''' Used to change the increment of the numeric up-down control.
    ''' </summary>
    Private Sub txtHour_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHour.Enter
        ' The Leave and Enter-key paths read this unit to decide which box to parse.
        intCntSelectedTimeUnit = SelectedTimeUnit.Hour
        ' The spinner arrows now step one hour.
        Me.numTime.Increment = TimeSpan.TicksPerHour
    End Sub


    ''' <summary>
    ''' In all four boxes Down adds and Up subtracts a unit, as the inline comments state.
    ''' </summary>
    Private Sub txtHour_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtHour.KeyDown
        Try
            ' Handle "Enter" key event
            If e.KeyCode = Keys.Return Then
                ' The typed text is committed before the completion event, so listeners read the
                ' updated Time.
                Me.SaveTimeChanges()
                RaiseEvent TimeEditingComplete(Me, New FenviNor.CvEventArgs)

            ElseIf e.KeyCode = Keys.Down Then
                ' Increase the time by 1 hour
                Me.Time = New TimeSpan(Me.intTime.Ticks + TimeSpan.TicksPerHour)

            ElseIf e.KeyCode = Keys.Up Then
                ' Decrease the time by 1 hour
                Me.Time = New TimeSpan(Me.intTime.Ticks - TimeSpan.TicksPerHour)
            End If
        Catch ThreadEx As Threading.ThreadAbortException
            Throw ThreadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling hour text box key down event.", _
                                "{0175DA11-9E00-4342-8721-046DE937C797}")
        End Try
    End Sub


    ''' <summary>
    ''' Raised when losing focus.
    ''' </summary>
    Private Sub txtHour_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtHour.Leave
        Try
            ' Commits the typed hour when focus moves away. It relies on the unit set by this
            ' box's Enter.
            Me.SaveTimeChanges()
        Catch ThreadEx As Threading.ThreadAbortException
            Throw ThreadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling leave hour text box event.", _
                                "{B5BD4823-1619-4cf3-B513-289DF69DC9A6}")
        End Try
    End Sub

    Private Sub txtHour_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtHour.LostFocus

        Try
        Catch ThreadEx As Threading.ThreadAbortException
            Throw ThreadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling leave hour text box event.", _
                                "{B5BD4823-1619-4cf3-B513-289DF69DC9A6}")
        End Try

    End Sub

#End Region

#Region "Minute TextBox Event Handler"
    ''' <summary>
    ''' Raised when getting the focus
    ''' Used to change the increment of the numeric up-down control.
    ''' </summary>
    Private Sub txtMinutes_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinutes.Enter
        intCntSelectedTimeUnit = SelectedTimeUnit.Minute
        Me.numTime.Increment = TimeSpan.TicksPerMinute
    End Sub


    Private Sub txtMinutes_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMinutes.KeyDown
        Try
            ' Handle "Enter" key event
            If e.KeyCode = Keys.Return Then
                Me.SaveTimeChanges()
                RaiseEvent TimeEditingComplete(Me, New FenviNor.CvEventArgs)
            ElseIf e.KeyCode = Keys.Down Then
                ' Increase the time by 1 minute
                Me.Time = New TimeSpan(Me.intTime.Ticks + TimeSpan.TicksPerMinute)

            ElseIf e.KeyCode = Keys.Up Then
                ' Decrease the time by 1 minute
                Me.Time = New TimeSpan(Me.intTime.Ticks - TimeSpan.TicksPerMinute)

            End If
        Catch ThreadEx As Threading.ThreadAbortException
            Throw ThreadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling minute text box key down event.", _
                                "{49FFA34A-DAB1-40ba-9EEF-F2B3F189A562}")
        End Try
    End Sub

    ''' <summary>
    ''' Raised when losing focus.
    ''' </summary>
    Private Sub txtMinutes_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMinutes.Leave
        Try
            Me.SaveTimeChanges()
        Catch ThreadEx As Threading.ThreadAbortException
            Throw ThreadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling leave minute text box event.", _
                                "{6F719FB0-3610-4f13-A082-F9B8AE5F35A7}")
        End Try
    End Sub

    Private Sub txtMinutes_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMinutes.LostFocus

        Try
        Catch ThreadEx As Threading.ThreadAbortException
            Throw ThreadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling leave minute text box event.", _
                                "{6F719FB0-3610-4f13-A082-F9B8AE5F35A7}")
        End Try

    End Sub

#End Region

#Region "Second TextBox Event Handler"

    ''' <summary>
    ''' Raised when getting the focus
    ''' Used to change the increment of the numeric up-down control.
    ''' </summary>
    Private Sub txtSecond_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSecond.Enter
        intCntSelectedTimeUnit = SelectedTimeUnit.Second
        Me.numTime.Increment = TimeSpan.TicksPerSecond
    End Sub

    ''' <summary>
    ''' Raised when a key is pressed, such as up arrow, down arrow or enter
    ''' </summary>
    Private Sub txtSecond_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtSecond.KeyDown
        Try
            ' Handle "Enter" key event
            If e.KeyCode = Keys.Return Then
                Me.SaveTimeChanges()
                RaiseEvent TimeEditingComplete(Me, New FenviNor.CvEventArgs)
            ElseIf e.KeyCode = Keys.Down Then
                ' Increase the time by 1 second
                Me.Time = New TimeSpan(Me.intTime.Ticks + TimeSpan.TicksPerSecond)

            ElseIf e.KeyCode = Keys.Up Then
                ' Decrease the time by 1 second
                Me.Time = New TimeSpan(Me.intTime.Ticks - TimeSpan.TicksPerSecond)
            End If

        Catch ThreadEx As Threading.ThreadAbortException
            Throw ThreadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while second text box key down event.", _
                                "{743ADD65-62CA-4bc1-A418-1732B75C01BB}")
        End Try
    End Sub

    ''' <summary>
    ''' Raised when losing focus.
    ''' </summary>
    Private Sub txtSecond_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtSecond.Leave
        Try
            Me.SaveTimeChanges()
        Catch ThreadEx As Threading.ThreadAbortException
            Throw ThreadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling leave second text box event.", _
                                "{04D63F68-248B-4fa8-A4ED-B2EC1ACEB702}")
        End Try
    End Sub

    Private Sub txtSecond_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtSecond.LostFocus

        Try
        Catch ThreadEx As Threading.ThreadAbortException
            Throw ThreadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling leave second text box event.", _
                                "{04D63F68-248B-4fa8-A4ED-B2EC1ACEB702}")
        End Try

    End Sub

#End Region

#Region "MillionSecond TextBox Event Handler"
    ''' <summary>
    ''' Raised when getting the focus
    ''' Used to change the increment of the numeric up-down control. 
    ''' </summary>
    Private Sub txtMillionSecond_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMillionSecond.Enter
        intCntSelectedTimeUnit = SelectedTimeUnit.MillionSecond
        Me.numTime.Increment = TimeSpan.TicksPerMillisecond
    End Sub

    Private Sub txtMillionSecond_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtMillionSecond.KeyDown
        ' The Ctrl branches must stay before the plain arrow branches, or Ctrl+Down would match
        ' the plain Down test first. A step of 61 ms is 610,000 ticks.
        Try
            ' Handle "Enter" key event
            If e.KeyCode = Keys.Return Then
                Me.SaveTimeChanges()
                RaiseEvent TimeEditingComplete(Me, New FenviNor.CvEventArgs)

                ' Handle "control + down" key event
            ElseIf e.Control And e.KeyCode = Keys.Down Then
                ' Increase the time by 61 milliseconds
                Me.Time = New TimeSpan(Me.intTime.Ticks + TimeSpan.TicksPerMillisecond * 61)

                ' Handle "control + up" key event
            ElseIf e.Control And e.KeyCode = Keys.Up Then
                ' Decrease the time by 61 milliseconds
                Me.Time = New TimeSpan(Me.intTime.Ticks - TimeSpan.TicksPerMillisecond * 61)

                ' Handle "down" key event
            ElseIf e.KeyCode = Keys.Down Then
                ' Increase the time by 1millisecond
                Me.Time = New TimeSpan(Me.intTime.Ticks + TimeSpan.TicksPerMillisecond)

                ' Handle "up" key event
            ElseIf e.KeyCode = Keys.Up Then
                ' Decrease the time by 1millisecond
                Me.Time = New TimeSpan(Me.intTime.Ticks - TimeSpan.TicksPerMillisecond)

            End If
        Catch ThreadEx As Threading.ThreadAbortException
            Throw ThreadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling millionsecond text box key down event.", _
                                "{C39AFE77-82E3-4885-B995-D4FB0678B6CA}")
        End Try
    End Sub

    ''' <summary>
    ''' Raised when losing focus.
    ''' </summary>
    Private Sub txtMillionSecond_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtMillionSecond.Leave
        Try
            Me.SaveTimeChanges()
        Catch ThreadEx As Threading.ThreadAbortException
            Throw ThreadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling leave millionsecond text box event.", _
                                "{ACEB8548-92E7-44c3-AC43-72C120450D3B}")
        End Try
    End Sub

    Private Sub txtMillionSecond_LostFocus(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtMillionSecond.LostFocus

        Try
        Catch ThreadEx As Threading.ThreadAbortException
            Throw ThreadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling leave millionsecond text box event.", _
                                "{ACEB8548-92E7-44c3-AC43-72C120450D3B}")
        End Try

    End Sub

#End Region

    ''' <summary>
    ''' Raised when changing value of numeritor up-down control.
    ''' </summary>
    Private Sub numTime_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numTime.ValueChanged
        Try
            Select Case intCntSelectedTimeUnit
                Case SelectedTimeUnit.Hour
                Case SelectedTimeUnit.Minute
                Case SelectedTimeUnit.Second
                Case SelectedTimeUnit.MillionSecond
                Case SelectedTimeUnit.None
            End Select

            ' Value is a Decimal of whole ticks. Its step follows the last field entered, because
            ' Increment is left unchanged when focus moves to the spinner.
            Me.Time = New TimeSpan(Convert.ToInt64(numTime.Value))

            ' This runs on every spinner change, including changes caused by setting Time from
            ' code.
            RaiseEvent TimeUpdated(Me, New FenviNor.CvEventArgs)

        Catch ThreadEx As Threading.ThreadAbortException
            Throw ThreadEx
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling value change event.", _
                                "{81919ACF-E1B9-4028-8016-7DC7770865F8}")
        End Try
    End Sub

#End Region


    ''' <summary>
    ''' Parses the box named by intCntSelectedTimeUnit and swaps that one component into intTime. It
    ''' raises TimeInputInvalid for an out-of-range value and TimeUpdated otherwise.
    ''' </summary>
    Private Sub SaveTimeChanges()
        Dim intVBuffer As Integer = 0
        Dim udtEventParam As FenviNor.CvEventArgs = Nothing
        Dim lngOldTicks As Long = Me.intTime.Ticks

        Try
            udtEventParam = New FenviNor.CvEventArgs

            Select Case intCntSelectedTimeUnit
                Case SelectedTimeUnit.Hour
                    ' CInt throws on text that is not a number. The Catch below raises
                    ' TimeInputInvalid for it.
                    intVBuffer = CInt(txtHour.Text)
                    ' Only this component is replaced, by adding the difference. With 1.02:30:00
                    ' and 05 typed, 3 hours are added, giving 1.05:30:00, so days and the smaller
                    ' parts survive.
                    If intVBuffer < 0 Or intVBuffer >= 24 Then
                        udtEventParam.Exception = New FormatException("Hour should be an integer in between 0 and 23.")
                        RaiseEvent TimeInputInvalid(Me, udtEventParam)
                    Else
                        ' To adapt the case that the day is over 0 
                        Me.Time = New TimeSpan(Me.intTime.Ticks + (intVBuffer - Me.intTime.Hours) * TimeSpan.TicksPerHour)
                        ' Raised here when the typed value equals the current one; otherwise the
                        ' spinner's change handler raises it.
                        If Me.intTime.Ticks = lngOldTicks Then RaiseEvent TimeUpdated(Me, udtEventParam)
                    End If

                Case SelectedTimeUnit.Minute
                    ' Same pattern as the hour case. 45 typed over 1:10:20 adds 35 minutes, giving
                    ' 1:45:20.
                    intVBuffer = CInt(txtMinutes.Text)
                    If intVBuffer < 0 Or intVBuffer >= 60 Then
                        udtEventParam.Exception = New FormatException("Minute should be an integer in between 0 and 59.")
                        RaiseEvent TimeInputInvalid(Me, udtEventParam)
                    Else
                        ' To adapt the case that the hour is over 0
                        Me.Time = New TimeSpan(Me.intTime.Ticks + (intVBuffer - Me.intTime.Minutes) * TimeSpan.TicksPerMinute)
                        If Me.intTime.Ticks = lngOldTicks Then RaiseEvent TimeUpdated(Me, udtEventParam)

                    End If

                Case SelectedTimeUnit.Second
                    ' Same pattern. 07 typed over 0:00:50 subtracts 43 seconds, giving 0:00:07.
                    intVBuffer = CInt(txtSecond.Text)
                    If intVBuffer < 0 Or intVBuffer >= 60 Then
                        udtEventParam.Exception = New FormatException("Second should be an integer in between 0 and 59.")
                        RaiseEvent TimeInputInvalid(Me, udtEventParam)
                    Else
                        ' To adapt the case that the minute is over 0
                        Me.Time = New TimeSpan(Me.intTime.Ticks + (intVBuffer - Me.intTime.Seconds) * TimeSpan.TicksPerSecond)

                        If Me.intTime.Ticks = lngOldTicks Then RaiseEvent TimeUpdated(Me, udtEventParam)
                    End If
                Case SelectedTimeUnit.MillionSecond
                    ' Same pattern. 250 typed over 00:00:01.900 subtracts 650 ms.
                    intVBuffer = CInt(txtMillionSecond.Text)
                    If intVBuffer < 0 Or intVBuffer >= 1000 Then
                        udtEventParam.Exception = New FormatException(" MillionSecond should be an integer in between 0 and 999.")
                        RaiseEvent TimeInputInvalid(Me, udtEventParam)
                    Else
                        ' To adapt the case that the second is over 0
                        Me.Time = New TimeSpan(Me.intTime.Ticks + (intVBuffer - Me.intTime.Milliseconds) * TimeSpan.TicksPerMillisecond)

                        If Me.intTime.Ticks = lngOldTicks Then RaiseEvent TimeUpdated(Me, udtEventParam)
                    End If
                ' Nothing is parsed while no field has been entered.
                Case SelectedTimeUnit.None
            End Select
        Catch ThreadEx As Threading.ThreadAbortException
            Throw ThreadEx
        Catch castEx As InvalidCastException
            udtEventParam.Exception = New FormatException("Time should be an integer.", castEx)
            RaiseEvent TimeInputInvalid(Me, udtEventParam)
        Catch ex As Exception
            ' The unit name is logged so the failing field can be identified.
            CvLog.RecordMessage(ex, "Error occurred while updating time." & vbCrLf & _
                                "Time Unit: " & System.Enum.GetName(GetType(SelectedTimeUnit), intCntSelectedTimeUnit), _
                                "{F92B70AC-F022-4f32-BAD2-7CD30C154256}")
        End Try
    End Sub

    Private Sub UpdateTimeDisplay()
        ' BeginInvoke only queues the call and returns at once. The fields change later, and they
        ' show whatever intTime holds when the queued call runs.
        If Me.InvokeRequired Then
            Me.BeginInvoke(New UpdateUiDelegate(AddressOf UpdateTimeDisplay))
        Else
            ' Only the Hours component is shown, so whole days are hidden: 1.02:00:00 displays as
            ' 02.
            Me.txtHour.Text = Me.intTime.Hours.ToString("00")
            Me.txtMinutes.Text = Me.intTime.Minutes.ToString("00")
            Me.txtSecond.Text = Me.intTime.Seconds.ToString("00")
            Me.txtMillionSecond.Text = Me.intTime.Milliseconds.ToString("000")
            ' Setting the same value again raises no ValueChanged. That is why the ValueChanged,
            ' Time and UpdateTimeDisplay round trip stops after one pass.
            Me.numTime.Value = Me.intTime.Ticks
        End If
    End Sub

End Class
