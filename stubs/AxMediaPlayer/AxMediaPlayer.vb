' Stand-in for the aximp-generated AxInterop.MediaPlayer / Interop.MediaPlayer (the Windows Media
' Player 6.4 ActiveX control, msdxm.ocx). There is no COM host or audio device here: the control
' keeps the file it is given and reports it opened and playing (AutoStart), without sound.
' Only the members the product calls.
Imports System.ComponentModel

Namespace MediaPlayer

    Public Enum MPPlayStateConstants
        mpStopped = 0
        mpPaused = 1
        mpPlaying = 2
        mpWaiting = 3
        mpScanForward = 4
        mpScanReverse = 5
        mpClosed = 6
    End Enum

    Public Enum MPReadyStateConstants
        mpReadyStateUninitialized = 0
        mpReadyStateLoading = 1
        mpReadyStateInteractive = 3
        mpReadyStateComplete = 4
    End Enum

End Namespace

Namespace AxMediaPlayer

    Public Class _MediaPlayerEvents_OpenStateChangeEvent
        Public oldState As Integer
        Public newState As Integer
        Public Sub New(ByVal oldState As Integer, ByVal newState As Integer)
            Me.oldState = oldState
            Me.newState = newState
        End Sub
    End Class

    Public Class _MediaPlayerEvents_PlayStateChangeEvent
        Public oldState As Integer
        Public newState As Integer
        Public Sub New(ByVal oldState As Integer, ByVal newState As Integer)
            Me.oldState = oldState
            Me.newState = newState
        End Sub
    End Class

    Public Class _MediaPlayerEvents_KeyUpEvent
        Public keyCode As Short
        Public shiftState As Short
        Public Sub New(ByVal keyCode As Short, ByVal shiftState As Short)
            Me.keyCode = keyCode
            Me.shiftState = shiftState
        End Sub
    End Class

    Public Class _MediaPlayerEvents_PositionChangeEvent
        Public oldPosition As Double
        Public newPosition As Double
        Public Sub New(ByVal oldPosition As Double, ByVal newPosition As Double)
            Me.oldPosition = oldPosition
            Me.newPosition = newPosition
        End Sub
    End Class

    Public Class AxMediaPlayer
        Inherits Control
        Implements ISupportInitialize

        Public Event PlayStateChange(ByVal sender As Object, ByVal e As _MediaPlayerEvents_PlayStateChangeEvent)
        Public Event OpenStateChange(ByVal sender As Object, ByVal e As _MediaPlayerEvents_OpenStateChangeEvent)

        Private _fileName As String = String.Empty
        Private _playState As Global.MediaPlayer.MPPlayStateConstants = Global.MediaPlayer.MPPlayStateConstants.mpClosed

        Public Property ContainingControl As ContainerControl
        Public Property AutoStart As Boolean = True

        Public ReadOnly Property ReadyState As Global.MediaPlayer.MPReadyStateConstants
            Get
                If String.IsNullOrEmpty(_fileName) Then Return Global.MediaPlayer.MPReadyStateConstants.mpReadyStateUninitialized
                Return Global.MediaPlayer.MPReadyStateConstants.mpReadyStateComplete
            End Get
        End Property

        Public ReadOnly Property PlayState As Global.MediaPlayer.MPPlayStateConstants
            Get
                Return _playState
            End Get
        End Property

        Public Property FileName As String
            Get
                Return _fileName
            End Get
            Set(ByVal value As String)
                _fileName = If(value, String.Empty)
                If _fileName.Length = 0 Then
                    ChangeState(Global.MediaPlayer.MPPlayStateConstants.mpClosed)
                ElseIf AutoStart Then
                    ChangeState(Global.MediaPlayer.MPPlayStateConstants.mpPlaying)
                Else
                    ChangeState(Global.MediaPlayer.MPPlayStateConstants.mpStopped)
                End If
            End Set
        End Property

        Public Sub Play()
            If _fileName.Length > 0 Then ChangeState(Global.MediaPlayer.MPPlayStateConstants.mpPlaying)
        End Sub

        Public Sub [Stop]()
            If _fileName.Length > 0 Then ChangeState(Global.MediaPlayer.MPPlayStateConstants.mpStopped)
        End Sub

        Private Sub ChangeState(ByVal newState As Global.MediaPlayer.MPPlayStateConstants)
            Dim oldState As Global.MediaPlayer.MPPlayStateConstants = _playState
            _playState = newState
            If oldState <> newState Then RaiseEvent PlayStateChange(Me, New _MediaPlayerEvents_PlayStateChangeEvent(oldState, newState))
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
