Imports System.IO
Imports System.Text.RegularExpressions
Imports ElvaRia.Components.MediaEditor

Namespace ElvaRia.VideoStitcher

    ''' <summary>FFmpeg (ffmpeg.exe beside the program, else on the PATH) could not be started.</summary>
    Public Class FFMpegProcessLoadException
        Inherits Exception
        Public Sub New(ByVal message As String, Optional ByVal inner As Exception = Nothing)
            MyBase.New(message, inner)
        End Sub
    End Class

    ''' <summary>The chapters can't be joined as they are: a file FFmpeg can't read, or chapters whose video codec, frame size or audio format differ.</summary>
    Public Class FileFormatException
        Inherits Exception
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class DifferentCodecsException
        Inherits FileFormatException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class DifferentFrameSizesException
        Inherits FileFormatException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    Public Class DifferentAudioFormatException
        Inherits FileFormatException
        Public Sub New(ByVal message As String)
            MyBase.New(message)
        End Sub
    End Class

    ''' <summary>
    ''' Joins video files into one with FFmpeg, without re-encoding: MP4 chapters are first
    ''' turned into MPEG transport streams (ConvertMp4ToTs), which are then concatenated into an
    ''' MP4 (Stitch). Each step runs FFmpeg in the background; GetProgress reports 0..100 and
    ''' throws OperationFailedException when FFmpeg failed.
    ''' </summary>
    Public Class VideoStitcher
        Private ReadOnly _ffmpeg As String
        Private _process As Process
        Private _duration As TimeSpan
        Private _position As TimeSpan
        Private ReadOnly _errors As New Text.StringBuilder()

        Public Sub New()
            Dim local = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ffmpeg.exe")
            _ffmpeg = If(File.Exists(local), local, FindOnPath(If(Environment.OSVersion.Platform = PlatformID.Win32NT, "ffmpeg.exe", "ffmpeg")))
            If _ffmpeg Is Nothing Then
                Throw New FFMpegProcessLoadException("FFmpeg could not be found. Please install FFmpeg to merge videos.")
            End If
        End Sub

        Private Shared Function FindOnPath(ByVal name As String) As String
            For Each folder In If(Environment.GetEnvironmentVariable("PATH"), "").Split(Path.PathSeparator)
                Dim candidate = Path.Combine(folder, name)
                If File.Exists(candidate) Then Return candidate
            Next
            Return Nothing
        End Function

        Public Sub ConvertMp4ToTs(ByVal inputFile As String, ByVal outputFile As String)
            Start(String.Format("-y -i ""{0}"" -c copy -bsf:v h264_mp4toannexb -f mpegts ""{1}""", Path.GetFullPath(inputFile), Path.GetFullPath(outputFile)))
        End Sub

        ''' <summary>Joins the files in order; transport streams by the concat protocol, others by the concat demuxer. FFmpeg gets full paths (Mono's IO mapping applied).</summary>
        Public Sub Stitch(ByVal inputFiles As List(Of String), ByVal outputFile As String, Optional ByVal transportStreams As Boolean = False)
            If transportStreams Then
                Start(String.Format("-y -i ""concat:{0}"" -c copy -bsf:a aac_adtstoasc ""{1}""", String.Join("|", inputFiles.Select(AddressOf Path.GetFullPath)), Path.GetFullPath(outputFile)))
            Else
                Dim list = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName() & ".txt")
                File.WriteAllLines(list, inputFiles.Select(Function(f) "file '" & Path.GetFullPath(f).Replace("'", "'\''") & "'"))
                Start(String.Format("-y -f concat -safe 0 -i ""{0}"" -c copy ""{1}""", list, Path.GetFullPath(outputFile)))
            End If
        End Sub

        Private Sub Start(ByVal arguments As String)
            _duration = TimeSpan.Zero
            _position = TimeSpan.Zero
            _errors.Clear()
            Dim info As New ProcessStartInfo(_ffmpeg, arguments) With {.UseShellExecute = False, .RedirectStandardError = True, .CreateNoWindow = True}
            Try
                _process = Process.Start(info)
            Catch ex As Exception
                Throw New FFMpegProcessLoadException("FFmpeg could not be started: " & ex.Message, ex)
            End Try
            AddHandler _process.ErrorDataReceived, AddressOf OnOutput
            _process.BeginErrorReadLine()
        End Sub

        Private Sub OnOutput(ByVal sender As Object, ByVal e As DataReceivedEventArgs)
            If e.Data Is Nothing Then Return
            Dim m = Regex.Match(e.Data, "Duration: (\d+:\d+:\d+\.\d+)")
            If m.Success Then _duration += TimeSpan.Parse(m.Groups(1).Value)
            m = Regex.Match(e.Data, "time=(\d+:\d+:\d+\.\d+)")
            If m.Success Then _position = TimeSpan.Parse(m.Groups(1).Value)
            SyncLock _errors
                _errors.AppendLine(e.Data)
            End SyncLock
        End Sub

        Public Function GetProgress() As Integer
            If _process Is Nothing Then Return 100
            If _process.HasExited Then
                _process.WaitForExit()
                If _process.ExitCode <> 0 Then
                    Throw New OperationFailedException("FFmpeg failed to merge the videos:" & Environment.NewLine & _errors.ToString())
                End If
                Return 100
            End If
            If _duration <= TimeSpan.Zero Then Return 0
            Return Math.Min(99, CInt(_position.TotalMilliseconds * 100 / _duration.TotalMilliseconds))
        End Function

    End Class

End Namespace
