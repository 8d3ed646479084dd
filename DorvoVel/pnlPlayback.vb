Imports System.Threading
Imports ElvaRia.Base
Imports DorvoVel.PlayerControl

''' <summary>
''' Keeps the speed and pitch controls in step with one connected player. Player events refresh the
''' controls, and user input on the controls is written back to the player. blUpdating keeps those
''' refreshes from being written back.
''' </summary>
Friend Class pnlPlayback
    Inherits System.Windows.Forms.UserControl
    Implements ICvPlayerController

    Friend Const PREFERENCE_OPTION_ID As String = "{3AF24797-713F-45bf-A8F8-46969437934D}"

    ' --- Delegates
    Private Delegate Sub ProcedureDelegate()

    ' --- Variables
    Private blUpdating As Boolean = False

    ''' <summary>
    ''' Assigning goes through ConnectToPlayer, so Nothing or a disposed player is ignored and the
    ''' current connection stays.
    ''' </summary>
    Friend Property MainPlayer As CvPlayer Implements ICvPlayerController.MainPlayer
        Get
            Return cntPlayer
        End Get
        Set(ByVal Value As CvPlayer)
            ConnectToPlayer(Value)
        End Set
    End Property

    ' --- Variables
    Private cntPlayer As CvPlayer = Nothing

    ''' <summary>
    ''' Initializes the class.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

#Region " Initialization functions "

    ''' <summary>
    ''' Connects to a player.
    ''' </summary>
    ''' <param name="lpNewPlayer">The player to connect to.</param>
    ''' <remarks></remarks>
    Private Sub ConnectToPlayer(ByVal lpNewPlayer As CvPlayer) Implements ICvPlayerController.ConnectToPlayer
        ' --- Exit if no usable player is given
        If lpNewPlayer Is Nothing Then Return
        If lpNewPlayer.Disposed = True Then Return

        ' --- Disconnect from the previous player
        DisconnectFromPlayer()
        ' Stored only after DisconnectFromPlayer has unhooked the previous player. In the reverse
        ' order the old player's events would keep calling into this panel.
        cntPlayer = lpNewPlayer

        ' --- Connect to events
        AddHandler cntPlayer.PlaybackControl.PlaySpeed.PlaybackRateChanged, AddressOf OnPlaybackRateChanged
        ' Connecting the same player again unhooks it first, so each handler stays attached only
        ' once.
        AddHandler cntPlayer.PlaybackControl.PlaySpeed.PlaybackPitchChanged, AddressOf OnPlaybackPitchChanged

        ' --- Show the player's current values
        UpdateSpeedDisplay()
        UpdatePitchDisplay()
    End Sub

    ''' <summary>
    ''' Disconnects from a player.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DisconnectFromPlayer() Implements ICvPlayerController.DisconnectFromPlayer
        ' --- Exit if no player is availible
        If cntPlayer Is Nothing Then Return

        ' --- Disconnect from events
        RemoveHandler cntPlayer.PlaybackControl.PlaySpeed.PlaybackRateChanged, AddressOf OnPlaybackRateChanged
        RemoveHandler cntPlayer.PlaybackControl.PlaySpeed.PlaybackPitchChanged, AddressOf OnPlaybackPitchChanged
        ' With cntPlayer cleared, the display updates and the control handlers return early.
        cntPlayer = Nothing
    End Sub

    ''' <summary>
    ''' Initializes the track bar.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeTrackBar()
        Try
            ' --- Set rate values
            trkPlaybackRate.Minimum = 38
            trkPlaybackRate.Maximum = 162
            ' The range is 162 - 38 = 124, so SmallChange is 1.24 and LargeChange is 12.4, each
            ' converted to Integer (1 and 12).
            trkPlaybackRate.SmallChange = (trkPlaybackRate.Maximum - trkPlaybackRate.Minimum) / 100
            trkPlaybackRate.LargeChange = (trkPlaybackRate.Maximum - trkPlaybackRate.Minimum) / 10

            ' --- Set pitch values
            trkPlaybackPitch.Minimum = 38
            trkPlaybackPitch.Maximum = 162
            trkPlaybackPitch.SmallChange = (trkPlaybackPitch.Maximum - trkPlaybackPitch.Minimum) / 100
            trkPlaybackPitch.LargeChange = (trkPlaybackPitch.Maximum - trkPlaybackPitch.Minimum) / 10
        Catch ex As ThreadAbortException
            ' Caught ahead of the general handler so thread aborts pass on instead of being
            ' logged.
            Throw (ex)
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while initializing track bar.", "{C2D8E279-4127-44b2-A885-265480C4B538}")
        End Try
    End Sub

    ''' <summary>
    ''' Initializes the numeric up down.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitializeNumericUpDown()
        Try
            ' --- Set values
            numRate.Minimum = 38
            numRate.Maximum = 162
            ' Shows "(38%  -  162%)" and replaces the designer text.
            lblRateDescription.Text = String.Format("({0}%  -  {1}%)", numRate.Minimum, numRate.Maximum)
        Catch ex As ThreadAbortException
            Throw (ex)
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while initializing numeric up down.", "{2A5FB374-FCD7-40fe-B427-E3289DA10A63}")
        End Try
    End Sub

