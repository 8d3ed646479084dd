Imports System.IO

Namespace CvReader

    ''' <summary>
    ''' Read-only stream over a file stored in the CvCrypto scheme: a file of at least
    ''' CvCrypto.BLOCK_SIZE bytes has its head encrypted, which is decrypted in memory here; the
    ''' rest of the file is read as it is.
    ''' </summary>
    Public Class CvDecryptedPackageStream
        Inherits Stream

        Private hdlFile As FileStream
        Private bytHead As Byte()
        Private lngPosition As Long

        Public Sub New(ByVal filePath As String)
            hdlFile = CvReaderUtil.GetReadOnlyFileStream(filePath)
            If hdlFile.Length >= CvCrypto.BLOCK_SIZE Then
                Dim encrypted(CvCrypto.BLOCK_SIZE - 1) As Byte
                hdlFile.Read(encrypted, 0, encrypted.Length)
                Using crypto As New CvCrypto()
                    bytHead = crypto.DecryptBlock(encrypted)
                End Using
            Else
                bytHead = New Byte() {}
            End If
        End Sub

        Public Overrides ReadOnly Property CanRead As Boolean
            Get
                Return hdlFile IsNot Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property CanSeek As Boolean
            Get
                Return hdlFile IsNot Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property CanWrite As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property Length As Long
            Get
                Return hdlFile.Length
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
            Dim intRead As Integer = 0
            ' The decrypted head is served from memory, the rest straight from the file.
            If lngPosition < bytHead.Length AndAlso count > 0 Then
                Dim intHead As Integer = CInt(Math.Min(count, bytHead.Length - lngPosition))
                Array.Copy(bytHead, lngPosition, buffer, offset, intHead)
                intRead = intHead
                lngPosition += intHead
            End If
            If intRead < count AndAlso lngPosition < hdlFile.Length Then
                hdlFile.Position = lngPosition
                Dim intTail As Integer = hdlFile.Read(buffer, offset + intRead, count - intRead)
                intRead += intTail
                lngPosition += intTail
            End If
            Return intRead
        End Function

        Public Overrides Function Seek(offset As Long, origin As SeekOrigin) As Long
            Select Case origin
                Case SeekOrigin.Begin
                    lngPosition = offset
                Case SeekOrigin.Current
                    lngPosition += offset
                Case SeekOrigin.End
                    lngPosition = hdlFile.Length + offset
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

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing AndAlso hdlFile IsNot Nothing Then
                hdlFile.Dispose()
                hdlFile = Nothing
            End If
            MyBase.Dispose(disposing)
        End Sub

    End Class

End Namespace
