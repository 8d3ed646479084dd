Imports System.IO

Namespace ElvaRia.Upload.Components

    Partial Public Class VideoUtility

        ''' <summary>
        ''' The play length of an MP4 (ISO base media) file from its movie header (moov/mvhd):
        ''' seconds, or milliseconds when inMilliseconds is set; 0 when the file has no movie header.
        ''' </summary>
        Public Shared Function GetVideoDuration(ByVal filePath As String, ByVal inMilliseconds As Boolean) As Double
            Using fs As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite), reader As New BinaryReader(fs)
                Dim seconds = FindMovieDuration(reader, 0, fs.Length)
                Return If(inMilliseconds, seconds * 1000, seconds)
            End Using
        End Function

        Private Shared Function FindMovieDuration(ByVal reader As BinaryReader, ByVal start As Long, ByVal finish As Long) As Double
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
                If size < header Then Return 0
                If type = "moov" Then
                    Return FindMovieDuration(reader, pos + header, pos + size)
                ElseIf type = "mvhd" Then
                    ' Full box: version 0 has 32-bit times, version 1 64-bit; then timescale, duration.
                    Dim version = reader.ReadByte()
                    reader.ReadBytes(3)
                    Dim timescale As Long, duration As Double
                    If version = 1 Then
                        reader.ReadBytes(16)
                        timescale = ReadUInt32(reader.ReadBytes(4), 0)
                        Dim d = reader.ReadBytes(8)
                        duration = (ReadUInt32(d, 0) * 4294967296.0) + ReadUInt32(d, 4)
                    Else
                        reader.ReadBytes(8)
                        timescale = ReadUInt32(reader.ReadBytes(4), 0)
                        duration = ReadUInt32(reader.ReadBytes(4), 0)
                    End If
                    Return If(timescale > 0, duration / timescale, 0)
                End If
                pos += size
            End While
            Return 0
        End Function

    End Class

End Namespace
