Imports System.IO
Imports System.Threading
Imports CaptureAndConvert
Imports CaptureAndConvert.Graphs

Namespace ElvaRia.Components.MediaEditor.VideoConversion

    ''' <summary>
    ''' What a conversion produces. DirectConvert is a flag added to another strategy (safe mode).
    ''' Adaptive and RequestedStrategy leave the choice to the converter, which writes Windows Media.
    ''' </summary>
    <Flags()>
    Public Enum ConversionStrategy As Integer
        None = 0
        Adaptive = 1
        DirectConvert = 2
        ConvertContainerOnly = 4
        WindowsMedia = 8
        ReencodeVideoAndAudio_Windows = 8
        Mp4Encode = 16
        H264Encoding = 16
        VBRH264 = 32
        FlashVideo = 64
        Mp3 = 128
        Ffmpeg = 256
        RequestedStrategy = 512
    End Enum

    ''' <summary>
    ''' One conversion request: the source files, the segments to keep (split points with the
    ''' enabled flag of each segment), where the output goes and how. Extra settings are named
    ''' values (SetValue); H264Encoder and AVCProfile are kept among them as "H264Encoder" and
    ''' "Mp4Profile".
    ''' </summary>
    Public Class ConversionContext
        Private ReadOnly values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Property Strategy As ConversionStrategy
        Public Property ApplicationSource As ApplicationSource
        Public Property SourceFileNames As String()
        Public Property SplitPoints As Long()
        Public Property EnabledSegments As Boolean()
        Public Property UseFrame As Boolean
        Public Property TargetDirectory As String
        Public Property IndexPath As String
        Public Property VirtualChapters As String()
        Public Property Captions As String()

        Public Property H264Encoder As H264Encoder
            Get
                Return CType(GetValue("H264Encoder"), H264Encoder)
            End Get
            Set(ByVal value As H264Encoder)
                SetValue("H264Encoder", value)
            End Set
        End Property

        Public Property AVCProfile As MP4Profiles
            Get
                Return CType(GetValue("Mp4Profile"), MP4Profiles)
            End Get
            Set(ByVal value As MP4Profiles)
                SetValue("Mp4Profile", value)
            End Set
        End Property

        Public Sub SetValue(ByVal name As String, ByVal value As Object)
            values(name) = value
        End Sub

        Public Function GetValue(ByVal name As String, Optional ByVal defaultValue As Object = Nothing) As Object
            Dim value As Object = Nothing
            Return If(values.TryGetValue(name, value), value, defaultValue)
        End Function

        Public Function HasValue(ByVal name As String) As Boolean
            Return values.ContainsKey(name)
        End Function

        Public Function GetFirstSourceFile() As String
            If SourceFileNames Is Nothing OrElse SourceFileNames.Length = 0 Then Return Nothing
            Return SourceFileNames(0)
        End Function
    End Class

    ''' <summary>
    ''' Carries the exception of a failed conversion to FatalError handlers.
    ''' </summary>
    Public Class EventArgWrapper
        Inherits EventArgs

        Public ReadOnly ex As Exception

        Public Sub New(ByVal exception As Exception)
            ex = exception
        End Sub
    End Class

    ''' <summary>
    ''' A conversion as its callers drive it: Run blocks until every source is converted, Stop
    ''' (from another thread) ends it early with Aborted set. A failure sets HasError and Aborted,
    ''' raises FatalError and is thrown from Run.
    ''' </summary>
    Public Interface IVideoConverter
        Inherits IDisposable

        Event FatalError As EventHandler

        Sub Run(ByVal services As IServiceProvider)
        Sub [Stop]()

        ReadOnly Property Aborted As Boolean
        ReadOnly Property HasError As Boolean
        ReadOnly Property InputFile As String
        ReadOnly Property OutputFileNames As String()
    End Interface

    Public Class VideoConverterFactory

        ''' <summary>
        ''' The converter for the context's strategy; Nothing when the strategy asks for no
        ''' conversion (None).
        ''' </summary>
        Public Shared Function CreateConverter(ByVal context As ConversionContext) As IVideoConverter
            If context Is Nothing OrElse context.Strategy = ConversionStrategy.None Then Return Nothing
            Return New GraphVideoConverter(context, GetOutputType(context.Strategy))
        End Function

        ''' <summary>
        ''' Mp3 gives MP3; FlashVideo gives AVI; the H.264 strategies, Ffmpeg and
        ''' ConvertContainerOnly give MP4; everything else Windows Media (ASF).
        ''' </summary>
        Public Shared Function GetOutputType(ByVal strategy As ConversionStrategy) As VideoContainerType
            strategy = strategy And Not ConversionStrategy.DirectConvert
            If (strategy And ConversionStrategy.Mp3) <> 0 Then Return VideoContainerType.MP3
            If (strategy And ConversionStrategy.FlashVideo) <> 0 Then Return VideoContainerType.AVI
            If (strategy And (ConversionStrategy.Mp4Encode Or ConversionStrategy.VBRH264 Or ConversionStrategy.Ffmpeg Or ConversionStrategy.ConvertContainerOnly)) <> 0 Then
                Return VideoContainerType.MP4Part14
            End If
            Return VideoContainerType.ASF
        End Function
    End Class

    ''' <summary>
    ''' Converts each source file with the conversion graph CaptureAndConvert builds for it (with
    ''' FFmpeg where it builds none for an MP4 or MP3 output), reporting the progress to the
    ''' IProgressMonitor service.
    ''' </summary>
    Friend Class GraphVideoConverter
        Implements IVideoConverter

        Private ReadOnly context As ConversionContext
        Private ReadOnly outputType As VideoContainerType
        Private ReadOnly outputs As New List(Of String)
        Private currentGraph As ConvertGraph
        Private ffmpegProcess As Process
        Private stopping As Boolean

        Public Event FatalError As EventHandler Implements IVideoConverter.FatalError

        Public Sub New(ByVal context As ConversionContext, ByVal outputType As VideoContainerType)
            Me.context = context
            Me.outputType = outputType
            Me.InputFile = context.GetFirstSourceFile()
        End Sub

        Public ReadOnly Property Aborted As Boolean Implements IVideoConverter.Aborted
        Public ReadOnly Property HasError As Boolean Implements IVideoConverter.HasError
        Public ReadOnly Property InputFile As String Implements IVideoConverter.InputFile

        Public ReadOnly Property OutputFileNames As String() Implements IVideoConverter.OutputFileNames
            Get
                Return outputs.ToArray()
            End Get
        End Property

        Public Sub Run(ByVal services As IServiceProvider) Implements IVideoConverter.Run
            Dim ctx = If(TryCast(services?.GetService(GetType(ConversionContext)), ConversionContext), context)
            Dim monitor = TryCast(services?.GetService(GetType(IProgressMonitor)), IProgressMonitor)
            Dim sources = If(ctx.SourceFileNames, New String() {})
            outputs.Clear()
            _Aborted = False
            _HasError = False
            Try
                For i = 0 To sources.Length - 1
                    If stopping Then Exit For
                    _InputFile = sources(i)
                    ConvertOne(ctx, sources(i), i, sources.Length, monitor)
                Next
                If stopping Then _Aborted = True
            Catch ex As Exception
                _HasError = True
                _Aborted = True
                RaiseEvent FatalError(Me, New EventArgWrapper(ex))
                Throw
            End Try
        End Sub

        Private Sub ConvertOne(ByVal ctx As ConversionContext, ByVal source As String, ByVal index As Integer, ByVal count As Integer, ByVal monitor As IProgressMonitor)
            Dim done As New ManualResetEvent(False)
            Dim failure As Exception = Nothing
            Dim graph = GraphCreator.CreateConvertGraph(ctx.ApplicationSource, outputType, If(ctx.SplitPoints, New Long() {}), ctx.UseFrame,
                                                        If(ctx.EnabledSegments, New Boolean() {True}), source, ctx.TargetDirectory)
            If graph Is Nothing Then
                ' CaptureAndConvert has no graph for this source and output (a TS recording to MP4 or MP3).
                If ctx.UseFrame OrElse (outputType <> VideoContainerType.MP4Part14 AndAlso outputType <> VideoContainerType.MP3) Then
                    Throw New OperationFailedException(String.Format("There is no conversion of {0} to {1}.", Path.GetFileName(source), outputType))
                End If
                EncodeWithFFMpeg(ctx, source, index, count, monitor)
                Return
            End If
            currentGraph = graph
            Try
                If Not String.IsNullOrEmpty(ctx.IndexPath) Then graph.IndexPath = ctx.IndexPath
                If ctx.HasValue("UserVideoBitrateKBPS") Then graph.UserVideoBitrateKBPS = CUInt(ctx.GetValue("UserVideoBitrateKBPS"))
                If ctx.HasValue("Mp4Profile") Then graph.MP4Profile = ctx.AVCProfile
                If ctx.HasValue("H264Encoder") Then graph.H264EncoderInUse = ctx.H264Encoder
                graph.TranscodingProgressCallback = Sub(p) ReportProgress(monitor, (index + p) / count)
                graph.CompleteCallback = Sub() done.Set()
                graph.FailureCallback = Sub(ex)
                                            failure = ex
                                            done.Set()
                                        End Sub
                graph.Build()
                graph.Start()
                While Not done.WaitOne(200)
                    If stopping Then
                        graph.Stop()
                        Exit While
                    End If
                End While
                outputs.AddRange(graph.OutputFiles)
                If failure IsNot Nothing Then Throw failure
            Finally
                currentGraph = Nothing
                graph.Dispose()
            End Try
        End Sub

        ''' <summary>
        ''' Encodes each enabled segment (split points in 100 ns units) of the source with FFmpeg
        ''' (ffmpeg.exe beside the program, else on the PATH) into H.264/AAC MP4 or MP3, one output a
        ''' segment named as the graphs name theirs: target folder, base name, segment number, GUID.
        ''' </summary>
        Private Sub EncodeWithFFMpeg(ByVal ctx As ConversionContext, ByVal source As String, ByVal index As Integer, ByVal count As Integer, ByVal monitor As IProgressMonitor)
            Dim local = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "ffmpeg.exe")
            Dim ffmpeg = If(File.Exists(local), local, If(Environment.OSVersion.Platform = PlatformID.Win32NT, "ffmpeg.exe", "ffmpeg"))
            Dim codecs = If(outputType = VideoContainerType.MP3, "-vn -c:a libmp3lame -b:a " & CInt(CaptureAndConvert.Utilities.RegistryEditor.Instance().ReadAudioOutputBitrate()) & "k", "-c:v libx264 -pix_fmt yuv420p -c:a aac")
            Dim splits = If(ctx.SplitPoints, New Long() {}).OrderBy(Function(p) p).ToArray()
            Dim enabled = If(ctx.EnabledSegments, New Boolean() {True})
            Dim inv = Globalization.CultureInfo.InvariantCulture
            Dim segments = Enumerable.Range(0, splits.Length + 1).Where(Function(i) i < enabled.Length AndAlso enabled(i)).ToArray()
            For k = 0 To segments.Length - 1
                Dim i = segments(k)
                If stopping Then Return
                Dim start = If(i = 0, 0L, splits(i - 1))
                Dim length = If(i < splits.Length, (splits(i) - start) / 10000000.0, 0.0)
                Dim target = Path.Combine(ctx.TargetDirectory, Path.GetFileNameWithoutExtension(source)) & "-" & (i + 1) & "-" & Guid.NewGuid().ToString() &
                             If(outputType = VideoContainerType.MP3, ".mp3", ".mp4")
                Dim args = String.Format(inv, "-hide_banner -y -ss {0} -i ""{1}"" {2}{3} ""{4}""", start / 10000000.0, Escape(source),
                                         If(length > 0, String.Format(inv, "-t {0} ", length), ""), codecs, Escape(target))
                Dim errors As New Text.StringBuilder()
                Try
                    ffmpegProcess = Process.Start(New ProcessStartInfo(ffmpeg, args) With {.UseShellExecute = False, .RedirectStandardError = True, .CreateNoWindow = True})
                Catch ex As Exception
                    Throw New OperationFailedException("FFmpeg could not be started: " & ex.Message, ex)
                End Try
                Try
                    Dim line = ffmpegProcess.StandardError.ReadLine()
                    While line IsNot Nothing
                        Dim m = Text.RegularExpressions.Regex.Match(line, "time=(\d+:\d+:\d+\.\d+)")
                        If Not m.Success Then
                            errors.AppendLine(line)
                        ElseIf length > 0 Then
                            ReportProgress(monitor, (index + (k + Math.Min(1.0, TimeSpan.Parse(m.Groups(1).Value).TotalSeconds / length)) / segments.Length) / count)
                        End If
                        line = ffmpegProcess.StandardError.ReadLine()
                    End While
                    ffmpegProcess.WaitForExit()
                    If stopping Then Return
                    If ffmpegProcess.ExitCode <> 0 Then
                        Throw New OperationFailedException(String.Format("FFmpeg could not convert {0}:", Path.GetFileName(source)) & Environment.NewLine & errors.ToString())
                    End If
                Finally
                    ' An abort of the converting thread (the Manager's Cancel or close) unwinds through here: Stop ends the ffmpeg still running.
                    If Not ffmpegProcess.HasExited Then [Stop]()
                    ffmpegProcess.Dispose()
                End Try
                outputs.Add(target)
            Next
            ReportProgress(monitor, (index + 1.0) / count)
        End Sub

        ''' <summary>The full name for FFmpeg's command line; Mono's argument parser takes "\\" as one backslash, so backslashes are doubled there.</summary>
        Private Shared Function Escape(ByVal name As String) As String
            name = Path.Combine(Environment.CurrentDirectory, name)
            Return If(Environment.OSVersion.Platform = PlatformID.Win32NT, name, name.Replace("\", "\\"))
        End Function

        Private Shared Sub ReportProgress(ByVal monitor As IProgressMonitor, ByVal fraction As Double)
            If monitor Is Nothing Then Return
            monitor.Value = monitor.Minimum + CInt(Math.Min(1.0, Math.Max(0.0, fraction)) * (monitor.Maximum - monitor.Minimum))
        End Sub

        Public Sub [Stop]() Implements IVideoConverter.Stop
            stopping = True
            Dim graph = currentGraph
            If graph IsNot Nothing Then graph.Stop()
            Try
                If ffmpegProcess IsNot Nothing AndAlso Not ffmpegProcess.HasExited Then ffmpegProcess.Kill()
            Catch ex As InvalidOperationException
            End Try
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            [Stop]()
        End Sub
    End Class

End Namespace
