' Stand-in for Managed DirectX's Microsoft.DirectX.AudioVideoPlayback (Video over DirectShow).
' There is no renderer here: a Video keeps its position and play state as a clock, and reads its
' duration and frame time from the AVI main header ("avih") of the file. Only the members called.
Imports System.IO

Namespace Microsoft.DirectX.AudioVideoPlayback

    <Flags()>
    Public Enum StateFlags
        Stopped = 0
        Paused = 1
        Running = 2
    End Enum

    Public Class Video
        Implements IDisposable

        Private _position As Double
        Private _startedAt As DateTime
        Private _state As StateFlags = StateFlags.Stopped

        Public Sub New(ByVal fileName As String, ByVal autoRun As Boolean)
            Open(fileName)
            If autoRun Then Play()
        End Sub

        Public Property Owner As Control
        Public ReadOnly Property FileName As String
        Public ReadOnly Property Duration As Double
        Public ReadOnly Property AverageTimePerFrame As Double

        Public ReadOnly Property State As StateFlags
            Get
                Return _state
            End Get
        End Property

        Public ReadOnly Property Playing As Boolean
            Get
                Return _state = StateFlags.Running
            End Get
        End Property

        Public Property CurrentPosition As Double
            Get
                If _state = StateFlags.Running Then
                    Dim now As Double = _position + (DateTime.Now - _startedAt).TotalSeconds
                    If now >= _Duration Then
                        _position = _Duration
                        _state = StateFlags.Stopped
                        Return _position
                    End If
                    Return now
                End If
                Return _position
            End Get
            Set(ByVal value As Double)
                _position = Math.Max(0.0, Math.Min(value, _Duration))
                _startedAt = DateTime.Now
            End Set
        End Property

        ''' <summary>Opens a file; an empty name closes the current one.</summary>
        Public Sub Open(ByVal fileName As String)
            _state = StateFlags.Stopped
            _position = 0
            _FileName = fileName
            _Duration = 0
            _AverageTimePerFrame = 0
            If String.IsNullOrEmpty(fileName) Then Return
            Using reader As New BinaryReader(File.OpenRead(fileName))
                Dim head As Byte() = reader.ReadBytes(CInt(Math.Min(reader.BaseStream.Length, 4096)))
                Dim index As Integer = IndexOf(head, "avih")
                If index >= 0 AndAlso index + 32 <= head.Length Then
                    Dim microSecPerFrame As Integer = BitConverter.ToInt32(head, index + 8)
                    Dim totalFrames As Integer = BitConverter.ToInt32(head, index + 24)
                    _AverageTimePerFrame = microSecPerFrame / 1000000.0
                    _Duration = _AverageTimePerFrame * totalFrames
                End If
            End Using
        End Sub

        Private Shared Function IndexOf(ByVal data As Byte(), ByVal tag As String) As Integer
            For i As Integer = 0 To data.Length - tag.Length
                Dim found As Boolean = True
                For j As Integer = 0 To tag.Length - 1
                    If data(i + j) <> AscW(tag(j)) Then found = False : Exit For
                Next
                If found Then Return i
            Next
            Return -1
        End Function

        Public Sub Play()
            If _state <> StateFlags.Running Then
                _startedAt = DateTime.Now
                _state = StateFlags.Running
            End If
        End Sub

        Public Sub Pause()
            If _state = StateFlags.Running Then
                _position = CurrentPosition
                _state = StateFlags.Paused
            End If
        End Sub

        Public Sub [Stop]()
            _state = StateFlags.Stopped
            _position = 0
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            _state = StateFlags.Stopped
        End Sub
    End Class

End Namespace
