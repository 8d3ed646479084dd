' Controls playback speed and section looping for a connected CvPlayer by polling on the thread
' pool. RegisterMonitorWait queues WaitForMonitorCallbackOrTimeout every intCntSmoothness
' milliseconds. On each timeout the callback speeds up or slows down playback and keeps the
' position inside the selected section. It does this by raising RequestPlayerStateUpdate and
' RequestPlayerCurrentPositionUpdate, so a listener must apply those requests to the player.
' Property setters and the callback share state under mutProcess. The rate and smoothness setters
' restart the wait only when AutoRestartMonitor is set; otherwise StartMonitoring must be called
' again.
Imports System.Threading
Imports FenviNor
Imports DorvoVel.PlayerControl

Friend Class PlaybackController
    Inherits CvController
    Implements ICvPlayerController

#Region "Constant declaration"
    ''' <summary>
    ''' Rate at which the monitor callback stops adjusting the player and may unregister itself.
    ''' </summary>
    Protected Friend Const DEFAULT_PLAYBACK_SPEED As Double = 1
    ''' <summary>
    ''' Default tick length in milliseconds; it is also the initial intCntPlaybackSpeed because rate
    ''' 1 times 20 gives 20.
    ''' </summary>
    Protected Friend Const DEFAULT_SMOOTHNESS As Long = 20
    ''' <summary>
    ''' Lower bound, exclusive: a rate equal to or below this is ignored by PlaybackSpeedRate.
    ''' </summary>
    Protected Friend Const MIN_PLAYBACK_SPEED_RATE As Double = 0.0001
    ''' <summary>
    ''' Lower bound, exclusive: Smoothness ignores 10 and anything below it.
    ''' </summary>
    Protected Friend Const MIN_SMOOTHNESS As Long = 10
#End Region

#Region "Variable declaration"
    Private blRepeatSelectedSection As Boolean

    Private blAutoRestartMonitoring As Boolean = False
    ''' <summary>
    ''' When True, the callback skips its speed adjustment, but the selected-section checks still
    ''' run.
    ''' </summary>
    Private blPauseMonitoring As Boolean

    ''' <summary>
    ''' One-shot latch for WaitForPauseMonitorCallbackOrTimeout_Not_Used: once True, that callback
    ''' does nothing more.
    ''' </summary>
    Private blPauseSet As Boolean = False

    Private dblCntPlaybackSpeedRate As Double = DEFAULT_PLAYBACK_SPEED
    ''' <summary>
    ''' Media milliseconds to cover per tick, kept equal to CInt(smoothness × rate) by both setters;
    ''' for example, smoothness 20 and rate 2.5 give 50.
    ''' </summary>
    Private intCntPlaybackSpeed As Integer = DEFAULT_SMOOTHNESS
    Private intCntSmoothness As Integer = DEFAULT_SMOOTHNESS

    ''' <summary>
    ''' Section start, in the same 100-nanosecond units as CurrentPositionIn100NanoSec; a negative
    ''' value means no section is selected.
    ''' </summary>
    Private intSelSectionStart As Long
    Private intSelSectionLength As Long

    Private cntPlayer As CvPlayer = Nothing

    ''' <summary>
    ''' An unnamed mutex, so each instance of this type has its own lock.
    ''' </summary>
    Private mutProcess As New Mutex(False)

    Private cntPauseRegWaitHandle As RegisteredWaitHandle = Nothing
    Private cntPauseSignalHandle As New AutoResetEvent(False)
#End Region

#Region "Custom event declaration:"
    ''' <summary>
    ''' The value is either a Long position in 100-nanosecond units or a boxed CvPlayer.PlayerState,
    ''' depending on which event is raised.
    ''' </summary>
    Friend Event RequestPlayerCurrentPositionUpdate(sender As Object, value As Object)
    Friend Event RequestPlayerStateUpdate(sender As Object, value As Object)

    ''' <summary>
    ''' Raised on every tick while the position stays past the section end, with Nothing as its
    ''' arguments.
    ''' </summary>
    Friend Event FinishSectionPlayback(sender As Object, e As CvEventArgs)
