Imports System.IO

Namespace ElvaRia.Components.MediaEditor.Srt

    ''' <summary>
    ''' Joins the subtitle files of chapters that are merged into one video: each chapter's
    ''' segments are moved by the length of the chapters before it and numbered on.
    ''' </summary>
    Public Class SrtStitcher

        ''' <summary>
        ''' Writes the joined subtitles of the chapters, in queue order, to outputFilePath. A chapter
        ''' without subtitles adds only its length. False when no chapter has subtitles or a file
        ''' can't be read or written.
        ''' </summary>
        Public Function MergeSubtitles(ByVal chapters As IEnumerable(Of ChapterSrtInfo), ByVal outputFilePath As String) As Boolean
            Try
                Dim merged As New SrtDocument()
                Dim offset As TimeSpan = TimeSpan.Zero
                Dim found As Boolean = False
                For Each chapter In chapters
                    If chapter.SrtAvailable AndAlso File.Exists(chapter.SrtFilePath) Then
                        Dim doc As New SrtDocument()
                        doc.Load(chapter.SrtFilePath)
                        For Each segment In doc.Segments
                            merged.AddNewSegment(New SrtSegment(merged.Segments.Count + 1, segment.StartTime + offset, segment.EndTime + offset, segment.Subtitles))
                        Next
                        found = True
                    End If
                    offset += TimeSpan.FromSeconds(chapter.ChapterDuration)
                Next
                If Not found Then Return False
                merged.Save(outputFilePath)
                Return True
            Catch ex As Exception
                Trace.WriteLine(ex.ToString())
                Return False
            End Try
        End Function
    End Class

End Namespace

Namespace ElvaRia.Components.MediaEditor

    ''' <summary>
    ''' Turns a chapter in a format the stitcher can't join into an MP4 (H.264/AAC) with FFmpeg
    ''' (ffmpeg.exe beside the program, else on the PATH), reporting progress to the owner's
    ''' IProgressMonitor (the value, and the message when it fails) and writing FFmpeg's output to a
    ''' log file.
    ''' </summary>
    Public Class VideoTranscoder
        Private ReadOnly _monitor As IProgressMonitor

        Public Sub New(ByVal owner As Object)
            _monitor = TryCast(owner, IProgressMonitor)
            If _monitor Is Nothing AndAlso TypeOf owner Is IServiceProvider Then
                _monitor = TryCast(DirectCast(owner, IServiceProvider).GetService(GetType(IProgressMonitor)), IProgressMonitor)
            End If
        End Sub

        ''' <summary>
        ''' Transcodes inputFile into a new .mp4 in the temp folder (outputFile). On failure returns
        ''' False with errorMessage set; FFmpeg's output is in logFilePath either way.
        ''' </summary>
        Public Function TranscodeVideo(ByVal inputFile As String, ByVal logFilePath As String, ByRef outputFile As String, ByRef errorMessage As String) As Boolean
            outputFile = Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(inputFile) & "_" & Guid.NewGuid().ToString("N") & ".mp4")
            Dim local = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ffmpeg.exe")
            Dim ffmpeg = If(File.Exists(local), local, If(Environment.OSVersion.Platform = PlatformID.Win32NT, "ffmpeg.exe", "ffmpeg"))
            Dim info As New ProcessStartInfo(ffmpeg, String.Format("-y -i ""{0}"" -c:v libx264 -c:a aac ""{1}""", inputFile, outputFile)) With {.UseShellExecute = False, .RedirectStandardError = True, .CreateNoWindow = True}
            Try
                Dim duration As TimeSpan = TimeSpan.Zero
                Dim log As New Text.StringBuilder()
                Using p = Process.Start(info)
                    Dim line As String = p.StandardError.ReadLine()
                    While line IsNot Nothing
                        log.AppendLine(line)
                        Dim m = Text.RegularExpressions.Regex.Match(line, "Duration: (\d+:\d+:\d+\.\d+)")
                        If m.Success Then duration = TimeSpan.Parse(m.Groups(1).Value)
                        m = Text.RegularExpressions.Regex.Match(line, "time=(\d+:\d+:\d+\.\d+)")
                        If m.Success AndAlso duration > TimeSpan.Zero AndAlso _monitor IsNot Nothing Then
                            _monitor.Value = Math.Min(100, CInt(TimeSpan.Parse(m.Groups(1).Value).TotalMilliseconds * 100 / duration.TotalMilliseconds))
                        End If
                        line = p.StandardError.ReadLine()
                    End While
                    p.WaitForExit()
                    If Not String.IsNullOrEmpty(logFilePath) Then
                        Directory.CreateDirectory(Path.GetDirectoryName(logFilePath))
                        File.WriteAllText(logFilePath, log.ToString())
                    End If
                    If p.ExitCode <> 0 Then
                        errorMessage = String.Format("Failed to transcode the video {0}.", Path.GetFileName(inputFile))
                        If _monitor IsNot Nothing Then _monitor.UpdateMessage(errorMessage)
                        Return False
                    End If
                End Using
                If _monitor IsNot Nothing Then _monitor.Value = 100
                Return True
            Catch ex As Exception
                errorMessage = ex.Message
                If _monitor IsNot Nothing Then _monitor.UpdateMessage(errorMessage, ex)
                Return False
            End Try
        End Function
    End Class

End Namespace