#End Region

#Region " Helper functions "

    ''' <summary>
    ''' Updates the speed display to correspond to the player.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateSpeedDisplay()
        Try
            ' --- Exit if player is not assigned
            If cntPlayer Is Nothing Then Return

            ' --- Invoked required?
            If Me.InvokeRequired = True Then
                ' Player events may arrive on another thread. The update is posted to the UI
                ' thread and returns at once, and the rate is read from the player when the posted
                ' call runs.
                Me.BeginInvoke(New ProcedureDelegate(AddressOf UpdateSpeedDisplay))
                Exit Sub
            End If

            ' --- Variables
            Dim liPercentageRate As Integer = 0
            Dim liPercentageNumeric As Integer = 0

            ' --- Update display
            Try
                ' --- Let us know first
                blUpdating = True

                ' --- Update percentage
                liPercentageRate = (cntPlayer.PlaybackControl.PlaySpeed.PlaybackRate * 100)

                ' --- Check range
                If liPercentageRate < trkPlaybackRate.Minimum Then
                    ' TrackBar and NumericUpDown throw when Value is set outside Minimum..Maximum,
                    ' so the player's rate is clamped first. For example, rate 2.0 gives 200 and
                    ' is shown as 162.
                    trkPlaybackRate.Value = trkPlaybackRate.Minimum
                ElseIf liPercentageRate > trkPlaybackRate.Maximum Then
                    trkPlaybackRate.Value = trkPlaybackRate.Maximum
                Else
                    trkPlaybackRate.Value = liPercentageRate
                End If

                ' --- Update percentage
                liPercentageNumeric = (cntPlayer.PlaybackControl.PlaySpeed.PlaybackRate * 100)

                ' --- Check range
                If liPercentageNumeric < numRate.Minimum Then
                    numRate.Value = numRate.Minimum
                ElseIf liPercentageNumeric > numRate.Maximum Then
                    numRate.Value = numRate.Maximum
                Else
                    ' Setting numRate.Value raises ValueChanged. blUpdating makes
                    ' numRate_ValueChanged skip it; otherwise a clamped value such as 162 would be
                    ' written back to the player as rate 1.62 and would also change the pitch.
                    numRate.Value = liPercentageNumeric
                End If

            Catch ex As Exception
                ' The Finally below clears blUpdating before the outer handler logs the error.
                Throw (ex)
            Finally
                ' --- Return control to the program
                blUpdating = False
            End Try
        Catch ex As ThreadAbortException
            Throw (ex)
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating speed display.", "{D59B10F2-A3AE-4117-BC4F-990B9A402B5C}")
        End Try
    End Sub

    ''' <summary>
    ''' Updates the pitch display to correspond to the player.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdatePitchDisplay()
        Try
            ' --- Exit if player is not assigned
            If cntPlayer Is Nothing Then Return

            ' --- Invoked required?
            If Me.InvokeRequired = True Then
                Me.BeginInvoke(New ProcedureDelegate(AddressOf UpdatePitchDisplay))
                Exit Sub
            End If

            ' --- Variables
            Dim liPercentageRate As Integer = 0
            Dim liPercentageNumeric As Integer = 0

            ' --- Update display
            Try
                ' --- Let us know first
                blUpdating = True

                ' --- Update percentage
                liPercentageRate = (cntPlayer.PlaybackControl.PlaySpeed.PlaybackPitchRate * 100)

                ' --- Check range
                If liPercentageRate < trkPlaybackPitch.Minimum Then
                    trkPlaybackPitch.Value = trkPlaybackPitch.Minimum
                ElseIf liPercentageRate > trkPlaybackPitch.Maximum Then
                    trkPlaybackPitch.Value = trkPlaybackPitch.Maximum
                Else
                    ' Only the slider is clamped. lblPitchPct gets the unclamped percentage, so
                    ' pitch 2.0 leaves the slider at 162 but shows 200%.
                    trkPlaybackPitch.Value = liPercentageRate
                End If

                ' --- Update percentage
                liPercentageNumeric = (cntPlayer.PlaybackControl.PlaySpeed.PlaybackPitchRate * 100)

                ' --- Show percentage
                lblPitchPct.Text = String.Format("{0}%", liPercentageNumeric)
            Catch ex As ThreadAbortException
                Throw (ex)
            Catch ex As Exception
                Throw (ex)
            Finally
                ' --- Return control to the program
                blUpdating = False
            End Try
        Catch ex As ThreadAbortException
            Throw (ex)
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while updating pitch display.", "{E5808728-8CC6-45df-93B3-C1A5D1BA21A5}")
        End Try
    End Sub