#End Region

#Region "Property declaration:"
    Friend Property AutoRestartMonitor As Boolean
        Get
            Return blAutoRestartMonitoring
        End Get
        Set(value As Boolean)
            blAutoRestartMonitoring = value
        End Set
    End Property

    ''' <summary>
    ''' Checked only when the position has passed the section end; True seeks back to the start and
    ''' requests Playing.
    ''' </summary>
    Friend Property RepeatSelectedSection As Boolean
        Get
            Return blRepeatSelectedSection
        End Get
        Set(value As Boolean)
            Try
                If mutProcess.WaitOne() Then
                    Try
                        blRepeatSelectedSection = value
                    Catch exp As ThreadAbortException
                        Throw exp
                    Catch exp As Exception
                        CvLog.RecordMessage(exp, "Error occurred while changing Property RepeatSelectedSection.", "{D81D46B5-6255-4a8c-AC4B-1C284258E861}")
                    Finally
                        mutProcess.ReleaseMutex()
                    End Try
                End If
            Catch exp As ThreadAbortException
                Throw exp
            Catch exp As Exception
                CvLog.RecordMessage(exp, "Error occurred while changing Property RepeatSelectedSection.", "{C5C3A932-592B-4976-B7E9-00DCAF1BA652}")
            End Try
        End Set
    End Property

    Friend Property SelectedSectionStart As Long
        Get
            Return intSelSectionStart
        End Get
        Set(value As Long)
            Try
                If mutProcess.WaitOne() Then
                    Try
                        intSelSectionStart = value
                    Catch exp As ThreadAbortException
                        Throw exp
                    Catch exp As Exception
                        CvLog.RecordMessage(exp, "Error occurred while changeing selected section start time.", "{7DA60B75-F2D4-4f87-8EB5-ECB350EF3562}")
                    Finally
                        mutProcess.ReleaseMutex()
                    End Try
                End If
            Catch exp As ThreadAbortException
                Throw exp
            Catch exp As Exception
                CvLog.RecordMessage(exp, "Error occurred while changeing selected section start time.", "{C767F4DE-4356-4aa7-9D5B-383F5108CF3E}")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Values of zero or below are ignored, so a section cannot be cleared through its length; set
    ''' SelectedSectionStart negative instead.
    ''' </summary>
    Friend Property SelectedSectionLength As Long
        Get
            Return intSelSectionLength
        End Get
        Set(value As Long)
            Try
                If value <= 0 Then
                    Exit Try
                End If

                If mutProcess.WaitOne() Then
                    Try
                        intSelSectionLength = value
                    Catch exp As ThreadAbortException
                        Throw exp
                    Catch exp As Exception
                        CvLog.RecordMessage(exp, "Error occurred while changing selected section length.", "{8BD4E7C6-E83F-449f-93E1-F651060AA86A}")
                    Finally
                        mutProcess.ReleaseMutex()
                    End Try
                End If
            Catch exp As ThreadAbortException
                Throw exp
            Catch exp As Exception
                CvLog.RecordMessage(exp, "Error occurred while changing selected section length.", "{B20D7705-F8E1-4514-90A4-0CBBA396F155}")
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Takes mutProcess with no timeout, so this blocks while a callback holds the lock.
    ''' </summary>
    Friend Property PauseMonitoring As Boolean
        Get
            Return blPauseMonitoring
        End Get
        Set(value As Boolean)
            mutProcess.WaitOne()

            blPauseMonitoring = value

            mutProcess.ReleaseMutex()
        End Set
    End Property

    Friend Property PlaybackSpeedRate As Double
        Get
            Return dblCntPlaybackSpeedRate
        End Get
        Set(value As Double)
            ' Rejected values leave the rate, the derived speed and the registered wait untouched.
            If value > MIN_PLAYBACK_SPEED_RATE Then
                dblCntPlaybackSpeedRate = value
                ' CInt rounds to even; for example, smoothness 20 and rate 0.025 give 0.5, which
                ' rounds to 0, so a slowed tick pauses for the full 20 ms.
                intCntPlaybackSpeed = CInt(intCntSmoothness * dblCntPlaybackSpeedRate)
                ' The wait is always cancelled here, so monitoring stays stopped unless
                ' AutoRestartMonitor is True.
                UnregisterMonitorWait()
                If blAutoRestartMonitoring Then
                    RegisterMonitorWait()
                End If
            End If
        End Set
    End Property

    Friend Property Smoothness As Long
        Get
            Return intCntSmoothness
        End Get
        Set(value As Long)
            If value > MIN_SMOOTHNESS Then
                ' Values above Integer.MaxValue make CInt throw an OverflowException out of this
                ' setter.
                intCntSmoothness = CInt(value)
                intCntPlaybackSpeed = CInt(intCntSmoothness * dblCntPlaybackSpeedRate)
                UnregisterMonitorWait()
                If blAutoRestartMonitoring Then
                    RegisterMonitorWait()
                End If
            End If
        End Set
    End Property

    Friend Property MainPlayer As CvPlayer Implements ICvPlayerController.MainPlayer
        Get
            Return cntPlayer
        End Get
        Set(value As CvPlayer)
            ConnectToPlayer(value)
        End Set
    End Property
#End Region

#Region "Main constructor:"
    Friend Sub New()
        MyBase.New()

        blRepeatSelectedSection = False
        ' Starting at -1 with a length of 0 means the section checks in the callback are off until
        ' both are set.
        intSelSectionStart = -1
        intSelSectionLength = 0
    End Sub
#End Region

#Region "Destructor:"
    ''' <summary>
    ''' Unregisters the wait first, so no new timeouts are queued against the mutex and event that
    ''' are closed afterwards.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        UnregisterMonitorWait()

        DisconnectFromPlayer()

        If cntPauseSignalHandle IsNot Nothing Then
            cntPauseSignalHandle.Close()
        End If

        If mutProcess IsNot Nothing Then
            mutProcess.Close()
        End If

        MyBase.Dispose(disposing)
    End Sub

    Public Overrides Sub Dispose()
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#Region "Custom function declaration:"
    Friend Sub StartMonitoring()
        Try
            ' hdlRegisteredWait holds only one handle, so the old wait is cancelled before a new
            ' one replaces it; otherwise the old wait would keep firing with nothing able to stop
            ' it.
            UnregisterMonitorWait()

            RegisterMonitorWait()
        Catch exp As ThreadAbortException
            Throw exp
        Catch exp As Exception
            CvLog.RecordMessage(exp, "Error occurred while starting monitoring playback speed.", "{46BCA983-2D1C-4d09-9C12-6E1AFE4629A8}")
        End Try
    End Sub

    Friend Sub StopMonitoring()
        Try
            UnregisterMonitorWait()
        Catch exp As ThreadAbortException
            Throw exp
        Catch exp As Exception
            CvLog.RecordMessage(exp, "Error occurred while stopping monitoring playback speed.", "{E337279F-2FC8-4920-A30E-1F4929A16488}")
        End Try
    End Sub
