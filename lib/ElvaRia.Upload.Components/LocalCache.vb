Imports System.ComponentModel
Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Xml.Linq
Imports ElvaRia.Upload.Components.Controller.Database

Namespace ElvaRia.Upload.Components.Data

    ''' <summary>
    ''' The local cache copies of a chapter: CV_&lt;checksum&gt;[_MP4_&lt;resolution&gt;].cache in the
    ''' cache folder (FilePathFinder.GetCachedFileDirPath).
    ''' </summary>
    Public Class CacheFileUtility
        Public Shared Function EnumerateLocalCacheVideoFiles(ByVal rootDirPath As String, ByVal checksum As String) As IEnumerable(Of String)
            Dim dirPath = FilePathFinder.GetCachedFileDirPath(rootDirPath)
            If String.IsNullOrEmpty(checksum) OrElse Not Directory.Exists(dirPath) Then Return New List(Of String)
            Dim prefix = "CV_" & checksum
            Return Directory.EnumerateFiles(dirPath, "*.cache").Where(Function(f)
                                                                         Dim name = Path.GetFileNameWithoutExtension(f)
                                                                         Return name.Equals(prefix, StringComparison.OrdinalIgnoreCase) OrElse name.StartsWith(prefix & "_MP4_", StringComparison.OrdinalIgnoreCase)
                                                                     End Function).ToList()
        End Function

        ''' <summary>
        ''' The lines of a cache file ("240" ... "1080"); a copy without suffix is the 240 line
        ''' original. Nothing when the name is not a cache file name.
        ''' </summary>
        Public Shared Function ParseLocalCacheFileResolution(ByVal cacheFilePath As String) As String
            Dim name = Path.GetFileNameWithoutExtension(cacheFilePath)
            If Not name.StartsWith("CV_", StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Dim marker = name.LastIndexOf("_MP4_", StringComparison.OrdinalIgnoreCase)
            If marker < 0 Then Return "240"
            Return name.Substring(marker + "_MP4_".Length)
        End Function
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Controller.Files

    Public Class FileCopyProgressChangedEventArgs
        Inherits EventArgs

        Public Sub New(ByVal progressPercentage As Integer)
            Me.ProgressPercentage = progressPercentage
        End Sub

        Public ReadOnly Property ProgressPercentage As Integer
    End Class

    Public Class FileCopyErrorArgs
        Inherits EventArgs

        Public Sub New(ByVal [error] As Exception)
            Me.Error = [error]
        End Sub

        Public ReadOnly Property [Error] As Exception
    End Class

    ''' <summary>
    ''' Copies a file in blocks on the caller's thread, reporting progress; Abort (from another
    ''' thread) stops it and removes the partial copy.
    ''' </summary>
    Public Class FileCopierAsync
        Private Const BLOCK_SIZE As Integer = 1024 * 1024
        Private abortRequested As Boolean

        Public Event ProgressChanged As EventHandler(Of FileCopyProgressChangedEventArgs)
        Public Event FileCopyErrorOccurred As EventHandler(Of FileCopyErrorArgs)
        Public Event FileCopyFinished As EventHandler
        Public Event FileCopyCancelled As EventHandler

        Public Sub New(ByVal sourceFilePath As String, ByVal destinationFilePath As String)
            Me.SourceFilePath = sourceFilePath
            Me.DestinationFilePath = destinationFilePath
        End Sub

        Public ReadOnly Property SourceFilePath As String
        Public ReadOnly Property DestinationFilePath As String

        Public Sub ExecuteFileCopy()
            Try
                Using source = FileUtil.GetReadOnlyFileStream(SourceFilePath), target = File.Create(DestinationFilePath)
                    Dim buffer(BLOCK_SIZE - 1) As Byte
                    Dim copied As Long = 0
                    Dim lastPercentage = -1
                    Do
                        If abortRequested Then Exit Do
                        Dim read = source.Read(buffer, 0, buffer.Length)
                        If read <= 0 Then Exit Do
                        target.Write(buffer, 0, read)
                        copied += read
                        Dim percentage = If(source.Length = 0, 100, CInt(copied * 100 \ source.Length))
                        If percentage <> lastPercentage Then
                            lastPercentage = percentage
                            RaiseEvent ProgressChanged(Me, New FileCopyProgressChangedEventArgs(percentage))
                        End If
                    Loop
                End Using
                If abortRequested Then
                    File.Delete(DestinationFilePath)
                    RaiseEvent FileCopyCancelled(Me, EventArgs.Empty)
                Else
                    RaiseEvent FileCopyFinished(Me, EventArgs.Empty)
                End If
            Catch ex As ThreadAbortException
                Throw
            Catch ex As Exception
                RaiseEvent FileCopyErrorOccurred(Me, New FileCopyErrorArgs(ex))
            End Try
        End Sub

        Public Sub Abort()
            abortRequested = True
        End Sub
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Net.Download

    ''' <summary>
    ''' Downloads one file to SavePath, blocking the caller until it has finished, failed or
    ''' been cancelled (Abort from another thread).
    ''' </summary>
    Public Class VideoDownloader
        Implements IDisposable

        Private ReadOnly url As String
        Private client As TimeoutWebClient

        Public Event ProgressChanged As DownloadProgressChangedEventHandler
        Public Event DownloadFinished As EventHandler
        Public Event DownloadExceptionThrown As AsyncCompletedEventHandler
        Public Event DownloadCancelled As EventHandler

        Public Sub New(ByVal url As String, ByVal savePath As String)
            Me.url = url
            Me.SavePath = savePath
        End Sub

        Public Property SavePath As String
        Public Property Proxy As IWebProxy
        ''' <summary>Seconds a request may wait for the server.</summary>
        Public Property ConnectionTimeout As Integer = 100

        Public Sub Execute()
            ' Not disposed here: a cancel handler may abort this thread before the completion callback sets it.
            Dim done As New ManualResetEvent(False)
            client = New TimeoutWebClient(ConnectionTimeout * 1000)
            If Proxy IsNot Nothing Then client.Proxy = Proxy
            AddHandler client.DownloadProgressChanged, Sub(s, e) RaiseEvent ProgressChanged(Me, e)
            AddHandler client.DownloadFileCompleted, Sub(s, e)
                                                         If e.Cancelled Then
                                                             RaiseEvent DownloadCancelled(Me, EventArgs.Empty)
                                                         ElseIf e.Error IsNot Nothing Then
                                                             RaiseEvent DownloadExceptionThrown(Me, e)
                                                         Else
                                                             RaiseEvent DownloadFinished(Me, EventArgs.Empty)
                                                         End If
                                                         done.Set()
                                                     End Sub
            Try
                client.DownloadFileAsync(New Uri(url), SavePath)
                done.WaitOne()
            Finally
                client.Dispose()
            End Try
        End Sub

        Public Sub Abort()
            client?.CancelAsync()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            client?.Dispose()
        End Sub

        Private Class TimeoutWebClient
            Inherits WebClient

            Private ReadOnly timeout As Integer

            Public Sub New(ByVal timeout As Integer)
                Me.timeout = timeout
            End Sub

            Protected Overrides Function GetWebRequest(ByVal address As Uri) As WebRequest
                Dim request = MyBase.GetWebRequest(address)
                request.Timeout = timeout
                Return request
            End Function
        End Class
    End Class

End Namespace

Namespace ElvaRia.Upload.Components.Scheduler

    Public Enum ScheduleType As Integer
        None = 0
        Nightly = 1
    End Enum

    Public Enum ScheduleApplicationName As Integer
        LibraryContentCache = 0
    End Enum

    Public Class Schedule
        Public Property ScheduleOption As ScheduleType
        Public Property StartTime As Date
        Public Property FinishTime As Date
    End Class

    ''' <summary>
    ''' Download schedules of the applications, kept in Schedule_&lt;application&gt;.xml. The
    ''' nightly window runs from 22:00 to 06:00.
    ''' </summary>
    Public Class SchedulerUtility
        Private Shared ReadOnly nightStart As TimeSpan = TimeSpan.FromHours(22)
        Private Shared ReadOnly nightLength As TimeSpan = TimeSpan.FromHours(8)

        Private Shared Function GetStore(ByVal app As ScheduleApplicationName) As PersistedStore
            Return New PersistedStore("Schedule_" & app.ToString() & ".xml")
        End Function

        Public Shared Function LoadSchedule(ByVal app As ScheduleApplicationName) As Schedule
            Dim store = GetStore(app)
            Dim schedule As New Schedule With {.ScheduleOption = ScheduleType.None}
            Dim optionText = store.GetValue("ScheduleOption")
            If optionText Is Nothing Then Return schedule
            schedule.ScheduleOption = CType([Enum].Parse(GetType(ScheduleType), optionText), ScheduleType)
            schedule.StartTime = Date.Parse(store.GetValue("StartTime"), Nothing, Globalization.DateTimeStyles.RoundtripKind)
            schedule.FinishTime = Date.Parse(store.GetValue("FinishTime"), Nothing, Globalization.DateTimeStyles.RoundtripKind)
            Return schedule
        End Function

        Public Shared Sub UpdateSchedule(ByVal app As ScheduleApplicationName, ByVal schedule As Schedule)
            Dim store = GetStore(app)
            store.SetValue("ScheduleOption", schedule.ScheduleOption.ToString())
            store.SetValue("StartTime", schedule.StartTime.ToString("o"))
            store.SetValue("FinishTime", schedule.FinishTime.ToString("o"))
        End Sub

        ''' <summary>
        ''' The window we are in now, or else the next one.
        ''' </summary>
        Public Shared Function InitializeSchedule(ByVal scheduleOption As ScheduleType) As Schedule
            If scheduleOption = ScheduleType.None Then Return New Schedule With {.ScheduleOption = ScheduleType.None}
            Dim start = Date.Today.Add(nightStart)
            If Date.Now < start.AddDays(-1).Add(nightLength) Then start = start.AddDays(-1)
            Return New Schedule With {.ScheduleOption = scheduleOption, .StartTime = start, .FinishTime = start.Add(nightLength)}
        End Function

        ''' <summary>
        ''' The first window that starts after now.
        ''' </summary>
        Public Shared Function GetNextSchedule(ByVal scheduleOption As ScheduleType) As Schedule
            If scheduleOption = ScheduleType.None Then Return New Schedule With {.ScheduleOption = ScheduleType.None}
            Dim start = Date.Today.Add(nightStart)
            If start <= Date.Now Then start = start.AddDays(1)
            Return New Schedule With {.ScheduleOption = scheduleOption, .StartTime = start, .FinishTime = start.Add(nightLength)}
        End Function
    End Class

End Namespace
