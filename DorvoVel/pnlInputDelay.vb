''' <summary>
''' Edits the input delay of a connected text control through a track bar and a numeric box, both
''' limited to -5000 to 0 milliseconds. Setting TextController subscribes to the control's
''' InputDelayChanged event. Each user edit writes the new value to the control, and each change
''' event redraws both inputs plus a worded description. Redrawing sets the inputs' values, which
''' raises their own change events, so a suspend flag is raised during redraws to keep the handlers
''' from writing the value straight back. Disposal removes the subscription so the control stops
''' calling into this panel.
''' </summary>
Friend Class pnlInputDelay
    Implements ICvTextController

#Region "Fields"
    ' Preference option ID
    Friend Const PREFERENCE_OPTION_ID As String = "{8E798F49-5A70-4f63-9BEC-9D01DFD861B2}"

    ''' <summary>
    ''' True while UpdateInputDelayDisplay is writing to the inputs; the Scroll and ValueChanged
    ''' handlers return early whenever it is set.
    ''' </summary>
    Private blSuspendUiUpdate As Boolean

    ''' <summary>
    ''' Connected text control, or Nothing; its InputDelay is the value both inputs and the
    ''' description mirror.
    ''' </summary>
    Private ctrlText As TextControl.CvTextControl
#End Region

#Region "Form Events"

    Friend Sub New()
        Me.InitializeComponent()
        Me.blSuspendUiUpdate = False
        Me.ctrlText = Nothing
    End Sub

    ''' <summary>
    ''' Ranges are set before the first display update, so the range checks there compare against
    ''' -5000 to 0 rather than the designer defaults.
    ''' </summary>
    Private Sub pnlTextEdit_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Initialize input delay controls
            Me.InitializeInputDelayControls()

            ' Update all displayed values
            Me.UpdateInputDelayDisplay()
        Catch excep As Exception
            CvLog.RecordMessage(excep, "Error occurred while loading text edit control.", "{C4C7F22E-7E8C-43c2-8915-FABED257BDBA}")
        End Try 'excep
    End Sub

    Private Sub pnlTextEdit_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        ' Removing the subscription stops the text control's event from invoking a handler on this
        ' disposed panel.
        Me.DisconnectFromTextController()
    End Sub

    Private Sub trkInputDelay_Scroll(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles trkInputDelay.Scroll
        Try
            ' Ignores value changes caused by UpdateInputDelayDisplay itself, which would
            ' otherwise echo the control's own value back to it.
            If Me.blSuspendUiUpdate Then
                Return
            End If

            If Not Me.ctrlText Is Nothing Then
                ' The track bar holds whole numbers only, so the delay sent from here is always an
                ' integer count of milliseconds; the numeric box below passes its Decimal
                ' directly.
                Me.ctrlText.InputDelay = CDec(Me.trkInputDelay.Value)
            End If
        Catch excep As Exception
            CvLog.RecordMessage(excep, "Error occurred while track bar value changed.", "{A74BA91C-6B8F-4de9-BE3B-5D7DC266EB47}")
        End Try 'excep
    End Sub

    Private Sub numInputDelay_ValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles numInputDelay.ValueChanged
        Try
            If Me.blSuspendUiUpdate Then
                Return
            End If

            If Not Me.ctrlText Is Nothing Then
                Me.ctrlText.InputDelay = Me.numInputDelay.Value
            End If
        Catch excep As Exception
            CvLog.RecordMessage(excep, "Error occurred while numeric up down value changed.", "{2565C306-9226-4f9e-8FA1-305778B77042}")
        End Try 'excep
    End Sub

#End Region

#Region "Text Controller Events"

    ' Connect to a CV text editor control
    Private Sub ConnectToTextController(ByVal lpNewCtrl As TextControl.CvTextControl)
        ' Disconnecting before storing the new control keeps the handler from being attached to
        ' two controls, or twice to the same one.
        Try
            ' Validate input control
            If lpNewCtrl Is Nothing Then
                Return
            End If

            ' Detach from any controller already connected
            Me.DisconnectFromTextController()

            ' Save reference to new control
            Me.ctrlText = lpNewCtrl

            ' Connect to events
            AddHandler Me.ctrlText.InputDelayChanged, AddressOf Me.OnInputDelayChanged
        Catch excep As Threading.ThreadAbortException
            ' Thread aborts are passed up to the caller instead of being logged like other
            ' failures.
            Throw excep
        Catch excep As Exception
            CvLog.RecordMessage(excep, "Error occurred while connecting to text controller.", "{DCF00957-AEA5-4c19-9FD0-A5C5D1326AD8}")
        End Try 'excep
    End Sub

    ' Disconnect from a CV text editor control
    Private Sub DisconnectFromTextController()
        ' RemoveHandler must name the same method AddHandler used; clearing ctrlText afterwards
        ' makes any later call return at the null check.
        Try
            ' Validate current control
            If Me.ctrlText Is Nothing Then
                Return
            End If

            ' Disconnect from events
            RemoveHandler Me.ctrlText.InputDelayChanged, AddressOf Me.OnInputDelayChanged

            ' Release reference to current control
            Me.ctrlText = Nothing
        Catch excep As Threading.ThreadAbortException
            Throw excep
        Catch excep As Exception
            CvLog.RecordMessage(excep, "Error occurred while disconnecting from text controller.", "{023889C5-FD03-4844-9480-DAA6DDA7E004}")
        End Try 'excep
    End Sub

#End Region

#Region "User Interface Updates"

    ' Initialize input delay UI controls
    Private Sub InitializeInputDelayControls()
        Try
            ' Only zero or negative delays are offered, down to -5000 ms, so an entry's time can
            ' be moved up to five seconds earlier.
            Me.trkInputDelay.Minimum = -5000
            Me.trkInputDelay.Maximum = 0

            Me.numInputDelay.Minimum = -5000
            Me.numInputDelay.Maximum = 0
        Catch excep As Threading.ThreadAbortException
            Throw excep
        Catch excep As Exception
            CvLog.RecordMessage(excep, "Error occurred while initializing input delay controls.", "{E5504BC5-A3B6-4663-A147-90D418BF3BEC}")
        End Try 'excep
    End Sub

    ' Update input delay UI controls
    Private Sub UpdateInputDelayDisplay()
        Try
            ' If we're on another thread, synchronize the update to the UI thread
            If Me.InvokeRequired Then
                ' BeginInvoke queues this same method on the UI thread and returns without
                ' waiting; the queued call then passes this check and does the work.
                Me.BeginInvoke(New ProcedureDelegate(AddressOf Me.UpdateInputDelayDisplay))
                Return
            End If

            ' Save current UI state and set suspend flag
            Dim blCurrentSuspendUiUpdate As Boolean = Me.blSuspendUiUpdate

            ' Precalculation
            Dim defaultDelay As Integer = 10
            Dim valueInMillisecondAsString As String = String.Empty
            Dim valueInSecondAsString As String = String.Empty

            Try
                ' The earlier flag value is restored in Finally rather than reset to False, so a
                ' caller that had already suspended updates stays suspended, even when an error
                ' occurs here.
                Me.blSuspendUiUpdate = True
                ' Update current values
                If Me.ctrlText.InputDelay >= CDec(Me.trkInputDelay.Minimum) And Me.ctrlText.InputDelay <= CDec(Me.trkInputDelay.Maximum) Then
                    ' Out-of-range values are skipped because both inputs throw on them; in that
                    ' case the inputs keep their old position while the description still shows
                    ' the real delay.
                    Me.trkInputDelay.Value = Me.ctrlText.InputDelay
                End If
                If Me.ctrlText.InputDelay >= Me.numInputDelay.Minimum And Me.ctrlText.InputDelay <= Me.numInputDelay.Maximum Then
                    Me.numInputDelay.Value = Me.ctrlText.InputDelay
                End If

                ' Wording is plural only when the magnitude exceeds one: a delay of -250 gives
                ' "milliseconds", while its -0.25 seconds gives "second".
                If Math.Abs(Me.ctrlText.InputDelay) > Decimal.One Then
                    valueInMillisecondAsString = "milliseconds"
                Else
                    valueInMillisecondAsString = "millisecond"
                End If

                If Math.Abs(Me.ctrlText.InputDelay / 1000) > Decimal.One Then
                    valueInSecondAsString = "seconds"
                Else
                    valueInSecondAsString = "second"
                End If

                Me.lblInputDelayMeasurement.Text = valueInMillisecondAsString
                ' The example starts from a fixed 10-second mark and adds the delay in seconds, so
                ' a delay of -250 reads as 0:10 being saved as 0:9.75.
                Me.txtInputDelayDescription.Text = String.Format("While adding a subtitle entry, your time of input will be delayed by {0} {1} ({2} {3})." & vbCrLf & vbCrLf & _
                            "That means, for example, if you create a new subtitle entry at 0:{4}, editor will save it as 0:{5}.", _
                            Me.ctrlText.InputDelay, valueInMillisecondAsString, Me.ctrlText.InputDelay / 1000, valueInSecondAsString, defaultDelay, _
                            New Decimal(defaultDelay) + Me.ctrlText.InputDelay / 1000)

            Catch excep As Threading.ThreadAbortException
                Throw excep
            Catch excep As Exception
                CvLog.RecordMessage(excep, "Error occurred while updating input delay display.", "{D9D759C2-037D-4fbd-BAC0-AF589FE8A656}")
            Finally
                ' Restore current UI state
                Me.blSuspendUiUpdate = blCurrentSuspendUiUpdate
            End Try 'excep
        Catch excep As Threading.ThreadAbortException
            Throw excep
        Catch excep As Exception
            ' This outer handler covers the thread check and BeginInvoke, which lie outside the
            ' inner block.
            CvLog.RecordMessage(excep, "Error occurred while updating input delay display.", "{DE793A2F-A68B-4499-A373-3F933D0FA4EE}")
        End Try 'excep

    End Sub


#End Region

#Region "text Controller Event Handlers"

    ' On input delay changed
    Private Sub OnInputDelayChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ' Called directly whatever thread raised the event, since UpdateInputDelayDisplay
            ' moves itself onto the UI thread when needed.
            Me.UpdateInputDelayDisplay()
        Catch excep As Threading.ThreadAbortException
            Throw excep
        Catch excep As Exception
            CvLog.RecordMessage(excep, "Error occurred while handling input delay changed event.", "{66D77828-00E3-4475-AFDD-A7FA1010BEE8}")
        End Try 'excep
    End Sub


#End Region

#Region "Declaration Section"

    ' Declare a delegate of the procedure to be called.
    Private Delegate Sub ProcedureDelegate()

#End Region

#Region "Property Definitions"

    ' Define properties
    Friend Property TextController() As DorvoVel.TextControl.CvTextControl Implements ICvTextController.TextController
        Get
            Return Me.ctrlText
        End Get
        Set(ByVal value As DorvoVel.TextControl.CvTextControl)
            ' Assigning Nothing returns early in ConnectToTextController, so the currently
            ' connected control stays attached and the getter keeps returning it.
            Me.ConnectToTextController(value)
        End Set
    End Property

#End Region


End Class
