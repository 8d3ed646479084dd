' Downloads a list of video links, one after another, into a destination folder on a
' lowest-priority background thread and collects the saved file paths. StartDownloading stores the
' folder, resets the path list and starts a thread running DownloadVideo, which reports progress
' to the optional progress form. DownloadVideo stops at the first failed download or missing file.
' After the loop it raises DownloadCompleted with the package, paths, chapter ids and form given
' to the constructor, or DownloadError with the recorded error. Both events are raised on the
' download thread, not on the caller's thread.
Imports ElvaRia.Upload.Components.Net.Download
Imports System.Threading
Imports System.IO
Imports System.Net
Imports System.Data.SqlClient
Imports FenviNor

Public Class AsyncVideoDownloader

#Region "fields"
    Private _sourceClkPkg As FenviNor.ClkPackage = Nothing
    Private _downloadLinks As List(Of String) = Nothing
    Private _proxy As IWebProxy = Nothing
    Private _chapterIdList As List(Of Integer) = Nothing
    Private _downloadingThread As Thread = Nothing

    ''' <summary>
    ''' Public and replaced on each StartDownloading; it is set to Nothing when a download fails, so
    ''' readers must check for Nothing.
    ''' </summary>
    Public _loadedFilePaths As List(Of String) = Nothing

    Private _progressForm As DigitalVideoRecorder.frmDVRVideoTranscodingProgress = Nothing
    Private _downloadDestPath As String = Nothing
#End Region

#Region "Events"
    Public Delegate Sub VideoDownloadCompleteHandler(ByVal sourceClkPkg As FenviNor.ClkPackage, ByVal loadedFilePaths As List(Of String), ByVal chapterIdList As List(Of Integer), ByVal progressForm As DigitalVideoRecorder.frmDVRVideoTranscodingProgress)
    Public Delegate Sub VideoDownloadErrorHandler(ByVal videoDownloadErr As System.Exception)

    Public Event DownloadError As VideoDownloadErrorHandler
    Public Event DownloadCompleted As VideoDownloadCompleteHandler

#End Region 'Events

#Region "constructors"

    Public Sub New(ByVal sourceClkPkg As FenviNor.ClkPackage, _
                   ByVal downloadLinks As List(Of String), _
                   ByVal selectedChapterIdList As List(Of Integer), _
                   ByVal proxy As IWebProxy, _
                   ByVal progressForm As DigitalVideoRecorder.frmDVRVideoTranscodingProgress)
        _sourceClkPkg = sourceClkPkg
        _downloadLinks = downloadLinks
        _chapterIdList = selectedChapterIdList
        _proxy = proxy
        _progressForm = progressForm
    End Sub
#End Region

#Region "public methods"

    Public Sub StartDownloading(ByVal destPath As String)
        Try

            _downloadDestPath = destPath
            _loadedFilePaths = New List(Of String)

            ' The thread reads the destination and the path list, so both are set before Start.
            _downloadingThread = CaptureAndConvert.Utilities.ThreadFactory.CreateThread(AddressOf Me.DownloadVideo)
            _downloadingThread.Priority = ThreadPriority.Lowest
            _downloadingThread.Name = "Video Downloading Thread"
            _downloadingThread.Start()


        Catch ex As Exception
            ' A failure to start is only logged, so callers receive neither the completion nor the
            ' error event.
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{960B3EE9-2491-4E67-B07A-BB0FED22B968}")
        End Try
    End Sub


#End Region

