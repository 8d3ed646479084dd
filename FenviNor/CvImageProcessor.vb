Imports System.IO
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports FenviNor.Log

''' <summary>
''' Represents the ElvaRia image processor.
''' </summary>
Public Class CvImageProcessor
    Implements IDisposable


#Region " Attributes "
    ''' <summary>
    ''' Fallback frame size for video grabs: AVI uses both values when its size is unknown, WMV
    ''' uses only the width and MP4 only the height.
    ''' </summary>
    Private Const DEFAULT_IMAGE_WIDTH As Integer = 640
    Private Const DEFAULT_IMAGE_HEIGHT As Integer = 320
    ''' <summary>
    ''' Every JPEG written by ConvertToJpgImage is stamped with 75 dpi in both directions.
    ''' </summary>
    Private Const DEFAULT_IMAGE_RESOLUTION_X As Single = 75.0
    Private Const DEFAULT_IMAGE_RESOLUTION_Y As Single = 75.0
    ''' <summary>
    ''' 1,800,000 ms is 30 minutes, the longest wait for one ffmpeg run before it is killed.
    ''' </summary>
    Private Const PROCESS_TIMEOUT_IN_MILLISECONDS As Integer = 1800000

    ''' <summary>
    ''' Extensions are compared after lowercasing, so these constants must stay lower case.
    ''' </summary>
    Private Const EXTENSION_WMV As String = ".wmv"
    Private Const EXTENSION_MP4 As String = ".mp4"

    Private blDisposed As Boolean

#End Region

