Imports System.IO
Imports FenviNor

Namespace ElvaRia.Upload.Components

    ''' <summary>
    ''' Checks on media files that need no conversion engine: sizes against the library record
    ''' and the MP4 (ISO base media) box structure.
    ''' </summary>
    Public Class VideoUtility

        Private Shared ReadOnly supportedAudioTypes As String() = {".mp3", ".wav", ".wma", ".m4a", ".aac"}

        Public Shared Function GetSupportedAudioTypes() As List(Of String)
            Return supportedAudioTypes.ToList()
        End Function

        Public Shared Function GetUnSupportedAudioTypes(ByVal extensions As List(Of String)) As List(Of String)
            Return extensions.Where(Function(e) Not supportedAudioTypes.Contains(NormalizeExtension(e))).ToList()
        End Function

        Public Shared Function ValidateVideo(ByVal chapter As ClkPackage.AttachedFile, ByVal filePath As String) As VideoValidationStatus
            Return ValidateSize(chapter, filePath)
        End Function

        Public Shared Function ValidateAudio(ByVal chapter As ClkPackage.AttachedFile, ByVal filePath As String) As VideoValidationStatus
            Return ValidateSize(chapter, filePath)
        End Function

        ''' <summary>
        ''' True for an MP4 file whose video track is H.264 (an avc1 sample entry).
        ''' </summary>
        Public Shared Function IsH264MP4Video(ByVal filePath As String) As Boolean
            Return FindSampleEntry(filePath) IsNot Nothing
        End Function

        ''' <summary>
        ''' Width and height of the H.264 track of an MP4 file; Size.Empty when there is none.
        ''' </summary>
        Public Shared Function GetVideoFrameSize(ByVal filePath As String) As Size
            Dim entry = FindSampleEntry(filePath)
            If entry Is Nothing Then Return Size.Empty
            ' VisualSampleEntry: 6 reserved + 2 index + 16 pre-defined/reserved, then width, height.
            Return New Size(ReadUInt16(entry, 24), ReadUInt16(entry, 26))
        End Function

        Private Shared Function ValidateSize(ByVal file As ClkPackage.AttachedFile, ByVal filePath As String) As VideoValidationStatus
            Dim info As New FileInfo(filePath)
            If Not info.Exists OrElse info.Length = 0 Then Return VideoValidationStatus.IncorrectFileSize
            If file IsNot Nothing AndAlso file.Size > 0 AndAlso info.Length <> file.Size Then Return VideoValidationStatus.IncorrectFileSize
            Return VideoValidationStatus.Normal
        End Function

        Private Shared Function NormalizeExtension(ByVal extension As String) As String
            If String.IsNullOrEmpty(extension) Then Return String.Empty
            extension = extension.ToLowerInvariant()
            Return If(extension.StartsWith("."), extension, "." & extension)
        End Function

        Private Shared ReadOnly containerBoxes As String() = {"moov", "trak", "mdia", "minf", "stbl"}

        Private Shared Function FindSampleEntry(ByVal filePath As String) As Byte()
            Try
                Using fs = FileUtil.GetReadOnlyFileStream(filePath), reader As New BinaryReader(fs)
                    Return FindBox(reader, 0, fs.Length)
                End Using
            Catch ex As IOException
                Return Nothing
            End Try
        End Function

        Private Shared Function FindBox(ByVal reader As BinaryReader, ByVal start As Long, ByVal finish As Long) As Byte()
            Dim pos = start
            While pos + 8 <= finish
                reader.BaseStream.Position = pos
                Dim size As Long = ReadUInt32(reader.ReadBytes(4), 0)
                Dim type = System.Text.Encoding.ASCII.GetString(reader.ReadBytes(4))
                Dim header = 8
                If size = 1 Then
                    Dim big = reader.ReadBytes(8)
                    Array.Reverse(big)
                    size = BitConverter.ToInt64(big, 0)
                    header = 16
                ElseIf size = 0 Then
                    size = finish - pos
                End If
                If size < header Then Return Nothing
                If containerBoxes.Contains(type) Then
                    Dim found = FindBox(reader, pos + header, pos + size)
                    If found IsNot Nothing Then Return found
                ElseIf type = "stsd" Then
                    ' Full box (4) + entry count (4), then sample entries.
                    Dim entryPos = pos + header + 8
                    reader.BaseStream.Position = entryPos
                    Dim entrySize = ReadUInt32(reader.ReadBytes(4), 0)
                    Dim format = System.Text.Encoding.ASCII.GetString(reader.ReadBytes(4))
                    If format = "avc1" AndAlso entrySize >= 36 Then Return reader.ReadBytes(CInt(entrySize) - 8)
                End If
                pos += size
            End While
            Return Nothing
        End Function

        Private Shared Function ReadUInt32(ByVal data As Byte(), ByVal offset As Integer) As Long
            Return (CLng(data(offset)) << 24) Or (CLng(data(offset + 1)) << 16) Or (CLng(data(offset + 2)) << 8) Or data(offset + 3)
        End Function

        Private Shared Function ReadUInt16(ByVal data As Byte(), ByVal offset As Integer) As Integer
            Return (CInt(data(offset)) << 8) Or data(offset + 1)
        End Function
    End Class

End Namespace
