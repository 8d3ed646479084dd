Imports System.IO

''' <summary>
''' Read-only window of length bytes that starts at offset of another stream; positions are
''' relative to the window. The inner stream stays open.
''' </summary>
Public Class ContentMappedStream
    Inherits Stream

    Private hdlInner As Stream
    Private lngOffset As Long
    Private lngLength As Long
    Private lngPosition As Long

    Public Sub New(ByVal innerStream As Stream, ByVal offset As Long, ByVal length As Long)
        hdlInner = innerStream
        lngOffset = offset
        lngLength = Math.Max(0, Math.Min(length, innerStream.Length - offset))
    End Sub

    Public Overrides ReadOnly Property CanRead As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanSeek As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overrides ReadOnly Property CanWrite As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overrides ReadOnly Property Length As Long
        Get
            Return lngLength
        End Get
    End Property

    Public Overrides Property Position As Long
        Get
            Return lngPosition
        End Get
        Set(value As Long)
            Seek(value, SeekOrigin.Begin)
        End Set
    End Property

    Public Overrides Function Read(buffer() As Byte, offset As Integer, count As Integer) As Integer
        Dim intCount As Integer = CInt(Math.Max(0, Math.Min(count, lngLength - lngPosition)))
        If intCount = 0 Then
            Return 0
        End If
        hdlInner.Position = lngOffset + lngPosition
        Dim intRead As Integer = hdlInner.Read(buffer, offset, intCount)
        lngPosition += intRead
        Return intRead
    End Function

    Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
        Select Case origin
            Case SeekOrigin.Begin
                lngPosition = offset
            Case SeekOrigin.Current
                lngPosition += offset
            Case SeekOrigin.End
                lngPosition = lngLength + offset
        End Select
        If lngPosition < 0 Then
            Throw New IOException("An attempt was made to move the position before the beginning of the stream.")
        End If
        Return lngPosition
    End Function

    Public Overrides Sub Flush()
    End Sub

    Public Overrides Sub SetLength(value As Long)
        Throw New NotSupportedException()
    End Sub

    Public Overrides Sub Write(buffer() As Byte, offset As Integer, count As Integer)
        Throw New NotSupportedException()
    End Sub

End Class