#End Region

#Region "Inherited interface function declaration:"
    Private Sub ConnectToPlayer(lpCntPlayer As CvPlayer) Implements ICvPlayerController.ConnectToPlayer
        cntPlayer = lpCntPlayer
    End Sub

    Private Sub DisconnectFromPlayer() Implements ICvPlayerController.DisconnectFromPlayer
        cntPlayer = Nothing
    End Sub
#End Region

#Region "Custom subroutine declaration:"
    ''' <summary>
    ''' The thread-pool callback, run once per intCntSmoothness timeout. The speed step and the
    ''' section step each take the mutex with a timeout of one tick and skip that tick if it is
    ''' held. It unregisters itself when no player is connected, or when the rate is 1 and no
    ''' section is selected.
    ''' </summary>
    Private Sub WaitForMonitorCallbackOrTimeout(lpState As Object, blIsTimeout As Boolean)
        Dim longCurPosSec100Nano As Long = 0
        Dim blPauseOrSetRate1 As Boolean
        Dim blSectionPlayback As Boolean

        Try
            If cntPlayer Is Nothing Then
                UnregisterMonitorWait()

                Exit Try
            End If

            ' A False flag means hdlSignal was signalled rather than timing out; nothing is done
            ' in that case.
            If blIsTimeout = False Then
                Exit Try
            End If

            blPauseOrSetRate1 = False
            blSectionPlayback = False

            If dblCntPlaybackSpeedRate > 1 Then
                If (mutProcess.WaitOne(intCntSmoothness, False)) Then
                    Try
                        If blPauseMonitoring Then
                            Exit Try
                        End If

                        If cntPlayer.State = CvPlayer.PlayerState.Playing Then
                            RaiseEvent RequestPlayerStateUpdate(Me, CvPlayer.PlayerState.Paused)

                            ' Fast playback jumps ahead by the extra milliseconds per tick, times
                            ' 10,000 units per millisecond; for example, rate 2 and smoothness 20
                            ' give (40 − 20) × 10000 = 200000, which is 20 ms skipped on top of 20
                            ' ms played.
                            RaiseEvent RequestPlayerCurrentPositionUpdate(Me, cntPlayer.CurrentPositionIn100NanoSec + (intCntPlaybackSpeed - intCntSmoothness) * 10000L)

                            RaiseEvent RequestPlayerStateUpdate(Me, CvPlayer.PlayerState.Playing)
                        End If
                    Catch exp As ThreadAbortException
                        Throw exp
                    Catch exp As Exception
                        CvLog.RecordMessage(exp, "Error occurred while fast moving the current position.", "{22EDC771-8831-41d8-9315-CA0313242FE1}")
                    Finally
                        mutProcess.ReleaseMutex()
                    End Try
                End If
            ElseIf (dblCntPlaybackSpeedRate = 1) Or (dblCntPlaybackSpeedRate <= 0) Then
                blPauseOrSetRate1 = True
            ElseIf dblCntPlaybackSpeedRate < 1 Then
                If mutProcess.WaitOne(intCntSmoothness, False) Then
                    Try
                        If blPauseMonitoring Then
                            Exit Try
                        End If

                        If cntPlayer.State = CvPlayer.PlayerState.Playing Then
                            RaiseEvent RequestPlayerStateUpdate(Me, CvPlayer.PlayerState.Paused)
                            ' Slow playback holds the pause for the missing time; for example,
                            ' rate 0.5 and smoothness 20 give speed 10, so the pause lasts 10 ms.
                            Thread.Sleep(intCntSmoothness - intCntPlaybackSpeed)
                            RaiseEvent RequestPlayerStateUpdate(Me, CvPlayer.PlayerState.Playing)
                        End If
                    Catch exp As ThreadAbortException
                        Throw exp
                    Catch exp As Exception
                        CvLog.RecordMessage(exp, "Error occurred while slowing down the the current progress.", "{89FD0B60-7290-4622-8A67-9012B1E0BDB3}")
                    Finally
                        mutProcess.ReleaseMutex()
                    End Try
                End If
            End If

            ' Both values are checked, so the section logic runs only after a start of zero or
            ' more and a positive length are set.
            If (intSelSectionStart >= 0) And (intSelSectionLength > 0) Then
                If mutProcess.WaitOne(intCntSmoothness, False) Then
                    Try
                        longCurPosSec100Nano = cntPlayer.CurrentPositionIn100NanoSec

                        ' A position before the start is pulled forward to the start.
                        If longCurPosSec100Nano < intSelSectionStart Then
                            RaiseEvent RequestPlayerCurrentPositionUpdate(Me, intSelSectionStart)
                        ElseIf longCurPosSec100Nano > intSelSectionStart + intSelSectionLength Then
                            RaiseEvent FinishSectionPlayback(Me, Nothing)

                            If blRepeatSelectedSection Then
                                RaiseEvent RequestPlayerCurrentPositionUpdate(Me, intSelSectionStart)
                                RaiseEvent RequestPlayerStateUpdate(Me, CvPlayer.PlayerState.Playing)
                            End If
                        End If
                    Catch exp As ThreadAbortException
                        Throw exp
                    Catch exp As Exception
                        CvLog.RecordMessage(exp, "Error occurred while monitoring the current playback section.", "{74D0BA17-DF1B-49cb-AB72-6C8C193AC7F9}")
                    Finally
                        mutProcess.ReleaseMutex()
                    End Try
                End If
            Else
                blSectionPlayback = True
            End If

            ' blSectionPlayback is True when no section is selected, so polling stops only when
            ' there is neither speed work nor section work to do.
            If blPauseOrSetRate1 And blSectionPlayback Then
                UnregisterMonitorWait()
            End If
        Catch exp As ThreadAbortException
            Throw exp
        Catch exp As Exception
            CvLog.RecordMessage(exp, "Error occurred while handling monitor callback or timeout event.", "{94409EB0-D234-44ab-854B-9E38A61FA3A4}")
        End Try
    End Sub

    ''' <summary>
    ''' A variant for rates between 0 and 1 that calls cntPlayer.Pause directly instead of raising
    ''' events, and pauses at most once per blPauseSet latch. RegisterMonitorWait does not register
    ''' it.
    ''' </summary>
    Private Sub WaitForPauseMonitorCallbackOrTimeout_Not_Used(lpState As Object, blIsTimeout As Boolean)
        Try
            If cntPlayer Is Nothing Then
                UnregisterMonitorWait()

                Exit Try
            End If

            ' Outside the slow-rate range, this variant cancels the registered wait and returns.
            If (dblCntPlaybackSpeedRate >= 1) Or (dblCntPlaybackSpeedRate <= 0) Then
                UnregisterMonitorWait()

                Exit Try
            End If

            If blIsTimeout = False Then
                Exit Try
            End If

            If blPauseSet = True Then
                Exit Try
            End If

            If mutProcess.WaitOne() Then
                Try
                    If ((cntPlayer.State = CvPlayer.PlayerState.Playing) And (blPauseSet = False)) Then
                        cntPlayer.Pause()
                        blPauseSet = True
                    End If
                Catch exp As ThreadAbortException
                    Throw exp
                Catch exp As Exception
                    CvLog.RecordMessage(exp, "Error occurred while handling pause monitor callback or timeout event.", "{A6F1D29F-90DA-470d-B59B-9264D1550C44}")
                Finally
                    mutProcess.ReleaseMutex()
                End Try
            End If
        Catch exp As ThreadStartException
            Throw exp
        Catch exp As Exception
            CvLog.RecordMessage(exp, "Error occurred while handling pause monitor callback or timeout event.", "{6B293CCD-CF81-401a-8AEE-969D9AE4F7A0}")
        End Try
    End Sub

    Private Sub RegisterMonitorWait()
        Try
            ' With executeOnlyOnce set to False, the wait repeats every intCntSmoothness ms until
            ' unregistered; the state object passed in is not read by the callback.
            hdlRegisteredWait = ThreadPool.RegisterWaitForSingleObject(hdlSignal, AddressOf WaitForMonitorCallbackOrTimeout, New Object, intCntSmoothness, False)
        Catch exp As ThreadStartException
            Throw exp
        Catch exp As Exception
            CvLog.RecordMessage(exp, "Error occurred  while registering the monitor wait.", "{67D85789-16ED-4af4-A3C0-1FDBB362B74A}")
        End Try
    End Sub

    Private Sub UnregisterMonitorWait()
        Try
            If hdlRegisteredWait IsNot Nothing Then
                ' Passing Nothing means no object is signalled when the unregistration completes.
                hdlRegisteredWait.Unregister(Nothing)
            End If
        Catch exp As ThreadAbortException
            Throw exp
        Catch exp As Exception
            CvLog.RecordMessage(exp, "Error occurred while unregistering the monitor wait.", "{D2B7F531-6A42-40d0-B664-863B7CF459D6}")
        End Try
    End Sub
#End Region
End Class