#End Region

#Region "Form events"

    ''' <summary>
    ''' Fires when the form is being loaded.
    ''' </summary>
    ''' <param name="sender">Requisite .NET parameter.</param>
    ''' <param name="e">Requisite .NET parameter.</param>
    ''' <remarks></remarks>
    Private Sub pnlPlayback_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' blUpdating covers the range setup below. Each display update clears it in its own
        ' Finally, so it is False for anything that runs after them.
        Try
            ' --- Let us know first
            blUpdating = True

            ' --- Set title
            Me.Text = My.Application.Info.Title & " - Adjust Playback Speed"

            ' --- Initialize the track bar
            InitializeTrackBar()

            ' --- Initialize the numeric up down
            InitializeNumericUpDown()
            ' These fill the controls only if a player is already connected. A player connected
            ' later refreshes them when it is connected.
            UpdateSpeedDisplay()
            UpdatePitchDisplay()

        Catch ex As ThreadAbortException
            Throw (ex)
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while playback speed control form is being loaded.", "{5BDBB25D-BA4F-49bb-9FC4-3867E11B2316}")
        Finally
            ' --- Return control to the program
            blUpdating = False
        End Try
    End Sub

    ''' <summary>
    ''' Fires when the location of the control changes.
    ''' </summary>
    ''' <param name="sender">Requisite .NET parameter.</param>
    ''' <param name="e">Requisite .NET parameter.</param>
    ''' <remarks></remarks>
    Private Sub pnlPlayback_LocationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.LocationChanged
        ' Moving the panel repaints the player's renderer, and any error from the repaint is
        ' ignored.
        Try
            ' --- Exit if no player is availible
            If cntPlayer Is Nothing Then Exit Sub

            ' --- Repaint the renderer
            cntPlayer.RepaintRenderer()
        Catch ex As ThreadAbortException
            Throw (ex)
        Catch ex As Exception
            ' --- Suppress exceptions
        End Try
    End Sub

    ''' <summary>
    ''' Fires when the form is being disposed.
    ''' </summary>
    ''' <param name="sender">Requisite .NET parameter.</param>
    ''' <param name="e">Requisite .NET parameter.</param>
    ''' <remarks></remarks>
    Private Sub pnlPlayback_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Unhooks the player's events so the player no longer calls into, or holds, the disposed
        ' panel.
        DisconnectFromPlayer()
    End Sub

    ''' <summary>
    ''' Fires when the play back speed track bar is scrolled.
    ''' </summary>
    ''' <param name="sender">Requisite .NET parameter.</param>
    ''' <param name="e">Requisite .NET parameter.</param>
    ''' <remarks></remarks>
    Private Sub trkPlaybackRate_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkPlaybackRate.Scroll
        ' Sets the rate only. Slider value 125 becomes rate 1.25, and the pitch is left as it is,
        ' unlike with numRate.
        Try
            ' --- Exit if no player is availible
            If cntPlayer Is Nothing Then Exit Sub

            ' --- Ignore program updates
            If blUpdating = True Then Exit Sub

            ' --- Update the change
            cntPlayer.PlaybackControl.PlaySpeed.PlaybackRate = trkPlaybackRate.Value / 100
        Catch ex As ThreadAbortException
            Throw (ex)
        Catch ex As Exception
            ' --- Suppress exceptions
        End Try
    End Sub

    ''' <summary>
    ''' Fires when the play back speed reset button is clicked.
    ''' </summary>
    ''' <param name="sender">Requisite .NET parameter.</param>
    ''' <param name="e">Requisite .NET parameter.</param>
    ''' <remarks></remarks>
    Private Sub btnResetPlaybackRate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnResetPlaybackRate.Click
        Try
            ' --- Exit if no player is availible
            If cntPlayer Is Nothing Then Exit Sub

            ' --- Update the change
            cntPlayer.PlaybackControl.PlaySpeed.ResetPlaybackRate()
            ' Resetting the speed also resets the pitch.
            cntPlayer.PlaybackControl.PlaySpeed.ResetPlaybackPitch()
        Catch ex As ThreadAbortException
            Throw (ex)
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while resetting the playback speed.", "{A2FB74C1-9A8F-4c94-9059-5C8DBA9777DF}")
        End Try
    End Sub

    ''' <summary>
    ''' Fires when the play back speed is altered using the numeric up down.
    ''' </summary>
    ''' <param name="sender">Requisite .NET parameter.</param>
    ''' <param name="e">Requisite .NET parameter.</param>
    ''' <remarks></remarks>
    Private Sub numRate_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles numRate.ValueChanged
        ' Raised both for user edits and for Value changes made in code. Changes made in code are
        ' skipped while blUpdating is set.
        Try
            ' --- Exit if no player is availible
            If cntPlayer Is Nothing Then Exit Sub

            ' --- Ignore program updates
            If blUpdating = True Then Exit Sub

            ' --- Convert percentage to a decimal
            Dim lpNewRatio As Double = Decimal.Divide(numRate.Value, 100)

            ' --- Update the change
            cntPlayer.PlaybackControl.PlaySpeed.PlaybackRate = lpNewRatio
            ' Pitch is set to the inverse of the rate, so 125% gives rate 1.25 and pitch 0.8.
            ' numRate.Minimum of 38 keeps the ratio at 0.38 or above, so the division never hits
            ' zero; 0.38 gives pitch about 2.63.
            cntPlayer.PlaybackControl.PlaySpeed.PlaybackPitchRate = (1 / lpNewRatio)
        Catch ex As ThreadAbortException
            Throw (ex)
        Catch ex As Exception
            ' --- Suppress exceptions
        End Try
    End Sub

    ''' <summary>
    ''' Fires when the play back pitch track bar is scrolled.
    ''' </summary>
    ''' <param name="sender">Requisite .NET parameter.</param>
    ''' <param name="e">Requisite .NET parameter.</param>
    ''' <remarks></remarks>
    Private Sub trkPlaybackPitch_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trkPlaybackPitch.Scroll
        ' Sets the pitch only. Slider value 80 becomes pitch 0.8, and the rate is unchanged.
        Try
            ' --- Exit if no player is availible
            If cntPlayer Is Nothing Then Exit Sub

            ' --- Ignore program updates
            If blUpdating = True Then Exit Sub

            ' --- Update the change
            cntPlayer.PlaybackControl.PlaySpeed.PlaybackPitchRate = trkPlaybackPitch.Value / 100
        Catch ex As ThreadAbortException
            Throw (ex)
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling playback pitch scroll.", "{C410455D-A73E-44ae-9F99-E6A92017D974}")
        End Try
    End Sub

    ''' <summary>
    ''' Fires when the play back pitch button is clicked.
    ''' </summary>
    ''' <param name="sender">Requisite .NET parameter.</param>
    ''' <param name="e">Requisite .NET parameter.</param>
    ''' <remarks></remarks>
    Private Sub btnResetPlaybackPitch_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnResetPlaybackPitch.Click
        ' Resets only the pitch; the rate stays as set.
        Try
            ' --- Exit if no player is availible
            If cntPlayer Is Nothing Then Exit Sub

            ' --- Update the change
            cntPlayer.PlaybackControl.PlaySpeed.ResetPlaybackPitch()
        Catch ex As ThreadAbortException
            Throw (ex)
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while resetting playback pitch.", "{0ABC6BE5-2338-463e-B3C3-552187000846}")
        End Try
    End Sub

    ''' <summary>
    ''' Fires when the playback rate is changed.
    ''' </summary>
    ''' <param name="sender">Requisite .NET parameter.</param>
    ''' <param name="e">Requisite .NET parameter.</param>
    ''' <remarks></remarks>
    Private Sub OnPlaybackRateChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            UpdateSpeedDisplay()
        Catch ex As ThreadAbortException
            Throw (ex)
        Catch ex As Exception
            CvLog.RecordMessage(ex, "Error occurred while handling playback rate change event.", "{A2813B5A-87BD-4b16-B7A1-537D9B99F058}")
        End Try
    End Sub

    ''' <summary>
    ''' Fires when the playback pitch rate is changed.
    ''' </summary>
    ''' <param name="sender">Requisite .NET parameter.</param>
    ''' <param name="e">Requisite .NET parameter.</param>
    ''' <remarks></remarks>
    Private Sub OnPlaybackPitchChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' UpdatePitchDisplay catches and logs its own errors, so this handler needs no wrapper.
        UpdatePitchDisplay()
    End Sub

#End Region

End Class
