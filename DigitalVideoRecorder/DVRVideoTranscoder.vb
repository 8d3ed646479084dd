' Takes one captured or external media file through an edit step, a background transcode into
' chapter files, and a hand-off to the library import. BeginEditVideo fills the pending queue
' item, either from a fixed single-chapter split in silent mode or from the DirectShow edit
' dialog. BeginOptimizeVideo hooks the progress form's cancel and import-complete events and
' starts TranscodeVideo on its own thread. That thread either builds a one-chapter package
' straight from the source when transcoding is skipped, or runs the converter and builds one
' chapter per output file. It then raises TranscodingCompleted and waits for the form's
' ImportCompleted before its Finally block deletes the temporary files.
Imports System.IO
Imports CaptureAndConvert.Utilities
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Components.MediaEditor.Srt
Imports ElvaRia.Components.MediaEditor.VideoConversion
Imports System.ComponentModel.Design
Imports System.Threading
Imports System.Windows.Forms
Imports FenviNor
Imports Microsoft.VisualBasic

Public Class DVRVideoTranscoder
    ''' <summary>
    ''' Raised on the transcoding thread, not the UI thread, so handlers that touch forms must
    ''' marshal the call themselves.
    ''' </summary>
    Public Event TranscodingError As VideoTranscodingErrorHandler
    ''' <summary>
    ''' Raised on the transcoding thread once the new package is built; the files it points to are
    ''' deleted by the Finally block after the handler returns and, when a progress form exists,
    ''' after ImportCompleted.
    ''' </summary>
    Public Event TranscodingCompleted As VideoTranscodingCompleteHandler

    ''' <summary>
    ''' Relative to the machine-wide CommonApplicationData folder; GenerateOutputFilePath puts the
    ''' spliced subtitle files here.
    ''' </summary>
    Public Const VIDEO_EDITOR_TEMP_DIR_PATH As String = "ElvaRia\VideoEditor"

    ''' <summary>
    ''' Passed through unchanged to TranscodingCompleted; its Package_Type picks the audio or video
    ''' layout when transcoding is skipped.
    ''' </summary>
    Private _sourceClkPkg As ClkPackage = Nothing
    Private _dataPath As String = Nothing
    ''' <summary>
    ''' Replaced by a temp copy in TranscodeVideo when the source is MPEG, so cleanup and metadata
    ''' lookups after that point use the copy's path.
    ''' </summary>
    Private _sourceVideoFilePath As String = Nothing
    Private _sourceVideoSubtitleFilePath As String = Nothing
    ''' <summary>
    ''' Kept only when neither branch of BeginEditVideo overwrites it, for example when the edit
    ''' dialog cannot load the movie.
    ''' </summary>
    Private _newVideoTitle As String = "New Video Title"
    Private _transcodingThread As Thread = Nothing
    ''' <summary>
    ''' Shared between the worker thread, which creates and disposes it, and Cancel, which may be
    ''' called from the progress form's event.
    ''' </summary>
    Private _converter As IVideoConverter = Nothing
    ''' <summary>
    ''' Holds the split and chapter data for TranscodeVideo; if it is Nothing when transcoding is
    ''' not skipped, the worker raises TranscodingError and stops.
    ''' </summary>
    Private _pendingTranscodeVideo As CalbeVex.XmlDVROptimise.QItem = Nothing

    ''' <summary>
    ''' Set by OnCancelTranscoding and read by the worker to tell a user cancel from any other
    ''' abort; it is never cleared, so one instance serves one run.
    ''' </summary>
    Private _hasTranscodingCancelled As Boolean = False
    ''' <summary>
    ''' Set only by OnLibraryImportComplete; the worker polls it to know when the import has
    ''' finished with the temp files.
    ''' </summary>
    Private _hasImportCompleteAcknowledged As Boolean = False
    Private _deleteSourceFilesRequired As Boolean = True
    Private _silentMode As Boolean = False
    Private _skipTranscoding As Boolean = False
    Private _progressForm As frmDVRVideoTranscodingProgress = Nothing

    ''' <summary>
    ''' Must be assigned before BeginOptimizeVideo, because that is where its events are hooked; the
    ''' worker closes the form and clears this field when it finishes.
    ''' </summary>
    Public Property VideoProgressForm() As frmDVRVideoTranscodingProgress
        Get
            Return _progressForm
        End Get
        Set(ByVal value As frmDVRVideoTranscodingProgress)
            _progressForm = value
        End Set
    End Property

    ''' <summary>
    ''' Only stores the inputs; nothing is checked until BeginEditVideo.
    ''' </summary>
    Public Sub New(ByVal sourceClkPkg As ClkPackage, ByVal dataPath As String, ByVal sourceVideoFilePath As String, ByVal sourceVideoSubtitleFilePath As String)
        _sourceClkPkg = sourceClkPkg
        _dataPath = dataPath
        _sourceVideoFilePath = sourceVideoFilePath
        _sourceVideoSubtitleFilePath = sourceVideoSubtitleFilePath
    End Sub

    ''' <summary>
    ''' Return codes: -1 for an empty or missing source path or any exception, -2 in silent mode
    ''' when the duration is not positive, 0 when transcoding should start, and 1 when the dialog
    ''' was not confirmed or the movie failed to load.
    ''' </summary>
    Public Function BeginEditVideo(ByVal videoTitle As String, ByVal tunerFriendlyId As Byte, ByVal externalVideo As Boolean, Optional ByVal silentMode As Boolean = False, Optional ByVal skipTranscoding As Boolean = False, Optional ByVal mediaObjectType As ClkPackage.ObjectType = ClkPackage.ObjectType.Video) As Integer
        Dim retCode As Integer = -1
        Dim sourceType As Integer = 1
        Dim formResult As DialogResult = DialogResult.None

        Try
            ' Skip video editing if captured video file path is empty
            If String.IsNullOrEmpty(_sourceVideoFilePath) Then Return retCode

            ' External sources are tagged 1 and captured ones 0; the value goes to the edit form
            ' and into the queue item.
            sourceType = If(externalVideo, 1, 0)

            _silentMode = silentMode
            _skipTranscoding = skipTranscoding

            ' Validate that source captured video file is existing
            If File.Exists(_sourceVideoFilePath) Then
                If silentMode Then
                    ' Start transcoding automatically
                    _newVideoTitle = videoTitle
                    Dim videoId As String = System.IO.Path.GetFileNameWithoutExtension(_sourceVideoFilePath)
                    Dim videoDuration As Long = 0
                    Dim videoTotalSeconds As Double = 0
                    If mediaObjectType = ClkPackage.ObjectType.Audio Then
                        videoTotalSeconds = ElvaRia.Upload.Components.VideoUtility.GetAudioDuration(_sourceVideoFilePath, False)
                    Else
                        videoTotalSeconds = ElvaRia.Upload.Components.VideoUtility.GetVideoDuration(_sourceVideoFilePath, False)
                    End If
                    If videoTotalSeconds <= 0 Then
                        retCode = -2
                        Return retCode
                    End If
                    ' Scales seconds into the unit used by the split reference times;
                    ' SpliceSubtitle later reads these values as TimeSpan ticks.
                    videoDuration = CType(videoTotalSeconds * CaptureAndConvert.Constants.ONE_HUNDRED_NANO_SECONDS, Long)
                    ' A two-entry split ("1|2", "0|duration") with one required chapter describes
                    ' the whole file as a single enabled segment, because TranscodeVideo drops the
                    ' first and last split entries and so passes no interior cut.
                    _pendingTranscodeVideo = New CalbeVex.XmlDVROptimise.QItem With {
                        .ID = videoId,
                        .Filename = _sourceVideoFilePath,
                        .Title = videoTitle,
                        .SplitPoints = "1|2",
                        .SplitRefTimePoints = String.Format("0|{0}", videoDuration),
                        .RequiredChapters = "1",
                        .SourceType = sourceType.ToString(),
                        .ChapterNames = "Chapter 1"
                    }
                    ' Silent mode acts as if the user confirmed, so it returns 0 whenever the
                    ' duration is positive.
                    formResult = DialogResult.OK
                Else
                    ' Display video editing form for the captured video file
                    Dim videoEditForm As VideoEditFormForDirectShow = Nothing
                    videoEditForm = New VideoEditFormForDirectShow(_dataPath, tunerFriendlyId, sourceType, True) With {
                        .VideoTitle = videoTitle
                    }
                    ' If LoadMovie fails, formResult stays None and the method returns 1 without
                    ' touching the title or the pending item.
                    If videoEditForm IsNot Nothing AndAlso videoEditForm.LoadMovie(_sourceVideoFilePath, sourceType, Nothing) Then

                        Try
                            ' Any exception from the dialog is swallowed; formResult then stays
                            ' None and the result is 1, but the title and queue are still read
                            ' below.
                            formResult = videoEditForm.ShowDialog()
                        Catch ex As Exception
                            ' PLE2-3224 - Prevent the exception will caused directshow crashes
                        End Try

                        _newVideoTitle = videoEditForm.VideoTitle

                        ' Read whether or not the dialog was confirmed; only the return code tells
                        ' the caller whether to go on to BeginOptimizeVideo.
                        _pendingTranscodeVideo = videoEditForm.CVOptimiseQueue
                        videoEditForm.Dispose()
                        videoEditForm = Nothing
                    End If
                End If
            Else
                ' Shown even in silent mode, so a missing file always blocks on a message box.
                Dim noFileErrorMessage As String = "The ElvaRia Digital Video Recorder could not find selected video file:" + vbCrLf + vbCrLf + _sourceVideoFilePath
                If mediaObjectType = ClkPackage.ObjectType.Audio Then
                    noFileErrorMessage = "The ElvaRia Digital Video Recorder could not find selected audio file:" + vbCrLf + vbCrLf + _sourceVideoFilePath
                End If
                MsgBox(noFileErrorMessage, MsgBoxStyle.Information, "ElvaRia Digital Video Recorder")
                Return retCode
            End If

            If formResult = DialogResult.OK Then
                retCode = 0 ' Start transcoding
            Else
                retCode = 1 ' No transcoding is required
            End If
        Catch ex As Exception
            ' Reached for any failure before the result is set; retCode is still -1 here.
            Dim alertMessage As String = "The ElvaRia Digital Video Recorder could not start to edit current video file." + vbCrLf + vbCrLf + ex.Message
            If mediaObjectType = ClkPackage.ObjectType.Audio Then
                alertMessage = "The ElvaRia Digital Video Recorder could not start to edit current audio file." + vbCrLf + vbCrLf + ex.Message
            End If
            MsgBox(alertMessage, MsgBoxStyle.Exclamation, "ElvaRia Digital Video Recorder")
        End Try
        Return retCode
    End Function

    ''' <summary>
    ''' Returns at once; the outcome arrives later through TranscodingCompleted or TranscodingError.
    ''' If setup throws, it is only logged and neither event is raised.
    ''' </summary>
    Public Sub BeginOptimizeVideo(Optional ByVal deleteSourceFiles As Boolean = True, Optional ByVal mediaObjectType As ClkPackage.ObjectType = ClkPackage.ObjectType.Video)
        Try
            _deleteSourceFilesRequired = deleteSourceFiles

            _transcodingThread = ThreadFactory.CreateThread(AddressOf TranscodeVideo)
            ' The worker runs below the other threads so the UI and capture keep precedence.
            _transcodingThread.Priority = ThreadPriority.Lowest
            _transcodingThread.Name = "VideoAudioEditing Thread"

            ' Without a progress form no handlers are hooked, so the user cannot cancel and the
            ' worker does not wait for an import acknowledgement.
            If _progressForm IsNot Nothing Then
                AddHandler _progressForm.TranscodingCancelled, AddressOf OnCancelTranscoding
                AddHandler _progressForm.ImportCompleted, AddressOf OnLibraryImportComplete
                If Not _skipTranscoding Then
                    _progressForm.SetCancellationUIControl(True)
                    _progressForm.UpdateMessage("Transcoding video...")
                Else
                    _progressForm.ResetUIControls(True)
                    Dim progressMessage As String = "Importing video to library..."
                    If mediaObjectType = ClkPackage.ObjectType.Audio Then
                        progressMessage = "Importing audio to library..."
                    End If
                    _progressForm.UpdateMessage(progressMessage)
                End If
                _progressForm.BringToFront()
            End If
            ' Lets the form paint its new message and controls before the worker starts.
            Application.DoEvents()
            _transcodingThread.Start()
        Catch ex As Exception
            DVRUtility.Log(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Builds a unique path such as ...\VideoEditor\&lt;32 hex digits&gt;.srt from a hyphen-free
    ''' GUID, creating the folder on first use; the extension must include its dot, and Nothing is
    ''' returned if any step fails.
    ''' </summary>
    Public Shared Function GenerateOutputFilePath(ByVal outputFileExtension As String) As String
        Dim tranContentPath As String = Nothing
        Dim appDataPath As String = Nothing
        Dim appTempDataPath As String = Nothing

        Try
            appDataPath = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
            appTempDataPath = Path.Combine(appDataPath, VIDEO_EDITOR_TEMP_DIR_PATH)

            If Not Directory.Exists(appTempDataPath) Then
                Directory.CreateDirectory(appTempDataPath)
            End If

            Dim fileName As String = String.Format("{0}{1}", Guid.NewGuid().ToString("N"), outputFileExtension)
            tranContentPath = Path.Combine(appTempDataPath, fileName)
        Catch ex As Exception
            DVRUtility.Log(ex.ToString())
        End Try
        Return tranContentPath
    End Function

    ''' <summary>
    ''' Both the chapter output files and the chapterization file derived from the source name are
    ''' removed; a Nothing list of outputs is allowed and only skips that part.
    ''' </summary>
    Public Shared Sub DeleteVideoEditingTempFiles(ByVal sourceFile As String, ByVal transcodedFiles As List(Of String))
        Dim metadataFiles As List(Of String) = Nothing
        Try
            ' Get metadata files (like Chapterization.xml)
            metadataFiles = GetDvrEditingMetadataFiles(sourceFile)

            ' Delete DVR transcoded temp file
            If transcodedFiles IsNot Nothing Then
                For Each transcodedFile As String In transcodedFiles
                    DeleteTempFiles(transcodedFile)
                Next
            End If

            ' Delete metadata files (like Chapterization.xml) of DVR video editing
            If metadataFiles IsNot Nothing Then
                For Each metadataFile As String In metadataFiles
                    DeleteTempFiles(metadataFile)
                Next
            End If
        Catch ex As Exception
            DVRUtility.Log(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Has no effect before the converter is created or after the worker's Finally has cleared it.
    ''' </summary>
    Public Sub Cancel()
        If _converter IsNot Nothing Then
            _converter.Stop()
        End If
    End Sub

    ''' <summary>
    ''' The read-only attribute is cleared first because File.Delete refuses read-only files; errors
    ''' are logged instead of thrown so one failed delete does not stop the rest of the cleanup.
    ''' </summary>
    Private Shared Sub DeleteTempFiles(ByVal filePath As String)
        Try
            If Not String.IsNullOrEmpty(filePath) AndAlso File.Exists(filePath) Then
                File.SetAttributes(filePath, FileAttributes.Normal)
                File.Delete(filePath)
            End If
        Catch ex As Exception
            DVRUtility.Log(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' For a source named rec42.mpg this yields &lt;capture folder&gt;\rec42.chapterization.xml;
    ''' the file's existence is not checked, and DeleteTempFiles skips it if absent.
    ''' </summary>
    Private Shared Function GetDvrEditingMetadataFiles(ByVal sourceVideoFilePath As String) As List(Of String)
        Dim metadataFiles As List(Of String) = Nothing
        Dim sourceVideoId As String = Nothing
        Try
            sourceVideoId = System.IO.Path.GetFileNameWithoutExtension(sourceVideoFilePath)
            metadataFiles = New List(Of String)
            metadataFiles.Add(System.IO.Path.Combine(CaptureAndConvert.Utilities.DirectShowUtils.Instance.GetFullPathToDefaultCaptureFolder(CaptureAndConvert.ApplicationSource.DigitalVideoRecorder), sourceVideoId & ".chapterization.xml"))
        Catch ex As Exception
            DVRUtility.Log(ex.ToString())
        End Try
        Return metadataFiles
    End Function

    ''' <summary>
    ''' Worker body started by BeginOptimizeVideo. Every exit path, including the early Exit Sub
    ''' statements, goes through the Finally block, which disposes the converter, closes the form
    ''' and deletes temp files.
    ''' </summary>
    Private Sub TranscodeVideo()
        Dim transcodingFiles As List(Of String) = Nothing
        Dim segmentChapters As String = ""
        Dim segmentChapterStart As String = ""
        Dim requiredChapters As String = ""
        Dim chapterNames() As String = Nothing
        Dim isFromFile As Boolean = True
        Dim newVideoData As ClkPackage = Nothing
        Dim subtitleForProcessed() As String = Nothing
        Dim transcodeSuccess As Boolean = False
        Dim totalDuration As TimeSpan
        Dim sourceVideoCopied As Boolean = False

        Try
            Dim sourceVideoFileExt As String = System.IO.Path.GetExtension(_sourceVideoFilePath)
            ' Create a copy the file to the temp folder if it is MPEG file.
            ' That will let the splitter open that MPEG file in DirectShow while it is in use by the DVR engine.
            If (sourceVideoFileExt.EndsWith("mpeg", StringComparison.CurrentCultureIgnoreCase) Or sourceVideoFileExt.EndsWith("mpg", StringComparison.CurrentCultureIgnoreCase)) Then
                ' The copy keeps the source's file name, so the chapterization lookup during
                ' cleanup still finds the same metadata name.
                Dim sourceVideoTempFilePath = Path.Combine(Path.GetTempPath(), System.IO.Path.GetFileName(_sourceVideoFilePath))
                ' File.Delete does not fail when the file is absent, and File.Copy without
                ' overwrite fails if the target exists, so a leftover copy from an earlier run is
                ' cleared first.
                IO.File.Delete(sourceVideoTempFilePath)
                IO.File.Copy(_sourceVideoFilePath, sourceVideoTempFilePath)
                _sourceVideoFilePath = sourceVideoTempFilePath
                ' From here on, the source path is the temp copy. Cleanup always deletes the
                ' copy, never the captured original; the source subtitle file only when asked.
                sourceVideoCopied = True
            End If

            ' With transcoding skipped, the package points straight at the source (or its temp
            ' copy) as a single chapter or track; Int truncates the duration, so 95.7 seconds is
            ' stored as 95.
            If _skipTranscoding Then
                newVideoData = New ClkPackage With {
                    .Title = System.IO.Path.GetFileNameWithoutExtension(_sourceVideoFilePath)
                }
                If _sourceClkPkg.Package_Type = ClkPackage.ObjectType.Audio Then
                    If newVideoData.Audios Is Nothing Then newVideoData.Audios = New List(Of ClkPackage.Audio)
                    Dim totalSeconds As Double = ElvaRia.Upload.Components.VideoUtility.GetAudioDuration(_sourceVideoFilePath, False)
                    Dim audio As New ClkPackage.Audio With {
                        .Number = 1,
                        .Path = _sourceVideoFilePath,
                        .Time = Convert.ToInt32(Int(totalSeconds)),
                        .Title = "Chapter 1"
                    }
                    newVideoData.Audios.Add(audio)
                    newVideoData.Duration = ElvaRia.Components.MediaEditor.DurationUtils.ToReadableDuration(audio.Time)
                Else
                    If newVideoData.Chapters Is Nothing Then newVideoData.Chapters = New List(Of ClkPackage.Chapter)
                    Dim totalSeconds As Double = ElvaRia.Upload.Components.VideoUtility.GetVideoDuration(_sourceVideoFilePath, False)
                    Dim chapter As New ClkPackage.Chapter With {
                        .Number = 1,
                        .Path = _sourceVideoFilePath,
                        .Time = Convert.ToInt32(Int(totalSeconds)),
                        .Title = "Chapter 1"
                    }
                    newVideoData.Chapters.Add(chapter)
                    newVideoData.Duration = ElvaRia.Components.MediaEditor.DurationUtils.ToReadableDuration(chapter.Time)
                End If
            Else
                ' Exit Sub still runs the Finally cleanup, including source deletion when that was
                ' requested.
                If _pendingTranscodeVideo Is Nothing Then
                    RaiseEvent TranscodingError("Failed to start transcoding due to missing video information!")
                    Exit Sub
                End If
                transcodingFiles = New List(Of String)
                DVRUtility.LnLog(String.Format("Trandcode {0}...", _newVideoTitle))
                segmentChapters = _pendingTranscodeVideo.SplitPoints
                segmentChapterStart = _pendingTranscodeVideo.SplitRefTimePoints
                ' One more flag is appended to the required-chapter list; the loop below reads one
                ' flag per segment, indexes 0 to chunks.Length - 2.
                requiredChapters = _pendingTranscodeVideo.RequiredChapters + "|1"

                If _pendingTranscodeVideo.ChapterNames IsNot Nothing Then
                    chapterNames = _pendingTranscodeVideo.ChapterNames.Split("|"c)
                End If

                Dim chunks As String() = segmentChapters.Split("|"c)
                Dim chunkTimes As String() = segmentChapterStart.Split("|"c)
                Dim selectChapters As String() = requiredChapters.Split("|"c)

                Dim validTimeChunks() As Long = Nothing
                Dim validStartTimes() As Long = Nothing
                Dim validStartOrigTimes() As Long = Nothing
                Dim selectedChapters() As Boolean

                ' An empty reference-time list switches the converter to frame-based split points
                ' taken from SplitPoints.
                If segmentChapterStart.Length > 0 Then
                    isFromFile = False
                End If

                Dim acValidChunksMs As New ArrayList
                Dim acValidStartTimesMs As New ArrayList
                Dim acValidSelectedChapters As New ArrayList

                ' The first and last split entries are the file's bounds and are dropped. For
                ' example, SplitPoints "0|120|300|450" with flags "1|0|1|1" gives cuts 120 and 300
                ' and segments enabled True, False, True. A flag list shorter than the segment
                ' count throws and is handled as a failed conversion.
                For i As Integer = 0 To chunks.Length - 2
                    If i > 0 Then ' compensate fix 0 value
                        acValidChunksMs.Add(CLng(chunks(i)))
                    End If
                    If CInt(selectChapters(i)) = 1 Then
                        acValidSelectedChapters.Add(True)
                    Else
                        acValidSelectedChapters.Add(False)
                    End If
                Next

                If Not isFromFile Then
                    For i As Integer = 0 To chunkTimes.Length - 2
                        If i > 0 Then ' compensate fix 0 value
                            acValidStartTimesMs.Add(CLng(chunkTimes(i)))
                        End If
                    Next
                End If

                validTimeChunks = CType(acValidChunksMs.ToArray(GetType(Long)), Long())
                validStartTimes = CType(acValidStartTimesMs.ToArray(GetType(Long)), Long())
                ' A separate copy of the start times is kept for SpliceSubtitle, so the subtitle
                ' cuts do not depend on the array handed to the converter.
                validStartOrigTimes = CType(validStartTimes.Clone(), Long())
                selectedChapters = CType(acValidSelectedChapters.ToArray(GetType(Boolean)), Boolean())

                Dim context As New ConversionContext
                context.Strategy = DVRUtility.GetConversionStrategy(_pendingTranscodeVideo.Filename)
                context.ApplicationSource = CaptureAndConvert.ApplicationSource.DigitalVideoRecorder
                context.SourceFileNames = New String() {_pendingTranscodeVideo.Filename}
                context.UseFrame = isFromFile
                ' Frame split points are used only when no reference times were given, matching
                ' UseFrame above.
                context.SplitPoints = If(isFromFile, validTimeChunks, validStartTimes)
                context.EnabledSegments = selectedChapters
                context.TargetDirectory = CaptureAndConvert.Utilities.DirectShowUtils.Instance.GetFullPathToDefaultCaptureFolder(CaptureAndConvert.ApplicationSource.DigitalVideoRecorder)
                context.IndexPath = CaptureAndConvert.Utilities.DirectShowUtils.Instance.GetFullPathToDefaultCaptureFolder(CaptureAndConvert.ApplicationSource.DigitalVideoRecorder)

                Dim convContext As ConversionContext = context

                ' The converter takes its context and progress monitor from this container rather
                ' than through parameters.
                Dim services As New ServiceContainer
                services.AddService(GetType(ConversionContext), convContext)
                Dim proMoniter As New ProgressMonitorContainer

                _converter = VideoConverterFactory.CreateConverter(convContext)
                ' Reports a fatal error only when the converter also flags HasError; the message
                ' comes from the exception carried in the wrapper event args.
                AddHandler _converter.FatalError, Sub(sender As Object, ex As EventArgs)
                                                      If _converter.HasError Then
                                                          RaiseEvent TranscodingError(DirectCast(ex, EventArgWrapper).ex.Message)
                                                      End If
                                                  End Sub

                ' Update progress form
                Try
                    If Not IsNothing(_progressForm) Then
                        ' Registering the form as a monitor is what lets converter progress drive
                        ' the progress bar; the container is added below even when there is no
                        ' form.
                        proMoniter.AddMonitor(_progressForm)
                    End If
                Catch ex As Exception
                    services.RemoveService(GetType(IProgressMonitor))
                End Try
                services.AddService(GetType(IProgressMonitor), proMoniter)

                ' The code reads the outputs and the Aborted flag right after this call, so it
                ' completes here on the worker thread before anything else runs.
                _converter.Run(services)
                transcodingFiles.AddRange(_converter.OutputFileNames)

                ' Return if the conversion is aborted
                If _converter.Aborted Then
                    If _hasTranscodingCancelled Then
                        DVRUtility.Log("Conversion is aborted by user on " & _newVideoTitle)
                        Application.DoEvents()
                        Threading.Thread.Sleep(500)

                        ' Close PreparingForm if it is cancelled by user.
                        If _progressForm IsNot Nothing Then
                            _progressForm.Close()
                            _progressForm = Nothing
                        End If
                    Else
                        DVRUtility.Log("Conversion is aborted on " & _newVideoTitle)
                    End If

                    ' Delete unfinished and temporary converted media files if the conversion is cancelled
                    If _converter.OutputFileNames IsNot Nothing Then
                        For Each outputFile As String In _converter.OutputFileNames
                            DeleteTempFiles(outputFile)
                        Next
                    End If
                    Exit Sub
                End If

                ' Sleep a while to wait for Progress bar reaching 100% after progress form is synchronized with _converter.
                Application.DoEvents()
                Threading.Thread.Sleep(1000)

                ' Return the focus of Progress Form after the video transcoding is finished.
                If _progressForm IsNot Nothing Then
                    ' Silent mode reports completion, while the interactive path switches the form
                    ' over to the library import stage.
                    If _silentMode Then
                        _progressForm.ResetUIControls(False)
                        _progressForm.UpdateMessage("Video transcoding is completed.")
                    Else
                        _progressForm.ResetUIControls(True)
                        _progressForm.UpdateMessage("Importing video to library...")
                    End If
                    Application.DoEvents()
                End If

                If _sourceVideoSubtitleFilePath IsNot Nothing Then
                    ' Yields one .srt path per enabled segment, in segment order, matching the
                    ' order of the converter's output files used below.
                    subtitleForProcessed = SpliceSubtitle(_sourceVideoSubtitleFilePath, validStartOrigTimes, selectedChapters)
                End If

                newVideoData = New ClkPackage With {
                .Title = _newVideoTitle
                }

                If newVideoData.Chapters Is Nothing Then newVideoData.Chapters = New List(Of ClkPackage.Chapter)
                ' One chapter per output file; chapterNames and the subtitle array are indexed by
                ' the same position, so both must line up with the enabled segments.
                For i As Integer = 0 To transcodingFiles.Count - 1
                    Dim chapter As New ClkPackage.Chapter With {
                    .Number = i + 1
                    }
                    If chapterNames IsNot Nothing Then
                        chapter.Title = chapterNames(i)
                    End If
                    chapter.Path = transcodingFiles(i)
                    If subtitleForProcessed IsNot Nothing Then
                        If chapter.SubtitleFile Is Nothing Then chapter.SubtitleFile = New ClkPackage.ChapterSubtitle
                        chapter.SubtitleFile.Path = subtitleForProcessed(i)
                    End If
                    newVideoData.Chapters.Add(chapter)

                    Try
                        Dim chapterDuration As Double = CaptureAndConvert.Utilities.DirectShowUtils.Instance.GetVideoFileDuration(CaptureAndConvert.ApplicationSource.DigitalVideoRecorder, chapter.Path)
                        ' CInt rounds each chapter's seconds to the nearest whole value, for
                        ' example 59.6 to 60; a chapter whose duration cannot be read is logged
                        ' and left out of the total.
                        totalDuration = totalDuration.Add(TimeSpan.FromSeconds(CInt(chapterDuration)))
                    Catch ex As Exception
                        DVRUtility.Log(ex.ToString())
                    End Try
                Next
                newVideoData.Duration = ElvaRia.Components.MediaEditor.DurationUtils.ToReadableDuration(CInt(totalDuration.TotalSeconds))
            End If

            If _progressForm IsNot Nothing Then
                ' Set before the event so the form knows the import stage has begun when the
                ' handler runs.
                _progressForm.HasImportStarted = True
            End If
            RaiseEvent TranscodingCompleted(_sourceClkPkg, newVideoData, _progressForm)

            ' Wait and block this thread for the library import completion.
            If _progressForm IsNot Nothing Then
                ' Only ImportCompleted from the form ends this loop, which keeps the Finally block
                ' from deleting chapter files the import is still using; with no form there is no
                ' wait and cleanup follows the handler at once.
                Do Until _hasImportCompleteAcknowledged
                    Application.DoEvents()
                    Thread.Sleep(5)
                Loop
            End If
        Catch ex As ThreadAbortException
            ' A thread abort is only logged: no error event is raised, but the Finally cleanup
            ' still runs.
            DVRUtility.Log(ex.ToString())
        Catch ex As Exception
            Beep()
            Thread.Sleep(200)
            Beep()
            Thread.Sleep(200)
            Beep()

            ' Delete temporary converted files after video is failed to be converted.
            If _converter IsNot Nothing AndAlso _converter.OutputFileNames IsNot Nothing Then
                For Each outputFile As String In _converter.OutputFileNames
                    DeleteTempFiles(outputFile)
                Next
            End If

            ' A cancel that surfaces as an exception is treated like an aborted run and raises no
            ' error event; any other failure marks the form before raising TranscodingError.
            If _hasTranscodingCancelled Then
                DVRUtility.Log("Conversion is aborted by user on " & _newVideoTitle)
                Application.DoEvents()
                Threading.Thread.Sleep(500)

                ' Close PreparingForm if it is cancelled by user.
                If _progressForm IsNot Nothing Then
                    _progressForm.Close()
                    _progressForm = Nothing
                End If
            Else
                DVRUtility.Log("Conversion failed on " & _newVideoTitle)
                If _progressForm IsNot Nothing Then
                    _progressForm.TranscodeErrored = True
                End If
                RaiseEvent TranscodingError(ex.Message)
            End If
        Finally
            ' Disposing and clearing the converter here makes any later Cancel call a no-op.
            If _converter IsNot Nothing Then
                _converter.Dispose()
                _converter = Nothing
            End If

            If _progressForm IsNot Nothing Then
                ' Unhooked before closing so no late cancel or import event reaches this instance.
                RemoveHandler _progressForm.TranscodingCancelled, AddressOf OnCancelTranscoding
                RemoveHandler _progressForm.ImportCompleted, AddressOf OnLibraryImportComplete
                _progressForm.Close()
                _progressForm = Nothing
            End If

            ' Delete transcoded temp files and metadata files (like Chapterization.xml) of DVR video editing
            DeleteVideoEditingTempFiles(_sourceVideoFilePath, transcodingFiles)

            If _deleteSourceFilesRequired Then
                ' Delete Source Video file
                DeleteTempFiles(_sourceVideoFilePath)
                ' Delete Source Caption file
                DeleteTempFiles(_sourceVideoSubtitleFilePath)
            ElseIf sourceVideoCopied Then
                ' Delete the temp copy of an MPEG source
                DeleteTempFiles(_sourceVideoFilePath)
            End If

            ' Delete the processed subtitle files
            If subtitleForProcessed IsNot Nothing Then
                For Each subtitleFile As String In subtitleForProcessed
                    DeleteTempFiles(subtitleFile)
                Next
            End If

            _transcodingThread = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Converts the tick split points to time offsets, has SrtSlicer cut the source subtitles into
    ''' one document per segment, and saves only the enabled ones to new temp .srt files. The result
    ''' is densely packed: for segments True, False, True, documents 0 and 2 become entries 0 and 1.
    ''' It returns Nothing for an empty path, a Nothing slicer result or an early failure; if a save
    ''' fails midway, the array is returned with its later entries left Nothing.
    ''' </summary>
    Private Function SpliceSubtitle(ByVal subtitleFilePath As String, ByVal splitPoints() As Long, ByVal segments() As Boolean) As String()
        Dim subtitleProcessedFiles As String() = Nothing
        Dim sourceSubtitleDoc As SrtDocument = Nothing
        Dim targetStartOffset As TimeSpan() = Nothing
        Dim targetSubtitleDocs As SrtDocument() = Nothing

        Try
            If Not String.IsNullOrEmpty(subtitleFilePath) Then
                sourceSubtitleDoc = New SrtDocument
                sourceSubtitleDoc.Load(subtitleFilePath)

                ' New TimeSpan(n - 1) {} creates n elements, so with no interior cuts this is an
                ' empty offset array.
                targetStartOffset = New TimeSpan(splitPoints.Length - 1) {}
                For k As Integer = 0 To splitPoints.Length - 1
                    targetStartOffset(k) = TimeSpan.FromTicks(splitPoints(k))
                Next
                targetSubtitleDocs = SrtSlicer.Split(sourceSubtitleDoc, targetStartOffset)

                If targetSubtitleDocs IsNot Nothing Then
                    ' Enumerate enabled segments
                    Dim enabledSegments As IEnumerable(Of Boolean) = segments.Where(Function(seg) seg)
                    subtitleProcessedFiles = New String(enabledSegments.Count - 1) {}

                    Dim enabledSegIndex As Integer = 0
                    For i As Integer = 0 To segments.Length - 1
                        If segments(i) Then
                            Dim subtitlePath As String = GenerateOutputFilePath(".srt")
                            targetSubtitleDocs(i).Save(subtitlePath)
                            subtitleProcessedFiles(enabledSegIndex) = subtitlePath
                            enabledSegIndex = enabledSegIndex + 1
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            DVRUtility.Log(ex.ToString())
        End Try
        Return subtitleProcessedFiles
    End Function

    ''' <summary>
    ''' The flag is set before stopping the converter, so when the worker sees Aborted it already
    ''' knows the user asked for it.
    ''' </summary>
    Private Sub OnCancelTranscoding(ByVal sender As Object, ByVal e As EventArgs)
        Try
            _hasTranscodingCancelled = True
            Me.Cancel()
        Catch ex As Exception
            DVRUtility.Log(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' The only way to end the worker's wait loop after TranscodingCompleted.
    ''' </summary>
    Private Sub OnLibraryImportComplete(ByVal sender As Object, ByVal e As EventArgs)
        _hasImportCompleteAcknowledged = True
    End Sub

    ''' <summary>
    ''' tempVideoAndChapterData holds the newly built package, whose chapter and subtitle paths are
    ''' temp files deleted once the worker's wait ends.
    ''' </summary>
    Public Delegate Sub VideoTranscodingCompleteHandler(ByVal sourceClkPkg As ClkPackage, ByVal tempVideoAndChapterData As ClkPackage, ByVal progressForm As frmDVRVideoTranscodingProgress)
    Public Delegate Sub VideoTranscodingErrorHandler(ByVal videoTranscodeErr As String)
End Class