#Region " Properties "

    ''' <summary>
    ''' Returns <c>True</c> if the current object is disposed; 
    ''' otherwise <c>False</c>.
    ''' </summary>
    ''' <value>A <see cref="System.Boolean"/> value indicating
    ''' if the current object is disposed.</value>
    ''' <returns><c>True</c> if the current object is disposed; 
    ''' otherwise <c>False</c>.</returns>
    Public ReadOnly Property Disposed() As Boolean
        Get
            Return Me.blDisposed
        End Get
    End Property


    ''' <summary>
    ''' Returns the ffmpeg file path. 
    ''' </summary>
    Public Shared Property FfmpegFilePath As String = Path.Combine(Environment.CurrentDirectory, "ffmpeg.exe")

#End Region


#Region " Methods & Functions "
    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        blDisposed = False
    End Sub

    ''' <summary>
    ''' Disposes all resources used by the current object.
    ''' </summary>
    ''' <param name="disposing"><c>True</c> to dispose all resources;
    ''' otherwise <c>False</c>.</param>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If blDisposed = False Then
        End If
        ' Nothing is released; the flag only records that Dispose ran.
        blDisposed = True
    End Sub

    ''' <summary>
    ''' Disposes all resources used by an instance of 
    ''' the <see cref="CvImageProcessor"/> class.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)

        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Converts a source image into a jpg format with a specific 
    ''' destination size.
    ''' </summary>
    ''' <param name="lpStrSrcImagePath">The source file path.</param>
    ''' <param name="lpStrDesImagePath">The destination file path.</param>
    ''' <param name="intCnvImageWidth">The width to be converted.</param>
    ''' <param name="intCnvImageHeight">The height to be converted.</param>
    Public Shared Sub ConvertToJpgImage(ByVal lpStrSrcImagePath As String, ByVal lpStrDesImagePath As String, ByVal intCnvImageWidth As Integer, ByVal intCnvImageHeight As Integer)
        Dim strErrorMessage As String = String.Empty
        Dim ioiDesImageInfo As FileInfo = Nothing
        Dim srcImage As Bitmap = Nothing
        Dim desImage As Bitmap = Nothing
        Dim gImage As Graphics = Nothing

        Try
            ' Both null and blank paths raise NullReferenceException, which the outer handler
            ' logs and rethrows.
            If lpStrDesImagePath Is Nothing Then
                Throw New NullReferenceException("No destination file path provided")
            End If

            If lpStrDesImagePath.Trim.Length = 0 Then
                Throw New NullReferenceException("No destination file path found")
            End If

            ioiDesImageInfo = New FileInfo(lpStrDesImagePath)

            ' Clearing the attributes first lets a read-only old file be deleted.
            If ioiDesImageInfo.Exists Then
                ioiDesImageInfo.Attributes = FileAttributes.Normal
                ioiDesImageInfo.Delete()
            End If

            If Not Directory.Exists(Path.GetDirectoryName(lpStrDesImagePath)) Then
                Directory.CreateDirectory(Path.GetDirectoryName(lpStrDesImagePath))
            End If

            ' An unreadable source is logged here under its own trace code and rethrown, and
            ' the outer handler then logs it a second time.
            Try
                srcImage = New Bitmap(lpStrSrcImagePath)
            Catch ex As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Input image is not in a valid format. File: {0}", lpStrSrcImagePath), "{566EEDDC-A971-4b91-8FCB-2E980A857B6A}")
                Throw
            End Try

            ' The image is stretched to exactly the given size with no aspect correction;
            ' ScaleToJpgImage computes proportional sizes before calling this. 24bpp RGB has
            ' no alpha channel.
            desImage = New Bitmap(intCnvImageWidth, intCnvImageHeight, PixelFormat.Format24bppRgb)
            desImage.SetResolution(DEFAULT_IMAGE_RESOLUTION_X, DEFAULT_IMAGE_RESOLUTION_Y)
            gImage = Graphics.FromImage(desImage)
            gImage.SmoothingMode = SmoothingMode.HighQuality
            gImage.InterpolationMode = InterpolationMode.HighQualityBicubic
            gImage.PixelOffsetMode = PixelOffsetMode.HighQuality
            ' SourceCopy writes the drawn pixels as they are instead of blending them with the
            ' blank target.
            gImage.CompositingMode = CompositingMode.SourceCopy
            gImage.CompositingQuality = CompositingQuality.HighQuality
            gImage.DrawImage(srcImage, _
              New Rectangle(0, 0, intCnvImageWidth, intCnvImageHeight), _
              0, 0, srcImage.Width, srcImage.Height, GraphicsUnit.Pixel)

            'Save the image to the output path.
            desImage.Save(lpStrDesImagePath, Imaging.ImageFormat.Jpeg)
        Catch ex As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while converting current image to jpg format. Source: {0}; Width: {1}; Height: {2}", lpStrSrcImagePath, intCnvImageWidth, intCnvImageHeight), "{D0BF3DF4-880D-4f1c-B39D-7D9A75D61884}")
            Throw
        Finally
            ' A Bitmap loaded from a path keeps that file locked until it is disposed, so
            ' srcImage must be released even on failure.
            If gImage IsNot Nothing Then
                gImage.Dispose()
            End If

            If desImage IsNot Nothing Then
                desImage.Dispose()
            End If

            If srcImage IsNot Nothing Then
                srcImage.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Scales an image to a specific standard width and height.
    ''' </summary>
    ''' <param name="lpStrSrcImagePath">The source image path.</param>
    ''' <param name="lpStrDesImagePath">The destination image path.</param>
    ''' <param name="intStdWidth">The standard width.</param>
    ''' <param name="intStdHeight">The standard height.</param>
    Public Shared Sub ScaleToJpgImage(ByVal lpStrSrcImagePath As String, ByVal lpStrDesImagePath As String, ByVal intStdWidth As Integer, ByVal intStdHeight As Integer)
        Dim dblRatio As Double = 0.0
        Dim intCnvImgWidth As Integer = 0
        Dim intCnvImgHeight As Integer = 0
        Dim strErrorMessage As String = String.Empty
        Dim srcImage As Bitmap = Nothing

        Try
            Try
                srcImage = New Bitmap(lpStrSrcImagePath)
            Catch ex As Threading.ThreadAbortException
                Throw
            Catch ex As Exception
                LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Input image is not in a valid format. File: {0}", lpStrSrcImagePath), "{D3510957-0DE5-4d17-8637-EF20D479D024}")
                Throw
            End Try

            ' Example with a 640x320 target (ratio 2.0): a 1920x1080 source (1.78) is limited
            ' by height and becomes 569x320, while a 2000x500 source (4.0) is limited by width
            ' and becomes 640x160.
            dblRatio = intStdWidth / intStdHeight

            ' A source that already fits keeps its original size; images are never enlarged.
            If dblRatio >= srcImage.Width / srcImage.Height Then
                'Based on the height.
                If srcImage.Height > intStdHeight Then
                    'Calculate the converted image based on the source image's height.
                    intCnvImgHeight = intStdHeight
                    ' Math.Round with 0 digits leaves no fraction, so the Double converts to a
                    ' plain integer string that Int32.Parse accepts.
                    intCnvImgWidth = Int32.Parse(Math.Round(intStdHeight * (srcImage.Width / srcImage.Height), 0))
                Else
                    intCnvImgHeight = srcImage.Height
                    intCnvImgWidth = srcImage.Width
                End If
            Else
                'Based on the width.

                If srcImage.Width > intStdWidth Then
                    'Calculate the converted image based on the source image's width.
                    intCnvImgWidth = intStdWidth
                    intCnvImgHeight = Int32.Parse(Math.Round(intStdWidth / (srcImage.Width / srcImage.Height), 0))
                Else
                    intCnvImgHeight = srcImage.Height
                    intCnvImgWidth = srcImage.Width
                End If
            End If

            'Convert the image.
            ConvertToJpgImage(lpStrSrcImagePath, lpStrDesImagePath, intCnvImgWidth, intCnvImgHeight)
        Catch ex As Threading.ThreadAbortException
            Throw
        Catch ex As Exception
            LoggerManager(Of CvLogger).RecordMessage(ex, String.Format("Error occurred while converting image to scale down format. Source: {0}; Destination: {1}", lpStrSrcImagePath, lpStrDesImagePath), "{BA7099A9-42E1-4c2d-A92E-F46ED1367ACA}")
            ' Like ConvertToJpgImage, this method rethrows; errors inside
            ' ConvertToJpgImage have already been logged there.
            Throw
        Finally
            If srcImage IsNot Nothing Then
                srcImage.Dispose()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Create a frame image from the specific video stream time.
    ''' </summary>
    ''' <param name="sourceVideoFilePath">The source video file path.</param>
    ''' <param name="frameImageFilePath">The frame image file path.</param>
    ''' <param name="streamTime">The stream time sequence.</param>
    Public Shared Sub CreateFrameImage( _
                ByVal sourceVideoFilePath As String, _
                ByVal frameImageFilePath As String, _
                ByVal streamTime As Double)

        ' Any extension other than .wmv or .mp4, including none, takes the AVI route.
        Dim strExtension As String = Path.GetExtension(sourceVideoFilePath)

        strExtension = strExtension.ToLower()

        Dim strOutputDirectory As String = System.IO.Path.GetDirectoryName(frameImageFilePath)

        ' The output folder must exist before any frame grabber writes into it.
        If Not System.IO.Directory.Exists(strOutputDirectory) Then
            System.IO.Directory.CreateDirectory(strOutputDirectory)
        End If

        If strExtension = EXTENSION_WMV Then
            CreateWmvFrameImage(sourceVideoFilePath, frameImageFilePath, streamTime)
        ElseIf strExtension = EXTENSION_MP4 Then
            CreateFrameImageMP4(sourceVideoFilePath, frameImageFilePath, streamTime)
        Else
            CreateAviFrameImage(sourceVideoFilePath, frameImageFilePath, streamTime)
        End If
    End Sub

    Private Shared Sub CreateAviFrameImage(ByVal sourceVideoFilePath As String, ByVal frameImageFilePath As String, ByVal streamTime As Double)
        Dim sizFrame As System.Drawing.Size = Size.Empty

        sizFrame = GetAviVideoFrameSize(sourceVideoFilePath)

        ' Size.Empty from the size query means the size is unknown, so the 640x320 default is
        ' used.
        If sizFrame = Size.Empty Then
            CaptureAndConvert.Utilities.DirectShowUtils.GetAVideoFrame( _
                sourceVideoFilePath, frameImageFilePath, streamTime, _
                    DEFAULT_IMAGE_WIDTH, DEFAULT_IMAGE_HEIGHT)
        Else
            CaptureAndConvert.Utilities.DirectShowUtils.GetAVideoFrame( _
                sourceVideoFilePath, frameImageFilePath, streamTime, _
                    sizFrame.Width, sizFrame.Height)
        End If
    End Sub

    ''' <summary>
    ''' Returns the video frame size of an AVI file.
    ''' </summary>
    ''' <param name="sourceFilePath">The source video file path.</param>
    ''' <returns>The AVI video frame size of an AVI file.</returns>
    Private Shared Function GetAviVideoFrameSize(ByVal sourceFilePath As String) As System.Drawing.Size
        Dim sizFrame As System.Drawing.Size = Size.Empty

        sizFrame = CaptureAndConvert.Utilities.DirectShowUtils.Instance().GetVideoFrameSize(sourceFilePath)
        Return sizFrame
    End Function

    Private Shared Sub CreateWmvFrameImage(ByVal sourceVideoFilePath As String, ByVal frameImageFilePath As String, ByVal streamTime As Double)
        ' Only DEFAULT_IMAGE_WIDTH is passed for the WMV grab.
        CaptureAndConvert.Utilities.DirectShowUtils.GetWMVVideoFrame(CaptureAndConvert.ApplicationSource.ClickUtility, sourceVideoFilePath, streamTime, DEFAULT_IMAGE_WIDTH, frameImageFilePath)
    End Sub

    Private Shared Sub CreateFrameImageMP4(ByVal sourceVideoFilePath As String, ByVal frameImageFilePath As String, ByVal streamTime As Double)
        ' MP4 frames are grabbed through DirectShowUtils, which receives DEFAULT_IMAGE_HEIGHT.
        CaptureAndConvert.Utilities.DirectShowUtils.GetAVideoFrameMP4(CaptureAndConvert.ApplicationSource.ClickUtility, sourceVideoFilePath, frameImageFilePath, streamTime, DEFAULT_IMAGE_HEIGHT)
    End Sub
    ''' <summary>
    ''' ffmpeg counts as available only when the file exists and is not empty.
    ''' </summary>
    Private Shared Function Mp4ExtractionAvailable() As Boolean
        Dim ffmpegPath As String = CvImageProcessor.FfmpegFilePath
        Dim fiffmpeg As New FileInfo(ffmpegPath)
        If Not (fiffmpeg.Exists AndAlso fiffmpeg.Length > 0) Then
            Return False
        End If
        Return True
    End Function
    Private Shared Sub CreateMp4FrameImage(ByVal sourceVideoFilePath As String, ByVal frameImageFilePath As String, ByVal streamTime As Double)
        ' A stale frame is deleted first, so if the file exists afterwards, this run wrote it.
        If File.Exists(frameImageFilePath) Then File.Delete(frameImageFilePath)
        Dim Count As Integer = 0
        ' Up to five attempts. The loop stops once a frame exists or the duration is unknown,
        ' and also when streamTime was inside the video. Otherwise it retries at half the
        ' duration, so 600 s requested on a 240 s video retries at 120 s.
        While Count < 5
            ' CInt rounds to whole seconds using banker's rounding, so 12.5 becomes 12 and
            ' 13.5 becomes 14.
            Dim vInfo = RunFfmpeg(sourceVideoFilePath, frameImageFilePath, CInt(streamTime))
            If File.Exists(frameImageFilePath) OrElse vInfo Is Nothing Then Exit While
            If vInfo.Duration.TotalSeconds > streamTime Then Exit While
            streamTime = vInfo.Duration.TotalSeconds / 2
            Count += 1
        End While
    End Sub

    Private Shared Function RunFfmpeg(sourceVideoFilePath As String, frameImageFilePath As String, ByVal streamTime As Integer) As VideoInfo
        Dim vidDuration As TimeSpan = TimeSpan.Zero

        Dim strFfmpegPath As String = FfmpegFilePath
        ' Putting -ss before -i seeks the input before decoding, and -vframes 1 writes a
        ' single image.
        Dim Args As String = $"-ss {streamTime} -i ""{sourceVideoFilePath}"" -f image2 -vframes 1 ""{frameImageFilePath}"""
        Dim InfoStartInfo As New ProcessStartInfo(strFfmpegPath, Args) With {
            .CreateNoWindow = True,
            .UseShellExecute = False,
            .RedirectStandardError = True,
            .RedirectStandardOutput = True
            }
        Using FfmpegInfo As New Process()
            FfmpegInfo.StartInfo = InfoStartInfo
            FfmpegInfo.Start()
            Dim output As String = String.Empty
            ' ffmpeg prints its header, including the Duration line, on stderr, so stderr
            ' output is used only when stdout is empty.
            Dim outputTask = FfmpegInfo.StandardOutput.ReadToEndAsync()
            Dim errorTask = FfmpegInfo.StandardError.ReadToEndAsync()
            ' The process is killed only if it has not exited within 30 minutes.
            If FfmpegInfo.WaitForExit(PROCESS_TIMEOUT_IN_MILLISECONDS) Then
                output = outputTask.Result
                If String.IsNullOrEmpty(output) Then
                    output = errorTask.Result
                End If
                ' A header such as "Duration: 00:04:00.00, start" yields 00:04:00.00, which
                ' parses to 240 s. A value like N/A fails to parse, and the function then
                ' returns Nothing.
                Dim regexDuration As String = "Duration: (?<duration>.*?), start"
                Dim matchDuration As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(output, regexDuration, System.Text.RegularExpressions.RegexOptions.IgnoreCase Or _
                                                                                                                                              System.Text.RegularExpressions.RegexOptions.Multiline Or _
                                                                                                                                              System.Text.RegularExpressions.RegexOptions.Compiled)

                If matchDuration.Success Then
                    Dim strErrorMessage = String.Empty

                    If TimeSpan.TryParse(matchDuration.Groups("duration").Value, vidDuration) Then
                        Return New VideoInfo With {.Duration = vidDuration}
                    End If
                End If
            Else
                FfmpegInfo.Kill()
            End If
        End Using
        ' Nothing means no duration was read, which ends the retry loop in
        ' CreateMp4FrameImage.
        Return Nothing
    End Function

    ''' <summary>
    ''' Holds only the duration parsed from ffmpeg output.
    ''' </summary>
    Private Class VideoInfo
        ''' <summary>
        ''' Video duration.
        ''' </summary>
        Public Property Duration As TimeSpan
    End Class
#End Region
End Class
