Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Text.RegularExpressions

''' <summary>
''' Checksums (MD5, as 32 upper-case hex digits) and media durations (in seconds, read from the
''' header that ffmpeg prints for a file; 0 when no duration can be read).
''' </summary>
Public Class CvCalculator
    Implements IDisposable

    Private Const PROCESS_TIMEOUT_IN_MILLISECONDS As Integer = 60000

    Private hdlMd5 As MD5 = MD5.Create()

    Public Function MD5CalcFile(ByVal filePath As String) As String
        Using stream As New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Return ToHex(hdlMd5.ComputeHash(stream))
        End Using
    End Function

    Public Function Md5CalcStr(ByVal value As String) As String
        Return ToHex(hdlMd5.ComputeHash(Encoding.UTF8.GetBytes(value)))
    End Function

    Public Function CalculateVideoDuration(ByVal filePath As String) As Double
        Return ReadDuration(filePath).TotalSeconds
    End Function

    Public Function CalculateAudioDuration(ByVal filePath As String) As Double
        Return ReadDuration(filePath).TotalSeconds
    End Function

    Private Shared Function ToHex(ByVal hash As Byte()) As String
        Return BitConverter.ToString(hash).Replace("-", String.Empty)
    End Function

    ''' <summary>
    ''' Runs "ffmpeg -i file" (CvImageProcessor.FfmpegFilePath) and parses "Duration: hh:mm:ss.xx".
    ''' </summary>
    Private Shared Function ReadDuration(ByVal filePath As String) As TimeSpan
        Dim duration As TimeSpan = TimeSpan.Zero
        If Not File.Exists(filePath) OrElse Not File.Exists(CvImageProcessor.FfmpegFilePath) Then
            Return duration
        End If
        Dim startInfo As New ProcessStartInfo(CvImageProcessor.FfmpegFilePath, String.Format("-i ""{0}""", filePath)) With {
            .CreateNoWindow = True,
            .UseShellExecute = False,
            .RedirectStandardError = True,
            .RedirectStandardOutput = False
        }
        Using ffmpeg As Process = Process.Start(startInfo)
            Dim output As String = ffmpeg.StandardError.ReadToEnd()
            If Not ffmpeg.WaitForExit(PROCESS_TIMEOUT_IN_MILLISECONDS) Then
                ffmpeg.Kill()
                Return duration
            End If
            Dim matchDuration As Match = Regex.Match(output, "Duration: (?<duration>.*?), start", RegexOptions.IgnoreCase)
            If matchDuration.Success Then
                TimeSpan.TryParse(matchDuration.Groups("duration").Value, duration)
            End If
        End Using
        Return duration
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If hdlMd5 IsNot Nothing Then
            hdlMd5.Dispose()
            hdlMd5 = Nothing
        End If
    End Sub

End Class
