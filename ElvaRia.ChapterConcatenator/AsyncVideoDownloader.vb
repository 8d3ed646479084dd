' Downloads a list of video files one after another on a low-priority background thread into one
' destination folder, then reports the saved paths or a single error through events. The
' constructor stores the item, package, links, chapter ids, proxy and progress form and subscribes
' to the form's abort event. StartDownloading must then be called with the folder; it resets the
' path list and starts the worker. DownloadVideo feeds status text and progress percentages to the
' form and stops at the first failed link. A user abort stops the active downloader and the worker
' thread, and the worker unsubscribes from the abort event when it ends.
Imports System.Net
Imports CaptureAndConvert.Utilities
Imports FenviNor
Imports ElvaRia.Upload.Components
Imports ElvaRia.Upload.Components.Net.Download
Imports System.IO
Imports ElvaRia.InterfaceUtil

Public Class AsyncVideoDownloader
    ''' <summary>
    ''' Carries back everything given to the constructor plus the saved paths, so a handler can
    ''' continue the merge without keeping its own state; both events are raised on the downloading
    ''' thread, not the UI thread.
    ''' </summary>
    Public Delegate Sub VideoDownloadCompleteHandler(ByVal item As CVVideoBinding, ByVal sourceClkPkg As FenviNor.ClkPackage, ByVal loadedFilePaths As List(Of String), ByVal chapterIdList As List(Of Integer), ByVal progressForm As MainForm)
    Public Delegate Sub VideoDownloadErrorHandler(ByVal videoDownloadErr As Exception)

    Public Event DownloadError As VideoDownloadErrorHandler
    Public Event DownloadCompleted As VideoDownloadCompleteHandler

    Private _sourceClkPkg As ClkPackage = Nothing
    Private _downloadLinks As List(Of String) = Nothing
    Private _proxy As IWebProxy = Nothing
    Private _chapterIdList As List(Of Integer) = Nothing

    Private _downloadingThread As Threading.Thread = Nothing
    ''' <summary>
    ''' Replaced by a new list on each StartDownloading and set to Nothing when a link fails, so
    ''' readers must allow for Nothing.
    ''' </summary>
    Public _loadedFilePaths As List(Of String) = Nothing
    Private _progressForm As MainForm = Nothing
    Private _downloadDestPath As String = Nothing
    Private _item As CVVideoBinding

    ''' <summary>
    ''' Holds the downloader for the link in progress and is reset to Nothing after each link, so
    ''' OnUserAbortMerging can tell whether there is a transfer to stop.
    ''' </summary>
    Private downloader As VideoDownloader = Nothing
    Public Sub New(ByVal item As CVVideoBinding, ByVal sourceClkPkg As ClkPackage, ByVal downloadLinks As List(Of String), ByVal selectedChapterIdList As List(Of Integer), ByVal proxy As IWebProxy, ByVal progressForm As MainForm)
        _item = item
        _sourceClkPkg = sourceClkPkg
        _downloadLinks = downloadLinks
        _chapterIdList = selectedChapterIdList
        _proxy = proxy
        _progressForm = progressForm

        AddHandler _progressForm.EventUserAbortMerge, AddressOf OnUserAbortMerging

    End Sub

    Public Sub StartDownloading(ByVal destPath As String)
        Try

            _downloadDestPath = destPath
            ' Removing before adding leaves exactly one subscription, whether the constructor's
            ' handler is still attached or a previous run's Finally already removed it, so one
            ' abort is not handled twice.
            RemoveHandler _progressForm.EventUserAbortMerge, AddressOf OnUserAbortMerging
            AddHandler _progressForm.EventUserAbortMerge, AddressOf OnUserAbortMerging
            _loadedFilePaths = New List(Of String)
            _downloadingThread = ThreadFactory.CreateThread(New System.Threading.ParameterizedThreadStart(AddressOf DownloadVideo))
            _downloadingThread.Priority = Threading.ThreadPriority.Lowest
            _downloadingThread.Name = "Video Downloading Thread"
            _downloadingThread.Start()

        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{960B3EE9-2491-4E67-B07A-BB0FED22B968}")
        End Try
    End Sub

    Protected Sub OnUserAbortMerging(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' Local copies are taken because the worker thread sets both fields to Nothing, which
            ' could otherwise happen between the check and the call.
            Dim activeDownloader As VideoDownloader = downloader
            Dim activeThread As Threading.Thread = _downloadingThread
            If Not IsNothing(activeDownloader) Then
                Try
                    activeDownloader.Abort()
                    activeDownloader.Dispose()
                Catch ex As Exception
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "An error occurred while user attempts to abort the merging process.", "{B2254C59-0F4F-4C4D-941A-9468B76547E0}")
                End Try
            End If
            If Not IsNothing(activeThread) Then
                ' The abort surfaces in DownloadVideo as a ThreadAbortException that is caught
                ' without action, so after a user abort no event is raised, though its Finally
                ' block still runs.
                activeThread.Abort()
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "An error occurred while user attempts to abort the merging process.", "{B2254C59-0F4F-4C4D-941A-9468B76547E0}")
        End Try
    End Sub

    ''' <summary>
    ''' Deletes, for every link, the file it maps to in the destination folder; each deletion is
    ''' tried and logged separately so one locked file does not keep the rest.
    ''' </summary>
    Private Sub CleanUpDownloadedFiles()
        If Not _downloadLinks Is Nothing Then
            Dim tempFilePath As String

            For Each link As String In _downloadLinks
                Try
                    If Not String.IsNullOrEmpty(link) Then
                        ' Uses the same name mapping as DownloadVideo, e.g. a link ending in
                        ' "/ch1.mp4" maps to "ch1.mp4" inside the destination folder, so both
                        ' address the same files.
                        Dim fName As String = Path.GetFileName(link)
                        tempFilePath = Path.Combine(_downloadDestPath, fName)
                        If File.Exists(tempFilePath) Then
                            File.Delete(tempFilePath)
                        End If
                    End If
                Catch ex As Exception
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, "An error occurred while cleaning up the temp video file.", "{CF97AFD9-4472-4E05-B377-18D58D8E9809}")
                End Try
            Next

        End If
    End Sub
    ''' <summary>
    ''' Runs on the worker thread started by StartDownloading.
    ''' </summary>
    Private Sub DownloadVideo()
        Dim destPath As String = Nothing
        Dim destFileName As String = Nothing
        Dim videoDownloadCausedError As Exception = Nothing
        Try
            If Not _downloadLinks Is Nothing Then

                If Not String.IsNullOrEmpty(_downloadDestPath) Then

                    If Not Directory.Exists(_downloadDestPath) Then
                        Directory.CreateDirectory(_downloadDestPath)
                    End If

                    For Each downloadLink As String In _downloadLinks
                        If Not String.IsNullOrEmpty(downloadLink) Then
                            destFileName = Path.GetFileName(downloadLink)
                            destPath = Path.Combine(_downloadDestPath, destFileName)
                            ' IndexOf finds the first match, so duplicate links repeat the
                            ' counter: links a, b, a show 1/3, 2/3, 1/3, and the third overwrites
                            ' the first file.
                            UpdateMessage(String.Format("Downloading the video... ({0}/{1})", _downloadLinks.IndexOf(downloadLink) + 1, _downloadLinks.Count))
                            downloader = New VideoDownloader(downloadLink, destPath)
                            downloader.Proxy = _proxy
                            downloader.ConnectionTimeout = 120
                            AddHandler downloader.ProgressChanged, AddressOf VideoDownloader_DownloadProgressChanged
                            AddHandler downloader.DownloadCancelled, AddressOf VideoDownloader_DownloadCancelled
                            ' Error is read directly after this call, so the loop relies on
                            ' Execute returning only once the transfer has ended.
                            downloader.Execute()

                            ' On failure the partial file is removed and the path list cleared, so
                            ' no handler can get a partial set of chapters.
                            If Not downloader.Error Is Nothing Then
                                videoDownloadCausedError = downloader.Error
                                UpdateMessage("Failed to download the video!")
                                Try
                                    File.Delete(destPath)
                                Catch ex As Exception
                                    Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{5C4C1A86-8295-4D00-850B-3D017FF53276}")
                                End Try

                                downloader = Nothing
                                _loadedFilePaths = Nothing
                                Exit For
                            Else
                                downloader = Nothing
                                If File.Exists(destPath) Then
                                    If Not _loadedFilePaths Is Nothing Then
                                        _loadedFilePaths.Add(destPath)
                                    End If
                                Else
                                    ' A download that reports no error but left no file is treated
                                    ' as a failure too.
                                    videoDownloadCausedError = New FileNotFoundException("The downloaded file does not exist at the specified path " & destPath & vbCr & vbCr & "Chapters merging/editing operation is aborted. Please ensure sufficient file access permission is granted for the current user and the network connectivity is available and then try again later.")
                                    _loadedFilePaths = Nothing
                                    UpdateMessage("The downloaded file does not exist!")
                                    Exit For
                                End If
                            End If
                        Else
                            ' Empty links are skipped and the loop goes on: links a, "", b
                            ' download a and b and still complete.
                            Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Invalid download link.", "{D294712B-26C1-405C-9E2C-7DF6917CBD15}")
                        End If
                    Next
                    ' Each run that reaches this point raises exactly one of the two events.
                    If Not videoDownloadCausedError Is Nothing Then
                        RaiseEvent DownloadError(videoDownloadCausedError)
                    Else
                        RaiseEvent DownloadCompleted(_item, _sourceClkPkg, _loadedFilePaths, _chapterIdList, _progressForm)
                    End If
                Else
                    ' An empty folder path, like missing links below, only logs; no event is
                    ' raised.
                    Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "Invalid destination path to save downloaded file.", "{9CDD5AC3-8FE0-48FC-8366-EF547F2C3AF8}")
                End If
            Else
                Log.LoggerManager(Of GeneralLogger).RecordMessage(Nothing, "No download links are available.", "{ADEF51D7-92D6-47A9-9CF7-1EC81526D759}")
            End If
        Catch tae As Threading.ThreadAbortException
        Catch ex As Exception
            ' Prefers an error already recorded from a download over the exception that ended the
            ' run.
            RaiseEvent DownloadError(If(videoDownloadCausedError, ex))
        Finally
            ' Cleared so a later abort request does not abort a finished thread.
            _downloadingThread = Nothing
            If Not _progressForm Is Nothing Then
                RemoveHandler _progressForm.EventUserAbortMerge, AddressOf OnUserAbortMerging
            End If
        End Try
    End Sub

    Private Sub VideoDownloader_DownloadProgressChanged(ByVal sender As Object, ByVal e As System.Net.DownloadProgressChangedEventArgs)
        Try
            If Not _progressForm Is Nothing Then
                ' The percentage belongs to the current file, so the bar restarts for each link.
                _progressForm.Value = e.ProgressPercentage
            End If
        Catch ex As Exception
            Log.LoggerManager(Of GeneralLogger).RecordMessage(ex, , "{5A3EB119-142B-485E-B5A5-687638BB6159}")
        End Try
    End Sub

    Private Sub VideoDownloader_DownloadCancelled(ByVal sender As Object, ByVal e As EventArgs)
        ' Removes the files of all links, including ones finished earlier in this run.
        Call CleanUpDownloadedFiles()
    End Sub

    Private Sub UpdateMessage(ByVal msg As String)
        If Not _progressForm Is Nothing Then
            _progressForm.UpdateMessage(msg, Nothing)
        End If
    End Sub

End Class
