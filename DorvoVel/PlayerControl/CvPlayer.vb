' Wraps one CVEditPlayer and exposes it to the rest of the program as a simple player. Open
' validates SourceMovie, builds the engine through SetupNewPlayer and blocks until the video
' loads. The play, pause, stop and seek members then drive that engine. Fast forward raises the
' rate through the shared CvPlaybackControl, which feeds changes back through
' OnPlaybackRateChanged. Rewind pauses the engine and lets a one-shot timer seek backwards step by
' step. Owner and SourceMovie must be set before Open, and every member quietly does nothing until
' a player exists.
Imports CaptureAndConvert.VelreZa
Imports CaptureAndConvert.Graphs
Imports ElvaRia.Components.FootpedalLibrary

Namespace PlayerControl
    Friend Class CvPlayer
        Implements IDisposable

#Region "Enumerations"
        ''' <summary>
        ''' The class's own states. GetPlayerState maps the engine's state onto these, and
        ''' ReloadInputVideo uses them to decide what to restore.
        ''' </summary>
        Enum PlayerState
            Unknown
            Playing
            Paused
            Stopped
            FastForwarding
            Rewinding
        End Enum
#End Region

#Region "Events"
        ''' <summary>
        ''' Raised after Play, Pause, FastForward and Stop act on the engine; Rewind does not raise
        ''' it.
        ''' </summary>
        Friend Event PlayerStateChanged(ByVal sender As Object, ByVal e As EventArgs)
#End Region

#Region "Declarations"
        ''' <summary>
        ''' Set by Rewind and cleared by StopRewind. While it is set, RewindStep keeps stepping and
        ''' GetPlayerState reports Playing even though the engine is paused.
        ''' </summary>
        Private blRewinding As Boolean = False
        Private blFastForwarding As Boolean = False
        ''' <summary>
        ''' A one-shot 10 ms timer whose Elapsed runs RewindStep on a thread pool thread; each step
        ''' restarts it, so rewinding is a chain of single ticks.
        ''' </summary>
        Private tmrRewinding As System.Timers.Timer
        Private tmrFastForwardIncrease As System.Timers.Timer
        Private tmrRewindIncrease As System.Timers.Timer
        ''' <summary>
        ''' Seek distance per rewind step, in 100 ns units: 300000 × 100 ns = 30 ms of video stepped
        ''' back on each 10 ms tick.
        ''' </summary>
        Private intRewindIncrement As Integer = 300000
        ''' <summary>
        ''' Serialises RewindStep with the engine swap in ReloadInputVideo, so a timer step never
        ''' seeks on a player that is being replaced.
        ''' </summary>
        Private objPlayerLock As New Object

        Private blDisposed As Boolean = False
        ''' <summary>
        ''' Handed to each new CVEditPlayer as its Owner, so it must be set before Open or
        ''' ReloadInputVideo; it starts at 0.
        ''' </summary>
        Private intOwnerHandle As Int32 = Nothing
        ''' <summary>
        ''' Always a full path or empty, because the SourceMovie setter normalises whatever it is
        ''' given.
        ''' </summary>
        Private cntSrcMovieFilePath As String = String.Empty
        ''' <summary>
        ''' Created once and kept across player rebuilds; its speed events are attached in
        ''' SetupNewPlayer and detached in DisposePlayer.
        ''' </summary>
        Private ctrlPlayback As New CvPlaybackControl
        Private cntPlayer As CVEditPlayer = Nothing
#End Region

