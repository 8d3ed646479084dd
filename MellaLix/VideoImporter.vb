' Runs a video import on a low-priority background thread while a progress dialog is shown on the
' calling thread. BeginImportingVideos builds the dialog, hooks its cancel event to
' OnCancelTranscoding, and only then starts the thread that runs the overridable
' ProcessVideoImporting. TranscodeVideo converts one file to H.264 in the Publisher default
' capture folder and reports progress to that dialog. The converter it uses is kept in _converter
' so that OnCancelTranscoding can stop it, and _hasTranscodingCancelled tells a user stop apart
' from a failure. VerifyVideoFiles probes files into ExternalVideoFile records for the import
' step.
Imports System.Threading
Imports ElvaRia.Components.MediaEditor.VideoConversion

Imports ElvaRia.Components.CommonFolder
Imports FenviNor
Imports ElvaRia.Components.MediaEditor
Imports ElvaRia.Upload.Components
Imports System.IO
Imports System.ComponentModel.Design

Public Class VideoImporter
    ''' <summary>
    ''' Shown in the progress dialog's caption and included in the cancel and failure log messages.
    ''' </summary>
    Protected _videoTitle As String = Nothing
    ''' <summary>
    ''' When False, the derived importer skips transcoding and imports _sourceValidatedFileList
    ''' exactly as it was passed in.
    ''' </summary>
    Protected _conversionRequired As Boolean = False
    Protected _sourceFileList As List(Of String) = Nothing
    ''' <summary>
    ''' The list reference is kept as passed, so the derived class clearing and refilling it also
    ''' changes the caller's list.
    ''' </summary>
    Protected _sourceValidatedFileList As List(Of ExternalVideoFile) = Nothing
    Protected _importingThread As Thread = Nothing

    ''' <summary>
    ''' Set only while TranscodeVideo runs and cleared in its Finally. OnCancelTranscoding reads it
    ''' from the dialog's thread, so a cancel outside a transcode only sets the flag.
    ''' </summary>
    Protected _converter As IVideoConverter = Nothing
    ''' <summary>
    ''' Only ever set to True, so once the user cancels, every later abort by this importer is
    ''' logged as a cancellation.
    ''' </summary>
    Protected _hasTranscodingCancelled As Boolean = False
    Protected _progressForm As DigitalVideoRecorder.frmDVRVideoTranscodingProgress = Nothing

    Public Sub New(ByVal videoTitle As String, ByVal conversionRequired As Boolean, ByVal fileList As List(Of String), _
                   ByVal validatedFileList As List(Of ExternalVideoFile))
        _videoTitle = videoTitle

        _conversionRequired = conversionRequired
        _sourceFileList = fileList
        _sourceValidatedFileList = validatedFileList
    End Sub

    Public Sub BeginImportingVideos()
        Try
            ' Create our main worker thread and tell it to run the ProcessVideoImporting() method...
            _importingThread = CaptureAndConvert.Utilities.ThreadFactory.CreateThread(AddressOf Me.ProcessVideoImporting)

            ' Enable background processing
            _importingThread.Priority = ThreadPriority.Lowest
            _importingThread.Name = "Video Transcoding and Importing Thread"

            ' Create progress dialog...
            _progressForm = New DigitalVideoRecorder.frmDVRVideoTranscodingProgress(_videoTitle, False)
            ' The handler is attached before Show, so a cancel clicked as soon as the dialog
            ' appears still reaches OnCancelTranscoding.
            AddHandler _progressForm.TranscodingCancelled, AddressOf Me.OnCancelTranscoding
            _progressForm.Show()
            ' Pumps pending window messages so the dialog can paint before the worker starts
            ' competing for CPU.
            System.Windows.Forms.Application.DoEvents()

            'Start the background thread...
            _importingThread.Start()
        Catch ex As Exception
            ' If anything above throws, the error is only logged, and ProcessVideoImporting never
            ' runs if the throw came before Start.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{6648C9BF-F07E-483D-938C-6633258B47C3}")
        End Try
    End Sub

    ''' <summary>
    ''' Appends one record per path to the caller's list without clearing it first. On any
    ''' exception, such as FileInfo.Length throwing for a missing file, the whole list is cleared
    ''' (earlier contents included) and False is returned.
    ''' </summary>
    Public Shared Function VerifyVideoFiles(ByVal fileList As List(Of String), ByRef verifiedFileList As List(Of ExternalVideoFile)) As Boolean
        Dim isSuccessful As Boolean = False

        Try
            For Each vFile As String In fileList
                Dim rFileInfo As System.IO.FileInfo = New System.IO.FileInfo(vFile)
                ' FileInfo.Extension includes the leading dot, for example ".mp4", which
                ' ImportVideo appends directly to the MD5 name.
                Dim newExternalFile = New ExternalVideoFile With {.FullFilePath = vFile, _
                                                                  .VideoDuration = VideoUtility.GetVideoDuration(rFileInfo.FullName, False), _
                                                                  .FileExtension = rFileInfo.Extension, _
                                                                  .FileSize = rFileInfo.Length, _
                                                                  .H264Encoded = VideoUtility.IsH264MP4Video(rFileInfo.FullName)}
                verifiedFileList.Add(newExternalFile)
            Next

            isSuccessful = True
        Catch ex As Exception
            verifiedFileList.Clear()
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "Error occurs while verifying the video files.", "{D7B5DB6E-9687-441F-A7C5-6621BCC57326}")
        End Try

        Return isSuccessful
    End Function

    ''' <summary>
    ''' Missing, null or empty paths are ignored, and delete failures are logged and swallowed, so
    ''' cleanup never stops the caller.
    ''' </summary>
    Protected Shared Sub DeleteTempFiles(ByVal filePath As String)
        Try
            If Not (String.IsNullOrEmpty(filePath)) AndAlso System.IO.File.Exists(filePath) Then
                ' Resets attributes first because File.Delete refuses a read-only file.
                System.IO.File.SetAttributes(filePath, IO.FileAttributes.Normal)
                System.IO.File.Delete(filePath)
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{C3EDD13B-A14C-45B3-A1CB-7FFB625194EA}")
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing here; VideoImporterToCLK supplies the actual transcode and import sequence.
    ''' </summary>
    Protected Overridable Sub ProcessVideoImporting()
        'dummy codes
    End Sub

    ''' <summary>
    ''' Returns True with outputFile set to the converter's first output. On failure it returns
    ''' False with outputFile Nothing. errorMsg is set for errors but stays Nothing for a user
    ''' cancel or a thread abort, so callers can skip showing a message.
    ''' </summary>
    Protected Function TranscodeVideo(ByVal pendingTranscodeVideoFile As String, ByRef outputFile As String, ByRef errorMsg As String) As Boolean
        Dim isSuccessful As Boolean = False

        Try
            outputFile = Nothing
            errorMsg = Nothing

            ' One source file, no split points and one enabled segment, so the converter is
            ' expected to produce a single output file.
            Dim context As ConversionContext = _
                New ConversionContext With {.Strategy = ConversionStrategy.VBRH264, _
                                            .ApplicationSource = CaptureAndConvert.ApplicationSource.Publisher,
                                            .SourceFileNames = New String() {pendingTranscodeVideoFile}, _
                                            .UseFrame = False, _
                                            .SplitPoints = New Long() {}, _
                                            .EnabledSegments = New Boolean() {True}, _
                                            .TargetDirectory = CaptureAndConvert.Utilities.DirectShowUtils.Instance().GetFullPathToDefaultCaptureFolder(CaptureAndConvert.ApplicationSource.Publisher), _
                                            .IndexPath = CaptureAndConvert.Utilities.DirectShowUtils.Instance().GetFullPathToDefaultCaptureFolder(CaptureAndConvert.ApplicationSource.Publisher)}

            ' The converter receives its settings and progress sink as services in this container
            ' rather than as arguments.
            Dim currentSliceConvertRequest As ServiceContainer = New ServiceContainer()

            currentSliceConvertRequest.AddService(GetType(ConversionContext), context)
            Dim progressMonitorContainer As New ProgressMonitorContainer()

            ' Stored in the field, not a local, so OnCancelTranscoding on the dialog's thread can
            ' call Stop on it.
            _converter = VideoConverterFactory.CreateConverter(context)

            Try
                If Not (IsNothing(_progressForm)) Then
                    progressMonitorContainer.AddMonitor(_progressForm)
                End If
            Catch ex As Exception
                currentSliceConvertRequest.RemoveService(GetType(IProgressMonitor))
            End Try

            ' Registered even when no dialog was added, so the converter always finds a progress
            ' monitor service.
            currentSliceConvertRequest.AddService(GetType(IProgressMonitor), progressMonitorContainer)
            _converter.Run(currentSliceConvertRequest)

            ' After Run returns, Aborted separates a stopped or failed conversion from a finished
            ' one.
            If _converter.Aborted Then
                ' The flag is set by OnCancelTranscoding before it stops the converter, so a user
                ' stop is already marked by the time Aborted is seen.
                If (_hasTranscodingCancelled) Then
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("Conversion is cancelled by user on {0}", _videoTitle), "{DDAE782A-1C7C-49F3-B8E8-ACD57BCEA576}")
                Else
                    errorMsg = "The conversion failed due to error."
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("Conversion failed on {0}", _videoTitle), "{927C0EC4-EED2-46CD-BB35-EFF69F1C4B7E}")
                End If

                ' Removes any partial output so an aborted run leaves no temporary file behind.
                If Not (_converter.OutputFileNames Is Nothing) AndAlso (_converter.OutputFileNames.Count > 0) Then
                    DeleteTempFiles(_converter.OutputFileNames(0))
                End If

                ' Returning from inside Try still runs the Finally below, so the converter is
                ' disposed on this path too.
                Return isSuccessful
            End If

            outputFile = _converter.OutputFileNames(0)
            isSuccessful = True
            System.Windows.Forms.Application.DoEvents()
        Catch ex As ThreadAbortException
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{46232426-D70C-4393-BD55-3623704B92A9}")
        Catch ex As Exception
            ' Three beeps, 200 ms apart, give an audible cue for the failure.
            Beep()
            Thread.Sleep(200)
            Beep()
            Thread.Sleep(200)
            Beep()

            If (_hasTranscodingCancelled) Then
                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("Conversion is cancelled by user on {0}", _videoTitle), "{333ED5BE-5D98-486F-A0FB-BF560B45D69D}")
            Else
                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, String.Format("Conversion failed on {0}", _videoTitle), "{6B0340A9-FD69-43A0-A73D-6F3B8BC42146}")
                errorMsg = ex.Message
            End If

            ' _converter can still be Nothing here when the exception came from building the
            ' context or from the factory.
            If Not (_converter Is Nothing) AndAlso Not (_converter.OutputFileNames Is Nothing) AndAlso (_converter.OutputFileNames.Count > 0) Then
                DeleteTempFiles(_converter.OutputFileNames(0))
            End If
        Finally
            ' Clearing the field after Dispose means a later cancel will not call Stop on a
            ' disposed converter.
            If Not (_converter Is Nothing) Then
                _converter.Dispose()
                _converter = Nothing
            End If
        End Try

        Return isSuccessful
    End Function

    ''' <summary>
    ''' Raised by the progress dialog. The flag is set before Stop so that TranscodeVideo logs the
    ''' resulting abort as a cancellation, not an error.
    ''' </summary>
    Protected Sub OnCancelTranscoding(ByVal sender As Object, ByVal e As EventArgs)
        Try
            _hasTranscodingCancelled = True

            If Not (_converter Is Nothing) Then
                _converter.Stop()
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{03A2DE51-6FB3-4F73-9F09-16E1CCA0D43E}")
        End Try
    End Sub

    ''' <summary>
    ''' One file waiting to be imported. OriginalSourceFile True marks the user's own file, which
    ''' cleanup must not delete.
    ''' </summary>
    Public Class TempConvertedFile
        Property FullPath() As String = String.Empty
        Property OriginalSourceFile() As Boolean = False
    End Class
End Class
