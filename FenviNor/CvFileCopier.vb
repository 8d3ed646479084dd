Imports System.IO

''' <summary>
''' Represents a file copier used to copy contents of a file to 
''' a new file or another existing file.
''' </summary>
Public Class CvFileCopier
    Implements IDisposable

    ''' <summary>
    ''' Deletes all resources currently used by an instance of
    ''' the <see cref="CvFileCopier" /> class.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' This class holds no fields, so Dispose only suppresses finalization.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Copies contents of an existing file into another file.
    ''' </summary>
    ''' <param name="srcFilePath">The source file path.</param>
    ''' <param name="destFilePath">The destination file path.</param>
    ''' <param name="deleteDestFile"><c>True</c> to allow to override
    ''' the existing destination file; otherwise <c>False</c>.
    ''' </param>
    ''' <returns><c>True</c> if the copy operation is successful; 
    ''' otherwise <c>False</c>.</returns>
    Public Function CopyFile(ByVal srcFilePath As String, _
                             ByVal destFilePath As String, _
                             ByVal deleteDestFile As Boolean) As Boolean
        ' When deleteDestFile is False, an existing destination raises an IOException before
        ' any folder is created or any file is opened.
        If deleteDestFile = False Then
            If File.Exists(destFilePath) Then
                Throw New IOException(destFilePath & " already exists.")
            End If
        End If

        If Not String.IsNullOrEmpty(Path.GetDirectoryName(destFilePath)) AndAlso Not Directory.Exists(Path.GetDirectoryName(destFilePath)) Then
            Directory.CreateDirectory(Path.GetDirectoryName(destFilePath))
        End If

        ' FileShare.ReadWrite lets the source be copied while another process still has it
        ' open for writing.
        Using sourceStream As New FileStream(srcFilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using binaryReader As New BinaryReader(sourceStream)
                ' Length is read once, so bytes appended to the source after this point are
                ' not copied.
                Dim intFileLength As Long = sourceStream.Length
                Dim intReadLength As Long = 0
                Dim bytData() As Byte = Nothing
                ReDim bytData(65536)
                ' FileMode.Create truncates an existing destination, which is how
                ' deleteDestFile True overwrites it.
                Using destinationStream As New FileStream(destFilePath, FileMode.Create, FileAccess.ReadWrite, FileShare.ReadWrite)
                    'Continue reading next block until it is end of file.
                    While intReadLength < intFileLength
                        ' The copy runs in 64 KiB blocks; a 150,000-byte file is copied as
                        ' 65,536 + 65,536 + 18,928 bytes.
                        If intFileLength - intReadLength >= 65536 Then
                            bytData = binaryReader.ReadBytes(65536)
                            destinationStream.Write(bytData, 0, 65536)
                            intReadLength += 65536
                        Else
                            ' The last block is under 65,536 bytes, so CInt cannot overflow
                            ' here.
                            bytData = binaryReader.ReadBytes(CInt(intFileLength - intReadLength))
                            destinationStream.Write(bytData, 0, CInt(intFileLength - intReadLength))
                            intReadLength = intFileLength
                        End If
                    End While
                End Using
            End Using
        End Using

        ' Failures surface as exceptions, so every normal return gives True.
        Return True
    End Function

    ''' <summary>
    ''' Copies the whole file contents into a binary writer.
    ''' </summary>
    ''' <param name="srcStream">The file stream used to read the
    ''' source file.</param>
    ''' <param name="writer">The binary writer used to write the 
    ''' file contents.</param>
    Public Sub CopyFile(ByVal srcStream As FileStream, _
                        ByVal writer As BinaryWriter)

        Dim intFileLength As Long = 0
        Dim intReadLength As Long = 0
        Dim bytTmp() As Byte = Nothing
        Dim tmpSourceReader As BinaryReader = Nothing

        ' The reader is never disposed, so srcStream stays open and remains owned by the
        ' caller.
        tmpSourceReader = New BinaryReader(srcStream)
        ' Length counts the whole stream, but reads start at the current position, so callers
        ' seek to zero first.
        intFileLength = srcStream.Length

        'Continue reading next block until it is end of file.
        While intReadLength < intFileLength
            If intFileLength - intReadLength >= 65536 Then
                bytTmp = tmpSourceReader.ReadBytes(65536)
                ' BinaryWriter.Write(Byte()) writes the raw bytes with no length prefix.
                writer.Write(bytTmp)
                intReadLength = intReadLength + 65536
            Else
                bytTmp = tmpSourceReader.ReadBytes(CInt(intFileLength - intReadLength))
                writer.Write(bytTmp)
                intReadLength = intReadLength + (intFileLength - intReadLength)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Copies the whole file contents into a binary writer.
    ''' </summary>
    ''' <param name="reader">The <see cref="FenviNor.CvReader.ICvReader"/> used to read the file content.</param>
    ''' <param name="writer">The binary writer used to write the file contents.</param>
    Friend Sub CopyFile(ByVal reader As CvReader.ICvReader, _
                        ByVal writer As BinaryWriter)

        Dim intFileLength As Long = 0
        Dim intReadLength As Long = 0
        Dim bytTmp() As Byte = Nothing

        ' DataSize alone decides how many bytes are requested from reader.
        intFileLength = reader.DataSize

        'Continue reading next block until it is end of file.
        While intReadLength < intFileLength
            If intFileLength - intReadLength >= 65536 Then
                bytTmp = reader.ReadBytes(65536)
                writer.Write(bytTmp)
                intReadLength = intReadLength + 65536
            Else
                ' ICvReader.ReadBytes takes a Long count, so no CInt conversion is needed.
                bytTmp = reader.ReadBytes(intFileLength - intReadLength)
                writer.Write(bytTmp)
                intReadLength = intReadLength + (intFileLength - intReadLength)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Copies the file contents into a file stream until it hits
    ''' a limit.
    ''' </summary>
    ''' <param name="reader">The binary read used to read the 
    ''' source file.</param>
    ''' <param name="destStream">The file stream used to write the
    ''' destination file.</param>
    ''' <param name="length">The limit total byte length.</param>
    Public Sub CopyFile(ByVal reader As BinaryReader, _
                        ByVal destStream As FileStream, _
                        ByVal length As Long)

        ' Copies exactly length bytes from the reader's current position, and zero or a
        ' negative length writes nothing. Write always uses the requested count, so the reader
        ' must still hold at least length bytes.
        Dim intReadLength As Long = 0
        Dim bytData() As Byte = Nothing

        'Continue reading next block until it is end of file.
        While intReadLength < length
            If length - intReadLength >= 65536 Then
                bytData = reader.ReadBytes(65536)
                destStream.Write(bytData, 0, 65536)
                intReadLength = intReadLength + 65536
            Else
                bytData = reader.ReadBytes(CInt(length - intReadLength))
                destStream.Write(bytData, 0, CInt(length - intReadLength))
                intReadLength = intReadLength + (length - intReadLength)
            End If
        End While
    End Sub

    ''' <summary>
    ''' Copies the file contents into a file stream until it hits
    ''' a limit.
    ''' </summary>
    ''' <param name="reader">The <see cref="CvReader.ICvReader"/> used to read the 
    ''' source file.</param>
    ''' <param name="destStream">The file stream used to write the
    ''' destination file.</param>
    ''' <param name="length">The limit total byte length.</param>
    Friend Sub CopyFile(ByVal reader As CvReader.ICvReader, _
                        ByVal destStream As FileStream, _
                        ByVal length As Long)

        ' Same block loop as the BinaryReader overload; reader must supply every requested
        ' byte, because Write uses the requested count.
        Dim intReadLength As Long = 0
        Dim bytData() As Byte = Nothing

        'Continue reading next block until it is end of file.
        While intReadLength < length
            If length - intReadLength >= 65536 Then
                bytData = reader.ReadBytes(65536)
                destStream.Write(bytData, 0, 65536)
                intReadLength = intReadLength + 65536
            Else
                bytData = reader.ReadBytes(length - intReadLength)
                destStream.Write(bytData, 0, CInt(length - intReadLength))
                intReadLength = intReadLength + (length - intReadLength)
            End If
        End While
    End Sub
End Class