#Region "private methods"
    Private Sub DownloadVideo()

        Dim _loadedDestFilepath As String = Nothing
        Dim _videoDownloadErr As System.Exception = Nothing

        Try

            'check
            'if a package contains more than one video part which needs to be transcoded, AND it doesn't have the original file existing on the server side package directory already, we need to download the individual video files first.
            '------------
            If _downloadLinks Is Nothing Then
                ' With no links or no destination the method logs and exits without raising either
                ' event; the Finally still clears the thread field.
                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "No download links are available.", "{ADEF51D7-92D6-47A9-9CF7-1EC81526D759}")
                Exit Sub
            End If

            If String.IsNullOrEmpty(_downloadDestPath) Then
                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Invalid destination path to save downloaded file.", "{9CDD5AC3-8FE0-48FC-8366-EF547F2C3AF8}")
                Exit Sub
            End If

            ' CreateDirectory also creates any missing parent folders.
            If Not IO.Directory.Exists(_downloadDestPath) Then
                IO.Directory.CreateDirectory(_downloadDestPath)
            End If

            For Each dwLink In _downloadLinks
                ' Empty links are logged and skipped without counting as errors, so a list holding
                ' only empty links still completes with an empty path list.
                If String.IsNullOrEmpty(dwLink) Then
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Invalid download link.", "{D294712B-26C1-405C-9E2C-7DF6917CBD15}")
                Else

                    ' The name is the last path segment with the query removed; for example, a
                    ' link ending in /videos/part1.mp4?token=x saves as part1.mp4 in the
                    ' destination folder, and two links with the same name write to the same path.
                    Dim downloadedFilename = IO.Path.GetFileName(ElvaRia.Upload.Components.VideoUtility.GetUriWithoutQuery(dwLink).AbsolutePath)
                    _loadedDestFilepath = IO.Path.Combine(_downloadDestPath, downloadedFilename)

                    If _progressForm IsNot Nothing Then
                        _progressForm.UpdateMessage("Downloading a video...")
                    End If

                    '---Download the video from the link---
                    Dim videoDownloader As New VideoDownloader(dwLink, _loadedDestFilepath)
                    videoDownloader.Proxy = _proxy
                    videoDownloader.ConnectionTimeout = 120

                    AddHandler videoDownloader.ProgressChanged, AddressOf Me.VideoDownloader_DownloadProgressChanged
                    ' Execute runs on this thread and returns when the download ends; progress
                    ' arrives through the handler attached above.
                    videoDownloader.Execute()

                    ' On error the partial file is deleted, the path list is dropped and the loop
                    ' stops, so later links are not tried.
                    If videoDownloader.Error IsNot Nothing Then
                        _videoDownloadErr = videoDownloader.Error

                        If _progressForm IsNot Nothing Then
                            _progressForm.UpdateMessage("Failed to download the video!")
                        End If

                        'try to delete the file
                        Try

                            IO.File.Delete(_loadedDestFilepath)

                        Catch ex As Exception

                            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{5C4C1A86-8295-4D00-850B-3D017FF53276}")

                        End Try

                        videoDownloader = Nothing
                        _loadedFilePaths = Nothing

                        Exit For

                    Else

                        videoDownloader = Nothing

                        ' A download that reported no error still counts as failed if the file is
                        ' not on disk.
                        If File.Exists(_loadedDestFilepath) Then
                            If _loadedFilePaths IsNot Nothing Then
                                _loadedFilePaths.Add(_loadedDestFilepath)
                            End If

                        Else
                            _videoDownloadErr = New IO.FileNotFoundException("The downloaded file does not exist at the specified path " & _loadedDestFilepath & vbCr & vbCr & _
                                                "Chapters merging/editing operation failed. Please ensure sufficient file access permission is granted for the current user and the network connectivity is available and then try again later.")

                            _loadedFilePaths = Nothing

                            If _progressForm IsNot Nothing Then
                                _progressForm.UpdateMessage("The downloaded file does not exist!")
                            End If

                            Exit For
                        End If
                    End If


                End If

            Next

            ' One event is raised after the loop: the error if any step recorded one, and
            ' completion otherwise.
            If _videoDownloadErr IsNot Nothing Then
                RaiseEvent DownloadError(_videoDownloadErr)
            Else
                RaiseEvent DownloadCompleted(_sourceClkPkg, _loadedFilePaths, _chapterIdList, _progressForm)
            End If

        Catch ex As Exception
            ' An unexpected exception reports an earlier recorded download error in preference to
            ' itself.
            RaiseEvent DownloadError(If(_videoDownloadErr, ex))
        Finally
            ' The thread field is cleared on every exit path, including the early Exit Sub
            ' returns.
            _downloadingThread = Nothing
        End Try

    End Sub

    Private Sub VideoDownloader_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)
        Try

            If _progressForm IsNot Nothing Then
                ' The percentage goes straight into the form's Value, and any exception from
                ' setting it is logged here rather than reaching the downloader.
                _progressForm.Value = e.ProgressPercentage
            End If

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{5A3EB119-142B-485E-B5A5-687638BB6159}")
        End Try
    End Sub

#End Region

End Class