#Region "IDisposable Support"
        Friend ReadOnly Property Disposed() As Boolean
            Get
                Return Me.blDisposed
            End Get
        End Property
        ''' <summary>
        ''' The disposing argument is ignored. DisposePlayer runs only on the first call, and the
        ''' flag is set either way.
        ''' </summary>
        Protected Overridable Overloads Sub Dispose(ByVal [disposing] As Boolean)
            If Not Me.blDisposed Then
                Call DisposePlayer()
            End If
            Me.blDisposed = True
        End Sub
        Public Overloads Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
        ''' <summary>
        ''' The rewind timer is stopped and detached first, so no RewindStep can seek on a player
        ''' that is being torn down. The engine callbacks are cleared before its Dispose so it
        ''' cannot call back into this object.
        ''' </summary>
        Private Sub DisposePlayer()
            Try
                If Me.tmrRewinding IsNot Nothing Then
                    Me.StopRewind()
                    RemoveHandler Me.tmrRewinding.Elapsed, AddressOf Me.RewindStep
                    Me.tmrRewinding.Dispose()
                End If
                If Me.cntPlayer IsNot Nothing Then
                    RemoveHandler ctrlPlayback.PlaySpeed.PlaybackRateChanged, AddressOf Me.OnPlaybackRateChanged
                    RemoveHandler ctrlPlayback.PlaySpeed.PlaybackPitchChanged, AddressOf Me.OnPlaybackPitchChanged
                    RemoveHandler FootpedalEvents.ButtonPress, AddressOf Me.OnFootPedalPressed
                    RemoveHandler FootpedalEvents.ButtonRelease, AddressOf Me.OnFootPedalRelease

                    Me.cntPlayer.CVEditPlayerEventCallback = Nothing
                    Me.cntPlayer.CVEditPlayerFailureCallback = Nothing
                    Me.cntPlayer.Dispose()
                    Me.cntPlayer = Nothing
                End If

            Catch cntEx As System.Threading.ThreadAbortException
                ' Thread aborts are passed on instead of logged. Every other failure is logged and
                ' swallowed, the same pattern used throughout the class.
                Throw cntEx
            Catch cntEx As Exception
                Call CvLog.RecordMessage(cntEx, "Error occurred while disposing player.", "{66F1D593-CCB7-42d1-9B2B-765E989A17E4}")
            End Try
        End Sub
#End Region

#Region "Properties"
        Friend Property Owner() As Int32
            Get
                Return Me.intOwnerHandle
            End Get
            Set(ByVal Value As Int32)
                Me.intOwnerHandle = Value
            End Set
        End Property
        ''' <summary>
        ''' The getter never returns Nothing. The setter stores empty for Nothing or for a path
        ''' ending in a separator; otherwise GetFullPath resolves it against the current directory,
        ''' so "clips\a.avi" under C:\work becomes C:\work\clips\a.avi, and a malformed path throws
        ''' from here.
        ''' </summary>
        Friend Property SourceMovie() As String
            Get
                If Me.cntSrcMovieFilePath Is Nothing Then
                    Me.cntSrcMovieFilePath = String.Empty
                End If
                Return Me.cntSrcMovieFilePath
            End Get
            Set(ByVal value As String)
                If value Is Nothing Then
                    Me.cntSrcMovieFilePath = String.Empty
                Else
                    'Validate movie file path.
                    If System.IO.Path.GetFileName(value).Length = 0 Then
                        Me.cntSrcMovieFilePath = String.Empty
                    Else
                        Me.cntSrcMovieFilePath = System.IO.Path.GetFullPath(value)
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Recomputed from the engine on each read, never cached.
        ''' </summary>
        Friend ReadOnly Property State() As PlayerState
            Get
                Return Me.GetPlayerState
            End Get
        End Property
        Friend ReadOnly Property PlaybackControl() As CvPlaybackControl
            Get
                Return Me.ctrlPlayback
            End Get
        End Property
        ''' <summary>
        ''' Duration converted to 100 ns units, or 0 when there is no player or the read fails.
        ''' </summary>
        Friend ReadOnly Property DurationIn100NanoSec() As Long
            Get
                Return Me.GetDurationIn100NanoSecond
            End Get
        End Property
        ''' <summary>
        ''' Reads give 0 without a player. Writes are clamped to the 0..duration range by
        ''' SetPlayerCurrentPosition100NanoSecond.
        ''' </summary>
        Friend Property CurrentPositionIn100NanoSec() As Long
            Get
                Return Me.GetPlayerCurrentPosition100NanoSecond
            End Get
            Set(ByVal value As Long)
                Me.SetPlayerCurrentPosition100NanoSecond(value)
            End Set
        End Property
#End Region

#Region "Routines"
        ''' <summary>
        ''' Validation failures throw only to reach the Catch below, which logs the error and
        ''' unloads the player. Callers therefore never see an exception and must check State or
        ''' DurationIn100NanoSec to learn whether Open worked.
        ''' </summary>
        Friend Sub Open()
            Try
                If Me.cntSrcMovieFilePath Is Nothing Then Throw New NullReferenceException("No movie file provided")
                If Me.cntSrcMovieFilePath.Trim.Length = 0 Then Throw New NullReferenceException("No movie file path is empty.")

                'Validate movie file path.
                If System.IO.Path.GetFileName(Me.cntSrcMovieFilePath).Length = 0 Then Throw New NullReferenceException("Path doesn't contain file")
                If Not System.IO.File.Exists(Me.cntSrcMovieFilePath) Then Throw New System.IO.FileNotFoundException("Cannot find movie file: " & Me.cntSrcMovieFilePath)

                ' The calling thread polls VideoLoaded every 200 ms for up to 10 s, which is 50
                ' polls. On timeout Open returns without an error and the video may still be
                ' unloaded.
                Dim intMaxInstantiationTime As Int32
                Dim intInstantiationInterval As Int32 = 200
                Dim intTotalInstantiationTime As Int32 = 0
                intMaxInstantiationTime = 10 * 1000

                ' SetupNewPlayer disposes any previous engine first, so calling Open again
                ' replaces the player instead of leaking it.
                Call Me.SetupNewPlayer()

                'Enable pitch shifter.
                Me.cntPlayer.UsePitchShift = True
                'Open movie file.
                Me.cntPlayer.Open(Me.cntSrcMovieFilePath)
                'Wait for player to be loaded.
                While (Not Me.cntPlayer.VideoLoaded) And intTotalInstantiationTime < intMaxInstantiationTime
                    System.Threading.Thread.Sleep(intInstantiationInterval)
                    intTotalInstantiationTime += intInstantiationInterval
                End While

            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception
                Call CvLog.RecordMessage(cntEx, "Error occurred while openning a movie file." & vbCrLf & _
                                         "Movie: " & Me.cntSrcMovieFilePath, "{E941C5AA-B93D-41a8-B989-F4C17F3CC9D9}")
                Call Me.UnloadPlayer()
            End Try
        End Sub
        ''' <summary>
        ''' Any rewind or fast forward is cancelled first, so the rewind timer is stopped and the
        ''' fast-forward rate is ended before the engine plays.
        ''' </summary>
        Friend Sub Play()
            Try
                If Me.cntPlayer Is Nothing Then Exit Sub

                'Stop rewind.
                If Me.blRewinding Then
                    Me.StopRewind()
                End If

                'Stop fast forward.
                If Me.blFastForwarding Then
                    Me.StopFastForward()
                End If

                Me.cntPlayer.Play()

                RaiseEvent PlayerStateChanged(Me, New EventArgs)

            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception
                Call CvLog.RecordMessage(cntEx, "Error occurred while trying to play the video.", "{A79DA248-19B7-4916-A0E3-DC1CB2AF7DA9}")
            End Try
        End Sub
        Friend Sub Pause()
            Try
                If Me.cntPlayer Is Nothing Then Exit Sub

                'Stop rewind.
                If Me.blRewinding Then
                    Me.StopRewind()
                End If

                'Stop fast forward.
                If Me.blFastForwarding Then
                    Me.StopFastForward()
                End If

                Me.cntPlayer.Pause()

                RaiseEvent PlayerStateChanged(Me, New EventArgs)

            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception
                Call CvLog.RecordMessage(cntEx, "Error occurred while trying to pause the video.", "{DB705E31-6F89-4dcb-9029-463AFF16AE8A}")
            End Try
        End Sub
        ''' <summary>
        ''' Fast forward is ordinary playback at a raised rate. The new rate reaches the engine
        ''' through OnPlaybackRateChanged when PlaySpeed raises PlaybackRateChanged.
        ''' </summary>
        Friend Sub FastForward()
            Try
                If Me.cntPlayer Is Nothing Then Exit Sub

                'For note on see StopFastForward().
                Me.blFastForwarding = True

                'Reset playback rate.
                Me.ctrlPlayback.PlaySpeed.StartFastForwardRate()

                'Start playing.
                Me.cntPlayer.Play()

                RaiseEvent PlayerStateChanged(Me, New EventArgs)
            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception
                Call CvLog.RecordMessage(cntEx, "Error occurred while trying to fast forward the video.", "{A79DA248-19B7-4916-A0E3-DC1CB2AF7DA9}")
            End Try
        End Sub
        ''' <summary>
        ''' Clears the flag before ending the rate, so FastForwardIncrease stops stepping the rate
        ''' from then on.
        ''' </summary>
        Friend Sub StopFastForward()
            Me.blFastForwarding = False
            Me.ctrlPlayback.PlaySpeed.StopFastForwardRate()
        End Sub
        ''' <summary>
        ''' Steps the rate up only while fast forwarding; otherwise it does nothing.
        ''' </summary>
        Private Sub FastForwardIncrease()
            If Me.cntPlayer Is Nothing Then
                Exit Sub
            ElseIf Me.blFastForwarding Then
                Me.ctrlPlayback.PlaySpeed.FastForwardStep()
            End If
        End Sub
        ''' <summary>
        ''' Rewind is emulated: the engine is paused and the timer repeatedly seeks backwards. The
        ''' engine never plays in reverse.
        ''' </summary>
        Friend Sub Rewind()
            Try
                If Me.cntPlayer Is Nothing Then Exit Sub

                'Pause the video.
                Me.cntPlayer.Pause()

                'Start rewinding
                Me.blRewinding = True
                Me.tmrRewinding.Start()

            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception
                Call CvLog.RecordMessage(cntEx, "Error occurred while trying to rewind the video.", "{A79DA248-19B7-4916-A0E3-DC1CB2AF7DA9}")
            End Try
        End Sub
        ''' <summary>
        ''' Restores the default step and stops the timer. A step already running on the timer
        ''' thread sees the cleared flag under the lock and does not restart the timer.
        ''' </summary>
        Friend Sub StopRewind()
            Me.blRewinding = False
            Me.intRewindIncrement = 300000
            Me.tmrRewinding.Stop()
        End Sub
        Private Sub RewindIncrease()
            ' Each call doubles the step, 300000 → 600000 → 1200000, until StopRewind restores
            ' 300000.
            Me.intRewindIncrement *= 2
        End Sub
        ''' <summary>
        ''' Example: at 10,000,000 (1 s) one step seeks to 9,700,000 and re-arms the timer. At
        ''' 200,000 the target is −100,000, so it seeks to 0 and ends the rewind.
        ''' </summary>
        Private Sub RewindStep()
            SyncLock Me.objPlayerLock
            If Not Me.blRewinding Then Exit Sub
            Dim NewPosition As Long = Me.CurrentPositionIn100NanoSec - Me.intRewindIncrement
            If NewPosition <= 0 Then
                Me.CurrentPositionIn100NanoSec = 0
                Me.StopRewind()
            Else
                Me.CurrentPositionIn100NanoSec = NewPosition
                Me.tmrRewinding.Start()
            End If

            'If the rewind time counts to zero while "rewinding" has already been stopped, 
            'we need to stop rewinded explicitly.
            If Not Me.blRewinding Then Me.StopRewind()
            End SyncLock
        End Sub
        ''' <summary>
        ''' Also reached from OnPlayerEventCallback when the engine reports the end of playback.
        ''' </summary>
        Friend Sub [Stop]()
            Try
                If Me.cntPlayer Is Nothing Then Exit Sub

                Me.cntPlayer.Stop()
                RaiseEvent PlayerStateChanged(Me, New EventArgs)
            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception
                Call CvLog.RecordMessage(cntEx, "Error occurred while trying to stop the video.", "{96CCE9EF-14E0-4b0d-AC17-D4D4BDA29B5C}")
            End Try
        End Sub

        ''' <summary>
        ''' Repaint the player renderer.
        ''' </summary>
        ''' <remarks>
        ''' Call this method when cv form is activated, or display 
        ''' video image whenever necessary.
        ''' </remarks>
        Friend Sub RepaintRenderer()
            ' Any failure other than a thread abort is ignored without logging.
            Try
                If Me.cntPlayer Is Nothing Then Exit Sub
                Me.cntPlayer.RepaintRenderer()
            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Reload the input video, keeping its position and playback state.
        ''' </summary>
        Friend Sub ReloadInputVideo()
            ' State and position are captured before the swap. GetPlayerState reports Playing
            ' while rewinding, so a rewinding player comes back playing. The speed and footpedal
            ' handlers stay attached because DisposePlayer is not used here.
            Call CvLog.RecordMessage(Nothing, "ReloadInputVideo.", "{ACF50D41-8865-44BA-9EE8-796466A95E1A}")
            If Not IsNothing(Me.cntPlayer) Then
                If Me.cntPlayer.VideoLoaded Then
                    Dim intMaxInstantiationTime As Integer
                    Dim intInstantiationInterval As Integer
                    Dim intTotalInstantiationTime As Integer
                    Dim enmPlayerState = Me.State
                    ' Read straight from the engine and written back straight to it below, so the
                    ' clamp in the position setter is bypassed.
                    Dim intLastPosition = Me.cntPlayer.CurrentPositionIn100NanoSec
                    ' Only the teardown and rebuild are locked. The load wait below runs outside
                    ' the lock, so the rewind timer thread is not held up for the whole wait.
                    SyncLock Me.objPlayerLock
                    If Me.blRewinding Then Me.StopRewind()
                    Me.cntPlayer.Dispose()
                    Me.cntPlayer = Nothing
                    Me.cntPlayer = New CVEditPlayer(Me.cntSrcMovieFilePath, False, CaptureAndConvert.ApplicationSource.SubtitleCreator)
                    Me.cntPlayer.Owner = Me.intOwnerHandle
                    Me.cntPlayer.CVEditPlayerEventCallback = AddressOf Me.OnPlayerEventCallback
                    Me.cntPlayer.CVEditPlayerFailureCallback = AddressOf Me.OnPlayerEventFailureCallback
                    Me.cntPlayer.UsePitchShift = True
                    Me.cntPlayer.Open(Me.cntSrcMovieFilePath)
                    End SyncLock
                    'Wait for player to be loaded.
                    intInstantiationInterval = 200
                    intMaxInstantiationTime = 10 * 1000
                    intTotalInstantiationTime = 0
                    While (Not Me.cntPlayer.VideoLoaded) And intTotalInstantiationTime < intMaxInstantiationTime
                        System.Threading.Thread.Sleep(intInstantiationInterval)
                        intTotalInstantiationTime += intInstantiationInterval
                    End While
                    ' Stopped and Unknown leave the new player at its start position without
                    ' playing.
                    Select Case enmPlayerState
                        Case PlayerState.Unknown, PlayerState.Stopped, PlayerState.FastForwarding, PlayerState.Rewinding
                        Case PlayerState.Playing
                            Me.cntPlayer.CurrentPositionIn100NanoSec = intLastPosition
                            Me.Play()
                        Case PlayerState.Paused
                            Me.cntPlayer.CurrentPositionIn100NanoSec = intLastPosition
                            Me.Pause()
                    End Select
                End If
            End If
        End Sub


        ''' <summary>
        ''' DisposePlayer detaches the previous handlers first, so these AddHandler calls do not
        ''' stack duplicate subscriptions across repeated Open calls.
        ''' </summary>
        Private Sub SetupNewPlayer()
            Try
                Call Me.DisposePlayer()

                Me.cntPlayer = New CVEditPlayer(Me.cntSrcMovieFilePath, False, CaptureAndConvert.ApplicationSource.SubtitleCreator)
                Me.cntPlayer.Owner = Me.intOwnerHandle
                Me.cntPlayer.CVEditPlayerEventCallback = AddressOf Me.OnPlayerEventCallback
                Me.cntPlayer.CVEditPlayerFailureCallback = AddressOf Me.OnPlayerEventFailureCallback

                'Rewind
                tmrRewinding = New System.Timers.Timer(10)
                ' With AutoReset off, each tick fires once. RewindStep decides whether to re-arm,
                ' so the next step cannot overlap a step still in progress.
                tmrRewinding.AutoReset = False
                AddHandler tmrRewinding.Elapsed, AddressOf RewindStep

                AddHandler Me.ctrlPlayback.PlaySpeed.PlaybackRateChanged, AddressOf Me.OnPlaybackRateChanged
                AddHandler Me.ctrlPlayback.PlaySpeed.PlaybackPitchChanged, AddressOf Me.OnPlaybackPitchChanged
            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception
                Call CvLog.RecordMessage(cntEx, "Error occurred while setting up new player.", "{32908596-2DE7-4098-AEA1-DF7F0450FC66}")
            End Try

            ' These lines run outside the Try, so the footpedal handlers are attached even when
            ' the setup above failed and was logged.
            Footpedals.RegisterAll(False)
            AddHandler FootpedalEvents.ButtonPress, AddressOf Me.OnFootPedalPressed
            AddHandler FootpedalEvents.ButtonRelease, AddressOf Me.OnFootPedalRelease

        End Sub
        ''' <summary>
        ''' Used by Open's failure path to drop a partly built player.
        ''' </summary>
        Private Sub UnloadPlayer()
            If Me.cntPlayer Is Nothing = False Then
                Call Me.DisposePlayer()
                Me.cntPlayer = Nothing
            End If
        End Sub
        Private Function GetPlayerState() As PlayerState
            Try
                If Me.cntPlayer Is Nothing Then
                    Return PlayerState.Unknown
                ElseIf Me.cntPlayer.State = CaptureAndConvert.VelreZa.PlayerState.Paused Then
                    ' The engine stays paused during rewind, so the rewind flag is what makes the
                    ' player report Playing.
                    If Me.blRewinding Then
                        Return PlayerState.Playing
                    Else
                        Return PlayerState.Paused
                    End If
                ElseIf Me.cntPlayer.State = CaptureAndConvert.VelreZa.PlayerState.Playing Then
                    Return PlayerState.Playing
                ElseIf Me.cntPlayer.State = CaptureAndConvert.VelreZa.PlayerState.Stopped Then
                    Return PlayerState.Stopped
                Else
                    Return PlayerState.Unknown
                End If
            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception
                ' Errors and unrecognised engine states both come out as Unknown.
                Return PlayerState.Unknown
            End Try
            Return PlayerState.Unknown
        End Function
        Private Function GetPlayerCurrentPosition100NanoSecond() As Long
            Try
                If Me.cntPlayer Is Nothing Then
                    Return 0
                Else
                    Return Me.cntPlayer.CurrentPositionIn100NanoSec
                End If
            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception
                Return 0
            End Try
            Return 0
        End Function
        ''' <summary>
        ''' The clamp treats Duration as seconds. With Duration 90.5 the limit is 905,000,000, so a
        ''' request of 1,000,000,000 seeks to 905,000,000 and −5 seeks to 0. Failures are ignored
        ''' without logging.
        ''' </summary>
        Private Sub SetPlayerCurrentPosition100NanoSecond(ByVal intNewPosition As Long)
            Try
                If Me.cntPlayer Is Nothing Then
                    Exit Sub
                ElseIf intNewPosition < 0 Then
                    Me.cntPlayer.CurrentPositionIn100NanoSec = 0
                    Exit Sub
                ElseIf intNewPosition > 10000000 * (Me.cntPlayer.Duration) Then
                    Me.cntPlayer.CurrentPositionIn100NanoSec = CLng(Me.cntPlayer.Duration * 10000000)
                    Exit Sub
                Else
                    Me.cntPlayer.CurrentPositionIn100NanoSec = intNewPosition
                End If
            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception

            End Try
        End Sub
        Private Function GetDurationIn100NanoSecond() As Long
            Try
                If Me.cntPlayer Is Nothing Then
                    Return 0
                Else
                    Return CLng(10000000 * Me.cntPlayer.Duration)
                End If
            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception
                Return 0
            End Try
            Return 0
        End Function
        ''' <summary>
        ''' Only the first code pattern acts, by stopping playback; the other two recognised
        ''' patterns do nothing.
        ''' </summary>
        Private Sub OnPlayerEventCallback(ByVal evCode As Integer, ByVal param1 As Integer, ByVal param2 As Integer)
            Try
                If evCode = 1 And param1 = 0 And param2 = 0 Then
                    'Playback completed.
                    Me.Stop()
                ElseIf evCode = 83 And param1 = 1 And param2 = 0 Then
                ElseIf evCode = 13 And param1 = 0 And param2 = 0 Then
                End If
            Catch cntEx As Exception
                Call CvLog.RecordMessage(cntEx, "Error occurred while handling player event callback.", "{53CC768F-4AE7-478e-84B6-52534A8CBF39}")
            End Try
        End Sub
        ''' <summary>
        ''' Logs failures reported by the engine without a message text.
        ''' </summary>
        Private Sub OnPlayerEventFailureCallback(ByVal ex As Exception)
            Call CvLog.RecordMessage(ex, Nothing, "{A2EF0B17-344E-4d00-AA0D-CFD734C6D420}")
        End Sub

#End Region

#Region "Event Handlers"
        ''' <summary>
        ''' Pushes the control's current rate into the engine. This is how fast-forward rate steps
        ''' take effect.
        ''' </summary>
        Private Sub OnPlaybackRateChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                If Me.cntPlayer Is Nothing = False Then
                    Me.cntPlayer.PlaybackRate = Me.ctrlPlayback.PlaySpeed.PlaybackRate
                End If
            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception
                Call CvLog.RecordMessage(cntEx, "Error occurred while handling playback rate changed event.", "{4269511D-8C0B-4611-9246-1FBAD4F82E16}")
            End Try
        End Sub

        ''' <summary>
        ''' Applied only when pitch shifting is on, which Open and ReloadInputVideo always switch
        ''' on.
        ''' </summary>
        Private Sub OnPlaybackPitchChanged(ByVal sender As Object, ByVal e As EventArgs)
            Try
                If Me.cntPlayer Is Nothing = False AndAlso Me.cntPlayer.UsePitchShift Then
                    Me.cntPlayer.AudioPitch = Me.ctrlPlayback.PlaySpeed.PlaybackPitchRate
                End If
            Catch cntEx As System.Threading.ThreadAbortException
                Throw cntEx
            Catch cntEx As Exception
                Call CvLog.RecordMessage(cntEx, "Error occurred while handling playback pitch changed event.", "{XX:CHANGE}")
            End Try
        End Sub

        Private Sub OnFootPedalPressed(ByVal sender As Object, ByVal e As FootpedalEventArgs)
            ' A start/stop press is ignored while the fast-forward or rewind pedal is held.
            If e.button.IsStartStop Then
                If Not (blRewinding Or blFastForwarding) Then Me.Play()
            ElseIf e.button.IsFastForward Then
                ' Pause first cancels any rewind or fast forward, so switching straight between
                ' the two pedals never leaves both modes active.
                Me.Pause()
                Me.FastForward()
            ElseIf e.button.IsRewind Then
                Me.Pause()
                Me.Rewind()
            End If
        End Sub

        ''' <summary>
        ''' Releasing any pedal pauses. Fast forward, rewind and start/stop therefore last only
        ''' while a pedal is held.
        ''' </summary>
        Private Sub OnFootPedalRelease(ByVal sender As Object, ByVal e As FootpedalEventArgs)
            Me.Pause()
        End Sub

#End Region

    End Class
End Namespace
