Imports System.IO

Namespace CvReader

    Public NotInheritable Class CvReaderUtil

        Private Sub New()
        End Sub

        ''' <summary>
        ''' Opens a file for reading while other processes may still write it.
        ''' </summary>
        Public Shared Function GetReadOnlyFileStream(ByVal filePath As String) As FileStream
            Return New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        End Function

    End Class

    ''' <summary>
    ''' ICvReader over any stream; the stream is closed with the reader.
    ''' </summary>
    Public MustInherit Class CvStreamReader
        Implements ICvReader, IDisposable

        Private hdlStream As Stream

        Protected Sub New(ByVal stream As Stream)
            hdlStream = stream
        End Sub

        Public ReadOnly Property DataSize As Long Implements ICvReader.DataSize
            Get
                Return hdlStream.Length
            End Get
        End Property

        Public Function Seek(offset As Long, origin As SeekOrigin) As Long Implements ICvReader.Seek
            Return hdlStream.Seek(offset, origin)
        End Function

        ''' <summary>
        ''' Returns fewer bytes than asked for only at the end of the data.
        ''' </summary>
        Public Function ReadBytes(desiredReadCount As Long) As Byte() Implements ICvReader.ReadBytes
            Dim buffer(CInt(Math.Max(0, Math.Min(desiredReadCount, hdlStream.Length - hdlStream.Position))) - 1) As Byte
            Dim intTotal As Integer = 0
            While intTotal < buffer.Length
                Dim intRead As Integer = hdlStream.Read(buffer, intTotal, buffer.Length - intTotal)
                If intRead <= 0 Then
                    Exit While
                End If
                intTotal += intRead
            End While
            If intTotal < buffer.Length Then
                ReDim Preserve buffer(intTotal - 1)
            End If
            Return buffer
        End Function

        Public Sub Dispose() Implements ICvReader.Dispose, IDisposable.Dispose
            If hdlStream IsNot Nothing Then
                hdlStream.Dispose()
                hdlStream = Nothing
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Reads a file as it is stored.
    ''' </summary>
    Public Class CvNormalFileReader
        Inherits CvStreamReader

        Public Sub New(ByVal filePath As String)
            MyBase.New(CvReaderUtil.GetReadOnlyFileStream(filePath))
        End Sub

    End Class

    ''' <summary>
    ''' Reads a library file encrypted with CvCrypto as plain data.
    ''' </summary>
    Public Class CvEncryptedFileReader
        Inherits CvStreamReader

        Public Sub New(ByVal filePath As String)
            MyBase.New(New CvDecryptedPackageStream(filePath))
        End Sub

    End Class

    ''' <summary>
    ''' Reads a package whose data is encrypted (ClkPackage.PackageDataEncrypted) as plain data.
    ''' </summary>
    Public Class CvEncryptedPackageReader
        Inherits CvStreamReader

        Public Sub New(ByVal filePath As String)
            MyBase.New(New CvDecryptedPackageStream(filePath))
        End Sub

    End Class

End Namespace
